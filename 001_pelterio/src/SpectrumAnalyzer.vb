''' <summary>
''' Spectrum state of pelterio. sother's sliding DFT reads stbin, wintype and expand and queues the
''' waterfall rows on magr itself; docp makes the overview panel's frames, which dispcp draws.
''' </summary>
Module SpectrumAnalyzer
    Friend wintype As Short = 3
    Friend expand As Boolean
    ''' <summary>
    ''' First of the 301 bins in a waterfall row. It starts inside zoom 5's range, binlo 60 to
    ''' binhi - 300 = 240.
    ''' </summary>
    Friend stbin As Integer = 140
    Friend last_stbin As Integer
    Friend magr As New Queue(Of Single())
    ''' <summary>
    ''' Overview frames of 110 values, bins 14 to 123 of a 512-sample DFT at 11025 Hz.
    ''' </summary>
    Friend magcp As New Queue(Of Single())
    Friend anotch(300) As Boolean
    Friend crbytes(2047) As Byte
    Private cpcos(511), cpsin(511) As Single, havecp As Boolean

    ''' <summary>
    ''' Feeds the 512 samples at 5512.5 Hz to the sliding DFT.
    ''' </summary>
    Public Sub addtobuf(ByRef dat() As Single)
        sother.ProcessSamples(dat, 0, 511)
    End Sub

    ''' <summary>
    ''' Turns 1024 samples at 11025 Hz into two overview frames, one per 512-sample half, at
    ''' 11025 / 512 = 21.533203125 Hz a bin. Bins 13 and 124 are computed too, for the window's
    ''' neighbour terms. Magnitudes are windowed, scaled and clamped as sother does for the waterfall.
    ''' </summary>
    Public Sub docp(ByVal tb() As Single)
        Dim re(124), im(124), frame() As Single
        Dim r, i, m As Single
        If Not havecp Then
            For n As Integer = 0 To 511
                cpcos(n) = CSng(Math.Cos(2 * Math.PI * n / 512))
                cpsin(n) = CSng(Math.Sin(2 * Math.PI * n / 512))
            Next
            havecp = True
        End If
        For half As Integer = 0 To 512 Step 512
            For k As Integer = 13 To 124
                r = 0 : i = 0
                For n As Integer = 0 To 511
                    r += tb(half + n) * cpcos((k * n) And 511)
                    i -= tb(half + n) * cpsin((k * n) And 511)
                Next
                re(k) = r : im(k) = i
            Next
            frame = New Single(109) {}
            For k As Integer = 14 To 123
                r = re(k) : i = im(k)
                If wintype <> 0 Then
                    r = CSng(0.54 * re(k) - 0.23 * (re(k - 1) + re(k + 1)))
                    i = CSng(0.54 * im(k) - 0.23 * (im(k - 1) + im(k + 1)))
                End If
                m = r * r + i * i
                If Not expand Then m = CSng(Math.Sqrt(m))
                If wintype = 0 Then m *= 0.8
                If m > 1.25 Then m = 1.25
                frame(k - 14) = m
            Next
            magcp.Enqueue(frame)
        Next
    End Sub
End Module
