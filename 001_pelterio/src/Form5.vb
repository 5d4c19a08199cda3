''' <summary>
''' Error log. elog adds a line and makes Form1's hidden Errors menu item visible; the log starts
''' with Form1's startup notes (estr). Closing only hides it, so the log is kept.
''' </summary>
Public Class Form5
    Friend Sub elog(ByVal s As String)
        TextBox1.AppendText(s)
        Form1.ErrorsToolStripMenuItem.Visible = True
    End Sub

    Private Sub Form5_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        TextBox1.Text = Form1.estr & TextBox1.Text
    End Sub

    Private Sub Form5_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
