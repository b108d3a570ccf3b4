Public Class DocScanTests

  ''' <summary>
  ''' Main shows frmScan with both folders; a choice stored through InputFolder and OutputFolder is
  ''' shown again at the next start, and the About button opens frmAbout with its grid filled.
  ''' </summary>
  <Fact>
  Public Sub MainKeepsTheChosenFoldersAndOpensAbout()
    Dim programFolder As String = IO.Path.GetDirectoryName(GetType(frmScan).Assembly.Location)
    Dim inFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "in")
    Dim outFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "out")
    If GetAllSettings("rentevanDocScan.Config.ini", "General") IsNot Nothing Then DeleteSetting("rentevanDocScan.Config.ini", "General")
    Try
      Drive(AddressOf DocScan.Main,
            Sub()
              Dim scan As Form = TopForm("frmScan")
              Assert.Equal(programFolder, Ctl(Of TextBox)(scan, "txtInputFolder").Text)
              Assert.Equal(programFolder, Ctl(Of TextBox)(scan, "txtOutputFolder").Text)
              InputFolder = inFolder
              OutputFolder = outFolder
              Click(scan, "btnClose")
            End Sub)
      Drive(AddressOf DocScan.Main,
            Sub()
              Dim scan As Form = TopForm("frmScan")
              Assert.Equal(inFolder, Ctl(Of TextBox)(scan, "txtInputFolder").Text)
              Assert.Equal(outFolder, Ctl(Of TextBox)(scan, "txtOutputFolder").Text)
              Click(scan, "btnAbout")
            End Sub,
            Sub()
              Dim grid As DataGridView = Ctl(Of DataGridView)(TopForm("frmAbout"), "dgrAboutInfo")
              Assert.Equal(9, grid.Rows.Count)
              Assert.Equal("Application", grid.Rows(0).Cells(0).Value)
              TopForm("frmAbout").Close()
            End Sub,
            Sub() Click(TopForm("frmScan"), "btnClose"))
    Finally
      DeleteSetting("rentevanDocScan.Config.ini", "General")
    End Try
  End Sub

  ''' <summary>
  ''' The Registry location keeps each value under the program, section and key; a missing key
  ''' reads as Nothing, so the default overload gives the default, and an empty value stays empty.
  ''' </summary>
  <Fact>
  Public Sub RegistryLocationStoresReadsAndDeletes()
    Dim cfg As New cConfig With {.Location = cConfig.Locations.Registry}
    cfg.SetProgram(IO.Path.Combine(IO.Path.GetTempPath(), "RegistryTest.exe"))
    Try
      cfg.Value("Paths", "Scan") = "C:\Scan"
      cfg.Value("Paths", "Empty") = ""
      Dim again As New cConfig With {.Location = cConfig.Locations.Registry, .Program = cfg.Program}
      Assert.Equal("C:\Scan", again.Value("Paths", "Scan"))
      Assert.Equal("", again.Value("Paths", "Empty", "default"))
      Assert.Null(again.Value("Paths", "Missing"))
      Assert.Equal("default", again.Value("Paths", "Missing", "default"))
      again.DelKey("Paths", "Scan")
      Assert.Null(cfg.Value("Paths", "Scan"))
    Finally
      DeleteSetting("RegistryTest.Config.ini")
    End Try
  End Sub

End Class
