' Reads a 16-bit mono WAV file in the background and hands its samples out in blocks of 4096.
' OpenFile checks the 44-byte header and walks chunk headers until "data", keeping the first
' sample's offset in loc. rdahead starts a 25 ms timer whose ticks issue one asynchronous
' 8192-byte read at a time into an eight-slot byte ring. The read callback advances the write
' index wipt and ReadSamples consumes at wopt, with QueuedBlocks counting the filled slots between
' them.
Imports System.IO
Public Class wavrd
    Dim mfn As String
    Friend sname As String = ""
    Dim fi As FileInfo
    Dim fst As FileStream
    Friend ibuff(4095) As Int16
    Dim chunksize As Long
    Friend ErrorFlag As Int16 = 0
    ''' <summary>
    ''' Eight 8192-byte slots occupy indexes 0 to 65535.
    ''' </summary>
    Dim ldat(65536) As Byte
    Dim wipt As Int32
    Dim wopt As Int32
    Friend QueuedBlocks As Int32
    Friend overrange As Int32
    Dim wmyD1 As AsyncCallback = New AsyncCallback(AddressOf whandlermethod)
    ''' <summary>
    ''' Tag passed with each read and handed back to the callback in rstat; it runs 1 to 1024, then
    ''' wraps to 1.
    ''' </summary>
    Dim wstat As Integer
    Dim lstat As Integer
    Dim rstat As Integer
    ''' <summary>
    ''' False while a read is outstanding, so the timer never starts a second read into the ring.
    ''' </summary>
    Dim compl As Boolean
    Dim flen As Long
    Dim weof As Boolean
    Friend Sub New(ByVal fn As String)
        mfn = fn
        wstat = 1
        rstat = 0
        lstat = 0
        compl = True
    End Sub
    Friend Sub close()
        ' The timer stops first so no new read begins; setting weof lets ReadSamples return -1
        ' once the ring is empty.
        If Not IsNothing(tm) Then tm.Stop()
        If Not IsNothing(fst) Then
            weof = True
            fst.Close()
        End If
    End Sub
    Dim loc As Long
    Friend Sub ApplySeekPosition()
        fst.Position = loc
    End Sub
    Friend Sub whandlermethod(ByVal iar As IAsyncResult)
        rstat = CType(iar.AsyncState, Int32)
        ' Next, we call EndRead to get back the result of
        ' the read, passing the IAsyncResult instance.
        Dim bts As Int32
        Try
            bts = fst.EndRead(iar)
        Catch exp As ObjectDisposedException
            ' close ran while this read was pending.
            Exit Sub
        End Try
        ' What the read did not fill is cleared, so a short last block ends in silence, not in
        ' samples of an earlier pass through the ring.
        Array.Clear(ldat, wipt * 8192 + bts, 8192 - bts)
        ' The write index moves on once the slot holds data; masking with 7 keeps it in 0 to 7.
        If bts > 0 Then
            wipt = wipt + 1
            wipt = wipt And 7
            Threading.Interlocked.Increment(QueuedBlocks)
        End If
        If bts <> 8192 Then
            weof = True
        End If
        ' Set last, so the next read never starts into the slot just filled.
        compl = iar.IsCompleted
        If Not compl Then ErrorFlag = 1
    End Sub
    Friend Function ReadSamples() As Int32
        Dim i2 As Int32 = 8192
        Dim retval As Int32 = 0
        ' -1 means the file ended and every queued block was consumed; 0 only means the next block
        ' has not arrived yet.
        If weof And wipt = wopt Then Return -1
        If wipt = wopt Then Return 0
        retval = 8192
        Dim cnt As Int16 = 0
        ' j runs 0 to 8190, so the 8192 bytes of one slot become 4096 little-endian samples in
        ' ibuff(0) to ibuff(4095).
        For j = 0 To retval - 2 Step 2
            ibuff(j / 2) = System.BitConverter.ToInt16(ldat, wopt * 8192 + j)
            ' Only samples above 30000 raise overrange to 5; nothing in this class lowers it
            ' again.
            If ibuff(j / 2) > 30000 Then overrange = 5
            cnt += 1
        Next
        Threading.Interlocked.Decrement(QueuedBlocks)
        wopt = wopt + 1
        wopt = wopt And 7
        Return (retval)
    End Function
    Private WithEvents tm As Timer
    Private Sub Thand(ByVal sender As Object, ByVal e As EventArgs) Handles tm.Tick
        If weof Then
            tm.Stop()
        Else
            If Not compl Then Exit Sub
            ' With at most one read outstanding, no more than five slots are ever filled, so wipt
            ' stays clear of the slot wopt is reading.
            If QueuedBlocks <= 4 Then
                Dim iar As IAsyncResult
                compl = False
                iar = fst.BeginRead(ldat, wipt * 8192, 8192, wmyD1, wstat)
                lstat = wstat
                If wstat < 1024 Then
                    wstat = wstat + 1
                Else
                    wstat = 1
                End If
            End If
        End If

    End Sub

    Friend Function rdahead() As Boolean
        tm = New Timer
        tm.Interval = 25
        tm.Start()
        ' DoEvents lets timer ticks and read callbacks run; the loop ends once three blocks are
        ' queued or the file ended, and True means it ended during this prefill.
        Do While QueuedBlocks <= 2 And Not weof
            Application.DoEvents()
        Loop
        Return weof
    End Function

    Friend Function OpenFile() As String     'called to open file
        ErrorFlag = 0
        Dim Fh As Int32
        Dim bufh() As Byte
        Dim bytesred As Int32
        Dim ext As String
        Dim chunkname As String
        Try
            fi = New FileInfo(mfn)
            If Not fi.Exists Then
                ErrorFlag = 1
                Return ("file not found")
            End If
            fst = fi.OpenRead
        Catch exp As Exception
            ErrorFlag = 1


            Form5.elog("Can't find " + mfn + vbCrLf)


            Return ("file error")
        End Try
        sname = fi.Name
        flen = fi.Length
        If flen < 100 Then
            ErrorFlag = 1
            Return ("invalid file")
        End If
        ' bufh gets 45 elements, but only the 44 header bytes are read.
        Fh = 44
        ReDim bufh(Fh)
        Try
            bytesred = fst.Read(bufh, 0, Fh)
            If bytesred <> Fh Then
                ErrorFlag = 1
                Return ("no file")
            End If
            ' Byte 22 is the low byte of the channel count and byte 34 the low byte of bits per
            ' sample.
            If bufh(22) <> 1 Then
                ErrorFlag = 1
                Return ("Must be Mono")
            End If
            If bufh(34) <> 16 Then
                ErrorFlag = 1
                Return ("Must be 16 bit samples")
            End If
            ' The rate is bytes 24 to 27, most significant first; for 44100 they are 44 AC 00 00,
            ' and Hex gives "0"+"0"+"AC"+"44" = "00AC44".
            ext = Hex(bufh(27)) + Hex(bufh(26)) + Hex(bufh(25)) + Hex(bufh(24))
            If Form1.mysetis44 Then
                If ext <> "00AC44" Then
                    ErrorFlag = 1
                    Return ("only 44100")
                End If
            Else
                If ext <> "00BB80" Then
                    ErrorFlag = 1
                    Return ("only 48000")
                End If
            End If
            ext = bufh(36).ToString + " " + bufh(37).ToString + " " + bufh(38).ToString + " " + bufh(39).ToString
            ' Little-endian chunk size from bytes 40 to 43, the body length of the chunk named at
            ' 36.
            chunksize = bufh(43) * &H1000000 + bufh(42) * &H10000 + bufh(41) * &H100 + bufh(40)
            chunkname = Chr(bufh(36)) + Chr(bufh(37)) + Chr(bufh(38)) + Chr(bufh(39))
            Dim ccnt As Integer
            ' At most five chunk names are examined; on "data", loc holds the offset just past its
            ' header, where the samples begin.
            For ccnt = 0 To 4
                loc = fst.Position
                If chunkname = "data" Then
                    ErrorFlag = 0
                    Return ""
                End If
                Try
                    ' For example, a chunk of size 25 is skipped as 26 bytes.
                    fst.Seek(chunksize + (chunksize And 1), SeekOrigin.Current) ' an odd-sized chunk has a pad byte
                    bytesred = fst.Read(bufh, 0, 8)
                Catch exps As Exception
                    ErrorFlag = 1
                    Return ("error read ext")
                End Try
                If bytesred <> 8 Then
                    ErrorFlag = 1
                    Return ("can't read ext")
                End If
                ext = bufh(0).ToString + " " + bufh(1).ToString + " " + bufh(2).ToString + " " + bufh(3).ToString
                chunksize = bufh(7) * &H1000000 + bufh(6) * &H10000 + bufh(5) * &H100 + bufh(4)
                chunkname = Chr(bufh(0)) + Chr(bufh(1)) + Chr(bufh(2)) + Chr(bufh(3))
            Next
        Catch exp As Exception
            ErrorFlag = 1
            Form5.elog("Can't read " + fi.Name + vbCrLf)
            Return ("file error")
        End Try

        ' Reached when none of the examined chunk names was "data".
        ErrorFlag = 1
        Return "couldn't find ext 'data'"
    End Function
End Class
