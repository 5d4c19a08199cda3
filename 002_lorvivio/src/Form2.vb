' Shows a settings dialog that lists the installed wave input and output devices, restores the
' saved device choices, sample rate, channel mode and options from My.Settings, and then sets the
' init flag. Most change handlers only enable the Save button. The rate and CheckBox1 handlers act
' only once init is set, and CheckBox1 writes its setting at once. Save copies the list positions
' and options back into My.Settings, masks two stored values, and tells the user in the main
' form's caption to restart.
Imports WinMM

Public Class Form2
    ''' <summary>
    ''' init stays False while Shown fills the controls, so selection events raised by that filling
    ''' neither enable Save nor set the labels; is44 holds the chosen rate until Save writes it.
    ''' </summary>
    Private init, is44 As Boolean

    Private Sub Form2_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ToolTip1.SetToolTip(SaveButton, "Restart for change")
        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        CheckBox1.Checked = My.Settings.above
        If My.Settings.Is44kHz Then
            is44 = True
            Rb44.Checked = True
        Else
            is44 = False
            Rb48.Checked = True
        End If
        Dim iCount As Short, x As Integer
        Dim stCard As WinMM.WaveInDeviceCaps = New WaveInDeviceCaps

        iCount = WaveIn.Devices.Count  ' Quantity of devices installed
        x = 0
        For x = 0 To iCount - 1
            stCard = WaveIn.Devices.Item(x)  ' Getting Information for Capture Devices (x)
            ' An unnamed device still gets an entry, so list position stays equal to the device
            ' index stored in WaveInDevice.
            If stCard.Name = "" Then
                ListBox1.Items.Add("?" & x.ToString)
            Else ListBox1.Items.Add(stCard.Name)
            End If

        Next
        ' A saved index past the end of the current device list falls back to device 0; an empty
        ' list keeps no selection.
        If My.Settings.WaveInDevice < iCount Then
            iCount = My.Settings.WaveInDevice
        Else
            iCount = 0
        End If
        ' With a saved index of 3 and only two devices, iCount becomes 0 and the first device is
        ' selected; the handler sees init still False, so Label1 is not set here.
        If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = iCount


        Dim oCount As Short
        Dim oCard As WinMM.WaveOutDeviceCaps = New WaveOutDeviceCaps

        oCount = WaveOut.Devices.Count  ' Quantity of devices installed
        For x = 0 To oCount - 1
            oCard = WaveOut.Devices.Item(x)  ' Getting Information for Playback Devices (x)
            ' Same placeholder as for input devices, so the list index matches the index stored in
            ' WaveOutDevice.
            If oCard.Name = "" Then
                ListBox2.Items.Add("?" & x.ToString)
            Else ListBox2.Items.Add(oCard.Name)
            End If
        Next
        If My.Settings.WaveOutDevice < oCount Then
            oCount = My.Settings.WaveOutDevice
        Else
            oCount = 0
        End If
        If ListBox2.Items.Count > 0 Then ListBox2.SelectedIndex = oCount

        ' When difference mode is saved, Leftrb and rightrb keep whatever state the designer gave
        ' them.
        If My.Settings.isdiff Then
            Diffrb.Checked = True
        Else Leftrb.Checked = My.Settings.isleft
            rightrb.Checked = Not My.Settings.isleft
        End If
        aspngcb.Checked = My.Settings.aspng
        ' Whether Panel2 can be used follows Form1.allowdcs, read from the default Form1 instance.
        Panel2.Enabled = Form1.allowdcs
        ' Save starts disabled because nothing has changed yet; the SelectedIndex assignments
        ' above could not enable it while init was False.
        SaveButton.Enabled = False
        init = True
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If init Then
            Label1.Text = ListBox1.SelectedItem.ToString
            SaveButton.Enabled = True
        End If
    End Sub

    Private Sub ListBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.SelectedIndexChanged
        If init Then
            Label2.Text = ListBox2.SelectedItem.ToString
            SaveButton.Enabled = True
        End If
    End Sub

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        If init Then
            With My.Settings
                .WaveOutDevice = ListBox2.SelectedIndex
                .WaveInDevice = ListBox1.SelectedIndex
                .Is44kHz = is44
                .aspng = aspngcb.Checked
                ' The left/right choice is written only when difference mode is off, so the
                ' earlier isleft value survives a switch to difference mode.
                If Diffrb.Checked Then
                    .isdiff = True
                Else .isdiff = False
                    If Leftrb.Checked Then
                        .isleft = True
                    Else .isleft = False
                    End If
                End If
                ' And 2047 keeps the low 11 bits, so a stored 2500 becomes 452 (2500 minus 2048).
                .Settings = My.Settings.Settings And 2047  ' without volume
                .stell = My.Settings.stell And 2047
            End With
            Form1.Text = "New settings; Exit and restart program for changes" 'need restart
        End If
        Me.Close()
    End Sub

    Private Sub CancellButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancellButton.Click
        Me.Close()
    End Sub


    Private Sub Rb48_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rb48.Click
        If init Then
            is44 = False
            SaveButton.Enabled = True
        End If
    End Sub

    Private Sub CheckBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
        If init Then
            ' Unlike the other options, this one reaches My.Settings at the click, so Cancel does
            ' not undo it.
            My.Settings.above = CheckBox1.Checked
            SaveButton.Enabled = True
        End If
    End Sub

    Private Sub Rb44_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rb44.Click
        If init Then
            is44 = True
            SaveButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' These option handlers do not check init, and the option values are read only when Save is
    ''' clicked.
    ''' </summary>
    Private Sub Leftrb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Leftrb.Click
        SaveButton.Enabled = True
    End Sub

    Private Sub rightrb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rightrb.Click
        SaveButton.Enabled = True
    End Sub

    Private Sub Diffrb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Diffrb.Click
        SaveButton.Enabled = True
    End Sub

    Private Sub aspngcb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aspngcb.Click
        SaveButton.Enabled = True
    End Sub
End Class
