''' <summary>
''' About: program name and version, the CRC-32 of the program file and the average CPU use.
''' </summary>
Public Class Form3
    Private Sub Form3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        With My.Application.Info
            Label1.Text = .Title & " " & .Version.ToString & vbCrLf & "CRC32 " & Form1.ishash & vbCrLf & "cpu " & Form1.ulabel
        End With
    End Sub
End Class
