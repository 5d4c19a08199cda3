''' <summary>
''' Turns incoming 512-sample blocks into a queue of 301-bin magnitude frames, and separately into
''' filtered 16-bit audio bytes. addtobuf slides each block into the 1024-sample buf and, depending
''' on wide, runs one to four overlapping real FFTs. Each FFT is followed by calcmag, which takes
''' bins stbin..stbin+300, optionally windows them and pushes one frame onto magr; SlowMode instead
''' averages several blocks into one frame. crmkbytes reuses buf, masks the spectrum bin by bin,
''' inverse transforms it and fills crbytes. RealSpectrum and ImagSpectrum are shared scratch for
''' every transform, so overlapping calls would overwrite each other's data.
''' </summary>
Module SpectrumAnalyzer
    ''' <summary>
    ''' Nonzero makes calcmag apply opwindow; zero skips it and scales magnitudes by 0.8 instead.
    ''' </summary>
    Friend wintype As Short = 3
    ''' <summary>
    ''' Each entry is a 301-element frame for bins stbin..stbin+300; nothing in this module
    ''' dequeues.
    ''' </summary>
    Friend magr As New System.Collections.Generic.Queue(Of Single())
    ''' <summary>
    ''' In-place work arrays that fftreal, fftcomplex, invfftreal, opwindow and crmkbytes all read
    ''' and overwrite. Setting expand keeps squared magnitudes instead of taking the square root.
    ''' </summary>
    Friend RealSpectrum(1023) As Single, ImagSpectrum(1023) As Single, expand As Boolean
    ''' <summary>
    ''' buf is a 1024-sample sliding window with the newest samples at the end; tREX and tIMX are
    ''' copies opwindow reads so its neighbour taps see unwindowed values.
    ''' </summary>
    Private buf(1023) As Single, tREX(1023) As Single, tIMX(1023) As Single
    ''' <summary>
    ''' Overlap level: 0 gives one FFT per 512-sample block, 1 gives two, 2 gives three, and any
    ''' other value gives four.
    ''' </summary>
    Friend wide As UInteger = 3
    ''' <summary>
    ''' When windowing, opwindow reads bins stbin-1..stbin+301, so stbin must stay between 1 and 722
    ''' for the 1024-element arrays.
    ''' </summary>
    Friend stbin As Integer = 140
    Friend SlowMode As Boolean = False 'converse to slow mode for lower signals
    ''' <summary>
    ''' Averaging runs over SlowFrameCount + 1 blocks, so 0 sends every block straight through.
    ''' </summary>
    Friend SlowFrameCount As UInteger = 0
    ''' <summary>
    ''' Per-bin notch flags indexed by bin - stbin, read by crmkbytes when notching is enabled.
    ''' </summary>
    Friend anotch(300) As Boolean
    ''' <summary>
    ''' 512 input samples become 1024 output samples of two bytes each, which fills all 2048 bytes.
    ''' </summary>
    Friend crbytes(2047) As Byte
    ''' <summary>
    ''' Each block adds val / (SlowFrameCount + 1) to slowbuf after the same 0..1.25 clamp calcmag
    ''' uses. With SlowFrameCount = 3, four blocks each contribute a quarter, and the fourth call
    ''' enqueues their mean and resets the sum.
    ''' </summary>
    Private Sub sladdtobuf0(ByRef dat() As Single)
        Static slowbuf(300) As Single
        Static slowd As Integer
        Dim i As Integer
        sother.Process(dat, 0, 511)
        If wintype <> 0 Then
            sopwindow(stbin, stbin + 300)
        End If
        i = 0
        Dim bp, val As Single
        For bin As Integer = stbin To stbin + 300
            If wintype <> 0 Then
                bp = srex(bin) * srex(bin) + simx(bin) * simx(bin)
            Else
                bp = Real(bin) * Real(bin) + Imag(bin) * Imag(bin)
            End If
            If Not expand Then bp = Math.Sqrt(bp)
            If wintype = 0 Then bp *= 0.8
            If bp > 1.25 Then
                val = 1.25
            ElseIf bp < 0.0 Then
                val = 0.0
            Else
                val = bp
            End If
            slowbuf(i) += (val / (SlowFrameCount + 1))
            i += 1
        Next bin
        slowd += 1
        If slowd > SlowFrameCount Then
            ' Clone is needed because slowbuf is cleared and reused right after; enqueuing it
            ' directly would leave every queued frame pointing at the same array.
            magr.Enqueue(slowbuf.Clone)
            Array.Clear(slowbuf, 0, 301)
            slowd = 0
        End If
    End Sub
    ''' <summary>
    ''' Shifts the newer half of buf down and appends all 512 samples, so consecutive FFTs share
    ''' half their input.
    ''' </summary>
    Private Sub addtobuf0(ByRef dat() As Single)
        Array.ConstrainedCopy(buf, 512, buf, 0, 512)
        Array.ConstrainedCopy(dat, 0, buf, 512, 512)
        fftreal(1024, wintype)
        calcmag()
    End Sub
    ''' <summary>
    ''' Two 256-sample hops per block, so each 1024-point FFT shares 768 samples with the one before
    ''' and a block yields two frames.
    ''' </summary>
    Private Sub addtobuf1(ByRef dat() As Single)
        Array.ConstrainedCopy(buf, 256, buf, 0, 768)
        Array.ConstrainedCopy(dat, 0, buf, 768, 256)
        fftreal(1024, wintype)
        calcmag()
        Array.ConstrainedCopy(buf, 256, buf, 0, 768)
        Array.ConstrainedCopy(dat, 256, buf, 768, 256)
        fftreal(1024, wintype)
        calcmag()
    End Sub
    ''' <summary>
    ''' Hops of 170, 171 and 171 samples cover exactly dat(0..511), split as 0-169, 170-340 and
    ''' 341-511.
    ''' </summary>
    Private Sub addtobuf2(ByRef dat() As Single)
        Array.ConstrainedCopy(buf, 170, buf, 0, 854)
        Array.ConstrainedCopy(dat, 0, buf, 854, 170)
        fftreal(1024, wintype)
        calcmag()
        Array.ConstrainedCopy(buf, 171, buf, 0, 853)
        Array.ConstrainedCopy(dat, 170, buf, 853, 171)
        fftreal(1024, wintype)
        calcmag()
        Array.ConstrainedCopy(buf, 171, buf, 0, 853)
        Array.ConstrainedCopy(dat, 341, buf, 853, 171)
        fftreal(1024, wintype)
        calcmag()
    End Sub
    ''' <summary>
    ''' Four 128-sample hops give four frames per block, each FFT sharing 896 samples with the
    ''' previous one.
    ''' </summary>
    Private Sub addtobuf3(ByRef dat() As Single)
        Array.ConstrainedCopy(buf, 128, buf, 0, 896)
        Array.ConstrainedCopy(dat, 0, buf, 896, 128)
        fftreal(1024, wintype)
        calcmag()
        Array.ConstrainedCopy(buf, 128, buf, 0, 896)
        Array.ConstrainedCopy(dat, 128, buf, 896, 128)
        fftreal(1024, wintype)
        calcmag()
        Array.ConstrainedCopy(buf, 128, buf, 0, 896)
        Array.ConstrainedCopy(dat, 256, buf, 896, 128)
        fftreal(1024, wintype)
        calcmag()
        Array.ConstrainedCopy(buf, 128, buf, 0, 896)
        Array.ConstrainedCopy(dat, 384, buf, 896, 128)
        fftreal(1024, wintype)
        calcmag()
    End Sub
    ''' <summary>
    ''' dat must hold at least 512 samples. In SlowMode, buf is still advanced by 512 after
    ''' sladdtobuf0 so that crmkbytes keeps seeing current audio.
    ''' </summary>
    Public Sub addtobuf(ByRef dat() As Single)
        If (SlowMode) Then
            sladdtobuf0(dat)
            Array.ConstrainedCopy(buf, 512, buf, 0, 512)
            Array.ConstrainedCopy(dat, 0, buf, 512, 512)
        ElseIf wide = 0 Then
            addtobuf0(dat)
        ElseIf wide = 1 Then
            addtobuf1(dat)
        ElseIf wide = 2 Then
            addtobuf2(dat)
        Else
            addtobuf3(dat)
        End If
    End Sub
    ''' <summary>
    ''' Reads the spectrum fftreal just produced, windows bins stbin..stbin+300 if wintype is
    ''' nonzero, and clamps each magnitude to 0..1.25. For example, Re 0.6 and Im 0.8 give 1.0, or
    ''' 0.8 with wintype 0.
    ''' </summary>
    Public Sub calcmag()

        Dim x As Integer
        Dim nbin As Integer = stbin
        ' A fresh array on each call, so queued frames never share storage.
        Dim magbuf(300) As Single
        Static bp(300) As Single
        If wintype <> 0 Then opwindow(nbin, (nbin + 300))
        Dim w As Single
        For bin As Integer = nbin To (nbin + 300)
            x = bin - nbin
            w = (RealSpectrum(bin) * RealSpectrum(bin)) + (ImagSpectrum(bin) * ImagSpectrum(bin))
            If (Not expand) Then w = Math.Sqrt(w)
            If wintype = 0 Then w *= 0.8
            If (w > 1.25) Then
                w = 1.25
            ElseIf (w < 0.0) Then
                w = 0.0
            End If
            magbuf(x) = w
        Next bin
        magr.Enqueue(magbuf)
    End Sub
    ''' <summary>
    ''' In-place radix-2 complex FFT of the first N entries of RealSpectrum/ImagSpectrum; N must be
    ''' a power of two. Entries are first put in bit-reversed order, then log2(N) butterfly stages
    ''' run.
    ''' </summary>
    Private Sub fftcomplex(ByVal N As Integer)
        Dim bit As Integer, l1 As Integer, K As Integer, h As Integer, tempr As Single, tempi As Single
        Dim m, i, l, e, J, stage As Integer
        Dim uR, uI, aR, aI As Single
        m = N - 1
        l1 = CInt(N / 2)
        i = CInt(Math.Log(N) / Math.Log(2))
        h = l1
        ' Indices 0 and N-1 are their own bit reversals, so only 1..N-2 are visited, and swapping
        ' only when l < h exchanges each pair once. h tracks the reversed counterpart of l; for N
        ' = 8, l = 1 pairs with h = 4.
        For l = 1 To m - 1
            If l < h Then
                tempr = RealSpectrum(h)
                tempi = ImagSpectrum(h)
                RealSpectrum(h) = RealSpectrum(l)
                ImagSpectrum(h) = ImagSpectrum(l)
                RealSpectrum(l) = tempr
                ImagSpectrum(l) = tempi
            End If
            bit = l1
            Do While bit <= h
                h -= bit
                bit /= 2
            Loop
            h += bit
        Next l
        ' Stage s merges blocks of K = 2^s points. The twiddle u starts at 1 and is rotated by
        ' -pi/l1 after each offset h, giving e^(-i*pi*(h-1)/l1) without a Cos/Sin call per
        ' butterfly.
        For stage = 1 To i
            K = CInt(2 ^ stage)
            l1 = CInt(K / 2)
            uR = 1 : uI = 0
            aR = Math.Cos(Math.PI / l1)
            aI = -Math.Sin(Math.PI / l1)
            For h = 1 To l1
                l = h - 1
                e = l
                While e <= m
                    J = e + l1
                    tempr = RealSpectrum(J) * uR - ImagSpectrum(J) * uI
                    tempi = RealSpectrum(J) * uI + ImagSpectrum(J) * uR
                    RealSpectrum(J) = RealSpectrum(e) - tempr
                    ImagSpectrum(J) = ImagSpectrum(e) - tempi
                    RealSpectrum(e) += tempr
                    ImagSpectrum(e) += tempi
                    e += K
                End While
                tempr = uR
                uR = tempr * aR - uI * aI
                uI = tempr * aI + uI * aR
            Next h
        Next stage
    End Sub
    ''' <summary>
    ''' N-point real FFT built on an N/2-point complex FFT: even samples go into the real part and
    ''' odd samples into the imaginary part. The interleaved spectra are then split by symmetry, and
    ''' one final butterfly stage merges them. A nonnegative wint only means load buf first, while
    ''' -1 transforms what is already in RealSpectrum.
    ''' </summary>
    Private Sub fftreal(ByVal N As Integer, ByVal wint As Short)
        Dim T As Integer, l1 As Integer, K1 As Integer, tr As Single, ti As Single
        Dim l, h, m, nhalf, e, J, K, i As Integer
        Dim uR, uI, aR, aI As Single

        ' subroutine for converting an FFT to an N point real transform
        If wint >= 0 Then Array.Copy(buf, RealSpectrum, 1024)
        l = CInt(N / 2 - 1)
        ' Packing in place works because step h reads indices 2h and 2h+1, which no earlier step
        ' has overwritten.
        For h = 0 To l
            RealSpectrum(h) = RealSpectrum(2 * h)
            ImagSpectrum(h) = RealSpectrum(2 * h + 1)
        Next h
        N = CInt(N / 2)
        ' Do complex FFT on even and odd components
        fftcomplex(N)
        N *= 2
        ' Extend Even sequence to be symmetric
        m = N - 1
        nhalf = CInt(N / 2)
        l = CInt(N / 4 - 1)
        ' Rebuilds the even-sample spectrum in the lower half and the odd-sample spectrum in the
        ' upper half from the pair h and N/2-h; for N = 1024, h runs 1..255 while e falls from 511
        ' to 257.
        For h = 1 To l
            e = nhalf - h
            J = h + nhalf : K = e + nhalf
            RealSpectrum(J) = CSng((ImagSpectrum(h) + ImagSpectrum(e)) / 2)
            RealSpectrum(K) = RealSpectrum(J)
            ImagSpectrum(J) = CSng(-(RealSpectrum(h) - RealSpectrum(e)) / 2)
            ImagSpectrum(K) = -ImagSpectrum(J)
            RealSpectrum(h) = CSng((RealSpectrum(h) + RealSpectrum(e)) / 2)
            RealSpectrum(e) = RealSpectrum(h)
            ImagSpectrum(h) = CSng((ImagSpectrum(h) - ImagSpectrum(e)) / 2)
            ImagSpectrum(e) = -ImagSpectrum(h)
        Next h
        ' Bins 0 and N/4 of the half-size transform are their own mirror partners, so their even
        ' part is the real value, their odd part is the imaginary value, and both imaginary parts
        ' become zero.
        RealSpectrum(CInt(N * 3 / 4)) = ImagSpectrum(CInt(N / 4))
        RealSpectrum(nhalf) = ImagSpectrum(0)
        ImagSpectrum(CInt(N * 3 / 4)) = 0.0
        ImagSpectrum(nhalf) = 0.0
        ImagSpectrum(CInt(N / 4)) = 0.0
        ImagSpectrum(0) = 0.0
        'Now perform odd DFT
        i = CInt(Math.Log(N) / Math.Log(2))
        l1 = CInt(2 ^ i)
        T = CInt(l1 / 2)
        uR = 1 : uI = 0 : aR = Math.Cos(Math.PI / T) : aI = -Math.Sin(Math.PI / T)
        For J = 1 To T
            l = J - 1
            For h = l To m Step l1
                K1 = h + T
                tr = RealSpectrum(K1) * uR - ImagSpectrum(K1) * uI
                ti = RealSpectrum(K1) * uI + ImagSpectrum(K1) * uR
                RealSpectrum(K1) = RealSpectrum(h) - tr : ImagSpectrum(K1) = ImagSpectrum(h) - ti
                RealSpectrum(h) += tr : ImagSpectrum(h) += ti
            Next h
            tr = uR
            uR = tr * aR - uI * aI : uI = tr * aI + uI * aR
        Next J
    End Sub
    ''' <summary>
    ''' Rebuilds bins N/2+1..N-1 as the conjugate mirror of the lower half, so only bins 0..N/2 must
    ''' be valid on entry. The real signal is then obtained as (Re+Im)/N of the forward transform of
    ''' Re+Im, which equals the inverse DFT when the result is real.
    ''' </summary>
    Private Sub invfftreal(ByVal N As Integer)
        ' This is a subroutine for performing the Inverse FFT of both complex
        ' and real signals.
        ' plugs in IFFT after RealSpectrum & ImagSpectrum are set
        Dim h As Integer
        For h = CInt(N / 2 + 1) To N - 1
            RealSpectrum(h) = RealSpectrum(N - h)
            ImagSpectrum(h) = -ImagSpectrum(N - h)
        Next h
        For h = 0 To N - 1
            RealSpectrum(h) += ImagSpectrum(h)
        Next h
        fftreal(N, -1)
        For h = 0 To N - 1
            RealSpectrum(h) = (RealSpectrum(h) + ImagSpectrum(h)) / N
            ImagSpectrum(h) = 0.0
        Next h
    End Sub
    ''' <summary>
    ''' Builds one output block from the first 512 samples of buf, zero-padded to 1024. The block is
    ''' transformed, masked, inverse transformed, doubled in rate and filtered, then written into
    ''' crbytes as 16-bit little-endian samples.
    ''' </summary>
    Public Sub crmkbytes()
        Const G As Double = 0.5347844447592166
        Const P1 As Double = 0.5347844447592166
        Const P0 As Double = 0.06956888951843324
        ' State persists across calls so each block continues from the last: Sample1 is the
        ' previous filter output, Sample2 the previous filter input, and lastSample the previous
        ' time sample.
        Static Sample0, Sample1, Sample2, lastSample As Single
        Dim i As Integer
        Dim y As Single
        Dim s As Int16

        Array.Clear(RealSpectrum, 0, 1024)
        Array.Copy(buf, RealSpectrum, 512)
        fftreal(1024, -1)
        Dim wd As Single = Form1.dbase / 128
        If Form1.ABL Then wd = Form1.wbase
        Dim pstbin As Integer = stbin
        pstbin += Form1.dstbin
        ' Clearing the upper half is harmless because invfftreal rebuilds bins 513..1023 from the
        ' lower half's mirror.
        Array.Clear(RealSpectrum, 512, 512)
        Array.Clear(ImagSpectrum, 512, 512)
        ' Masks apply in order: bins outside 40..450 or outside the displayed band, then the Form4
        ' sub-band of 150 bins, then notches, then peak-only mode. Otherwise bins with _ablCounters 0 are
        ' divided by 20, about -26 dB.
        For i = 0 To 511
            If (i < 40) Or (i > 450) Then
                RealSpectrum(i) = 0.0
                ImagSpectrum(i) = 0.0
            ElseIf (i < stbin) Or (i > stbin + 300) Then
                RealSpectrum(i) = 0.0 : ImagSpectrum(i) = 0.0
            ElseIf (Form4.Visible) AndAlso ((i < pstbin) Or (i > pstbin + 150)) Then
                RealSpectrum(i) = 0.0 : ImagSpectrum(i) = 0.0
            ElseIf ((i >= stbin And i <= (stbin + 300)) AndAlso ((Form1.NotchMenuItem.Checked = True) And anotch(i - stbin) = True)) Then
                RealSpectrum(i) = 0.0 : ImagSpectrum(i) = 0.0
            ElseIf (Form1.Peakn.Checked = True) Then
                If Not Form1.pkar(i - stbin) Then
                    RealSpectrum(i) = 0.0 : ImagSpectrum(i) = 0.0
                End If
            Else
                If (Form1._ablCounters(i - stbin) = 0) Then
                    RealSpectrum(i) /= 20.0
                    ImagSpectrum(i) /= 20.0
                End If
            End If
        Next i
        invfftreal(1024)
        Dim j As Integer = 0
        ' With mutestat 3, the time samples go to filter.updec2 and crbytes keeps its previous
        ' contents.
        If (Form1.mutestat = 3) Then
            filter.updec2(RealSpectrum)
            Return
        End If
        ' Each sample yields two outputs: first the midpoint with the previous sample, then the
        ' sample itself. Both pass through output = G*x + P0*previous output + P1*previous input.
        ' Scaling by 32768 and clamping to ±32767 makes 0.5 into 16384, stored as &H00 then &H40.
        For i = 0 To 511
            y = (RealSpectrum(i) + lastSample) / 2.0
            Sample0 = G * y
            Sample0 = Sample0 + (Sample1 * P0 + Sample2 * P1)
            Sample2 = y : Sample1 = Sample0
            y = Sample0 * 32768
            If (y > 32767) Then y = 32767
            If (y < (-32767)) Then y = -32767
            s = CShort(y)
            crbytes(j) = CByte(s And 255)
            j += 1
            crbytes(j) = CByte((s >> 8) And 255)
            j += 1
            lastSample = RealSpectrum(i)
            Sample0 = G * lastSample
            Sample0 = Sample0 + (Sample1 * P0 + Sample2 * P1)
            Sample2 = lastSample : Sample1 = Sample0
            y = Sample0 * 32768
            If (y > 32767) Then y = 32767
            If (y < (-32767)) Then y = -32767
            s = CShort(y)
            crbytes(j) = CByte(s And 255)
            j += 1
            crbytes(j) = CByte((s >> 8) And 255)
            j += 1
        Next i
    End Sub
    ''' <summary>
    ''' Convolves bins st..ed with the kernel -0.23, 0.54, -0.23, the frequency-domain form of a
    ''' Hamming window on the time samples. Reading neighbours from the copies keeps windowed bins
    ''' from feeding later ones, and st-1 and ed+1 must be valid indices.
    ''' </summary>
    Private Sub opwindow(ByVal st As Integer, ByVal ed As Integer)
        Dim i As Integer
        Array.Copy(RealSpectrum, tREX, 1024)
        Array.Copy(ImagSpectrum, tIMX, 1024)
        For i = st To ed
            RealSpectrum(i) = CSng(0.54 * tREX(i) - 0.23 * (tREX(i - 1) + tREX(i + 1)))
            ImagSpectrum(i) = CSng(0.54 * tIMX(i) - 0.23 * (tIMX(i - 1) + tIMX(i + 1)))
        Next i
    End Sub
End Module
