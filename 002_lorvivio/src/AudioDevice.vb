' Moves 16-bit PCM between the sound card and the rest of the program through two eight-slot ring
' buffers. Capture runs in stereo at 44100 or 48000 Hz. Each DataReady block is cut down to one
' channel, or to half of left minus right, and stored as an 8192-byte slot that readbuf later
' hands out as 4096 shorts. Playback runs in mono at a quarter of that rate: addtobuf queues
' 2048-byte blocks, and the device's done messages pull each next block through wrbuff. startsound
' must run first to open both devices.
Imports System
Imports WinMM

Module AudioDevice
    Dim WithEvents wi As WaveIn ' global so it stays alive
    Dim WithEvents wo As WaveOut
    ''' <summary>
    ''' Capture ring of eight 8192-byte slots (4096 samples each). wi_DataReady writes at slot
    ''' rec_ipt and readbuf reads at rec_opt; both indices wrap with And 7.
    ''' </summary>
    Dim drbuff(65536) As Byte
    Dim tst As Integer = 0
    Dim rec_ipt As Integer = 0
    Dim rec_opt As Integer = 0
    Dim rec_cnt As Integer = 0
    Friend is_left, is_diff As Boolean
    Friend overrange As Integer
    Dim playing, capturing As Boolean
    ''' <summary>
    ''' Bit 1 is set when output fails to open and bit 2 when input fails; startsound closes both
    ''' devices only when both bits are set.
    ''' </summary>
    Dim err As Integer = 0
    Dim mr As Integer
    Friend stopped As Boolean
    Friend endplay As Short = 0
    ''' <summary>
    ''' Playback ring of eight 2048-byte blocks, filled at ipt by addtobuf and drained at opt by
    ''' wrbuff; play_cnt counts the blocks not yet sent to the device.
    ''' </summary>
    Dim buff(16383) As Byte
    Dim ipt, opt, tmppt As Integer
    Dim sndobuf(2047) As Byte
    Friend play_cnt As Integer
    Friend BufferDone As Boolean
    Friend Function geterr() As Integer
        Return err
    End Function
    Private Sub wi_DataReady(ByVal sender As Object, ByVal e As DataReadyEventArgs) Handles wi.DataReady
        Dim buffer As Byte() = e.Data, bs As Short, lss, lds As Integer
        Dim iptr, optr, i As Integer
        Dim ky As Short

        lss = buffer.Length
        If lss < 1 Then Exit Sub
        optr = rec_ipt * 8192
        ' A short block leaves the rest of the slot at zero, so it cannot hold samples from eight
        ' blocks earlier.
        If lss < 16384 Then System.Array.Clear(drbuff, optr, 8192)
        ' Frames are four bytes, left then right. Starting at byte 2 takes the right channel
        ' unless is_left moves the start to 0.
        iptr = 2
        If is_diff Then
            iptr = 0
            For i = 0 To 4096
                If iptr >= lss Then Exit For
                bs = BitConverter.ToInt16(buffer, iptr) : iptr += 2
                ky = BitConverter.ToInt16(buffer, iptr) : iptr += 2
                ' Example: inputs of 20000 and -20000 give 20000. Results beyond plus or minus
                ' 30000 are clipped and flagged in overrange.
                lds = (CInt(bs) - ky) / 2
                If lds > 30000 Then lds = 30000 : overrange = 5
                If lds < -30000 Then lds = -30000 : overrange = 5
                ky = CShort(lds)
                drbuff(optr) = CByte(ky And &HFF) : optr += 1
                drbuff(optr) = CByte((ky >> 8) And &HFF) : optr += 1
            Next
        Else
            If is_left Then iptr = 0
            For i = 0 To 4095
                If iptr >= lss Then Exit For
                drbuff(optr) = buffer(iptr)
                drbuff(optr + 1) = buffer(iptr + 1)
                optr += 2
                iptr += 4
            Next
        End If
        rec_ipt += 1 : rec_ipt = rec_ipt And 7 : rec_cnt += 1
    End Sub
    ''' <summary>
    ''' Returns 0 when the reader has caught up with the writer. Otherwise it copies one slot into
    ''' bbuf, which must hold 8192 bytes, converts it into 4096 shorts in buf and returns 4096.
    ''' </summary>
    Friend Function readbuf(ByRef buf() As Short, ByRef bbuf() As Byte) As Integer
        Dim i, xcnt, ds, dsp As Integer, ks As Short
        If rec_ipt = rec_opt Then Return 0
        xcnt = 8192
        dsp = rec_opt * 8192
        System.Array.ConstrainedCopy(drbuff, dsp, bbuf, 0, 8192)
        ds = 0
        For i = 0 To xcnt - 2 Step 2
            ks = BitConverter.ToInt16(bbuf, i) : If ks > 30000 Then overrange = 5
            buf(ds) = ks : ds += 1
        Next
        rec_opt += 1 : rec_opt = rec_opt And 7 : rec_cnt -= 1
        Return 4096
    End Function
    Friend Sub start_record()
        rec_opt = 0 : rec_ipt = 0 : rec_cnt = 0
        If (Not IsNothing(wi)) Then wi.Start() : capturing = True
    End Sub
    Friend Sub end_capture()
        rec_opt = 0 : rec_ipt = 0 : rec_cnt = 0
        If (Not IsNothing(wi)) Then wi.Stop()
        capturing = False
    End Sub
    Friend Sub stop_play()
        playing = False : BufferDone = False
        If (Not IsNothing(wo)) Then wo.Stop()
        ipt = 0 : opt = 0 : play_cnt = 0
    End Sub
    Friend Sub setvol(ByVal vs As Single)
        Dim newvol As Volume
        If (IsNothing(wo)) Then Exit Sub
        newvol.Left = vs : newvol.Right = vs
        wo.Volume = newvol
    End Sub
    Friend Sub startsound()
        initplay() : initrecord()
        If err = 3 Then
            If (Not IsNothing(wo)) Then wo.Stop() : wo.Close()
            If (Not IsNothing(wi)) Then wi.Stop() : wi.Close()
        End If
    End Sub
    Private Sub initplay()
        Dim dv As Integer, wofmt As WaveFormat
        Dim chan As Short, bps As Short, sr As Integer
        playing = False : ipt = 0 : opt = 0 : play_cnt = 0
        wofmt = New WaveFormat()
        ' The output rate is a quarter of the capture rate set in initrecord (44100/4 or 48000/4).
        chan = 1 : bps = 16 : sr = 11025 : If Form1.mysetis44 = False Then sr = 12000
        wofmt.FormatTag = WaveFormatTag.Pcm
        wofmt.Channels = chan
        wofmt.BitsPerSample = bps
        wofmt.SamplesPerSecond = sr
        dv = WaveOut.Devices.Count
        If (My.Settings.WaveOutDevice < dv) Then
            dv = My.Settings.WaveOutDevice
        Else : dv = 0
        End If
        Dim newvol As Volume
        Try
            wo = New WaveOut(dv)
            If (wo.SupportsFormat(wofmt)) Then
                wo.Open(wofmt)
                newvol.Left = 1.0 : newvol.Right = 1.0 : wo.Volume = newvol
                wo.Pause()
            Else
                err = err Or 1
            End If
        Catch ex As Exception
            err = err Or 1 : Form5.elog("Wave out error" + vbCrLf)
        End Try
    End Sub
    Private Sub initrecord()
        Dim dv As Integer, wifmt As WaveFormat
        Dim chan As Short, bps As Short, sr As Integer, WIC As WaveInDeviceCaps
        WIC = New WinMM.WaveInDeviceCaps()
        wifmt = New WaveFormat()
        chan = 2 : bps = 16 : sr = 44100 : If Form1.mysetis44 = False Then sr = 48000
        wifmt.FormatTag = WaveFormatTag.Pcm
        wifmt.Channels = chan
        wifmt.BitsPerSample = bps
        wifmt.SamplesPerSecond = sr
        dv = WaveIn.Devices.Count
        If (My.Settings.WaveInDevice < dv) Then
            dv = My.Settings.WaveInDevice
        Else : dv = 0
        End If
        Try
            wi = New WaveIn(dv)
            If (wi.SupportsFormat(wifmt)) Then
                wi.Open(wifmt)
                wi.BufferSize = 4096
                wi.BufferQueueSize = 32
            Else
                err = err Or 2
            End If
        Catch ex As Exception
            err = err Or 2 : Form5.elog("Wave in error" + vbCrLf)
        End Try
    End Sub
    Public Sub addtobuf(ByRef dat() As Byte)
        tmppt = ipt
        System.Array.Copy(dat, 0, buff, ipt * 2048, 2048)
        ipt += 1 : ipt = ipt And 7
        play_cnt += 1
        ' Output is opened paused. Once more than four blocks are queued, opt is set four slots
        ' behind the block just stored, so the five newest blocks play in order: three go to the
        ' device now and the rest follow on done messages. Example: storing at slot 2 gives opt =
        ' -2 + 8 = 6, so slots 6, 7 and 0 are written and play_cnt drops from 5 to 2.
        If (playing = False) And (play_cnt > 4) Then
            wo.Pause()
            play_cnt = 5
            opt = tmppt - 4 : If opt < 0 Then opt += 8
            wrbuff() : wrbuff() : wrbuff()
            wo.Resume() : playing = True
        End If
    End Sub
    Public Sub wrbuff()
        ' Running out of blocks clears playing, so later addtobuf calls gather five blocks again
        ' before sound resumes.
        If play_cnt = 0 Then play_cnt = 0 : playing = False : Exit Sub
        If opt = ipt Then play_cnt = 0 : playing = False : Exit Sub
        System.Array.Copy(buff, opt * 2048, sndobuf, 0, 2048)
        opt += 1 : opt = opt And 7 : play_cnt -= 1
        wo.Write(sndobuf) : BufferDone = False
    End Sub
    Private Sub wo_MessageReceived(ByVal sender As Object, ByVal e As WaveOutMessageReceivedEventArgs) Handles wo.MessageReceived
        ' The Windows waveOut done message means a queued buffer has finished, so one more block
        ' is fed to keep the queue filled.
        Const MM_WOM_DONE As Integer = &H3BD
        Dim m As Integer = CInt(e.Message)
        If (m <> MM_WOM_DONE) Then Exit Sub
        BufferDone = True
        If playing Then
            wrbuff()
        End If
    End Sub
End Module
