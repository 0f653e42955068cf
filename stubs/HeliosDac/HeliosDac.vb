' Stand-in for ixdevio.HeliosDac (the Helios laser DAC driver, absent here): one Helios DAC on
' USB. It is ready when polled, unless it is closed or still scanning the last frame it was
' written (its points at its point rate). Everything it is sent is kept, one CSV row per call, in
' HeliosDac.csv in the temp folder ($TMPDIR): "open" when the devices are opened (the record starts
' anew), "shutter" (closed True/False), "stop", "close", and "frame" rows holding the device,
' point rate, flags, point count and then X,Y,Red,Green,Blue,Intensity of each point.
Imports System.IO

Public Structure HeliosPoint
    Public X As UShort
    Public Y As UShort
    Public Red As Byte
    Public Green As Byte
    Public Blue As Byte
    Public Intensity As Byte

    Public Sub New(x As UShort, y As UShort, red As Byte, green As Byte, blue As Byte, intensity As Byte)
        Me.X = x : Me.Y = y : Me.Red = red : Me.Green = green : Me.Blue = blue : Me.Intensity = intensity
    End Sub

    Public Shared ReadOnly Property CSVHeader As String
        Get
            Return "X,Y,Red,Green,Blue,Intensity"
        End Get
    End Property

    Public ReadOnly Property CSV As String
        Get
            Return $"{X},{Y},{Red},{Green},{Blue},{Intensity}"
        End Get
    End Property
End Structure

Public Class HeliosDevice
    Private ReadOnly _controller As HeliosController
    Private ReadOnly _index As Integer

    Friend Sub New(controller As HeliosController, index As Integer)
        _controller = controller
        _index = index
    End Sub

    Public Function GetName() As String
        Return _controller.GetName(_index)
    End Function

    Public Function GetFirmwareVersion() As Integer
        Return _controller.GetFirmwareVersion(_index)
    End Function
End Class

Public Class HeliosController
    Public Shared ReadOnly RecordFile As String = Path.Combine(Path.GetTempPath(), "HeliosDac.csv")
    Private Shared ReadOnly _lock As New Object
    Private _open As Boolean
    Private ReadOnly _clock As Stopwatch = Stopwatch.StartNew
    Private _busyUntil As Double

    Private Sub Record(row As String)
        SyncLock _lock
            File.AppendAllText(RecordFile, $"{Now:HH:mm:ss.fff},{row}{Environment.NewLine}")
        End SyncLock
    End Sub

    ''' <summary>Opens the one DAC and starts a new record; returns the number of devices.</summary>
    Public Function OpenDevices() As Integer
        SyncLock _lock
            File.WriteAllText(RecordFile, "")
        End SyncLock
        _open = True
        Record("open,1")
        Return 1
    End Function

    Public Function CloseDevices() As Integer
        If _open Then Record("close")
        _open = False
        Return 0
    End Function

    Public Function GetName(index As Integer) As String
        Return $"Helios {index + 1}"
    End Function

    Public Function GetFirmwareVersion(index As Integer) As Integer
        Return 6
    End Function

    ''' <summary>1 when the DAC is ready for a frame, 0 when it is closed or still scanning.</summary>
    Public Function DeviceStatus(index As Integer) As Integer
        Return If(_open AndAlso _clock.Elapsed.TotalSeconds >= _busyUntil, 1, 0)
    End Function

    Public Function GetDevice(index As Integer) As HeliosDevice
        Return New HeliosDevice(Me, index)
    End Function

    Public Function SetShutter(index As Integer, closed As Boolean) As Integer
        Record($"shutter,{index},{closed}")
        Return 1
    End Function

    Public Function WriteFrame(index As Integer, pps As Integer, points As HeliosPoint(), flags As Integer) As Integer
        If Not _open Then Return -1
        _busyUntil = _clock.Elapsed.TotalSeconds + points.Length / pps
        Record($"frame,{index},{pps},{flags},{points.Length}," & String.Join(",", points.Select(Function(p) p.CSV)))
        Return 1
    End Function

    Public Function StopOutput(index As Integer) As Integer
        Record($"stop,{index}")
        Return 1
    End Function
End Class
