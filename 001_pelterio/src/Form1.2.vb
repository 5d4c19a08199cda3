' Draws the small 110 by 110 waterfall in PictureBox3 from magnitude columns that SpectrumAnalyzer
' queues in magcp. It also handles the controls around that waterfall: a click picks the start
' bin, the zoom labels and speed bar change sother, and there are the reset label and checksum
' menu items. _panel3Bitmap is a ring buffer whose next write column is xpcp, so dispcp writes
' columns and pictureBox3Paint unrolls them oldest first. While a timer runs, zoom, speed and
' reset requests wait in zmvalue, the track bar and dores for ProcessBlock; the handlers here
' apply them directly only when stopped.
Partial Public Class Form1

    Public Sub dispcp()
        Dim pixel As Color
        Dim iv As Integer
        Dim j As Integer
        Dim x As Single
        Dim y As Integer
        Dim ij2 As Integer
        Dim cin As Integer

        ' With fewer than two columns queued nothing is dequeued, so a lone column waits and is
        ' drawn with the next one.
        cin = SpectrumAnalyzer.magcp.Count()
        If cin < 2 Then
            Exit Sub

        End If
        ' Each dequeued array becomes one pixel column; indexes 0 to 109 are read, so every array
        ' put in magcp needs at least 110 values.
        For iv = 1 To cin

            x = 0.0!
            Dim bbuff0() As Single
            bbuff0 = SpectrumAnalyzer.magcp.Dequeue
            For j = 0 To 109
                x = bbuff0(j)
                ' Brightness is the magnitude times 320, truncated: 0.5 gives 160, and anything
                ' from 0.75 up reaches the cap.
                y = Int(x * 320)
                ij2 = y

                ' The brightness is capped at 240, which also keeps the bluewhite index at 240 or
                ' less from above.
                If ij2 > 240 Then ij2 = 240
                If p3Selected.Checked Then
                    pixel = Color.FromArgb(ij2, selcolor)
                Else
                    ' In this branch the table picks the colour and alpha is fixed at 240; in the
                    ' selected-colour branch the brightness is the alpha.
                    pixel = Color.FromArgb(bluewhite(ij2))
                    pixel = Color.FromArgb(240, pixel)
                End If

                ' Row 109 - j puts bin 0 on the bottom row.
                ypcp = 109 - j

                _panel3Bitmap.SetPixel(xpcp, ypcp, pixel)

            Next


            ' After the wrap, xpcp points at the oldest column, the next one to be overwritten.
            xpcp = xpcp + 1
            If xpcp >= 110 Then xpcp = 0


        Next

        If Me.Visible Then
            Me.PictureBox3.Invalidate()
        End If

    End Sub
    ''' <summary>
    ''' Paints the ring in two slices so the oldest column is at the left: source columns xpcp..109
    ''' go to x = 0, then columns 0..xpcp-1 go to x = 110 - xpcp. With xpcp = 30, columns 30..109
    ''' fill x 0..79 and columns 0..29 fill x 80..109. A zero-width slice, as at xpcp = 0, is
    ''' skipped.
    ''' </summary>
    Private Sub pictureBox3Paint(ByVal sender As Object, ByVal eg As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = eg.Graphics
        Dim r As Rectangle
        Dim dx As Single
        Dim dr As Single
        Dim bins As Integer
        Dim sr As Integer
        Dim iz As Single
        Dim d As Single
        Dim f1 As Single
        dx = 0.0!
        dr = 0.0!
        r.X = 0
        r.Y = 0
        r.Width = 110
        r.Height = 110
        dx = 0.0!
        dr = 0.0!
        r.X = Me.xpcp
        r.Y = 0
        r.Width = 110 - Me.xpcp
        r.Height = 110
        If r.Width > 0 Then
            g.DrawImage(_panel3Bitmap, dx, dr, r, GraphicsUnit.Pixel)
        End If

        dx = 110 - Me.xpcp
        dr = 0

        r.X = 0
        r.Y = 0
        r.Width = Me.xpcp
        r.Height = 110
        If r.Width > 0 Then
            g.DrawImage(_panel3Bitmap, dx, dr, r, GraphicsUnit.Pixel)
        End If

        ' Each paint uses one count of drwfrq and draws white lines at both edges of the 300-bin
        ' window from stbin. Dividing by 21.533203125 and subtracting 14 inverts the mapping in
        ' PictureBox3_MouseDown, so a line lands on the row a click would select. Rows count from
        ' the bottom, hence 110 - iz.
        If Me.drwfrq > 0 Then
            drwfrq -= 1
            sother.GetTableRow(zmvalue, d, bins, sr)
            f1 = SpectrumAnalyzer.stbin * d
            iz = f1 / 21.533203125 - 14.0!
            g.DrawLine(Pens.White, 0, 110 - iz, 110, 110 - iz)
            f1 = (SpectrumAnalyzer.stbin + 300) * d
            iz = f1 / 21.533203125 - 14.0!
            g.DrawLine(Pens.White, 0, 110 - iz, 110, 110 - iz)

        End If

    End Sub
    ''' <summary>
    ''' Maps a left click to a start bin: the row from the bottom plus 14, times 21.533203125, over
    ''' binsz, minus 150, centres the 300-bin window there. At e.Y = 60, im is 64 and f1 is
    ''' 1378.125; with binsz 10 the result is below zero and is raised to binlo.
    ''' </summary>
    Private Sub PictureBox3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox3.MouseDown
        Dim im As Integer
        Dim f1 As Single
        Dim f2 As Single



        If init = 0 Then Exit Sub

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        im = 110 - e.Y + 14
        f1 = im * 21.533203125

        domaclr = True
        f2 = f1 / sother.binsz

        SpectrumAnalyzer.stbin = f2 - 150.0!
        If SpectrumAnalyzer.stbin < sother.binlo Then SpectrumAnalyzer.stbin = sother.binlo
        If SpectrumAnalyzer.stbin > (sother.binhi - 300) Then SpectrumAnalyzer.stbin = sother.binhi - 300

        ' Markers show for the next 10 paints, but only while a source runs.
        If Timer1.Enabled Or Timer2.Enabled Then drwfrq = 10

    End Sub

    Private Sub PictureBox3_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox3.MouseEnter
        PictureBox3.Focus()
    End Sub

    ''' <summary>
    ''' Starts at zoom 5 with ZoomLabel5 highlighted, matching the zmvalue default; the speed label
    ''' is Speed times 12.5, so 4 shows 50mS.
    ''' </summary>
    Private Sub ssetinit()
        ZoomLabel5.BackColor = System.Drawing.Color.FromName("GradientActiveCaption")

        ZoomLabel5.BorderStyle = BorderStyle.FixedSingle
        zmvalue = 5
        sother.ZoomLevel = zmvalue
        sother.Speed = SpdTrackBar.Value
        sother.inits(True)
        dlyLAB.Text = sother.dtim.ToString & "mS"
        spdLabel.Text = CType((sother.Speed * 12.5), String) & "mS"

    End Sub

    ''' <summary>
    ''' Takes p3Selected's state at the click as the one to leave, so one item of the pair ends
    ''' checked.
    ''' </summary>
    Private Sub p3Selected_Click(ByVal sender As Object, ByVal e As EventArgs) Handles p3Selected.Click
        If p3Selected.Checked Then
            p3Selected.Checked = False
            p3bluewhite.Checked = True

        Else

            p3Selected.Checked = True
            p3bluewhite.Checked = False

        End If
    End Sub

    Private Sub p3bluewhite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles p3bluewhite.Click

        If p3bluewhite.Checked Then
            p3Selected.Checked = True
            p3bluewhite.Checked = False

        Else

            p3Selected.Checked = False
            p3bluewhite.Checked = True

        End If
    End Sub
    ''' <summary>
    ''' The new zoom is the character code of the name's second character minus 48, so a digit "3"
    ''' gives 51 - 48 = 3.
    ''' </summary>
    Private Sub ZoomLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ZoomLabel1.Click, ZoomLabel5.Click, ZoomLabel4.Click, ZoomLabel8.Click, _
                  ZoomLabel7.Click, ZoomLabel6.Click, ZoomLabel2.Click, ZoomLabel3.Click

        Dim mlab1 As Single
        Dim bins1 As Integer
        Dim sr1 As Integer
        Dim f3 As Single
        Dim lab As Label
        Dim zmnew As Integer
        Dim s1 As String

        lab = sender
        s1 = lab.Name
        If Not (Mid(s1, 1, 1) = "z") Then Exit Sub

        ' f3, the centre frequency, is read from the old zoom's table row before zmvalue changes,
        ' so the view can stay on it.
        sother.GetTableRow(zmvalue, mlab1, bins1, sr1)

        f3 = (SpectrumAnalyzer.stbin + 150) * mlab1
        zmnew = Asc(Mid(s1, 2, 1)) - 48

        zmvalue = zmnew

        ZoomLabel1.BackColor = System.Drawing.Color.FromName("Control")
        ZoomLabel1.BorderStyle = BorderStyle.None
        ZoomLabel2.BackColor = System.Drawing.Color.FromName("Control")
        ZoomLabel2.BorderStyle = BorderStyle.None
        ZoomLabel3.BackColor = System.Drawing.Color.FromName("Control")
        ZoomLabel3.BorderStyle = BorderStyle.None
        ZoomLabel4.BackColor = System.Drawing.Color.FromName("Control")
        ZoomLabel4.BorderStyle = BorderStyle.None
        ZoomLabel5.BackColor = System.Drawing.Color.FromName("Control")
        ZoomLabel5.BorderStyle = BorderStyle.None
        ZoomLabel6.BackColor = System.Drawing.Color.FromName("Control")
        ZoomLabel6.BorderStyle = BorderStyle.None
        ZoomLabel7.BackColor = System.Drawing.Color.FromName("Control")
        ZoomLabel7.BorderStyle = BorderStyle.None
        ZoomLabel8.BackColor = System.Drawing.Color.FromName("Control")
        ZoomLabel8.BorderStyle = BorderStyle.None

        lab.BackColor = System.Drawing.Color.FromName("GradientActiveCaption")

        lab.BorderStyle = BorderStyle.FixedSingle
        ' While a source is running, ProcessBlock picks up the new zmvalue and keeps the centre
        ' itself. The direct update below applies only when stopped and uses the centre f3 from
        ' the old table row.
        If Timer1.Enabled Or Timer2.Enabled Then Exit Sub
        sother.ZoomLevel = zmvalue
        sother.Speed = SpdTrackBar.Value
        sother.inits(True)
        dlyLAB.Text = sother.dtim.ToString & "mS"

        sother.GetTableRow(zmvalue, mlab1, bins1, sr1)

        ' Recentres on f3 using the new bin size, then clamps the 300-bin window into
        ' binlo..binhi.
        SpectrumAnalyzer.stbin = (f3 / sother.binsz) - 150.0!
        If SpectrumAnalyzer.stbin < sother.binlo Then SpectrumAnalyzer.stbin = sother.binlo
        If SpectrumAnalyzer.stbin > (sother.binhi - 300) Then SpectrumAnalyzer.stbin = sother.binhi - 300


    End Sub


    Private Sub SpdTrackBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SpdTrackBar.ValueChanged
        ' While running, ProcessBlock applies speed changes. Before init, sother is not yet set up.
        ' The label shows Speed * 12.5 ms, e.g. 2 gives 25mS.
        If Timer1.Enabled Or Timer2.Enabled Or init = 0 Then Exit Sub

        sother.Speed = SpdTrackBar.Value
        sother.setstim()
        spdLabel.Text = CType((sother.Speed * 12.5), String) & "mS"

    End Sub

    Private Sub ResLabel_Click(sender As Object, e As EventArgs) Handles ResLabel.Click
        If init = 0 Then Exit Sub
        domaclr = True
        ' dores makes the next ProcessBlock rerun sother.inits and clear the averages.
        dores = True

    End Sub

    Private Sub MDToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MDToolStripMenuItem.Click
        If Not (Timer1.Enabled Or Timer2.Enabled) Then files.ShowMd5Dialog()

    End Sub

    Private Sub CRCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CRCToolStripMenuItem.Click
        If Not (Timer1.Enabled Or Timer2.Enabled) Then CrcChecker.fcrc()

    End Sub


End Class
