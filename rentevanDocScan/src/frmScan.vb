''' <summary>
''' Shows the input and output folders stored in the program's settings and lets the user change
''' them. Load fills both boxes from the InputFolder and OutputFolder properties, which fall back to
''' the program's folder when nothing is stored. Each folder button goes through ChooseFolder and
''' writes the setting only when the dialog returns OK. Every handler except Close catches its
''' exception and logs it through SysLog, so a failure leaves the form open. Closing the form ends
''' the modal ShowDialog in Main.
''' </summary>
Friend Class frmScan
  Inherits System.Windows.Forms.Form

  Private Sub frmScan_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    Try
      txtInputFolder.Text = InputFolder
      txtOutputFolder.Text = OutputFolder
    Catch ex As Exception
      SysLog.ErrorMessage(ex)
    End Try
  End Sub

  Private Sub btnInputFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInputFolder.Click
    Try
      ' On cancel, both the box and the stored setting stay as they were; on OK, the new path is
      ' written to SysCfg at once, not when the form closes.
      If ChooseFolder(txtInputFolder) Then InputFolder = txtInputFolder.Text
    Catch ex As Exception
      SysLog.ErrorMessage(ex)
    End Try
  End Sub

  Private Sub btnOutputFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputFolder.Click
    Try
      If ChooseFolder(txtOutputFolder) Then OutputFolder = txtOutputFolder.Text
    Catch ex As Exception
      SysLog.ErrorMessage(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Opens the folder dialog at the folder shown in the box; OK puts the choice in the box.
  ''' </summary>
  Private Function ChooseFolder(ByVal folderBox As TextBox) As Boolean
    Using dlg As New FolderBrowserDialog
      dlg.SelectedPath = folderBox.Text
      If dlg.ShowDialog(Me) <> DialogResult.OK Then Return False
      folderBox.Text = dlg.SelectedPath
      Return True
    End Using
  End Function

  Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
    Try
      Using about As New frmAbout
        about.ShowDialog(Me)
      End Using
    Catch ex As Exception
      SysLog.ErrorMessage(ex)
    End Try
  End Sub

  Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
    Me.Close()
  End Sub

End Class
