Imports System.Text

Friend Class frmErrorMsg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by ShowException before ShowDialog; Load and Details both read it, so the form has to be
    ''' shown through ShowException or they dereference Nothing.
    ''' </summary>
    Private Exception As Exception

    Private DetailsExpanded As Boolean

    ''' <summary>
    ''' Builds the summary from the outer message, then each inner message down the chain, joined by
    ''' " - "; an outer "A" wrapping "B" gives "A - B".
    ''' </summary>
    Private Sub frmErrorMsg_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Replaces the CenterScreen value that ShowException sets, because Load runs later, inside
        ' ShowDialog.
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        lblErrMsg.Text = "An error has occurred:" & vbCrLf & vbCrLf
        lblErrMsg.Text &= Exception.Message
        Dim ex As Exception = Exception.InnerException
        Do While Not ex Is Nothing
            lblErrMsg.Text &= " - " & ex.Message
            ex = ex.InnerException
        Loop
    End Sub

    ''' <summary>
    ''' Stores the exception, sizes the form to its collapsed height of 190, and blocks until the
    ''' dialog closes.
    ''' </summary>
    Public Sub ShowException(ByVal ex As Exception)
        Exception = ex
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Height = 190
        Me.Width = 446
        Me.ShowDialog()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetails.Click
        ' Each click flips the form between the collapsed height (190) and the expanded height
        ' (400).
        DetailsExpanded = Not DetailsExpanded
        Me.Details()
    End Sub

    Private Sub Details()
        txtDetails.Visible = DetailsExpanded
        btnCopy.Visible = DetailsExpanded
        If DetailsExpanded Then
            Me.Height = 400
            ' Rebuilt from the stored exception on every expand.
            txtDetails.Text = GetDetails(Exception)
        Else
            Me.Height = 190
        End If
    End Sub

    ''' <summary>
    ''' Reports only the first inner exception; deeper ones appear in the summary label but not
    ''' here.
    ''' </summary>
    Private Function GetDetails(ByVal ex As Exception) As String
        Dim sb As New StringBuilder
        sb.AppendLine("Source: " & ex.Source)
        sb.AppendLine("Message: " & ex.Message)
        sb.AppendLine("StackTrace: " & ex.StackTrace)
        If Not ex.InnerException Is Nothing Then
            sb.AppendLine("--- Inner Exception ---")
            sb.AppendLine("Source: " & ex.InnerException.Source)
            sb.AppendLine("Message: " & ex.InnerException.Message)
            sb.AppendLine("StackTrace: " & ex.InnerException.StackTrace)
        End If
        Return sb.ToString
    End Function

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        ' Clipboard errors are swallowed, so a failed copy gives no message.
        Try
            My.Computer.Clipboard.Clear()
        Catch _ex As Exception
        End Try
        Try
            My.Computer.Clipboard.SetText(txtDetails.Text)
        Catch _ex As Exception
        End Try
    End Sub

End Class
