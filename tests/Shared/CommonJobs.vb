Imports System.IO

''' <summary>
''' The job tests that read the same in both programs, compiled into each test project so that
''' they drive that program's own main window (Form1, RowOf and My come from the project).
''' </summary>
Partial Public Class Jobs
    ''' <summary>
    ''' A stereo file is refused with this exact message, and the line-input button stays enabled
    ''' afterwards.
    ''' </summary>
    <Test> Public Sub RefusesAStereoWavWithAMessage()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Play(f, Write("stereo.wav", 44100, Tone(44100, 1, 1000, 2), 2), MessageAnswer())
                   Assert.AreEqual("Invalid .wav file: Error: Must be Mono", Message)
                   Assert.IsTrue(f.rdLineButton.Enabled)
               End Sub)
    End Sub

    <Test> Public Sub ShowsLiveLineInputUntilStop()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   ' The variable is set before the click because WaveIn.Start reads WINMM_WAVEIN
                   ' when it starts; the data chunk of that 5 s, 1200 Hz file then arrives as
                   ' DataReady buffers in real time.
                   Environment.SetEnvironmentVariable("WINMM_WAVEIN", Write("line1200.wav", 44100, Tone(44100, 5, 1200, 2), 2))
                   Dim x As Integer = f._columnX
                   f.rdLineButton.PerformClick()
                   ' _columnX wraps at 600, so the distance is taken modulo 600: from x = 590 to a
                   ' new _columnX of 40 gives (40 - 590 + 600) Mod 600 = 50, which passes.
                   Assert.IsTrue(Pump(Function() (f._columnX - x + 600) Mod 600 > 40))
                   ' The brightest row of the newest column must sit within 1.5 rows of the row
                   ' for 1200 Hz.
                   Assert.AreEqual(RowOf(1200), BrightestRow(f._spectrumBitmap, f._columnX), 1.5)
                   f.StopButton.PerformClick()
                   ' After Stop, Timer2 is off and both source buttons are usable again.
                   Assert.IsFalse(f.Timer2.Enabled)
                   Assert.IsTrue(f.rdLineButton.Enabled And f.rdwavButton.Enabled)
               End Sub)
    End Sub

    <Test> Public Sub RecordsLiveInputIntoTheRecordingsFolder()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   ' The folder is emptied first so that Single() below finds only the file this
                   ' recording makes.
                   Directory.CreateDirectory("recordings")
                   For Each old As String In Directory.GetFiles("recordings")
                       File.Delete(old)
                   Next
                   Environment.SetEnvironmentVariable("WINMM_WAVEIN", Write("line1200.wav", 44100, Tone(44100, 5, 1200, 2), 2))
                   f.rdLineButton.PerformClick()
                   f.recButton.PerformClick()
                   Assert.AreEqual("Recording", f.recButton.Text)
                   ' The condition never holds, so this only lets the input timer and the window
                   ' run for the 1.5 given.
                   Pump(Function() False, 1.5)
                   f.recButton.PerformClick()
                   f.StopButton.PerformClick()
                   Dim b() As Byte = File.ReadAllBytes(Directory.GetFiles("recordings").Single())
                   ' 44 bytes of header plus more than 8192 data bytes, that is more than 4096
                   ' 16-bit mono samples.
                   Assert.Greater(b.Length, 44 + 8192)
                   ' The two RIFF sizes must match the file: the size at byte 4 excludes the first
                   ' 8 bytes, and the data size at byte 40 excludes the whole 44-byte header.
                   Assert.AreEqual(b.Length - 8, BitConverter.ToInt32(b, 4))
                   Assert.AreEqual(b.Length - 44, BitConverter.ToInt32(b, 40))
                   ' Bytes 22 and 34 of a canonical header are the channel count and bits per
                   ' sample: mono, 16-bit, at 44100 Hz (byte 24).
                   Assert.AreEqual({1S, 16S}, {BitConverter.ToInt16(b, 22), BitConverter.ToInt16(b, 34)})
                   Assert.AreEqual(44100, BitConverter.ToInt32(b, 24))
                   Dim rec() As Short = Samples(Directory.GetFiles("recordings").Single())
                   ' The recording must carry the 1200 Hz input tone at more than ten times the
                   ' level found at 1000 Hz.
                   Assert.Greater(Level(rec, 44100, 1200), 10 * Level(rec, 44100, 1000))
               End Sub)
    End Sub

    <Test> Public Sub DisplayControlsSetGainBaseAblInversionAndBand()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   f.TrackBar2.Value = 20
                   Assert.AreEqual(1 / 5, filter.dgain, 0.0001)
                   Raise(f.AttCB, "OnClick")
                   Assert.AreEqual(5, filter.dgain, 0.0001)
                   Raise(f.AttCB, "OnClick")
                   f.TrackBar2.Value = 12
                   f.TrackBar1.Value = 40
                   Assert.AreEqual(40, f.dbase)
                   Pick(f.SettingToolStripMenuItem, f.ABLToolStripMenuItem1)
                   Assert.AreEqual("ABL", f.Label2.Text)
                   Pick(f.SettingToolStripMenuItem, f.ABLToolStripMenuItem1)
                   Assert.AreEqual(40, f.TrackBar1.Value)
                   f.TrackBar1.Value = 16
                   Raise(f.InvLabel, "OnClick")
                   Assert.AreEqual("Inv ", f.InvLabel.Text)
                   Raise(f.InvLabel, "OnClick")
                   Assert.AreEqual("Norm", f.InvLabel.Text)
                   f.setmpos(60)
                   Assert.AreEqual(90, f.dstbin)
                   f.setmpos(50)
               End Sub)
    End Sub

    <Test> Public Sub SettingMenuTogglesItsItemsAndShowsMoreAsSettingsGrow()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   ' The Settings count is read before the picks below and compared with it
                   ' afterwards.
                   Dim n As Integer = My.Settings.Settings
                   Pick(f.SettingToolStripMenuItem, f.ScrollMenuItem1)
                   Assert.IsFalse(f.loopscroll)
                   Pick(f.SettingToolStripMenuItem, f.ScrollMenuItem1)
                   Pick(f.SettingToolStripMenuItem, f.ExpandMenuItem)
                   Assert.IsTrue(SpectrumAnalyzer.expand)
                   Pick(f.SettingToolStripMenuItem, f.ExpandMenuItem)
                   Pick(f.SettingToolStripMenuItem, f.HideToolStripMenuItem1)
                   Assert.IsFalse(f.PictureBox2.Visible)
                   Pick(f.SettingToolStripMenuItem, f.HideToolStripMenuItem1)
                   ' Choosing LightBlue sets My.Settings.Column to 1 and unchecks GrayItem;
                   ' picking it again checks GrayItem.
                   Pick(f.SettingToolStripMenuItem, f.ColourToolStripMenuItem1, f.LightBlue)
                   Assert.AreEqual(1, My.Settings.Column)
                   Assert.IsFalse(f.GrayItem.Checked)
                   Pick(f.SettingToolStripMenuItem, f.ColourToolStripMenuItem1, f.LightBlue)
                   Assert.IsTrue(f.GrayItem.Checked)
                   Assert.AreEqual(n + 7, My.Settings.Settings)
                   ' wtypes and initialise_windowtypes are private instance members, so they are
                   ' reached through reflection with NonPublic Or Instance.
                   GetType(Form1).GetField("wtypes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f, 25)
                   GetType(Form1).GetMethod("initialise_windowtypes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {0})
                   Assert.IsTrue(f.ShowTimeMenuItem.Available And f.InverseMenuItem.Available)
                   Assert.IsFalse(f.FFTWindowMenuItem.Available)
               End Sub)
    End Sub

    <Test> Public Sub SoundcardDialogListsTheDevicesAndSavesTheChoice()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim listed As String = ""
                   WhenDialog(Sub(d)
                                  Dim card As Form2 = DirectCast(d, Form2)
                                  ' The first entries come from the Name properties of
                                  ' WaveInDeviceCaps and WaveOutDeviceCaps, the only device in
                                  ' each list.
                                  listed = card.ListBox1.Items(0).ToString & "/" & card.ListBox2.Items(0).ToString
                                  card.Rb48.PerformClick()
                                  card.SaveButton.PerformClick()
                              End Sub)
                   f.SoundcardToolStripMenuItem.PerformClick()
                   Assert.AreEqual("Stand-in input/Stand-in output", listed)
                   ' Choosing 48 kHz and saving clears Is44kHz, and the window title asks for a
                   ' restart.
                   Assert.IsFalse(My.Settings.Is44kHz)
                   StringAssert.Contains("restart", f.Text)
                   ' The setting is put back, since later tests share the same settings.
                   My.Settings.Is44kHz = True
               End Sub)
    End Sub

    <Test> Public Sub AboutShowsNameVersionChecksumAndCpu()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim text As String = ""
                   WhenDialog(Sub(d)
                                  text = DirectCast(d, Form3).Label1.Text
                                  ' Closing the dialog from its handler lets PerformClick below
                                  ' return.
                                  d.Close()
                              End Sub)
                   f.AboutToolStripMenuItem.PerformClick()
                   ' Form3 builds its label from My.Application.Info Title and Version, then
                   ' "CRC32 " with Form1.ishash, then "cpu " with Form1.ulabel, each on its own
                   ' line.
                   StringAssert.StartsWith(GetType(Form1).Assembly.GetName().Name & " " & GetType(Form1).Assembly.GetName().Version.ToString, text)
                   StringAssert.Contains("CRC32 " & f.ishash, text)
                   StringAssert.Contains("cpu", text)
               End Sub)
    End Sub

    <Test> Public Sub ErrorsLogShowsStartupNotesAndLoggedErrors()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   My.Forms.Form5.elog("test note" & vbCrLf)
                   ' elog makes ErrorsToolStripMenuItem visible, so it becomes Available.
                   Assert.IsTrue(f.ErrorsToolStripMenuItem.Available)
                   f.ErrorsToolStripMenuItem.PerformClick()
                   Dim log As Form5 = My.Forms.Form5
                   Assert.IsTrue(log.Visible)
                   ' Form5_Load puts estr in front of whatever elog had already added, so the log
                   ' starts with the startup notes.
                   StringAssert.StartsWith(f.estr, log.TextBox1.Text)
                   StringAssert.Contains("test note", log.TextBox1.Text)
                   ' Form5_FormClosing cancels a user close and hides the form, so it ends neither
                   ' visible nor disposed and keeps its text.
                   log.Close()
                   Assert.IsFalse(log.Visible Or log.IsDisposed)
               End Sub)
    End Sub

    <Test> Public Sub MakeMessageRefusesABadSpacingAndSavesTheMessageWav()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim out As String = Path.Combine(Folder, "msg.wav")
                   Dim refused As Drawing.Color
                   WhenDialog(Sub(d)
                                  Dim m As Form6 = DirectCast(d, Form6)
                                  If m.SelFontButton.Text <> "Internal" Then m.SelFontButton.PerformClick()
                                  m.TextBox1.Text = "------"
                                  m.fnameTB.Text = "msg "
                                  m.coltimeTB.Text = "150"
                                  m.lofreqTB.Text = "1600"
                                  ' A spacing of 3 is refused and turns spaceTB's text red; 25 is
                                  ' then accepted and the file is saved.
                                  m.spaceTB.Text = "3"
                                  m.SaveButton.Enabled = True
                                  m.SaveButton.PerformClick()
                                  refused = m.spaceTB.ForeColor
                                  m.spaceTB.Text = "25"
                                  m.SaveButton.PerformClick()
                                  m.CancellButton.PerformClick()
                              End Sub, FileAnswer(out), MessageAnswer())
                   Pick(f.FilesToolStripMenuItem, f.MakeMessage)
                   Assert.AreEqual(Drawing.Color.Red, refused)
                   ' "-" is three one-pixel columns at 1700 Hz (3/4 of 150 ms each), then a 150 ms blank at 1600 Hz.
                   Dim s() As Short = Samples(out)
                   ' Each "-" is 3 × 4961 + 6615 = 21498 samples: 0.75 × 0.150 × 44100 = 4961.25
                   ' comes out as 4961, and 0.150 × 44100 = 6615; six characters make 128988.
                   Assert.AreEqual(6 * (3 * 4961 + 6615), s.Length)
                   StringAssert.StartsWith("File Saved: " & s.Length & " samples", Message)
                   ' The columns' 1700 Hz tone must be more than ten times stronger than the level
                   ' at 1800 Hz.
                   Assert.Greater(Level(s, 44100, 1700), 10 * Level(s, 44100, 1800))
                   ' At 44100 the written tones pass a low-pass filter (gain 0.78 at 1600 and 1700 Hz) below full loudness.
                   Assert.That(s.Max(), NUnit.Framework.Is.InRange(20000, 25000))
                   ' The message text is kept in My.Settings.msg.
                   Assert.AreEqual("------", My.Settings.msg)
               End Sub)
    End Sub

    <Test> Public Sub MakeMessageLoadsAFontUsesItWhenExternalAndTestsAll()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim font As String = Path.Combine(Folder, "font.asm")
                   ' Ninety-one lines of six hex values, the shape ldfont's table loader accepts,
                   ' as the Rules test checks.
                   File.WriteAllLines(font, Enumerable.Repeat("  db 0x01, 0x81, 0x00, 0x00, 0x00, 0x00", 91))
                   Dim out As String = Path.Combine(Folder, "external.wav"), all As String = Path.Combine(Folder, "testall.wav")
                   Dim fontButton As String = ""
                   WhenDialog(Sub(d)
                                  Dim m As Form6 = DirectCast(d, Form6)
                                  m.LoadFontButton.PerformClick()
                                  fontButton = m.SelFontButton.Text
                                  m.TextBox1.Text = "------"
                                  m.fnameTB.Text = "external "
                                  m.coltimeTB.Text = "150"
                                  m.spaceTB.Text = "25"
                                  m.SaveButton.Enabled = True
                                  m.SaveButton.PerformClick()
                                  m.TestAllButton.PerformClick()
                                  m.CancellButton.PerformClick()
                              End Sub, FileAnswer(font), FileAnswer(out), MessageAnswer(), FileAnswer(all), MessageAnswer())
                   Pick(f.FilesToolStripMenuItem, f.MakeMessage)
                   Assert.AreEqual("External", fontButton)
                   ' In the loaded font every character is one one-pixel column, then the blank.
                   Assert.AreEqual(6 * (4961 + 6615), Samples(out).Length)
                   ' The file written by TestAll is longer than the one holding the six-character
                   ' message.
                   Assert.Greater(New FileInfo(all).Length, New FileInfo(out).Length)
                   StringAssert.StartsWith("File Saved", Message)
               End Sub)
    End Sub

    <Test> Public Sub TickerWindowShowsTheWaterfallBandWhileMinimised()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Pick(f.SettingToolStripMenuItem, f.TickerMenuItem)
                   Dim ticker As Form4 = My.Forms.Form4
                   Assert.IsTrue(ticker.Visible)
                   ' Windows resizes a window it minimises or restores; Mono does not, so the size change is raised here.
                   f.WindowState = FormWindowState.Minimized
                   ' The state change is waited for, up to 3, before the size change is raised.
                   Assert.IsTrue(Pump(Function() f.WindowState = FormWindowState.Minimized, 3))
                   Raise(f, "OnSizeChanged")
                   Assert.IsTrue(ticker.Visible)
                   f.WindowState = FormWindowState.Normal
                   Assert.IsTrue(Pump(Function() f.WindowState = FormWindowState.Normal, 3))
                   Raise(f, "OnSizeChanged")
                   ' Once the window is restored, the ticker is hidden again.
                   Assert.IsFalse(ticker.Visible)
                   ' A marker is drawn 20 rows into the band that starts at mtop, which the ticker
                   ' shows as its row 20.
                   f._spectrumBitmap.SetPixel(10, f.mtop + 20, Drawing.Color.Red)
                   ' 600 × 151 matches the width of the waterfall and the 151 rows Form4 copies.
                   Using shown As New Drawing.Bitmap(600, 151)
                       ticker.PictureBox1.DrawToBitmap(shown, New Drawing.Rectangle(0, 0, 600, 151))
                       ' Form4 draws columns _columnX to 599 first, then 0 to _columnX - 1, so
                       ' bitmap column 10 shows at (10 - _columnX + 600) Mod 600: with _columnX =
                       ' 250 that is 360, and with _columnX = 4 it is 6.
                       Assert.AreEqual(Drawing.Color.Red.ToArgb(), shown.GetPixel((10 - f._columnX + 600) Mod 600, 20).ToArgb())
                   End Using
                   ' Picking the item again turns the ticker back off.
                   Pick(f.SettingToolStripMenuItem, f.TickerMenuItem)
               End Sub)
    End Sub

End Class
