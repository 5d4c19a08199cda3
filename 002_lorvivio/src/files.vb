' Records audio into WAV files and computes MD5 hashes of files the user picks. openwr must run
' first: it creates a timestamped file in an existing recordings directory and writes a 44-byte
' header. dowrite then issues one asynchronous write at a time, and handlermethod records each
' completion. closewr waits for the last write and patches the size fields at offsets 4 and 40.
' The counters and the compl flag are shared state that keeps writes strictly sequential.
Imports System.Security.Cryptography


Module files
    Private fi As System.IO.FileInfo
    Private fd As System.IO.DirectoryInfo
    Private er As Integer
    Private fst As System.IO.FileStream

    Private myD1 As New AsyncCallback(AddressOf handlermethod)
    ''' <summary>
    ''' compl is False only while a write is in flight; lstat is the state passed with the last
    ''' issued write, and rstat is the state returned by the last finished one.
    ''' </summary>
    Private compl As Boolean, rstat, lstat As Integer
    Friend stat As Integer
    ''' <summary>
    ''' Both header arrays hold 48 bytes, but only the first 44 are written, and closewr later
    ''' rewrites the size fields in the file.
    ''' </summary>
    Friend Header44() As Byte = {&H52, &H49, &H46, &H46, &H24, &HFC, &H4C, &H0, &H57, &H41, &H56, &H45, &H66, &H6D, &H74, &H20, &H10, &H0, _
                                                &H0, &H0, &H1, &H0, &H1, &H0, &H44, &HAC, &H0, &H0, &H88, &H58, &H1, &H0, &H2, &H0, &H10, &H0, _
                                                &H64, &H61, &H74, &H61, &H0, &HFC, &H4C, &H0, &H0, &H0, &H0, &H0}
    Private b48() As Byte = {&H52, &H49, &H46, &H46, &HA4, &H5C, &H19, &H0, &H57, &H41, &H56, &H45, &H66, &H6D, &H74, &H20, &H10, &H0, _
                                                &H0, &H0, &H1, &H0, &H1, &H0, &H80, &HBB, &H0, &H0, &H0, &H77, &H1, &H0, &H2, &H0, &H10, &H0, _
                                                &H64, &H61, &H74, &H61, &H80, &H5C, &H19, &H0, &H0, &H0, &H0, &H0}
    ''' <summary>
    ''' Hashes the chosen file, shows the digest and copies it to the clipboard, and any failure is
    ''' only logged. Hex adds no leading zero, so a byte of 5 shows as 5 rather than 05; the spaces
    ''' keep the bytes apart.
    ''' </summary>
    Friend Sub ShowMd5Dialog()
        Dim data As System.IO.Stream, openFileDialog As OpenFileDialog
        Dim hash As MD5
        Dim by() As Byte, byi, i As Integer
        Dim mt, msg As String, ret As MsgBoxResult
        Try
            openFileDialog = New OpenFileDialog()
            openFileDialog.Filter = "All files (*.*)|*.*"
            openFileDialog.RestoreDirectory = True

            If (openFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then

                ' Open the selected file to read.
                data = openFileDialog.OpenFile()

                If (data IsNot Nothing) Then
                    ' Compute file's hash.
                    hash = New MD5CryptoServiceProvider()
                    by = hash.ComputeHash(data)
                    data.Close()
                    i = by.Length
                    mt = ""
                    For byi = 0 To i - 1
                        msg = Hex(by(byi))
                        mt += msg
                        If byi < (i - 1) Then mt += " "
                    Next byi
                    msg = "MD5 " + openFileDialog.SafeFileName + ControlChars.CrLf + mt
                    ret = MsgBox(msg, MsgBoxStyle.Information, "MD5 Calculator")
                    Clipboard.SetDataObject(mt)
                End If
            End If
        Catch EX As Exception
            Form5.elog("Error calculating MD5" + ControlChars.CrLf)
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string on success or a short error text. The name is built from the UTC
    ''' date and time with /, : and # removed.
    ''' </summary>
    Friend Function openwr(ByVal i44 As Boolean) As String
        Dim ts As DateTime, st As String
        ts = DateTime.UtcNow
        st = ts.ToShortDateString() + "_" + ts.ToShortTimeString()
        er = 0
        Try
            st = st.Replace("/", "")
            st = st.Replace(":", "")
            st = st.Replace("#", "")
            If (i44) Then
                st = "st44_" + st + ".wav"
            Else
                st = "st48_" + st + ".wav"
            End If
            ' stat starts at 1, so the first write carries state 1 while lstat and rstat both read
            ' 0, which lets dowrite's first check pass.
            stat = 1 : rstat = 0 : lstat = 0
            compl = True
            fd = New System.IO.DirectoryInfo("recordings")
            If Not fd.Exists Then
                Return "no directory"
            End If
            fi = New System.IO.FileInfo("recordings\" + st)
            fst = fi.Create()
            Dim ba() As Byte
            If i44 Then
                ba = Header44
            Else
                ba = b48
            End If
            fst.Write(ba, 0, 44)
        Catch ex As Exception
            er = 1
            Form1.allowrecord = False
            Form5.elog("uhnable to save Audio" + ControlChars.CrLf)
            Return "file error"
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Runs when BeginWrite finishes; storing that write's state in rstat lets dowrite confirm the
    ''' finished write is the one it last issued.
    ''' </summary>
    Friend Sub handlermethod(ByVal iar As IAsyncResult)
        rstat = CInt(iar.AsyncState)
        fst.EndWrite(iar)
        ' Set once the write has ended, so neither the next write nor closewr overlaps it.
        compl = iar.IsCompleted
    End Sub
    ''' <summary>
    ''' Allows only one write in flight: it refuses while the last issued state differs from the
    ''' last completed one, or while compl is False. If BeginWrite throws, compl is restored but
    ''' lstat does not advance.
    ''' </summary>
    Friend Function dowrite(ByVal mb() As Byte) As String
        If (lstat <> rstat) Then Return "async write error"
        If Not compl Then Return "async not completed"
        Try
            compl = False
            fst.BeginWrite(mb, 0, mb.Length, myD1, stat)
            lstat = stat
            stat += 1
        Catch exc As Exception
            compl = True
            Return "write error"
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Sizes assume every write was 8192 bytes and that lstat equals the write count. For 100
    ''' writes, the data size is 819200 and the field at offset 4 is 819236, each stored low byte
    ''' first.
    ''' </summary>
    Friend Sub closewr()
        Dim t As Long, ba() As Byte = New Byte(3) {}, st As Integer
        Do Until compl ' the last write may still be pending
            Threading.Thread.Sleep(1)
        Loop
        ' Byte split example: 819236 = 12*65536 + 128*256 + 36, so ba holds 36, 128, 12, 0.
        t = 36 + (lstat * 8192)
        fst.Seek(4, System.IO.SeekOrigin.Begin)
        st = Int(t / 16777216) : ba(3) = CByte(st) : t -= st * 16777216
        st = Int(t / 65536L) : ba(2) = CByte(st) : t -= st * 65536
        st = Int(t / 256) : ba(1) = CByte(st) : t -= st * 256
        ba(0) = CByte(t)
        fst.Write(ba, 0, 4)
        t = lstat * 8192
        fst.Seek(40, System.IO.SeekOrigin.Begin)
        st = Int(t / 16777216) : ba(3) = CByte(st) : t -= st * 16777216
        st = Int(t / 65536L) : ba(2) = CByte(st) : t -= st * 65536
        st = Int(t / 256) : ba(1) = CByte(st) : t -= st * 256
        ba(0) = CByte(t)
        fst.Write(ba, 0, 4)
        fst.Seek(0, System.IO.SeekOrigin.End)
        fst.Close()
    End Sub

End Module
