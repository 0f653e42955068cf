Imports System.Runtime.CompilerServices
Imports OpenCvSharp
Imports OpenCvSharp.Extensions

Public Class clsCvVideo
    Inherits lorvitroBase
    Implements IDisposable
    ''' <summary>
    ''' This event is raised when any error occurs at run time, and includes error message string. 
    ''' The entire error is pushed onto the lorvitroBase message stack.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Event VideoError(sender As Object, e As String)
    ''' <summary>
    ''' Emmitted when verbose messaging is set (so that diagnostics can be monitored should youo choose). Typically, you
    ''' can just ignore this, however be reminded that making UI notifications while video is running can slow you down
    ''' considerably, so set verbose to false if possible.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Event VideoMessage(sender As Object, e As String)
    ''' <summary>
    ''' Raised when the capture device has been opened successfully and the display loop begins.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Event VideoStarted(sender As Object, e As VideoStartedEventArgs)
    ''' <summary>
    ''' Raised when variaous clean-up tasks are executed and video state is changed to evsstopped.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Event VideoStopped(sender As Object, e As VideoStoppedEventArgs)
    Dim cameraindex As Integer
    Dim outputname As String = ""
    ''' <summary>
    ''' When true, messages are raised
    ''' </summary>
    Public verbose As Boolean = false
    Sub New(Optional verbose As Boolean = false)
        Me.verbose = verbose
        ' The backend is chosen once, at construction.
        SetAPI()
    End Sub
    ReadOnly Property AvailableCameras As List(Of clsCameras.clsCamera)
        Get
            Dim cams As New List(Of clsCameras.clsCamera)
            ' Probes indices 0 through 9 by opening each device. This runs on every read of the
            ' property, including each ChildStatus read.
            For i As Integer = 0 To 9
                Try
                    Using capture = New VideoCapture(i, VideoCaptureAPIs.Any)
                        If capture.IsOpened() Then
                            ' Name holds the backend name reported by OpenCV, not a device name.
                            cams.Add(New clsCameras.clsCamera With {.Name = capture.GetBackendName, .Index = i, .CameraType = clsCameras.eCameraType.OpenCV})
                        End If
                    End Using
                Catch ex As Exception
                    ' A failing index is recorded as a warning and probing continues with the next
                    ' index.
                    Push($"Failed probing index {i}: {ex.Message}", lorvitroMessage.eSeverity.msWarn)
                End Try
            Next
            Return cams
        End Get
    End Property
    Private _videostate As evideostate = evideostate.evsstopped
    Public ReadOnly Property VideoState As evideostate
        Get
            Return _videostate
        End Get
    End Property
    Private Sub PushMessage(messageText As String, <CallerMemberName()> Optional callerMember As String = "")
        Push(messageText, lorvitroMessage.eSeverity.msInfo, callerMember)
        ' May be raised from the capture thread, so handlers can run off the UI thread.
        If verbose Then RaiseEvent VideoMessage(Me, $"{callerMember}: {messageText}")
    End Sub
    Private Sub PushError(errorText As String, <CallerMemberName()> Optional callerMember As String = "")
        Push(errorText, lorvitroMessage.eSeverity.msError, callerMember)
        ' Raised whether or not verbose is set.
        RaiseEvent VideoError(Me, $"{callerMember}: {errorText}")
    End Sub
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim stack As New lorvitroStack
            stack.PushStatus(NameOf(VideoState), VideoState.ToString)
            stack.PushStatus(NameOf(verbose), verbose.ToString)
            stack.PushStatus("OutputName", outputname)
            stack.PushStatus(NameOf(cameraindex), cameraindex.ToString)
            stack.PushStatus(NameOf(_videocaptureapi), _videocaptureapi.ToString)
            stack.PushSep("Cameras Detected", lorvitroStack.eSepType.maj)
            For Each c In AvailableCameras
                stack.Push(c.Status, lorvitroMessage.eSeverity.msInfo)
            Next
            Return stack
        End Get
    End Property
    Dim _videocaptureapi As VideoCaptureAPIs
    ''' <summary>
    ''' Windows 7 no longer supports MSMF, and must use DirectShow (700).
    ''' </summary>
    Private Sub SetAPI()
        Dim os = Environment.OSVersion.Version
        ' Version 6.1 is Windows 7 and Server 2008 R2. Every other version uses MSMF.
        If os.Major = 6 AndAlso os.Minor = 1 Then
            _videocaptureapi = VideoCaptureAPIs.DSHOW
        Else
            _videocaptureapi = VideoCaptureAPIs.MSMF
        End If
    End Sub
    Dim activeCapture As VideoCapture

    Dim videotask As Task = Task.CompletedTask
    Dim videotaskCTS As Threading.CancellationTokenSource = Nothing
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose managed state (managed objects).
                _videostate = evideostate.evsstopping ' Explicitly set to stopping during dispose

                Try
                    ' Dispose the CancellationTokenSource if it hasn't been already
                    If videotaskCTS IsNot Nothing Then
                        videotaskCTS.Cancel() ' Ensure cancellation is requested before disposal
                        videotaskCTS.Dispose()
                        videotaskCTS = Nothing
                    End If
                Catch ex As Exception
                    ' Ignore any exceptions during CTS disposal, don't re-throw in Dispose
                End Try

                ' activeCapture is only assigned by the legacy Video_Display routine. The current
                ' loop owns its capture through Using.
                If activeCapture IsNot Nothing Then
                    activeCapture.Dispose()
                    activeCapture = Nothing
                End If
            End If

            Me.disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Class VideoStartedEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Set by the loop as "&lt;PictureBox name&gt;/&lt;camera index&gt;", e.g. "pbMain/0".
        ''' </summary>
        Public Property PBTag As String
        Public Sub New(pbtag As String)
            Me.PBTag = pbtag
        End Sub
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
    ''' <summary>
    ''' Start the video capture and display on the specified PictureBox. This method uses an async task to handle
    ''' the video capture and display, and raises events for state changes and errors.
    ''' </summary>
    ''' <param name="cameraoutput"></param>
    ''' <param name="cameraindex"></param>
    ''' <returns></returns>
    Public Async Function StartVideo(cameraoutput As PictureBox, cameraindex As Integer?) As Task

        Try
            ' Exiting here skips StopVideo, so a stream that is already running keeps running. It
            ' also skips the closing message below.
            If cameraoutput Is Nothing OrElse Not cameraindex.HasValue Then
                PushError("cameraoutput or device (index) is not set.")
                Exit Function
            End If

            outputname = cameraoutput.Name
            Me.cameraindex = cameraindex.Value

            PushMessage($"Request to start camera({Me.cameraindex}) for target PictureBox: {cameraoutput.Name}")

            ' First, ensure any existing video is stopped
            Await StopVideo()
            While videotaskCTS IsNot Nothing
                Await StopVideo()
            End While
            ' Start video capture and display asynchronously, passing the PictureBox

            _videostate = evideostate.evsrunning
            ' The state is set to running before the loop knows the device opened. If the open
            ' fails, the loop's Finally sets it back to stopped.
            videotaskCTS = New Threading.CancellationTokenSource()
            Dim captureIndex As Integer = Me.cameraindex
            ' Token and index are copied to locals so the running loop keeps its own values after
            ' StopVideo disposes videotaskCTS and sets it to Nothing, or after a later start
            ' overwrites the fields.
            Dim token As Threading.CancellationToken = videotaskCTS.Token
            videotask = Task.Run(Function() VideoDisplayLoop(cameraoutput, captureIndex, token), token)
        Catch ex As InvalidCastException
            PushError($"Failed to start video. The PictureBox.Tag for '{cameraoutput.Name}' is not a valid camera index.")
        Catch ex As Exception
            PushError($"An unexpected error occurred while starting video: {ex.Message}")
        End Try

        PushMessage($"Video start process initialized for: {cameraoutput.Name}")
    End Function
    ''' <summary>
    ''' ChatGPT-generated async method to stop video capture and clean up resources. 
    ''' It ensures that the video capture thread is properly cancelled and the resources are released.
    ''' </summary>
    ''' <returns></returns>
    Public Async Function StopVideo() As Task
        Dim stoppingCTS As Threading.CancellationTokenSource = Nothing
        Try
            PushMessage("Request to stop active video...")
            stoppingCTS = videotaskCTS
            _videostate = evideostate.evsstopping

            ' Skips Cancel when Dispose or an earlier stop has already requested it.
            If videotaskCTS IsNot Nothing AndAlso Not videotaskCTS.IsCancellationRequested Then
                PushMessage("Signaling cancellation token to stop capture thread.")
                videotaskCTS.Cancel()
            End If

            ' videotask starts as Task.CompletedTask, so the first stop completes at once.
            If videotask IsNot Nothing Then
                ' Waiting here lets the loop's Using block release the capture device before
                ' StartVideo opens another, so only one handle to a camera is held at a time.
                Await videotask
            End If
        Catch ex As Exception
            PushError($"An error occurred while stopping the video task: {ex.Message}")
        Finally
            ' Runs even if awaiting the task threw, so a used token source is never reused by the
            ' next start.
            If videotaskCTS Is stoppingCTS Then
                videotaskCTS?.Dispose()
                videotaskCTS = Nothing
            End If
            _videostate = evideostate.evsstopped
            PushMessage("Video stop process completed.")
        End Try
        ' Raised after every stop with WasCancelled True. This includes the stop that StartVideo
        ' performs before each start, even when nothing was running.
        RaiseEvent VideoStopped(Me, New VideoStoppedEventArgs(True, False))
    End Function
    ''' <summary>
    ''' Async loop that captures frames from an online camera and displays them on the specified PictureBox. 
    ''' It reads frames according to the framerate of the camera and handles cancellation via a CancellationToken.
    ''' This method is intended to be run in a separate task to avoid blocking the main UI thread.
    ''' </summary>
    ''' <param name="cameraoutput"></param>
    ''' <param name="cameraIndex"></param>
    ''' <param name="token"></param>
    ''' <returns></returns>
    Private Async Function VideoDisplayLoop(cameraoutput As PictureBox, cameraIndex As Integer, token As Threading.CancellationToken) As Task
        PushMessage($"Video loop starting for camera {cameraIndex} on {cameraoutput.Name}")

        Try
            ' Opens with the backend chosen by SetAPI, while AvailableCameras probes with Any. A
            ' failed open returns without raising VideoStarted, and Finally still clears the
            ' picture and resets the state.
            Using video = New VideoCapture(cameraIndex, _videocaptureapi)
                If Not video.IsOpened() Then
                    PushError($"Unable to open video capture device at index {cameraIndex}.")
                    Return
                End If

                ' Raised on the thread-pool thread that runs the loop, not the UI thread, so
                ' handlers that touch controls must marshal to the UI thread themselves.
                RaiseEvent VideoStarted(Me, New VideoStartedEventArgs($"{cameraoutput.Name}/{cameraIndex}"))

                ' Cancellation is checked only between frames, so a stop can wait for one pending
                ' Read to return.
                While Not token.IsCancellationRequested
                    ' The Mat is freed every iteration. ToBitmap returns a separate Bitmap that
                    ' outlives it.
                    Using frame As New Mat()
                        If video.Read(frame) AndAlso Not frame.Empty Then
                            Dim bmp As Bitmap = BitmapConverter.ToBitmap(frame)
                            ' BeginInvoke posts to the UI thread without waiting, so capture never
                            ' blocks on painting. The bitmap is owned by the PictureBox from here
                            ' on. The previous image is disposed when it is replaced, and the new
                            ' one is disposed if the control is already gone.
                            cameraoutput.BeginInvoke(Sub()
                                                         If Not cameraoutput.IsDisposed Then
                                                             cameraoutput.Image?.Dispose()
                                                             cameraoutput.Image = bmp
                                                         Else
                                                             bmp.Dispose()
                                                         End If
                                                     End Sub)
                        Else
                            ' A failed or empty read waits 10 ms before retrying. The token is
                            ' passed so a stop interrupts the wait with
                            ' OperationCanceledException, which is caught below.
                            Await Task.Delay(10, token)
                        End If
                    End Using
                End While
            End Using
        Catch ex As OperationCanceledException
            PushMessage("Video loop execution gracefully cancelled.")
        Catch ex As Exception
            PushError($"Error in active video capture loop for camera {cameraIndex}: {ex.Message}")
        Finally
            ' Posted to the UI thread so the last frame is released and the picture cleared
            ' however the loop ended.
            If cameraoutput.IsHandleCreated Then
                cameraoutput.BeginInvoke(Sub()
                                             If Not cameraoutput.IsDisposed Then
                                                 cameraoutput.Image?.Dispose()
                                                 cameraoutput.Image = Nothing
                                             End If
                                         End Sub)
            End If
            _videostate = evideostate.evsstopped
            PushMessage($"Video loop finished for camera {cameraIndex}.")
        End Try
    End Function
    ''' <summary>
    ''' Original async loop. Here for reference only, has not worked in years.
    ''' </summary>
    ''' <param name="picturebox"></param>
    ''' <param name="token"></param>
    <Obsolete("Use StartVideo and VideoDisplayLoop instead.")>
    Private Async Sub Video_Display(picturebox As PictureBox, token As Threading.CancellationToken) 'async task to display video

        PushMessage($"Starting legacy Video_Display for: {picturebox.Name}/{picturebox.Tag}")
        _videostate = evideostate.evsrunning

        Try
            If picturebox.Tag Is Nothing Then
                PushError("PictureBox.Tag was null. Cannot parse camera index.")
                Exit Sub
            End If
            Dim lookup As Integer = Convert.ToInt32(picturebox.Tag)
            activeCapture = New VideoCapture(lookup, VideoCaptureAPIs.Any)
            If Not activeCapture.IsOpened() Then
                PushError("Unable to open video capture device via legacy display routine.")
                Exit Sub
            End If
            Do While Not token.IsCancellationRequested
                If activeCapture Is Nothing Then
                    PushMessage("Active VideoCapture instance resolved to Nothing.")
                    Exit Do
                End If

                If activeCapture.Grab() Then
                    Using image As New Mat()
                        activeCapture.Retrieve(image)
                        If Not image.Empty Then
                            Dim frame = BitmapConverter.ToBitmap(image)
                            picturebox.BeginInvoke(Sub()
                                                       picturebox.Image?.Dispose()
                                                       picturebox.Image = frame
                                                   End Sub)
                        End If
                    End Using
                Else
                    Await Task.Delay(10, token)
                End If
            Loop

        Catch e As OperationCanceledException
            PushMessage("Legacy Video display was gracefully cancelled.")
        Catch ex As Exception
            PushError($"Error in legacy video thread: {ex.Message}")
        Finally
            If activeCapture IsNot Nothing Then
                activeCapture.Dispose()
                activeCapture = Nothing
            End If
            _videostate = evideostate.evsstopped
            PushMessage("Legacy Video display thread finished.")
        End Try
    End Sub

    Public Enum evideostate
        evsunknown
        evsstopping
        evsstopped
        evsrunning
    End Enum

End Class
