Imports System.IO

''' <summary>
''' The job tests of pelterio's own: those that read the same in lorvivio are in Shared/CommonJobs.vb.
''' </summary>
<TestFixture> Partial Public Class Jobs
    ''' <summary>
    ''' Row of a frequency in the waterfall at the current zoom, bin 0 at the bottom.
    ''' </summary>
    Private Shared Function RowOf(ByVal hz As Double) As Double
        ' binsz changes with the zoom. For example, with binsz 5.383 and stbin 140, 1500 Hz is bin
        ' 278.6 and lands on row 299 - 138.6 = 160.4.
        Return 299 - (hz / sother.binsz - SpectrumAnalyzer.stbin)
    End Function

    ''' <summary>
    ''' Start-up also shows the delay and speed labels that go with zoom 5.
    ''' </summary>
    <Test> Public Sub StartsWithTheDevicesOpenZoom5AndBothSourcesEnabled()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim hash As String = ""
                   Assert.IsTrue(f.Visible And f.rdwavButton.Enabled And f.rdLineButton.Enabled)
                   Assert.IsTrue(Inside(f, f.rdwavButton) And Inside(f, f.rdLineButton) And Inside(f, f.StopButton))
                   Assert.AreEqual(0, AudioIo.geterr())
                   ' The two labels are compared together as one array.
                   Assert.AreEqual({"200mS", "25mS"}, {f.dlyLAB.Text, f.spdLabel.Text})
                   Assert.IsTrue(CrcChecker.rcrc("pelterio.exe", hash))
                   Assert.AreEqual(hash, f.ishash)
               End Sub)
    End Sub

    <Test> Public Sub PlaysA44100WavToTheWaterfallOverviewAndSoundCard()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim before As Long = New FileInfo(AudioOut).Length
                   Play(f, Write("tone1500.wav", 44100, Tone(44100, 3, 1500)))
                   Assert.IsFalse(f.Timer1.Enabled)
                   Assert.AreEqual(RowOf(1500), BrightestRow(f._spectrumBitmap, f._columnX), 1.5)
                   ' The overview has 21.533 Hz a row from 14 rows up, bottom first.
                   Dim xpcp As Object = GetType(Form1).GetField("xpcp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                   ' For example, 1500 / 21.533 = 69.66 rows, minus 14 gives 55.66, so the
                   ' expected row is 109 - 55.66 = 53.34.
                   Assert.AreEqual(109 - (1500 / 21.533203125 - 14), BrightestRow(f._panel3Bitmap, CInt(xpcp)), 1.5)
                   Dim played() As Short = Samples(AudioOut, before - 44)
                   Assert.Greater(played.Length, 11025)
                   Assert.Greater(Level(played, 11025, 1500), 10 * Level(played, 11025, 1000))
               End Sub)
    End Sub

    <Test> Public Sub PlaysAn11025Wav()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim x As Integer = f._columnX
                   Play(f, Write("tone1500at11025.wav", 11025, Tone(11025, 3, 1500)))
                   ' Column advance is taken modulo 600 to survive wrapping: from 590 to 15 gives
                   ' (15 - 590 + 600) mod 600 = 25.
                   Assert.Greater((f._columnX - x + 600) Mod 600, 20)
                   Assert.AreEqual(RowOf(1500), BrightestRow(f._spectrumBitmap, f._columnX), 1.5)
               End Sub)
    End Sub

    <Test> Public Sub ZoomAndSpeedChangeWhilePlayingAndKeepTheCentre()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   ' The frequency of the middle row, stbin + 150, which a zoom change must keep.
                   Dim centre As Double = (SpectrumAnalyzer.stbin + 150) * sother.binsz
                   WhenDialog(FileAnswer(Write("tone1500.wav", 44100, Tone(44100, 4, 1500))))
                   f.rdwavButton.PerformClick()
                   ' Half a second of playing, then the zoom changes mid-stream.
                   Pump(Function() False, 0.5)
                   Raise(f.ZoomLabel3, "OnClick")
                   Pump(Function() False, 1)
                   Assert.AreEqual("333mS", f.dlyLAB.Text)
                   ' After zoom 3 the middle frequency may drift by at most one new bin.
                   Assert.AreEqual(centre, (SpectrumAnalyzer.stbin + 150) * sother.binsz, sother.binsz)
                   f.SpdTrackBar.Value = 8
                   ' Moving the speed bar while playing must still let the play end within 10 s.
                   Assert.IsTrue(Pump(Function() Not f.Timer1.Enabled, 10))
                   Assert.AreEqual("100mS", f.spdLabel.Text)
                   Assert.AreEqual(RowOf(1500), BrightestRow(f._spectrumBitmap, f._columnX), 1.5)
                   ' Zoom 5 and speed 2 are restored for the tests that follow.
                   Raise(f.ZoomLabel5, "OnClick")
                   f.SpdTrackBar.Value = 2
               End Sub)
    End Sub

    <Test> Public Sub OverviewClickRecentresTheViewAndItsMenuSetsTheColour()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim st As Integer = SpectrumAnalyzer.stbin
                   ' Row 60 from the top is (110 - 60 + 14) x 21.533 = 1378 Hz.
                   Raise(f.PictureBox3, "OnMouseDown", y:=60)
                   Assert.AreEqual(1378.125 / sother.binsz - 150, SpectrumAnalyzer.stbin, 1)
                   SpectrumAnalyzer.stbin = st
                   Assert.IsTrue(f.p3Selected.Checked)
                   f.p3bluewhite.PerformClick()
                   ' The colour items act as a pair: checking one unchecks the other.
                   Assert.IsTrue(f.p3bluewhite.Checked And Not f.p3Selected.Checked)
                   f.p3Selected.PerformClick()
                   Assert.IsTrue(f.p3Selected.Checked And Not f.p3bluewhite.Checked)
               End Sub)
    End Sub

    <Test> Public Sub AudioLabelMutesAndTheWheelShiftsTheViewInsideTheZoomRange()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   ' Left-edge clicks go from the start label to "Audio", then to "Mute".
                   Raise(f.MuteLabel, "OnMouseClick", 1)
                   Assert.AreEqual("Audio", f.MuteLabel.Text)
                   Raise(f.MuteLabel, "OnMouseClick", 1)
                   Assert.AreEqual("Mute", f.MuteLabel.Text)
                   Raise(f.PictureBox1, "OnMouseEnter")
                   ' 200 notches pin stbin at binlo, the floor for this zoom.
                   Raise(f.PictureBox1, "OnMouseWheel", delta:=120 * 200)
                   Assert.AreEqual(sother.binlo, SpectrumAnalyzer.stbin)
                   ' One reverse notch raises stbin by the scroll-lines setting.
                   Raise(f.PictureBox1, "OnMouseWheel", delta:=-120)
                   Assert.AreEqual(sother.binlo + SystemInformation.MouseWheelScrollLines, SpectrumAnalyzer.stbin)
                   ' Reset to 140, the start value that the other tests' rows assume.
                   SpectrumAnalyzer.stbin = 140
               End Sub)
    End Sub

    <Test> Public Sub Md5AndCrc32OfAChosenFileAreShown()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim digits As String = Path.Combine(Folder, "digits.txt")
                   File.WriteAllText(digits, "123456789")
                   WhenDialog(FileAnswer(digits), MessageAnswer())
                   ' Pick opens Files and Checksum before clicking, because Mono acts only on
                   ' items whose menu is open.
                   Pick(f.FilesToolStripMenuItem, f.ChecksumMenuItem, f.MDToolStripMenuItem)
                   StringAssert.Contains("25 F9 E7 94 32 3B 45 38 85 F5 18 1F 1B 62 4D B", Message)
                   ' A second WhenDialog is needed, because the first timer stopped once both of
                   ' its answers were used.
                   WhenDialog(FileAnswer(digits), MessageAnswer())
                   Pick(f.FilesToolStripMenuItem, f.ChecksumMenuItem, f.CRCToolStripMenuItem)
                   ' Compared in full: caption, file name, a CRLF, then the CRC.
                   Assert.AreEqual("CRC32 Calculator: CRC32 digits.txt" & vbCrLf & "CBF43926", Message)
               End Sub)
    End Sub
End Class
