Imports System.IO

''' <summary>
''' One test a job of lorvivio, driven from its main window as a user drives it.
''' </summary>
<TestFixture> Partial Public Class Jobs
    ''' <summary>
    ''' Row of a frequency in the waterfall at 44100 Hz (5.383 Hz a bin), bin 0 at the bottom.
    ''' </summary>
    Private Shared Function RowOf(ByVal hz As Double) As Double
        ' Bin width is 5512.5 / 1024 = 5.383 Hz, and bin stbin sits on row 299, with each higher
        ' bin one row up. For example, with stbin 100, 1500 Hz is bin 278.6 and lands on row 299 -
        ' 178.6 = 120.4.
        Return 299 - (hz / (5512.5 / 1024) - SpectrumAnalyzer.stbin)
    End Function

    ''' <summary>
    ''' Start-up state: both source buttons are enabled, and all three buttons lie fully inside the
    ''' client area where a user can reach them.
    ''' </summary>
    <Test> Public Sub StartsWithTheDevicesOpenAndBothSourcesEnabled()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim hash As String = ""
                   Assert.IsTrue(f.Visible And f.rdwavButton.Enabled And f.rdLineButton.Enabled)
                   Assert.IsTrue(Inside(f, f.rdwavButton) And Inside(f, f.rdLineButton) And Inside(f, f.StopButton))
                   ' Zero from geterr is what a device opened without error reports here.
                   Assert.AreEqual(0, AudioDevice.geterr())
                   ' The relative name resolves in the exe's folder, which Started made the
                   ' current directory; rcrc fills hash for comparison with the form's own ishash.
                   Assert.IsTrue(CrcChecker.rcrc("lorvivio.exe", hash))
                   Assert.AreEqual(hash, f.ishash)
               End Sub)
    End Sub

    <Test> Public Sub PlaysA44100WavToTheWaterfallAndTheSoundCardUntilItEnds()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   ' The file's length before playing, so that only what this play appends is read
                   ' back.
                   Dim before As Long = New FileInfo(AudioOut).Length
                   Play(f, Write("tone1500.wav", 44100, Tone(44100, 3, 1500)))
                   Assert.IsFalse(f.Timer1.Enabled)
                   Assert.IsTrue(f.rdwavButton.Enabled)
                   ' The newest waterfall column must peak within 1.5 rows of the row that RowOf
                   ' gives for 1500 Hz.
                   Assert.AreEqual(RowOf(1500), BrightestRow(f._spectrumBitmap, f._columnX), 1.5)
                   ' Samples adds its own 44, so skipping before - 44 starts exactly at the first
                   ' byte this play appended.
                   Dim played() As Short = Samples(AudioOut, before - 44)
                   ' More than 11025 samples, and both Level calls use 11025 as the rate of the
                   ' played-back audio.
                   Assert.Greater(played.Length, 11025)
                   Assert.Greater(Level(played, 11025, 1500), 10 * Level(played, 11025, 1000))
               End Sub)
    End Sub

    ''' <summary>
    ''' A click at the left edge of MuteLabel gives "Mute", and one at the right edge then gives
    ''' "Narw".
    ''' </summary>
    <Test> Public Sub AudioLabelMutesAndTheWheelShiftsTheView()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Raise(f.MuteLabel, "OnMouseClick", 1)
                   Assert.AreEqual("Mute", f.MuteLabel.Text)
                   Raise(f.MuteLabel, "OnMouseClick", f.MuteLabel.Width - 1)
                   Assert.AreEqual("Narw", f.MuteLabel.Text)
                   Dim st As Integer = SpectrumAnalyzer.stbin
                   ' The pointer enters the picture first, as it would before a real wheel turn.
                   Raise(f.PictureBox1, "OnMouseEnter")
                   Raise(f.PictureBox1, "OnMouseWheel", delta:=120)
                   ' One notch (delta 120) lowers stbin by the system's scroll-lines setting.
                   Assert.AreEqual(st - SystemInformation.MouseWheelScrollLines, SpectrumAnalyzer.stbin)
                   ' 200 notches push stbin far enough to reach its floor, which is 55 here.
                   Raise(f.PictureBox1, "OnMouseWheel", delta:=120 * 200)
                   Assert.AreEqual(55, SpectrumAnalyzer.stbin)
                   ' stbin is restored so that RowOf in later tests starts from the usual view.
                   SpectrumAnalyzer.stbin = st
               End Sub)
    End Sub

    ''' <summary>
    ''' The queued answers fill the file dialog, then read and close the message box; Message keeps
    ''' "caption: text", and the digest is matched as a prefix.
    ''' </summary>
    <Test> Public Sub Md5OfAChosenFileIsShown()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim digits As String = Path.Combine(Folder, "digits.txt")
                   File.WriteAllText(digits, "123456789")
                   WhenDialog(FileAnswer(digits), MessageAnswer())
                   Pick(f.FilesToolStripMenuItem, f.MDStripMenuItem1)
                   StringAssert.Contains("25 F9 E7 94 32 3B 45 38 85 F5 18 1F 1B 62 4D B", Message)
               End Sub)
    End Sub

    ''' <summary>
    ''' Speed steps: "x4" at start, "/2" in slow mode, and "x3" in fast mode after a left click.
    ''' Each right-edge click steps the other way.
    ''' </summary>
    <Test> Public Sub SlowAndFastModesWithTheirSpeedSteps()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Assert.AreEqual("-  x4  +", f.speedlabel.Text)
                   Raise(f.WidthLabel, "OnClick")
                   Assert.AreEqual("Slow", f.WidthLabel.Text)
                   Assert.IsTrue(SpectrumAnalyzer.SlowMode)
                   Raise(f.speedlabel, "OnMouseClick", 1)
                   Assert.AreEqual("-  /2  +", f.speedlabel.Text)
                   ' A play in slow mode must still put 1500 Hz on its row.
                   Play(f, Write("tone1500.wav", 44100, Tone(44100, 3, 1500)))
                   Assert.AreEqual(RowOf(1500), BrightestRow(f._spectrumBitmap, f._columnX), 1.5)
                   Raise(f.speedlabel, "OnMouseClick", f.speedlabel.Width - 1)
                   Raise(f.WidthLabel, "OnClick")
                   Assert.AreEqual("Fast", f.WidthLabel.Text)
                   Raise(f.speedlabel, "OnMouseClick", 1)
                   Assert.AreEqual("-  x3  +", f.speedlabel.Text)
                   Raise(f.speedlabel, "OnMouseClick", f.speedlabel.Width - 1)
                   Assert.AreEqual(3UI, SpectrumAnalyzer.wide)
               End Sub)
    End Sub

    ''' <summary>
    ''' Right-edge clicks cycle through five labels, so seven clicks wrap once and end on FFTn.
    ''' </summary>
    <Test> Public Sub AudioModesStepThroughAndFftModeKeepsOnlyTheBand()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   For Each label As String In {"Wide", "FFTn", "FFTw", "Mute", "Narw", "Wide", "FFTn"}
                       Raise(f.MuteLabel, "OnMouseClick", f.MuteLabel.Width - 1)
                       Assert.AreEqual(label, f.MuteLabel.Text)
                   Next
                   ' 1500 Hz lies in the shown band; 3000 Hz is above bin 450, which FFT audio removes.
                   Dim two() As Short = Tone(44100, 4, 1500)
                   Dim high() As Short = Tone(44100, 4, 3000)
                   For i As Integer = 0 To two.Length - 1
                       ' Two sines of amplitude 8000 peak at 16000 together, which fits in a
                       ' Short.
                       two(i) += high(i)
                   Next
                   Dim before As Long = New FileInfo(AudioOut).Length
                   Play(f, Write("twotones.wav", 44100, two))
                   Dim played() As Short = Samples(AudioOut, before - 44)
                   ' In FFTn mode the 3000 Hz part must come out at least ten times weaker than
                   ' 1500 Hz.
                   Assert.Greater(Level(played, 11025, 1500), 10 * Level(played, 11025, 3000))
                   ' Three more clicks from FFTn (FFTw, Mute, Narw) leave the mode where other
                   ' tests expect it.
                   For i As Integer = 1 To 3
                       Raise(f.MuteLabel, "OnMouseClick", f.MuteLabel.Width - 1)
                   Next
                   Assert.AreEqual("Narw", f.MuteLabel.Text)
               End Sub)
    End Sub
End Class
