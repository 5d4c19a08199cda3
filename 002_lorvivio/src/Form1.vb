''' <summary>
''' Shows a scrolling spectrogram of sound that comes either from a .wav file or from live input,
''' and can also record live input. Timer1 (file) or Timer2 (live) copies one block into filter, and
''' ProcessBlock decodes it, sends audio out according to mutestat, and passes spectra to
''' SpectrumAnalyzer. Once enough spectra are queued, RenderSpectrum writes one column per spectrum
''' into a 600-column ring bitmap; the two paint handlers draw that bitmap and a side magnitude bar.
''' Startup runs Form1_Load for settings, then Form1_Shown calls doinit once, and Timer0 checks the
''' sound device before any start button is enabled. Most menu and label handlers only flip flags
''' that the render and paint paths read.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Startup log text; createicon and Timer0_Tick append lines to it.
    ''' </summary>
    Friend estr As String = ""
    ''' <summary>
    ''' Last chosen .wav path, used as both the dialog's start folder and its preset file name.
    ''' </summary>
    Dim lastpath As String
    Friend recordingaudio As Boolean = False
    Friend ulabel As String
    ''' <summary>
    ''' Four-bit block counter; ProcessBlock refreshes the CPU label only when it wraps to 0, once
    ''' every 16 decoded blocks.
    ''' </summary>
    Dim pcix As Integer
    ''' <summary>
    ''' Set by Timer0_Tick when the sound device reports bit 2; it then blocks live input and
    ''' recording.
    ''' </summary>
    Dim wavonly As Boolean
    ''' <summary>
    ''' True while live capture is running; it decides whether stop paths must call
    ''' AudioDevice.end_capture.
    ''' </summary>
    Dim online As Boolean
    ''' <summary>
    ''' Counts Timer2 ticks in a row whose read did not return a full 4096 samples; Timer2_Tick
    ''' stops everything after 50 of them.
    ''' </summary>
    Dim nocap As Integer
    Dim showfreq As Integer = 0
    ''' <summary>
    ''' AudioDevice.readbuf fills both buffers on each live read; mbuf goes on to the filter and
    ''' bybuf is what gets written to the recording file.
    ''' </summary>
    Dim mbuf(4095) As Short
    Dim bybuf(8191) As Byte
    ''' <summary>
    ''' Counts recorded writes; the record button changes colour every sixth one, so it flashes
    ''' while recording.
    ''' </summary>
    Dim recflsh As Integer
    ''' <summary>
    ''' 0 before doinit, 1 while running, and 2 once FormClosing has started, so the closing work
    ''' runs only once.
    ''' </summary>
    Dim init As Integer = 0
    ''' <summary>
    ''' Open file reader while a .wav plays; dosbutton closes it and sets it to Nothing.
    ''' </summary>
    Dim wr As wavrd
    Dim msg As String
    Dim title As String
    Dim wtypes As Integer
    Friend allowrecord As Boolean = False
    Friend allowdcs As Boolean = False
    ''' <summary>
    ''' Shared sample-rate choice read from My.Settings.Is44kHz; it selects the scale of the
    ''' frequency labels and the text of the .wav-only message.
    ''' </summary>
    Friend Shared mysetis44 As Boolean
    ''' <summary>
    ''' Processor time at startup; the CPU figures are measured from this point.
    ''' </summary>
    Dim start As TimeSpan
    Dim oldcputime As TimeSpan
    Dim lastmonitortime As DateTime
    Dim starttime As DateTime
    ''' <summary>
    ''' Pen for the side magnitude bar; pictureBox2Paint sets its colour on each paint to match the
    ''' colour scheme.
    ''' </summary>
    Dim p As New Pen(Color.DarkBlue)
    Dim pl As New Pen(Color.Yellow)
    Dim pabl As New Pen(Color.AntiqueWhite)
    ''' <summary>
    ''' Ring image of 600 columns by 301 rows: RenderSpectrum writes column _columnX and then
    ''' advances it, and pictureBox1Paint unrolls the ring so the newest column is at the right
    ''' edge.
    ''' </summary>
    Friend _spectrumBitmap As New Bitmap(600, 301, Imaging.PixelFormat.Format32bppArgb)
    ''' <summary>
    ''' Next bitmap column to write, 0 to 599, wrapping back to 0 after 599.
    ''' </summary>
    Friend _columnX As Integer = 1
    ''' <summary>
    ''' mas(bin, ix) holds the last mamax scaled magnitudes (value times 256) of each bin, and
    ''' spec_mar(bin) is their running sum. 301 by 81 elements give the 24381 that clrmas clears;
    ''' the largest mamax (60) fits in the 81 columns.
    ''' </summary>
    Dim mas(300, 80) As Integer
    ''' <summary>
    ''' Slow per-bin floor used only by peak mode; clrmas zeroes it.
    ''' </summary>
    Dim minvalue(300) As Single
    Dim spec_mar(300) As Integer
    ''' <summary>
    ''' Per-bin hysteresis count that decides SpectrumAnalyzer.anotch; it is bounded by 3 * mamax.
    ''' </summary>
    Dim notchcnt(300) As Integer
    ''' <summary>
    ''' Per-bin peak flag of peak mode; between its set and clear thresholds it keeps its last
    ''' value.
    ''' </summary>
    Friend pkar(300) As Boolean
    ''' <summary>
    ''' Per-bin count, 0 to 4, raised when a value clears the base and lowered when it does not.
    ''' </summary>
    Friend _ablCounters(300) As Integer
    'ARGO CMS
    Dim bluewhite() As Integer = {0, 4, 264, 267, 527, 530, 789, 66328, 66588, 66591, 66849, 132388, _
                 132647, 132650, 132908, 198447, 198706, 198708, 264503, 264505, 330299, 330557, 330560, 396354, _
                 396612, 462150, 462408, 527946, 528204, 593998, 594000, 659794, 660052, 725590, 791383, 791641, _
                 857435, 857437, 923230, 989024, 989026, 1054819, 1120613, 1120870, 1186408, 1252201, 1252459, 1318252, _
                 1384046, 1384047, 1449841, 1515634, 1515892, 1581429, 1647222, 1713016, 1713273, 1779066, 1844860, 1910397, _
                 1976190, 1976447, 2042241, 2108034, 2173827, 2239364, 2239621, 2305415, 2371208, 2437001, 2502794, 2568587, _
                 2568844, 2634381, 2700174, 2765968, 2831761, 2897554, 2963347, 3029140, 3029397, 3095190, 3160983, 3226520, _
                 3292313, 3358106, 3423899, 3489692, 3555485, 3621278, 3687071, 3752864, 3818656, 3884449, 3950242, 4016035, _
                 4081828, 4147621, 4147878, 4213671, 4279464, 4345256, 4411049, 4476842, 4542635, 4608428, 4739757, _
                 4805550, 4871342, 4937135, 5002928, 5068721, 5134514, 5200306, 5266099, 5331892, 5397685, 5463477, 5529270, _
                 5595063, 5660856, 5726648, 5792441, 5858234, 5924027, 5989819, 6121148, 6186941, 6252734, 6318526, _
                 6384319, 6450112, 6515904, 6581953, 6647746, 6779074, 6844867, 6910660, 6976452, 7042245, 7108038, 7173830, _
                 7239623, 7370952, 7436744, 7502793, 7568586, 7634378, 7700171, 7765964, 7897292, 7963085, 8028877, 8094670, _
                 8160719, 8226511, 8357840, 8423632, 8489425, 8555218, 8621010, 8752339, 8818387, 8884180, 8949973, 9015765, _
                 9147094, 9212886, 9278679, 9344727, 9410520, 9541849, 9607641, 9673434, 9739226, 9870555, 9936603, 10002396, _
                 10068188, 10133981, 10265309, 10331102, 10397150, 10462943, 10594272, 10660064, 10725857, 10791905, _
                 10923234, 10989026, 11054819, 11120611, 11251940, 11317988, 11383781, 11515109, 11580902, 11646694, _
                 11712743, 11844071, 11909864, 11975656, 12106985, 12173033, 12238826, 12304618, 12435947, 12501995, _
                 12567787, 12699116, 12764908, 12830701, 12962285, 13028078, 13093870, 13159663, 13291247, 13357040, _
                 13422832, 13554161, 13619953, 13686001, 13817330, 13883122, 13948915, 14080499, 14146292, 14212084, _
                 14343412, 14409461, 14475253, 14606582, 14672374, 14738423, 14869751, 14935543, 15066872, 15132920, _
                 15198713, 15330041, 15396090, 15461882, 15593210, 15659003, 15725051, 15856380, 15922172, 16053500, _
                 16119549, 16185341, 16316670, 16382718, 16448510, 16579839, 16645631, 16777215}
    ''' <summary>
    ''' Colour table for the multi-colour scheme, indexed by pixel level 0 to 255; makpal fills it
    ''' from pali, and getpal can refill it from a bitmap.
    ''' </summary>
    Dim pal(255) As Color
    'Metrix
    Dim pali() As Integer = {7895442, 16777266, 34209927, 50528408, 67305615, 84148371, _
                             100925597, 117440672, 134218145, 150995619, 167772841, 184549806, _
                             201327285, 218104506, 234881722, 251658684, 268436157, 285213376, _
                             301990596, 318767560, 335544781, 352322004, 369098967, 385876444, _
                             402653920, 419430884, 436208360, 452985324, 469762544, 486539766, _
                             503316985, 520094203, 536872188, 553782271, 570626045, 587206647, _
                             603984372, 620763124, 637607671, 654320119, 671097850, 687877375, _
                             704655614, 721432573, 738211070, 754990079, 771768062, 788545533, _
                             805324029, 822103039, 838881278, 855658749, 872436989, 889215487, _
                             905993471, 922771966, 939551742, 956330495, 973107710, 989884668, _
                             1006663165, 1023442431, 1040220671, 1056997886, 1073776638, 1090555903, _
                             1107333375, 1124110847, 1140889599, 1157668351, 1174445823, 1191222781, _
                             1208198398, 1225108223, 1241688575, 1258597887, 1275704831, 1292351743, _
                             1308801279, 1325448191, 1342489599, 1359465471, 1376046079, 1392626687, _
                             1409667839, 1426708735, 1443355391, 1459804670, 1476714751, 1493821439, _
                             1510271231, 1526917631, 1544090623, 1561065727, 1577712383, 1594424573, _
                             1611332855, 1628306931, 1645215215, 1662254570, 1679359464, 1696267749, _
                             1713241312, 1730477269, 1747844818, 1764753104, 1781529804, 1798438087, _
                             1815674310, 1832714178, 1849621434, 1866857912, 1883831475, 1900871342, _
                             1917976236, 1935081386, 1951989672, 1968963494, 1986002851, 2002975894, _
                             2020278163, 2037186448, 2053963656, 2070937474, 2088304512, 2105212799, _
                             2122317690, 2139160441, -2138702731, -2121597581, -2104427409, -2087321751, _
                             -2070479004, -2053505183, -2036400293, -2018836650, -2001666733, -1984889519, _
                             -1967915696, -1950942133, -1933902521, -1916928957, -1899889859, -1882850761, _
                             -1865679308, -1848509135, -1831666900, -1814627285, -1797456341, -1780548057, _
                             -1763575004, -1746273756, -1729234399, -1712326115, -1695286247, -1678311916, _
                             -1661337840, -1644298739, -1627390709, -1610614263, -1593839870, -1577129215, _
                             -1560286457, -1543576055, -1526866169, -1510089462, -1493181683, -1476407032, _
                             -1459631099, -1442853881, -1426076405, -1409366265, -1392656895, -1375880187, _
                             -1358972153, -1342262526, -1325487360, -1308710397, -1291867128, -1275091195, _
                             -1258381312, -1241604863, -1224762874, -1207987708, -1191212288, -1174434812, _
                             -1157658108, -1140882944, -1124172544, -1107330303, -1090553340, -1073777918, _
                             -1057002752, -1040225534, -1023449086, -1006739456, -990028544, -973120256, _
                             -956343552, -939567872, -922923264, -906080512, -889238272, -872528128, _
                             -855949312, -839041280, -822199552, -805555456, -788779520, -771870976, _
                             -755028224, -738449664, -721870592, -704831232, -687989759, -671477504, _
                             -654701056, -637792512, -621213440, -604437760, -587529728, -570817792, _
                             -554106112, -537788416, -521338880, -504495104, -488308480, -471990016, _
                             -455408896, -438762496, -422378240, -405994496, -389414144, -372636416, _
                             -356056320, -339673088, -323223552, -306576640, -290193152, -273809408, _
                             -257228544, -240515840, -223869695, -207552256, -190971904, -174259712, _
                             -157876224, -141230080, -124452864, -107479040, -91226110, -75890688, _
                             -50331649, -33554433, -16777217, -131587}
    Dim ix As UShort 'time counter of array
    Dim mamax As Integer 'pixel height of mas array in time
    ''' <summary>
    ''' Set by the wheel, speed and width handlers; RenderSpectrum clears the history arrays at its
    ''' next call, so clearing never overlaps a render.
    ''' </summary>
    Dim domaclr As Boolean
    ''' <summary>
    ''' Set by RenderSpectrum twice per mamax columns; ProcessBlock then invalidates PictureBox2,
    ''' and its paint handler clears the flag.
    ''' </summary>
    Dim dospec As Boolean
    ''' <summary>
    ''' Adaptive baseline for ABL mode, moved toward magtar by exponential smoothing in
    ''' RenderSpectrum.
    ''' </summary>
    Friend wbase As Single
    ''' <summary>
    ''' First bin of the 150-bin window used for notch detection and the level statistics; setmpos
    ''' derives it from the band position.
    ''' </summary>
    Friend dstbin As Integer = 150
    Dim lastsec As Integer = 0
    ''' <summary>
    ''' When True the bitmap is shown unrolled with the newest column at the right edge; when False
    ''' it is shown as stored, with the write point moving across.
    ''' </summary>
    Friend loopscroll As Boolean = True
    Friend ABL As Boolean = False
    ''' <summary>
    ''' Top pixel row of the 150-pixel band that the mouse drags in PictureBox1.
    ''' </summary>
    Friend mtop As Integer = 50

    Dim shbase As Boolean
    ''' <summary>
    ''' Base level from TrackBar1 when ABL is off; RenderSpectrum removes values below dbase / 128
    ''' (16 gives 0.125), and peak mode uses dbase / 32 in its threshold.
    ''' </summary>
    Friend dbase As Single = 16
    ''' <summary>
    ''' TrackBar1 value in ABL mode; it sets the smoothing weight avrema = 0.5 + abase / 128, so 10
    ''' gives about 0.578.
    ''' </summary>
    Dim abase As Single = 10
    Dim mWod As Integer
    Dim mWid As Integer
    Dim ABL_level As Integer
    Friend ishash As String = ""
    ''' <summary>
    ''' Output mode 0 to 4 (Mute, Narw, Wide, FFTn, FFTw); below 3 the filter output is played, from
    ''' 3 up the analyzer's bytes are played.
    ''' </summary>
    Friend mutestat As Integer = 1
    Dim hidespec As Boolean
    Dim inverse As Boolean
    Dim upsidedown As Boolean
    Friend _tickerShown As Boolean
    Friend shrect As Boolean
    Dim inpb As Boolean
    Dim showtime As Boolean = False
    'speed
    Dim speedtxt() As String = {"-  x1  +", "-  x2  +", "-  x3  +", "-  x4  +"}
    ''' <summary>
    ''' Speed label texts for slow mode, indexed by SpectrumAnalyzer.SlowFrameCount.
    ''' </summary>
    Dim slowspeedtxt() As String = {"-  /1  +", "-  /2  +", "-  /3  +", "-  /4  +"}
    ''' <summary>
    ''' History length mamax per speed step: mamaxs for fast mode, indexed by wide, and slowmamaxs
    ''' for slow mode, indexed by SlowFrameCount.
    ''' </summary>
    Dim mamaxs() As Integer = {15, 30, 45, 60}
    Dim slowmamaxs() As Integer = {40, 30, 20, 10}
    'Cursor Colour
    Dim selcolor As Color = Color.Yellow

    ''' <summary>
    ''' Returns "" when the dialog is cancelled, otherwise the chosen path, which is also kept in
    ''' lastpath for the next dialog.
    ''' </summary>
    Friend Function ckfiles(ByVal lf As String) As String
        Dim flr As DialogResult
        With Me.OpenFileDialog1
            .InitialDirectory = lastpath
            .FileName = lastpath
            .Filter = "wav files (*.wav)|*.wav"
            flr = .ShowDialog()
        End With
        If flr = DialogResult.Cancel Then
            Return ""
        End If
        If flr = DialogResult.OK Then
            lastpath = Me.OpenFileDialog1.FileName
        End If
        Return lastpath
    End Function
    'record functions
    Public Sub setuprecord()
        ' Recording starts only while live capture runs and recording is allowed; an empty result
        ' from files.openwr counts as success and turns the button into "Recording".
        If Not allowrecord Then
            Exit Sub
        End If
        If wavonly Then
            Exit Sub
        End If
        If Not online Then
            Exit Sub
        End If
        If files.openwr(mysetis44) = "" Then
            Me.recButton.Text = "Recording"
            recordingaudio = True
        End If
    End Sub
    ''' <summary>
    ''' Ends the recording and puts the Play button back in place of the Record button; dosbutton
    ''' and ProcessLiveAudio also call it.
    ''' </summary>
    Public Sub stoprecord()
        recButton.BackColor = Color.FromName("Control")
        recordingaudio = False
        files.closewr()
        Me.recButton.Visible = False
        Me.rdwavButton.Visible = True
    End Sub
    Private Sub recButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles recButton.Click
        ' The button's text holds the state: "Record" means ready and "Recording" means active. If
        ' a start attempt fails, the button is hidden and Play is shown but kept disabled until
        ' Stop.
        If Me.recButton.Text = "Record" Then
            If online Then
                setuprecord()
            End If
            If Not recordingaudio Then
                Me.recButton.Visible = False
                Me.rdwavButton.Visible = True
                Me.rdwavButton.Enabled = False
            End If
        Else
            If Me.recButton.Text = "Recording" Then
                Me.stoprecord()
                Me.rdwavButton.Enabled = False
            End If
        End If
    End Sub
    'PlayButtonClick
    Sub rdwavbuttonclick(ByVal sender As System.Object, ByVal ev As System.EventArgs) Handles rdwavButton.Click
        ' Stops live capture before asking for a file, so only one source feeds the filter at a
        ' time.
        Me.Timer2.Stop()
        clrmas()
        Me.rdLineButton.Enabled = False
        If online Then
            AudioDevice.end_capture()
            online = False
        End If
        Dim fn As String
        fn = Me.ckfiles(lastpath)
        ' A cancelled dialog gives "", which puts the live button back unless the form is in
        ' wav-only mode.
        If fn = "" Then
            If Not wavonly Then Me.rdLineButton.Enabled = True
            Exit Sub
        End If

        ' Slow mode keeps its own state in sother, so it is reset before a new source starts.
        If SpectrumAnalyzer.SlowMode Then sother.inits()
        wr = New wavrd(fn)
        Dim er As String = wr.OpenFile()
        If wr.ErrorFlag <> 0 Or er <> "" Then
            Dim mc As MsgBoxResult
            mc = MsgBox("Error: " & er, vbCritical, "Invalid .wav file")
            If Not wavonly Then Me.rdLineButton.Enabled = True
        Else
            Me.rdwavButton.Enabled = False
            ' Playback starts only when rdahead returns False and no error flag is set; anything
            ' else shows a message and goes through Stop.
            If Not wr.rdahead() And wr.ErrorFlag = 0 Then
                Me.Timer1.Start()
            Else
                title = "No file"
                msg = "Can't read .wav"
                Me.showmsg()
                Me.StopButton.PerformClick()
            End If
        End If
        If _tickerShown Then Form4.Text = ""
    End Sub
    'Live Audio
    Private Sub rdLineButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdLineButton.Click
        ' Stops file playback first, then clears history and the missed-read count, so the new
        ' stream starts with empty columns.
        Me.Timer1.Stop()
        nocap = 0
        Me.rdLineButton.Enabled = False
        clrmas()
        If wavonly Then Exit Sub
        Me.rdwavButton.Enabled = False
        Me.Timer2.Start()
        ' Channel selection must be set before start_record: differential input, or else left or
        ' right from the settings.
        If My.Settings.isdiff Then
            AudioDevice.is_diff = True
        Else
            AudioDevice.is_diff = False
            AudioDevice.is_left = My.Settings.isleft
        End If

        If SpectrumAnalyzer.SlowMode Then sother.inits()
        AudioDevice.start_record()
        online = True
        If _tickerShown Then Form4.Text = ""
        If Me.allowrecord Then
            Me.recButton.Text = "Record"
            Me.rdwavButton.Visible = False
            Me.recButton.Visible = True
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Common stop path for the Stop button, end of file, read errors and the no-input timeout. It
    ''' stops both timers, ends recording or puts the buttons back, closes the file reader, ends
    ''' capture and playback, enables the start buttons, and clears the filter.
    ''' </summary>
    Private Sub dosbutton()
        Me.Timer1.Stop()
        Me.Timer2.Stop()
        pctlabel.Text = ""
        If Me.recordingaudio Then
            Me.stoprecord()
        Else
            Me.recButton.Visible = False
            Me.rdwavButton.Visible = True
        End If
        Me.rdwavButton.Enabled = False
        If shrect Then
            Cursor.Current = Cursors.Default
        End If
        shrect = False
        shrect = False
        GainLabel.ForeColor = Me.ForeColor
        If Not IsNothing(wr) Then
            wr.close()
            wr = Nothing
        End If
        If online Then
            AudioDevice.end_capture()
        End If
        AudioDevice.stop_play()
        online = False
        Me.rdwavButton.Enabled = True
        If wavonly = False Then Me.rdLineButton.Enabled = True
        filter.clear()
    End Sub
    Private Sub ButtonStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click
        dosbutton()
    End Sub


    'common 
    Sub ProcessBlock()
        ' Runs once per input block: it decodes, routes audio out, queues spectra, updates the CPU
        ' label and renders once enough spectra are waiting.
        Dim res As Integer
        Dim ns As Integer

        If showfreq > 0 Then showfreq -= 1
        ' A positive result means a decoded block is ready; only then is there audio to play or
        ' spectra to queue.
        res = filter.DecodeBlock()
        If res > 0 Then
            filter.DecodeSecondary()


            ' Modes 0 to 2 play the filter's bytes and modes 3 and 4 play bytes that
            ' SpectrumAnalyzer builds, so each block is played from exactly one source.
            If mutestat < 3 Then
                AudioDevice.addtobuf(filter.OutputBytes)
            End If

            SpectrumAnalyzer.addtobuf(filter.OutputFloats)
            If mutestat >= 3 Then
                SpectrumAnalyzer.crmkbytes()
                AudioDevice.addtobuf(SpectrumAnalyzer.crbytes)
            End If
            pcix += 1
            pcix = pcix And &HF
            If Me.pctlabel.Visible And pcix = 0 Then
                ' Recent use is processor seconds since the last sample divided by (cores × wall
                ' seconds since the last sample). For example, 0.4 s of CPU over 2 s on 4 cores
                ' gives 0.05, shown as "cpu 5%". The total figure is measured the same way but
                ' from starttime.
                Dim elapsedCpuTime As TimeSpan = (Diagnostics.Process.GetCurrentProcess.TotalProcessorTime - start)
                Dim cpuUsageRecent As Single = (elapsedCpuTime - oldcputime).TotalSeconds / (Environment.ProcessorCount * DateTime.UtcNow.Subtract(lastmonitortime).TotalSeconds)
                lastmonitortime = DateTime.UtcNow
                Dim cpuUsageTotal As Single = elapsedCpuTime.TotalSeconds / (Environment.ProcessorCount * DateTime.UtcNow.Subtract(starttime).TotalSeconds)
                oldcputime = elapsedCpuTime
                Dim cpuPercent As Single
                ' A NaN result skips the label update; otherwise readings below 1% blank the
                ' label.
                If Not Single.IsNaN(cpuUsageRecent) Then
                    ulabel = Int(cpuUsageTotal * 100.0F).ToString & "%"
                    cpuPercent = 100.0F * cpuUsageRecent
                    If cpuPercent < 1.0F Then
                        Me.pctlabel.Text = ""
                    Else
                        Me.pctlabel.Text = "cpu " & Int(cpuPercent).ToString & "%"
                    End If
                End If
            End If

        End If
        ' Rendering is batched: it runs when more than 2 spectra are queued in slow mode or more
        ' than 8 in fast mode, and RenderSpectrum then takes all of them.
        ns = SpectrumAnalyzer.magr.Count
        If SpectrumAnalyzer.SlowMode And ns > 2 Then
            Me.RenderSpectrum()
        Else
            If Not SpectrumAnalyzer.SlowMode And ns > 8 Then
                Me.RenderSpectrum()
            End If
        End If
        If dospec Then PictureBox2.Invalidate()
    End Sub

    ''' <summary>
    ''' Keeps reading blocks while AudioDevice.play_cnt is below 5. A result of -1 or an error flag
    ''' ends playback through dosbutton; a result of 0 leaves the loop and waits for the next tick.
    ''' </summary>
    Public Sub ProcessWavFile()
        While AudioDevice.play_cnt < 5
            Dim r As Integer = wr.ReadSamples()
            If r = -1 Or wr.ErrorFlag > 0 Then
                Me.Timer1.Stop()
                dosbutton()
                Exit While
            End If
            If r = 0 Then Exit Sub
            ' overrange is a countdown: the label stays red while it is above 1 and returns to normal
            ' on the last count.
            If wr.overrange > 0 Then
                If wr.overrange = 1 Then
                    GainLabel.ForeColor = Me.ForeColor
                Else
                    GainLabel.ForeColor = Color.Red
                End If
                wr.overrange -= 1
            End If
            filter.addtobuf(wr.ibuff)
            Me.ProcessBlock()
        End While
    End Sub

    ''' <summary>
    ''' A read that does not return 4096 samples counts as a missed capture and processes nothing; a
    ''' full read resets the count.
    ''' </summary>
    Public Sub ProcessLiveAudio()
        Dim res As Integer
        Dim st As Integer
        res = AudioDevice.readbuf(mbuf, bybuf)
        If res <> 4096 Then
            nocap += 1
            Exit Sub
        End If
        nocap = 0
        If recordingaudio Then
            ' Recording stops once files.stat is above 1024; otherwise the block's bytes are
            ' written and the button flashes.
            st = files.stat
            If st > 1024 Then
                stoprecord()
                rdwavButton.Enabled = False
            Else
                files.dowrite(bybuf)
                recflsh += 1
                If recflsh > 5 Then
                    If recButton.BackColor = Color.Plum Then
                        recButton.BackColor = Color.FromName("Control")
                    Else
                        recButton.BackColor = Color.Plum
                    End If
                    recflsh = 0
                End If
            End If
        End If
        ' Same countdown as in ProcessWavFile: the label stays red while the count is above 1 and
        ' goes back to normal on the last one.
        If AudioDevice.overrange > 0 Then
            If AudioDevice.overrange = 1 Then
                GainLabel.ForeColor = Me.ForeColor
            Else
                GainLabel.ForeColor = Color.Red
            End If
            AudioDevice.overrange -= 1
        End If
        filter.addtobuf(mbuf)
        Me.ProcessBlock()

    End Sub
    'timer1 / file play
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Stopping Timer2 here keeps file and live input from ticking at the same time.
        ProcessWavFile()
        If Me.Timer2.Enabled Then Me.Timer2.Stop()

    End Sub
    'timer2   /  Live Audio
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' In wav-only mode the live timer stops at once and skips capture.
        If wavonly Then
            Me.Timer2.Stop()
            GoTo ex2
        End If
        ProcessLiveAudio()
        ' 50 missed reads in a row count as no input: playback stops and the event is logged.
        If nocap > 50 Then
            nocap = 0
            Me.Timer2.Stop()
            dosbutton()
            Form5.elog("No input Audio" & vbCrLf)
        End If
ex2:
        If Me.Timer1.Enabled Then Me.Timer1.Stop()


    End Sub

    'common
    Public Sub showmsg()
        Dim mc As MsgBoxResult
        mc = MsgBox(msg, vbCritical, title)
    End Sub

    ''' <summary>
    ''' Loads a 16-wide by 256-high bitmap by the file's bare name, so it is looked for relative to
    ''' the current directory. Entry i takes the colour of column 8 at row 255 - i, so the bottom
    ''' row becomes entry 0; its alpha is set to i, so entry 0 is fully transparent and entry 255
    ''' opaque. Returns False on a wrong size or any exception.
    ''' </summary>
    Public Function getpal(ByVal fi As IO.FileInfo) As Boolean
        getpal = False
        Try
            Using bx As Bitmap = New Bitmap(fi.Name)
                'Does the bitmap have the correct dimensions?
                If bx.Height <> 256 Or bx.Width <> 16 Then
                    Form5.elog(fi.Name & " should be 256h x 16w" & vbCrLf)
                    Exit Function
                End If
                'read the palette by reading in a colour for each bin
                Dim i As Integer
                Dim c1 As Color
                For i = 0 To 255
                    c1 = bx.GetPixel(8, 255 - i)
                    pal(i) = Color.FromArgb(i, c1)
                Next
                getpal = True
            End Using
        Catch ex As Exception
            getpal = False
        End Try

    End Function
    ''' <summary>
    ''' Uses st.bmp as the window icon, only when it is 32 by 32 or 64 by 64; a missing or
    ''' unreadable file is only logged in estr.
    ''' </summary>
    Public Sub createicon()
        Dim IcoHandle As System.IntPtr
        estr &= "icon" & vbCrLf
        Try
            Using b As Bitmap = New Bitmap("st.bmp")
                If Not ((b.Height = 64 And b.Width = 64) Or (b.Height = 32 And b.Width = 32)) Then
                    Exit Sub
                End If
                IcoHandle = b.GetHicon
                Dim icn As Icon = System.Drawing.Icon.FromHandle(IcoHandle)
                Me.Icon = icn
            End Using
        Catch ex As Exception
            estr &= "No icon" & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Each step takes 10 from wtypes and shows the next group of menu items while the result stays
    ''' positive. For example, 25 becomes 15 (time item shown), then 5 (inverse and limit shown),
    ''' then -5 (stop). Since many menu handlers add 1 to My.Settings.Settings, from which wtypes is
    ''' loaded, more items appear as the settings are used. A value of exactly 51 also logs "No
    ''' errors".
    ''' </summary>
    Private Sub initialise_windowtypes(ByVal currentwindow As Integer)
        Dim est As String = "initialise wintypes "
        wtypes -= 10
        If wtypes > 0 Then
            Me.ShowTimeMenuItem.Visible = True
            wtypes -= 10
            If wtypes > 0 Then
                Me.InverseMenuItem.Visible = True
                Me.Nlimit.Visible = True
                wtypes -= 10
                If wtypes > 0 Then
                    Me.FFTWindowMenuItem.Visible = True
                    Me.FFTWindowMenuItem.Checked = True
                    SpectrumAnalyzer.wintype = 3
                    wtypes -= 10
                    If wtypes > 0 Then
                        Me.NotchMenuItem.Visible = True
                        Me.Peakn.Visible = True
                        wtypes -= 10
                        If wtypes > 0 Then
                            If wtypes = 1 Then
                                Form5.elog("No errors" & vbCrLf)
                            End If
                            Me.Average.Visible = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub


    'Drawing
    Private Sub pictureBox2Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Paints nothing when the form is not in normal state, hidden or stopped; each of these
        ' exits still clears dospec.
        If Me.WindowState <> FormWindowState.Normal Or Me.Visible = False Then
            dospec = False
            Exit Sub
        End If
        If Not (Me.Timer1.Enabled Or Me.Timer2.Enabled) Then
            dospec = False
            Exit Sub
        End If
        If hidespec Then GoTo ex2
        Dim _uds As Boolean = upsidedown
        Dim g As Graphics = e.Graphics
        g.Clear(Color.Black)
        If LightBlue.Checked Then
            p.Color = Color.FromArgb(0, 200, 200)
        Else
            If BlueWhiteItem.Checked Then
                p.Color = Color.FromArgb(0, 0, 150)
            Else
                If MultiItem.Checked Then
                    p.Color = pal(240)
                Else
                    If SelColourItem.Checked Then
                        p.Color = Color.FromArgb(240, selcolor)
                    Else
                        p.Color = Color.FromArgb(150, 150, 150)
                    End If
                End If
            End If
        End If
        Dim i As Integer
        Dim j As Integer
        Dim c As Integer
        Dim st As Integer
        ' One horizontal line per bin, with rows flipped unless the view is upside-down (bin 0 at
        ' row 300 normally, at row 0 when inverted).
        For i = 0 To 299

            'draw magnitude line
            c = spec_mar(i) / (8 * mamax)
            ' Bar length is spec_mar / (8 * mamax), the bin's mean level × 256 / 8. For example, a
            ' mean of 0.5 gives 128 per column, a sum of 128 * mamax, and a 16-pixel bar.
            If c < 1 Then GoTo skipline
            Dim j1 As Integer
            If Not _uds Then j1 = 300 - i Else j1 = i
            st = 0
            ' Notched bins get a short marker at x 0 to 2, and their bar starts at 2 so it does
            ' not cover the marker.
            If SpectrumAnalyzer.anotch(i) And NotchMenuItem.Checked Then
                st = 2
                g.DrawLine(Pens.LightGoldenrodYellow, 0, j1, 2, j1)
            End If
            ' Bars of 32 or more are clipped to x 29 with a yellow tip at 30 to 32, which marks
            ' overload.
            If c < 32 Then
                If c > st Then g.DrawLine(p, st, j1, c, j1)
            Else
                g.DrawLine(p, st, j1, 29, j1)
                g.DrawLine(pl, 30, j1, 32, j1)
            End If
skipline:
        Next
        ' Base marker at x = dbase >> 2 (16 gives x 4); it is shown only while the pointer is over
        ' the trackbar in base mode.
        If shbase And Not ABL And dbase > 0 And Not Peakn.Checked Then
            g.DrawLine(Pens.LightGoldenrodYellow, CInt(dbase) >> 2, 0, CInt(dbase) >> 2, 300)
        End If
        If ABL Then
            ' ABL marker at wbase × 256 >> 3, capped at 31; a wbase of 0.5 gives x 16. It is solid
            ' inside the dragged band and dotted outside it.
            j = CInt(Int(wbase * 256)) >> 3
            If j > 31 Then j = 31
            pabl.Width = 1
            pabl.DashStyle = Drawing2D.DashStyle.Dot
            g.DrawLine(pabl, j, 0, j, mtop)
            g.DrawLine(pabl, j, mtop + 150, j, 300)
            pabl.Width = 2
            pabl.DashStyle = Drawing2D.DashStyle.Solid
            g.DrawLine(pabl, j, mtop, j, mtop + 150)

        End If
ex2:
        dospec = False
    End Sub

    'analysis
    ' clrmas
    Public Sub clrmas()
        ' mamax must be set before clearing, because the history ring and all thresholds that use
        ' it depend on the current speed.
        If SpectrumAnalyzer.SlowMode Then
            mamax = slowmamaxs(SpectrumAnalyzer.SlowFrameCount)
        Else
            mamax = mamaxs(SpectrumAnalyzer.wide)
        End If
        Array.Clear(mas, 0, 24381)
        Array.Clear(spec_mar, 0, 300)
        Array.Clear(notchcnt, 0, 300)
        Array.Clear(SpectrumAnalyzer.anotch, 0, 300)
        Dim i As Integer
        For i = 0 To 299
            minvalue(i) = 0
            pkar(i) = False
        Next
        domaclr = False
    End Sub
    'setup pallet
    Public Sub makpal()
        ' Builds the multi-colour table; each packed integer of pali becomes one colour, alpha
        ' included.
        Dim i As Integer
        For i = 0 To 255
            pal(i) = Color.FromArgb(pali(i))
        Next
    End Sub
    ''' <summary>
    ''' Takes every queued spectrum and turns it into one bitmap column. Along the way it updates
    ''' the history sums and notch flags, tracks low, high and baseline levels, smooths over three
    ''' frames in famino, then applies peak, average and base processing. It maps each value to 0 to
    ''' 255, colours it, and finally stamps the time and invalidates the pictures. The Static values
    ''' carry smoothing state from one call to the next.
    ''' </summary>
    Sub RenderSpectrum()
        Static fmag As Single
        Static lclip As Single
        Static fclip As Single
        Static lval As Single
        Static mhf As Integer
        ' Clearing on request here, not in the UI handlers, keeps a render from using half-cleared
        ' arrays; fmag is reset too, so notch detection starts again.
        If domaclr Then
            clrmas()
            fmag = 0
        End If
        Dim i As Integer
        Dim dol As Integer
        Dim ns As Integer
        Dim vala As Single
        Dim magc As Single
        Dim minval As Single
        Dim magtar As Single

        Dim zp As Integer
        Dim rt As Integer
        Dim vs As Single
        Dim b() As Integer
        Dim col As Color
        Dim pmag() As Single
        Dim avmar As Single
        Dim avrema As Single
        Dim avp As Integer
        Dim _uds As Boolean
        ns = SpectrumAnalyzer.magr.Count
        _uds = upsidedown
        ' The baseline smoothing runs 4 - wide times per column (4 at wide 0, 1 at wide 3).
        Dim lim As Integer = 3 - CInt(SpectrumAnalyzer.wide)
        avmar = dbase / 32
        avrema = 0.5 + abase / 128
        If avrema > 0.99 Then avrema = 0.99
        ' b holds one column of levels 0 to 255 before it is coloured.
        b = New Integer(300) {}
        Dim j As Integer
        For i = 1 To ns
            ' ix steps round the mamax-long history ring; the slot it points at holds the oldest
            ' value, which is replaced next.
            ix += 1
            If ix >= mamax Then ix = 0
            pmag = SpectrumAnalyzer.magr.Dequeue()


            ' vala starts high (10) so that any bin lowers it; magc and minval start at 0 and only
            ' rise.
            vala = 10
            magc = 0
            minval = 0
            j = 0
            Do
                vs = pmag(j)
                ' The running sum is kept without looping over history: the oldest value is taken
                ' out and the new one added. For example, a sum of 1000 with old value 100 and a
                ' new magnitude of 0.3 (rt 76) becomes 976.
                zp = mas(j, ix)
                spec_mar(j) -= zp
                If spec_mar(j) < 0 Then spec_mar(j) = 0
                rt = CInt(Int(vs * 256))
                mas(j, ix) = rt
                spec_mar(j) = spec_mar(j) + rt
                ' Only bins strictly inside dstbin to dstbin + 150 feed the notch and level
                ' statistics.
                If (j > dstbin And j < dstbin + 150) Then

                    ' A bin above 0.8 × fmag counts up to 3 * mamax and is flagged as a notch at 2
                    ' * mamax. Below 0.5 × fmag it counts down by 2 and is unflagged below mamax.
                    ' With mamax 15, flagging takes 30 loud columns, and clearing from 45 takes 16
                    ' quiet ones.
                    If (vs > (fmag * 0.8)) Then
                        If (notchcnt(j) < (3 * mamax)) Then
                            notchcnt(j) += 1
                            If (notchcnt(j) >= (2 * mamax)) Then
                                SpectrumAnalyzer.anotch(j) = True
                            End If
                        End If
                    Else
                        If (vs < (fmag * 0.5)) Then
                            If (notchcnt(j) >= 2) Then
                                notchcnt(j) = notchcnt(j) - 2
                                If (notchcnt(j) < mamax) Then
                                    SpectrumAnalyzer.anotch(j) = False
                                End If
                            End If
                        End If
                    End If
                    ' Notched bins stay out of the statistics. minval ends as the largest window
                    ' sum, magc as the largest magnitude, and vala as the smallest.
                    If Not SpectrumAnalyzer.anotch(j) Then
                        If (spec_mar(j) > minval) Then
                            minval = spec_mar(j)
                        End If
                        If (vs > magc) Then
                            magc = vs
                        End If
                        If (vs < vala) Then
                            vala = vs
                        End If
                    End If
                End If
                j += 1
            Loop While j < 300
            ' fmag is the mean level of the strongest non-notched bin, and the next column
            ' compares bins against it.
            fmag = minval / (mamax * 256) ' average for whole array
            If (magc > 1.0) Then ' magnitude line
                magc = 1.0
            End If
            ' lclip follows the smallest magnitude by exponential smoothing and takes a second
            ' step when that value rises. With avrema 0.578, lclip 0.1 and vala 0.2, one step
            ' gives 0.142 and the second 0.167.
            lclip = (lclip * avrema) + (vala * (1 - avrema))
            If vala > lval Then
                lclip = lclip * avrema + (vala * (1 - avrema))
            End If
            lval = vala
            fclip = (fclip * avrema) + (magc * (1 - avrema))
            ' Twice per trip round the ring, the side bar is flagged for repainting.
            If ix = 0 Or ix = (mamax >> 1) Then
                dospec = True
            End If
            ' The baseline target sits a quarter of the way from the low level to the high level,
            ' or an eighth in expand mode; with lclip 0.1 and fclip 0.5 that is 0.2 or 0.15.
            If (SpectrumAnalyzer.expand) Then
                magtar = lclip + (Math.Abs(fclip - lclip) / 8)
            Else
                magtar = lclip + (Math.Abs(fclip - lclip) / 4)
            End If
            For j = 0 To lim
                wbase = (wbase * avrema) + (magtar * (1 - avrema))
            Next
            ' These Statics are set up once. famino is a 32-row ring of recent spectra, and
            ' fmamasno holds the Av2 running average per bin.
            Static fmamasno As Single() = New Single(305) {}
            Static famino As Single(,) = New Single(31, 305) {}
            Static ppind As Integer
            Static pind As Integer
            Static cind As Integer
            Static relamhf As Integer
            Static relamhf130 As Integer
            Dim prev As Single
            Dim n As Single

            ' cind is the newest row, pind the one before and ppind the one before that; relamhf
            ' and relamhf130 point 30 and 20 rows back, taken modulo 32. For example, mhf 5 gives
            ' pind 5, cind 6, ppind 4, relamhf 8 and relamhf130 18. mhf is masked only after these
            ' values are worked out, so the index wraps correctly.
            pind = mhf
            mhf += 1
            cind = mhf
            relamhf = mhf - 30
            If relamhf < 0 Then relamhf += 32
            relamhf130 = mhf - 20
            If relamhf130 < 0 Then relamhf130 += 32
            ppind = pind - 1
            If ppind < 0 Then ppind += 32
            mhf = mhf And &H1F
            ppind = ppind And &H1F
            pind = pind And &H1F
            cind = cind And &H1F
            relamhf = relamhf And &H1F
            relamhf130 = relamhf130 And &H1F
            ' convert for fms
            For j = 0 To 299
                ' prev starts as the raw magnitude, and stays so when neither peak mode nor Av1
                ' changes it.
                prev = pmag(j)
                ' n is the sum of the last three frames. Row ppind is then overwritten with their
                ' mean, so the older rows read later by peak mode hold smoothed values.
                famino(cind, j) = prev
                n = famino(ppind, j) + famino(pind, j) + famino(cind, j)
                famino(ppind, j) = n / 3

                ' Peak mode compares the three-frame mean with thr × floor, where thr = 0.75 +
                ' dbase / 32 (1.25 at dbase 16). Above by more than 0.02 the bin becomes a peak,
                ' below 0 it stops being one, and in between it keeps its state. A peak shows n −
                ' 0.8 × floor and a non-peak shows 0.
                If Me.Peakn.Checked Then
                    n = n / 3
                    Dim thr As Single = 0.75 + (dbase / 32)
                    Dim diff As Single = n - (thr * minvalue(j))

                    If diff > 0.02 Then
                        pkar(j) = True
                    Else
                        If diff < 0 Then
                            pkar(j) = False
                        End If
                    End If
                    If (pkar(j)) Then
                        prev = n - (0.8 * minvalue(j))
                    Else
                        prev = 0
                    End If

                    ' The floor moves 5% toward n only when n is below the smaller of the rows 30
                    ' and 20 frames back; when those two are equal it is not updated.
                    If (famino(relamhf, j) < famino(relamhf130, j)) Then
                        If n < famino(relamhf, j) Then
                            minvalue(j) = (0.95 * minvalue(j)) + (0.05 * (n))
                        End If
                    Else
                        If (famino(relamhf130, j) < famino(relamhf, j)) Then
                            If n < famino(relamhf130, j) Then
                                minvalue(j) = (0.95 * minvalue(j)) + (0.05 * (n))
                            End If
                        End If
                    End If
                Else
                    ' Av1 adds bin j's three-frame sum to the row-ppind values of its two
                    ' neighbours and divides by 5; edge bins just use the three-frame mean.
                    If Me.Av1.Checked Then
                        If j > 0 And j < 299 Then
                            prev = famino(ppind, j - 1) + famino(ppind, j + 1)
                            prev = prev + n
                            prev = prev / 5
                        Else
                            prev = n / 3
                        End If
                    End If
                End If
                'line to line running avrage
                If prev < 0 Then prev = 0
                ' Negative values are cut to 0 first. Av2 then smooths each bin over columns with
                ' weights 0.6 old and 0.4 new.
                If Me.Av2.Checked Then
                    fmamasno(j) = (fmamasno(j) * 0.6) + (0.4 * prev)
                    prev = fmamasno(j)
                End If
                'Stuff with display or ABL, changes array
                If Not Peakn.Checked Then
                    ' Subtracting the base and adding it back leaves values above the base as they
                    ' were, while values below it go negative and become 0 in the next step. ABL
                    ' uses the adaptive wbase as the base, and the other mode uses dbase / 128.
                    If (ABL = True) Then
                        prev -= wbase
                        If (prev >= 0) Then
                            prev += wbase
                            If (_ablCounters(j) < 4) Then
                                _ablCounters(j) += 1
                            End If
                        ElseIf (_ablCounters(j) > 0) Then
                            _ablCounters(j) -= 1
                        End If
                    Else
                        'take a base off
                        prev -= dbase / 128
                        If (prev >= 0) Then
                            'put back base
                            prev += (dbase / 128)
                            If (_ablCounters(j) < 4) Then
                                _ablCounters(j) += 1
                            End If
                        ElseIf (_ablCounters(j) > 0) Then
                            _ablCounters(j) -= 1
                        End If
                    End If
                End If
                ' now have array values: 0 - 255:  8 bits
                If prev <= 0 Or (Me.NotchMenuItem.Checked And SpectrumAnalyzer.anotch(j)) Then
                    ' Values at or below 0, and notched bins when notch display is on, become
                    ' black.
                    rt = 0
                Else
                    If filter.NonLinear Then prev *= 1.2
                    ' The value is scaled by 320, so 0.5 gives 160 and anything from about 0.794
                    ' gives at least 254. A saturated bin becomes 255 only if its window sum is
                    ' above a quarter of the largest; otherwise it is held at 254.
                    rt = CInt(Int(prev * 320)) ' contrast and limit to less than 255
                    If rt >= 254 Then
                        If (spec_mar(j) > (minval * 1 / 4)) Then
                            rt = 255
                        Else
                            rt = 254
                        End If
                    End If
                End If
                b(j) = rt
            Next

            'Draw pixels
            For j = 0 To 299
                ' Inverse display mirrors levels, levels below 2 become 0, and alpha (avp) is
                ' capped at 240, so every scheme except multi-colour stays slightly see-through.
                rt = b(j)
                If (inverse) Then
                    rt = 255 - rt
                End If
                If (rt < 2) Then
                    rt = 0
                Else
                    If (rt > 255) Then
                        rt = 255
                    End If
                End If
                avp = rt
                If avp > 240 Then avp = 240
                If LightBlue.Checked Then
                    col = Color.FromArgb(avp, 0, 250, 250)
                Else
                    If BlueWhiteItem.Checked Then
                        ' bluewhite is indexed by rt 0..255, so it needs at least 256 entries.
                        ' Only its colour part is used, because the alpha is replaced by avp.
                        col = Color.FromArgb(bluewhite(rt))
                        ' For the multi-colour scheme pal(rt) already has its own alpha, so avp is
                        ' not applied there.
                        col = Color.FromArgb(avp, col)
                    Else
                        If MultiItem.Checked Then
                            col = pal(rt)
                        Else
                            If SelColourItem.Checked Then
                                col = Color.FromArgb(avp, selcolor)
                            Else
                                col = Color.FromArgb(avp, avp, avp)
                            End If
                        End If
                    End If
                End If
                ' Normal view puts bin 0 at the bottom row (299) and upside-down view at the top;
                ' changing this affects only columns drawn from then on.
                If _uds Then
                    dol = j
                Else
                    dol = 299 - j
                End If
                _spectrumBitmap.SetPixel(_columnX, dol, col)
            Next
            ' Moving the column on after each spectrum is what makes the ring scroll by one pixel
            ' per spectrum.
            _columnX += 1
            If _columnX > 599 Then _columnX = 0

        Next
        ' The time stamp is drawn only in scrolling mode with time shown, at most once per change
        ' of the second and only on multiples of 5 seconds (UTC).
        If Me.loopscroll And Me.showtime Then
            Dim dt As DateTime
            Dim sec As Integer
            Dim dsec As TimeSpan
            dt = DateTime.UtcNow
            dsec = dt.TimeOfDay()
            sec = dt.Second
            If Not lastsec = sec Then
                If (sec Mod 5 = 0) Then
                    Dim dsts As String
                    ' The first 8 characters of the time of day are hh:mm:ss.
                    dsts = Mid(dsec.ToString, 1, 8)
                    Dim mystrformat As New StringFormat()
                    mystrformat.FormatFlags = StringFormatFlags.DirectionVertical
                    Dim g As Graphics = Graphics.FromImage(_spectrumBitmap)
                    ' The text goes 20 columns behind the write point, at row 250, drawn
                    ' vertically. When that position is left of 0, a second copy at +600 draws the
                    ' part that wraps to the end of the ring.
                    Dim actix As Integer = _columnX - 20
                    If _tickerShown And Form4.Visible Then
                        If online Then
                            Form4.Text = "lorvivioTextTicker " & dt.ToShortDateString & " " & dsts
                        Else
                            Form4.Text = "lorvivioTextTicker " & dt.ToShortDateString & " " & dsts & "  " & wr.sname
                        End If
                    End If
                    If Me.inverse Then
                        g.DrawString(dsts, Me.Font, Brushes.Black, actix, 250, mystrformat)
                        If actix < 0 Then
                            g.DrawString(dsts, Me.Font, Brushes.Black, actix + 600, 250, mystrformat)
                        End If
                    Else
                        g.DrawString(dsts, Me.Font, Brushes.LightYellow, actix, 250, mystrformat)
                        If actix < 0 Then
                            g.DrawString(dsts, Me.Font, Brushes.LightYellow, actix + 600, 250, mystrformat)
                        End If
                    End If
                    g.Dispose()
                    mystrformat.Dispose()
                    lastsec = sec
                End If
            End If
        Else
            If _tickerShown And Form4.Visible Then
                If online Then
                    Form4.Text = "lorvivioTextTicker"
                Else
                    Form4.Text = "lorvivioTextTicker   " & wr.sname
                End If
            End If
        End If

        ' PictureBox1 shows the new columns; the ticker picture is refreshed only while the ticker
        ' is visible and chosen.
        If Me.Visible Then PictureBox1.Invalidate()

        If Form4.Visible And Me.TickerMenuItem.Checked Then
            Form4.PictureBox1.Invalidate()
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' In scrolling mode, bitmap columns _columnX to 599 (the oldest) are drawn from x 0, followed
    ''' by columns 0 to _columnX - 1. With _columnX 200, source 200 to 599 lands at x 0 to 399 and 0
    ''' to 199 at x 400 to 599. The Width checks skip an empty part.
    ''' </summary>
    Private Sub pictureBox1Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If Me.WindowState <> FormWindowState.Normal Or Me.Visible = False Then
            Exit Sub
        End If
        Dim g As Graphics = e.Graphics
        Dim r As Rectangle

        Dim cx, cy As Single
        If Not loopscroll Then
            cx = 0
            cy = 0
            r.X = 0
            r.Y = 0
            r.Width = 600
            r.Height = 301
            g.DrawImageUnscaled(_spectrumBitmap, r)
        Else
            cx = 0
            cy = 0
            r.X = _columnX
            r.Y = 0
            r.Width = 600 - _columnX
            r.Height = 301
            If r.Width > 0 Then g.DrawImage(_spectrumBitmap, cx, cy, r, GraphicsUnit.Pixel)
            cx = 600 - _columnX
            cy = 0
            r.X = 0
            r.Y = 0
            r.Width = _columnX
            r.Height = 301
            If r.Width > 0 Then g.DrawImage(_spectrumBitmap, cx, cy, r, GraphicsUnit.Pixel)
        End If

        ' showfreq is set to 10 by wheel and Inv changes and counts down once per ProcessBlock call,
        ' so the labels stay for ten processing blocks.
        If showfreq > 0 Then
            ' The labels give the frequencies at the two ends of the 300 shown bins: stbin × y and
            ' (stbin + 299) × y. With stbin 100 and y 5.38 they read 538 and 2146, and upside-down
            ' view swaps which one is on top.
            Dim y As Single = 5.38
            If Not mysetis44 Then y = 5.86
            Dim f1 As Single
            Dim f0 As Single
            Dim s0 As String
            Dim s1 As String
            If Me.upsidedown = True Then
                f1 = SpectrumAnalyzer.stbin * y
                f0 = (SpectrumAnalyzer.stbin + 299) * y
            Else
                f0 = SpectrumAnalyzer.stbin * y
                f1 = (SpectrumAnalyzer.stbin + 299) * y
            End If
            s0 = Int(f0).ToString
            s1 = Int(f1).ToString
            If inverse Then
                g.DrawString(s1, Me.Font, Brushes.Black, 565, 5)
                g.DrawString(s0, Me.Font, Brushes.Black, 565, 280)
            Else
                g.DrawString(s1, Me.Font, Brushes.White, 565, 5)
                g.DrawString(s0, Me.Font, Brushes.White, 565, 280)
            End If
        End If

        ' While dragging, the band's top and bottom lines (mtop and mtop + 150) are drawn.
        If shrect Then
            If inverse Then
                g.DrawLine(Pens.Black, 0, Me.mtop, 600, Me.mtop)
                g.DrawLine(Pens.Black, 0, Me.mtop + 150, 600, Me.mtop + 150)
            Else
                g.DrawLine(Pens.AntiqueWhite, 0, Me.mtop, 600, Me.mtop)
                g.DrawLine(Pens.AntiqueWhite, 0, Me.mtop + 150, 600, Me.mtop + 150)
            End If
        End If
    End Sub

    'CHANGE SETTINGS
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        AudioDevice.endplay = 1
        If init <> 1 Then Exit Sub
        init += 1
        Me.StopButton.PerformClick()
        Application.DoEvents()
        My.Settings.pcolor = selcolor
        My.Settings.stell += 1
        My.Settings.Save()

        RemoveHandler PictureBox1.Paint, AddressOf pictureBox1Paint
        RemoveHandler PictureBox2.Paint, AddressOf pictureBox2Paint

        pabl.Dispose()
        p.Dispose()
    End Sub

    'trackbar1 baseline
    Private Sub TrackBar1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.MouseEnter
        ' The base marker is shown only while the pointer is over the trackbar in base mode.
        If ABL Then Exit Sub
        shbase = True
    End Sub
    Private Sub TrackBar1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.MouseLeave
        shbase = False
    End Sub
    ''' <summary>
    ''' One trackbar serves two values, base level and ABL rate; ablstate loads the right one into
    ''' it when the mode changes.
    ''' </summary>
    Private Sub TrackBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        If Me.ABL Then
            abase = TrackBar1.Value
            shbase = False
        Else
            dbase = TrackBar1.Value
        End If
    End Sub
    'trackbar2  input gain
    Private Sub TrackBar2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar2.ValueChanged, AttCB.Click
        ' gsteps = 21 − value. Normal gain is 15 / (3 × gsteps) and attenuated gain 1 / (5 ×
        ' gsteps); value 11 gives 0.5 or 0.02, and value 20 gives 5 or 0.2.
        Dim mult As Single
        Dim gsteps As Integer = 21 - Me.TrackBar2.Value
        If Me.AttCB.Checked Then
            mult = 1 / (gsteps * 5)
        Else
            mult = 15 / (gsteps * 3)
        End If
        filter.dgain = mult
    End Sub


    'Startup:  init routines
    'form
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'check sound library
        Try
            ' The sound library must exist in the current directory; if it is missing, or a
            ' setting cannot be read, the program shows a message and exits.
            Dim t As IO.FileInfo = New IO.FileInfo("winmm.net.dll")
            If Not (t.Exists) Then
                Throw New Exception
            End If
            'autorun items
            wtypes = My.Settings.Settings
            mWod = My.Settings.WaveOutDevice
            mWid = My.Settings.WaveInDevice
            selcolor = My.Settings.pcolor
            ABL_level = My.Settings.stell
        Catch ex As Exception
            title = "Missing files"
            msg = "Can't continue..."
            Me.showmsg()
            Application.Exit()
        End Try
    End Sub

    ''' <summary>
    ''' One-time start, from Form1_Shown: paint handlers, palette, menus from the saved settings, sound
    ''' devices, then Timer0 for the startup step that checks them.
    ''' </summary>
    Private Sub doinit()
        ' init is set first so Form1_Shown never runs this again and FormClosing knows startup has
        ' happened.
        init = 1
        AddHandler PictureBox1.Paint, AddressOf pictureBox1Paint
        AddHandler PictureBox2.Paint, AddressOf pictureBox2Paint
        mysetis44 = My.Settings.Is44kHz
        makpal()
        createicon()
        initialise_windowtypes(wtypes)
        ' Column values 0 to 4 match those the colour menu handlers save.
        Select Case My.Settings.Column
            Case 1 : LightBlue.Checked = True
            Case 2 : BlueWhiteItem.Checked = True
            Case 3 : MultiItem.Checked = True
            Case 4 : SelColourItem.Checked = True
            Case Else : GrayItem.Checked = True
        End Select
        ' Setting the trackbar value here raises ValueChanged, which writes the same value back
        ' into dbase or abase.
        ablstate()
        clrmas()
        speedlabel.Text = speedtxt(SpectrumAnalyzer.wide)
        allowrecord = True
        starttime = DateTime.UtcNow
        lastmonitortime = starttime
        AudioDevice.startsound()
        ' The device check is left to Timer0 so the form is on screen before any error message
        ' appears.
        Timer0.Start()
    End Sub

    'form shown
    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The checksum result goes into ishash, which is cleared to "" if the check fails.
        If (init = 0) Then
            Me.doinit()
            If My.Settings.above Then
                Diagnostics.Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.AboveNormal
            End If
            If Not CrcChecker.rcrc(My.Application.Info.AssemblyName & ".exe", ishash) Then ishash = ""
        End If
    End Sub

    ''' <summary>
    ''' One-shot step. Bit 1 of the device error is fatal: it offers the settings dialog, then a
    ''' restart or close. Bit 2 leaves the program in wav-only mode without live input or recording.
    ''' Either way, Play and Stop are enabled at the end.
    ''' </summary>
    Private Sub Timer0_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer0.Tick

        Timer0.Stop()
        filter.clear()
        Dim a As UShort
        Try
            ' The processor-time baseline is taken here; if it cannot be read, the CPU label is
            ' hidden.
            start = Diagnostics.Process.GetCurrentProcess.TotalProcessorTime
        Catch
            Me.pctlabel.Visible = False
        End Try

        a = AudioDevice.geterr()
        If (a And 1) Then
            msg = "Can't initialise sound" & vbCrLf & "Change to new settings"
            title = "Exit"
            Me.showmsg()
            Dim res As DialogResult
            res = Form2.ShowDialog()
            If res = DialogResult.Cancel Then Me.Close() : Exit Sub
            Dim mc As MsgBoxResult
            mc = MsgBox("Restart program now?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Exit: Soundcard settings")
            If mc = MsgBoxResult.Ok Then
                Application.Restart()
                Exit Sub
            End If
            Me.Close()
            Exit Sub
        End If
        If (a And 2) Then
            Form5.elog("Can't initialise sound" & vbCrLf)
            wavonly = True
            allowrecord = False
            Dim mc As MsgBoxResult
            If mysetis44 Then
                mc = MsgBox(".wav (44100m16) only", vbCritical, "Can't initialise soundcard")
            Else
                mc = MsgBox(".wav (48000m16) only", vbCritical, "Can't initialise soundcard")
            End If
        Else
            Me.rdLineButton.Enabled = True
        End If
        Me.estr &= "se " + a.ToString & vbCrLf
        Me.rdwavButton.Enabled = True
        Me.StopButton.Enabled = True

    End Sub
    'other functions
    Private Sub MuteLabel_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MuteLabel.MouseClick
        ' A click on the right half steps the mode up and the left half steps it down, wrapping
        ' round 0 to 4; from 4 a right click gives 0 (Mute). Only Mute sets the volume to 0. Narw
        ' and Wide also switch the filter's extra filtering, while the FFT modes leave it as it
        ' was.
        Dim x As Integer
        Dim v As Single = 0
        x = e.X
        If x > Me.MuteLabel.Width Then Exit Sub
        Dim y As Integer = Me.MuteLabel.Size.Width >> 1
        If x > y Then
            mutestat += 1
        Else
            mutestat -= 1
        End If
        If mutestat < 0 Then mutestat = 4
        If mutestat > 4 Then mutestat = 0
        If mutestat = 1 Then
            v = 1
            MuteLabel.Text = "Narw"
            filter.extrafilt = True
        ElseIf mutestat = 2 Then
            v = 1
            MuteLabel.Text = "Wide"
            filter.extrafilt = False
        ElseIf mutestat = 3 Then
            v = 1
            MuteLabel.Text = "FFTn"
        ElseIf mutestat = 4 Then
            v = 1
            MuteLabel.Text = "FFTw"
        Else
            mutestat = 0
            v = 0
            MuteLabel.Text = "Mute"
        End If
        AudioDevice.setvol(v)


    End Sub

    Private Sub SoundcardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SoundcardToolStripMenuItem.Click
        Dim mc As New Form2
        mc.ShowDialog()

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim mc As New Form3
        mc.ShowDialog()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ScrollMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScrollMenuItem1.Click
        ' Like the other settings handlers, this adds 1 to the counter that decides which menu
        ' items initialise_windowtypes shows.
        My.Settings.Settings += 1
        loopscroll = ScrollMenuItem1.Checked
    End Sub

    Private Sub SettingToolStripMenuItem_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingToolStripMenuItem.DropDownOpening
        ' When the menu opens, its items are brought in line with the flags, and peak mode is
        ' blocked while ABL is checked.
        ScrollMenuItem1.Checked = loopscroll
        Me.ShowTimeMenuItem.Enabled = loopscroll
        ShowTimeMenuItem.Checked = showtime And loopscroll
        Me.HideToolStripMenuItem1.Checked = hidespec
        If Me.ABLToolStripMenuItem1.Checked Then
            Me.Peakn.Checked = False
            Me.Peakn.Enabled = False
        Else
            Me.Peakn.Enabled = True
        End If
        Me.ColourToolStripMenuItem1.Checked = Not GrayItem.Checked
        Me.InverseMenuItem.Checked = inverse
    End Sub

    Private Sub HideToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideToolStripMenuItem1.Click
        ' Hiding the side bar moves the spectrogram from x 36 to x 20.
        My.Settings.Settings += 1
        hidespec = HideToolStripMenuItem1.Checked
        Me.PictureBox2.Visible = Not hidespec
        Dim p As Point = New Point
        p.Y = 3
        If hidespec Then
            p.X = 20
        Else
            p.X = 36
        End If
        PictureBox1.Location = p
    End Sub
    Private Sub InvLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InvLabel.Click
        ' Flips the frequency axis of new columns and shows the edge frequencies for ten blocks.
        showfreq = 10
        upsidedown = Not upsidedown
        If upsidedown Then
            InvLabel.Text = "Inv "
        Else
            InvLabel.Text = "Norm"
        End If
    End Sub
    Private Sub InverseMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InverseMenuItem.Click
        My.Settings.Settings += 1
        inverse = InverseMenuItem.Checked
    End Sub

    'Mouse procs
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' When stopped, a press only ends any drag. When running, the pointer is moved vertically
        ' so it sits on the band's top line: a press at e.Y 100 with mtop 50 moves it 50 pixels
        ' up.
        If Not (Timer1.Enabled Or Timer2.Enabled) Then
            If shrect Then
                Cursor.Current = Cursors.Default
            End If
            shrect = False
            Exit Sub
        End If
        Cursor.Position = New Point(Cursor.Position.X, Cursor.Position.Y + mtop - e.Y)

        Cursor.Current = Cursors.NoMoveVert
        ToolTip1.SetToolTip(Me.PictureBox1, "")
        shrect = True
    End Sub
    Private Sub PictureBox1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        ' Focus is taken so the picture box receives wheel events; inpb tells the wheel handler
        ' the pointer is inside.
        PictureBox1.Focus()
        inpb = True
    End Sub
    Private Sub PictureBox1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseLeave
        Cursor.Current = Cursors.Default
        inpb = False
        shrect = False
    End Sub
    Private Sub PictureBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        ' Drags follow the pointer only between rows 6 and 144, which keeps the 150-row band
        ' inside the picture.
        If Me.shrect = True And e.Y > 5 And e.Y < 145 Then
            Me.setmpos(e.Y)
        End If
    End Sub
    ''' <summary>
    ''' Turns the band's top row into the first bin of the statistics window. Normal view flips rows
    ''' (dstbin = 150 − p, so p 50 gives 100); upside-down view uses p directly.
    ''' </summary>
    Public Sub setmpos(ByVal p As Integer)
        If p < 0 Or p > 150 Then Exit Sub
        mtop = p
        If upsidedown Then
            dstbin = p
        Else
            p += 150
            p = 300 - p
            dstbin = p
        End If
    End Sub
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        shrect = False
        Cursor.Current = Cursors.Default
    End Sub

    'axis change
    Private Sub PictureBox1_MouseWheel1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        ' Each notch moves the shown range by delta × scroll lines / 120 bins (120 × 3 / 120 = 3).
        ' The range is clamped to 55 to 150, and the history is cleared because the bins have
        ' moved.
        If Not inpb Then
            Exit Sub
        End If
        Dim nt As Integer
        nt = e.Delta * SystemInformation.MouseWheelScrollLines / 120
        If upsidedown Then
            SpectrumAnalyzer.stbin += nt
        Else
            SpectrumAnalyzer.stbin -= nt
        End If

        domaclr = True
        If SpectrumAnalyzer.stbin < 55 Then SpectrumAnalyzer.stbin = 55
        If SpectrumAnalyzer.stbin > 150 Then SpectrumAnalyzer.stbin = 150
        showfreq = 10

    End Sub

    'time
    Private Sub ShowTimeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTimeMenuItem.Click
        ' The time stamp can be on only in scrolling mode; turning it off also resets the ticker
        ' title.
        My.Settings.Settings += 1
        If loopscroll Then
            showtime = ShowTimeMenuItem.Checked
        Else
            showtime = False
        End If

        If _tickerShown = True And showtime = False Then
            Form4.Text = "lorvivio Ticker"
        End If

    End Sub

    'fft window callback routines
    Public Sub UpdateWindowCheckBox()
        ' Any non-zero window type becomes 3, so only 0 and 3 are used, and the menu check
        ' follows.
        Dim lwin As Integer = 0
        If SpectrumAnalyzer.wintype <> 0 Then
            SpectrumAnalyzer.wintype = 3
            lwin = 1
        End If
        My.Settings.Settings += 1
        If lwin = 0 Then
            SpectrumAnalyzer.wintype = 0
            FFTWindowMenuItem.Checked = False
        Else
            FFTWindowMenuItem.Checked = True
        End If
    End Sub


    'Main Menu
    'expand
    Private Sub ExpandMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpandMenuItem.Click
        SpectrumAnalyzer.expand = ExpandMenuItem.Checked
        My.Settings.Settings += 1
    End Sub
    'ticker form
    Private Sub TickerMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TickerMenuItem.Click
        ' The ticker form is shown the first time and only hidden or unhidden after that, with
        ' _tickerShown recording that it has been shown.
        My.Settings.Settings += 1
        If Me.TickerMenuItem.Checked Then
            If Not _tickerShown Then
                Form4.Show()
                _tickerShown = True
            Else
                Form4.Visible = True
            End If
        Else
            If _tickerShown Then
                Form4.Visible = False
            End If
        End If
    End Sub
    'speed up/slow doen
    Private Sub speedlabel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles speedlabel.MouseClick
        ' Fast mode: the right half raises wide and the left half lowers it, within 0 to 3. Slow
        ' mode is the other way round for SlowFrameCount, and resets slow-mode state. A click that
        ' would pass a limit does nothing; otherwise mamax is set again and the history cleared.
        Dim x As Integer
        Dim y As Integer
        x = e.X
        If x > Me.speedlabel.Width Then Exit Sub
        y = Me.speedlabel.Size.Width >> 1
        If SpectrumAnalyzer.SlowMode Then
            SpectrumAnalyzer.SlowFrameCount = SpectrumAnalyzer.SlowFrameCount And 3
            If x > y And SpectrumAnalyzer.SlowFrameCount > 0 Then
                SpectrumAnalyzer.SlowFrameCount -= 1
            ElseIf x <= y And SpectrumAnalyzer.SlowFrameCount < 3 Then
                SpectrumAnalyzer.SlowFrameCount += 1
            Else
                Exit Sub
            End If
            sother.inits()
            SpectrumAnalyzer.SlowFrameCount = SpectrumAnalyzer.SlowFrameCount And 3
            speedlabel.Text = slowspeedtxt(SpectrumAnalyzer.SlowFrameCount)
        Else
            If SpectrumAnalyzer.wide > 3 Then SpectrumAnalyzer.wide = 3
            If (x <= y) And SpectrumAnalyzer.wide > 0 Then
                SpectrumAnalyzer.wide -= 1
            ElseIf (x > y) And SpectrumAnalyzer.wide < 3 Then
                SpectrumAnalyzer.wide += 1
            Else
                Exit Sub
            End If
            speedlabel.Text = speedtxt(SpectrumAnalyzer.wide)

        End If
        If SpectrumAnalyzer.SlowMode Then
            mamax = slowmamaxs(SpectrumAnalyzer.SlowFrameCount)
        Else
            mamax = mamaxs(SpectrumAnalyzer.wide)
        End If
        domaclr = True
    End Sub

    ''' <summary>
    ''' When the ticker is chosen, it is shown only while the main form is minimized.
    ''' </summary>
    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If Me.TickerMenuItem.Checked And _tickerShown Then
            If WindowState = FormWindowState.Minimized Then
                Form4.Visible = True
            Else
                Form4.Visible = False
            End If
        Else
            If _tickerShown Then
                Form4.Visible = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' File tools are offered only while stopped, and the message item only at the 44.1 kHz
    ''' setting.
    ''' </summary>
    Private Sub FilesToolStripMenuItem_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilesToolStripMenuItem.DropDownOpening
        If Not (Timer1.Enabled Or Timer2.Enabled) Then
            MDStripMenuItem1.Visible = True
            If My.Settings.Is44kHz Then
                MakeMessage.Visible = True
            End If
        Else
            MDStripMenuItem1.Visible = False
            MakeMessage.Visible = False
        End If
    End Sub

    Private Sub MDStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MDStripMenuItem1.Click
        If Not (Timer1.Enabled Or Timer2.Enabled) Then
            files.ShowMd5Dialog()
        End If
    End Sub
    'timewidth
    Private Sub WidthLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WidthLabel.Click
        ' Switches between slow and fast modes; each keeps its own speed step, so the label and
        ' mamax are reloaded and the history cleared.
        If WidthLabel.Text = "Slow" Then
            WidthLabel.Text = "Fast"
            SpectrumAnalyzer.SlowMode = False
            speedlabel.Text = speedtxt(SpectrumAnalyzer.wide)
        Else
            WidthLabel.Text = "Slow"
            SpectrumAnalyzer.SlowMode = True
            speedlabel.Text = slowspeedtxt(SpectrumAnalyzer.SlowFrameCount)
            sother.inits()
        End If
        If SpectrumAnalyzer.SlowMode Then
            mamax = slowmamaxs(SpectrumAnalyzer.SlowFrameCount)
        Else
            mamax = mamaxs(SpectrumAnalyzer.wide)
        End If
        domaclr = True
    End Sub
    'colourcontrol
    Private Sub GrayItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GrayItem.Click
        ' The colour items work as one choice: checking one unchecks the rest and saves its Column
        ' number, and unchecking goes through colourcheck, which falls back to gray.
        If GrayItem.Checked Then
            My.Settings.Column = 0
            BlueWhiteItem.Checked = False
            LightBlue.Checked = False
            MultiItem.Checked = False
            SelColourItem.Checked = False
        Else
            colourcheck()
        End If
    End Sub
    Private Sub BlueItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightBlue.Click
        If LightBlue.Checked Then
            My.Settings.Column = 1
            GrayItem.Checked = False
            BlueWhiteItem.Checked = False
            MultiItem.Checked = False
            SelColourItem.Checked = False
        Else
            colourcheck()
        End If
    End Sub
    Private Sub bluewhiteItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlueWhiteItem.Click
        If BlueWhiteItem.Checked Then
            My.Settings.Column = 2
            LightBlue.Checked = False
            GrayItem.Checked = False
            MultiItem.Checked = False
            SelColourItem.Checked = False
        Else
            colourcheck()
        End If
    End Sub
    Private Sub MultiItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MultiItem.Click
        If MultiItem.Checked Then
            My.Settings.Column = 3
            GrayItem.Checked = False
            BlueWhiteItem.Checked = False
            LightBlue.Checked = False
            SelColourItem.Checked = False
        Else
            colourcheck()
        End If
    End Sub
    Private Sub SelColourItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelColourItem.Click
        If SelColourItem.Checked Then
            My.Settings.Column = 4
            GrayItem.Checked = False
            BlueWhiteItem.Checked = False
            LightBlue.Checked = False
            MultiItem.Checked = False
        Else
            Me.SettingToolStripMenuItem.DropDown.Close()
            colourcheck()
        End If
    End Sub
    ''' <summary>
    ''' Gray is restored whenever no colour scheme is left checked, so exactly one scheme always
    ''' applies.
    ''' </summary>
    Public Sub colourcheck()
        My.Settings.Settings += 1
        If Not (BlueWhiteItem.Checked Or LightBlue.Checked Or MultiItem.Checked Or SelColourItem.Checked) Then
            GrayItem.Checked = True
            My.Settings.Column = 0
            ColourToolStripMenuItem1.Checked = False
        End If

    End Sub

    Private Sub ColourToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColourToolStripMenuItem1.Click
        ' Clicking the checked Colour parent switches to gray.
        If ColourToolStripMenuItem1.Checked Then
            ColourToolStripMenuItem1.Checked = False
            GrayItem.PerformClick()
        End If
    End Sub

    Private Sub ColorItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChoseItem.Click
        ' The chosen colour is saved opaque, but the render replaces its alpha with the pixel
        ' level; if the dialog fails, yellow is restored and the scheme falls back to gray.
        Dim selectedColor As Color
        Try
            If ColorDialog1.ShowDialog() = DialogResult.OK Then
                selectedColor = ColorDialog1.Color
                selcolor = Color.FromArgb(255, selectedColor)
                SelColourItem.Checked = True
                GrayItem.Checked = False
                BlueWhiteItem.Checked = False
                LightBlue.Checked = False
                MultiItem.Checked = False
            End If
        Catch ex As Exception
            selcolor = Color.Yellow
            SelColourItem.Checked = False
            colourcheck()
        End Try

    End Sub

    Private Sub ColourToolStripMenuItem1_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColourToolStripMenuItem1.DropDownOpening
        ColourToolStripMenuItem1.Checked = Not GrayItem.Checked
        SelColourItem.ForeColor = selcolor
    End Sub

    Private Sub SepItem_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SepItem.Paint
        ' Paints the menu swatch in the chosen colour.
        Try
            Dim rect As Rectangle = Me.SepItem.ContentRectangle
            Dim brush As New SolidBrush(Me.selcolor)
            e.Graphics.FillRectangle(brush, rect)
            brush.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    'average processing
    'baseline stuff

    Private Sub ABLToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ABLToolStripMenuItem1.Click
        ' ABL and peak mode cannot both be on; turning ABL on turns peak mode off.
        My.Settings.Settings += 1
        If ABLToolStripMenuItem1.Checked Then
            Peakn.Checked = False
        End If
        ABL = ABLToolStripMenuItem1.Checked
        ablstate()
    End Sub
    Public Sub ablstate()
        If ABL Then
            Me.Label2.Text = "ABL"
            Me.TrackBar1.Value = CInt(abase)
        Else
            Me.Label2.Text = "Base"
            Me.TrackBar1.Value = CInt(dbase)
        End If
        shbase = False
    End Sub

    ''' <summary>
    ''' The check is toggled here rather than by the click itself, and is forced off while ABL is
    ''' checked; turning peak mode off brings back the ABL state from the menu.
    ''' </summary>
    Private Sub PeakItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Peakn.Click
        My.Settings.Settings += 1
        If Peakn.Checked Or Me.ABLToolStripMenuItem1.Checked Then
            Peakn.Checked = False
        Else
            Peakn.Checked = True
        End If
        If Peakn.Checked Then
            Me.ABL = False
        Else
            Me.ABL = Me.ABLToolStripMenuItem1.Checked
        End If
        ablstate()
    End Sub
    Private Sub ErrorsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ErrorsToolStripMenuItem.Click
        Form5.Show(Me)
    End Sub
    ''' <summary>
    ''' Text for the speed tooltip. A column takes 92.8 ms, multiplied by SlowFrameCount + 1 in slow
    ''' mode or divided by wide + 1 in fast mode, and 600 columns give the width. wide 1 gives 46 ms
    ''' and 28 s; slow count 2 gives 278 ms and 167 s.
    ''' </summary>
    Private Function gettext() As String
        Dim na As Integer
        Dim nf As Single
        Dim ft As Single
        nf = 92.8
        If SpectrumAnalyzer.SlowMode Then
            na = SpectrumAnalyzer.SlowFrameCount
            nf = nf * (na + 1)
        Else
            na = SpectrumAnalyzer.wide
            nf = nf / (na + 1)
        End If
        ft = (nf * 600) / 1000
        Dim t1 As String = Int(nf).ToString
        Dim t0 As String = "mS/pixel update" & vbCrLf
        Dim t2 As Double = Math.Round(ft, 0)
        Return t1 & t0 & t2.ToString & " Sec wide"
    End Function
    ''' <summary>
    ''' Hover colour for the clickable labels; mouseout puts it back.
    ''' </summary>
    Private Sub mousein(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InvLabel.MouseEnter, MuteLabel.MouseEnter, speedlabel.MouseEnter
        Dim l As Label
        l = CType(sender, Label)
        l.BackColor = Color.FromName("GradientActiveCaption")
    End Sub
    Private Sub mouseout(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InvLabel.MouseLeave, speedlabel.MouseLeave, MuteLabel.MouseLeave
        Dim l As Label
        l = CType(sender, Label)
        l.BackColor = Color.FromName("ControlLight")
    End Sub

    Private Sub speedlabel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles speedlabel.MouseUp
        ToolTip1.Show(gettext(), CType(sender, Control), -20, -50, 1500)
    End Sub
    ''' <summary>
    ''' The averaging handlers keep NoAve checked exactly when neither Av1 nor Av2 is, and Average
    ''' checked when either is.
    ''' </summary>
    Private Sub wNoAv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoAve.Click
        If Not NoAve.Checked Then
            Av1.Checked = False
            Av2.Checked = False
        End If
        If Not (Av1.Checked Or Av2.Checked) Then
            Me.Average.Checked = False
            NoAve.Checked = True
        End If
    End Sub
    Private Sub wAv2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Av2.Click
        ' Av2 is toggled here; it adds the 0.6/0.4 running average over columns in RenderSpectrum.
        If Not Av2.Checked Then
            NoAve.Checked = False
            Average.Checked = True
            Av2.Checked = True
        Else
            Av2.Checked = False
        End If
        If Not (Av1.Checked Or Av2.Checked) Then
            Average.Checked = False
            NoAve.Checked = True
        End If
    End Sub
    Private Sub wAv1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Av1.Click
        ' Av1 is toggled here; it adds the five-term average of neighbouring bins in
        ' RenderSpectrum.
        If Not Av1.Checked Then
            NoAve.Checked = False
            Average.Checked = True
            Av1.Checked = True
        Else
            Av1.Checked = False
        End If
        If Not (Av1.Checked Or Av2.Checked) Then
            Average.Checked = False
            NoAve.Checked = True
        End If
    End Sub

    Private Sub Average_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Average.Click
        ' Clicking the checked Average parent turns both kinds of averaging off.
        My.Settings.Settings += 1
        If Average.Checked Then
            Average.Checked = False
            Av1.Checked = False
            Av2.Checked = False
        End If
        If Not (Av1.Checked Or Av2.Checked) Then
            Average.Checked = False
            NoAve.Checked = True
        Else
            NoAve.Checked = False
            Average.Checked = True
        End If
    End Sub

    Private Sub ChoseItem_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChoseItem.MouseLeave
        SettingToolStripMenuItem.DropDown.Close()

    End Sub

    Private Sub Nlimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Nlimit.Click
        ' The non-linear setting scales values by 1.2 before they are mapped to pixel levels.
        filter.NonLinear = Nlimit.Checked
    End Sub

    Private Sub FFTWindowMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FFTWindowMenuItem.Click
        ' The menu sets window type 3 or 0, and UpdateWindowCheckBox then makes the value and the
        ' check agree.
        If FFTWindowMenuItem.Checked Then
            SpectrumAnalyzer.wintype = 3
        Else
            SpectrumAnalyzer.wintype = 0
        End If
        My.Settings.Settings += 1
        UpdateWindowCheckBox()
    End Sub

    Private Sub MakeMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MakeMessage.Click
        Form6.ShowDialog()
    End Sub
End Class
