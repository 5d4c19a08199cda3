' Captures 16-bit stereo audio at 44100 or 48000 Hz, reduces each frame to one mono sample, and
' hands the samples out in blocks of 4096. It also plays 16-bit mono blocks at 11025 or 12000 Hz.
' startsound opens both devices. The capture DataReady handler fills an eight-slot ring that
' readbuf drains, using rec_ipt as the write slot and rec_opt as the read slot. Playback uses a
' second eight-slot ring: addtobuf stores blocks and starts output once five are queued, and after
' that each WriteDone message calls wrbuff for the next block. Open failures are recorded as bits
' in err and read through geterr.
Option Explicit On

Module AudioIo

    Private WithEvents wi As WinMM.WaveIn
    Private WithEvents wo As WinMM.WaveOut
    ''' <summary>
    ''' Eight 2048-byte playback slots, written at ipt by addtobuf and read at opt by wrbuff, with
    ''' both indices wrapped by And 7.
    ''' </summary>
    Private buff(0 To 16383) As Byte
    Private sndobuf(0 To 2047) As Byte
    ''' <summary>
    ''' Eight 8192-byte capture slots, each holding 4096 mono 16-bit samples; 8 × 8192 = 65536
    ''' bytes.
    ''' </summary>
    Private drbuff(0 To 65536) As Byte
    Private tst As Integer = 0
    Friend is_left, is_diff As Boolean
    Friend overrange As Integer
    Private rec_ipt As Integer = 0
    Private rec_opt As Integer = 0
    Private rec_cnt As Integer = 0
    Private playing As Boolean
    Private capturing As Boolean
    Private mr As Integer
    Friend stopped As Boolean
    Private ipt, opt, tmppt As Integer
    Friend play_cnt As Integer
    Friend DataRequested As Boolean
    ''' <summary>
    ''' Bit 1 is set when the playback device cannot open and bit 2 when the capture device cannot;
    ''' bits are only OR-ed in, never cleared in this module.
    ''' </summary>
    Private err As Integer = 0
    Friend endplay As Short = 0

    Friend Function geterr() As Integer
        Return err
    End Function
    Private Sub wi_DataReady(ByVal sender As Object, ByVal e As WinMM.DataReadyEventArgs) Handles wi.DataReady
        Dim mb, i As Integer
        Dim buff() As Byte
        Dim l As Integer
        Dim totcnt As Integer
        Dim snd1, snd2 As Short


        buff = e.Data
        l = buff.Length

        If l < 1 Then Exit Sub

        ' Starting at byte 2 takes the second channel of each 4-byte stereo frame; is_left moves
        ' the start to byte 0.
        i = 2
        totcnt = rec_ipt * 8192

        ' A short block clears its slot first, so the unfilled tail reads back as zeros.
        If l < 16384 Then
            Array.Clear(drbuff, totcnt, 8192)
        End If

        If is_diff Then
            i = 0
            For mb = 0 To 4096
                If i >= l Then
                    Exit For
                End If
                Dim ds, mx As Integer
                snd1 = BitConverter.ToInt16(buff, i)
                i += 2
                snd2 = BitConverter.ToInt16(buff, i)
                i += 2
                ' CInt rounds the halved difference to the nearest value, going to even on .5.
                ' Values past +/-30000 are clamped and set overrange to 5.
                ds = CInt((CInt(snd1) - snd2) / 2)
                ' Example: snd1 = 30000 and snd2 = -32000 give 31000, which is clamped to 30000.
                mx = ds
                If mx > 30000 Then
                    mx = 30000
                    overrange = 5
                End If
                If mx < -30000 Then
                    mx = -30000
                    overrange = 5
                End If
                snd1 = CShort(mx)
                ' The low byte is stored first, matching what BitConverter.ToInt16 reads back in
                ' readbuf on little-endian hardware.
                drbuff(totcnt) = CByte(snd1 And &HFF)
                totcnt += 1
                drbuff(totcnt) = CByte((snd1 >> 8) And &HFF)
                totcnt += 1
            Next
        Else
            If is_left Then
                i = 0
            End If
            For mb = 0 To 4095
                If i >= l Then

                    Exit For
                End If
                drbuff(totcnt) = buff(i)
                drbuff(totcnt + 1) = buff(i + 1)
                totcnt += 2

                i += 4
            Next
        End If
        rec_ipt += 1
        ' And 7 keeps the slot index in 0 to 7, so slot 7 is followed by slot 0.
        rec_ipt = rec_ipt And 7
        rec_cnt += 1


    End Sub
    ''' <summary>
    ''' Copies the oldest filled slot into bbuf, which needs at least 8192 bytes, and decodes it
    ''' into buf, which needs at least 4096 shorts. Returns 4096, or 0 when the reader has caught up
    ''' with the writer.
    ''' </summary>
    Friend Function readbuf(ByRef buf() As Short, ByRef bbuf() As Byte) As Integer
        Dim totcnt, x As Integer
        Dim sz As Short
        Dim indx, endiy As Integer

        If rec_ipt = rec_opt Then
            Return 0
        End If
        x = 8192

        totcnt = rec_opt * 8192

        Array.ConstrainedCopy(drbuff, totcnt, bbuf, 0, 8192)

        indx = 0
        For endiy = 0 To x - 2 Step 2
            sz = BitConverter.ToInt16(bbuf, endiy)
            ' Only positive peaks set overrange here; in diff mode the values were already clamped
            ' to 30000.
            If sz > 30000 Then
                overrange = 5
            End If

            buf(indx) = sz
            indx += 1
        Next

        rec_opt += 1
        rec_opt = rec_opt And 7
        rec_cnt -= 1

        Return 4096
    End Function
    Friend Sub start_record()
        ' The indices are reset before Start, so blocks left from an earlier capture are dropped.
        rec_opt = 0
        rec_ipt = 0
        rec_cnt = 0
        If Not IsNothing(wi) Then
            wi.Start()
            capturing = True
        End If


    End Sub
    Friend Sub end_capture()
        rec_opt = 0
        rec_ipt = 0
        rec_cnt = 0
        If Not IsNothing(wi) Then
            wi.Stop()
        End If
        capturing = False
    End Sub
    Friend Sub stop_play()
        playing = False
        DataRequested = False
        If Not IsNothing(wo) Then
            wo.Stop()
        End If

        ipt = 0
        opt = 0
        play_cnt = 0
    End Sub
    Friend Sub setvol(ByVal vs As Single)
        Dim vol As WinMM.Volume
        If IsNothing(wo) Then
            Exit Sub
        End If
        vol.Left = vs
        vol.Right = vs
        wo.Volume = vol

    End Sub
    Friend Sub startsound()

        initplay()
        initrecord()
        ' err = 3 means both bits are set, so the devices are closed only when neither one opened.
        If err = 3 Then
            If Not IsNothing(wo) Then
                wo.Stop()
                wo.Close()
            End If
            If Not IsNothing(wi) Then
                wi.Stop()
                wi.Close()
            End If
        End If

    End Sub
    Private Sub initplay()
        Dim il As Integer
        Dim bits, chnls As Short
        Dim sps As Integer
        Dim fmt As WinMM.WaveFormat

        playing = False
        ipt = 0
        opt = 0
        play_cnt = 0
        chnls = 1
        bits = 16
        sps = 11025
        ' The playback rate is a quarter of the capture rate: 11025 against 44100, or 12000
        ' against 48000.
        If Not Form1.mysetis44 Then
            sps = 12000
        End If
        fmt = New WinMM.WaveFormat
        fmt.FormatTag = WinMM.WaveFormatTag.PCM
        fmt.Channels = chnls
        fmt.BitsPerSample = bits
        fmt.SamplesPerSecond = sps

        il = WinMM.WaveOut.Devices.Count
        ' A saved device index at or beyond the current device count falls back to device 0.
        If My.Settings.WaveOutDevice < il Then
            il = My.Settings.WaveOutDevice
        Else
            il = 0
        End If

        Dim vol As WinMM.Volume
        Try
            wo = New WinMM.WaveOut(il)
            If wo.SupportsFormat(fmt) Then
                wo.Open(fmt)
                vol.Left = 1
                vol.Right = 1
                wo.Volume = vol
                ' The device is left paused, so blocks written by addtobuf queue silently until it
                ' resumes.
                wo.Pause()
            Else
                err = err Or 1
            End If
        Catch ex As Exception
            err = err Or 1
            Form5.elog("Wave out error" + vbCrLf)
        End Try
    End Sub
    Private Sub initrecord()
        Dim il As Integer
        Dim ic As WinMM.WaveInDeviceCaps
        Dim bits, chnls As Short
        Dim sps As Integer
        Dim fmt As WinMM.WaveFormat

        ic = New WinMM.WaveInDeviceCaps
        chnls = 2
        bits = 16
        sps = 44100
        If Not Form1.mysetis44 Then
            sps = 48000
        End If
        fmt = New WinMM.WaveFormat
        fmt.FormatTag = WinMM.WaveFormatTag.PCM
        fmt.Channels = chnls
        fmt.BitsPerSample = bits
        fmt.SamplesPerSecond = sps

        il = WinMM.WaveIn.Devices.Count
        If My.Settings.WaveInDevice < il Then
            il = My.Settings.WaveInDevice
        Else
            il = 0
        End If

        Try
            wi = New WinMM.WaveIn(il)
            If wi.SupportsFormat(fmt) Then
                wi.Open(fmt)
                wi.BufferSize = 4096
                wi.BufferQueueSize = 32
            Else
                err = err Or 2
            End If
        Catch ex As Exception
            err = err Or 2
            Form5.elog("Wave in error" + vbCrLf)
        End Try

    End Sub

    ''' <summary>
    ''' Stores 2048 bytes (1024 samples) in slot ipt; dat must hold at least 2048 bytes.
    ''' </summary>
    Public Sub addtobuf(ByRef dat() As Byte)

        tmppt = ipt
        Array.Copy(dat, 0, buff, ipt * 2048, 2048)
        ipt += 1

        ipt = ipt And 7

        play_cnt += 1
        ' Output starts only after five blocks are buffered, and play_cnt is then pinned at 5.
        If Not playing And play_cnt > 4 Then
            wo.Pause()
            play_cnt = 5

            ' Steps back four slots from the block just written, so the five newest blocks play in
            ' order. For example, tmppt = 2 gives opt = 6, which plays slots 6, 7, 0, 1, 2.
            opt = tmppt - 4
            If opt < 0 Then
                opt = opt + 8
            End If

            ' Three blocks are queued while paused so the device has data in hand on Resume; later
            ' blocks follow one per WriteDone.
            wrbuff()
            wrbuff()
            wrbuff()


            wo.Resume()
            playing = True
        End If

    End Sub
    Public Sub wrbuff()

        ' When nothing is counted, or the reader has reached the writer, playback is marked
        ' stopped, so the next addtobuf primes again after five more blocks.
        If play_cnt = 0 Then
            play_cnt = 0
            playing = False
            Exit Sub
        End If
        If opt = ipt Then
            play_cnt = 0
            playing = False
            Exit Sub
        End If

        ' Each call sends exactly one 2048-byte slot and moves opt forward one slot.
        Array.Copy(buff, opt * 2048, sndobuf, 0, 2048)
        opt += 1
        opt = opt And 7
        play_cnt = play_cnt - 1
        wo.Write(sndobuf)
        DataRequested = False
    End Sub
    Private Sub wo_MessageReceived(ByVal sender As Object, ByVal e As WinMM.WaveOutMessageReceivedEventArgs) Handles wo.MessageReceived
        ' Each finished write pulls the next block while playing is True; DataRequested records
        ' that the device is waiting for data.
        If e.Message = WinMM.WaveOutMessage.WriteDone Then
            DataRequested = True
            If Not playing Then
                Exit Sub
            End If
            wrbuff()
        End If
    End Sub
End Module
