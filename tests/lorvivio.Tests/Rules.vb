Imports System.IO

''' <summary>
''' The rules the jobs rest on, through lorvivio's own modules.
''' </summary>
<TestFixture> Partial Public Class Rules
    ''' <summary>
    ''' Gives the count that ReadSamples returns for one read.
    ''' </summary>
    Private Shared Function ReadBlock(ByVal r As wavrd) As Integer
        Return r.ReadSamples()
    End Function

    ''' <summary>
    ''' Each file is paired with the message OpenFile must return, and an empty message means
    ''' accepted.
    ''' </summary>
    <Test> Public Sub WavReaderTakesOnly16BitMonoAtTheSetRate()
        Ui.Run(Sub()
                   ' True makes 44100 the only accepted rate. The second half of the test sets it
                   ' to False, which makes 48000 the accepted rate.
                   Form1.mysetis44 = True
                   Dim mono44 As String = Write("mono44.wav", 44100, Tone(44100, 0.2, 1000))
                   Dim mono48 As String = Write("mono48.wav", 48000, Tone(48000, 0.2, 1000))
                   ' Write puts bits into the header only, so eight44.wav still holds 16-bit data.
                   ' Its 8 in the header is the only thing under test there.
                   Dim cases As New Dictionary(Of String, String) From {
                       {mono44, ""},
                       {Write("stereo44.wav", 44100, Tone(44100, 0.2, 1000, 2), 2), "Must be Mono"},
                       {Write("eight44.wav", 44100, Tone(44100, 0.2, 1000), 1, 8), "Must be 16 bit samples"},
                       {mono48, "only 44100"},
                       {Path.Combine(Folder, "missing.wav"), "file not found"},
                       {Write("short.wav", 44100, New Short(10) {}), "invalid file"}}
                   For Each c As KeyValuePair(Of String, String) In cases
                       Dim r As New wavrd(c.Key)
                       Assert.AreEqual(c.Value, r.OpenFile(), c.Key)
                       ' ErrorFlag must be 1 exactly when a message came back.
                       Assert.AreEqual(If(c.Value = "", 0, 1), r.ErrorFlag, c.Key)
                       r.close()
                   Next
                   Form1.mysetis44 = False
                   ' With the setting flipped, the same 48000 file passes and the 44100 one is
                   ' refused.
                   Dim r48 As New wavrd(mono48), r44 As New wavrd(mono44)
                   Assert.AreEqual("", r48.OpenFile())
                   Assert.AreEqual("only 48000", r44.OpenFile())
                   r48.close()
                   r44.close()
                   ' Restored, because the other tests write 44100 files.
                   Form1.mysetis44 = True
               End Sub)
    End Sub

    ''' <summary>
    ''' Feeds a .wav through wavrd, filter and SpectrumAnalyzer as Form1's playing does, and returns
    ''' the peak bin of each waterfall row.
    ''' </summary>
    Private Shared Function PeakBins(ByVal file As String, Optional ByVal tops As List(Of Single) = Nothing) As List(Of Integer)
        Form1.mysetis44 = True
        Dim r As New wavrd(file)
        Assert.AreEqual("", r.OpenFile())
        r.rdahead()
        ' Filter state and earlier rows are cleared, so only this file's rows are counted.
        filter.clear()
        SpectrumAnalyzer.magr.Clear()
        Dim n As Integer
        Do
            n = r.ReadSamples()
            ' A read of 0 means no samples are ready yet, so messages are pumped and the loop
            ' tries again; -1 ends it.
            If n = 0 Then Application.DoEvents()
            If n > 0 Then
                filter.addtobuf(r.ibuff)
                ' Only a decoded block goes on through the secondary stage into the spectrum rows.
                If filter.DecodeBlock() > 0 Then
                    filter.DecodeSecondary()
                    SpectrumAnalyzer.addtobuf(filter.OutputFloats)
                End If
            End If
        Loop Until n = -1
        r.close()
        Dim peaks As New List(Of Integer)
        For Each row As Single() In SpectrumAnalyzer.magr
            ' The row index of the maximum is offset by stbin; on ties Array.IndexOf takes the
            ' lowest bin.
            peaks.Add(SpectrumAnalyzer.stbin + Array.IndexOf(row, row.Max()))
            ' Index 300 is the top bin, stbin + 300.
            If tops IsNot Nothing Then tops.Add(row(300))
        Next
        SpectrumAnalyzer.magr.Clear()
        Return peaks
    End Function

    ''' <summary>
    ''' The first 20 fast rows and the first 5 slow rows are not checked; the rest must stay on bin
    ''' 278 or 279.
    ''' </summary>
    <Test> Public Sub AToneGivesWaterfallRowsPeakingAtItsBinInFastAndSlowMode()
        Ui.Run(Sub()
                   Dim file As String = Write("tone1500.wav", 44100, Tone(44100, 2, 1500))
                   ' 1500 Hz at 5512.5 / 1024 = 5.383 Hz a bin is bin 278.6.
                   Dim fast As List(Of Integer) = PeakBins(file)
                   Assert.Greater(fast.Count, 60)
                   Assert.That(fast.Skip(20), NUnit.Framework.Is.All.InRange(278, 279))
                   SpectrumAnalyzer.SlowMode = True
                   ' Re-initialised after the mode switch, before the slow rows are made.
                   sother.inits()
                   Dim slow As List(Of Integer) = PeakBins(file)
                   ' In slow mode too the top bin, stbin + 300, starts each row afresh like the others.
                   Dim tops As New List(Of Single)
                   ' 440 × 5512.5 / 1024 Hz is exactly bin 440, the top bin when stbin is 140.
                   PeakBins(Write("tone-top.wav", 44100, Tone(44100, 2, 440 * 5512.5 / 1024)), tops)
                   SpectrumAnalyzer.SlowMode = False
                   ' The top bin of the later rows must stay between 0.1 and 1.25 rather than keep
                   ' growing.
                   Assert.That(tops.Skip(tops.Count \ 2), NUnit.Framework.Is.All.InRange(0.1, 1.25))
                   Assert.Greater(slow.Count, 10)
                   Assert.That(slow.Skip(5), NUnit.Framework.Is.All.InRange(278, 279))
               End Sub)
    End Sub

    <Test> Public Sub RecordingFilesOpenAgainWithTheirSizes()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   ' The relative folder resolves in the exe's folder set by Started. It is
                   ' emptied so the file written here is the only one.
                   Directory.CreateDirectory("recordings")
                   For Each old As String In Directory.GetFiles("recordings")
                       File.Delete(old)
                   Next
                   Assert.AreEqual("", files.openwr(True))
                   Dim block(8191) As Byte
                   For i As Integer = 1 To 3
                       ' Each 8192-byte block is retried for up to 2 s until dowrite returns an
                       ' empty string.
                       Assert.IsTrue(Pump(Function() files.dowrite(block) = "", 2))
                   Next
                   Pump(Function() False, 0.2)
                   files.closewr()
                   Dim written As String = Directory.GetFiles("recordings").Single()
                   ' 44 header bytes plus 3 × 8192 = 24576 data bytes gives 24620.
                   Assert.AreEqual(44 + 3 * 8192, New FileInfo(written).Length)
                   Dim r As New wavrd(written)
                   Assert.AreEqual("", r.OpenFile())
                   r.close()
                   Dim b() As Byte = File.ReadAllBytes(written)
                   ' The RIFF size at offset 4 is 36 + 24576 = 24612, and the data size at offset
                   ' 40 is 24576.
                   Assert.AreEqual({36 + 3 * 8192, 3 * 8192}, {BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 40)})
                   Directory.Delete("recordings", True)
                   ' With the folder gone, openwr reports "no directory".
                   Assert.AreEqual("no directory", files.openwr(True))
               End Sub)
    End Sub

    ''' <summary>
    ''' Needs no form, so it runs outside Ui.Run. CBF43926 is the well-known CRC-32 of "123456789",
    ''' and a missing file makes rcrc return False.
    ''' </summary>
    <Test> Public Sub Crc32OfAFileAndOfAMissingOne()
        Dim digits As String = Path.Combine(Folder, "digits.txt")
        File.WriteAllText(digits, "123456789")
        Dim hash As String = ""
        Assert.IsTrue(CrcChecker.rcrc(digits, hash))
        Assert.AreEqual("CBF43926", hash)
        Assert.IsFalse(CrcChecker.rcrc(Path.Combine(Folder, "missing.bin"), hash))
    End Sub
End Class
