<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.rdLineButton = New System.Windows.Forms.Button
        Me.StopButton = New System.Windows.Forms.Button
        Me.rdwavButton = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.AttCB = New System.Windows.Forms.CheckBox
        Me.GainLabel = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TrackBar2 = New System.Windows.Forms.TrackBar
        Me.TrackBar1 = New System.Windows.Forms.TrackBar
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer0 = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MDStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.MakeMessage = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SoundcardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ScrollMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.TickerMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowTimeMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InverseMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExpandMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HideToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.NotchMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Nlimit = New System.Windows.Forms.ToolStripMenuItem
        Me.Average = New System.Windows.Forms.ToolStripMenuItem
        Me.Av1 = New System.Windows.Forms.ToolStripMenuItem
        Me.Av2 = New System.Windows.Forms.ToolStripMenuItem
        Me.NoAve = New System.Windows.Forms.ToolStripMenuItem
        Me.ABLToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.Peakn = New System.Windows.Forms.ToolStripMenuItem
        Me.ColourToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.GrayItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightBlue = New System.Windows.Forms.ToolStripMenuItem
        Me.BlueWhiteItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MultiItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SepItem = New System.Windows.Forms.ToolStripSeparator
        Me.SelColourItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChoseItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FFTWindowMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ErrorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.recButton = New System.Windows.Forms.Button
        Me.InvLabel = New System.Windows.Forms.Label
        Me.MuteLabel = New System.Windows.Forms.Label
        Me.speedlabel = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.WidthLabel = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.pctlabel = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.TrackBar2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdLineButton
        '
        Me.rdLineButton.Enabled = False
        Me.rdLineButton.Location = New System.Drawing.Point(7, 34)
        Me.rdLineButton.Name = "rdLineButton"
        Me.rdLineButton.Size = New System.Drawing.Size(75, 23)
        Me.rdLineButton.TabIndex = 6
        Me.rdLineButton.Text = "Line"
        Me.rdLineButton.UseVisualStyleBackColor = True
        '
        'StopButton
        '
        Me.StopButton.Enabled = False
        Me.StopButton.Location = New System.Drawing.Point(7, 63)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(75, 23)
        Me.StopButton.TabIndex = 7
        Me.StopButton.Text = "Stop"
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'rdwavButton
        '
        Me.rdwavButton.Enabled = False
        Me.rdwavButton.Location = New System.Drawing.Point(7, 6)
        Me.rdwavButton.Name = "rdwavButton"
        Me.rdwavButton.Size = New System.Drawing.Size(75, 23)
        Me.rdwavButton.TabIndex = 5
        Me.rdwavButton.Text = ".wav"
        Me.rdwavButton.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(12, 27)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(643, 308)
        Me.Panel1.TabIndex = 7
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Black
        Me.PictureBox2.Location = New System.Drawing.Point(4, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(32, 300)
        Me.PictureBox2.TabIndex = 1
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Black
        Me.PictureBox1.Location = New System.Drawing.Point(36, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(600, 300)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox1, "Mouse wheel for spectrum," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "click&drag for ticker, ABL")
        '
        'Timer1
        '
        Me.Timer1.Interval = 25
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.AttCB)
        Me.Panel3.Controls.Add(Me.GainLabel)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.TrackBar2)
        Me.Panel3.Controls.Add(Me.TrackBar1)
        Me.Panel3.Location = New System.Drawing.Point(661, 27)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(92, 126)
        Me.Panel3.TabIndex = 9
        '
        'AttCB
        '
        Me.AttCB.AutoSize = True
        Me.AttCB.Checked = True
        Me.AttCB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AttCB.Location = New System.Drawing.Point(72, 109)
        Me.AttCB.Name = "AttCB"
        Me.AttCB.Size = New System.Drawing.Size(15, 14)
        Me.AttCB.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.AttCB, "Att")
        Me.AttCB.UseVisualStyleBackColor = True
        '
        'GainLabel
        '
        Me.GainLabel.AutoSize = True
        Me.GainLabel.Location = New System.Drawing.Point(39, 4)
        Me.GainLabel.Name = "GainLabel"
        Me.GainLabel.Size = New System.Drawing.Size(29, 13)
        Me.GainLabel.TabIndex = 15
        Me.GainLabel.Text = "Gain"
        Me.ToolTip1.SetToolTip(Me.GainLabel, "Red Flash line overload")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Base"
        '
        'TrackBar2
        '
        Me.TrackBar2.LargeChange = 1
        Me.TrackBar2.Location = New System.Drawing.Point(42, 16)
        Me.TrackBar2.Maximum = 20
        Me.TrackBar2.Minimum = 1
        Me.TrackBar2.Name = "TrackBar2"
        Me.TrackBar2.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.TrackBar2.Size = New System.Drawing.Size(45, 104)
        Me.TrackBar2.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TrackBar2, "Brightness")
        Me.TrackBar2.Value = 12
        '
        'TrackBar1
        '
        Me.TrackBar1.Location = New System.Drawing.Point(3, 16)
        Me.TrackBar1.Maximum = 64
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.TrackBar1.Size = New System.Drawing.Size(45, 104)
        Me.TrackBar1.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.TrackBar1, "Noise reject" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and ABL delay")
        '
        'Timer2
        '
        Me.Timer2.Interval = 20
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "wav files|*.wav"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FilesToolStripMenuItem, Me.SoundcardToolStripMenuItem, Me.SettingToolStripMenuItem, Me.AboutToolStripMenuItem, Me.ErrorsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(765, 24)
        Me.MenuStrip1.TabIndex = 13
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FilesToolStripMenuItem
        '
        Me.FilesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MDStripMenuItem1, Me.MakeMessage, Me.ExitToolStripMenuItem})
        Me.FilesToolStripMenuItem.Name = "FilesToolStripMenuItem"
        Me.FilesToolStripMenuItem.Size = New System.Drawing.Size(42, 20)
        Me.FilesToolStripMenuItem.Text = "Files"
        '
        'MDStripMenuItem1
        '
        Me.MDStripMenuItem1.Name = "MDStripMenuItem1"
        Me.MDStripMenuItem1.Size = New System.Drawing.Size(156, 22)
        Me.MDStripMenuItem1.Text = "MD5 Calcualtor"
        Me.MDStripMenuItem1.Visible = False
        '
        'MakeMessage
        '
        Me.MakeMessage.Name = "MakeMessage"
        Me.MakeMessage.Size = New System.Drawing.Size(156, 22)
        Me.MakeMessage.Text = "MakeMessage"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'SoundcardToolStripMenuItem
        '
        Me.SoundcardToolStripMenuItem.Name = "SoundcardToolStripMenuItem"
        Me.SoundcardToolStripMenuItem.Size = New System.Drawing.Size(76, 20)
        Me.SoundcardToolStripMenuItem.Text = "Soundcard"
        '
        'SettingToolStripMenuItem
        '
        Me.SettingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScrollMenuItem1, Me.TickerMenuItem, Me.ShowTimeMenuItem, Me.InverseMenuItem, Me.ExpandMenuItem, Me.HideToolStripMenuItem1, Me.NotchMenuItem, Me.Nlimit, Me.Average, Me.ABLToolStripMenuItem1, Me.Peakn, Me.ColourToolStripMenuItem1, Me.FFTWindowMenuItem})
        Me.SettingToolStripMenuItem.Name = "SettingToolStripMenuItem"
        Me.SettingToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.SettingToolStripMenuItem.Text = "Setting"
        '
        'ScrollMenuItem1
        '
        Me.ScrollMenuItem1.CheckOnClick = True
        Me.ScrollMenuItem1.Name = "ScrollMenuItem1"
        Me.ScrollMenuItem1.Size = New System.Drawing.Size(153, 22)
        Me.ScrollMenuItem1.Text = "Scroll"
        '
        'TickerMenuItem
        '
        Me.TickerMenuItem.CheckOnClick = True
        Me.TickerMenuItem.Name = "TickerMenuItem"
        Me.TickerMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.TickerMenuItem.Text = "Ticker"
        '
        'ShowTimeMenuItem
        '
        Me.ShowTimeMenuItem.CheckOnClick = True
        Me.ShowTimeMenuItem.Name = "ShowTimeMenuItem"
        Me.ShowTimeMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.ShowTimeMenuItem.Text = "Show Time"
        Me.ShowTimeMenuItem.Visible = False
        '
        'InverseMenuItem
        '
        Me.InverseMenuItem.CheckOnClick = True
        Me.InverseMenuItem.Name = "InverseMenuItem"
        Me.InverseMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.InverseMenuItem.Text = "Inverse"
        Me.InverseMenuItem.Visible = False
        '
        'ExpandMenuItem
        '
        Me.ExpandMenuItem.CheckOnClick = True
        Me.ExpandMenuItem.Name = "ExpandMenuItem"
        Me.ExpandMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.ExpandMenuItem.Text = "Expand"
        Me.ExpandMenuItem.ToolTipText = "Contrast and Noise Reject"
        '
        'HideToolStripMenuItem1
        '
        Me.HideToolStripMenuItem1.CheckOnClick = True
        Me.HideToolStripMenuItem1.Name = "HideToolStripMenuItem1"
        Me.HideToolStripMenuItem1.Size = New System.Drawing.Size(153, 22)
        Me.HideToolStripMenuItem1.Text = "Hide Spectrum"
        '
        'NotchMenuItem
        '
        Me.NotchMenuItem.CheckOnClick = True
        Me.NotchMenuItem.Name = "NotchMenuItem"
        Me.NotchMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.NotchMenuItem.Text = "Notch"
        Me.NotchMenuItem.Visible = False
        '
        'Nlimit
        '
        Me.Nlimit.CheckOnClick = True
        Me.Nlimit.Name = "Nlimit"
        Me.Nlimit.Size = New System.Drawing.Size(153, 22)
        Me.Nlimit.Text = "Un-Noise"
        Me.Nlimit.ToolTipText = "Peak limiter"
        Me.Nlimit.Visible = False
        '
        'Average
        '
        Me.Average.Checked = True
        Me.Average.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Average.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Av1, Me.Av2, Me.NoAve})
        Me.Average.Name = "Average"
        Me.Average.Size = New System.Drawing.Size(153, 22)
        Me.Average.Text = "Average"
        Me.Average.Visible = False
        '
        'Av1
        '
        Me.Av1.Checked = True
        Me.Av1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Av1.Name = "Av1"
        Me.Av1.Size = New System.Drawing.Size(144, 22)
        Me.Av1.Text = "Pixel Average"
        '
        'Av2
        '
        Me.Av2.Name = "Av2"
        Me.Av2.Size = New System.Drawing.Size(144, 22)
        Me.Av2.Text = "Low Pass"
        '
        'NoAve
        '
        Me.NoAve.Name = "NoAve"
        Me.NoAve.Size = New System.Drawing.Size(144, 22)
        Me.NoAve.Text = "(No Average)"
        '
        'ABLToolStripMenuItem1
        '
        Me.ABLToolStripMenuItem1.CheckOnClick = True
        Me.ABLToolStripMenuItem1.Name = "ABLToolStripMenuItem1"
        Me.ABLToolStripMenuItem1.Size = New System.Drawing.Size(153, 22)
        Me.ABLToolStripMenuItem1.Text = "ABL"
        Me.ABLToolStripMenuItem1.ToolTipText = "Auto Base Level"
        '
        'Peakn
        '
        Me.Peakn.Name = "Peakn"
        Me.Peakn.Size = New System.Drawing.Size(153, 22)
        Me.Peakn.Text = "Peak"
        Me.Peakn.ToolTipText = "Alternative to ABL," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "depends on displayed" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "character width."
        Me.Peakn.Visible = False
        '
        'ColourToolStripMenuItem1
        '
        Me.ColourToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GrayItem, Me.LightBlue, Me.BlueWhiteItem, Me.MultiItem, Me.SepItem, Me.SelColourItem})
        Me.ColourToolStripMenuItem1.Name = "ColourToolStripMenuItem1"
        Me.ColourToolStripMenuItem1.Size = New System.Drawing.Size(153, 22)
        Me.ColourToolStripMenuItem1.Text = "Colour"
        '
        'GrayItem
        '
        Me.GrayItem.CheckOnClick = True
        Me.GrayItem.Name = "GrayItem"
        Me.GrayItem.Size = New System.Drawing.Size(133, 22)
        Me.GrayItem.Text = "Gray"
        '
        'LightBlue
        '
        Me.LightBlue.CheckOnClick = True
        Me.LightBlue.Name = "LightBlue"
        Me.LightBlue.Size = New System.Drawing.Size(133, 22)
        Me.LightBlue.Text = "Light Blue"
        '
        'BlueWhiteItem
        '
        Me.BlueWhiteItem.CheckOnClick = True
        Me.BlueWhiteItem.Name = "BlueWhiteItem"
        Me.BlueWhiteItem.Size = New System.Drawing.Size(133, 22)
        Me.BlueWhiteItem.Text = "Blue/White"
        '
        'MultiItem
        '
        Me.MultiItem.CheckOnClick = True
        Me.MultiItem.Name = "MultiItem"
        Me.MultiItem.Size = New System.Drawing.Size(133, 22)
        Me.MultiItem.Text = "Multi"
        '
        'SepItem
        '
        Me.SepItem.Name = "SepItem"
        Me.SepItem.Size = New System.Drawing.Size(130, 6)
        '
        'SelColourItem
        '
        Me.SelColourItem.CheckOnClick = True
        Me.SelColourItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChoseItem})
        Me.SelColourItem.Name = "SelColourItem"
        Me.SelColourItem.Size = New System.Drawing.Size(133, 22)
        Me.SelColourItem.Text = "Selected"
        '
        'ChoseItem
        '
        Me.ChoseItem.Name = "ChoseItem"
        Me.ChoseItem.Size = New System.Drawing.Size(118, 22)
        Me.ChoseItem.Text = "Chooser"
        '
        'FFTWindowMenuItem
        '
        Me.FFTWindowMenuItem.Checked = True
        Me.FFTWindowMenuItem.CheckOnClick = True
        Me.FFTWindowMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FFTWindowMenuItem.Name = "FFTWindowMenuItem"
        Me.FFTWindowMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.FFTWindowMenuItem.Text = "FFT Window"
        Me.FFTWindowMenuItem.ToolTipText = "Hamming..."
        Me.FFTWindowMenuItem.Visible = False
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(52, 20)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'ErrorsToolStripMenuItem
        '
        Me.ErrorsToolStripMenuItem.Name = "ErrorsToolStripMenuItem"
        Me.ErrorsToolStripMenuItem.Size = New System.Drawing.Size(49, 20)
        Me.ErrorsToolStripMenuItem.Text = "Errors"
        Me.ErrorsToolStripMenuItem.Visible = False
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.recButton)
        Me.Panel2.Controls.Add(Me.StopButton)
        Me.Panel2.Controls.Add(Me.rdwavButton)
        Me.Panel2.Controls.Add(Me.rdLineButton)
        Me.Panel2.Location = New System.Drawing.Point(661, 240)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(92, 95)
        Me.Panel2.TabIndex = 14
        '
        'recButton
        '
        Me.recButton.Location = New System.Drawing.Point(7, 6)
        Me.recButton.Name = "recButton"
        Me.recButton.Size = New System.Drawing.Size(75, 23)
        Me.recButton.TabIndex = 16
        Me.recButton.Text = "Record"
        Me.recButton.UseVisualStyleBackColor = True
        Me.recButton.Visible = False
        '
        'InvLabel
        '
        Me.InvLabel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.InvLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.InvLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InvLabel.Location = New System.Drawing.Point(42, 29)
        Me.InvLabel.Name = "InvLabel"
        Me.InvLabel.Size = New System.Drawing.Size(41, 15)
        Me.InvLabel.TabIndex = 3
        Me.InvLabel.Text = "Norm"
        Me.InvLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MuteLabel
        '
        Me.MuteLabel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.MuteLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MuteLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MuteLabel.Location = New System.Drawing.Point(42, 6)
        Me.MuteLabel.Name = "MuteLabel"
        Me.MuteLabel.Size = New System.Drawing.Size(41, 15)
        Me.MuteLabel.TabIndex = 2
        Me.MuteLabel.Text = "Narw"
        Me.MuteLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'speedlabel
        '
        Me.speedlabel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.speedlabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.speedlabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.speedlabel.Location = New System.Drawing.Point(42, 53)
        Me.speedlabel.Name = "speedlabel"
        Me.speedlabel.Size = New System.Drawing.Size(41, 15)
        Me.speedlabel.TabIndex = 4
        Me.speedlabel.Text = "-  x1  +"
        Me.speedlabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'WidthLabel
        '
        Me.WidthLabel.AutoSize = True
        Me.WidthLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WidthLabel.Location = New System.Drawing.Point(4, 54)
        Me.WidthLabel.Name = "WidthLabel"
        Me.WidthLabel.Size = New System.Drawing.Size(27, 13)
        Me.WidthLabel.TabIndex = 7
        Me.WidthLabel.Text = "Fast"
        Me.ToolTip1.SetToolTip(Me.WidthLabel, "Character width")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Disply"
        Me.ToolTip1.SetToolTip(Me.Label3, "USB/LSB")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Audio"
        Me.ToolTip1.SetToolTip(Me.Label1, "Sidetone")
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.WidthLabel)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.Label1)
        Me.Panel4.Controls.Add(Me.MuteLabel)
        Me.Panel4.Controls.Add(Me.speedlabel)
        Me.Panel4.Controls.Add(Me.InvLabel)
        Me.Panel4.Location = New System.Drawing.Point(661, 157)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(92, 79)
        Me.Panel4.TabIndex = 15
        '
        'ColorDialog1
        '
        Me.ColorDialog1.Color = System.Drawing.Color.Yellow
        '
        'pctlabel
        '
        Me.pctlabel.AutoSize = True
        Me.pctlabel.Location = New System.Drawing.Point(14, 338)
        Me.pctlabel.Name = "pctlabel"
        Me.pctlabel.Size = New System.Drawing.Size(0, 13)
        Me.pctlabel.TabIndex = 16
        '
        'Form1
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(765, 353)
        Me.Controls.Add(Me.pctlabel)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(775, 385)
        Me.MinimumSize = New System.Drawing.Size(775, 385)
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "lorvivio v1.0"
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.TrackBar2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rdLineButton As System.Windows.Forms.Button
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents rdwavButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TrackBar2 As System.Windows.Forms.TrackBar
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer0 As System.Windows.Forms.Timer
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SoundcardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents SettingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScrollMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ABLToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HideToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InverseMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowTimeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FFTWindowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpandMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TickerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents speedlabel As System.Windows.Forms.Label
    Friend WithEvents GainLabel As System.Windows.Forms.Label
    Friend WithEvents InvLabel As System.Windows.Forms.Label
    Friend WithEvents MuteLabel As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents WidthLabel As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Average As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MDStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents recButton As System.Windows.Forms.Button
    Friend WithEvents ColourToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LightBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BlueWhiteItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GrayItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotchMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents SepItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ErrorsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AttCB As System.Windows.Forms.CheckBox
    Friend WithEvents MultiItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelColourItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Av2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoAve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Av1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChoseItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Peakn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Nlimit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pctlabel As System.Windows.Forms.Label
    Friend WithEvents MakeMessage As System.Windows.Forms.ToolStripMenuItem

End Class
