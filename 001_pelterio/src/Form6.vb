Imports System.IO
Imports System.Text

Public Class Form6
    ''' <summary>
    ''' Indexed by the number of pixels in a column, 1 to 6. Index 0 is blank and inter-character
    ''' time. checkip overwrites all entries before use.
    ''' </summary>
    Dim tims() As Single = {100, 75, 50, 33.333, 25, 20, 20} ' time for each column

    Dim spacef As Single = 50 ' Frequency spacing between pixels (5 to 100)
    Dim flo As Single = 1650.0 ' frequency of lowest pixel
    Dim nme As String = ""
    Dim svd As Boolean = False
    ''' <summary>
    ''' Oscillator phase, kept from one tone to the next.
    ''' </summary>
    Dim curphz As Single = 0.0
    Dim qcurphz As Single = 0.0
    Dim qfreq As Single   ' noise interferring Morse tone's frequency
    Dim strm As IO.MemoryStream  ' sound samples bytes output stream
    Dim autoRand As New System.Random
    Dim max As Single ' to keep track of largest sample value
    Dim _myrate As Single = 44100 ' our 16 bit mono audio sample rate
    Dim numtones As Integer = 0    ' number of tones in .wav file
    ' .wav file header or template for new .wav files
    Dim B44() As Byte = {82, 73, 70, 70, 36, 252, 76, 0, 87, 65, 86, 69, 102, 109, 116, 32, 16, 0, 0, 0, 1, 0, 1, 0, 68, 172, 0, 0, 136, 88, 1, 0, 2, 0, 16, 0, 100, 97, 116, 97, 0, 252, 76, 0, 0, 0, 0, 0}
    Dim b11() As Byte = {82, 73, 70, 70, 38, 23, 28, 0, 87, 65, 86, 69, 102, 109, 116, 32, 16, 0, 0, 0, 1, 0, 1, 0, 17, 43, 0, 0, 34, 86, 0, 0, 2, 0, 16, 0, 100, 97, 116, 97, 0, 0, 0, 0, 0, 0, 0, 0}
    Dim b8() As Byte = {82, 73, 70, 70, 92, 41, 2, 0, 87, 65, 86, 69, 102, 109, 116, 32, 16, 0, 0, 0, 1, 0, 1, 0, 64, 31, 0, 0, 128, 62, 0, 0, 2, 0, 16, 0, 100, 97, 116, 97, 0, 0, 0, 0, 0, 0, 0, 0}
    Dim b6() As Byte = {82, 73, 70, 70, 0, 0, 0, 0, 87, 65, 86, 69, 102, 109, 116, 32, 16, 0, 0, 0, 1, 0, 1, 0, 112, 23, 0, 0, 224, 46, 0, 0, 2, 0, 16, 0, 100, 97, 116, 97, 0, 0, 0, 0, 0, 0, 0, 0}
    Dim fb() As Byte ' header for this .wav file
    Dim numcols As Integer ' number used by macro DCB0
    ''' <summary>
    ''' Bit masks in the order pixels are played: rup for upward columns, rdwn for downward ones.
    ''' </summary>
    Dim rup() As Short = {1, 2, 4, 8, 16, 32}
    Dim rdwn() As Short = {32, 16, 8, 4, 2, 1}
    ''' <summary>
    ''' Six entries per character, starting at space (32). See doit and dochr for the bit layout.
    ''' </summary>
    Dim lk() As Short = {4, 0, 0, 0, 0, 0, 1, 186, 0, 0, 0, 0, 3, 184, 128, 184, 0, 0, 5, 148, 190, 148, _
                         190, 20, 5, 146, 169, 191, 165, 146, 5, 178, 180, 136, 150, 166, 5, 150, 169, 173, _
                         18, 5, 5, 188, 43, 33, 170, 60, 2, 148, 162, 0, 0, 0, 2, 162, 148, 0, 0, 0, _
                         5, 162, 148, 190, 148, 162, 3, 136, 156, 136, 0, 0, 2, 130, 132, 0, 0, 0, 3, 136, _
                         136, 136, 0, 0, 2, 134, 134, 0, 0, 0, 5, 130, 132, 136, 144, 32, 5, 156, 162, 170, _
                         162, 156, 3, 146, 190, 130, 0, 0, 4, 166, 170, 170, 154, 0, 4, 162, 170, 170, _
                         190, 0, 4, 140, 148, 164, 190, 128, 4, 186, 170, 170, 172, 0, 4, 156, 170, 170, _
                         174, 0, 4, 176, 162, 164, 184, 0, 4, 190, 170, 170, 190, 128, 4, 178, 170, 170, _
                         156, 0, 1, 138, 0, 0, 0, 0, 2, 130, 148, 0, 0, 0, 3, 136, 148, 162, 0, 0, _
                         3, 148, 148, 148, 0, 0, 3, 162, 148, 136, 0, 0, 4, 176, 160, 170, 152, 0, 5, 158, _
                         161, 173, 170, 158, 4, 158, 168, 168, 30, 0, 4, 158, 170, 170, 150, 0, 4, 156, 162, _
                         162, 162, 0, 4, 162, 190, 162, 158, 0, 4, 190, 170, 170, 170, 0, 4, 190, 168, 168, _
                         168, 0, 4, 156, 162, 170, 174, 0, 4, 190, 136, 136, 190, 0, 3, 162, 190, 162, 0, _
                         0, 4, 164, 162, 190, 160, 0, 4, 190, 136, 148, 162, 0, 3, 190, 130, 130, 0, 0, _
                         5, 190, 16, 8, 16, 62, 5, 190, 16, 8, 4, 190, 4, 156, 162, 162, 156, 0, 4, 190, _
                         168, 168, 152, 0, 5, 156, 162, 170, 164, 154, 4, 190, 168, 172, 154, 0, 4, 146, 170, _
                         170, 164, 128, 4, 160, 190, 160, 160, 0, 4, 188, 130, 130, 190, 0, 5, 56, 4, 130, _
                         132, 184, 5, 62, 134, 136, 6, 190, 5, 162, 148, 136, 148, 162, 4, 176, 138, 140, _
                         176, 128, 5, 162, 166, 170, 178, 162, 3, 148, 162, 162, 0, 0, 5, 160, 144, 136, _
                         132, 130, 3, 162, 162, 148, 0, 0, 5, 136, 144, 160, 144, 136, 4, 130, 130, 130, _
                         130, 0, 5, 159, 21, 33, 149, 31, 3, 172, 170, 190, 128, 0, 3, 190, 138, 142, 128, _
                         0, 3, 140, 146, 146, 128, 0, 3, 142, 138, 190, 128, 0, 3, 156, 170, 154, 128, 0, _
                         3, 136, 158, 168, 128, 0, 3, 178, 170, 158, 128, 0, 3, 190, 136, 142, 128, 0, 1, _
                         174, 128, 128, 0, 0, 3, 132, 130, 174, 128, 0, 3, 190, 132, 138, 128, 0, 1, 190, _
                         128, 128, 128, 0, 5, 142, 8, 4, 8, 14, 3, 158, 136, 142, 128, 128, 3, 140, 146, _
                         140, 128, 0, 3, 190, 168, 152, 128, 0, 3, 24, 168, 190, 128, 128, 3, 158, 136, 140, _
                         128, 0, 3, 146, 170, 164, 128, 128, 3, 144, 190, 144, 128, 0, 4, 156, 130, 130, _
                         158, 0, 4, 28, 130, 132, 152, 128, 5, 14, 2, 132, 2, 142, 4, 146, 140, 140, 146, _
                         128, 4, 146, 10, 132, 152, 128, 4, 146, 150, 154, 146, 128, 4, 144, 160, 171, 144, _
                         0, 4, 144, 160, 171, 144, 0, 4, 144, 160, 171, 144, 0, 4, 144, 160, 171, 144, 0, _
                         4, 144, 160, 171, 144, 0}
    ''' <summary>
    ''' Same layout as lk, filled by ldfont.LoadTable.
    ''' </summary>
    Dim ext(576) As Short  'font from file (see also ldfont)

    ' Generate .wav file with all defined times and spacings, 16 bit PC samples
    Private Sub TestAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestAllButton.Click
        SaveButton.Enabled = False
        Me.Enabled = False
        If Rate11025Radio.Checked Then
            _myrate = 11025
            NoiseCB.Checked = False
        ElseIf Rate8000Radio.Checked Then
            _myrate = 8000   ' basic old PC style sound @ 8000 samples/sec
            NoiseCB.Checked = False
        Else
            _myrate = 44100  ' default new sound card rate @ 44100 samples/sec
        End If
        curphz = 0.0
        strm = New IO.MemoryStream
        ' checkip reads coltimeTB only when Eq Pixel is off, and the loop below varies coltimeTB.
        EqualPixelCheck.Checked = False
        PixelLengthBox.Enabled = False
        coltimeTB.Enabled = True
        spaceTB.Text = 25
        coltimeTB.Text = 100
        Dim htxt As String
        htxt = TextBox1.Text
        Dim fht As String
        fht = fnameTB.Text
        ' The trailing space makes writef name the file "testall" and ignore nme.
        fnameTB.Text = "testall "
        lofreqTB.Text = "1600"
        spaceTB.Text = 25
        coltimeTB.Text = 150
        Dim icol As Integer ' column times (ms)
        Dim ispc As Integer ' spacing values
        Dim allOk As Boolean = True
        ' Ten passes (100 to 300 ms in steps of 50, spacing 25 and 50) are appended to the one
        ' stream made above, giving one file.
        For icol = 100 To 300 Step 50
            coltimeTB.Text = icol.ToString
            For ispc = 25 To 50 Step 25
                spaceTB.Text = ispc.ToString
                TextBox1.Text = htxt + " " + ispc.ToString + "/" + icol.ToString
                ' Single-line If: both allOk = False and Exit For run only when checkip fails.
                If Not checkip() Then allOk = False : Exit For
                doit()
            Next ispc
            If Not allOk Then Exit For
        Next icol
        If allOk Then writef()
        TextBox1.Text = htxt
        fnameTB.Text = fht
        SaveButton.Enabled = True
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Besides validating, this sets tims, spacef, flo and qfreq, saves settings and appends to
    ''' nme. Values outside the suggested range turn red but are still accepted inside the wider
    ''' hard limits.
    ''' </summary>
    Function checkip() As Boolean ' parameter checks (output True if acceptable)
        Dim tmp As Single
        If Not EqualPixelCheck.Checked Then ' not equal pixel mode
            tmp = Val(coltimeTB.Text)
            If tmp < 100 Or tmp > 500 Then
                coltimeTB.ForeColor = Color.Red
            Else
                coltimeTB.ForeColor = SystemColors.ControlText
            End If
            If tmp < 50 Or tmp > 1600 Then Return False ' bad out of range
            coltimeTB.Text = tmp.ToString
            ' tims(n) is the time per tone for a column with n pixels, so n tones of tmp/n keep
            ' most columns at tmp. E.g. 150 ms with 4 pixels plays 37.5 ms each. tims(0) is the
            ' blank-column and inter-character time.
            tims(0) = tmp            ' times and DCB0's
            tims(1) = tmp * 3 / 4
            If RepeatCheck.CheckState = CheckState.Checked Then tims(1) = tims(0)
            tims(2) = tmp / 2
            tims(3) = tmp / 3
            tims(4) = tmp / 4
            tims(5) = tmp / 5
            tims(6) = tmp / 5
            ' Six-pixel columns get tmp/5 unless the tmp/6 share reaches 25 ms. E.g. 100 ms gives
            ' 20 ms and 150 ms gives 25 ms.
            If tmp / 6 >= 25 Then tims(6) = tmp / 6 ' ESFT hack
            My.Settings.coltim = Math.Round(tmp, 2).ToString
            nme = nme + Int(tmp).ToString + "_"
        Else ' equal pixel chosen
            tmp = Val(PixelLengthBox.Text)
            If tmp < 20 Or tmp > 200 Then
                PixelLengthBox.ForeColor = Color.Red
            Else
                PixelLengthBox.ForeColor = SystemColors.ControlText
            End If
            If tmp < 20 Or tmp > 500 Then Return False ' bad out of range
            PixelLengthBox.Text = tmp.ToString
            tims(0) = tmp            ' all times are eq_time with no correction
            tims(1) = tmp * 3 / 4
            If RepeatCheck.CheckState = CheckState.Checked Then tims(1) = tims(0)
            tims(2) = tmp
            tims(3) = tmp
            tims(4) = tmp
            tims(5) = tmp
            tims(6) = tmp
            ' Blank columns take five pixel times, e.g. 30 ms pixels give 150 ms blanks. tims(1)
            ' stays at 3/4 unless Repeat is fully checked.
            tims(0) = 5 * tmp
            nme = nme + Int(tmp).ToString + "eq_"
        End If
        tmp = Val(spaceTB.Text) ' can be non integer
        If tmp < 5 Or tmp > 100 Then
            spaceTB.ForeColor = Color.Red
            Return False
        End If
        spaceTB.Text = tmp.ToString
        spaceTB.ForeColor = SystemColors.ControlText
        spacef = tmp
        My.Settings.space = Math.Round(tmp, 2).ToString
        nme = nme + Int(tmp).ToString + "_"
        tmp = Val(lofreqTB.Text)
        If tmp < 1500 Or tmp > 1800 Then
            lofreqTB.ForeColor = Color.Red
        Else
            lofreqTB.ForeColor = SystemColors.ControlText
        End If
        If tmp < 1400 Or tmp > 1800 Then Return False
        lofreqTB.Text = tmp.ToString
        ' Random.Next(-2, 5) returns -2 to 4, so the interfering carrier sits halfway between two
        ' rows, from 1.5 spacings below flo to 4.5 above. E.g. 1600 and 25 give 1562.5 to 1712.5
        ' Hz.
        qfreq = (tmp + spacef * (autoRand.Next(-2, 5) + 0.5))
        flo = tmp
        My.Settings.lofreq = Int(tmp).ToString
        nme = nme + Int(tmp).ToString + "_"
        Return True
    End Function

    Private Sub SaveButton_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles SaveButton.Click
        ' checkip and makfn both append to nme, so it is cleared first. A typical result is
        ' "150_25_1600_RT_P".
        nme = ""
        If fnameTB.Text.Trim = "" Then
            Label1.ForeColor = Color.Red
            Exit Sub
        Else
            Label1.ForeColor = SystemColors.ControlText
        End If
        If Not checkip() Then Exit Sub
        ' Noise with no sub-option is switched off before makfn, so no noise letters reach the
        ' name.
        If Not NphaseCB.Checked And _
           Not NfreqCB.Checked And Not WideBandCheck.Checked And Not QrmCheck.Checked Then
            NoiseCB.Checked = False
            GroupBox2.Enabled = False
        End If
        Me.Enabled = False
        If Rate11025Radio.Checked Then
            _myrate = 11025
            NoiseCB.Checked = False
        ElseIf Rate8000Radio.Checked Then
            _myrate = 8000   ' basic old PC style sound @ 8000 samples/sec
            NoiseCB.Checked = False
        Else
            _myrate = 44100  ' default new sound card rate @ 44100 samples/sec
        End If
        ' Runs after the rate choice, which may clear NoiseCB at 11025 or 8000.
        makfn()
        curphz = 0.0
        strm = New IO.MemoryStream
        doit()
        writef()
        Me.Enabled = True
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles LinkLabel1.LinkClicked
        Try
            VisitLink(LinkLabel1.Text)
        Catch ex As Exception
            MessageBox.Show("Unable to open that link now...")
        End Try
    End Sub

    Private Sub VisitLink(ByVal link As String)
        Try
            Diagnostics.Process.Start(link)
            LinkLabel1.LinkVisited = True
        Catch ex As Exception
            MessageBox.Show("Unable to open that link now...")
        End Try
        ' Closes the form whether or not the link opened.
        Me.Close()
    End Sub


    Private Sub CancellButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancellButton.Click
        If fnameTB.Text.Length > 0 Then My.Settings.fname = fnameTB.Text
        ' Settings are written to disk only if a file was saved in this session.
        If svd Then My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub Form6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        TextBox1.Text = My.Settings.msg
        fnameTB.Text = My.Settings.fname
        Dim i As Integer
        ' Trims a saved name to its base: at most 20 characters, cut at a "." or "_" found at
        ' index 3 or later. E.g. "STmm_150_25_1600" becomes "STmm".
        i = fnameTB.Text.Length : If i > 20 Then fnameTB.Text = Mid(fnameTB.Text, 1, 20)
        i = fnameTB.Text.IndexOf(".") : If i > 2 Then fnameTB.Text = Mid(fnameTB.Text, 1, i)
        i = fnameTB.Text.IndexOf("_") : If i > 2 Then fnameTB.Text = Mid(fnameTB.Text, 1, i)
        Rate11025Radio.Checked = False
        Rate8000Radio.Checked = False
        Rate44100Radio.Checked = True
        _myrate = 44100
        coltimeTB.Text = My.Settings.coltim
        spaceTB.Text = My.Settings.space
        lofreqTB.Text = My.Settings.lofreq
    End Sub

    Private Sub Form6_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        SaveButton.Enabled = False
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' KeyPress fires before the key is added, so the box already holds six characters.
        If TextBox1.Text.Length > 5 Then SaveButton.Enabled = True
    End Sub

    'max 7 chars "R,T,D,_,P,F,W"
    Private Sub makfn() ' build output file name
        Dim s As String
        s = "" ' output
        If RepeatCheck.CheckState <> CheckState.Unchecked Then s += "R"
        If Tiltrb.Checked Then s += "T"
        If Ditherrb.Checked Then s += "D"
        If NoiseCB.Checked Then
            If s <> "" Then s += "_"
            If NphaseCB.Checked Then s += "P"
            If NfreqCB.Checked Then s += "F"
            If WideBandCheck.Checked Then s += "W"
        End If
        If s <> "" Then nme += s
    End Sub

    Private Sub maktone(ByVal f As Single, ByVal dur As Single) ' macro MAKTON
        Dim nsamp As Single ' number of samples in time 'dur' at rate _myrate
        Dim ns As Integer ' integer number of samples (for loop)
        Dim ph As Single ' delta phase at frequency 'f' sampled at _myrate
        Dim j As Integer
        Dim loudness, dltph As Single
        ' Next(-5, 5) returns -5 to 4. The offset is drawn once per tone and holds for the whole
        ' tone.
        Dim i As Integer = autoRand.Next(-5, 5)
        loudness = 28000
        If Not LoudCB.Checked Then loudness = 1024
        If NoiseCB.Checked Then
            If NfreqCB.Checked Then f = f + i ' +- 5 Hz random carrier offset
            ' Halved when noise is on but Wide Band is off.
            If WideBandCheck.CheckState = CheckState.Unchecked Then loudness = loudness * 0.5
        End If
        dltph = 2 * Math.PI * qfreq / _myrate ' qrm frequency
        ph = 2 * Math.PI * f / _myrate        ' phase change per sample
        nsamp = dur * _myrate / 1000 ' number of samples for this time/sample rate
        ' Each tone is rounded to whole samples separately. E.g. 33.333 ms at 8000 Hz is 266.66,
        ' written as 267 samples.
        ns = CInt(Math.Round(nsamp))
        Dim R As Single ' to be audio output samples
        Dim bsamp As Short
        For j = 1 To ns ' loop = nsamp for macro MAKTON
            ' curphz is a field, so each tone starts at the phase the previous one ended on, with
            ' no jump. Callers reset it to 0 before each new stream.
            curphz += ph            ' phase MODULO 2PI (-PI to PI)
            If curphz > Math.PI Then curphz -= 2 * Math.PI
            If NoiseCB.Checked And NphaseCB.Checked Then   ' random variation of carrier phase
                R = Math.Sin(curphz + (autoRand.NextDouble - 0.5) / 10)   ' Random
            Else
                R = Math.Sin(curphz) ' not phase shifted
            End If
            If NoiseCB.Checked Then
                If WideBandCheck.CheckState = CheckState.Indeterminate Then R = R / 4 + (autoRand.NextDouble - 0.5) / 2   ' wide band white noise 
                If WideBandCheck.CheckState = CheckState.Checked Then R = R / 40 + (autoRand.NextDouble - 0.5)      ' very wide deep noise
                ' Doubling brings the noisy mixes near full scale: "Some" peaks at 1 and "More" at
                ' about 1.05.
                If WideBandCheck.CheckState <> CheckState.Unchecked Then R = R * 2 ' correction
            End If
            If QrmCheck.Checked Then
                ' Carrier and interfering tone get half each, so the sum stays near ±1.
                R /= 2
                qcurphz += dltph
                If qcurphz > Math.PI Then qcurphz -= 2 * Math.PI
                R += Math.Sin(qcurphz) / 2
            End If
            If _myrate = 44100 Then ' 44100 sample rate filter state
                Static fltOut, fltPrevOut, fltPrevIn As Single
                fltOut = R * 0.12546615048398183
                fltOut = fltOut + (fltPrevIn * 0.12546615048398183 + fltPrevOut * 0.7490960131005088)
                fltPrevIn = R
                fltPrevOut = fltOut
                R = fltOut
            End If
            If loudness * R > max Then max = loudness * R  ' keep track of maximum samples
            ' Clamped at ±32600, inside the Short range, so CShort never overflows.
            If Math.Abs(R * loudness) > 32600 Then
                If R * loudness > 32600 Then bsamp = 32600
                If R * loudness < -32600 Then bsamp = -32600
            Else
                bsamp = CShort(R * loudness)
            End If
            ' Shift on a Short is arithmetic, so negative samples come out in two's complement: -2
            ' writes 254 then 255.
            strm.WriteByte(CByte(bsamp And 255)) ' write the 16 bit integer as
            strm.WriteByte(CByte((bsamp >> 8) And 255)) ' low_byte, high_byte in sequence
        Next
        numtones += 1 ' number of tones with unique frequencies in this .wav file
    End Sub

    Private Sub doit() ' macro DOIT code
        numtones = 0
        max = 0
        Dim s1, s2 As String
        Dim tblen As Integer ' length of text to send
        s1 = TextBox1.Text
        tblen = s1.Length
        ' Only the first 100 characters are used.
        If tblen > 100 Then
            s1 = Mid(TextBox1.Text, 1, 100)
            tblen = s1.Length
        End If
        Dim acs As System.Text.Encoding = System.Text.Encoding.ASCII
        s2 = "" ' s2 holds the characters actually used
        Dim c As Char ' temp var ,ns is byte val for single ascii char
        Dim b() As Byte
        For n = 1 To tblen ' macro TTT2 
            c = CChar(Mid(s1, n, 1))
            ' ASCII encoding turns any non-ASCII character into '?', so it is drawn as '?' if that
            ' glyph is accepted.
            b = acs.GetBytes(c) ' text block line
            Dim ns As Byte = b(0)
            If (ns >= 32 AndAlso ns <= 122) Then '                                !no valid char, skip line
                If b.Length <> 2 OrElse b(1) = 0 Then '   !found two byte return iflag=0
                    ' Each character takes six table entries: a header, then up to five columns.
                    ' Only codes 32 to 122 reach here, so the index runs 0 to 540.
                    Dim ix As Integer = (ns - 32) * 6 ' character array index
                    ' numcols is a field that dochr reads, so it must be set here before the call.
                    numcols = lk(ix) ' number of pixel columns
                    If SelFontButton.Text <> "Internal" Then numcols = ext(ix)
                    ' The header's low 3 bits hold the column count. Bits 16 to 128 are flags:
                    ' dochr uses 64 for single-column timing, 32 for no repeat and 128 for no
                    ' trailing blank.
                    Dim spcl As Short = (numcols And 240) ' special pixel column processing prefix
                    numcols = numcols And 7 ' 1 to 5 valid number of pixel columns ?
                    ' Characters whose count is 0, 6 or 7 are dropped and later removed from the
                    ' text box.
                    If numcols <= 5 AndAlso numcols > 0 Then
                        Dim s As String = acs.GetString(b)
                        s2 = s2 + s   ' transmitted chars
                        dochr(ix, ns, spcl) ' do output for chrs in restricted ASCII character set
                    End If  ' end of processing (not rejected due to special {|} characters)
                End If   ' end of one valid (at 'iflag') char line
            End If  ' end of char in printable range SPACE and "z"
        Next
        ' The box is rewritten with only the characters drawn, so rejected ones disappear.
        TextBox1.Clear()
        TextBox1.AppendText(s2) ' overwrite invalid characters
        My.Settings.msg = s2
    End Sub

    Private Sub writef() ' write to disk as .wav
        strm.Position = 0
        Dim FileBytes() As Byte = strm.ToArray()
        Dim f As Long = FileBytes.Length
        Dim i As Integer
        Dim tb(3) As Byte
        ' Splits the length into four little-endian bytes, e.g. 70000 gives 112, 17, 1, 0.
        i = Int(f / 16777216) ' 256 ^3
        tb(3) = i
        f = f - i * 16777216 ' remaining after highest byte subtracted
        i = Int(f / 65536)
        tb(2) = i
        f = f - i * 65536 ' remaining after highest and next highest subtracted
        i = Int(f / 256)
        tb(1) = i
        f = f - i * 256
        tb(0) = f
        ' All templates have the same length. Only the first 44 bytes are written, and bytes 4-7
        ' and 40-43 are always overwritten below.
        Dim j As Integer = B44.Length
        fb = Array.CreateInstance(GetType(Byte), j) ' create array (fixed size)
        If _myrate = 8000 Then
            System.Array.Copy(b8, fb, j) ' fb gets initial block of .wav data
        ElseIf _myrate = 11025 Then
            System.Array.Copy(b11, fb, j)
        Else
            System.Array.Copy(B44, fb, j)
        End If
        For i = 0 To 3
            ' Bytes 40-43 receive the data byte count.
            fb(i + 40) = tb(i)
        Next i
        ' bytes 4 thru 7 of file is length overall of .wav file less 8 
        ' bytes 40 to 43 of file is length less 44
        f = FileBytes.Length + 36 '   44 byte header less 8
        i = Int(f / 16777216) ' 256 ^3
        tb(3) = i
        f = f - i * 16777216 ' remaining after highest byte subtracted
        i = Int(f / 65536)
        tb(2) = i
        f = f - i * 65536 ' remaining after highest and next highest subtracted
        i = Int(f / 256)
        tb(1) = i
        f = f - i * 256
        tb(0) = f
        For i = 0 To 3
            fb(i + 4) = tb(i)
        Next i
        Try
            ' A trailing space in the name means it is used as typed, without the parameter suffix
            ' from nme.
            If Mid(fnameTB.Text, fnameTB.Text.Length, 1) = " " Then
                SaveFileDialog1.FileName = fnameTB.Text.Trim
            Else
                ' Drops the final "_" that checkip leaves on nme.
                If Mid(nme, nme.Length, 1) = "_" Then nme = Mid(nme, 1, nme.Length - 1)
                SaveFileDialog1.FileName = fnameTB.Text.Trim + "_" + nme
            End If
            SaveFileDialog1.FileName += ".wav"
            SaveFileDialog1.RestoreDirectory = True
            Me.Enabled = True
            Dim myret As DialogResult = SaveFileDialog1.ShowDialog()
            If myret <> Windows.Forms.DialogResult.OK Then Exit Sub
            Dim SaveStream As Stream
            SaveStream = SaveFileDialog1.OpenFile()
            If (SaveStream IsNot Nothing) Then
                SaveStream.Write(fb, 0, 44) ' .wav file header
                SaveStream.Write(FileBytes, 0, FileBytes.Length) ' then end samples
                SaveStream.Close()
                Dim msg As String
                ' Two bytes per sample, so e.g. 88200 bytes at 44100 Hz report 44100 samples and 1
                ' second.
                msg = ((FileBytes.Length / 2).ToString + " samples" + vbCrLf + _
                    Math.Round(FileBytes.Length / (_myrate * 2), 3).ToString + "seconds")
                If SelFontButton.Text <> "Internal" Then
                    msg = msg + vbCrLf + "(" + SelFontButton.Text + " font)"
                End If
                MsgBox(msg, MsgBoxStyle.Information, "File Saved")
                svd = True
            End If
        Catch Ex As Exception
            MsgBox("Couldn't save file", MsgBoxStyle.Exclamation, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Counts the set bits among the low six. The result, 0 to 6, indexes tims.
    ''' </summary>
    Private Function getrc(ByVal rowcol As Short) As Integer ' row count = pixels in col = 1 to 6
        Dim tmp As Integer = 0
        If (rowcol And 1) <> 0 Then tmp += 1
        If (rowcol And 2) <> 0 Then tmp += 1
        If (rowcol And 4) <> 0 Then tmp += 1
        If (rowcol And 8) <> 0 Then tmp += 1
        If (rowcol And 16) <> 0 Then tmp += 1
        If (rowcol And 32) <> 0 Then tmp += 1
        Return tmp
    End Function

    Private Sub dochr(ByVal ix As Integer, ByVal ch As Byte, ByVal spcl As Short) ' one character
        Dim rud_ptr() As Short ' pointer stuff
        Dim i, loopcnt As Integer ' expect numcols >0 and end pixel =1 Or 2
        loopcnt = 0 ' count of loop 
        For i = 1 To numcols ' colomns
            ' In a column entry, bit 128 selects upward order and bits 0 to 5 are the six pixel
            ' rows.
            Dim rowcol As Short = lk(ix + i) ' character array index
            If SelFontButton.Text <> "Internal" Then rowcol = ext(ix + i)
            Dim upect As Short = (rowcol And 128) ' next output pixel is 0==above or 1==below previous
            If upect <> 0 Then
                rud_ptr = rup
            Else
                rud_ptr = rdwn
            End If
            rowcol = (rowcol And 63) ' pixel status for 6 rows
            Dim rcnt As Integer = getrc(rowcol) ' count of dots=pixels in this column=rowcount
            Dim locTim As Single
            ' Comparison binds tighter than And, so rcnt = 1 becomes -1 or 0 first. The test is
            ' nonzero only for a single-pixel column in a character with flag 64, and that column
            ' then gets the full blank-column time.
            If (spcl And 64 And rcnt = 1) <> 0 Then ' special,single: follows last col of big char
                locTim = tims(0)
            Else
                locTim = tims(rcnt)
            End If
            If RepeatCheck.CheckState = CheckState.Checked And rcnt = 1 Then locTim = tims(0)
            ' With Repeat on, each column is played twice, and an all-blank column plays two
            ' blanks.
            For k = 1 To 2 '  for end pixels try two because 3 to 4 blank lines likely
                If rowcol = 0 Then ' then count=0 space
                    maktone(flo, tims(0)) ' space 0 time
                    loopcnt += 1 ' compare odd/even for dither offset
                    If RepeatCheck.CheckState <> CheckState.Unchecked Then Continue For ' "end pixel try two" loop
                    Exit For ' "end pixel try two" loop
                End If
                ' test for Next pixel position is up (1) or down (0,HIGHLIGHT_TEST)
                Dim nxpix As Single
                ' Bit k of rowcol always plays at flo + (k+1)*spacef. Upward columns start at bit
                ' 0 with rup, downward ones at bit 5 with rdwn. E.g. flo 1600 and spacef 25 give
                ' rows from 1625 to 1750 Hz, leaving 1600 for blanks.
                If upect <> 0 Then
                    nxpix = flo + spacef
                Else
                    nxpix = flo + 6 * spacef
                End If
                Dim dthr As Single = 0 ' do dithering
                If Tiltrb.Checked Then
                    ' Each column to the right is raised another fifth of a spacing, e.g. column 3
                    ' at 25 Hz spacing adds 10 Hz.
                    nxpix = nxpix + (spacef / 5) * (i - 1)
                Else
                    ' Checked is -1 in VB, so this is true only on odd loopcnt. Alternate passes
                    ' shift by spacef/5, e.g. 5 Hz at 25 Hz spacing.
                    If (Me.Ditherrb.Checked And (loopcnt And 1)) <> 0 Then dthr = spacef / 5
                End If
                For pix = 0 To 5 ' macro DO1PIX(um,n,org,dr,dt,incr)
                    Dim pix_mas As Short = rowcol And rud_ptr(pix)
                    If pix_mas <> 0 Then maktone(nxpix + dthr, locTim) ' called if pixel present
                    If upect <> 0 Then ' frequency for next pixel  +/- spacing offset from current
                        nxpix += spacef
                    Else
                        nxpix -= spacef
                    End If
                Next
                ' The next line leaves after one pass for flag 32, for ' (39) and ` (96), or when
                ' Repeat is off.
                loopcnt += 1 ' compare odd/even lines for dither
                ' only the first pixel in column skipped for apostrophe or SINGLE
                If (spcl And 32) Or ch = 39 Or ch = 96 Or (RepeatCheck.CheckState = CheckState.Unchecked) Then Exit For ' leave "end pixel try two" loop first time
            Next ' End pixel highlight test loop = "end pixel try two" loop
        Next 'End of Do for Each Column
        ' Flag 128 suppresses the trailing blank. Otherwise one blank follows each character, or
        ' two with Repeat on.
        If (spcl And 128) Then Exit Sub ' if pixel spacing then no space after word
        maktone(flo, tims(0)) ' 1 more off for inter char space
        If RepeatCheck.CheckState = CheckState.Unchecked Then Exit Sub
        maktone(flo, tims(0)) ' 2 blanks 2 inter-char (only 1 final space added)
        ' one inter-word but one not added yet space is added after a word by normal return start
    End Sub

    Private Sub Option_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles NoneRB.Click, Tiltrb.Click, _
         Ditherrb.Click, GroupBox1.Click, TextBox1.Click
        If TextBox1.Text.Length > 5 Then SaveButton.Enabled = True
    End Sub

    Private Sub NoiseCB_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles NoiseCB.Click
        ' Noise is produced only at 44100, so checking it forces that rate.
        GroupBox2.Enabled = NoiseCB.Checked
        If NoiseCB.Checked Then
            Rate11025Radio.Checked = False
            Rate8000Radio.Checked = False
            Rate44100Radio.Checked = True
        End If
    End Sub

    Private Sub LoadFontButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles LoadFontButton.Click
        OpenFileDialog1.FileName = "cset2.asm"
        Dim ans As String = ""
        Try
            Dim myStream As Stream
            Dim myret As DialogResult = OpenFileDialog1.ShowDialog()
            If myret = Windows.Forms.DialogResult.OK Then
                ans = "File Error"
                ' Cleared first so no glyph from an earlier font survives a partial load.
                Array.Clear(ext, 0, 576)
                myStream = OpenFileDialog1.OpenFile()
                If (myStream IsNot Nothing) Then
                    Dim sr As System.IO.StreamReader
                    sr = New System.IO.StreamReader(myStream)
                    ans = ldfont.LoadTable(sr, ext)
                    sr.Close() : myStream.Close()
                End If
            End If
        Catch Ex As Exception ' File open error
            ans = "bad File"
        End Try
        ' Empty ans means the dialog was cancelled, and the font choice is left as it was.
        If ans = "" Then Exit Sub
        If ans <> "ok" Then
            ' A failed load has already cleared ext, so the internal font is forced and the toggle
            ' disabled.
            MsgBox(ans, MsgBoxStyle.Critical) : SelFontButton.Text = "Internal" : SelFontButton.Enabled = False
        Else
            SelFontButton.Text = "External" : SelFontButton.Enabled = True
        End If
    End Sub

    Private Sub SelFontButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles SelFontButton.Click
        ' toggle between internal and external 8 wide fonts
        If SelFontButton.Text = "Internal" Then
            SelFontButton.Text = "External"
        Else
            SelFontButton.Text = "Internal"
        End If
    End Sub

    Private Sub WideBandCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WideBandCheck.Click
        If WideBandCheck.CheckState = CheckState.Unchecked Then
            nLabel.Text = ""
        ElseIf WideBandCheck.CheckState = CheckState.Indeterminate Then
            nLabel.Text = "Some"
        ElseIf WideBandCheck.CheckState = CheckState.Checked Then
            nLabel.Text = "More"
        End If
    End Sub

    Private Sub RepeatCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RepeatCheck.Click
        If TextBox1.Text.Length > 5 Then SaveButton.Enabled = True
        If RepeatCheck.CheckState = CheckState.Unchecked Then
            Label3.Text = ""
            ToolTip1.SetToolTip(Label3, "")
        ElseIf RepeatCheck.CheckState = CheckState.Checked Then
            Label3.Text = "All"
            ToolTip1.SetToolTip(Label3, "")
        Else
            Label3.Text = "Most"
            ToolTip1.SetToolTip(Label3, "Columns with only a" + vbCrLf + "single pixel excepted")
        End If
    End Sub

    Private Sub RateRadio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Rate44100Radio.Click, Rate11025Radio.Click, Rate8000Radio.Click
        If Rate11025Radio.Checked Or Rate8000Radio.Checked Then
            NoiseCB.Checked = False
            GroupBox2.Enabled = False
        End If
    End Sub

    Private Sub EqualPixelCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EqualPixelCheck.Click
        If EqualPixelCheck.Checked Then
            PixelLengthBox.Enabled = True
            coltimeTB.Enabled = False
        Else
            PixelLengthBox.Enabled = False
            coltimeTB.Enabled = True
        End If
    End Sub
End Class
