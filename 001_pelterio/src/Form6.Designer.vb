<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form6
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form6))
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CancellButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Rate8000Radio = New System.Windows.Forms.RadioButton()
        Me.Rate44100Radio = New System.Windows.Forms.RadioButton()
        Me.Rate11025Radio = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Ditherrb = New System.Windows.Forms.RadioButton()
        Me.Tiltrb = New System.Windows.Forms.RadioButton()
        Me.NoneRB = New System.Windows.Forms.RadioButton()
        Me.RepeatCheck = New System.Windows.Forms.CheckBox()
        Me.NoiseCB = New System.Windows.Forms.CheckBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PixelLengthLabel = New System.Windows.Forms.Label()
        Me.PixelLengthBox = New System.Windows.Forms.TextBox()
        Me.EqualPixelCheck = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.LoadFontButton = New System.Windows.Forms.Button()
        Me.SelFontButton = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.QrmCheck = New System.Windows.Forms.CheckBox()
        Me.nLabel = New System.Windows.Forms.Label()
        Me.WideBandCheck = New System.Windows.Forms.CheckBox()
        Me.NphaseCB = New System.Windows.Forms.CheckBox()
        Me.NfreqCB = New System.Windows.Forms.CheckBox()
        Me.LoudCB = New System.Windows.Forms.CheckBox()
        Me.spaceLAB = New System.Windows.Forms.Label()
        Me.lofreqlab = New System.Windows.Forms.Label()
        Me.spaceTB = New System.Windows.Forms.TextBox()
        Me.lofreqTB = New System.Windows.Forms.TextBox()
        Me.coltimeLab = New System.Windows.Forms.Label()
        Me.coltimeTB = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fnameTB = New System.Windows.Forms.TextBox()
        Me.TestAllButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Panel1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'SaveButton
        '
        Me.SaveButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.SaveButton.Enabled = False
        Me.SaveButton.Location = New System.Drawing.Point(412, 57)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 18
        Me.SaveButton.Text = "Save"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'CancellButton
        '
        Me.CancellButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancellButton.Location = New System.Drawing.Point(412, 15)
        Me.CancellButton.Name = "CancellButton"
        Me.CancellButton.Size = New System.Drawing.Size(75, 23)
        Me.CancellButton.TabIndex = 17
        Me.CancellButton.Text = "Exit"
        Me.CancellButton.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Controls.Add(Me.SaveButton)
        Me.Panel1.Controls.Add(Me.CancellButton)
        Me.Panel1.Location = New System.Drawing.Point(12, 162)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(505, 98)
        Me.Panel1.TabIndex = 3
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Rate8000Radio)
        Me.GroupBox4.Controls.Add(Me.Rate44100Radio)
        Me.GroupBox4.Controls.Add(Me.Rate11025Radio)
        Me.GroupBox4.Location = New System.Drawing.Point(13, 43)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(195, 50)
        Me.GroupBox4.TabIndex = 19
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = ".wav Sample Rate"
        '
        'Rate8000Radio
        '
        Me.Rate8000Radio.AutoSize = True
        Me.Rate8000Radio.Location = New System.Drawing.Point(136, 17)
        Me.Rate8000Radio.Name = "Rate8000Radio"
        Me.Rate8000Radio.Size = New System.Drawing.Size(49, 17)
        Me.Rate8000Radio.TabIndex = 2
        Me.Rate8000Radio.Text = "8000"
        Me.ToolTip1.SetToolTip(Me.Rate8000Radio, "unfiltered audio")
        Me.Rate8000Radio.UseVisualStyleBackColor = True
        '
        'Rate44100Radio
        '
        Me.Rate44100Radio.AutoSize = True
        Me.Rate44100Radio.Checked = True
        Me.Rate44100Radio.Location = New System.Drawing.Point(16, 17)
        Me.Rate44100Radio.Name = "Rate44100Radio"
        Me.Rate44100Radio.Size = New System.Drawing.Size(55, 17)
        Me.Rate44100Radio.TabIndex = 0
        Me.Rate44100Radio.TabStop = True
        Me.Rate44100Radio.Text = "44100"
        Me.Rate44100Radio.UseVisualStyleBackColor = True
        '
        'Rate11025Radio
        '
        Me.Rate11025Radio.AutoSize = True
        Me.Rate11025Radio.Location = New System.Drawing.Point(76, 17)
        Me.Rate11025Radio.Name = "Rate11025Radio"
        Me.Rate11025Radio.Size = New System.Drawing.Size(55, 17)
        Me.Rate11025Radio.TabIndex = 1
        Me.Rate11025Radio.Text = "11025"
        Me.ToolTip1.SetToolTip(Me.Rate11025Radio, "unfiltered audio")
        Me.Rate11025Radio.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(220, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(159, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Type in text for .wav then 'Save'"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(13, 17)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(378, 20)
        Me.TextBox1.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.TextBox1, "Use CAPS")
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(294, 140)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(177, 13)
        Me.LinkLabel1.TabIndex = 15
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://www.radio-pages.example/mega16"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Ditherrb)
        Me.GroupBox1.Controls.Add(Me.Tiltrb)
        Me.GroupBox1.Controls.Add(Me.NoneRB)
        Me.GroupBox1.Location = New System.Drawing.Point(239, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(72, 107)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Option"
        '
        'Ditherrb
        '
        Me.Ditherrb.AutoSize = True
        Me.Ditherrb.Location = New System.Drawing.Point(6, 68)
        Me.Ditherrb.Name = "Ditherrb"
        Me.Ditherrb.Size = New System.Drawing.Size(53, 17)
        Me.Ditherrb.TabIndex = 8
        Me.Ditherrb.Text = "Dither"
        Me.ToolTip1.SetToolTip(Me.Ditherrb, "5Hz offset")
        Me.Ditherrb.UseVisualStyleBackColor = True
        '
        'Tiltrb
        '
        Me.Tiltrb.AutoSize = True
        Me.Tiltrb.Location = New System.Drawing.Point(6, 43)
        Me.Tiltrb.Name = "Tiltrb"
        Me.Tiltrb.Size = New System.Drawing.Size(39, 17)
        Me.Tiltrb.TabIndex = 7
        Me.Tiltrb.Text = "Tilt"
        Me.ToolTip1.SetToolTip(Me.Tiltrb, "5Hz Steps")
        Me.Tiltrb.UseVisualStyleBackColor = True
        '
        'NoneRB
        '
        Me.NoneRB.AutoSize = True
        Me.NoneRB.Checked = True
        Me.NoneRB.Location = New System.Drawing.Point(6, 19)
        Me.NoneRB.Name = "NoneRB"
        Me.NoneRB.Size = New System.Drawing.Size(50, 17)
        Me.NoneRB.TabIndex = 6
        Me.NoneRB.TabStop = True
        Me.NoneRB.Text = "Norm"
        Me.NoneRB.UseVisualStyleBackColor = True
        '
        'RepeatCheck
        '
        Me.RepeatCheck.AutoSize = True
        Me.RepeatCheck.Location = New System.Drawing.Point(172, 10)
        Me.RepeatCheck.Name = "RepeatCheck"
        Me.RepeatCheck.Size = New System.Drawing.Size(61, 17)
        Me.RepeatCheck.TabIndex = 3
        Me.RepeatCheck.Text = "Repeat"
        Me.RepeatCheck.ThreeState = True
        Me.ToolTip1.SetToolTip(Me.RepeatCheck, "Doubled columns," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "not good for Eq" & _
                " Pixel")
        Me.RepeatCheck.UseVisualStyleBackColor = True
        '
        'NoiseCB
        '
        Me.NoiseCB.AutoSize = True
        Me.NoiseCB.Location = New System.Drawing.Point(172, 60)
        Me.NoiseCB.Name = "NoiseCB"
        Me.NoiseCB.Size = New System.Drawing.Size(53, 17)
        Me.NoiseCB.TabIndex = 4
        Me.NoiseCB.Text = "Noise"
        Me.NoiseCB.UseVisualStyleBackColor = True
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "wav files|*.wav"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.PixelLengthLabel)
        Me.Panel2.Controls.Add(Me.PixelLengthBox)
        Me.Panel2.Controls.Add(Me.EqualPixelCheck)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.GroupBox3)
        Me.Panel2.Controls.Add(Me.GroupBox2)
        Me.Panel2.Controls.Add(Me.LoudCB)
        Me.Panel2.Controls.Add(Me.RepeatCheck)
        Me.Panel2.Controls.Add(Me.spaceLAB)
        Me.Panel2.Controls.Add(Me.NoiseCB)
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.lofreqlab)
        Me.Panel2.Controls.Add(Me.spaceTB)
        Me.Panel2.Controls.Add(Me.lofreqTB)
        Me.Panel2.Controls.Add(Me.coltimeLab)
        Me.Panel2.Controls.Add(Me.coltimeTB)
        Me.Panel2.Location = New System.Drawing.Point(12, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(505, 118)
        Me.Panel2.TabIndex = 4
        '
        'PixelLengthLabel
        '
        Me.PixelLengthLabel.AutoSize = True
        Me.PixelLengthLabel.Location = New System.Drawing.Point(64, 36)
        Me.PixelLengthLabel.Name = "PixelLengthLabel"
        Me.PixelLengthLabel.Size = New System.Drawing.Size(89, 13)
        Me.PixelLengthLabel.TabIndex = 13
        Me.PixelLengthLabel.Text = "Pixel Length (mS)"
        '
        'PixelLengthBox
        '
        Me.PixelLengthBox.Enabled = False
        Me.PixelLengthBox.Location = New System.Drawing.Point(13, 33)
        Me.PixelLengthBox.Name = "PixelLengthBox"
        Me.PixelLengthBox.ShortcutsEnabled = False
        Me.PixelLengthBox.Size = New System.Drawing.Size(39, 20)
        Me.PixelLengthBox.TabIndex = 12
        Me.PixelLengthBox.Text = "30"
        Me.ToolTip1.SetToolTip(Me.PixelLengthBox, "30...50")
        '
        'EqualPixelCheck
        '
        Me.EqualPixelCheck.AutoSize = True
        Me.EqualPixelCheck.Location = New System.Drawing.Point(172, 35)
        Me.EqualPixelCheck.Name = "EqualPixelCheck"
        Me.EqualPixelCheck.Size = New System.Drawing.Size(64, 17)
        Me.EqualPixelCheck.TabIndex = 11
        Me.EqualPixelCheck.Text = "Eq Pixel"
        Me.ToolTip1.SetToolTip(Me.EqualPixelCheck, "All pixels same length," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Font 'I' shows dif" & _
                "ference")
        Me.EqualPixelCheck.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(198, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(10, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "-"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.LoadFontButton)
        Me.GroupBox3.Controls.Add(Me.SelFontButton)
        Me.GroupBox3.Location = New System.Drawing.Point(408, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(92, 105)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Font"
        '
        'LoadFontButton
        '
        Me.LoadFontButton.Location = New System.Drawing.Point(11, 61)
        Me.LoadFontButton.Name = "LoadFontButton"
        Me.LoadFontButton.Size = New System.Drawing.Size(75, 23)
        Me.LoadFontButton.TabIndex = 13
        Me.LoadFontButton.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.LoadFontButton, "Load external font (cset2.asm)")
        Me.LoadFontButton.UseVisualStyleBackColor = True
        '
        'SelFontButton
        '
        Me.SelFontButton.Enabled = False
        Me.SelFontButton.Location = New System.Drawing.Point(11, 18)
        Me.SelFontButton.Name = "SelFontButton"
        Me.SelFontButton.Size = New System.Drawing.Size(75, 23)
        Me.SelFontButton.TabIndex = 12
        Me.SelFontButton.Text = "Internal"
        Me.ToolTip1.SetToolTip(Me.SelFontButton, "Select Font")
        Me.SelFontButton.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.QrmCheck)
        Me.GroupBox2.Controls.Add(Me.nLabel)
        Me.GroupBox2.Controls.Add(Me.WideBandCheck)
        Me.GroupBox2.Controls.Add(Me.NphaseCB)
        Me.GroupBox2.Controls.Add(Me.NfreqCB)
        Me.GroupBox2.Enabled = False
        Me.GroupBox2.Location = New System.Drawing.Point(317, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(85, 105)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Noise"
        '
        'QrmCheck
        '
        Me.QrmCheck.AutoSize = True
        Me.QrmCheck.Location = New System.Drawing.Point(6, 58)
        Me.QrmCheck.Name = "QrmCheck"
        Me.QrmCheck.Size = New System.Drawing.Size(51, 17)
        Me.QrmCheck.TabIndex = 13
        Me.QrmCheck.Text = "QRM"
        Me.ToolTip1.SetToolTip(Me.QrmCheck, "CW (carrier)")
        Me.QrmCheck.UseVisualStyleBackColor = True
        '
        'nLabel
        '
        Me.nLabel.AutoSize = True
        Me.nLabel.Location = New System.Drawing.Point(47, 92)
        Me.nLabel.Name = "nLabel"
        Me.nLabel.Size = New System.Drawing.Size(10, 13)
        Me.nLabel.TabIndex = 12
        Me.nLabel.Text = "-"
        '
        'WideBandCheck
        '
        Me.WideBandCheck.AutoSize = True
        Me.WideBandCheck.Location = New System.Drawing.Point(6, 78)
        Me.WideBandCheck.Name = "WideBandCheck"
        Me.WideBandCheck.Size = New System.Drawing.Size(79, 17)
        Me.WideBandCheck.TabIndex = 11
        Me.WideBandCheck.Text = "Wide Band"
        Me.WideBandCheck.ThreeState = True
        Me.ToolTip1.SetToolTip(Me.WideBandCheck, "for ScribbleText test")
        Me.WideBandCheck.UseVisualStyleBackColor = True
        '
        'NphaseCB
        '
        Me.NphaseCB.AutoSize = True
        Me.NphaseCB.Location = New System.Drawing.Point(6, 18)
        Me.NphaseCB.Name = "NphaseCB"
        Me.NphaseCB.Size = New System.Drawing.Size(56, 17)
        Me.NphaseCB.TabIndex = 9
        Me.NphaseCB.Text = "Phase"
        Me.NphaseCB.UseVisualStyleBackColor = True
        '
        'NfreqCB
        '
        Me.NfreqCB.AutoSize = True
        Me.NfreqCB.Location = New System.Drawing.Point(6, 38)
        Me.NfreqCB.Name = "NfreqCB"
        Me.NfreqCB.Size = New System.Drawing.Size(47, 17)
        Me.NfreqCB.TabIndex = 10
        Me.NfreqCB.Text = "Freq"
        Me.ToolTip1.SetToolTip(Me.NfreqCB, "+/- 5Hz max")
        Me.NfreqCB.UseVisualStyleBackColor = True
        '
        'LoudCB
        '
        Me.LoudCB.AutoSize = True
        Me.LoudCB.Checked = True
        Me.LoudCB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.LoudCB.Location = New System.Drawing.Point(172, 85)
        Me.LoudCB.Name = "LoudCB"
        Me.LoudCB.Size = New System.Drawing.Size(50, 17)
        Me.LoudCB.TabIndex = 5
        Me.LoudCB.Text = "Loud"
        Me.ToolTip1.SetToolTip(Me.LoudCB, "Not  for 1.059")
        Me.LoudCB.UseVisualStyleBackColor = True
        '
        'spaceLAB
        '
        Me.spaceLAB.AutoSize = True
        Me.spaceLAB.Location = New System.Drawing.Point(66, 86)
        Me.spaceLAB.Name = "spaceLAB"
        Me.spaceLAB.Size = New System.Drawing.Size(84, 13)
        Me.spaceLAB.TabIndex = 6
        Me.spaceLAB.Text = "Freq Space (Hz)"
        '
        'lofreqlab
        '
        Me.lofreqlab.AutoSize = True
        Me.lofreqlab.Location = New System.Drawing.Point(66, 61)
        Me.lofreqlab.Name = "lofreqlab"
        Me.lofreqlab.Size = New System.Drawing.Size(87, 13)
        Me.lofreqlab.TabIndex = 5
        Me.lofreqlab.Text = "Lowest Freq (Hz)"
        '
        'spaceTB
        '
        Me.spaceTB.Location = New System.Drawing.Point(13, 83)
        Me.spaceTB.Name = "spaceTB"
        Me.spaceTB.ShortcutsEnabled = False
        Me.spaceTB.Size = New System.Drawing.Size(39, 20)
        Me.spaceTB.TabIndex = 2
        Me.spaceTB.Text = "25"
        Me.ToolTip1.SetToolTip(Me.spaceTB, "10...100")
        '
        'lofreqTB
        '
        Me.lofreqTB.Location = New System.Drawing.Point(13, 58)
        Me.lofreqTB.Name = "lofreqTB"
        Me.lofreqTB.ShortcutsEnabled = False
        Me.lofreqTB.Size = New System.Drawing.Size(39, 20)
        Me.lofreqTB.TabIndex = 1
        Me.lofreqTB.Text = "1600"
        Me.ToolTip1.SetToolTip(Me.lofreqTB, "1500...1800")
        '
        'coltimeLab
        '
        Me.coltimeLab.AutoSize = True
        Me.coltimeLab.Location = New System.Drawing.Point(64, 11)
        Me.coltimeLab.Name = "coltimeLab"
        Me.coltimeLab.Size = New System.Drawing.Size(92, 13)
        Me.coltimeLab.TabIndex = 1
        Me.coltimeLab.Text = "Column Time (mS)"
        '
        'coltimeTB
        '
        Me.coltimeTB.Location = New System.Drawing.Point(13, 8)
        Me.coltimeTB.Name = "coltimeTB"
        Me.coltimeTB.ShortcutsEnabled = False
        Me.coltimeTB.Size = New System.Drawing.Size(39, 20)
        Me.coltimeTB.TabIndex = 0
        Me.coltimeTB.Text = "150"
        Me.ToolTip1.SetToolTip(Me.coltimeTB, "100...500" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "VHF allows longer times")
        '
        'fnameTB
        '
        Me.fnameTB.Location = New System.Drawing.Point(185, 137)
        Me.fnameTB.Name = "fnameTB"
        Me.fnameTB.ShortcutsEnabled = False
        Me.fnameTB.Size = New System.Drawing.Size(100, 20)
        Me.fnameTB.TabIndex = 14
        Me.fnameTB.Text = "STmm"
        Me.ToolTip1.SetToolTip(Me.fnameTB, "Name for save file" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(last letter can be space)")
        '
        'TestAllButton
        '
        Me.TestAllButton.Location = New System.Drawing.Point(21, 135)
        Me.TestAllButton.Name = "TestAllButton"
        Me.TestAllButton.Size = New System.Drawing.Size(60, 23)
        Me.TestAllButton.TabIndex = 18
        Me.TestAllButton.Text = "Testall"
        Me.ToolTip1.SetToolTip(Me.TestAllButton, "Cycle through speeds/space")
        Me.TestAllButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(87, 140)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Base Filename:"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "asm files (*.asm)|*.asm|C files|*.c|All files (*.*)|*.*"
        '
        'Form6
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(534, 272)
        Me.Controls.Add(Me.TestAllButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.fnameTB)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(540, 300)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(540, 300)
        Me.Name = "Form6"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "MakeMessage 1e"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents CancellButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Ditherrb As System.Windows.Forms.RadioButton
    Friend WithEvents Tiltrb As System.Windows.Forms.RadioButton
    Friend WithEvents NoneRB As System.Windows.Forms.RadioButton
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents NoiseCB As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RepeatCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents coltimeLab As System.Windows.Forms.Label
    Friend WithEvents coltimeTB As System.Windows.Forms.TextBox
    Friend WithEvents spaceLAB As System.Windows.Forms.Label
    Friend WithEvents lofreqlab As System.Windows.Forms.Label
    Friend WithEvents spaceTB As System.Windows.Forms.TextBox
    Friend WithEvents lofreqTB As System.Windows.Forms.TextBox
    Friend WithEvents LoudCB As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents WideBandCheck As System.Windows.Forms.CheckBox
    Friend WithEvents NphaseCB As System.Windows.Forms.CheckBox
    Friend WithEvents NfreqCB As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents fnameTB As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LoadFontButton As System.Windows.Forms.Button
    Friend WithEvents SelFontButton As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TestAllButton As System.Windows.Forms.Button
    Friend WithEvents nLabel As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents QrmCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Rate8000Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Rate11025Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Rate44100Radio As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents PixelLengthLabel As System.Windows.Forms.Label
    Friend WithEvents PixelLengthBox As System.Windows.Forms.TextBox
    Friend WithEvents EqualPixelCheck As System.Windows.Forms.CheckBox

End Class
