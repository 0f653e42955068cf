' Stand-in for AForge.Video and AForge.Video.DirectShow (not served here): one camera. Its
' frames are pictures it draws (a moving bar, the frame number and the time), 25 a second on its
' own thread, at the resolution asked for; only the members clsAFVideo calls.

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
            ' The category is ignored and the list always holds this one fixed device, whereas
            ' AForge enumerates the DirectShow devices of that category.
            Add(New FilterInfo With {.Name = "Stand-in Camera", .MonikerString = "@device:stand-in\camera0"})
        End Sub
    End Class

    Public Class VideoCapabilities
        Public Property FrameSize As Size
        Public Property AverageFrameRate As Integer
    End Class

    Public Class VideoCaptureDevice
        Public Event NewFrame As NewFrameEventHandler
        Public Property VideoResolution As VideoCapabilities
        ''' <summary>
        ''' A fixed pair, 320x240 and 640x480 at 25 frames a second, where AForge reads the
        ''' capabilities the device reports.
        ''' </summary>
        Public ReadOnly Property VideoCapabilities As VideoCapabilities() = {New VideoCapabilities With {.FrameSize = New Size(320, 240), .AverageFrameRate = 25}, New VideoCapabilities With {.FrameSize = New Size(640, 480), .AverageFrameRate = 25}}
        Public ReadOnly Property Source As String
        Private worker As Threading.Thread
        Private stopping As Boolean
        Public Sub New(moniker As String)
            Source = moniker
        End Sub
        Public ReadOnly Property IsRunning As Boolean
            Get
                Return worker IsNot Nothing AndAlso worker.IsAlive
            End Get
        End Property
        Public Sub Start()
            If IsRunning Then Return
            stopping = False
            worker = New Threading.Thread(AddressOf Capture) With {.IsBackground = True}
            worker.Start()
        End Sub
        Private Sub Capture()
            Dim size As Size = If(VideoResolution, VideoCapabilities(0)).FrameSize
            Dim n As Integer = 0
            Do Until stopping
                Using frame As New Bitmap(size.Width, size.Height), g As Graphics = Graphics.FromImage(frame)
                    g.Clear(Color.DarkSlateBlue)
                    g.FillRectangle(Brushes.Orange, n * 4 Mod size.Width, 0, size.Width \ 8, size.Height)
                    g.DrawString($"{Source}{vbCrLf}frame {n}{vbCrLf}{Date.Now:HH:mm:ss.ff}", SystemFonts.DefaultFont, Brushes.White, 8, 8)
                    RaiseEvent NewFrame(Me, New NewFrameEventArgs(frame))
                End Using
                n += 1
                Threading.Thread.Sleep(40)
            Loop
        End Sub
        Public Sub SignalToStop()
            stopping = True
        End Sub
        Public Sub WaitForStop()
            SignalToStop()
            worker?.Join()
        End Sub
    End Class
End Namespace
