Imports System.IO
Imports System.Threading

''' <summary>
''' Runs every test body on one long-lived thread, which owns all the forms, and pumps its messages.
''' Modal dialogs are answered from a timer while the call that opened them waits.
''' </summary>
Friend Module Ui
    Private ReadOnly work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private worker As Thread
    Private ReadOnly answerers As New List(Of System.Windows.Forms.Timer)
    ''' <summary>
    ''' Caption and text of the last message box that MessageAnswer closed, as "caption: text".
    ''' </summary>
    Friend Message As String = ""
    ''' <summary>
    ''' How long a test body may run before the modal dialogs it waits on are cancelled and it fails.
    ''' </summary>
    Private Const BodySeconds As Integer = 120

    Friend Sub Run(ByVal body As Action)
        Dim name As String = NUnit.Framework.TestContext.CurrentContext.Test.FullName
        SyncLock work
            If worker Is Nothing Then
                worker = New Thread(Sub()
                                        For Each a As Action In work.GetConsumingEnumerable()
                                            a()
                                        Next
                                    End Sub)
                worker.IsBackground = True
                worker.SetApartmentState(ApartmentState.STA)
                ' The worker must not take on the first test's context, where NUnit would record every
                ' later test's assertions.
                Using ExecutionContext.SuppressFlow()
                    worker.Start()
                End Using
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            work.Add(Sub()
                         ' Past the time, this timer (which ticks inside any modal loop) cancels each modal
                         ' dialog still open, every second until the body ends.
                         Dim late As String = Nothing
                         Dim limit As New System.Windows.Forms.Timer With {.Interval = BodySeconds * 1000}
                         AddHandler limit.Tick, Sub()
                                                    limit.Interval = 1000
                                                    late &= ""
                                                    For Each d As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Modal).ToArray()
                                                        late &= " """ & d.Text & """"
                                                        d.DialogResult = DialogResult.Cancel
                                                    Next
                                                End Sub
                         limit.Start()
                         Try
                             Message = ""
                             ' A fresh NUnit context for each body, so no assertion is counted in another test.
                             Using New NUnit.Framework.Internal.TestExecutionContext.IsolatedContext()
                                 body()
                             End Using
                         Catch ex As Exception
                             failure = ex
                         End Try
                         limit.Dispose()
                         If late IsNot Nothing Then failure = New AssertionException(name & " still ran after " & BodySeconds & " s; dialogs cancelled:" & late)
                         For Each t As System.Windows.Forms.Timer In answerers
                             t.Dispose()
                         Next
                         answerers.Clear()
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Pumps messages until the condition holds or the time runs out; returns the condition.
    ''' </summary>
    Friend Function Pump(ByVal until As Func(Of Boolean), Optional ByVal seconds As Double = 20) As Boolean
        Dim stopAt As DateTime = DateTime.UtcNow.AddSeconds(seconds)
        Do
            If until() Then Return True
            If DateTime.UtcNow > stopAt Then Return False
            Application.DoEvents()
            Thread.Sleep(5)
        Loop
    End Function

    ''' <summary>
    ''' Hands each form that opens (or shows again) from now on to the next of acts, run from the message loop (not
    ''' the timer's tick) so that an act may itself open a dialog.
    ''' </summary>
    Friend Sub WhenDialog(ByVal ParamArray acts() As Action(Of Form))
        Dim known As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim pending As New Queue(Of Action(Of Form))(acts)
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               known.RemoveAll(Function(f) Not f.Visible)
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                   If pending.Count > 0 AndAlso Not known.Contains(f) AndAlso f.Visible Then
                                       known.Add(f)
                                       Dim act As Action(Of Form) = pending.Dequeue()
                                       f.BeginInvoke(Sub() act(f))
                                   End If
                               Next
                               If pending.Count = 0 Then t.Stop()
                           End Sub
        answerers.Add(t)
        t.Start()
    End Sub

    ''' <summary>
    ''' Answers a file dialog with a path, as a user types it and presses Open or Save.
    ''' </summary>
    Friend Function FileAnswer(ByVal file As String) As Action(Of Form)
        Return Sub(f)
                   AllControls(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   AllControls(f).OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function

    Friend Function MessageAnswer() As Action(Of Form)
        Return Sub(f)
                   Dim text As Object = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                   Message = f.Text & ": " & CStr(text)
                   ' Its OK button, as a user presses it: Mono ignores Close while another modal form is the active one.
                   AllControls(f).OfType(Of Button)().First().PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Raises a control's protected event (OnClick, OnMouseEnter, OnMouseWheel, OnSizeChanged...) as the
    ''' user's mouse or the window manager would.
    ''' </summary>
    Friend Sub Raise(ByVal c As Control, ByVal what As String, Optional ByVal x As Integer = 0, Optional ByVal y As Integer = 0, Optional ByVal delta As Integer = 0)
        Dim args As EventArgs = New MouseEventArgs(MouseButtons.Left, 1, x, y, delta)
        If what = "OnMouseEnter" Or what = "OnSizeChanged" Then args = EventArgs.Empty
        GetType(Control).GetMethod(what, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {args})
    End Sub

    ''' <summary>
    ''' Clicks the last menu item of the path after opening the menus before it, as a user does (Mono
    ''' only checks a CheckOnClick item whose menu is open).
    ''' </summary>
    Friend Sub Pick(ByVal ParamArray path() As ToolStripMenuItem)
        For Each menu As ToolStripMenuItem In path.Take(path.Length - 1)
            menu.ShowDropDown()
        Next
        path.Last().PerformClick()
    End Sub

    Friend Iterator Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        For Each child As Control In c.Controls
            Yield child
            For Each grand As Control In AllControls(child)
                Yield grand
            Next
        Next
    End Function
End Module

''' <summary>
''' Test data: 16-bit .wav files made in a folder of the run's own, and the level of a frequency.
''' </summary>
Friend Module Wav
    Friend ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "wavtests-" & Diagnostics.Process.GetCurrentProcess().Id)).FullName

    ''' <summary>
    ''' A sine of freq Hz, the same on every channel, interleaved.
    ''' </summary>
    Friend Function Tone(ByVal rate As Integer, ByVal seconds As Double, ByVal freq As Double, Optional ByVal channels As Integer = 1, Optional ByVal amplitude As Double = 8000) As Short()
        Dim n As Integer = CInt(rate * seconds)
        Dim s(n * channels - 1) As Short
        For i As Integer = 0 To n - 1
            For c As Integer = 0 To channels - 1
                s(i * channels + c) = CShort(amplitude * Math.Sin(2 * Math.PI * freq * i / rate))
            Next
        Next
        Return s
    End Function

    ''' <summary>
    ''' Writes a PCM .wav into Folder and returns its path; bits goes into the header only.
    ''' </summary>
    Friend Function Write(ByVal name As String, ByVal rate As Integer, ByVal samples As Short(), Optional ByVal channels As Short = 1, Optional ByVal bits As Short = 16) As String
        Dim file As String = Path.Combine(Folder, name)
        Using w As New BinaryWriter(New FileStream(file, FileMode.Create))
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + samples.Length * 2) : w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
            w.Write(16) : w.Write(CShort(1)) : w.Write(channels) : w.Write(rate) : w.Write(rate * channels * bits \ 8)
            w.Write(CShort(channels * bits \ 8)) : w.Write(bits) : w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(samples.Length * 2)
            For Each v As Short In samples
                w.Write(v)
            Next
        End Using
        Return file
    End Function

    ''' <summary>
    ''' The 16-bit samples after the 44-byte header, skipping skip bytes of them.
    ''' </summary>
    Friend Function Samples(ByVal file As String, Optional ByVal skip As Long = 0) As Short()
        Dim b() As Byte
        Using r As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            b = New Byte(CInt(r.Length) - 1) {}
            r.Read(b, 0, b.Length)
        End Using
        Dim s(CInt((b.Length - 44 - skip) \ 2) - 1) As Short
        Buffer.BlockCopy(b, CInt(44 + skip), s, 0, s.Length * 2)
        Return s
    End Function

    ''' <summary>
    ''' Amplitude of the freq Hz component (Goertzel), comparable between frequencies.
    ''' </summary>
    Friend Function Level(ByVal s As Short(), ByVal rate As Integer, ByVal freq As Double) As Double
        Dim w As Double = 2 * Math.Cos(2 * Math.PI * freq / rate), s1, s2 As Double
        For Each v As Short In s
            Dim s0 As Double = v + w * s1 - s2
            s2 = s1 : s1 = s0
        Next
        Return Math.Sqrt(Math.Max(0, s1 * s1 + s2 * s2 - w * s1 * s2)) * 2 / Math.Max(1, s.Length)
    End Function

    ''' <summary>
    ''' The row of the brightest pixel (alpha times colour) in the newest column of a scrolling image
    ''' (the waterfall or the overview panel), whose next column to write is columnX.
    ''' </summary>
    Friend Function BrightestRow(ByVal waterfall As Drawing.Bitmap, ByVal columnX As Integer) As Integer
        Dim col As Integer = (columnX + waterfall.Width - 1) Mod waterfall.Width, best As Integer = -1, most As Integer = 0
        For y As Integer = 0 To waterfall.Height - 1
            Dim c As Drawing.Color = waterfall.GetPixel(col, y)
            If c.A * (CInt(c.R) + c.G + c.B) > most Then most = c.A * (CInt(c.R) + c.G + c.B) : best = y
        Next
        Return best
    End Function
End Module

''' <summary>
''' The program as a user has it: its main window, started the way My.Application starts it.
''' </summary>
Friend Module Program
    ''' <summary>
    ''' Where the sound-card stand-in writes the played audio for the whole run.
    ''' </summary>
    Friend ReadOnly AudioOut As String = Path.Combine(Wav.Folder, "audio-out.wav")

    ''' <summary>
    ''' Shows the main window once, in the exe's folder (where Form1_Load looks for winmm.net.dll),
    ''' and waits for the startup step (Timer0) to enable the buttons.
    ''' </summary>
    Friend Function Started() As Form1
        Dim f As Form1 = My.Forms.Form1
        If Not f.Visible Then
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
            Environment.SetEnvironmentVariable("WINMM_WAVEOUT", AudioOut)
            f.Show()
            Pump(Function() f.StopButton.Enabled)
        End If
        Return f
    End Function

    ''' <summary>
    ''' Whether the whole control lies inside the form's client area, where a user can click it.
    ''' </summary>
    Friend Function Inside(ByVal f As Form, ByVal c As Control) As Boolean
        Return f.ClientRectangle.Contains(f.RectangleToClient(c.RectangleToScreen(c.ClientRectangle)))
    End Function

    ''' <summary>
    ''' Plays a .wav through the .wav button, answering the file dialog and then any further
    ''' dialogs with more, and waits until playing has ended.
    ''' </summary>
    Friend Sub Play(ByVal f As Form1, ByVal file As String, ByVal ParamArray more() As Action(Of Form))
        WhenDialog({FileAnswer(file)}.Concat(more).ToArray())
        f.rdwavButton.PerformClick()
        Pump(Function() Not f.Timer1.Enabled)
    End Sub
End Module
