Imports System.IO.Hashing

''' <summary>
''' CRC-32 of files: rcrc for the program's own .exe (shown in About), fcrc for a chosen file.
''' </summary>
Module CrcChecker
    ''' <summary>
    ''' Puts the CRC-32 of the file, as 8 hex digits, into hash. False when the file can't be read.
    ''' </summary>
    Friend Function rcrc(ByVal fileName As String, ByRef hash As String) As Boolean
        Try
            Using data As New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Dim crc As New Crc32()
                crc.Append(data)
                hash = crc.GetCurrentHashAsUInt32().ToString("X8")
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Friend Sub fcrc()
        Dim openFileDialog As New OpenFileDialog()
        Dim mt As String = ""
        openFileDialog.Filter = "All files (*.*)|*.*"
        openFileDialog.RestoreDirectory = True
        If openFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        If rcrc(openFileDialog.FileName, mt) Then
            MsgBox("CRC32 " + openFileDialog.SafeFileName + ControlChars.CrLf + mt, MsgBoxStyle.Information, "CRC32 Calculator")
            Clipboard.SetDataObject(mt)
        Else
            Form5.elog("Error calculating CRC32" + ControlChars.CrLf)
        End If
    End Sub
End Module
