' Shows live frames from an AForge.NET DirectShow capture device in a WinForms PictureBox, and
' reports progress and errors through events and the inherited message stack. StartVideo checks
' the camera and first stops any running source through StopVideo. It then picks the capability
' whose frame size is closest to the PictureBox, attaches video_NewFrame and starts capture.
' video_NewFrame runs on the capture thread, copies each frame and posts it to the UI thread with
' BeginInvoke, where the bitmap shown before is disposed. The fields target, camera, _videoSource
' and previousPictureBoxImage are shared by these methods, and StopVideo clears the displayed
' image and marks the state stopped.
Imports System.Drawing.Imaging
Imports AForge.Video
Imports AForge.Video.DirectShow
Imports System.Windows.Forms

Public Class clsAFVideo
    Inherits lorvitroBase


#Region "EventHandlers"
    Public Event VideoError As EventHandler(Of String)
    Public Event VideoMessage As EventHandler(Of String)
    Public Event VideoStarted As EventHandler(Of VideoStartedEventArgs)
    Public Event VideoStopped As VideoStoppedEventHandler

    Public Class VideoStartedEventArgs
        Inherits EventArgs

        Public Sub New(cameraInfo As String)
            Me.CameraInfo = cameraInfo
        End Sub

        Public Property CameraInfo As String

    End Class

    Public Class VideoStoppedEventArgs
        Inherits EventArgs

        Public Sub New(wasCancelled As Boolean, wasDisposed As Boolean)
            Me.WasCancelled = wasCancelled
            Me.WasDisposed = wasDisposed
        End Sub

        Public Property WasCancelled As Boolean
        Public Property WasDisposed As Boolean

    End Class

    Delegate Sub VideoStoppedEventHandler(sender As Object, e As VideoStoppedEventArgs)

    ''' <summary>
    ''' Errors are always pushed to the inherited stack and raised. CallerMemberName fills
    ''' callerMember with the calling method's name, for example "video_NewFrame" for a frame error.
    ''' </summary>
    Protected Sub Raise_Event_VideoError(message As String, <System.Runtime.CompilerServices.CallerMemberName> Optional callerMember As String = "")
        Push(message, lorvitroMessage.eSeverity.msError, callerMember)
        RaiseEvent VideoError(Me, message)
    End Sub

    ''' <summary>
    ''' Trace messages are pushed and raised only when verbose is True; otherwise they are dropped
    ''' entirely.
    ''' </summary>
    Protected Sub Raise_Event_VideoMessage(message As String, <System.Runtime.CompilerServices.CallerMemberName> Optional callerMember As String = "")
        If Me.verbose Then
            Push(message, lorvitroMessage.eSeverity.msTrace, callerMember)
            RaiseEvent VideoMessage(Me, message)
        End If
    End Sub

    Protected Sub Raise_Event_VideoStarted(e As VideoStartedEventArgs)
        RaiseEvent VideoStarted(Me, e)
    End Sub

#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves verbose at its default of False.
    ''' </summary>
    Public Sub New(verbose As Boolean)
        Me.New()
        Me.verbose = verbose
    End Sub
#End Region

#Region "Declarations"
    Public Enum evideostate
        evsunknown
        evsstopping
        evsstopped
        evsrunning
    End Enum
    ''' <summary>
    ''' Holds Nothing until StartVideo opens a device, and StopVideo sets it back to Nothing once a
    ''' running source has stopped.
    ''' </summary>
    Private _videoSource As VideoCaptureDevice = Nothing
    Private camera As clsCameras.clsCamera = Nothing
    Private target As PictureBox = Nothing
    ''' <summary>
    ''' StartVideo and StopVideo move this between evsstopped and evsrunning; VideoState exposes it
    ''' read-only.
    ''' </summary>
    Private _videostate As evideostate = evideostate.evsstopped ' Initial state
    Public verbose As Boolean
#End Region

#Region "Properties"
    Public ReadOnly Property VideoState() As evideostate
        Get
            Return _videostate
        End Get
    End Property

    ''' <summary>
    ''' Returns the current status of the video output and the available DirectShow cameras
    ''' </summary>
    Public ReadOnly Property ChildStatus As lorvitroStack
        Get
            ' A fresh stack is built on every read, and AvailableCameras re-enumerates the
            ' DirectShow devices each time. The same DELTA is passed to every status line so they
            ' are formatted alike.
            Dim result As New lorvitroStack
            Const DELTA As Integer = 21
            result.PushStatus("VideoState", _videostate.ToString, DELTA)
            result.PushStatus("Verbose", Me.verbose.ToString, DELTA)
            result.PushStatus("OutputName", If(target IsNot Nothing, target.Name, "N/A"), DELTA)
            result.PushStatus("Device", If(camera IsNot Nothing, camera.Name, "N/A"), DELTA)
            result.Push("< < < Available Cameras > > >", lorvitroMessage.eSeverity.msInfo)
            For Each c In AvailableCameras()
                result.Push(c.cmbval, lorvitroMessage.eSeverity.msInfo)
            Next
            Return result
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' The bitmap most recently assigned to target.Image, owned by this class. It is disposed when
    ''' a newer frame replaces it, when StartVideo resets and when StopVideo clears the output.
    ''' </summary>
    Private previousPictureBoxImage As Bitmap = Nothing ' Track the previous image

    ''' <summary>
    ''' Index is the zero-based position in DirectShow enumeration order, so it can change when
    ''' devices are added or removed. DevicePath stores the moniker string that StartVideo passes to
    ''' VideoCaptureDevice. If no devices are found, the list is empty.
    ''' </summary>
    Public Shared Function AvailableCameras() As List(Of clsCameras.clsCamera)
        ' Get a list of available video input devices (DirectShow cameras)
        Dim result As New List(Of clsCameras.clsCamera)
        Dim i As Integer = 0
        For Each device As FilterInfo In New FilterInfoCollection(FilterCategory.VideoInputDevice)
            result.Add(New clsCameras.clsCamera With
                           {.Name = device.Name,
                           .Index = i,
                           .DevicePath = device.MonikerString,
                           .CameraType = clsCameras.eCameraType.AForge})
            i += 1
        Next

        Return result
    End Function

    ' NewFrameEventHandler for AForge's VideoCaptureDevice
    Private Sub video_NewFrame(sender As Object, eventArgs As NewFrameEventArgs)
        ' Capture the new frame as a Bitmap
        Dim newFrameBitmap As Bitmap = Nothing
        Try
            ' The frame belongs to the capture device, so a copy is made that this class can keep
            ' past the handler and dispose itself.
            newFrameBitmap = DirectCast(eventArgs.Frame.Clone(), Bitmap)
            If target IsNot Nothing AndAlso Not target.IsDisposed AndAlso target.IsHandleCreated Then
                ' BeginInvoke queues the work on the UI thread without blocking the capture
                ' thread. Each queued lambda captures its own newFrameBitmap, and it checks
                ' IsDisposed again because the control may be gone by the time the lambda runs.
                target.BeginInvoke(Sub()
                                       If Not target.IsDisposed Then
                                           ' Dispose of the previously assigned image from PictureBox (if any)
                                           If previousPictureBoxImage IsNot Nothing Then
                                               ' Releases the bitmap the PictureBox was showing
                                               ' before the new frame takes its place, so only one
                                               ' frame bitmap stays alive per target.
                                               previousPictureBoxImage.Dispose()
                                           End If

                                           ' Assign the new image to PictureBox
                                           target.Image = newFrameBitmap

                                           ' Track the new image for future disposal
                                           previousPictureBoxImage = newFrameBitmap
                                       Else
                                           ' PictureBox was disposed; dispose of the new frame to prevent leaks
                                           If newFrameBitmap IsNot Nothing Then
                                               newFrameBitmap.Dispose()
                                           End If
                                       End If
                                   End Sub)
            Else
                ' PictureBox is either null, disposed, or its handle is not created; dispose of the new frame
                If newFrameBitmap IsNot Nothing Then
                    ' The copy never reached the UI thread, so this handler still owns it and must
                    ' release it.
                    newFrameBitmap.Dispose()
                End If
            End If
        Catch ex As Exception
            ' Log the exception and dispose of the new frame if an error occurs
            Raise_Event_VideoError($"Error in AForge video_NewFrame: {ex.Message}")
            If newFrameBitmap IsNot Nothing Then
                newFrameBitmap.Dispose()
            End If
        End Try
    End Sub

    Public Async Function StartVideo(cameraoutput As PictureBox, camera As clsCameras.clsCamera) As Task
        ' Only cameras of type AForge are accepted; other types need a different capture path.
        If cameraoutput Is Nothing OrElse camera.CameraType <> clsCameras.eCameraType.AForge Then
            Raise_Event_VideoError($"cameraoutput not set or camera is not {clsCameras.eCameraType.AForge}")
            Exit Function
        End If

        target = cameraoutput
        Me.camera = camera ' Store the selected camera

        ' Reset the previous image tracking variable
        If previousPictureBoxImage IsNot Nothing Then
            ' The PictureBox is detached from the old bitmap before disposal so it never paints a
            ' disposed image.
            If cameraoutput.Image Is previousPictureBoxImage Then
                cameraoutput.Image = Nothing
            End If
            previousPictureBoxImage.Dispose()
            previousPictureBoxImage = Nothing
        End If

        Raise_Event_VideoMessage($"Request to start camera({camera.Name}) for: {cameraoutput.Name}")
        ' Any running source is stopped before a new one is opened. Listeners therefore receive
        ' VideoStopped with WasCancelled True even when this is a restart.
        Await StopVideo()


        Try

            ' For AForge.NET, use the provided DevicePath instead of DeviceIndex
            _videoSource = New VideoCaptureDevice(camera.DevicePath)
            AddHandler _videoSource.NewFrame, AddressOf video_NewFrame


            ' If the device reports no capabilities, VideoResolution is left unset and the
            ' device's default is used.
            If _videoSource.VideoCapabilities.Length > 0 Then
                ' Select the closest resolution that matches the PictureBox size
                Dim selectedCapability As VideoCapabilities = Nothing
                ' Picks the smallest sum of width and height differences. For a 640x480
                ' PictureBox, 1280x720 scores 640+240=880 and 640x360 scores 0+120=120, so 640x360
                ' wins. Because the comparison is strict, the first capability wins a tie.
                Dim minDiff As Integer = Integer.MaxValue

                For Each capability In _videoSource.VideoCapabilities
                    Dim widthDiff As Integer = Math.Abs(capability.FrameSize.Width - cameraoutput.Width)
                    Dim heightDiff As Integer = Math.Abs(capability.FrameSize.Height - cameraoutput.Height)
                    Dim totalDiff As Integer = widthDiff + heightDiff

                    If totalDiff < minDiff Then
                        minDiff = totalDiff
                        selectedCapability = capability
                    End If
                Next

                ' Set the selected capability as the desired video resolution
                If selectedCapability IsNot Nothing Then
                    _videoSource.VideoResolution = selectedCapability
                    Raise_Event_VideoMessage($"Selected resolution: {selectedCapability.FrameSize.Width}x{selectedCapability.FrameSize.Height} @ {selectedCapability.AverageFrameRate} FPS")
                Else
                    Raise_Event_VideoMessage("Could not find suitable resolution, using default.")
                End If
            End If

            ' Capture runs on a background thread from here on, and each frame arrives at
            ' video_NewFrame.
            _videoSource.Start()
            _videostate = evideostate.evsrunning
            Raise_Event_VideoStarted(New VideoStartedEventArgs($"{cameraoutput.Name}/{camera.Name}"))
        Catch ex As Exception
            Raise_Event_VideoError($"An unexpected error occurred while starting video with AForge: {ex.Message}")
            _videostate = evideostate.evsstopped
            ' A failed start reports WasCancelled False, which tells it apart from a requested
            ' stop.
            RaiseEvent VideoStopped(Me, New VideoStoppedEventArgs(False, False))
        End Try


        ' Raised whether the start succeeded or failed.
        Raise_Event_VideoMessage($"Video start process completed for: {cameraoutput.Name}")
    End Function

    Public Async Function StopVideo() As Task
        Try
            Raise_Event_VideoMessage("Request to stop video...")
            ' Only a running source is stopped and released. A source that exists but is not
            ' running stays in _videoSource.
            If _videoSource IsNot Nothing AndAlso _videoSource.IsRunning Then
                ' Detach event handler
                RemoveHandler _videoSource.NewFrame, AddressOf Me.video_NewFrame

                ' Stop and dispose of the video source
                _videoSource.SignalToStop()
                ' Blocks the caller until the capture thread ends, so no further NewFrame calls
                ' arrive after this point.
                _videoSource.WaitForStop() ' Ensure it stops before setting to Nothing
                _videoSource = Nothing
            End If
        Catch ex As Exception
            Raise_Event_VideoError($"An error occurred while stopping the video task: {ex.Message}")
        Finally
            Raise_Event_VideoMessage("Video stop process completed.")
            ' The Finally block runs even when stopping threw. The image cleanup is only posted to
            ' the UI thread and may run after StopVideo returns.
            If target IsNot Nothing AndAlso Not target.IsDisposed AndAlso target.IsHandleCreated Then
                target.BeginInvoke(Sub()
                                       If Not target.IsDisposed Then
                                           ' Dispose of the image from the PictureBox directly
                                           If target.Image IsNot Nothing Then
                                               target.Image.Dispose()
                                           End If
                                           target.Image = Nothing

                                           ' Dispose of the previous image if stored
                                           If previousPictureBoxImage IsNot Nothing Then
                                               previousPictureBoxImage.Dispose()
                                           End If
                                           previousPictureBoxImage = Nothing
                                       End If
                                   End Sub)

            End If

            _videostate = evideostate.evsstopped
            ' Raised on every call with WasCancelled True, including when nothing was running.
            RaiseEvent VideoStopped(Me, New VideoStoppedEventArgs(True, False))
        End Try

    End Function

#End Region

End Class
