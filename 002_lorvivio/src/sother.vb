''' <summary>
''' Tracks the spectrum of a sample stream over bins 55 to 440 of a 1024-point transform, using a
''' sliding-window Goertzel filter for each bin. inits resets the state and must run before Process.
''' Process updates every bin for each sample and, on the last sample of a call once Ready is set,
''' writes Real and Imag. sopwindow then applies a Hamming window to those values.
''' </summary>
Module sother
    Const N As Integer = 1024
    Dim sintab(N - 1), costab(N - 1) As Double
    Friend Real(N - 1), Imag(N - 1) As Single
    Dim havetab As Boolean = False
    Dim z1es(N - 1), z2es(N - 1) As Single
    Dim dly(N - 1) As Single, dlpt As Integer
    Dim db, dc As Single
    Dim oldstbin As Integer = 1
    Friend srex(N), simx(N) As Single
    Friend Ready As Boolean
    Public Sub inits()
        Dim fr As Double
        For i = 0 To N - 1
            If Not havetab Then
                fr = 2 * System.Math.PI * i / N
                sintab(i) = Math.Sin(fr)
                costab(i) = Math.Cos(fr)
            End If
            z2es(i) = 0 : z1es(i) = 0 : Real(i) = 0 : Imag(i) = 0
        Next
        havetab = True
        dlpt = 0
        System.Array.Clear(dly, 0, N)
        Ready = False
    End Sub
    Public Sub Process(ByVal insamp() As Single, ByVal st As Integer, ByVal ed As Integer)
        Dim i, j As Integer                          'input sample to process
        Dim c, s As Single
        For j = st To ed
            ' Subtracting the sample from 1024 steps earlier means each resonator responds only to
            ' the last 1024 samples.
            dc = insamp(j) - dly(dlpt)
            dly(dlpt) = insamp(j)
            For i = 55 To 440
                db = CSng(dc + 2 * costab(i) * z1es(i) - z2es(i))
                If (j = ed And Ready) Then
                    c = CSng(db * costab(i))
                    s = CSng(db * sintab(i))
                    Real(i) = c - z1es(i)
                    Imag(i) = s
                    db *= 0.9999
                End If
                z2es(i) = z1es(i)
                z1es(i) = db
            Next i
            dlpt += 1 : If (dlpt >= N - 1) Then Ready = True
            dlpt = dlpt And (N - 1)
        Next j
    End Sub
    Public Sub sopwindow(ByVal st As Integer, ByVal ed As Integer)
        Dim i As Integer
        For i = st To ed
            ' Applies the Hamming window as a three-tap convolution across bins, so st - 1 and ed
            ' + 1 must lie within 0 to N - 1.
            srex(i) = CSng(0.54 * Real(i) - 0.23 * (Real(i - 1) + Real(i + 1)))
            simx(i) = CSng(0.54 * Imag(i) - 0.23 * (Imag(i - 1) + Imag(i + 1)))
        Next
    End Sub
End Module
