''' <summary>
''' Turns blocks of 16-bit samples into filtered output at lower rates. addtobuf stores 4096-sample
''' blocks in an eight-block ring. DecodeBlock low-pass filters that ring, keeps every fourth
''' sample, removes DC and can soft-limit the result. It writes 1024 values into one half of ia2
''' and, unless extrafilt is set, into OutputBytes. DecodeSecondary then filters the half just
''' written, puts every other result in OutputFloats and, with extrafilt, writes OutputBytes
''' instead. updec2 separately doubles a 512-sample float block by zero stuffing and the same 17-tap
''' filter, and writes 16-bit bytes to SpectrumAnalyzer.crbytes.
''' </summary>
Module filter
    Friend dgain As Single = 0.02
    Friend NonLinear As Boolean = False
    ''' <summary>
    ''' ia is a ring of eight 4096-sample slots. ipt is the slot to fill next, opt is the slot to
    ''' decode next, and cnt counts blocks added but not yet decoded.
    ''' </summary>
    Private ia(32767) As Short, ipt As Integer, opt As Integer, cnt As Integer
    Friend OutputBytes(2047) As Byte, OutputFloats(511) As Single
    ''' <summary>
    ''' Phase of the 4:1 decimation. It persists across calls and stays aligned because 4096 is a
    ''' multiple of 4.
    ''' </summary>
    Private opcnt As Integer
    'this block is used for the 40 sample, high sample rate, fir
    Private FIRCoef() As Single = { _
        -0.00086728705, -0.0024730999, -0.0043130047, -0.0062655504, _
        -0.008155439, -0.009752079, -0.01077259, -0.010890379, _
        -0.00975026, -0.0069909133, -0.0022751433, 0.004672004, _
        0.0140176825, 0.025769226, 0.0397172, 0.055375617, _
        0.07192186, 0.088139296, 0.102365546, 0.11244958, _
        0.11615545, 0.11244958, 0.102365546, 0.088139296, _
        0.07192186, 0.055375617, 0.0397172, 0.025769226, _
        0.0140176825, 0.004672004, -0.0022751433, -0.0069909133, _
        -0.00975026, -0.010890379, -0.01077259, -0.009752079, _
        -0.008155439, -0.0062655504, -0.0043130047, -0.0024730999, _
        -0.00086728705}
    'this block is used for the 18 sample 2450 fir---------------------
    Private wsfirCoef2450() As Single = { _
            -3.556572e-08, -0.004229844, -0.002923476, 0.01426995, _
            0.01886454, -0.03176846, -0.07088894, 0.04866923, _
            0.3053603, 0.4452935, 0.3053603, 0.04866923, _
            -0.07088894, -0.03176846, 0.01886454, 0.01426995, _
            -0.002923476, -0.004229844, -3.556572e-08}

    'this block is used for the 16 sample 2756 upsample------------------------
    Private wsfirCoef2756() As Single = { _
            -1.561931e-18, -0.005239182, 4.192436e-18, 0.0232111, _
            -1.054304e-17, -0.07610586, 1.689364e-17, 0.3076988, _
            0.5008703, 0.3076988, 1.689364e-17, -0.07610586, _
            -1.054304e-17, 0.0232111, 4.192436e-18, -0.005239182, _
            -1.561931e-18}

    ' this block is used for the 40 sample, 4572/810 dac, upsample-----------------    
    Private wsf40coef() As Single = { _
            2.389987e-10, -0.0008456014, -0.001728314, -0.002323078, _
            -0.001967575, -6.41505e-10, 0.003611988, 0.007730581, _
            0.01006126, 0.007980218, 1.613241e-09, -0.01275277, _
            -0.02587619, -0.03246388, -0.02533159, -2.584978e-09, _
            0.04276904, 0.09608412, 0.1483175, 0.1864909, _
            0.2004867, 0.1864909, 0.1483175, 0.09608412, _
            0.04276904, -2.584978e-09, -0.02533159, -0.03246388, _
            -0.02587619, -0.01275277, 1.613241e-09, 0.007980218, _
            0.01006126, 0.007730581, 0.003611988, -6.41505e-10, _
            -0.001967575, -0.002323078, -0.001728314, -0.0008456014, 2.389987e-10}
    ''' <summary>
    ''' When True, DecodeBlock leaves OutputBytes alone and DecodeSecondary fills it from its extra
    ''' filtered samples.
    ''' </summary>
    Friend extrafilt As Boolean = False
    ''' <summary>
    ''' Static filter state inside the decoders (s1, p1, bptm, ff2) is not reset here.
    ''' </summary>
    Public Sub clear()
        ipt = 0
        opt = 0
        cnt = 0
        opcnt = 0
        sect = 0
    End Sub
    Public Sub addtobuf(ByRef dat() As Short)
        ' dat must hold at least 4096 samples. Because ipt wraps at 8, the ninth block overwrites
        ' slot 0.
        System.Array.Copy(dat, 0, ia, ipt * 4096, 4096)
        ipt += 1
        ipt = ipt And 7
        cnt += 1
    End Sub
    Dim sect As Integer
    Public Function DecodeBlock() As Integer
        Dim x As Short
        Dim y As Short
        Dim opx As Integer
        ' Nothing is done until at least two blocks are pending.
        If cnt < 2 Then Return 0
        opx = opt * 4096
        Dim opb As Integer = 0, op2 As Integer = 0
        ' The window for input x spans opx+x-40 to opx+x, so early outputs draw history from the
        ' previous slot. Negative positions wrap to the ring's end.
        Dim ipst As Integer = opx - 40
        ' Each call alternates which 1024-entry half of ia2 receives results.
        If sect = 0 Then
            sect = 1024
        Else
            sect = 0
        End If
        For x = 0 To 4095
            opcnt = opcnt And 3
            ' Only every fourth input yields an output, which gives 1024 outputs per 4096-sample
            ' block.
            If opcnt = 0 Then
                Static s0, p1 As Single, ip As Integer
                Static s1, s2 As Single
                s0 = 0
                ip = ipst
                For y = 0 To 40
                    If ip < 0 Then
                        ip += 32768
                    ElseIf ip >= 32768 Then
                        ip -= 32768
                    End If
                    s0 += FIRCoef(y) * ia(ip)
                    ip += 1
                Next
                s0 *= dgain
                ' One-pole DC blocker: y = a*(x - previous x) + b*previous y, with s1 and p1 held
                ' across calls. A constant input makes x - previous x zero, so the output decays
                ' by b each step.
                s2 = s0 * 0.9459888861126721
                s2 += (s1 * -0.9459888861126721) + (p1 * 0.8920542864803691)
                s1 = s0
                p1 = s2
                s0 = s2 / 32768
                ' Zero samples skip both the level tracker and the limiter.
                If s0 Then
                    Static bptm As Single
                    ' Running average of |s0|, with 5% weight on each new sample.
                    bptm = (0.95 * bptm) + (0.05 * Math.Abs(s0))
                    If NonLinear Then
                        If bptm = 0 Then
                            s0 = 0
                        Else
                            ' Output is bounded by ±2*bptm. For example, with bptm 0.1, s0 = 0.1
                            ' gives 0.2*tanh(0.5) ≈ 0.092, while s0 = 1.0 gives ≈ 0.19998.
                            s0 = 2 * bptm * Math.Tanh(s0 / (2 * bptm))
                        End If
                    End If
                End If
                ia2(op2 + sect) = s0
                op2 += 1
                If Not extrafilt Then
                    ' Samples are clipped to ±32767 and stored low byte first. For -2 (FFFE), And
                    ' &HFF gives FE and the arithmetic shift gives FF.
                    s0 *= 32768
                    If s0 >= 32767 Then
                        s0 = 32767
                    ElseIf s0 <= -32767 Then
                        s0 = -32767
                    End If
                    Dim ss As Short
                    ss = CShort(s0)
                    OutputBytes(opb) = CByte(ss And &HFF)
                    opb += 1
                    OutputBytes(opb) = CByte((ss >> 8) And &HFF)
                    opb += 1
                End If
            End If

            opcnt += 1
            ipst += 1
        Next
        ' Advances the read slot and consumes one pending block.
        opt += 1
        opt = opt And 7
        cnt -= 1
        Return 1
    End Function
    Dim ia2(4095) As Single
    Public Function DecodeSecondary(Optional ByVal tb As Single() = Nothing) As Integer
        Dim inr As Integer
        ' Reads the half DecodeBlock just wrote, so call this after it; 16 samples of history come
        ' from the other half. When tb is given, it receives all 1024 filtered samples.
        inr = sect
        Dim op8n As Integer = 0
        Static ff2 As Boolean
        Dim x, y, rip, idx, op2 As Integer

        op2 = 0
        ' The window spans sect+x-16 to sect+x in the 2048-entry ring, so the first 16 taps read
        ' the end of the other half.
        rip = inr - 16
        For x = 0 To 1023
            Static sum As Single
            sum = 0
            idx = rip

            For y = 0 To 16
                If idx < 0 Then
                    idx += 2048
                ElseIf idx >= 2048 Then
                    idx -= 2048
                End If
                sum += wsfirCoef2756(y) * ia2(idx)
                idx += 1
            Next
            If tb IsNot Nothing Then tb(x) = sum

            ' ff2 flips every sample and keeps its value across calls. Starting False, it stores
            ' odd x only: 512 values per call, a 2:1 decimation.
            If ff2 Then
                OutputFloats(op8n) = sum
                op8n += 1
            End If
            ' Replaces DecodeBlock's byte output with 1024 samples (2048 bytes) of this stage.
            If extrafilt Then
                sum *= 32768
                If sum > 32767 Then sum = 32767
                If sum < -32767 Then sum = -32767
                Dim sh1 As Short
                sh1 = CShort(sum)
                OutputBytes(op2) = CByte(sh1 And &HFF)
                op2 += 1
                OutputBytes(op2) = CByte((sh1 >> 8) And &HFF)
                op2 += 1
            End If

            ff2 = Not ff2
            rip += 1
        Next
        Return 1
    End Function

    Private uia2(2047) As Single, usect As Integer
    Public Function updec2(ByVal inr As Single()) As Integer
        Static op2 As Integer
        Dim x As Integer
        If usect = 0 Then
            usect = 1024
        Else
            usect = 0
        End If
        ' Zero stuffing: input k goes to usect+2k followed by a zero, turning 512 inputs into 1024
        ' positions. inr must hold 512 values.
        Dim wp As Integer = usect
        For x = 0 To 511
            uia2(wp) = inr(x)
            uia2(wp + 1) = 0
            wp += 2
        Next
        Static adcnt As Integer
        adcnt = usect

        op2 = 0
        Dim idx, rip As Integer
        ' History again comes from the 16 entries preceding this half, wrapping in the 2048-entry
        ' ring.
        rip = adcnt - 16
        For x = 0 To 1023
            Static sum As Single
            sum = 0
            idx = rip
            Dim y As Short
            For y = 0 To 16
                If idx < 0 Then
                    idx += 2048
                ElseIf idx >= 2048 Then
                    idx -= 2048
                End If
                sum += wsfirCoef2756(y) * uia2(idx)
                idx += 1
            Next

            ' Taps alternate near zero. So an output whose centre tap hits a real sample gets
            ' about 0.5 of it, and one between samples gets neighbour taps summing about 0.499. A
            ' constant 1.0 input therefore comes out near 0.5 before this scaling.
            sum *= 32768
            If sum > 32767 Then sum = 32767
            If sum < -32767 Then sum = -32767
            Dim sh1 As Short
            sh1 = CShort(sum)
            SpectrumAnalyzer.crbytes(op2) = CByte(sh1 And &HFF)
            op2 += 1
            SpectrumAnalyzer.crbytes(op2) = CByte((sh1 >> 8) And &HFF)
            op2 += 1
            rip += 1
        Next

        Return 1
    End Function

End Module
