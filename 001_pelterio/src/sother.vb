' Runs a sliding DFT over a window of recent samples, keeping one recursive resonator per
' frequency bin and reading magnitudes for a 301-bin span at a set interval. inits must run first:
' it loads the zoom row from lk, sets the interval through setstim, fills the trig tables, and
' then either clears the state or rebuilds it with rerun. ProcessSamples pushes each sample
' through the ring DelayLine and the resonators. Every numtorun samples, addtorbuff turns the bins
' into magnitudes, averages sf_slowcnt such readings and queues the result on
' SpectrumAnalyzer.magr.
Option Strict On
Option Explicit On
Module sother


    ''' <summary>
    ''' Samples are treated as arriving at half of 11025, that is 5512.5 per second.
    ''' </summary>
    Private Const fsamp As Single = 11025.0 / 2

    Friend dtim As Integer
    Friend dlylen As Integer
    Friend binlo As Integer
    Friend binhi As Integer
    Friend binsz As Single
    Private numtorun As Integer

    Friend ZoomLevel As Single = 8
    Private sf_slowcnt As Integer = 1
    Private Const Mx As Integer = 8191
    Private curpt As Integer
    Private runcnt As Integer
    Friend Speed As Integer = 1
    Friend DelayLine(0 To Mx) As Single
    Private sintab(0 To Mx) As Single
    Private costab(0 To Mx) As Single
    Private twocostab(0 To Mx) As Single
    Friend RealPart(0 To 5000) As Single
    Friend ImagPart(0 To 5000) As Single
    Private z1es(0 To Mx) As Single
    Private z2es(0 To Mx) As Single
    Friend canrerun As Boolean = False
    Private a_mycnt As Integer
    Private a_mags(0 To 300) As Single
    Private srex(0 To 5000) As Single
    Private simx(0 To 5000) As Single

    ''' <summary>
    ''' Eight rows of eight values: zoom level, Hz per bin, window length in samples, window time in
    ''' ms, first bin, last bin, and two zeros not read here. Hz per bin is fsamp/dlylen (5512.5/689
    ''' = 8.0007), and dlylen is about fsamp × dtim / 1000.
    ''' </summary>
    Private lk() As Single = {1, 1.000091, 5512, 1000, 300, 2700, 0, 0, _
                2, 2.000181, 2756, 500, 150, 1350, 0, 0, _
                3, 2.999184, 1838, 333, 100, 900, 0, 0, _
                4, 4.000363, 1378, 250, 75, 675, 0, 0, _
                5, 5.002269, 1102, 200, 60, 540, 0, 0, _
                6, 5.998368, 919, 167, 50, 450, 0, 0, _
                7, 6.995558, 788, 143, 43, 386, 0, 0, _
                8, 8.000726, 689, 125, 37, 337, 0, 0}

    Public Function setstim() As Single
        Dim stim As Single
        If Speed < 1 Then
            Speed = 1
        End If
        ' Each Speed step adds 12.5 ms between updates.
        stim = CSng(Speed * 12.5)
        If stim < dtim Then
            numtorun = CInt(Int(fsamp * stim / 1000))
            sf_slowcnt = 1
        Else
            ' Example: Speed 80 gives stim = 1000. With dtim = 125, sf_slowcnt = 9 and numtorun =
            ' Int(5512.5 × 1000 / 9000) = 612, so nine readings 612 samples apart are averaged
            ' into each output row.
            sf_slowcnt = CInt(1 + Int(stim / dtim))
            numtorun = CInt(Int(fsamp * stim / (1000 * sf_slowcnt)))
        End If
        Return stim
    End Function
    Public Function GetTableRow(ByVal x As Integer, ByRef sz As Single, ByRef lo As Integer, ByRef hi As Integer) As Integer
        ' Rows outside 1 to 8 fall back to row 5.
        If x < 1 Or x > 8 Then
            x = 5
        End If
        Dim i As Integer
        i = (x - 1) * 8
        sz = lk(i + 1)
        lo = CInt(lk(i + 4))
        hi = CInt(lk(i + 5))
        Return x
    End Function
    Private Sub ssetszm()
        Dim i As Integer
        If ZoomLevel = 0 Or ZoomLevel > 8 Then
            ZoomLevel = 5
        End If
        i = CInt((ZoomLevel - 1) * 8)
        binsz = lk(i + 1)
        dlylen = CInt(lk(i + 2))
        dtim = CInt(lk(i + 3))
        binlo = CInt(lk(i + 4))
        binhi = CInt(lk(i + 5))
    End Sub
    Public Sub inits(ByVal doall As Boolean)
        Dim i As Integer
        Dim r As Double
        If doall Then
            canrerun = False
        End If
        ssetszm()
        setstim()


        ' One extra bin on each side supplies the neighbour terms for sopwindow; the angle
        ' 2πi/dlylen places bin i at i × binsz Hz.
        For i = binlo - 1 To binhi + 1
            r = ((2 * Math.PI) * i) / dlylen
            sintab(i) = CSng(Math.Sin(r))
            costab(i) = CSng(Math.Cos(r))
            twocostab(i) = costab(i) + costab(i)
        Next
        ' Once the delay line has wrapped, it holds enough history to rebuild the resonators for a
        ' new zoom instead of starting from silence.
        If canrerun And Not doall Then
            rerun()
        Else
            Array.Clear(z1es, 0, 8192)
            Array.Clear(z2es, 0, 8192)
            Array.Clear(DelayLine, 0, 8192)
            SpectrumAnalyzer.last_stbin = SpectrumAnalyzer.stbin
            curpt = 0
            canrerun = False
        End If
        a_mycnt = 0
        Array.Clear(a_mags, 0, 301)
        runcnt = 0
    End Sub
    Public Sub rerun()

        Dim f, z0 As Single
        Dim i, j, pt As Integer

        Array.Clear(z1es, 0, 8192)
        Array.Clear(z2es, 0, 8192)


        ' Replays the last dlylen samples from a zero state; this equals the sliding sum with no
        ' comb subtraction needed.
        pt = curpt - dlylen
        If pt < 0 Then
            pt = pt + 8192
        End If

        For i = 0 To dlylen - 1
            f = DelayLine(pt)

            For j = binlo To binhi
                z0 = f + twocostab(j) * z1es(j) - z2es(j)
                z2es(j) = z1es(j)
                z1es(j) = z0
            Next

            pt += 1
            pt = pt And Mx
        Next

    End Sub
    Public Sub ProcessSamples(ByVal insamp() As Single, ByVal st As Integer, ByVal ed As Integer)
        Dim z0, f, es, ser, sei As Single
        Dim pt As Integer
        Dim i, j As Integer
        Dim did As Boolean

        For i = st To ed
            ' Finds the sample dlylen steps back in the 8192-sample ring; this relies on dlylen
            ' being at most 8192 (the largest row uses 5512).
            pt = curpt - dlylen
            If pt < 0 Then
                pt = pt + 8192
            End If

            ' Adding the new sample and removing the one leaving the window makes each resonator a
            ' DFT sliding over dlylen samples.
            f = insamp(i) - DelayLine(pt)

            DelayLine(curpt) = insamp(i)
            runcnt = runcnt + 1
            did = False
            If runcnt >= numtorun Then
                did = True
            End If

            ' 303 bins are updated: the 301 shown plus one on each side for sopwindow.
            For j = SpectrumAnalyzer.stbin - 1 To SpectrumAnalyzer.stbin + 300 + 1
                z0 = f + twocostab(j) * z1es(j) - z2es(j)
                If did Then
                    ' Real = z0·cos − z1 and imag = z0·sin read the bin's current DFT value
                    ' without disturbing the recursion.
                    es = (z0 * costab(j))
                    ser = es - z1es(j)
                    sei = (z0 * sintab(j))
                    RealPart(j) = ser
                    ImagPart(j) = sei
                End If

                z2es(j) = z1es(j)
                z1es(j) = z0
            Next
            curpt += 1
            curpt = curpt And Mx
            ' canrerun becomes True once curpt wraps, after 8192 samples have been written.
            If curpt = 0 Then
                canrerun = True
            End If
            If did Then
                addtorbuff()
                runcnt = 0
                did = False
            End If
        Next
    End Sub
    Private magval, powval As Single
    Private binidx, winidx As Integer
    Private Sub addtorbuff()
        Dim cnt As Integer
        binidx = SpectrumAnalyzer.stbin
        If SpectrumAnalyzer.wintype <> 0 Then
            sopwindow(binidx, binidx + 300)
        End If

        cnt = 0 'bins 0 to 300
        For binidx = SpectrumAnalyzer.stbin To SpectrumAnalyzer.stbin + 300
            If SpectrumAnalyzer.wintype <> 0 Then
                powval = srex(binidx) * srex(binidx) + simx(binidx) * simx(binidx)
            Else
                powval = RealPart(binidx) * RealPart(binidx) + ImagPart(binidx) * ImagPart(binidx)
            End If

            If SpectrumAnalyzer.expand = False Then
                magval = CSng(Math.Sqrt(powval))

            Else
                magval = powval
            End If
            If SpectrumAnalyzer.wintype = 0 Then
                ' Output without a window is scaled by 0.8 before clamping.
                magval = CSng(magval * 0.8)
            End If
            If magval > 1.25 Then
                magval = 1.25
            ElseIf magval < 0 Then
                magval = 0
            End If
            ' Dividing each reading by sf_slowcnt makes the sum over sf_slowcnt readings an
            ' average.
            a_mags(cnt) = a_mags(cnt) + magval / sf_slowcnt
            cnt += 1
        Next
        a_mycnt += 1
        If a_mycnt >= sf_slowcnt Then
            ' A clone is queued because a_mags is cleared and reused straight after.
            SpectrumAnalyzer.magr.Enqueue(CType(a_mags.Clone, Single()))
            Array.Clear(a_mags, 0, 301)
            a_mycnt = 0
        End If
    End Sub
    Private Sub sopwindow(ByVal st As Integer, ByVal ed As Integer)
        For winidx = st To ed
            ' Applies a Hamming window in the frequency domain: 0.54 on the centre bin and −0.23
            ' on each neighbour.
            srex(winidx) = CSng(0.54 * RealPart(winidx) - 0.23 * (RealPart(winidx - 1) + RealPart(winidx + 1)))
            simx(winidx) = CSng(0.54 * ImagPart(winidx) - 0.23 * (ImagPart(winidx - 1) + ImagPart(winidx + 1)))
        Next
    End Sub
End Module
