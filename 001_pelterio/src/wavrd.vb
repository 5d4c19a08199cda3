Option Strict Off
Option Explicit On 
Imports System.IO

Public Class wavrd
    Dim mfn As String
    Friend sname As String = ""
    Private fi As FileInfo
    Friend _stream As FileStream
    Friend ibuff(4095) As Short 'had buff
    Private chunksize As Long
    Friend _errorCode As Short = 0
    Private ldat(65536) As Byte
    Private wipt As Integer
    Private wopt As Integer
    Friend _pendingCount As Integer 'had # in buff
    Friend overrange As Integer
    Private wmyD1 As New System.AsyncCallback(AddressOf whandlermethod)
    Private wstat As Integer
    Private lstat As Integer
    Private rstat As Integer
    Private compl As Boolean
    Private flen As Long
    Private weof As Boolean
    Dim is11025 As Boolean = False

    Friend Sub New(ByVal fn As String)
        mfn = fn
        wstat = 1
        rstat = 0
        lstat = 0
        compl = True
    End Sub

    Friend Sub close()
        If Not IsNothing(tm) Then tm.Stop()
        If Not IsNothing(_stream) Then
            ' Set before closing so the timer stops issuing reads.
            weof = True
            _stream.Close()
        End If
    End Sub

    Private loc As Long
    Friend Sub SeekToPosition()
        _stream.Position = loc
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread when BeginRead finishes. The slot is counted once EndRead has
    ''' returned, and only when the read brought data; any read shorter than the request marks end
    ''' of file. compl is set last, so the next read never starts into the slot just filled.
    ''' </summary>
    Friend Sub whandlermethod(ByVal iar As System.IAsyncResult)
        Dim rr As Integer
        rstat = CType(iar.AsyncState, Integer)
        Try
            rr = _stream.EndRead(iar)
        Catch ex As ObjectDisposedException
            ' close ran while this read was pending.
            Exit Sub
        End Try
        ' What the read did not fill is cleared, so a short last block ends in silence, not in
        ' samples of an earlier pass through the ring.
        Array.Clear(ldat, wipt * 8192 + rr, 8192 - rr)
        If rr > 0 Then
            wipt = wipt + 1 : wipt = wipt And 7
            Threading.Interlocked.Increment(_pendingCount)
        End If
        If is11025 Then
            If (rr <> 2048) Then weof = True
        Else
            If rr <> 8192 Then weof = True
        End If
        compl = iar.IsCompleted
        If Not compl Then _errorCode = 1
    End Sub

    Friend Function ReadSample() As Integer
        Dim i As Integer
        Dim rr As Integer = 0

        ' Returns -1 once the file has ended and the ring is empty, and 0 when no block is ready
        ' yet.
        If weof And wipt = wopt Then Return -1
        If wipt = wopt Then Return 0
        If is11025 Then
            Dim i2 As Short = 0 : rr = 2048 : Array.Clear(ibuff, 0, 4096)
            For i = 0 To rr - 2 Step 2
                ibuff(i2) = BitConverter.ToInt16(ldat, wopt * 8192 + i)
                If ibuff(i2) > 30000 Then overrange = 5
                ' Each 11025 sample lands on every 4th index, leaving zeros between, so 1024
                ' samples fill all 4096 entries.
                i2 += 4S
            Next
        Else
            rr = 8192 'readsize
            For i = 0 To rr - 2 Step 2
                ibuff(i / 2) = BitConverter.ToInt16(ldat, wopt * 8192 + i)
                If ibuff(i / 2) > 30000 Then overrange = 5
            Next
        End If
        Threading.Interlocked.Decrement(_pendingCount)
        wopt = wopt + 1 : wopt = wopt And 7
        ' After the loop i equals rr, so a filled block returns 8192 or 2048.
        Return i
    End Function
    Dim WithEvents tm As System.Windows.Forms.Timer
    ''' <summary>
    ''' Runs on the UI thread, so reads only start while messages are pumped. Only one read is
    ''' outstanding at a time, because compl is cleared here and set again in the callback.
    ''' </summary>
    Private Sub Thand(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tm.Tick
        If weof Then
            tm.Stop()
            Exit Sub
        End If
        If Not compl Then Exit Sub
        ' Stops issuing reads while more than 4 of the 8 ring slots hold unread data, so the
        ' writer never overtakes the reader.
        If _pendingCount > 4 Then Exit Sub
        compl = False

        Dim r As IAsyncResult
        If is11025 Then
            ' At 11025 only 2048 bytes (1024 samples) go into each 8192-byte slot; ReadSample
            ' spreads them to 4096 samples.
            r = _stream.BeginRead(ldat, wipt * 8192, 2048, wmyD1, wstat)
        Else
            r = _stream.BeginRead(ldat, wipt * 8192, 8192, wmyD1, wstat)
        End If
        lstat = wstat
        If wstat >= 1024 Then wstat = 1 Else wstat += 1
    End Sub
    Friend Function rdahead() As Boolean
        tm = New System.Windows.Forms.Timer
        tm.Interval = 25
        tm.Start()
        ' The Forms timer only ticks while messages are pumped. Waits until more than 2 blocks are
        ' queued or the file ends.
        Do Until (_pendingCount > 2) Or weof
            System.Windows.Forms.Application.DoEvents()
        Loop
        Return weof
    End Function
    Friend Function OpenFile() As String
        Dim by() As Byte
        Dim rlen As Int32
        Dim rr As Integer
        Dim fra As String
        Dim ichunk As String

        _errorCode = 0

        Try
            fi = New FileInfo(mfn)
            If Not fi.Exists Then
                _errorCode = 1
                Return "file not found"
            End If
            _stream = fi.OpenRead
        Catch ex As Exception
            _errorCode = 1
            Form5.elog("Can't find " & mfn & vbCrLf)
            Return "file error"
        End Try
        sname = fi.Name
        flen = fi.Length
        If flen < 100 Then
            _errorCode = 1
            Return "invalid file"
        End If
        rlen = 44
        ReDim by(rlen)

        Try
            rr = _stream.Read(by, 0, rlen)
            If rr <> rlen Then _errorCode = 1 : Return "no file"
            If by(22) <> 1 Then
                _errorCode = 1 : Return "Must be Mono"
            End If
            If by(34) <> 16 Then
                _errorCode = 1 : Return "Must be 16 bit samples"
            End If
            fra = Hex$(by(27)) & Hex$(by(26)) & Hex$(by(25)) & Hex$(by(24))
            Dim framerate As Integer = -1
            Try
                framerate = System.Convert.ToInt32(fra, 16)
            Catch e As Exception
                framerate = -1
            End Try
            If framerate < 0 Then
                _errorCode = 1 : Return "Invalid .wav sample rate"
            End If
            ' Sample rate bytes 24-27 run high to low. 44100 is 0x00AC44, which gives
            ' "0"+"0"+"AC"+"44" = "00AC44".
            If (fra <> "00AC44") And (fra <> "002B11") Then
                _errorCode = 1 : Return "rate " & framerate.ToString & "?" & vbCrLf & "only 11025 or 44100"
            End If
            If fra = "002B11" Then is11025 = True

            fra = CStr(by(36)) & " " & CStr(by(37)) & " " & CStr(by(38)) & " " & CStr(by(39))
            chunksize = by(43) * 16777216 + by(42) * 65536 + by(41) * 256 + by(40)  'length of chunk
            ichunk = Chr(by(36)) & Chr(by(37)) & Chr(by(38)) & Chr(by(39))
            ' Checks at most 5 chunk headers, skipping each body by its size and the pad byte
            ' that follows an odd one. loc keeps the position just after the "data" header, where
            ' the samples start.
            For i As Int32 = 0 To 4 'chunk must be within 4
                loc = _stream.Position 'seek loc
                If ichunk = "data" Then _errorCode = 0 : Return ""

                Try
                    _stream.Seek(chunksize + (chunksize And 1), SeekOrigin.Current)
                    rr = _stream.Read(by, 0, 8) 'read up to "data" length
                Catch ex As Exception
                    _errorCode = 1 : Return "error read ext"
                End Try
                If rr <> 8 Then _errorCode = 1 : Return "can't read ext"

                fra = CStr(by(0)) & " " & CStr(by(1)) & " " & CStr(by(2)) & " " & CStr(by(3))
                chunksize = by(7) * 16777216 + by(6) * 65536 + by(5) * 256 + by(4)  'length of chunk
                ichunk = Chr(by(0)) & Chr(by(1)) & Chr(by(2)) & Chr(by(3))
            Next
        Catch ex As Exception
            _errorCode = 1
            Form5.elog("Can't read " & fi.Name & vbCrLf)
            Return "file error"
        End Try
        _errorCode = 1
        Return "couldn't find ext 'data'"
    End Function

End Class
