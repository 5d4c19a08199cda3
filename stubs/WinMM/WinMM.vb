' STAND-IN for the sound card: a plain replacement of the .NET wrapper of winmm.dll (winmm.net.dll)
' that the programs call, with only the members they use. It has one input and one output device.
' WaveIn, once started, raises DataReady in real time, one buffer of BufferSize frames every
' BufferSize / rate seconds, taken from the data chunk of the .wav named by the environment variable
' WINMM_WAVEIN (silence when it is unset or has ended). WaveOut plays each written buffer for its real
' duration while not paused, appends it, scaled by Volume, to the .wav named by WINMM_WAVEOUT when set,
' then raises MessageReceived with WriteDone. Events come from a timer thread, like the real callbacks.
Imports System.Collections.Generic
Imports System.IO
Imports System.Threading

Public Enum WaveFormatTag As Short
    Pcm = 1
End Enum

Public Enum WaveOutMessage
    WriteDone = &H3BD
End Enum

Public Structure Volume
    Public Left As Single
    Public Right As Single
End Structure

Public Class WaveFormat
    Public FormatTag As WaveFormatTag
    Public Channels As Short
    Public BitsPerSample As Short
    Public SamplesPerSecond As Integer

    Friend ReadOnly Property BytesPerSecond As Integer
        Get
            Return SamplesPerSecond * Channels * (BitsPerSample \ 8)
        End Get
    End Property
End Class

Public Class WaveInDeviceCaps
    Public ReadOnly Property Name As String = "Stand-in input"
End Class

Public Class WaveOutDeviceCaps
    Public ReadOnly Property Name As String = "Stand-in output"
End Class

Public Class DataReadyEventArgs
    Inherits EventArgs
    Public ReadOnly Property Data As Byte()

    Friend Sub New(ByVal data As Byte())
        Me.Data = data
    End Sub
End Class

Public Class WaveOutMessageReceivedEventArgs
    Inherits EventArgs
    Public ReadOnly Property Message As WaveOutMessage

    Friend Sub New(ByVal message As WaveOutMessage)
        Me.Message = message
    End Sub
End Class

''' <summary>
''' What both devices share: the opened format and a 10 ms timer on a thread-pool thread that hands
''' Tick the seconds since the clock started. Ticks never overlap, and none runs after StopTimer.
''' </summary>
Public MustInherit Class WaveDevice
    Protected Format As WaveFormat
    Private _timer As Timer
    Private ReadOnly _tickLock As New Object
    Private ReadOnly _clock As New Diagnostics.Stopwatch

    Public Function SupportsFormat(ByVal format As WaveFormat) As Boolean
        Return format.FormatTag = WaveFormatTag.Pcm AndAlso format.BitsPerSample = 16
    End Function

    Public Overridable Sub Open(ByVal format As WaveFormat)
        Me.Format = format
    End Sub

    Protected Sub StartTimer()
        SyncLock _tickLock
            _clock.Restart()
            If _timer Is Nothing Then _timer = New Timer(AddressOf OnTick, Nothing, 10, 10)
        End SyncLock
    End Sub

    Protected Sub StopTimer()
        SyncLock _tickLock
            If _timer IsNot Nothing Then _timer.Dispose()
            _timer = Nothing
        End SyncLock
    End Sub

    Private Sub OnTick(ByVal state As Object)
        If Not Monitor.TryEnter(_tickLock) Then Return
        Try
            If _timer IsNot Nothing Then Tick(_clock.Elapsed.TotalSeconds)
        Finally
            Monitor.Exit(_tickLock)
        End Try
    End Sub

    Protected MustOverride Sub Tick(ByVal seconds As Double)

    Public MustOverride Sub [Stop]()

    Public Overridable Sub Close()
        [Stop]()
        StopTimer()
    End Sub
End Class

Public Class WaveIn
    Inherits WaveDevice
    Public Shared ReadOnly Property Devices As New List(Of WaveInDeviceCaps) From {New WaveInDeviceCaps}
    Public Property BufferSize As Integer = 4096
    Public Property BufferQueueSize As Integer
    Public Event DataReady As EventHandler(Of DataReadyEventArgs)
    Private _source As FileStream
    Private _left As Long
    Private _sent As Long

    Public Sub New(ByVal device As Integer)
    End Sub

    Public Sub Start()
        Dim name As String = Environment.GetEnvironmentVariable("WINMM_WAVEIN")
        _sent = 0
        _left = 0
        If Not String.IsNullOrEmpty(name) Then
            _source = New FileStream(name, FileMode.Open, FileAccess.Read, FileShare.Read)
            FindData()
        End If
        StartTimer()
    End Sub

    ''' <summary>
    ''' Skips the RIFF header and every chunk before "data", leaving _left as the data size.
    ''' </summary>
    Private Sub FindData()
        Dim head(11) As Byte
        _source.Read(head, 0, 12)
        Do While _source.Read(head, 0, 8) = 8
            _left = BitConverter.ToUInt32(head, 4)
            If Text.Encoding.ASCII.GetString(head, 0, 4) = "data" Then Exit Sub
            _source.Seek(_left + (_left And 1), SeekOrigin.Current)
        Loop
        _left = 0
    End Sub

    Protected Overrides Sub Tick(ByVal seconds As Double)
        Do While _sent < seconds * Format.SamplesPerSecond / BufferSize
            Dim data(BufferSize * Format.Channels * (Format.BitsPerSample \ 8) - 1) As Byte
            Dim got As Integer = 0, n As Integer = 1
            Do While _left > 0 AndAlso got < data.Length AndAlso n > 0
                n = _source.Read(data, got, CInt(Math.Min(data.Length - got, _left)))
                got += n
                _left -= n
            Loop
            _sent += 1
            RaiseEvent DataReady(Me, New DataReadyEventArgs(data))
        Loop
    End Sub

    Public Overrides Sub [Stop]()
        StopTimer()
        If _source IsNot Nothing Then _source.Close()
        _source = Nothing
        _left = 0
    End Sub
End Class

Public Class WaveOut
    Inherits WaveDevice
    Public Shared ReadOnly Property Devices As New List(Of WaveOutDeviceCaps) From {New WaveOutDeviceCaps}
    Public Property Volume As Volume = New Volume With {.Left = 1, .Right = 1}
    Public Event MessageReceived As EventHandler(Of WaveOutMessageReceivedEventArgs)
    Private ReadOnly _queue As New Queue(Of Byte())
    Private _paused As Boolean
    ''' <summary>
    ''' Clock time at which the buffer at the head of the queue began to play; -1 while none plays.
    ''' </summary>
    Private _headStart As Double = -1
    Private _record As FileStream
    Private _recorded As Long

    Public Sub New(ByVal device As Integer)
    End Sub

    Public Overrides Sub Open(ByVal format As WaveFormat)
        MyBase.Open(format)
        Dim name As String = Environment.GetEnvironmentVariable("WINMM_WAVEOUT")
        If Not String.IsNullOrEmpty(name) Then
            _record = New FileStream(name, FileMode.Create, FileAccess.Write, FileShare.Read)
            _recorded = 0
            Dim w As New BinaryWriter(_record)
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36) : w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
            w.Write(16) : w.Write(CShort(format.FormatTag)) : w.Write(format.Channels) : w.Write(format.SamplesPerSecond)
            w.Write(format.BytesPerSecond) : w.Write(CShort(format.Channels * format.BitsPerSample \ 8)) : w.Write(format.BitsPerSample)
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(0)
            w.Flush()
        End If
        StartTimer()
    End Sub

    Public Sub Pause()
        SyncLock _queue
            _paused = True
            _headStart = -1
        End SyncLock
    End Sub

    Public Sub [Resume]()
        SyncLock _queue
            _paused = False
        End SyncLock
    End Sub

    Public Sub Write(ByVal data As Byte())
        SyncLock _queue
            _queue.Enqueue(CType(data.Clone(), Byte()))
        End SyncLock
    End Sub

    Public Overrides Sub [Stop]()
        SyncLock _queue
            _queue.Clear()
            _headStart = -1
        End SyncLock
    End Sub

    Protected Overrides Sub Tick(ByVal seconds As Double)
        Dim done As New List(Of Byte())
        SyncLock _queue
            If _paused OrElse _queue.Count = 0 Then
                _headStart = -1
            Else
                If _headStart < 0 Then _headStart = seconds
                Do While _queue.Count > 0 AndAlso seconds - _headStart >= _queue.Peek().Length / Format.BytesPerSecond
                    _headStart += _queue.Peek().Length / Format.BytesPerSecond
                    done.Add(_queue.Dequeue())
                Loop
            End If
        End SyncLock
        For Each data As Byte() In done
            Save(data)
            RaiseEvent MessageReceived(Me, New WaveOutMessageReceivedEventArgs(WaveOutMessage.WriteDone))
        Next
    End Sub

    ''' <summary>
    ''' Appends the 16-bit samples, each channel scaled by its volume, and rewrites the two sizes so
    ''' the file is a whole .wav at every moment.
    ''' </summary>
    Private Sub Save(ByVal data As Byte())
        If _record Is Nothing Then Exit Sub
        Dim scaled(data.Length - 1) As Byte
        For i As Integer = 0 To data.Length - 2 Step 2
            Dim v As Single = If((i \ 2) Mod Format.Channels = 0, Volume.Left, Volume.Right)
            Dim s As Short = CShort(Math.Max(-32768, Math.Min(32767, BitConverter.ToInt16(data, i) * v)))
            scaled(i) = CByte(s And &HFF)
            scaled(i + 1) = CByte((s >> 8) And &HFF)
        Next
        _record.Seek(0, SeekOrigin.End)
        _record.Write(scaled, 0, scaled.Length)
        _recorded += scaled.Length
        _record.Seek(4, SeekOrigin.Begin)
        _record.Write(BitConverter.GetBytes(CInt(36 + _recorded)), 0, 4)
        _record.Seek(40, SeekOrigin.Begin)
        _record.Write(BitConverter.GetBytes(CInt(_recorded)), 0, 4)
        _record.Flush()
    End Sub

    Public Overrides Sub Close()
        MyBase.Close()
        If _record IsNot Nothing Then _record.Close()
        _record = Nothing
    End Sub
End Class
