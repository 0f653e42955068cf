Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports DirectShowLib
Imports System.Threading
''' <summary>
''' Provides functionality for video capture and processing using DirectShow.
''' </summary>
Public Class clsDSVideo
    Inherits djslBase
    Implements IDisposable

    ''' <summary>
    ''' Represents the current state of the video capture process.
    ''' </summary>
    Public Enum evideostate
        evsunknown = 0
        evsstopping = 1
        evsstopped = 2
        evsrunning = 3
    End Enum

    ''' <summary>
    ''' Specifies whether verbose logging is enabled.
    ''' </summary>
    Public verbose As Boolean

    ''' <summary>
    ''' Raised when an error occurs in the video capture process.
    ''' </summary>
    Public Event VideoError As EventHandler(Of String)

    ''' <summary>
    ''' Raised to send informational messages about the video capture process.
    ''' </summary>
    Public Event VideoMessage As EventHandler(Of String)

    ''' <summary>
    ''' Provides event data for when the video capture has started successfully.
    ''' </summary>
    Public Class VideoStartedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Initializes a new instance of the VideoStartedEventArgs class.
        ''' </summary>
        ''' <param name="cameraInfo">Information about the camera that started.</param>
        Sub New(cameraInfo As String)
            Me.CameraInfo = cameraInfo
        End Sub

        ''' <summary>
        ''' Gets or sets information about the camera that started.
        ''' </summary>
        Public Property CameraInfo As String
    End Class

    Event VideoStarted As EventHandler(Of VideoStartedEventArgs)

    ''' <summary>
    ''' Provides event data for when the video capture has stopped.
    ''' </summary>
    Public Class VideoStoppedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Initializes a new instance of the VideoStoppedEventArgs class.
        ''' </summary>
        ''' <param name="wasCancelled">Indicates whether the video was canceled before it could finish.</param>
        ''' <param name="wasDisposed">Indicates whether the video resources were disposed.</param>
        Sub New(wasCancelled As Boolean, wasDisposed As Boolean)
            Me.WasCancelled = wasCancelled
            Me.WasDisposed = wasDisposed
        End Sub

        ''' <summary>
        ''' Gets or sets a value indicating whether the video was canceled.
        ''' </summary>
        Public Property WasCancelled As Boolean

        ''' <summary>
        ''' Gets or sets a value indicating whether the video resources were disposed.
        ''' </summary>
        Public Property WasDisposed As Boolean
    End Class

    Public Delegate Sub VideoStoppedEventHandler(sender As Object, e As VideoStoppedEventArgs)
    Event VideoStopped As VideoStoppedEventHandler

    ''' <summary>
    ''' Initializes a new instance of the clsDSVideo class.
    ''' </summary>
    ''' <param name="verbose">Specifies whether verbose logging is enabled.</param>
    Public Sub New(Optional verbose As Boolean = False)
        Me.verbose = verbose
    End Sub

    ''' <summary>
    ''' Gets the current state of the video capture process.
    ''' </summary>
    Public ReadOnly Property VideoState As evideostate
        Get
            Return _videostate
        End Get
    End Property

    ''' <summary>
    ''' Pushes an informational message to the internal stack and, when verbose, raises the VideoMessage event.
    ''' </summary>
    ''' <param name="messageText">The message text.</param>
    ''' <param name="callerMember">The name of the calling method.</param>
    Private Sub PushMessage(messageText As String, <CallerMemberName()> Optional ByVal callerMember As String = "")
        Push(messageText, djslMessage.eSeverity.msInfo, callerMember)

        ' Info messages are always pushed to the stack, but only surface as events when verbose is
        ' set. Errors are raised regardless.
        If verbose Then RaiseEvent VideoMessage(Me, $"{callerMember}: {messageText}")
    End Sub

    ''' <summary>
    ''' Pushes an error message to the internal stack and raises the VideoError event.
    ''' </summary>
    ''' <param name="errorText">The error message text.</param>
    ''' <param name="callerMember">The name of the calling method.</param>
    Private Sub PushError(errorText As String, <CallerMemberName()> Optional ByVal callerMember As String = "")
        Push(errorText, djslMessage.eSeverity.msError, callerMember)
        ' Raised on the caller's thread, which may be the grabber's streaming thread or a pool
        ' thread. Handlers that touch controls must marshal to the UI thread.
        RaiseEvent VideoError(Me, $"{callerMember}: {errorText}")
    End Sub

    Public Overrides ReadOnly Property ChildStatus() As djslStack
        Get
            Dim s As New djslStack
            s.PushSep("DirectShow Status", djslStack.eSepType.maj)
            s.PushStatus("VideoState", _videostate.ToString, 21)
            s.PushStatus("Verbose", verbose.ToString, 21)
            s.PushStatus("OutputName/Device", $"{outputName}/{currentCameraName}", 21)
            s.PushSep("Cameras Detected", djslStack.eSepType.maj)
            ' Enumerates the devices again on every read of ChildStatus.
            For Each cam In AvailableCameras()
                s.Push(cam.Status, djslMessage.eSeverity.msInfo)
            Next
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Shared and re-enumerated on each call. Returns an empty list when no video input device is
    ''' present.
    ''' </summary>
    Public Shared Function AvailableCameras() As List(Of clsCameras.clsCamera)
        Dim l As New List(Of clsCameras.clsCamera)
        For Each d In DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)
            l.Add(New clsCameras.clsCamera With {
                .Name = d.Name,
                .DevicePath = d.DevicePath,
                .CameraType = clsCameras.eCameraType.DirectShow
            })
            d.Dispose()
        Next
        Return l
    End Function

    Private videoStopCts As CancellationTokenSource = Nothing
    Private currentCameraName As String = String.Empty
    ''' <summary>
    ''' Creates a video device source filter for the specified camera.
    ''' </summary>
    ''' <param name="devicePath">The device path of the camera.</param>
    ''' <returns>The created video device source filter.</returns>
    Private Function CreateVideoDeviceSource(devicePath As String) As IBaseFilter
        Dim devices = DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)
        Try
            For Each device In devices
                If device.DevicePath = devicePath Then
                    ' Create the filter from the device.
                    Dim riid As Guid = GetType(IBaseFilter).GUID
                    Dim source As Object = Nothing
                    Try
                        ' Binding the moniker creates the capture filter instance for this device.
                        device.Mon.BindToObject(Nothing, Nothing, riid, source)
                        Return CType(source, IBaseFilter)
                    Catch ex As Exception
                        PushError($"Failed to bind to video device '{devicePath}': {ex.Message}")
                        Throw
                    End Try
                End If
            Next
        Finally
            For Each device In devices
                device.Dispose()
            Next
        End Try
        ' Reached only when no current device has this exact path, for example after the camera
        ' was unplugged.
        Throw New ApplicationException($"Camera with DevicePath '{devicePath}' not found.")
    End Function

    ''' <summary>
    ''' Determines the System.Drawing.Bitmap.PixelFormat based on the DirectShow BitmapInfoHeader.
    ''' </summary>
    ''' <param name="bmiHeader">The BitmapInfoHeader from the DirectShow media type.</param>
    ''' <returns>The corresponding System.Drawing.Imaging.PixelFormat, or 0 if unsupported.</returns>
    Private Function GetPixelFormatFromBmiHeader(bmiHeader As BitmapInfoHeader) As PixelFormat
        ' Per MS Docs (VIDEOINFOHEADER/BITMAPINFOHEADER), biCompression BI_RGB means it's an uncompressed RGB format.
        ' System.Drawing.Imaging.PixelFormat.Format have Canonical (memory order) mapping to BitCount.
        ' BitCount 24 corresponds to PixelFormat.Format24bppRgb
        ' BitCount 32 corresponds to PixelFormat.Format32bppRgb
        ' BitCount 16 corresponds to PixelFormat.Format16bppRgb555 (Format16bppRgb565 when biCompression is BI_BITFIELDS)
        Dim GPixelFormat As PixelFormat
        Select Case bmiHeader.BitCount
            Case 24
                GPixelFormat = PixelFormat.Format24bppRgb
            Case 32
                GPixelFormat = PixelFormat.Format32bppRgb
            Case 16
                GPixelFormat = If(bmiHeader.Compression = 3, PixelFormat.Format16bppRgb565, PixelFormat.Format16bppRgb555)
            Case Else
                PushError($"Unsupported pixel format BitCount: {bmiHeader.BitCount.ToString()}. Cannot create System.Drawing.Bitmap.")
                ' 0 is PixelFormat.Undefined, the value ProcessFrame checks for to reject frames.
                GPixelFormat = 0
        End Select
        Return GPixelFormat
    End Function

    ''' <summary>
    ''' SampleGrabberCB implementation to process video frames.
    ''' </summary>
    Private Class SampleGrabberCallback : Implements ISampleGrabberCB
        Private _processFrameAction As Action(Of IntPtr, Integer)

        ''' <summary>
        ''' Provides a callback method to handle double-buffered sample
        ''' </summary>
        ''' <param name="processFrameAction">
        ''' The Action delegate that takes two parameters: an IntPtr representing a pointer to the buffer and an Integer representing
        ''' the buffer length.
        ''' </param>
        Public Sub New(processFrameAction As Action(Of IntPtr, Integer))
            _processFrameAction = processFrameAction
        End Sub

        ''' <summary>
        ''' This method is called by the sample grabber when a sample is ready. This is called on a separate thread.
        ''' </summary>
        Public Function BufferCB(sampleTime As Double, pBuffer As IntPtr, bufferLen As Integer) As Integer Implements ISampleGrabberCB.BufferCB
            _processFrameAction.Invoke(pBuffer, bufferLen) ' Pass both the buffer and its length
            Return 0      'success; all other error codes aren't implemented (0 = S_OK)
        End Function

        ''' <summary>
        ''' This method is not used for double buffering
        ''' </summary>
        ''' <remarks>
        ''' Reference: https://docs.microsoft.com/en-us/windows/win32/api/qedit/nn-qedit-isamplegrabbercb
        ''' </remarks>
        Public Function SampleCB(sampleTime As Double, pSample As IMediaSample) As Integer Implements ISampleGrabberCB.SampleCB
            Return 0
        End Function
    End Class


    Private outputName As String = String.Empty
    Private targetPictureBox As PictureBox = Nothing
    Private _videostate As evideostate = evideostate.evsstopped
    Private videoTask As Task = Nothing

    ''' <summary>
    ''' Initiates the capture of video from the specified camera and displays it in the provided PictureBox.
    ''' </summary>
    ''' <param name="cameraoutput">The PictureBox control where the captured video will be displayed.</param>
    ''' <param name="cameraDevicePath">The device path of the camera.</param>
    Public Async Function StartVideo(cameraoutput As PictureBox, cameraDevicePath As String) As Task
        Try
            If cameraoutput Is Nothing OrElse String.IsNullOrWhiteSpace(cameraDevicePath) Then
                PushError("cameraoutput or cameraDevicePath is not set.")
                Return
            End If
            Me.outputName = cameraoutput.Name
            Me.currentCameraName = cameraDevicePath ' Store current camera name
            Me.targetPictureBox = cameraoutput ' Store target PictureBox

            PushMessage($"Request to start camera({cameraDevicePath}) for: {cameraoutput.Name}")

            'wait for Stop to complete if needed
            Await StopVideo()
            While videoStopCts IsNot Nothing
                Await StopVideo()
            End While

            If previousPictureBoxImage IsNot Nothing AndAlso cameraoutput.Image Is previousPictureBoxImage Then cameraoutput.Image = Nothing
            previousPictureBoxImage?.Dispose()
            previousPictureBoxImage = Nothing

            lastGoodBitmap?.Dispose()
            lastGoodBitmap = Nothing

            videoStopCts = New CancellationTokenSource
            ' Start a task to capture video frames without blocking the UI thread
            videoTask = Task.Run(Sub() SetupAndRunGraph(cameraoutput, cameraDevicePath, videoStopCts.Token), videoStopCts.Token)
        Catch ex As Exception
            PushError($"An unexpected error occurred while starting video: {ex.Message}")
            ' Only StartVideo's own steps land here. Failures inside the graph task are reported
            ' by SetupAndRunGraph.
            _videostate = evideostate.evsstopped
            RaiseEvent VideoStopped(Me, New VideoStoppedEventArgs(wasCancelled:=False, wasDisposed:=False))
        End Try
        PushMessage($"Video start process completed for: {cameraoutput.Name}")
    End Function

    ''' <summary>
    ''' Asynchronously requests the current video capture task to stop gracefully, waits for it to stop, and then releases resources.
    ''' </summary>
    Public Async Function StopVideo() As Task
        Dim stoppingCts As CancellationTokenSource = Nothing
        Try
            PushMessage("Request to stop video...")
            stoppingCts = videoStopCts
            _videostate = evideostate.evsstopping
            If videoStopCts IsNot Nothing AndAlso Not videoStopCts.IsCancellationRequested Then
                PushMessage("Signaling cancellation for active video task.")
                videoStopCts.Cancel() ' Signal the video capture task to stop
            End If
            'wait for SetupAndRunGraph to terminate
            If videoTask IsNot Nothing Then Await videoTask
        Catch ex As Exception
            PushError($"An error occurred while stopping the video task: {ex.Message}")
        Finally
            If videoStopCts Is stoppingCts Then
                videoStopCts?.Dispose()
                videoStopCts = Nothing
                videoTask = Nothing ' Clear the task reference since we have waited for it to complete
            End If
            PushMessage("Video stop process completed.")
            If targetPictureBox IsNot Nothing AndAlso Not targetPictureBox.IsDisposed AndAlso targetPictureBox.IsHandleCreated Then
                ' StopVideo can run on any thread, and ClearPictureBox touches the control, so it
                ' is queued to the UI thread.
                targetPictureBox.BeginInvoke(New Action(AddressOf ClearPictureBox))
            End If
            lastGoodBitmap?.Dispose()
            lastGoodBitmap = Nothing
            ' Always ends in evsstopped, even when there was no task to stop or the wait threw.
            _videostate = evideostate.evsstopped
        End Try
    End Function

    Private bmiHeaderSize As Integer
    Private disposedValue As Boolean
    Private graphBuilder As IFilterGraph2 = Nothing
    Private lastGoodBitmap As Bitmap = Nothing
    Private mediaControl As IMediaControl = Nothing
    Private framePixelFormat As PixelFormat
    Private previousPictureBoxImage As Bitmap = Nothing
    Private sampleGrabberFilter As ISampleGrabber = Nothing
    Private videoHeight As Integer
    Private videoRendererFilter As IBaseFilter = Nothing
    Private videoSourceFilter As IBaseFilter = Nothing
    Private videoWidth As Integer

    ''' <summary>
    ''' Sets up and runs the DirectShow graph for video capture and display.
    ''' </summary>
    ''' <param name="cameraoutput">The PictureBox control where the captured video will be displayed.</param>
    ''' <param name="cameraDevicePath">The device path of the camera.</param>
    ''' <param name="token">CancellationToken to monitor cancellation requests.</param>
    Private Sub SetupAndRunGraph(cameraoutput As PictureBox, cameraDevicePath As String, token As CancellationToken)
        PushMessage($"Setting up DirectShow graph for camera {cameraDevicePath} on {cameraoutput.Name}")
        ' Set before the graph is built, so VideoState reads evsrunning during setup and also if
        ' setup fails before the catch resets it.
        _videostate = evideostate.evsrunning
        Try
            ' graphBuilder and mediaControl are fields, assigned here for SetupAndRunGraph's local use and consistency
            ' with ReleaseGraph.
            graphBuilder = DirectCast(New FilterGraph(), IFilterGraph2)
            mediaControl = DirectCast(graphBuilder, IMediaControl)

            ' Create the video capture source filter. Assigns the field videoSourceFilter.
            videoSourceFilter = CreateVideoDeviceSource(cameraDevicePath)

            ' Add the video capture source filter to the graph
            graphBuilder.AddFilter(videoSourceFilter, "Video Capture Source")

            ' Create and configure the sample grabber filter. Assigns the field sampleGrabberFilter.
            sampleGrabberFilter = DirectCast(New DirectShowLib.SampleGrabber(), ISampleGrabber)
            ' Add the sample grabber filter to the graph
            graphBuilder.AddFilter(sampleGrabberFilter, "Sample Grabber")

            ' Configure the sample grabber for continuous callbacks
            ' SetBufferSamples(false) and SetOneShot(false) for continuous sampling through the callback.
            sampleGrabberFilter.SetBufferSamples(False)
            sampleGrabberFilter.SetOneShot(False)
            '  SetCallback(ISampleGrabberCB, WhichMethodToCallback.BufferCB )
            sampleGrabberFilter.SetCallback(New SampleGrabberCallback(AddressOf ProcessFrame), 1)
            ' Request RGB24 so that Connect inserts a decoder or color converter when the camera delivers another format.
            Dim requestedMediaType As New AMMediaType With {.majorType = MediaType.Video, .subType = MediaSubType.RGB24, .formatType = FormatType.VideoInfo}
            DsError.ThrowExceptionForHR(sampleGrabberFilter.SetMediaType(requestedMediaType))
            DsUtils.FreeAMMediaType(requestedMediaType)

            ' Connect the pins to build the graph
            Dim videoSrcOutPin As IPin = DsFindPin.ByDirection(videoSourceFilter, PinDirection.Output, 0)
            Dim sampleGrabberInPin As IPin = DsFindPin.ByDirection(DirectCast(sampleGrabberFilter, IBaseFilter), PinDirection.Input, 0)
            ' Connect may insert intermediate filters. The format is therefore read back from the
            ' grabber afterwards instead of being taken from the camera.
            graphBuilder.Connect(videoSrcOutPin, sampleGrabberInPin)
            If videoSrcOutPin IsNot Nothing Then Marshal.ReleaseComObject(videoSrcOutPin)
            If sampleGrabberInPin IsNot Nothing Then Marshal.ReleaseComObject(sampleGrabberInPin)

            Dim connectedMediaType As New AMMediaType
            Dim hr = sampleGrabberFilter.GetConnectedMediaType(connectedMediaType)
            DsError.ThrowExceptionForHR(hr)

            ' The grabber is restricted to RGB24 before Connect, so the pins negotiate that
            ' format. A bit count not listed in GetPixelFormatFromBmiHeader leaves
            ' framePixelFormat at 0, and every frame is then rejected in ProcessFrame.
            If connectedMediaType.formatPtr = IntPtr.Zero Then
                PushError("Could not get media type from sample grabber input pin.")
                Return
            End If

            ' Use connectedMediaType.formatPtr to access the VideoInfoHeader structure
            Dim infoHeader As VideoInfoHeader = DirectCast(Marshal.PtrToStructure(connectedMediaType.formatPtr, GetType(VideoInfoHeader)), VideoInfoHeader)
            If infoHeader Is Nothing Then
                PushError("Could not get video info header from media type.")
                Return
            End If
            ' Extract relevant information from infoHeader, e.g., width, height, bitrate, etc.
            Dim bmiHeader = infoHeader.BmiHeader
            ' Assign to field variables (videoWidth, videoHeight, framePixelFormat, bmiHeaderSize) for use by ProcessFrame
            videoWidth = bmiHeader.Width
            videoHeight = bmiHeader.Height
            bmiHeaderSize = bmiHeader.Size
            framePixelFormat = GetPixelFormatFromBmiHeader(bmiHeader)
            ' Release the allocated format block.
            DsUtils.FreeAMMediaType(connectedMediaType)

            ' Add a video renderer filter, assign value to the field videoRendererFilter.
            videoRendererFilter = DirectCast(New DirectShowLib.NullRenderer(), IBaseFilter)
            ' The grabber's output must be connected for samples to flow through it. The null
            ' renderer discards each sample after BufferCB has copied what it needs.
            graphBuilder.AddFilter(videoRendererFilter, "Null Renderer")

            ' Connect the sample grabber output to the video renderer input
            Dim sampleGrabberOutPin = DsFindPin.ByDirection(DirectCast(sampleGrabberFilter, IBaseFilter), PinDirection.Output, 0)
            Dim videoRendererInPin = DsFindPin.ByDirection(videoRendererFilter, PinDirection.Input, 0)
            graphBuilder.Connect(sampleGrabberOutPin, videoRendererInPin)
            If sampleGrabberOutPin IsNot Nothing Then Marshal.ReleaseComObject(sampleGrabberOutPin)
            If videoRendererInPin IsNot Nothing Then Marshal.ReleaseComObject(videoRendererInPin)

            ' Now we can run it.
            DsError.ThrowExceptionForHR(mediaControl.Run())

            ' Raised on the thread-pool thread that runs the graph, not on the UI thread.
            RaiseEvent VideoStarted(Me, New VideoStartedEventArgs($"{cameraoutput.Name}/{currentCameraName}"))

            ' The graph will run until this cancellation token is signaled.
            token.WaitHandle.WaitOne()
        Catch ex As OperationCanceledException
            PushMessage("DirectShow graph was gracefully canceled.")
        Catch ex As Exception
            PushError($"Error in DirectShow graph setup or run for camera {cameraDevicePath}: {ex.Message}")
            _videostate = evideostate.evsstopped
            RaiseEvent VideoStopped(Me, New VideoStoppedEventArgs(wasCancelled:=False, wasDisposed:=False))
        Finally
            ReleaseGraph()
            PushMessage($"DirectShow graph finished for camera {cameraDevicePath}.")
            ' Reached after a cancel or an early Return. The catch-all path has already set
            ' evsstopped and raised VideoStopped, so this check keeps that event from firing a
            ' second time.
            If _videostate <> evideostate.evsstopped Then
                _videostate = evideostate.evsstopped
                RaiseEvent VideoStopped(Me, New VideoStoppedEventArgs(wasCancelled:=token.IsCancellationRequested, wasDisposed:=False))
            End If
        End Try
    End Sub

    Private Sub ProcessFrame(pBuffer As IntPtr, bufferLen As Integer)

        ' BufferCB runs on a DirectShow streaming thread. BeginInvoke needs a live window handle,
        ' so frames arriving before the handle exists or after disposal are dropped.
        If targetPictureBox Is Nothing OrElse targetPictureBox.IsDisposed OrElse Not targetPictureBox.IsHandleCreated Then
            Return
        End If
        ' This is checked on every frame. An unsupported format therefore pushes one error per
        ' frame for as long as the graph runs.
        If videoWidth <= 0 OrElse videoHeight <= 0 OrElse framePixelFormat = 0 Then
            PushError("Video dimensions or pixel format are invalid or undefined. Cannot process frame.")
            Return
        End If

        ' Bitmap must have stride aligned to 32 bits (4 bytes)
        ' GetBitsPerPixel is defined in modHelpers
        Dim bytesPerPixel = modHelpers.GetBitsPerPixel(framePixelFormat) \ 8
        ' Calculate the stride (number of bytes per row) for the bitmap.
        ' Stride is calculated as the width of the bitmap multiplied by the bytes per pixel,
        ' then aligned to a 4-byte boundary for performance and compatibility with GDI+.
        Dim stride As Integer = ((videoWidth * bytesPerPixel + 3) \ 4) * 4

        ' Invert the stride for bottom-up bitmaps
        ' This means the bitmap data is stored from the bottom row to the top row.
        ' The actual top-down stride is the negative of the calculated stride.
        ' For example, if stride is 1024, finalStride will be -1024.
        ' This is done to ensure that the image is displayed correctly in the system.drawing.bitmap.
        Dim finalStride As Integer = -stride

        ' pBuffer expected length (bytes) for a bottom-up image
        Dim expectedMinBufferLen As Integer = Math.Abs(finalStride) * videoHeight

        ' Reinterpret the pBuffer as a System.Drawing.Bitmap
        ' pBuffer is a pointer to the unmanaged memory containing the image data.
        ' finalStride is the number of bytes per row, taking into account the bottom-up format.
        Dim tempBitmap As Bitmap = Nothing
        Dim frame As Bitmap = Nothing

        ' Diagnostic and sanity checks
        Static bufferIndex As Long = 0
        ' A Static local in an instance method is per instance, so this counter keeps counting
        ' across stop and restart on the same object.
        Interlocked.Increment(bufferIndex)

        ' Only emit diagnostics every 100 calls regardless of anything else
        If verbose AndAlso bufferIndex Mod 100L = 0 Then
            PushMessage($"[DEBUG ProcessFrame] Frame #{bufferIndex}: WxH={videoWidth}x{videoHeight}, PixelFormat={framePixelFormat}, " &
                $"BufferLen={bufferLen}, ExpectedMinBufferLen={expectedMinBufferLen}, FinalStride={finalStride}")
        End If

        Try
            If pBuffer = IntPtr.Zero Then
                PushError("Unmanaged pointer pBuffer is IntPtr.Zero.")
                Return
            End If

            If bufferLen < expectedMinBufferLen Then
                PushError($"Buffer length ({bufferLen}) is less than expected minimum ({expectedMinBufferLen}). Stride calculated: {finalStride}.")
                Return
            End If

            ' The Bitmap constructor with (int width, int height, int stride, System.Drawing.Imaging.PixelFormat format, IntPtr scan0) signature
            ' takes an unmanaged pointer to the bitmap data.
            ' With a negative stride, scan0 must point to the last row in the buffer (the top row of the image).
            ' The bitmap data will be copied to a new bitmap, so we can dispose of the temporary bitmap after use.
            Dim scan0 As IntPtr = IntPtr.Add(pBuffer, (videoHeight - 1) * stride)
            tempBitmap = New Bitmap(videoWidth, videoHeight, finalStride, framePixelFormat, scan0)

            ' Clone to create a managed copy (frame) and dispose the temporary bitmap
            frame = CType(tempBitmap.Clone(), Bitmap)
            tempBitmap.Dispose()
            tempBitmap = Nothing ' Mark as disposed

            ' Dispose any prior unused lastGoodBitmap
            lastGoodBitmap?.Dispose()
            ' frame is handed to the UI thread, which disposes it when the next frame replaces it.
            ' The fallback image therefore needs its own copy.
            lastGoodBitmap = CType(frame.Clone(), Bitmap)

            ' Update the UI on the main thread
            targetPictureBox.BeginInvoke(New Action(Sub()
                                                        If Not targetPictureBox.IsDisposed Then
                                                            previousPictureBoxImage?.Dispose()
                                                            ' From here the PictureBox owns frame. Keeping it in
                                                            ' previousPictureBoxImage lets the next update
                                                            ' dispose it after it has been replaced.
                                                            targetPictureBox.Image = frame
                                                            previousPictureBoxImage = frame
                                                        Else
                                                            frame?.Dispose()
                                                        End If
                                                    End Sub))
        Catch ex As Exception
            PushError($"Error in ProcessFrame (camera: {currentCameraName}): {ex.Message}. " &
            $"Debug: pBuffer={pBuffer}, bufferLen={bufferLen}, WxH={videoWidth}x{videoHeight}, " &
            $"pixelFormat={framePixelFormat}, finalStride={finalStride}")
            If lastGoodBitmap IsNot Nothing Then
                frame?.Dispose()
                ' Clone again so that lastGoodBitmap survives when the UI thread later disposes
                ' whatever it displayed.
                Dim lastGoodBitmapClone = CType(lastGoodBitmap.Clone(), Bitmap)
                targetPictureBox.BeginInvoke(New Action(Sub()
                                                            If Not targetPictureBox.IsDisposed Then
                                                                previousPictureBoxImage?.Dispose()
                                                                targetPictureBox.Image = lastGoodBitmapClone
                                                                previousPictureBoxImage = lastGoodBitmapClone
                                                            Else
                                                                lastGoodBitmapClone?.Dispose()
                                                            End If
                                                        End Sub))
            Else
                frame?.Dispose()
            End If
        Finally
            If tempBitmap IsNot Nothing Then tempBitmap.Dispose()
        End Try
    End Sub

    Private Sub ReleaseGraph()
        ' https://docs.microsoft.com/en-us/windows/win32/directshow/removing-filters
        PushMessage("Releasing DirectShow graph resources.")
        Try
            ' Filters are stopped before they are removed. Removal then proceeds downstream first:
            ' renderer, grabber, source.
            mediaControl?.Stop()
        Catch ex As Exception
            PushError($"Error stopping media control: {ex.Message}")
        Finally
            If graphBuilder IsNot Nothing Then
                ' Release the video renderer filter
                If videoRendererFilter IsNot Nothing Then
                    Try
                        graphBuilder.RemoveFilter(videoRendererFilter)
                    Catch ex As Exception
                        ' This exception occurs if the filter has already been removed from the graph
                    End Try
                    ' Released even when RemoveFilter threw, so the field never keeps a reference
                    ' to a filter that is already gone.
                    Marshal.ReleaseComObject(videoRendererFilter)
                    videoRendererFilter = Nothing
                End If
                ' Release the sample grabber filter
                If sampleGrabberFilter IsNot Nothing Then
                    Try
                        graphBuilder.RemoveFilter(DirectCast(sampleGrabberFilter, IBaseFilter))
                    Catch ex As Exception
                        ' This exception occurs if the filter has already been removed from the graph
                    End Try
                    Marshal.ReleaseComObject(sampleGrabberFilter)
                    sampleGrabberFilter = Nothing
                End If
                ' Release the video source filter
                If videoSourceFilter IsNot Nothing Then
                    Try
                        graphBuilder.RemoveFilter(videoSourceFilter)
                    Catch ex As Exception
                        ' This exception occurs if the filter has already been removed from the graph
                    End Try
                    Marshal.ReleaseComObject(videoSourceFilter)
                    videoSourceFilter = Nothing
                End If

                ' Finally, release the graph builder itself
                If graphBuilder IsNot Nothing Then Marshal.ReleaseComObject(graphBuilder)
                graphBuilder = Nothing
                ' mediaControl is the same COM object as graphBuilder, cast to another interface,
                ' so releasing graphBuilder covers it. It is only cleared here.
                mediaControl = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the resources used by the clsDSVideo instance.
    ''' </summary>
    ''' <param name="disposing">Indicates whether the resources are being disposed.</param>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeat calls do nothing after the first one.
        If Not disposedValue Then
            If disposing Then
                ' Change state to stopping to prevent new operations
                _videostate = evideostate.evsstopping
                ' Signal cancellation to the running task if not already done
                Try
                    If videoStopCts IsNot Nothing Then
                        ' Only signals the graph thread. The graph is released by
                        ' SetupAndRunGraph's Finally on that thread, not by Dispose itself.
                        videoStopCts.Cancel()
                        videoStopCts.Dispose()
                        videoStopCts = Nothing
                    End If
                Catch ex As Exception
                End Try

                ' Clear the displayed bitmap resource
                previousPictureBoxImage?.Dispose()
                previousPictureBoxImage = Nothing

                ' Clear the last good bitmap resource
                lastGoodBitmap?.Dispose()
                lastGoodBitmap = Nothing
            End If
            disposedValue = True

        End If
    End Sub

    ''' <summary>
    ''' Releases the resources used by the clsDSVideo instance and suppresses finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub ClearPictureBox()
        ' Runs on the UI thread via BeginInvoke, by which time the control may already have been
        ' disposed.
        If targetPictureBox.IsDisposed Then Return
        ' Image and previousPictureBoxImage usually reference the same frame. Disposing a Bitmap a
        ' second time has no effect.
        targetPictureBox.Image?.Dispose()
        targetPictureBox.Image = Nothing
        previousPictureBoxImage?.Dispose()
        previousPictureBoxImage = Nothing
    End Sub
End Class
