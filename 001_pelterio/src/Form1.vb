' Runs the main spectrum display: a .wav file read on Timer1 or live capture read on Timer2 is
' pushed into filter, and ProcessBlock applies pending zoom or speed changes and decodes the
' block. A decoded block feeds the small waterfall, audio output and the SpectrumAnalyzer queue.
' RenderSpectrum drains that queue, keeps rolling per-bin sums, notch flags and a background
' level, and writes one column per spectrum into a 600-column ring bitmap. Paint handlers draw
' that bitmap, a level bar and frequency labels. Startup is Form1_Load, Form1_Shown with doinit,
' then Timer0's sound check; dosbutton is the one path that stops every source.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Partial Public Class Form1

#Region "Declarations"

    ''' <summary>
    ''' Passed to files.openwr and chooses the sample-rate wording in Timer0_Tick; when False,
    ''' pictureBox1Paint labels use a fixed bin width of 5.86 instead of sother.binsz.
    ''' </summary>
    Friend Shared mysetis44 As Boolean = True
    Friend estr As String = ""
    Private lastpath As String
    Friend recordingaudio As Boolean = False
    Friend ulabel As String
    Private pcix As Integer
    ''' <summary>
    ''' Requested zoom level; ProcessBlock compares it with sother.ZoomLevel and reinitialises when
    ''' they differ.
    ''' </summary>
    Private zmvalue As Integer = 5
    Private dores As Boolean
    Private wavonly As Boolean
    Private online As Boolean
    ''' <summary>
    ''' Counts consecutive live reads that did not return a full 4096 samples; Timer2_Tick stops
    ''' capture once it passes 50.
    ''' </summary>
    Private nocap As Integer
    ''' <summary>
    ''' Countdown in ProcessBlock calls; while above zero, pictureBox1Paint draws the frequency
    ''' labels.
    ''' </summary>
    Private showfreq As Integer = 0
    ''' <summary>
    ''' Live capture buffers: 4096 samples and the same data as 8192 bytes, the form written to a
    ''' recording.
    ''' </summary>
    Private mbuf(4095) As Short
    Private bybuf(8191) As Byte
    Private recflsh As Integer
    ''' <summary>
    ''' 0 until doinit runs, 1 while the form is live, 2 once FormClosing has torn down, so teardown
    ''' happens once.
    ''' </summary>
    Private init As Integer = 0
    Private wr As wavrd
    Private msg As String
    Private title As String
    Private wtypes As Integer
    Friend allowrecord As Boolean = False
    Friend allowdcs As Boolean = False
    Private start As TimeSpan
    Private oldcputime As TimeSpan
    Private lastmonitortime As DateTime
    Private starttime As DateTime
    Private p As New Pen(Color.DarkBlue)
    Private pl As New Pen(Color.Yellow)
    Private pabl As New Pen(Color.AntiqueWhite)
    ''' <summary>
    ''' Main waterfall, 600 columns by 301 rows, used as a ring buffer; _columnX is the next column
    ''' RenderSpectrum writes and the oldest column in scrolling mode.
    ''' </summary>
    Friend _spectrumBitmap As New Bitmap(600, 301, PixelFormat.Format32bppArgb)
    Friend _columnX As Integer = 1
    ''' <summary>
    ''' Per-bin history of the last mamax integer levels, indexed by the ring position ix; spec_mar
    ''' holds each bin's running sum over that history.
    ''' </summary>
    Private mas(300, 80) As Integer
    ''' <summary>
    ''' Slow-following floor per bin, used only in peak mode.
    ''' </summary>
    Private minvalue(300) As Single
    Private spec_mar(300) As Integer
    ''' <summary>
    ''' Per-bin hysteresis counter that sets and clears SpectrumAnalyzer.anotch.
    ''' </summary>
    Private notchcnt(300) As Integer
    Friend pkar(300) As Boolean
    Private bluewhite() As Integer = {0, 4, 264, 267, 527, 530, 789, 66328, 66588, 66591,
        66849, 132388, 132647, 132650, 132908, 198447, 198706, 198708, 264503, 264505,
        330299, 330557, 330560, 396354, 396612, 462150, 462408, 527946, 528204, 593998,
        594000, 659794, 660052, 725590, 791383, 791641, 857435, 857437, 923230, 989024,
        989026, 1054819, 1120613, 1120870, 1186408, 1252201, 1252459, 1318252, 1384046, 1384047,
        1449841, 1515634, 1515892, 1581429, 1647222, 1713016, 1713273, 1779066, 1844860, 1910397,
        1976190, 1976447, 2042241, 2108034, 2173827, 2239364, 2239621, 2305415, 2371208, 2437001,
        2502794, 2568587, 2568844, 2634381, 2700174, 2765968, 2831761, 2897554, 2963347, 3029140,
        3029397, 3095190, 3160983, 3226520, 3292313, 3358106, 3423899, 3489692, 3555485, 3621278,
        3687071, 3752864, 3818656, 3884449, 3950242, 4016035, 4081828, 4147621, 4147878, 4213671,
        4279464, 4345256, 4411049, 4476842, 4542635, 4608428, 4739757, 4805550, 4871342, 4937135,
        5002928, 5068721, 5134514, 5200306, 5266099, 5331892, 5397685, 5463477, 5529270, 5595063,
        5660856, 5726648, 5792441, 5858234, 5924027, 5989819, 6121148, 6186941, 6252734, 6318526,
        6384319, 6450112, 6515904, 6581953, 6647746, 6779074, 6844867, 6910660, 6976452, 7042245,
        7108038, 7173830, 7239623, 7370952, 7436744, 7502793, 7568586, 7634378, 7700171, 7765964,
        7897292, 7963085, 8028877, 8094670, 8160719, 8226511, 8357840, 8423632, 8489425, 8555218,
        8621010, 8752339, 8818387, 8884180, 8949973, 9015765, 9147094, 9212886, 9278679, 9344727,
        9410520, 9541849, 9607641, 9673434, 9739226, 9870555, 9936603, 10002396, 10068188, 10133981,
        10265309, 10331102, 10397150, 10462943, 10594272, 10660064, 10725857, 10791905, 10923234, 10989026,
        11054819, 11120611, 11251940, 11317988, 11383781, 11515109, 11580902, 11646694, 11712743, 11844071,
        11909864, 11975656, 12106985, 12173033, 12238826, 12304618, 12435947, 12501995, 12567787, 12699116,
        12764908, 12830701, 12962285, 13028078, 13093870, 13159663, 13291247, 13357040, 13422832, 13554161,
        13619953, 13686001, 13817330, 13883122, 13948915, 14080499, 14146292, 14212084, 14343412, 14409461,
        14475253, 14606582, 14672374, 14738423, 14869751, 14935543, 15066872, 15132920, 15198713, 15330041,
        15396090, 15461882, 15593210, 15659003, 15725051, 15856380, 15922172, 16053500, 16119549, 16185341,
        16316670, 16382718, 16448510, 16579839, 16645631, 16777215}
    ''' <summary>
    ''' Palette for the multi-colour mode, filled by makpal from pali or by getpal from a bitmap.
    ''' </summary>
    Private pal(255) As Color
    Private pali() As Integer = {7895442, 16777266, 34209927, 50528408, 67305615, 84148371, 100925597, 117440672, 134218145, 150995619,
        167772841, 184549806, 201327285, 218104506, 234881722, 251658684, 268436157, 285213376, 301990596, 318767560,
        335544781, 352322004, 369098967, 385876444, 402653920, 419430884, 436208360, 452985324, 469762544, 486539766,
        503316985, 520094203, 536872188, 553782271, 570626045, 587206647, 603984372, 620763124, 637607671, 654320119,
        671097850, 687877375, 704655614, 721432573, 738211070, 754990079, 771768062, 788545533, 805324029, 822103039,
        838881278, 855658749, 872436989, 889215487, 905993471, 922771966, 939551742, 956330495, 973107710, 989884668,
        1006663165, 1023442431, 1040220671, 1056997886, 1073776638, 1090555903, 1107333375, 1124110847, 1140889599, 1157668351,
        1174445823, 1191222781, 1208198398, 1225108223, 1241688575, 1258597887, 1275704831, 1292351743, 1308801279, 1325448191,
        1342489599, 1359465471, 1376046079, 1392626687, 1409667839, 1426708735, 1443355391, 1459804670, 1476714751, 1493821439,
        1510271231, 1526917631, 1544090623, 1561065727, 1577712383, 1594424573, 1611332855, 1628306931, 1645215215, 1662254570,
        1679359464, 1696267749, 1713241312, 1730477269, 1747844818, 1764753104, 1781529804, 1798438087, 1815674310, 1832714178,
        1849621434, 1866857912, 1883831475, 1900871342, 1917976236, 1935081386, 1951989672, 1968963494, 1986002851, 2002975894,
        2020278163, 2037186448, 2053963656, 2070937474, 2088304512, 2105212799, 2122317690, 2139160441, -2138702731, -2121597581,
        -2104427409, -2087321751, -2070479004, -2053505183, -2036400293, -2018836650, -2001666733, -1984889519, -1967915696, -1950942133,
        -1933902521, -1916928957, -1899889859, -1882850761, -1865679308, -1848509135, -1831666900, -1814627285, -1797456341, -1780548057,
        -1763575004, -1746273756, -1729234399, -1712326115, -1695286247, -1678311916, -1661337840, -1644298739, -1627390709, -1610614263,
        -1593839870, -1577129215, -1560286457, -1543576055, -1526866169, -1510089462, -1493181683, -1476407032, -1459631099, -1442853881,
        -1426076405, -1409366265, -1392656895, -1375880187, -1358972153, -1342262526, -1325487360, -1308710397, -1291867128, -1275091195,
        -1258381312, -1241604863, -1224762874, -1207987708, -1191212288, -1174434812, -1157658108, -1140882944, -1124172544, -1107330303,
        -1090553340, -1073777918, -1057002752, -1040225534, -1023449086, -1006739456, -990028544, -973120256, -956343552, -939567872,
        -922923264, -906080512, -889238272, -872528128, -855949312, -839041280, -822199552, -805555456, -788779520, -771870976,
        -755028224, -738449664, -721870592, -704831232, -687989759, -671477504, -654701056, -637792512, -621213440, -604437760,
        -587529728, -570817792, -554106112, -537788416, -521338880, -504495104, -488308480, -471990016, -455408896, -438762496,
        -422378240, -405994496, -389414144, -372636416, -356056320, -339673088, -323223552, -306576640, -290193152, -273809408,
        -257228544, -240515840, -223869695, -207552256, -190971904, -174259712, -157876224, -141230080, -124452864, -107479040,
        -91226110, -75890688, -50331649, -33554433, -16777217, -131587}
    ''' <summary>
    ''' Ring position into mas, advanced once per rendered column. ProcessBlock declares its own
    ''' local ix, so only RenderSpectrum uses this field.
    ''' </summary>
    Private ix As UShort
    ''' <summary>
    ''' Averaging depth in columns, taken from mamaxs by clrmas according to the speed.
    ''' </summary>
    Private mamax As Integer
    ''' <summary>
    ''' Set by any change that makes the running sums stale; RenderSpectrum then calls clrmas before
    ''' its next column.
    ''' </summary>
    Private domaclr As Boolean
    ''' <summary>
    ''' Set by RenderSpectrum twice per ring cycle; ProcessBlock then invalidates the level bar, and
    ''' its paint clears it.
    ''' </summary>
    Private dospec As Boolean
    ''' <summary>
    ''' Smoothed background level, subtracted as the threshold in ABL mode and drawn as a marker on
    ''' the level bar.
    ''' </summary>
    Friend wbase As Single
    ''' <summary>
    ''' Bins dstbin+1 to dstbin+149 form the band where RenderSpectrum detects notches and measures
    ''' its floor and peak.
    ''' </summary>
    Friend dstbin As Integer = 150
    Private lastsec As Integer = 0
    Friend loopscroll As Boolean = True
    Friend ABL As Boolean = False
    ''' <summary>
    ''' Top screen row of the marked band; the band is 150 rows tall.
    ''' </summary>
    Friend mtop As Integer = 50
    Private shbase As Boolean
    ''' <summary>
    ''' TrackBar1 drives dbase, the fixed threshold, in normal mode and abase, the ABL smoothing, in
    ''' ABL mode.
    ''' </summary>
    Friend dbase As Single = 16
    Private abase As Single = 10
    Private mWod As Integer
    Private mWid As Integer
    Private ABL_level As Integer
    Friend ishash As String = ""
    Friend mutestat As Integer = 1
    Private hidespec As Boolean = False
    Private inverse As Boolean = False
    Private upsidedown As Boolean = False
    Friend _tickerShown As Boolean
    Friend shrect As Boolean
    Private inpb As Boolean
    Private showtime As Boolean = False
    ''' <summary>
    ''' Averaging depths picked by Speed / 8 in clrmas.
    ''' </summary>
    Private mamaxs() As Integer = {25, 20, 15, 10, 5}
    Friend selcolor As Color = Color.Yellow
    Friend _panel3Bitmap As New Bitmap(110, 110, PixelFormat.Format32bppArgb)
    Private xpcp As Integer
    Private ypcp As Integer
    Private drwfrq As Integer

#End Region

    ''' <summary>
    ''' Returns "" when the dialog is cancelled, otherwise the chosen path, which also becomes the
    ''' start folder and name for the next dialog.
    ''' </summary>
    Friend Function ckfiles(ByVal lf As String) As String

        Dim dlg1 As System.Windows.Forms.DialogResult

        With OpenFileDialog1
            .InitialDirectory = lastpath
            .FileName = lastpath
            .Filter = "wav files (*.wav)|*.wav"

            dlg1 = .ShowDialog()

        End With
        If dlg1 = Windows.Forms.DialogResult.Cancel Then Return ""
        If dlg1 = Windows.Forms.DialogResult.OK Then
            lastpath = OpenFileDialog1.FileName
        End If

        Return lastpath
    End Function

    ''' <summary>
    ''' Opens a recording only when allowed, running live and not in wav-only mode. An empty string
    ''' back from files.openwr means success, and the button text then changes to "Recording".
    ''' </summary>
    Public Sub setuprecord()

        Dim s As String

        If Not allowrecord Then Exit Sub

        If wavonly Then Exit Sub
        If Not online Then Exit Sub

        s = files.openwr(mysetis44)

        If s = "" Then
            recButton.Text = "Recording"
            recordingaudio = True
        End If

    End Sub
    Public Sub stoprecord()

        recButton.BackColor = System.Drawing.Color.FromName("Control")

        recordingaudio = False
        files.closewr()
        recButton.Visible = False
        rdwavButton.Visible = True

    End Sub


    ''' <summary>
    ''' The button's text is its state. If recording could not start, the button gives way to a
    ''' disabled read-file button.
    ''' </summary>
    Private Sub recButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles recButton.Click
        If Me.recButton.Text = "Record" Then
            If online Then setuprecord()
            If Not recordingaudio Then
                recButton.Visible = False
                rdwavButton.Visible = True
                rdwavButton.Enabled = False
            End If
        ElseIf Me.recButton.Text = "Recording" Then
            stoprecord()
            Me.rdwavButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Switching to a file stops live capture first and clears the averages. A cancelled or invalid
    ''' file re-enables live input unless the program is wav-only. Playback starts on Timer1 only
    ''' when rdahead returns False with no error code; otherwise the file is closed and the stop
    ''' path runs.
    ''' </summary>
    Public Sub rdwavbuttonclick(sender As Object, ev As EventArgs) Handles rdwavButton.Click

        Dim a As String
        Dim y As MsgBoxResult
        Dim st As String

        Timer2.Stop()
        clrmas()
        rdLineButton.Enabled = False

        If online Then
            AudioIo.end_capture()
            online = False
        End If
        a = ckfiles(lastpath)
        If a = "" Then
            If Not wavonly Then
                rdLineButton.Enabled = True
            End If
        Else
            sother.inits(True)

            Me.wr = New wavrd(a)
            st = wr.OpenFile()
            If wr._errorCode <> 0 Or st <> "" Then
                y = MsgBox("Error: " & st, MsgBoxStyle.Critical, "Invalid .wav file")
                If Not IsNothing(wr._stream) Then
                    wr._stream.Close()
                End If
                If Not wavonly Then
                    rdLineButton.Enabled = True
                End If
            Else
                rdwavButton.Enabled = False

                If Not wr.rdahead And wr._errorCode = 0 Then
                    Timer1.Start()
                Else
                    wr.close()
                    Me.title = "No file"
                    Me.msg = "Can't read .wav"
                    showmsg()
                    StopButton.PerformClick()
                End If

            End If
            If _tickerShown Then Form4.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Stops file playback and takes the channel from settings: differential input, or left or
    ''' right when not differential. sother is reinitialised before capture starts.
    ''' </summary>
    Private Sub rdLineButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rdLineButton.Click
        Timer1.Stop()
        nocap = 0
        rdLineButton.Enabled = False
        clrmas()
        If wavonly Then Exit Sub

        rdwavButton.Enabled = False
        Timer2.Start()
        If My.Settings.isdiff Then
            AudioIo.is_diff = True

        Else
            AudioIo.is_diff = False
            AudioIo.is_left = My.Settings.isleft
        End If

        sother.inits(True)
        AudioIo.start_record()
        online = True
        If _tickerShown Then Form4.Text = ""

        If allowrecord Then
            recButton.Text = "Record"
            rdwavButton.Visible = False
            recButton.Visible = True
        End If


    End Sub

    ''' <summary>
    ''' Stop path shared by the Stop button, end of file, read errors and lost input. Both timers
    ''' stop first so no tick runs while recording, the wav reader, capture and playback are shut
    ''' down; read and live buttons are then re-enabled.
    ''' </summary>
    Private Sub dosbutton()

        Timer1.Stop()
        Timer2.Stop()

        ResLabel.Visible = False
        dores = False
        drwfrq = 0
        pctlabel.Text = ""

        If recordingaudio Then
            stoprecord()
        Else
            recButton.Visible = False
            rdwavButton.Visible = True
        End If
        rdwavButton.Enabled = False

        If shrect Then System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        shrect = False
        GainLabel.ForeColor = Me.ForeColor

        If Not IsNothing(wr) Then
            wr.close()
            wr = Nothing
        End If

        If online Then AudioIo.end_capture()
        AudioIo.stop_play()
        online = False
        rdwavButton.Enabled = True

        If Not wavonly Then rdLineButton.Enabled = True
        filter.clear()

    End Sub

    Private Sub ButtonStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StopButton.Click

        dosbutton()

    End Sub

    ''' <summary>
    ''' Runs once per block from either source. It first applies a zoom, reset or speed change. It
    ''' then decodes whatever block is ready into the small waterfall, audio out and the spectrum
    ''' queue, and finally renders when enough spectra are queued.
    ''' </summary>
    Public Sub ProcessBlock()

        Dim ix As Integer
        Dim centrefreq As Single
        Dim pct1 As Single

        ' The centre frequency uses the old binsz, because inits changes it; stbin is then
        ' recomputed so the centre stays put. With stbin 100 and binsz 10 the centre is 2500; if
        ' binsz becomes 5, stbin becomes 500 - 150 = 350, then is clamped.
        If (sother.ZoomLevel <> zmvalue) Or dores Then
            centrefreq = ((SpectrumAnalyzer.stbin + 150) * sother.binsz)
            sother.ZoomLevel = zmvalue
            sother.Speed = SpdTrackBar.Value

            domaclr = True
            dores = False
            sother.inits(False)

            dlyLAB.Text = (sother.dtim).ToString & "mS"
            SpectrumAnalyzer.stbin = (centrefreq / sother.binsz) - 150.0!
            If SpectrumAnalyzer.stbin < sother.binlo Then SpectrumAnalyzer.stbin = sother.binlo
            If SpectrumAnalyzer.stbin > (sother.binhi - 300) Then SpectrumAnalyzer.stbin = sother.binhi - 300
            drwfrq = 10
        Else
            ' A speed change alone keeps zoom and centre but resets the timing and clears the
            ' averages, whose depth depends on speed.
            If sother.Speed <> SpdTrackBar.Value Then
                sother.Speed = SpdTrackBar.Value
                sother.setstim()
                spdLabel.Text = CType((sother.Speed * 12.5), String) & "mS"
                domaclr = True
            End If
        End If

        ' Static so the 1024-value buffer is reused across blocks.
        Static tbuff(1023) As Single
        Dim ct0 As Single
        Dim ct As Single

        If showfreq > 0 Then showfreq = showfreq - 1
        ' A result above zero means a decoded block is ready; otherwise only the render check
        ' below runs.
        ix = filter.DecodeBlock()
        If ix > 0 Then
            filter.DecodeSecondary(tbuff)
            SpectrumAnalyzer.docp(tbuff)
            dispcp()

            If mutestat < 3 Then AudioIo.addtobuf(filter.OutputBytes)
            SpectrumAnalyzer.addtobuf(filter.OutputFloats)

            ' pcix cycles 0 to 15, so the CPU label updates on every 16th decoded block.
            pcix = pcix + 1
            pcix = pcix And 15


            If pctlabel.Visible And pcix = 0 Then
                Dim newCpuTime As TimeSpan = Process.GetCurrentProcess.TotalProcessorTime - start ' New CPU time

                ' CPU seconds since the last sample over cores times wall seconds gives the share
                ' of the whole machine: 0.2 s over 1 s on 4 cores is 0.05, shown as "cpu 5%".
                ' Shares under 1% blank the label. The NaN test skips the update when the quotient
                ' is NaN.
                ct0 = CSng(((newCpuTime - oldcputime).TotalSeconds / (Environment.ProcessorCount * (DateTime.UtcNow - lastmonitortime).TotalSeconds)))
                lastmonitortime = DateTime.UtcNow
                ct = CSng(((newCpuTime.TotalSeconds / (Environment.ProcessorCount * (DateTime.UtcNow - starttime).TotalSeconds))))

                oldcputime = newCpuTime


                If Not Single.IsNaN(ct0) Then
                    ulabel = CType(Int(ct * 100), String) & "%"
                    pct1 = 100 * ct0
                    If pct1 < 1 Then
                        pctlabel.Text = ""
                    Else
                        pctlabel.Text = "cpu " & CType(Int(pct1), String) & "%"
                    End If
                End If
            End If
        End If

        Dim i As Integer
        Dim Count As Integer

        Count = SpectrumAnalyzer.magr.Count()
        ' Rendering waits until more spectra are queued than (33 - speed) / 2, rounded to an
        ' Integer; at speed 7 that is 13, so work is batched.
        i = (33 - SpdTrackBar.Value) / 2.0
        If Count > i Then
            RenderSpectrum()
        End If
        If dospec And Me.Visible Then
            PictureBox2.Invalidate()
        End If

    End Sub


    ''' <summary>
    ''' Keeps playback fed: blocks are read while fewer than 5 are queued for play. -1 or an error
    ''' code stops everything. 0 returns until the next tick.
    ''' </summary>
    Public Sub ProcessFileBuffers()
        Dim a As Integer

        While AudioIo.play_cnt < 5

            a = wr.ReadSample()
            If a = -1 Or wr._errorCode > 0 Then
                Timer1.Stop()
                dosbutton()
                Exit While
            End If
            If a = 0 Then Exit Sub
            ' overrange is a countdown: the gain label stays red while it is above 1 and goes back to
            ' the form colour on the last count.
            If Me.wr.overrange > 0 Then
                If wr.overrange = 1 Then
                    GainLabel.ForeColor = Me.ForeColor
                Else
                    GainLabel.ForeColor = System.Drawing.Color.Red
                End If

                wr.overrange -= 1
            End If

            filter.addtobuf(wr.ibuff)


            ProcessBlock()

        End While
    End Sub

    Public Sub ProcessLiveBuffers()
        Dim cnt As Integer
        cnt = AudioIo.readbuf(mbuf, bybuf)
        ' Only a full 4096-sample read is processed; a short read just counts towards nocap.
        If cnt <> 4096 Then
            nocap = nocap + 1
            Exit Sub
        End If
        nocap = 0


        If Me.recordingaudio Then
            ' Recording stops once files.stat exceeds 1024; otherwise the raw bytes are written.
            If files.stat > 1024 Then
                Me.stoprecord()
                Me.rdwavButton.Enabled = False
            Else
                files.dowrite(bybuf)

                ' The record button alternates colour every 6 blocks while recording.
                recflsh = recflsh + 1
                If recflsh > 5 Then
                    If recButton.BackColor = System.Drawing.Color.Plum Then
                        recButton.BackColor = System.Drawing.Color.FromName("Control")
                    Else
                        recButton.BackColor = System.Drawing.Color.Plum
                    End If
                    recflsh = 0
                End If
            End If
        End If

        If AudioIo.overrange > 0 Then
            If AudioIo.overrange = 1 Then
                GainLabel.ForeColor = Me.ForeColor
            Else
                GainLabel.ForeColor = System.Drawing.Color.Red
            End If
            AudioIo.overrange = AudioIo.overrange - 1
        End If

        filter.addtobuf(mbuf)

        ProcessBlock()

    End Sub

    ''' <summary>
    ''' Only one source timer may run, so each tick stops the other.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick

        ProcessFileBuffers()
        If Timer2.Enabled Then Timer2.Stop()

    End Sub
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer2.Tick

        If wavonly Then
            Timer2.Stop()
        Else
            ProcessLiveBuffers()
            ' More than 50 ticks in a row without a full buffer is treated as lost input.
            If nocap > 50 Then
                nocap = 0
                Timer2.Stop()
                dosbutton()
                Form5.elog("No input Audio" & vbCrLf)
            End If
        End If

        If Timer1.Enabled Then Timer1.Stop()

    End Sub

    Public Sub showmsg()

        Dim x As MsgBoxResult
        x = MsgBox(msg, MsgBoxStyle.Critical, title)


    End Sub

    ''' <summary>
    ''' Needs a 256-high, 16-wide image. Column 8 is read from the bottom row up, so pal(0) is the
    ''' bottom pixel, and each entry's alpha equals its index. A wrong size or any load error
    ''' returns False, and the bitmap is disposed either way.
    ''' </summary>
    Public Function getpal(ByVal fi As System.IO.FileInfo) As Boolean
        Dim pf As Bitmap
        Dim i As Integer
        Dim colr As Color

        getpal = False
        Try
            pf = New Bitmap(fi.Name)
            If pf.Height <> 256 Or pf.Width <> 16 Then
                Form5.elog(fi.Name & " should be 256h x 16w" & vbCrLf)
                Exit Try
            End If
            For i = 0 To 255

                colr = pf.GetPixel(8, 255 - i)
                pal(i) = Color.FromArgb(i, colr)

            Next i
            getpal = True
        Catch ex As Exception
            getpal = False
        Finally
            If pf IsNot Nothing Then pf.Dispose()
        End Try



    End Function

    ''' <summary>
    ''' Only a 64 by 64 or 32 by 32 "sl.bmp" becomes the form icon; any other size or a load error
    ''' leaves the icon as it was.
    ''' </summary>
    Public Sub createicon()
        Dim pf As Bitmap
        Dim Hicon As IntPtr
        Dim myIcon As Icon

        estr = estr & "icon" & vbCrLf

        Try
            pf = New Bitmap("sl.bmp")
            If pf.Height = 64 And pf.Width = 64 Then
                Hicon = pf.GetHicon()

            ElseIf pf.Height = 32 And pf.Width = 32 Then
                Hicon = pf.GetHicon()

            Else
                Exit Try
            End If

            myIcon = Icon.FromHandle(Hicon)
            Me.Icon = myIcon
        Catch ex As Exception
            estr = estr & "No icon" & vbCrLf
        Finally
            If pf IsNot Nothing Then pf.Dispose()
        End Try


    End Sub
    ''' <summary>
    ''' wtypes is reduced by 10 per level, and each level that stays positive reveals more menu
    ''' items. With 25 the values go 15, 5, -5, so ShowTime, Inverse and Nlimit show and the FFT
    ''' window item does not. wtypes is left reduced.
    ''' </summary>
    Private Sub initialise_windowtypes(ByVal currentwindow As Integer)
        Dim estr As String
        estr = "initialise wintypes "
        wtypes = wtypes - 10
        If wtypes > 0 Then

            ShowTimeMenuItem.Visible = True
            wtypes = wtypes - 10
            If wtypes > 0 Then

                InverseMenuItem.Visible = True
                Nlimit.Visible = True

                wtypes = wtypes - 10
                If wtypes > 0 Then

                    FFTWindowMenuItem.Visible = True
                    FFTWindowMenuItem.Checked = True
                    SpectrumAnalyzer.wintype = 3
                    wtypes = wtypes - 10
                    If wtypes > 0 Then

                        NotchMenuItem.Visible = True
                        Peakn.Visible = True
                        wtypes = wtypes - 10
                        If wtypes > 0 Then
                            If wtypes = 1 Then
                                Form5.elog("No errors" & vbCrLf)
                            End If
                            Average.Visible = True
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws one horizontal bar per bin. Length is spec_mar / (8 * mamax), the bin's average level
    ''' times 32: with mamax 20 and spec_mar 2400 the bar is 15 pixels. Bars of 32 or more are drawn
    ''' to 29 with a yellow tip at 30 to 32.
    ''' </summary>
    Private Sub pictureBox2Paint(ByVal sender As Object, ByVal eg As System.Windows.Forms.PaintEventArgs)

        Dim x As Single
        Dim l As Integer
        Dim yf As Boolean

        If Not Me.WindowState = FormWindowState.Normal Or Not Me.Visible Then Exit Sub

        ' Skipped when stopped, but dospec is still cleared.
        If Not (Timer1.Enabled Or Timer2.Enabled) Then
            dospec = False
            Exit Sub
        End If


        If Me.hidespec Then Exit Sub

        yf = upsidedown

        Dim g As Graphics = eg.Graphics

        g.Clear(Color.Black)
        If LightBlue.Checked Then
            p.Color = Color.FromArgb(0, 200, 200)

        ElseIf BlueWhiteItem.Checked Then
            p.Color = Color.FromArgb(0, 0, 150)

        ElseIf MultiItem.Checked Then
            p.Color = pal(240)

        ElseIf SelColourItem.Checked Then
            p.Color = Color.FromArgb(240, selcolor)

        Else
            p.Color = Color.FromArgb(150, 150, 150)

        End If

        For l = 0 To 299
            Dim ix As Integer
            Dim s As Integer
            Dim y As Integer

            x = spec_mar(l) / (8.0! * mamax)
            ix = x

            If ix >= 1 Then
                If yf Then
                    y = l

                Else
                    y = 300 - l

                End If

                s = 0
                ' A notched bin gets a short mark at the left edge, and its bar starts at x 2.
                If SpectrumAnalyzer.anotch(l) And NotchMenuItem.Checked Then
                    s = 2


                    g.DrawLine(Pens.LightGoldenrodYellow, 0, y, 2, y)
                End If

                If ix >= 32 Then
                    g.DrawLine(p, s, y, 29, y)
                    g.DrawLine(pl, 30, y, 32, y)
                Else
                    If ix > s Then g.DrawLine(p, s, y, ix, y)
                End If
            End If
        Next

        ' dbase / 4, truncated, puts the fixed threshold dbase / 128 on the bar scale of 32 per
        ' unit: dbase 16 gives x 4.
        If Me.shbase And Not Me.ABL And dbase > 0 And Not Peakn.Checked Then
            g.DrawLine(Pens.LightGoldenrodYellow, dbase >> 2, 0, dbase >> 2, 299)
        End If

        If ABL Then

            Dim la1 As Integer

            ' wbase * 256 >> 3 is wbase * 32 on the bar scale: 0.5 gives 16, capped at 31. The
            ' marker is solid across the marked band and dotted elsewhere.
            la1 = Int(wbase * 256) >> 3
            If la1 > 31 Then la1 = 31

            pabl.Width = 1
            pabl.DashStyle = DashStyle.Dot
            g.DrawLine(pabl, la1, 0, la1, mtop)
            g.DrawLine(pabl, la1, mtop + 150, la1, 300)

            pabl.Width = 2
            pabl.DashStyle = DashStyle.Solid
            g.DrawLine(pabl, la1, mtop, la1, mtop + 150)
        End If

        dospec = False

    End Sub

    ''' <summary>
    ''' The depth index is Speed / 8 converted to an Integer with rounding, so speed 8 picks 20 and
    ''' speed 16 picks 15. 24381 is 301 times 81, the whole mas array.
    ''' </summary>
    Public Sub clrmas()
        Dim i As Integer
        mamax = mamaxs(sother.Speed / 8)

        Array.Clear(mas, 0, 24381)
        Array.Clear(spec_mar, 0, 300)
        Array.Clear(notchcnt, 0, 300)
        Array.Clear(SpectrumAnalyzer.anotch, 0, 300)

        For i = 0 To 299
            minvalue(i) = 0
            pkar(i) = False
        Next
        domaclr = False

    End Sub
    Public Sub makpal()
        Dim i As Integer

        For i = 0 To 255
            pal(i) = Color.FromArgb(pali(i))
        Next

    End Sub

    ''' <summary>
    ''' Drains every queued spectrum; each becomes one column. Per bin it updates the rolling sum,
    ''' notch counters, floor and peak trackers and the background level. It then smooths over the
    ''' last three spectra, applies the peak or averaging mode and threshold, and maps the level to
    ''' a colour at _columnX. A timestamp may be added after the loop.
    ''' </summary>
    Public Sub RenderSpectrum()
        Static ai As Single
        Static ak As Single
        Static am As Single
        Static ap As Single
        Dim dbase1 As Single
        Dim i As Integer
        Dim za As Boolean
        Dim j As Integer
        Dim x As Single
        Dim k As Single
        Dim y As Single
        Dim y1 As Single
        Dim w As Single
        Dim j1 As Single
        Dim d As Single
        Dim sec As Integer
        Dim dttm As Date
        Dim tickstr As TimeSpan
        Dim g As Graphics
        Dim newcentre As Integer
        Dim sf As StringFormat
        Dim tickstr3 As String
        Dim pix() As Integer
        Dim cin As Integer
        Dim colr As Color

        ' Stale sums are cleared, and ai is reset so notch detection starts from zero.
        If domaclr Then
            clrmas()
            ai = 0.0!
        End If

        cin = SpectrumAnalyzer.magr.Count()

        za = upsidedown

        ' wbase is smoothed Speed / 4 + 1 times per column, so slower speeds make it move faster
        ' per column.
        sec = sother.Speed / 4
        dbase1 = dbase / 32.0!
        ' Smoothing factor for the floor, peak and background trackers, capped at 0.99: abase 10
        ' gives 0.578.
        y = 0.5! + (abase / 128.0!)
        If y > 0.99 Then y = 0.99!
        ReDim pix(300)

        For x = 1 To cin

            ' The slot about to be overwritten holds the value from mamax columns ago.
            ix = ix + 1
            If ix >= mamax Then ix = 0

            Dim bbuff() As Single
            Dim c0 As Single
            bbuff = SpectrumAnalyzer.magr.Dequeue
            d = 10.0!

            k = 0.0!
            c0 = 0
            For i = 0 To 299
                'this is no longer output signal from RDFT filter- it's FFT
                y1 = bbuff(i)

                ' Removing the old value and adding the new keeps spec_mar as the sum of the last
                ' mamax levels, each times 256.
                j = mas(i, ix)
                spec_mar(i) -= j
                If spec_mar(i) < 0 Then spec_mar(i) = 0

                j1 = y1 * 256

                j = Int(j1)


                mas(i, ix) = j
                spec_mar(i) += j

                ' Hysteresis: in the band, a bin stronger than 0.8 * ai counts up by 1, capped at
                ' 3 * mamax, and is flagged at 2 * mamax. A bin under 0.5 * ai counts down by 2
                ' and is unflagged below mamax. With mamax 10 that needs 20 strong columns to
                ' flag.
                If i > dstbin And i < (dstbin + 150) Then
                    If y1 > (ai * 0.8!) Then
                        If notchcnt(i) < 3 * mamax Then
                            notchcnt(i) += 1
                            If notchcnt(i) >= (mamax << 1) Then
                                SpectrumAnalyzer.anotch(i) = True
                            End If
                        End If
                    ElseIf y1 < ai * 0.5! Then
                        If notchcnt(i) >= 2 Then
                            notchcnt(i) -= 2
                            If notchcnt(i) < mamax Then SpectrumAnalyzer.anotch(i) = False
                        End If
                    End If

                    ' Only unflagged band bins set the largest rolling sum c0 and the peak k and
                    ' floor d of this spectrum.
                    If Not SpectrumAnalyzer.anotch(i) Then
                        If spec_mar(i) > c0 Then c0 = spec_mar(i)
                        If y1 > k Then k = y1
                        If y1 < d Then d = y1
                    End If
                End If
            Next
            ' ai becomes the largest band average and is the reference for the next column. If
            ' every band bin is flagged, c0 stays 0 and so does ai.
            ai = (c0 / mamax) / 256

            If k > 1 Then k = 1.0!
            ' ak follows the floor d and am the peak k. When the floor rises the smoothing step is
            ' applied twice, so ak climbs faster.
            ak = ak * y + d * (1 - y)

            If d > ap Then
                ak = ak * y + d * (1 - y)
            End If
            ap = d

            am = (am * y + k * (1 - y))

            ' The level bar is redrawn at ring positions 0 and mamax / 2, twice per averaging
            ' cycle.
            If ix = 0 Or ix = (mamax >> 1) Then dospec = True
            ' The target background is the floor plus a quarter of the floor-to-peak spread, or an
            ' eighth when expand is set.
            If SpectrumAnalyzer.expand Then
                w = ak + (Math.Abs(am - ak) / 8.0!)

            Else
                w = ak + (Math.Abs(am - ak) / 4.0!)
            End If

            For i = 0 To sec
                wbase = (wbase * y + (1 - y) * w)

            Next

            ' lref is a 32-row ring of raw spectra per bin. With ixl at 5: ix3 = 6 is the new row,
            ' ixn = 5 the previous one, ixc = 4, ij = 8 (30 rows back) and il = 18 (20 rows back).
            Static hl(305) As Single

            Static lref(31, 305) As Single

            Static ixl As Integer
            Static ixn As Integer

            ixn = ixl
            ixl = ixl + 1
            Static ixc As Integer  'avvge
            Static ij As Integer  'peak det
            Static il As Integer  'peak det start
            Static ix3 As Integer

            ix3 = ixl

            ij = ix3 - 30
            If ij < 0 Then ij += 32
            il = ix3 - 20
            If il < 0 Then il += 32
            ixc = ixn - 1

            If ixc < 0 Then ixc += 32

            ixl = ixl And 31
            ixc = ixc And 31
            ixn = ixn And 31
            ix3 = ix3 And 31
            ij = ij And 31
            il = il And 31


            For i = 0 To 299

                y1 = bbuff(i)

                lref(ix3, i) = y1

                Dim y0 As Single
                ' y0 sums the three latest rows. The ixc row is then replaced by their mean, so
                ' Av1 reads bin i-1 already smoothed in this pass but bin i+1 not yet.
                y0 = lref(ixc, i) + lref(ixn, i) + lref(ix3, i)
                lref(ixc, i) = y0 / 3.0!

                ' Peak mode: a bin turns on when the 3-row mean beats 0.75 + dbase/32 times its
                ' floor by over 0.02, and turns off only when below it. It then shows the mean
                ' minus 0.8 times the floor.
                If Peakn.Checked Then

                    y0 = y0 / 3.0!
                    k = 0.75 + dbase / 32.0!
                    Dim mindiff As Single
                    mindiff = y0 - (k * (minvalue(i)))
                    If mindiff > 0.02 Then
                        pkar(i) = True

                    ElseIf mindiff < 0 Then
                        pkar(i) = False
                    End If

                    If pkar(i) Then

                        y1 = y0 - (0.8 * minvalue(i))
                    Else
                        y1 = 0
                    End If

                    ' The floor moves 5% toward y0 only when y0 is below the lower of the two
                    ' older rows, so it follows quiet periods and ignores bursts.
                    If lref(ij, i) < lref(il, i) Then
                        If y0 < lref(ij, i) Then
                            minvalue(i) = 0.95 * minvalue(i) + 0.05 * y0
                        End If
                    ElseIf lref(il, i) < lref(ij, i) Then

                        If y0 < lref(il, i) Then
                            minvalue(i) = 0.95 * minvalue(i) + 0.05 * y0
                        End If
                    End If


                ElseIf Av1.Checked Then
                    ' Five-point average: three rows at this bin plus the two neighbours; edge
                    ' bins use the 3-row mean.
                    If i > 0 And i < 299 Then
                        y1 = lref(ixc, i - 1) + lref(ixc, i + 1)
                        y1 = y1 + y0
                        y1 = y1 / 5.0!
                    Else
                        y1 = y0 / 3.0!
                    End If

                End If

                If y1 < 0 Then y1 = 0

                ' Av2 adds an exponential average per bin, 40% new.
                If Av2.Checked Then
                    j1 = hl(i)
                    hl(i) = (j1 * 0.6 + 0.4 * y1)
                    y1 = hl(i)
                End If

                ' Subtracting and adding back zeroes only values under the threshold. With dbase
                ' 16 the threshold is 0.125: 0.1 goes dark, 0.2 stays 0.2.
                If Not Peakn.Checked Then
                    If ABL Then
                        y1 = y1 - wbase
                        If y1 >= 0 Then y1 = y1 + wbase
                    Else
                        y1 = y1 - (dbase / 128.0)
                        If y1 >= 0 Then y1 = y1 + (dbase / 128.0)
                    End If
                End If

                ' Levels are scaled by 320, so 0.5 gives 160. A result of 254 or more becomes 255
                ' only when the bin's rolling sum is above a quarter of c0, otherwise 254.
                If y1 <= 0 Or (NotchMenuItem.Checked And SpectrumAnalyzer.anotch(i)) Then
                    j = 0

                Else
                    If filter.NonLinear Then y1 = y1 * 1.2

                    j = (y1 * 320)

                    If j >= 254 Then
                        If spec_mar(i) > (c0 * 0.25!) Then
                            j = 255

                        Else
                            j = 254
                        End If
                    End If

                End If


                pix(i) = j

            Next

            For i = 0 To 299


                j = pix(i)

                If inverse Then j = 255 - j

                ' Values below 2 go fully dark; alpha is capped at 240 while the colour tables are
                ' indexed with the full 0 to 255 value.
                If j < 2 Then
                    j = 0

                ElseIf j > 255 Then
                    j = 255

                End If

                Dim cin2 As Integer
                cin2 = j
                If cin2 > 240 Then cin2 = 240

                If LightBlue.Checked Then

                    colr = Color.FromArgb(cin2, 0, 250, 250)

                ElseIf BlueWhiteItem.Checked Then

                    colr = Color.FromArgb(bluewhite(j))
                    colr = Color.FromArgb(cin2, colr)

                ElseIf MultiItem.Checked Then

                    colr = pal(j)


                ElseIf SelColourItem.Checked Then

                    colr = Color.FromArgb(cin2, selcolor)

                Else
                    colr = Color.FromArgb(cin2, cin2, cin2)

                End If

                ' upsidedown puts bin 0 on the top row instead of the bottom.
                If za Then
                    y1 = i

                Else
                    y1 = 299 - i
                End If

                _spectrumBitmap.SetPixel(_columnX, y1, colr)

            Next


            ' _columnX wraps from 599 to 0, so after each column it points at the oldest one.
            _columnX = _columnX + 1
            If _columnX > 599 Then _columnX = 0

        Next

        If loopscroll And showtime Then
            dttm = Date.UtcNow

            tickstr = dttm.TimeOfDay

            sec = dttm.Second
            ' A timestamp is drawn once in each second whose value is a multiple of 5. It is drawn
            ' vertically 20 columns behind the write position, and again 600 columns on when that
            ' position is below zero, so it survives the wrap.
            If lastsec <> sec Then

                If (sec Mod 5) = 0 Then
                    tickstr3 = Mid(tickstr.ToString, 1, 8)
                    sf = New StringFormat
                    sf.FormatFlags = StringFormatFlags.DirectionVertical

                    g = Graphics.FromImage(_spectrumBitmap)
                    newcentre = _columnX - 20

                    If _tickerShown And Form4.Visible Then
                        If online Then
                            Form4.Text = "SlTextTicker " & dttm.ToShortDateString & " " & tickstr3
                        Else
                            Form4.Text = "SlTextTicker " & dttm.ToShortDateString & " " & tickstr3 & "  " & wr.sname
                        End If
                    End If

                    If Me.inverse Then
                        g.DrawString(tickstr3, Font, Brushes.Black, newcentre, 250.0!, sf)
                        If newcentre < 0 Then
                            g.DrawString(tickstr3, Font, Brushes.Black, newcentre + 600, 250.0!, sf)
                        End If

                    Else
                        g.DrawString(tickstr3, Font, Brushes.LightYellow, newcentre, 250.0!, sf)
                        If newcentre < 0 Then
                            g.DrawString(tickstr3, Font, Brushes.LightYellow, newcentre + 600, 250.0!, sf)
                        End If
                    End If
                    g.Dispose()
                    sf.Dispose()

                    lastsec = sec
                End If
            End If
        Else
            If _tickerShown And Form4.Visible Then
                If online Then
                    Form4.Text = "SlTextTicker"
                Else
                    Form4.Text = "SlTextTicker   " & wr.sname
                End If
            End If
        End If

        If Me.Visible Then
            Me.PictureBox1.Invalidate()
        End If
        If Form4.Visible And TickerMenuItem.Checked Then Form4.PictureBox1.Invalidate()


    End Sub


    ''' <summary>
    ''' Scroll mode draws the ring in two slices, oldest column at the left, like pictureBox3Paint.
    ''' Otherwise the bitmap is drawn as stored, and new columns overwrite in place.
    ''' </summary>
    Private Sub pictureBox1Paint(ByVal sender As Object, ByVal eg As System.Windows.Forms.PaintEventArgs)

        If Not Me.WindowState = FormWindowState.Normal Or Not Me.Visible Then Exit Sub

        Dim g As Graphics = eg.Graphics

        Dim r As Rectangle

        Dim dx As Single
        Dim dr As Single

        If Not Me.loopscroll Then
            dx = 0.0!
            dr = 0.0!
            r.X = 0
            r.Y = 0
            r.Width = 600
            r.Height = 301
            g.DrawImageUnscaled(_spectrumBitmap, r)
        Else
            dx = 0.0!
            dr = 0.0!
            r.X = Me._columnX
            r.Y = 0
            r.Width = 600 - Me._columnX
            r.Height = 301
            If r.Width > 0 Then
                g.DrawImage(_spectrumBitmap, dx, dr, r, GraphicsUnit.Pixel)
            End If

            dx = 600 - Me._columnX
            dr = 0

            r.X = 0
            r.Y = 0
            r.Width = Me._columnX
            r.Height = 301
            If r.Width > 0 Then
                g.DrawImage(_spectrumBitmap, dx, dr, r, GraphicsUnit.Pixel)
            End If

        End If

        If Me.showfreq > 0 Then
            Dim binsize As Single
            Dim t1 As String
            Dim t2 As String
            Dim fr1 As Single
            Dim fr2 As Single

            binsize = sother.binsz
            If Not mysetis44 Then binsize = 5.86

            ' Labels give the frequencies at the top and bottom rows, 299 bins apart: with stbin
            ' 100 and bin width 10 they are 1000 and 3990, swapped by upsidedown.
            If Me.upsidedown Then
                fr1 = SpectrumAnalyzer.stbin * binsize
                fr2 = (SpectrumAnalyzer.stbin + 299) * binsize

            Else
                fr2 = SpectrumAnalyzer.stbin * binsize
                fr1 = (SpectrumAnalyzer.stbin + 299) * binsize

            End If
            t2 = CType(Int(fr2), String)
            t1 = CType(Int(fr1), String)


            If Me.inverse Then
                g.DrawString(t1, Me.Font, Brushes.Black, 565.0!, 5.0!)
                g.DrawString(t2, Me.Font, Brushes.Black, 565.0!, 280.0!)

            Else
                g.DrawString(t1, Me.Font, Brushes.White, 565.0!, 5.0!)
                g.DrawString(t2, Me.Font, Brushes.White, 565.0!, 280.0!)

            End If
        End If

        ' During a band drag, lines mark the band from mtop to mtop + 150.
        If shrect Then
            If inverse Then
                g.DrawLine(Pens.Black, 0, mtop, 600, mtop)
                g.DrawLine(Pens.Black, 0, mtop + 150, 600, mtop + 150)

            Else
                g.DrawLine(Pens.AntiqueWhite, 0, mtop, 600, mtop)
                g.DrawLine(Pens.AntiqueWhite, 0, mtop + 150, 600, mtop + 150)

            End If

        End If

    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        AudioIo.endplay = 1


        ' Runs once: init moves to 2, the stop path runs, queued messages are handled, settings
        ' are saved, and paint handlers are removed before the pens they use are disposed.
        If init = 1 Then
            init += 1

            StopButton.PerformClick()

            System.Windows.Forms.Application.DoEvents()
            My.Settings.pcolor = Me.selcolor
            My.Settings.stell += 1
            My.Settings.Is44kHz = True
            My.Settings.Save()
            RemoveHandler PictureBox1.Paint, AddressOf Me.pictureBox1Paint

            RemoveHandler PictureBox2.Paint, AddressOf Me.pictureBox2Paint
            RemoveHandler PictureBox3.Paint, AddressOf Me.pictureBox3Paint

            pabl.Dispose()
            p.Dispose()

        End If


    End Sub


    Private Sub TrackBar1_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles TrackBar1.MouseEnter

        If Not ABL Then
            shbase = True

        End If
    End Sub

    Private Sub TrackBar1_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles TrackBar1.MouseLeave

        shbase = False

    End Sub
    ''' <summary>
    ''' The slider writes to abase in ABL mode and to dbase otherwise; ablstate loads the matching
    ''' value into it.
    ''' </summary>
    Private Sub TrackBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TrackBar1.ValueChanged
        If ABL Then
            abase = TrackBar1.Value

            shbase = False
        Else
            dbase = TrackBar1.Value
        End If

    End Sub
    Private Sub TrackBar2_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TrackBar2.ValueChanged, AttCB.Click
        Dim a As Single
        ' Gain is 1/(5a) with attenuation, else 15/(3a) = 5/a, where a = 21 - slider: a slider
        ' value of 11 gives 0.02 or 0.5.
        a = (21 - TrackBar2.Value)

        If AttCB.Checked Then
            a = 1.0! / (5.0! * a)
        Else

            a = 15.0! / (3.0! * a)
        End If

        filter.dgain = a


    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim tfi As System.IO.FileInfo

            tfi = New IO.FileInfo("winmm.net.dll")

            ' A missing winmm.net.dll is thrown to the catch, which shows the error and exits.
            If Not tfi.Exists Then Throw New Exception
            My.Settings.Is44kHz = True

            wtypes = My.Settings.Settings

            mWod = My.Settings.WaveOutDevice
            mWid = My.Settings.WaveInDevice
            selcolor = My.Settings.pcolor
            ABL_level = My.Settings.stell

        Catch ex As Exception
            title = "Missing files"
            msg = "Can't continue..."
            Me.showmsg()
            System.Windows.Forms.Application.Exit()
        End Try


    End Sub

    ''' <summary>
    ''' One-time start, from Form1_Shown: paint handlers, palette, menus from the saved settings, zoom
    ''' and speed, sound devices, then Timer0 for the startup step that checks them.
    ''' </summary>
    Private Sub doinit()
        ' init goes to 1 first; the speed bar, reset label, waterfall click and FormClosing all
        ' check it.
        init = 1
        AddHandler PictureBox1.Paint, AddressOf Me.pictureBox1Paint
        AddHandler PictureBox2.Paint, AddressOf Me.pictureBox2Paint
        AddHandler PictureBox3.Paint, AddressOf Me.pictureBox3Paint
        makpal()
        createicon()
        initialise_windowtypes(wtypes)
        Select Case My.Settings.Column
            Case 1 : LightBlue.Checked = True
            Case 2 : BlueWhiteItem.Checked = True
            Case 3 : MultiItem.Checked = True
            Case 4 : SelColourItem.Checked = True
            Case Else : GrayItem.Checked = True
        End Select
        ablstate()
        clrmas()
        ssetinit()
        allowrecord = True
        starttime = DateTime.UtcNow
        lastmonitortime = starttime
        AudioIo.startsound()
        Timer0.Start()
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If init = 0 Then

            doinit()
            If My.Settings.above Then
                Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.AboveNormal
            End If

            ' ishash stays empty when the checksum of the running executable cannot be read.
            If Not CrcChecker.rcrc(My.Application.Info.AssemblyName & ".exe", ishash) Then ishash = ""

        End If

    End Sub


    Private Sub Timer0_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer0.Tick

        Dim err As UInt16

        ' One-shot: runs once after doinit.
        Timer0.Stop()

        filter.clear()

        Try
            start = Process.GetCurrentProcess().TotalProcessorTime
        Catch ex As Exception
            pctlabel.Visible = False
        End Try


        err = AudioIo.geterr()

        ' Bit 1 of the sound error is fatal: the sound settings dialog opens, then the program
        ' restarts or closes. Bit 2 leaves file reading only, with recording disabled.
        If (err And 1) Then
            Dim r As MsgBoxResult

            Me.msg = "Can't initialise sound" & vbCrLf & "Change to new settings"
            title = "Exit"
            showmsg()

            Dim d As DialogResult

            d = Form2.ShowDialog()
            If d = Windows.Forms.DialogResult.Cancel Then

                Me.Close()

            Else
                r = MsgBox("Restart program now?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Exit: Soundcard settings")

                If r = MsgBoxResult.Ok Then

                    System.Windows.Forms.Application.Restart()

                Else
                    Me.Close()

                End If


            End If

            Exit Sub

        End If

        If (err And 2) Then
            Form5.elog("Can't initialise sound" & vbCrLf)
            wavonly = True
            allowrecord = False

            Dim uu As MsgBoxResult
            If mysetis44 Then
                uu = MsgBox(".wav (44100m16) only", MsgBoxStyle.Critical, "Can't initialise soundcard")
            Else
                uu = MsgBox(".wav (48000m16) only", MsgBoxStyle.Critical, "Can't initialise soundcard")
            End If
        Else

            rdLineButton.Enabled = True

        End If



        estr += "se " & err.ToString & vbCrLf

        rdwavButton.Enabled = True
        StopButton.Enabled = True

    End Sub

    ''' <summary>
    ''' Clicking the right half counts up and the left half counts down, and values outside 0..1
    ''' wrap, so either half toggles: from 1, right gives 2, which becomes 0 ("Audio"). Volume is
    ''' set to 1 in the "Mute" state and 0 in the "Audio" state.
    ''' </summary>
    Private Sub MuteLabel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MuteLabel.MouseClick

        Dim x As Single
        Dim nx As Integer
        Dim hf As Integer
        x = 0.0!

        nx = e.X

        If nx > MuteLabel.Width Then Exit Sub

        hf = MuteLabel.Size.Width >> 1

        If nx > hf Then
            mutestat += 1
        Else
            mutestat -= 1
        End If

        If mutestat < 0 Then mutestat = 1
        If mutestat > 1 Then mutestat = 0
        If mutestat = 1 Then
            x = 1.0!
            MuteLabel.Text = "Mute"
            filter.extrafilt = True

        Else
            mutestat = 0
            x = 0.0!
            MuteLabel.Text = "Audio"

        End If

        AudioIo.setvol(x)

    End Sub


    Private Sub SoundcardToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SoundcardToolStripMenuItem.Click
        Dim dlij As New Form2
        dlij.ShowDialog()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutToolStripMenuItem.Click
        Dim dlij As New Form3
        dlij.ShowDialog()

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ScrollMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ScrollMenuItem1.Click

        ' Many menu actions bump Settings. It is saved at close and read into wtypes by
        ' Form1_Load, where initialise_windowtypes uses it.
        My.Settings.Settings += 1
        loopscroll = ScrollMenuItem1.Checked
    End Sub

    ''' <summary>
    ''' Syncs the menu checks with the fields. The time item is usable only in scroll mode, and peak
    ''' mode is locked off while ABL is checked.
    ''' </summary>
    Private Sub SettingToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles SettingToolStripMenuItem.DropDownOpening
        ScrollMenuItem1.Checked = loopscroll
        ShowTimeMenuItem.Enabled = loopscroll
        ShowTimeMenuItem.Checked = showtime And loopscroll
        HideToolStripMenuItem1.Checked = hidespec
        If ABLToolStripMenuItem1.Checked Then
            Peakn.Checked = False
            Peakn.Enabled = False
        Else
            Peakn.Enabled = True
        End If
        ColourToolStripMenuItem1.Checked = Not GrayItem.Checked
        InverseMenuItem.Checked = inverse
    End Sub

    Private Sub HideToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HideToolStripMenuItem1.Click
        Dim pt As Point


        My.Settings.Settings += 1
        hidespec = HideToolStripMenuItem1.Checked

        ' Hiding the level bar shifts the waterfall left, from x 36 to 20.
        PictureBox2.Visible = Not hidespec
        pt = New Point
        pt.Y = 3

        If hidespec Then
            pt.X = 20
        Else
            pt.X = 36
        End If
        PictureBox1.Location = pt

    End Sub

    Private Sub InvLabel_Click(sender As Object, e As EventArgs) Handles InvLabel.Click

        ' Flipping orientation shows the frequency labels for the next 10 blocks.
        showfreq = 10
        upsidedown = Not upsidedown

        If upsidedown Then
            InvLabel.Text = "Inv "

        Else
            InvLabel.Text = "Norm"

        End If

    End Sub
    Private Sub InverseMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InverseMenuItem.Click
        My.Settings.Settings += 1


        inverse = InverseMenuItem.Checked


    End Sub

    ''' <summary>
    ''' A press while running starts a band drag. The cursor moves vertically by mtop - e.Y, so it
    ''' sits on the band's top row.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        Dim pt As Point

        If Not (Timer1.Enabled Or Timer2.Enabled) Then
            If shrect Then System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            shrect = False
            Exit Sub
        End If

        Dim px As Point = System.Windows.Forms.Cursor.Position
        pt = System.Windows.Forms.Cursor.Position
        pt = New Point(px.X, pt.Y + mtop - e.Y)
        System.Windows.Forms.Cursor.Position = pt

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.NoMoveVert
        ToolTip1.SetToolTip(PictureBox1, "")
        shrect = True
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.MouseEnter
        PictureBox1.Focus()
        inpb = True
    End Sub

    Private Sub PictureBox1_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.MouseLeave
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        inpb = False
        shrect = False
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

        ' Only rows 6 to 144 move the band, keeping its 150 rows inside the 301-row image.
        If shrect And (e.Y > 5) And (e.Y < 145) Then setmpos(e.Y)
    End Sub
    ''' <summary>
    ''' Converts the band's top row to its first bin. Normal orientation has bin i on row 299 - i,
    ''' so dstbin = 150 - p: p 50 gives dstbin 100, bins 101 to 249.
    ''' </summary>
    Public Sub setmpos(ByVal p As Integer)
        If p < 0 Or p > 150 Then Exit Sub

        mtop = p

        If (upsidedown) Then
            dstbin = p

        Else
            p = p + 150
            p = 300 - p
            dstbin = p

        End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        shrect = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub PictureBox1_MouseWheel1(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        Dim d As Integer
        If inpb Then

            ' Bins moved per wheel step: one notch of 120 with 3 scroll lines moves 3 bins. The
            ' sign flips with orientation, so the picture moves the same way on screen.
            d = (e.Delta * SystemInformation.MouseWheelScrollLines / 120)

            If (upsidedown) Then
                SpectrumAnalyzer.stbin = SpectrumAnalyzer.stbin + d
            Else
                SpectrumAnalyzer.stbin = SpectrumAnalyzer.stbin - d
            End If

            domaclr = True

            If (SpectrumAnalyzer.stbin < sother.binlo) Then SpectrumAnalyzer.stbin = sother.binlo
            If (SpectrumAnalyzer.stbin > (sother.binhi - 300)) Then SpectrumAnalyzer.stbin = (sother.binhi - 300)

            showfreq = 10
            drwfrq = 10

        End If
    End Sub

    Private Sub ShowTimeMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ShowTimeMenuItem.Click
        My.Settings.Settings += 1
        If loopscroll Then
            showtime = ShowTimeMenuItem.Checked
        Else
            showtime = False
        End If
        If _tickerShown And Not showtime Then Form4.Text = "Scribble Ticker"
    End Sub


    ''' <summary>
    ''' Any non-zero window type becomes 3, and the menu check follows it.
    ''' </summary>
    Public Sub UpdateWindowCheckBox()
        Dim no_windows As Integer

        no_windows = 0
        If SpectrumAnalyzer.wintype <> 0 Then
            SpectrumAnalyzer.wintype = 3
            no_windows = 1
        End If
        My.Settings.Settings += 1
        If no_windows = 0 Then

            SpectrumAnalyzer.wintype = 0
            FFTWindowMenuItem.Checked = False
        Else

            FFTWindowMenuItem.Checked = True
        End If

    End Sub

    Private Sub ExpandMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExpandMenuItem.Click


        SpectrumAnalyzer.expand = ExpandMenuItem.Checked

        My.Settings.Settings += 1


    End Sub
    Private Sub TickerMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TickerMenuItem.Click
        My.Settings.Settings += 1
        If TickerMenuItem.Checked Then
            If Not _tickerShown Then

                Form4.Show()
                _tickerShown = True
            Else
                Form4.Visible = True
            End If
        Else
            If _tickerShown Then Form4.Visible = False
        End If
    End Sub
    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.SizeChanged

        ' The ticker window shows only while the main window is minimised and the ticker is
        ' checked.
        If ((TickerMenuItem.Checked) And (_tickerShown) And (Me.WindowState = FormWindowState.Minimized)) Then
            Form4.Visible = True
        Else
            If _tickerShown Then Form4.Visible = False
        End If

    End Sub

    Private Sub FilesToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles FilesToolStripMenuItem.DropDownOpening
        If Not Timer1.Enabled And Not Timer2.Enabled Then
            ChecksumMenuItem.Visible = True
            If My.Settings.Is44kHz Then MakeMessage.Visible = True
        Else
            ChecksumMenuItem.Visible = False
            MakeMessage.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' The five colour items act as one choice: checking one unchecks the rest, and clearing one
    ''' falls back to gray through colourcheck.
    ''' </summary>
    Private Sub GrayItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GrayItem.Click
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

    Private Sub BlueItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LightBlue.Click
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
    Private Sub bluewhiteItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BlueWhiteItem.Click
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

    Private Sub MultiItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MultiItem.Click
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

    Private Sub SelColourItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SelColourItem.Click
        If SelColourItem.Checked Then
            My.Settings.Column = 4

            GrayItem.Checked = False
            BlueWhiteItem.Checked = False
            LightBlue.Checked = False
            MultiItem.Checked = False


        Else
            SettingToolStripMenuItem.DropDown.Close()
            colourcheck()

        End If
    End Sub

    ''' <summary>
    ''' When no colour mode is left checked, gray is selected and stored as column 0.
    ''' </summary>
    Public Sub colourcheck()
        My.Settings.Settings += 1
        If Not BlueWhiteItem.Checked And Not LightBlue.Checked And Not MultiItem.Checked And Not SelColourItem.Checked Then
            GrayItem.Checked = True
            My.Settings.Column = 0
            ColourToolStripMenuItem1.Checked = False
        End If
    End Sub

    Private Sub ColourToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ColourToolStripMenuItem1.Click
        If ColourToolStripMenuItem1.Checked Then
            ColourToolStripMenuItem1.Checked = False
            GrayItem.PerformClick()
        End If
    End Sub

    Private Sub ColorItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChoseItem.Click

        Try

            If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

                ' Alpha is forced to 255; the render paths apply their own alpha.
                selcolor = Color.FromArgb(255, ColorDialog1.Color)
                SelColourItem.Checked = True
                GrayItem.Checked = False
                BlueWhiteItem.Checked = False
                LightBlue.Checked = False
                MultiItem.Checked = False

            End If
        Catch ex As Exception
            selcolor = System.Drawing.Color.Yellow
            SelColourItem.Checked = False
            colourcheck()
        End Try


    End Sub

    Private Sub ColourToolStripMenuItem1_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles ColourToolStripMenuItem1.DropDownOpening

        ColourToolStripMenuItem1.Checked = Not GrayItem.Checked
        SelColourItem.ForeColor = selcolor

    End Sub
    Private Sub SepItem_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SepItem.Paint
        Dim r As Rectangle
        Dim sb As SolidBrush

        Try
            r = SepItem.ContentRectangle

            sb = New SolidBrush(selcolor)
            e.Graphics.FillRectangle(sb, r)
            sb.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub ABLToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ABLToolStripMenuItem1.Click
        My.Settings.Settings += 1

        ' ABL and peak mode exclude each other.
        If ABLToolStripMenuItem1.Checked Then Peakn.Checked = False
        ABL = ABLToolStripMenuItem1.Checked
        ablstate()
    End Sub
    Public Sub ablstate()

        If ABL Then
            Label2.Text = "ABL"
            ' Setting Value raises TrackBar1_ValueChanged, which writes it back to the same field
            ' when it changed.
            TrackBar1.Value = abase

        Else
            Label2.Text = "Base"
            TrackBar1.Value = dbase
        End If

        shbase = False

    End Sub

    Private Sub PeakItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Peakn.Click
        My.Settings.Settings += 1
        ' Toggles peak mode by hand, but keeps it off while ABL is checked.
        If Peakn.Checked Or ABLToolStripMenuItem1.Checked Then
            Peakn.Checked = False

        Else

            Peakn.Checked = True
        End If
        If Peakn.Checked Then
            ABL = False
        Else

            ABL = ABLToolStripMenuItem1.Checked

        End If
        ablstate()

    End Sub

    Private Sub ErrorsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ErrorsToolStripMenuItem.Click
        Form5.Show(Me)

    End Sub

    Private Sub mousein(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
         MuteLabel.MouseEnter, InvLabel.MouseEnter
        Dim b As Label

        b = CType(sender, Label)
        b.BackColor = System.Drawing.Color.FromName("GradientActiveCaption")


    End Sub
    Private Sub mouseout(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
         MuteLabel.MouseLeave, InvLabel.MouseLeave
        Dim b As Label

        b = CType(sender, Label)
        b.BackColor = System.Drawing.Color.FromName("ControlLight")


    End Sub
    ''' <summary>
    ''' Av1 and Av2 can be on together; NoAve and Average mirror whether either is on.
    ''' </summary>
    Private Sub wNoAv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoAve.Click
        If NoAve.Checked = False Then
            Av1.Checked = False
            Av2.Checked = False
        End If

        If Av1.Checked = False And Av2.Checked = False Then

            Average.Checked = False
            NoAve.Checked = True
        End If

    End Sub


    Private Sub wAv2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Av2.Click

        If Av2.Checked = False Then
            NoAve.Checked = False
            Average.Checked = True
            Av2.Checked = True
        Else
            Av2.Checked = False
        End If

        If Av1.Checked = False And Av2.Checked = False Then

            Average.Checked = False
            NoAve.Checked = True
        End If
    End Sub

    Private Sub wAv1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Av1.Click

        If Av1.Checked = False Then
            NoAve.Checked = False
            Average.Checked = True
            Av1.Checked = True
        Else
            Av1.Checked = False
        End If

        If Av1.Checked = False And Av2.Checked = False Then

            Average.Checked = False
            NoAve.Checked = True
        End If
    End Sub

    Private Sub Average_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Average.Click
        My.Settings.Settings += 1
        If Average.Checked = True Then
            Average.Checked = False
            Av1.Checked = False
            Av2.Checked = False

        End If
        If Av1.Checked = False And Av2.Checked = False Then

            Average.Checked = False
            NoAve.Checked = True
        Else
            NoAve.Checked = False
            Average.Checked = True

        End If

    End Sub

    Private Sub ChoseItem_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChoseItem.MouseLeave
        SettingToolStripMenuItem.DropDown.Close()

    End Sub

    Private Sub Nlimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Nlimit.Click
        ' NonLinear makes RenderSpectrum raise levels by 20% before scaling.
        filter.NonLinear = Nlimit.Checked
    End Sub


    Private Sub FFTWindowMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FFTWindowMenuItem.Click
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
