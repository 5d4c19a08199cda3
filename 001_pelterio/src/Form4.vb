''' <summary>
''' Ticker: shows the band of the waterfall between rows mtop and mtop + 150, unrolled from
''' _columnX so the newest column is at the right, as Form1's scrolling paint does.
''' </summary>
Public Class Form4
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles PictureBox1.Paint
        Dim x As Integer = Form1._columnX
        Dim r As New Rectangle(x, Form1.mtop, 600 - x, 151)
        If r.Width > 0 Then e.Graphics.DrawImage(Form1._spectrumBitmap, 0, 0, r, GraphicsUnit.Pixel)
        r = New Rectangle(0, Form1.mtop, x, 151)
        If r.Width > 0 Then e.Graphics.DrawImage(Form1._spectrumBitmap, 600 - x, 0, r, GraphicsUnit.Pixel)
    End Sub
End Class
