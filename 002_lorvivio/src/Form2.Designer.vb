<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Leftrb = New System.Windows.Forms.RadioButton()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CancellButton = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Rb48 = New System.Windows.Forms.RadioButton()
        Me.Rb44 = New System.Windows.Forms.RadioButton()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Diffrb = New System.Windows.Forms.RadioButton()
        Me.rightrb = New System.Windows.Forms.RadioButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.aspngcb = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(6, 29)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.ScrollAlwaysVisible = True
        Me.ListBox1.Size = New System.Drawing.Size(258, 56)
        Me.ListBox1.TabIndex = 0
        Me.ListBox1.TabStop = False
        '
        'ListBox2
        '
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.Location = New System.Drawing.Point(6, 116)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.ScrollAlwaysVisible = True
        Me.ListBox2.Size = New System.Drawing.Size(258, 56)
        Me.ListBox2.TabIndex = 1
        Me.ListBox2.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ListBox2)
        Me.Panel1.Controls.Add(Me.ListBox1)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(264, 180)
        Me.Panel1.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 100)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Output Device"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Input Device"
        '
        'Leftrb
        '
        Me.Leftrb.AutoSize = True
        Me.Leftrb.Location = New System.Drawing.Point(6, 6)
        Me.Leftrb.Name = "Leftrb"
        Me.Leftrb.Size = New System.Drawing.Size(43, 17)
        Me.Leftrb.TabIndex = 2
        Me.Leftrb.TabStop = True
        Me.Leftrb.Text = "Left"
        Me.Leftrb.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.SaveButton.Enabled = False
        Me.SaveButton.Location = New System.Drawing.Point(14, 4)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 22)
        Me.SaveButton.TabIndex = 8
        Me.SaveButton.Text = "Save"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'CancellButton
        '
        Me.CancellButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancellButton.Location = New System.Drawing.Point(14, 30)
        Me.CancellButton.Name = "CancellButton"
        Me.CancellButton.Size = New System.Drawing.Size(75, 22)
        Me.CancellButton.TabIndex = 9
        Me.CancellButton.Text = "Cancel"
        Me.CancellButton.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.CheckBox1)
        Me.Panel5.Controls.Add(Me.Label4)
        Me.Panel5.Controls.Add(Me.Rb48)
        Me.Panel5.Controls.Add(Me.Rb44)
        Me.Panel5.Location = New System.Drawing.Point(92, 198)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(69, 87)
        Me.Panel5.TabIndex = 4
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(6, 64)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(57, 17)
        Me.CheckBox1.TabIndex = 7
        Me.CheckBox1.Text = "Above"
        Me.ToolTip1.SetToolTip(Me.CheckBox1, "Check for Priority")
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = ".wav input"
        '
        'Rb48
        '
        Me.Rb48.AutoSize = True
        Me.Rb48.Location = New System.Drawing.Point(6, 28)
        Me.Rb48.Name = "Rb48"
        Me.Rb48.Size = New System.Drawing.Size(55, 17)
        Me.Rb48.TabIndex = 6
        Me.Rb48.TabStop = True
        Me.Rb48.Text = "48Khz"
        Me.ToolTip1.SetToolTip(Me.Rb48, "untested")
        Me.Rb48.UseVisualStyleBackColor = True
        '
        'Rb44
        '
        Me.Rb44.AutoSize = True
        Me.Rb44.Location = New System.Drawing.Point(6, 6)
        Me.Rb44.Name = "Rb44"
        Me.Rb44.Size = New System.Drawing.Size(55, 17)
        Me.Rb44.TabIndex = 5
        Me.Rb44.TabStop = True
        Me.Rb44.Text = "44Khz"
        Me.Rb44.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.Diffrb)
        Me.Panel4.Controls.Add(Me.rightrb)
        Me.Panel4.Controls.Add(Me.Leftrb)
        Me.Panel4.Location = New System.Drawing.Point(12, 198)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(69, 87)
        Me.Panel4.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.Panel4, "Line Input")
        '
        'Diffrb
        '
        Me.Diffrb.AutoSize = True
        Me.Diffrb.Location = New System.Drawing.Point(6, 51)
        Me.Diffrb.Name = "Diffrb"
        Me.Diffrb.Size = New System.Drawing.Size(42, 17)
        Me.Diffrb.TabIndex = 4
        Me.Diffrb.TabStop = True
        Me.Diffrb.Text = "L-R"
        Me.ToolTip1.SetToolTip(Me.Diffrb, "Differential (Transformer)")
        Me.Diffrb.UseVisualStyleBackColor = True
        '
        'rightrb
        '
        Me.rightrb.AutoSize = True
        Me.rightrb.Location = New System.Drawing.Point(6, 28)
        Me.rightrb.Name = "rightrb"
        Me.rightrb.Size = New System.Drawing.Size(50, 17)
        Me.rightrb.TabIndex = 3
        Me.rightrb.TabStop = True
        Me.rightrb.Text = "Right"
        Me.rightrb.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.CancellButton)
        Me.Panel3.Controls.Add(Me.SaveButton)
        Me.Panel3.Location = New System.Drawing.Point(172, 227)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(104, 58)
        Me.Panel3.TabIndex = 4
        '
        'aspngcb
        '
        Me.aspngcb.AutoSize = True
        Me.aspngcb.Location = New System.Drawing.Point(3, 3)
        Me.aspngcb.Name = "aspngcb"
        Me.aspngcb.Size = New System.Drawing.Size(88, 17)
        Me.aspngcb.TabIndex = 10
        Me.aspngcb.Text = ".PNG images"
        Me.ToolTip1.SetToolTip(Me.aspngcb, "Check to save images as .png" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "instead of  .jpg")
        Me.aspngcb.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.aspngcb)
        Me.Panel2.Location = New System.Drawing.Point(172, 198)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(104, 24)
        Me.Panel2.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.Panel2, "Double Click on Ticker" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to save Image.")
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(289, 295)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form2"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Select Audio Devices"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents CancellButton As System.Windows.Forms.Button
    Friend WithEvents Rb48 As System.Windows.Forms.RadioButton
    Friend WithEvents Rb44 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Leftrb As System.Windows.Forms.RadioButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Diffrb As System.Windows.Forms.RadioButton
    Friend WithEvents rightrb As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents aspngcb As System.Windows.Forms.CheckBox
End Class
