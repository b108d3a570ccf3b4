' About dialog that centers itself on load, shows the assembly's four-part version number, and
' opens a web page when the link label is clicked.
Imports System.Data.OleDb

Friend Class frmAbout
  Inherits System.Windows.Forms.Form

  '------------------------VARIABLES LOCALES---------------
  Public CopyRightText As String

  Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    CenterToScreen()
    Try
      ' The wait cursor covers the fill. The Finally block restores the default cursor even if
      ' filling fails, and any error goes to the shared log.
      Me.Cursor = Cursors.WaitCursor
      Call FillAboutInfo()
    Catch ex As Exception
      SysLog.ErrorMessage(ex)
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  Private Sub FillAboutInfo()
    dgrAboutInfo.ClearSelection()
    lblVersion.Text = String.Format("Version {0}.{1}.{2}.{3}", My.Application.Info.Version.Major.ToString, My.Application.Info.Version.Minor.ToString, My.Application.Info.Version.Build.ToString, My.Application.Info.Version.Revision.ToString)
  End Sub


  Private Sub lblWebSite_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebSite.LinkClicked
    Process.Start("http://www.vendor.example")
  End Sub

End Class
