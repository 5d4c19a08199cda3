Imports System.IO

''' <summary>
''' The rules pelterio's jobs rest on, through its own modules.
''' </summary>
<TestFixture> Partial Public Class Rules
    ''' <summary>
    ''' Passes on ReadSample's result unchanged; going by the loop in Peaks, a positive value means
    ''' a block is ready in ibuff, 0 means none yet, and -1 means the end of the file.
    ''' </summary>
    Private Shared Function ReadBlock(ByVal r As wavrd) As Integer
        Return r.ReadSample()
    End Function

    <Test> Public Sub WavReaderTakes16BitMonoAt44100Or11025Only()
        Ui.Run(Sub()
                   ' Each key is the path Write returns, and each value is the exact text OpenFile
                   ' must give back, with "" meaning accepted; each rejected file differs from
                   ' mono44 in only the rate, the channel count or the sample size.
                   Dim cases As New Dictionary(Of String, String) From {
                       {Write("mono44.wav", 44100, Tone(44100, 0.2, 1000)), ""},
                       {Write("mono11.wav", 11025, Tone(11025, 0.2, 1000)), ""},
                       {Write("mono22.wav", 22050, Tone(22050, 0.2, 1000)), "rate 22050?" & vbCrLf & "only 11025 or 44100"},
                       {Write("stereo44.wav", 44100, Tone(44100, 0.2, 1000, 2), 2), "Must be Mono"},
                       {Write("eight44.wav", 44100, Tone(44100, 0.2, 1000), 1, 8), "Must be 16 bit samples"}}
                   For Each c As KeyValuePair(Of String, String) In cases
                       Dim r As New wavrd(c.Key)
                       Assert.AreEqual(c.Value, r.OpenFile(), c.Key)
                       ' The error code follows the message: 0 when OpenFile returns "", and 1 for
                       ' every rejection.
                       Assert.AreEqual(If(c.Value = "", 0, 1), r._errorCode, c.Key)
                       r.close()
                   Next
               End Sub)
    End Sub

    ''' <summary>
    ''' Feeds a .wav through wavrd, filter and SpectrumAnalyzer as Form1.ProcessBlock does at zoom 5, and
    ''' returns the peak bin of each waterfall row and of each overview frame.
    ''' </summary>
    Private Shared Sub Peaks(ByVal file As String, ByVal rows As List(Of Integer), ByVal overview As List(Of Integer), Optional ByVal tops As List(Of Single) = Nothing)
        sother.ZoomLevel = 5
        sother.Speed = 2
        sother.inits(True)
        SpectrumAnalyzer.stbin = 140
        Dim r As New wavrd(file)
        Assert.AreEqual("", r.OpenFile())
        r.rdahead()
        ' The filter and both result lists are shared, so they are cleared first to keep an
        ' earlier run's rows and frames out of this file's peaks.
        filter.clear()
        SpectrumAnalyzer.magr.Clear()
        SpectrumAnalyzer.magcp.Clear()
        Dim tb(1023) As Single, n As Integer
        Do
            n = r.ReadSample()
            ' A 0 means no block yet, so the UI is pumped and reading retries; only -1 ends the
            ' loop.
            If n = 0 Then Application.DoEvents()
            If n > 0 Then
                filter.addtobuf(r.ibuff)
                ' Only a block that DecodeBlock accepts feeds both views, with the 1024 secondary
                ' samples going to the overview and OutputFloats going to the waterfall.
                If filter.DecodeBlock() > 0 Then
                    filter.DecodeSecondary(tb)
                    SpectrumAnalyzer.docp(tb)
                    SpectrumAnalyzer.addtobuf(filter.OutputFloats)
                End If
            End If
        Loop Until n = -1
        r.close()
        For Each row As Single() In SpectrumAnalyzer.magr
            ' Array.IndexOf returns the first maximum, so a tie reports the lower bin.
            rows.Add(SpectrumAnalyzer.stbin + Array.IndexOf(row, row.Max()))
            If tops IsNot Nothing Then tops.Add(row(300))
        Next
        For Each frame As Single() In SpectrumAnalyzer.magcp
            ' Overview frames start at bin 14, so frame index 0 is reported as 14.
            overview.Add(14 + Array.IndexOf(frame, frame.Max()))
        Next
        ' The lists are emptied again so the next caller starts with no rows or frames.
        SpectrumAnalyzer.magr.Clear()
        SpectrumAnalyzer.magcp.Clear()
    End Sub

    <Test> Public Sub AToneGivesWaterfallRowsAndOverviewFramesPeakingAtItsBins()
        Ui.Run(Sub()
                   For Each rate As Integer In {44100, 11025}
                       Dim rows As New List(Of Integer), overview As New List(Of Integer)
                       Peaks(Write("tone1500-" & rate & ".wav", rate, Tone(rate, 2, 1500)), rows, overview)
                       ' 1500 Hz is bin 299.9 at zoom 5 (5.002 Hz) and 69.7 in the overview (21.533 Hz).
                       Assert.Greater(rows.Count, 30, rate.ToString)
                       ' Only the second half of the rows is checked, which leaves the first rows
                       ' free to settle.
                       Assert.That(rows.Skip(rows.Count \ 2), NUnit.Framework.Is.All.InRange(299, 300), rate.ToString)
                       Assert.Greater(overview.Count, 30, rate.ToString)
                       Assert.That(overview.Skip(4), NUnit.Framework.Is.All.InRange(69, 70), rate.ToString)
                   Next
                   ' The top bin, stbin + 300, starts each row afresh like the others.
                   Dim tops As New List(Of Single)
                   ' A tone of 440 × binsz sits on bin 440, which is stbin + 300 and is read
                   ' through row(300).
                   Peaks(Write("tone-top.wav", 44100, Tone(44100, 2, 440 * sother.binsz)), New List(Of Integer), New List(Of Integer), tops)
                   ' The upper bound of 1.25 would fail if bin 300 carried its value over and grew
                   ' from row to row.
                   Assert.That(tops.Skip(tops.Count \ 2), NUnit.Framework.Is.All.InRange(0.1, 1.25))
               End Sub)
    End Sub

    <Test> Public Sub AZoomChangeWhileStoppedKeepsTheCentreInsideTheZoomRange()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Raise(f.ZoomLabel5, "OnClick")
                   SpectrumAnalyzer.stbin = 140
                   ' At zoom 5 (5.002 Hz per bin) this is (140 + 150) × 5.002 ≈ 1450.6 Hz, the
                   ' middle of the 300-bin view.
                   Dim centre As Double = (SpectrumAnalyzer.stbin + 150) * sother.binsz
                   Raise(f.ZoomLabel2, "OnClick")
                   Assert.AreEqual(2, sother.ZoomLevel)
                   ' The tolerance is one bin at the new zoom, because stbin can only land on
                   ' whole bins.
                   Assert.AreEqual(centre, (SpectrumAnalyzer.stbin + 150) * sother.binsz, sother.binsz)
                   ' At 8 Hz the same centre would put the view below binlo, so it stops there.
                   Raise(f.ZoomLabel8, "OnClick")
                   Assert.AreEqual(sother.binlo, SpectrumAnalyzer.stbin)
                   ' Zoom 5 and stbin 140 are restored because this state is shared with the other
                   ' tests.
                   Raise(f.ZoomLabel5, "OnClick")
                   SpectrumAnalyzer.stbin = 140
               End Sub)
    End Sub
End Class
