Imports Mono.Data.Sqlite

Public Class ConfigTests

  ''' <summary>
  ''' Each test instance gets its own folder under the temp path, named by a fresh GUID, so files
  ''' from earlier tests or runs are never read back.
  ''' </summary>
  Private ReadOnly folder As String = Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "cfgtests", Guid.NewGuid.ToString("N"))).FullName

  ''' <summary>
  ''' The default location is an XML file named by SetProgram; values written are read back by a
  ''' new cConfig on the same file.
  ''' </summary>
  <Fact>
  Public Sub XmlLocationStoresAndReadsBack()
    Dim cfg As New cConfig
    cfg.SetProgram(IO.Path.Combine(folder, "Tool.exe"))
    ' With the default location, SetProgram turns "Tool.exe" into "Tool.Config.xml" in the same
    ' folder.
    Assert.Equal(IO.Path.Combine(folder, "Tool.Config.xml"), cfg.Program)
    cfg.Value("General", "Color") = "blue"
    cfg.Section = "General"
    cfg.Value("Size") = "10"
    ' The second instance has Section "GENERAL" against the stored "General", so sections match
    ' regardless of case, and so do keys in the next line.
    Dim again As New cConfig With {.Program = cfg.Program, .Section = "GENERAL"}
    Assert.Equal("blue", again.Value("general", "color"))
    Assert.Equal("10", again.Value("Size"))
    ' A missing key and a missing section both read as Nothing.
    Assert.Null(again.Value("General", "Missing"))
    Assert.Null(again.Value("Other", "Color"))
    again.DelKey("general", "COLOR")
    ' A fresh cConfig reads the file again, so the deletion has reached the file while the other
    ' key in the section survives.
    Assert.Null(New cConfig With {.Program = cfg.Program}.Value("General", "Color"))
    Assert.Equal("10", again.Value("Size"))
  End Sub

  <Fact>
  Public Sub DefaultOverloadReturnsDefaultAndWritesItOnRequest()
    Dim cfg As New cConfig With {.Program = IO.Path.Combine(folder, "defaults.xml")}
    cfg.Value("S", "Empty") = ""
    ' The default overload returns the default only for an absent key; a stored empty string comes
    ' back as it is.
    Assert.Equal("", cfg.Value("S", "Empty", "fallback"))
    Assert.Equal("fallback", cfg.Value("S", "Key", "fallback"))
    ' Reading with a default does not store it; passing True as the fourth argument does.
    Assert.Null(cfg.Value("S", "Key"))
    Assert.Equal("saved", cfg.Value("S", "Key", "saved", True))
    Assert.Equal("saved", cfg.Value("S", "Key"))
  End Sub

  <Fact>
  Public Sub SetProgramNamesTheFileByLocation()
    Dim cfg As New cConfig With {.Location = cConfig.Locations.File}
    cfg.SetProgram("/apps/Tool.exe")
    ' The File location uses ".Config.ini" and keeps the folder of the given path.
    Assert.Equal("/apps/Tool.Config.ini", cfg.Program)
    cfg.Location = cConfig.Locations.xml
    cfg.SetProgram("Tool")
    Assert.Equal("Tool.Config.xml", cfg.Program)
  End Sub

  ''' <summary>
  ''' The File location keeps values in an INI file through kernel32's profile calls.
  ''' </summary>
  <Fact>
  Public Sub FileLocationKeepsValuesInAnIniFile()
    Dim cfg As New cConfig With {.Location = cConfig.Locations.File}
    cfg.SetProgram(IO.Path.Combine(folder, "Tool.exe"))
    cfg.Value("Scan", "Input") = "C:\in"
    cfg.Value("Scan", "Empty") = ""
    cfg.Value("Other", "Input") = "x"
    ' Writing the same section and key again replaces the value; the same key in another section
    ' stays separate.
    cfg.Value("Scan", "Input") = "D:\in"
    Dim again As New cConfig With {.Location = cConfig.Locations.File, .Program = cfg.Program}
    Assert.Equal("D:\in", again.Value("scan", "INPUT"))
    Assert.Equal("", again.Value("Scan", "Empty", "def"))
    Assert.Null(again.Value("Scan", "Missing"))
    Assert.Equal("def", again.Value("Scan", "Missing", "def"))
    again.DelKey("Scan", "Input")
    ' The deletion made through "again" is seen through "cfg", so reads go to the INI file each
    ' time.
    Assert.Null(cfg.Value("Scan", "Input"))
    Assert.Equal("x", cfg.Value("Other", "Input"))
  End Sub

  ''' <summary>
  ''' A caller's own data layer, as DataBase location expects it: OpenSnapshot gives a result with
  ''' EOF and Item, Execute runs a statement. This one keeps the table in SQLite.
  ''' </summary>
  Public Class CallerDb
    ''' <summary>
    ''' An in-memory SQLite database lasts while this connection is open, so each CallerDb starts
    ''' with an empty table.
    ''' </summary>
    Public ReadOnly Connection As New SqliteConnection("Data Source=:memory:")

    Public Sub New()
      Connection.Open()
      Execute("CREATE TABLE syscfg (cfg_rid int, cfg_section varchar(50), cfg_key varchar(50), cfg_value1 varchar(255), cfg_type int)")
    End Sub

    Public Function OpenSnapshot(ByVal sql As String) As Snapshot
      Dim table As New DataTable
      table.Load(New SqliteCommand(sql, Connection).ExecuteReader)
      Return New Snapshot With {.Table = table}
    End Function

    Public Sub Execute(ByVal sql As String)
      Call New SqliteCommand(sql, Connection).ExecuteNonQuery()
    End Sub
  End Class

  Public Class Snapshot
    Public Table As DataTable

    Public ReadOnly Property EOF As Boolean
      Get
        Return Table.Rows.Count = 0
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal column As Object) As Object
      Get
        ' Only the first row is read, so a lookup that matches several rows sees the first.
        Return Table.Rows(0)(column)
      End Get
    End Property
  End Class

  <Fact>
  Public Sub DataBaseLocationInsertsUpdatesReadsAndDeletes()
    Dim db As New CallerDb
    Dim cfg As New cConfig With {.Location = cConfig.Locations.DataBase, .dbConnection = db}
    cfg.Value("Scan", "Input") = "in"
    cfg.Value("Scan", "O'Brien") = "out "
    cfg.Value("Scan", "Input") = "again"
    Assert.Equal("again", cfg.Value("Scan", "Input"))
    ' The apostrophe in the key survives the generated statement, and the trailing space of "out "
    ' is gone on reading.
    Assert.Equal("out", cfg.Value("Scan", "O'Brien"))
    Assert.Null(cfg.Value("Scan", "Missing"))
    Dim rows As DataTable = db.OpenSnapshot("SELECT cfg_rid, cfg_type FROM syscfg ORDER BY cfg_rid").Table
    ' Rewriting Scan/Input updated its row: only two rows exist, with cfg_rid numbered 1 and 2 in
    ' insertion order.
    Assert.Equal({1L, 2L}, rows.Rows.Cast(Of DataRow).Select(Function(r) CLng(r(0))))
    Assert.Equal(CLng(VariantType.String), CLng(rows.Rows(0)(1)))
    cfg.DelKey("Scan", "Input")
    Assert.Null(cfg.Value("Scan", "Input"))
  End Sub

  ''' <summary>
  ''' A row typed Boolean reads "True" only for a stored 1.
  ''' </summary>
  <Fact>
  Public Sub DataBaseBooleanRowsReadAsTrueOrFalse()
    Dim db As New CallerDb
    ' Type 11 is VariantType.Boolean; the stored text '1' or '0' decides the answer.
    db.Execute("INSERT INTO syscfg VALUES (1, 'S', 'On', '1', 11), (2, 'S', 'Off', '0', 11)")
    Dim cfg As New cConfig With {.Location = cConfig.Locations.DataBase, .dbConnection = db}
    Assert.Equal("True", cfg.Value("S", "On"))
    Assert.Equal("False", cfg.Value("S", "Off"))
  End Sub

End Class
