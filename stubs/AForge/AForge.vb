' Stand-in for AForge.Video and AForge.Video.DirectShow (not served here): one camera.
' TODO(issue 11): the camera's frames; for now only the members clsAFVideo calls.

Namespace Video
    Public Class NewFrameEventArgs
        Inherits EventArgs
        Public ReadOnly Property Frame As Bitmap
        Public Sub New(frame As Bitmap)
            Me.Frame = frame
        End Sub
    End Class
    Public Delegate Sub NewFrameEventHandler(sender As Object, eventArgs As NewFrameEventArgs)
End Namespace

Namespace Video.DirectShow
    Public Enum FilterCategory
        VideoInputDevice
    End Enum

    Public Class FilterInfo
        Public Property Name As String
        Public Property MonikerString As String
    End Class

    Public Class FilterInfoCollection
        Inherits List(Of FilterInfo)
        Public Sub New(category As FilterCategory)
        End Sub
    End Class

    Public Class VideoCapabilities
        Public Property FrameSize As Size
        Public Property AverageFrameRate As Integer
    End Class

    Public Class VideoCaptureDevice
        Public Event NewFrame As NewFrameEventHandler
        Public Property VideoResolution As VideoCapabilities
        Public ReadOnly Property VideoCapabilities As VideoCapabilities() = {}
        Public ReadOnly Property IsRunning As Boolean
        Public Sub New(moniker As String)
        End Sub
        Public Sub Start()
        End Sub
        Public Sub SignalToStop()
        End Sub
        Public Sub WaitForStop()
        End Sub
    End Class
End Namespace
