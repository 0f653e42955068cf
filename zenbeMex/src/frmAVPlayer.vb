' Runs a media output window that a remote controller drives through the lorvitroComm_AVPlayer
' channel, and logs through lorvitroClient_Log. Requests arrive as comm events and are moved onto
' the UI thread. From there they go either to window commands (ready, reposition, status,
' minimize, exit) or to cue handlers for slides, audio, camera, still image and the Windows Media
' Player control. Each visual output is wrapped in a clsOutputControl, which sizes it from
' percentage layouts and, on each tmrMedia tick, moves it and bounces it off the window edges and
' other outputs. Form_Load must build the logger, channel, cues and managers before the timer
' starts, and Form_Closing takes them down with the logger last.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports syviFen
Imports ixdevio

Public Class frmAVPlayer

    Private videorunning As Boolean = False
    Private currentAudioCue As AudioCue
    Private audioPlayback As AudioPlayer
    ''' <summary>
    ''' Cue most recently applied to the camera output; tmrMedia_Tick and
    ''' Service_Command_Ready_special read its Layout, so it must never be Nothing after Form_Load.
    ''' </summary>
    Private currentCameraCue As CameraCue
    Private cameramanager As clsOutputControl
    Private Cameras As clsCameras
    ''' <summary>
    ''' Camera cue whose camera was last started by a Ready or show action; hide and stop cues only
    ''' act when they name this camera, Camera0 or no camera.
    ''' </summary>
    Private readycue As CameraCue
    Private repository As ShowRepository
    Private slideEngine As clsSlideShowEngine
    Private slideManager As clsOutputControl
    ''' <summary>
    ''' Current still and WMP cues are replaced by each incoming cue, and their Layout ZOrder
    ''' decides whether the output counts as an obstacle for drifting.
    ''' </summary>
    Private currentStillCue As StillCue
    Private stillmanager As clsOutputControl
    Private currentWmpCue As WMPCue
    Private wmpmanager As clsOutputControl
    Private Enum eType
        still
        wmp
        slide
        audio
    End Enum
    Private _assigned As Boolean = False
    ''' <summary>
    ''' Set only after VideoHandler.StartVideo has completed for readycue, and cleared when the
    ''' camera is stopped.
    ''' </summary>
    Private _cameraready As Boolean
    ''' <summary>
    ''' Set first in Form_Closing so that Respond_Media and WMP_StatusChange stop sending media
    ''' status while controls are being released.
    ''' </summary>
    Private _isClosing As Boolean = False
    Private _isInitializingComponent As Boolean
    ''' <summary>
    ''' Window size captured in Form_Settings, restored by Service_Command_Reposition after a ready
    ''' or maximize has resized the window.
    ''' </summary>
    Private _originalsize As Size = New Size()
    Private Sub Buttone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Buttone.Click
        [Exit]()
    End Sub
    Private Sub Buttonhelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonHelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.AV)
    End Sub
    Private Sub ButtonH_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonH.Click
        Service_Command_Ready()
    End Sub
    Private Sub ButtonM_Click(sender As Object, e As EventArgs) Handles ButtonM.Click
        Service_Command_Minimize()
    End Sub
    Private Sub Buttons_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Buttons.Click
        Service_Command_Status()
    End Sub
    Private Sub Buttonv_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Buttonv.Click
        djslcomm_avp.SetVerboseButtonState(sender, True)
    End Sub
    ''' <summary>
    ''' Fires for keys typed in child controls too, because Form_Load sets KeyPreview; Ctrl+V brings
    ''' back the control buttons.
    ''' </summary>
    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' In Visual Basic, = binds tighter than And, so this reads as Control And (KeyCode = V).
        If e.Control And e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub
    ''' <summary>
    ''' Registered in logger_init for exceptions on the UI message loop; like the handler below, it
    ''' ends the process through Process_Global_Exception.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(sender As Object, e As Threading.ThreadExceptionEventArgs)
        Dim ex As System.Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub
    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        ' ExceptionObject can be something other than an Exception, and a placeholder exception is
        ' used then so logging still gets a message.
        Dim ex As System.Exception = TryCast(e.ExceptionObject, System.Exception)
        If ex Is Nothing Then
            ex = New System.Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub
    ''' <summary>
    ''' Writes the message and stack trace and forces them to storage before the process ends with
    ''' exit code 1; with no logger, the process exits with nothing recorded.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As System.Exception, context As String)
        Dim errorMessage As String = $"Unhandled Exception ({context}): {ex.Message}"
        If Not logger Is Nothing Then
            logger.Logit(errorMessage, lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf(Process_Global_Exception))
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf(Process_Global_Exception))
            logger.Save_Messages()
        End If
        Environment.Exit(1)
    End Sub
    Public WithEvents logger As lorvitroClient_Log
    ''' <summary>
    ''' Registers the global exception handlers before the logger exists, so a failure while the
    ''' logger is being built still ends the process. FlushStartupEvents runs once the logger is in
    ''' place.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal, Optional realtimelogging As Boolean = False)
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub
    ''' <summary>
    ''' Errors from Term are swallowed so that shutdown in Form_Closing can finish; this is the last
    ''' step there.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger")
        Try
            logger?.Term()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The logit overloads do nothing while logger is Nothing, which lets any method log before
    ''' logger_init or after failures without checks.
    ''' </summary>
    Public Overloads Sub logit(message As lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)
        logger?.Logit(message, responsereq)
    End Sub
    Public Overloads Sub logit(message As String, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        logger?.Logit(message, severity, responsereq)
    End Sub
    Public Overloads Sub logit(stack As lorvitroMessages, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If Not stack Is Nothing AndAlso Not logger Is Nothing Then
            logger.Logit(stack, severity, NameOf(logit))
        End If
    End Sub
    ''' <summary>
    ''' Nothing is sent for an empty response text, which is how comm_command_request skips replies
    ''' to commands that did not ask for one.
    ''' </summary>
    Private Sub SendResponse(ByVal responseText As String, ByVal senderName As String)
        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_avp IsNot Nothing Then
            logit("response requested from:" & senderName)
            djslcomm_avp.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)
        End If
    End Sub
    Public WithEvents djslcomm_avp As lorvitroComm_AVPlayer
    ''' <summary>
    ''' Comm events can arrive off the UI thread; BeginInvoke queues the same method on the UI
    ''' thread, where InvokeRequired is False and the Else branch runs. The other request handlers
    ''' use the same pattern.
    ''' </summary>
    Private Sub comm_cameras_request(cameras As lorvitroComm_AVPlayer.rqCameras, senderName As String) Handles djslcomm_avp.comm_cameras_request
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() comm_cameras_request(cameras, senderName))
        Else
            Service_rqCameras(cameras)
        End If
    End Sub
    Private Sub comm_command_request(ByVal cmd As lorvitroComm.rqCommand, ByVal senderName As String) Handles djslcomm_avp.comm_command_request
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() comm_command_request(cmd, senderName))
            Exit Sub
        End If
        ' The reply is built before the command runs and sent after it. For cExit, Close runs
        ' Form_Closing, whose comm_Term sets djslcomm_avp to Nothing, so SendResponse then sends
        ' nothing.
        Dim responseText As String = ""
        If cmd.RespReq Then
            responseText = "request command " & cmd.Command.ToString & " received"
        End If
        Select Case cmd.Command
            Case lorvitroComm.eStdCommand.cExit
                Service_Command_Exit()
            Case lorvitroComm.eStdCommand.cStatus
                Service_Command_Status()
            Case lorvitroComm.eStdCommand.cReposition
                Service_Command_Reposition()
            Case lorvitroComm.eStdCommand.cReady
                Service_Command_Ready()
            Case lorvitroComm.eStdCommand.cControlMode
                Service_Command_ControlMode()
            Case lorvitroComm.eStdCommand.cMinimize
                Service_Command_Minimize()
            Case Else
                logit("unsupported command received:" & cmd.Command.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End Select
        SendResponse(responseText, senderName)
    End Sub
    Private Sub comm_devicecues_request(devices As lorvitroComm.rqDeviceCues, senderName As String) Handles djslcomm_avp.comm_devicecues_request
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() comm_devicecues_request(devices, senderName))
        Else
            Service_rqDeviceCues(devices)
        End If
    End Sub
    Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)
        djslcomm_avp = New lorvitroComm_AVPlayer(diagmode, False)
        djslcomm_avp.Initialize()
    End Sub
    ''' <summary>
    ''' Forwards diagnostic message stacks raised by the comm channel into the log.
    ''' </summary>
    Private Sub comm_message(stack As lorvitroMessages) Handles djslcomm_avp.Messages
        logit(stack)
    End Sub
    ''' <summary>
    ''' When the channel reports no clients, the window closes, which runs the full Form_Closing
    ''' shutdown.
    ''' </summary>
    Private Sub comm_NoClients() Handles djslcomm_avp.NoClients
        logit("no clients")
        Me.Close()
    End Sub
    Private Sub comm_scene_request(scene As lorvitroComm.rqScene, senderName As String) Handles djslcomm_avp.comm_scene_request
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() comm_scene_request(scene, senderName))
        Else
            Service_rqScene(scene)
        End If
    End Sub
    ''' <summary>
    ''' Logs the channel status before closing it; clearing the field makes later calls such as
    ''' SendResponse skip sending.
    ''' </summary>
    Private Sub comm_Term()
        If (Not djslcomm_avp Is Nothing) Then
            logit("shutting down server comm")
            logit(djslcomm_avp.Status)
            djslcomm_avp.Close()
            djslcomm_avp = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Shows the exit, status and verbose buttons, then repositions without notify so no activate
    ''' response is sent for a local or startup switch.
    ''' </summary>
    Private Sub Service_Command_ControlMode()
        logit("controlmode enabled")
        With Buttone
            .Enabled = True
            .Visible = True
        End With
        With Buttons
            .Enabled = True
            .Visible = True
        End With
        With Buttonv
            .Enabled = True
            .Visible = True
        End With
        Service_Command_Reposition(False)
    End Sub
    Private Sub Service_Command_Exit()
        [Exit]()
    End Sub
    Private Sub Service_Command_Minimize()
        Me.WindowState = FormWindowState.Minimized
    End Sub
    ''' <summary>
    ''' Hides every control button and drops the title and sizable border, then lays the outputs out
    ''' against the current window size; ButtonF_Click maximizes first so that size is the full
    ''' screen.
    ''' </summary>
    Private Sub Service_Command_Ready()
        logit("before ready: position(" + Me.Location.ToString + ") current size(" + Me.Size.ToString + ")")
        ButtonH.Hide()
        ButtonM.Hide()
        Buttone.Hide()
        Buttons.Hide()
        Buttonv.Hide()
        ButtonHelp.Hide()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = ""
        Service_Command_Ready_special()
        logit("after ready: position(" + Me.Location.ToString + ") current size(" + Me.Size.ToString + ")")
    End Sub
    ''' <summary>
    ''' Undoes Ready: the buttons come back, the window becomes normal and sizable at _originalsize,
    ''' and it moves to the top-left of the working area.
    ''' </summary>
    Private Sub Service_Command_Reposition(Optional notify As Boolean = True)
        ButtonH.Show()
        ButtonH.BringToFront()
        ButtonM.Show()
        ButtonM.BringToFront()
        ButtonHelp.Show()
        ButtonHelp.BringToFront()
        Me.WindowState = Windows.Forms.FormWindowState.Normal
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.Size = _originalsize
        Me.Text = My.Application.Info.AssemblyName
        Me.Top = SystemInformation.WorkingArea.Top
        Me.Left = SystemInformation.WorkingArea.Left
        ' The special step shows the full-screen button and, when notify is True, sends an
        ' activate response of its own before the one below.
        Service_Command_Reposition_special(notify)
        If notify Then
            logit("responding with activate")
            djslcomm_avp.Respond_Command_Activate(Me.Text, "")
        End If
    End Sub
    ''' <summary>
    ''' Collects version, window geometry and runtime into one titled message stack, lets the
    ''' special step chain more statuses onto it, and logs it as a single entry.
    ''' </summary>
    Private Sub Service_Command_Status()
        logit("--Status--", , True)
        Dim messages As New lorvitroMessages(Me.Name)
        messages.StoreTitled("version", My.Application.Info.Version.ToString, "Service_Command_Status")
        messages.StoreTitled("form", "position(" + Me.Location.ToString + ") current size(" + Me.Size.ToString + ")", "Service_Command_Status")
        messages.StoreTitled("runtime", "framework description: " + System.Runtime.InteropServices.RuntimeInformation.FrameworkDescription, "Service_Command_Status")
        Service_Command_Status_special(messages)
        logit(messages)
    End Sub
    Private Sub [Exit]()
        logit("exit")
        Me.Close()
    End Sub
    ''' <summary>
    ''' Stretches the still and WMP controls to the whole window and re-lays the camera, still and
    ''' WMP outputs from their current cue layouts. The slide output is not laid out here; it is
    ''' sized when a slide cue plays.
    ''' </summary>
    Private Sub Service_Command_Ready_special()
        Me.ButtonF.Hide()
        With Me.imgstill
            .Top = 0
            .Left = 0
            .Size = Me.Size
        End With
        With Me.WMP
            .Top = 0
            .Left = 0
            .Size = Me.Size
        End With
        cameramanager.Initialize(Me.Size, currentCameraCue.Layout)
        stillmanager.Initialize(Me.Size, currentStillCue.Layout)
        wmpmanager.Initialize(Me.Size, currentWmpCue.Layout)
    End Sub

    Private Sub Service_Command_Reposition_special(notify As Boolean)
        ButtonF.Show()
        ButtonF.BringToFront()
        If notify Then
            logit("responding with activate")
            djslcomm_avp.Respond_Command_Activate(Me.Text, "")
        End If
    End Sub
    ''' <summary>
    ''' Adds the WMP version and chains the camera, comm channel and video handler statuses; each of
    ''' those objects must exist, which Form_Load ensures.
    ''' </summary>
    Private Sub Service_Command_Status_special(ByVal stack As lorvitroMessages)
        stack.StoreTitled("wmp version", Me.WMP.versionInfo, "Service_Command_Status_special")
        stack.Chain(Cameras.Status, "Service_Command_Status_special")
        stack.Chain(djslcomm_avp.Status, "Service_Command_Status_special")
        stack.Chain(VideoHandler.Status, "Service_Command_Status_special")
    End Sub
    Private WithEvents VideoHandler As clsAFVideo
    Private Sub VideoHandler_Init(Optional verbose As Boolean = False)
        VideoHandler = New clsAFVideo(verbose)
    End Sub
    ''' <summary>
    ''' Returns Unknown for any sender that is not the current handler, for example an event raised
    ''' after VideoHandler_Term has set the field to Nothing.
    ''' </summary>
    Private Function VideoHandler_SourceName(ByVal sender As Object) As String
        Dim aname As String = "Unknown"
        If sender.Equals(VideoHandler) Then
            aname = "VideoHandler"
        End If
        Return aname
    End Function
    ''' <summary>
    ''' Stops any running capture and drops the reference; Form_Closing calls this after the media
    ''' timer and comm channel are down.
    ''' </summary>
    Private Sub VideoHandler_Term()
        If (Not VideoHandler Is Nothing) Then
            VideoHandler.StopVideo()
            VideoHandler = Nothing
        End If
    End Sub

    Private Sub VideoHandler_VideoError(sender As Object, e As String) Handles VideoHandler.VideoError
        logit(VideoHandler_SourceName(sender) & " VideoError:" & e, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
    End Sub
    Private Sub VideoHandler_VideoMessage(sender As Object, e As String) Handles VideoHandler.VideoMessage
        logit(VideoHandler_SourceName(sender) & " VideoMessage:" & e)
    End Sub
    Private Sub VideoHandler_VideoStarted(sender As Object, e As clsAFVideo.VideoStartedEventArgs) Handles VideoHandler.VideoStarted
        logit(VideoHandler_SourceName(sender) & " VideoStarted:" & e.CameraInfo)
    End Sub
    Private Sub VideoHandler_VideoStopped(sender As Object, e As clsAFVideo.VideoStoppedEventArgs) Handles VideoHandler.VideoStopped
        logit(VideoHandler_SourceName(sender) & " VideoStopped: cancelled(" & e.WasCancelled.ToString & ") disposed(" & e.WasDisposed.ToString & ")")
    End Sub
    ''' <summary>
    ''' Maximizing before Service_Command_Ready matters because Ready sizes the outputs from
    ''' Me.Size.
    ''' </summary>
    Private Sub ButtonF_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonF.Click
        logit("before full: position(" + Me.Location.ToString + ") current size(" + Me.Size.ToString + ")")
        Me.WindowState = FormWindowState.Maximized
        logit("after full: position(" + Me.Location.ToString + ") current size(" + Me.Size.ToString + ")")
        Service_Command_Ready()
    End Sub
    ''' <summary>
    ''' Order matters: the flag and timer stop first so no ticks or status replies touch controls
    ''' being released, and the channel closes before media so no new cues arrive. The logger is
    ''' closed last so every step can still log.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        _isClosing = True
        logit("closing")
        Me.tmrMedia.Enabled = False
        comm_Term()

        ' Each image is detached from its PictureBox before being disposed, so the box never holds
        ' a disposed image.
        If Not imgstill.Image Is Nothing Then
            With imgstill
                Dim img As Image = .Image
                .Image = Nothing
                img.Dispose()
            End With
        End If
        If Not pbSlides.Image Is Nothing Then
            With pbSlides
                Dim img As Image = .Image
                .Image = Nothing
                img.Dispose()
            End With
        End If
        If slideEngine IsNot Nothing Then
            logit("shutting down slide engine")
            slideEngine.Dispose()
            slideEngine = Nothing
        End If
        If audioPlayback IsNot Nothing Then
            logit("shutting down audio player")
            audioPlayback.StopPlayback()
            audioPlayback.Dispose()
            audioPlayback = Nothing
        End If
        If Not WMP Is Nothing Then
            logit("shutting down wmp - start")
            Try
                logit("shutting down wmp - hiding control")
                WMP.Visible = False
                logit("shutting down wmp - stopping playback")
                Try
                    ' A failure to stop is only a warning, and the rest of the shutdown still
                    ' runs.
                    If WMP.playState <> WMPLib.WMPPlayState.wmppsStopped Then
                        WMP.Ctlcontrols.stop()
                    End If
                Catch ex As Exception
                    logit($"WMP stop warning: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                End Try
                logit("skipping wmp.close()")

                logit("shutting down wmp - complete")
            Catch ex As Exception
                logit($"WMP overall shutdown error: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            End Try
        End If
        logit("shutting down video handler")
        VideoHandler_Term()
        logit("saving settings")
        ' The window position is saved so Form_Settings can restore it on the next start.
        My.Settings.AVPoint = Me.Location
        My.Settings.Save()
        logger_Term()
    End Sub

    ''' <summary>
    ''' Builds everything in dependency order: logging, then the channel, then window placement,
    ''' then cues and output managers. The media timer starts last because each tick uses all four
    ''' managers and the current cues.
    ''' </summary>
    Private Sub Form_Load() Handles MyBase.Load
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        logger_init()
        comm_Init()
        Form_Settings()
        Me.KeyPreview = True
        logit("ctrl-v for diag mode enabled")
        ' When no client launched this process, the window starts in control mode with its buttons
        ' visible.
        If Not djslcomm_avp.Client_Launched Then
            Service_Command_ControlMode()
        End If
        djslcomm_avp.SetVerboseButtonState(Me.Buttonv, False)
        logit("instantiate device control")
        repository = New ShowRepository
        logit("instantiate audio player and cue")
        currentAudioCue = New AudioCue()
        audioPlayback = New AudioPlayer()
        logit("instantiate wmp")
        currentWmpCue = New WMPCue
        ' WMP is set up with no player UI, no autostart and disabled input; clsOutputControl's
        ' constructor hides it until a cue shows it.
        With Me.WMP
            .uiMode = "none"
            .stretchToFit = True
            .settings.autoStart = False
            .SendToBack()
            .Enabled = False
        End With
        wmpmanager = New clsOutputControl(WMP)
        logit("instantiate still")
        currentStillCue = New StillCue
        Me.imgstill.Enabled = False
        stillmanager = New clsOutputControl(imgstill)
        logit("instantiate camera support")
        currentCameraCue = New CameraCue()
        cameramanager = New clsOutputControl(Me.pbCameraOutput)
        logit("video handler init")
        VideoHandler_Init()
        logit(VideoHandler.Status)
        logit("finding cameras")
        Cameras = New clsCameras
        Cameras.AddCameras(clsAFVideo.AvailableCameras)
        ' The cameras found take Camera1, Camera2, ... in order, the names camera cues carry.
        For Each camera In Cameras
            Cameras.Assign(camera.cmbval, "Camera" & (Cameras.AllUnavailable.Count + 1))
        Next
        logit(Cameras.Status)
        ' The slide engine and its output manager share pbSlides; Service_Slide lays the box out
        ' and then starts the engine.
        slideEngine = New clsSlideShowEngine(pbSlides)
        slideManager = New clsOutputControl(pbSlides)
        logit("enabling media timer, still/slide/wmp support")
        ' At 300 ms per tick, outputs drift about three times a second and tmrMedia_Tick sends
        ' media status every second tick, about every 600 ms.
        With tmrMedia
            .Enabled = True
            .Interval = 300
        End With
    End Sub
    ''' <summary>
    ''' A stored location of (0,0) counts as empty and leaves the designer position in place.
    ''' </summary>
    Private Sub Form_Settings()
        Dim we As New WinEnviron
        ' first default the position to their last location
        If Not My.Settings.AVPoint.IsEmpty Then
            Me.Location = My.Settings.AVPoint
        End If
        ' then assure it's on the desktop
        If Not My.Settings.AVPoint.IsEmpty Then
            ' The stored point is passed through WinEnviron.FormLocation with the window size
            ' before use, as the comment above says.
            Me.Location = we.FormLocation(My.Settings.AVPoint, Me.Size)
        End If
        ' keep original size
        _originalsize = Me.Size
    End Sub
    ''' <summary>
    ''' Sends a snapshot of the window and the WMP player state, including the current media, its
    ''' duration and position, to "*". It is skipped while closing or once WMP is disposed.
    ''' </summary>
    Private Sub Respond_Media()
        If _isClosing Then Exit Sub

        If WMP Is Nothing OrElse WMP.IsDisposed Then
            Exit Sub
        End If
        Dim media As New lorvitroComm.rsMedia()
        With media
            .Snap = New lorvitroComm.rsMedia.clsSnap(Me)
            .WMPStatus = WMP.status
            .WMPVisible = WMP.Visible
            ' The media fields are filled only when WMP has a current media item; otherwise they
            ' keep the values the new rsMedia starts with.
            If Not WMP.currentMedia Is Nothing Then
                If .WMPDurationString <> WMP.currentMedia.durationString() Then
                    .WMPDurationString = WMP.currentMedia.durationString()
                    .WMPDuration = WMP.currentMedia.duration()
                End If
                If .WMPMedia <> WMP.currentMedia.name Then
                    .WMPMedia = WMP.currentMedia.name
                End If
                If .WMPPos <> WMP.Ctlcontrols.currentPosition Then
                    .WMPPos = WMP.Ctlcontrols.currentPosition()
                End If
                If .WMPPlayState <> WMP.playState Then
                    .WMPPlayState = WMP.playState
                End If
            End If
        End With
        djslcomm_avp.Respond_Media(media, "*")
    End Sub
    ''' <summary>
    ''' Each audio cue replaces the current one, but only play, Loop and stop act on it. Volume is a
    ''' percentage scaled to a 0–1 single, so 75 becomes 0.75, and Loop makes PlayFile repeat.
    ''' </summary>
    Private Sub Service_Audio(ByVal cue As AudioCue)
        ' instantiate cue 
        Me.currentAudioCue = cue
        If Me.currentAudioCue.Action = ShowCue.eCueAction.play OrElse Me.currentAudioCue.Action = ShowCue.eCueAction.Loop Then
            logit("audio play received for file:" + cue.File)
            ' The cue names a repository entry, not a path; an unknown name logs a warning and
            ' leaves any playing audio alone.
            If ShowRepository.Current.ExistsAudioEntry(Me.currentAudioCue.File) Then
                Dim audiopath As String = ShowRepository.Current.GetAudioEntry(cue.File).FullPath
                audioPlayback.PlayFile(audiopath, CSng(Me.currentAudioCue.Volume / 100), Me.currentAudioCue.Action = ShowCue.eCueAction.Loop)
            Else
                logit("invalid media file specified for audio", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            End If
        End If
        If Me.currentAudioCue.Action = ShowCue.eCueAction.stop Then
            logit("audio stop received")
            audioPlayback.StopPlayback()
        End If
    End Sub
    ''' <summary>
    ''' Handles the device types present in the cue set in a fixed order: slide, audio, camera,
    ''' still, WMP. Each cue is fetched by its fixed device name.
    ''' </summary>
    Private Sub Service_DeviceCues(cues As ShowCues)
        If (cues Is Nothing) Then
            logit("cues request is nothing", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            Exit Sub
        End If
        If cues.DevicecueExists(Of SlideCue)() Then
            Dim slideItem = cues.DevicecueOfByDeviceName(Of SlideCue)("Slide")
            Service_Slide(slideItem)
        End If
        If cues.DevicecueExists(Of AudioCue)() Then
            Dim audioItem = cues.DevicecueOfByDeviceName(Of AudioCue)("Audio")
            Service_Audio(audioItem)
        End If
        If cues.DevicecueExists(Of CameraCue)() Then
            Dim cameraItem = cues.DevicecueOfByDeviceName(Of CameraCue)("Camera")
            Service_Camera(cameraItem)
        End If
        If cues.DevicecueExists(Of StillCue)() Then
            Dim stillItem = cues.DevicecueOfByDeviceName(Of StillCue)("Still")
            Service_Still(stillItem)
        End If
        If cues.DevicecueExists(Of WMPCue)() Then
            Dim wmpItem = cues.DevicecueOfByDeviceName(Of WMPCue)("WMP")
            Service_WMP(wmpItem)
        End If
    End Sub
    ''' <summary>
    ''' Replaces the whole camera list with the requester's, so the numbering assigned in Form_Load
    ''' no longer applies and later ByAssignment lookups use the names in the request.
    ''' </summary>
    Private Sub Service_rqCameras(rqcameras As lorvitroComm_AVPlayer.rqCameras)
        If (rqcameras Is Nothing) Then
            logit("cameras request is nothing", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            Exit Sub
        End If
        Cameras = rqcameras.Cameras
        logit(Cameras.Status)
    End Sub
    ''' <summary>
    ''' Play and Loop need a known slide show entry. The box is laid out before the engine starts,
    ''' then shown and raised; stop halts the engine and hides the box.
    ''' </summary>
    Private Sub Service_Slide(ByVal cue As SlideCue)
        logit("service slide cue received")
        logit(cue.Status)
        If cue.Action = ShowCue.eCueAction.play OrElse cue.Action = ShowCue.eCueAction.Loop Then
            If ShowRepository.Current.ExistsSlideShowEntry(cue.File) Then
                slideManager.Initialize(Me.Size, cue.Layout)
                slideEngine.Play(cue.File, cue.Action = ShowCue.eCueAction.Loop)
                With Me.pbSlides
                    .Visible = True
                    .BringToFront()
                End With
            Else
                logit("invalid media file specified for slide", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            End If
        ElseIf cue.Action = ShowCue.eCueAction.stop Then
            If Not slideEngine Is Nothing Then
                slideEngine.Stop()
            End If
            With pbSlides
                .Visible = False
                .SendToBack()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Show loads the image only when its path differs from the one stored in the Tag, so repeated
    ''' show cues for the same still just re-lay it out and raise it.
    ''' </summary>
    Private Sub Service_Still(ByVal cue As StillCue)
        Me.currentStillCue = cue
        With Me.currentStillCue
            If .Action = ShowCue.eCueAction.show Then
                If ShowRepository.Current.ExistsStillImageEntry(cue.File) Then
                    Dim stillpath As String = ShowRepository.Current.GetStillImageEntry(cue.File).FullPath
                    If Me.imgstill.Tag?.ToString <> stillpath Then
                        Dim img As Image = Nothing
                        ' The decoded image is copied into a new Bitmap inside the Using blocks,
                        ' so the stream and file are released and the copy stays valid after they
                        ' close.
                        Using fs As New FileStream(stillpath, FileMode.Open, FileAccess.Read, FileShare.Read)
                            Using original As Image = Image.FromStream(fs)
                                img = New Bitmap(original)
                            End Using
                        End Using
                        With Me.imgstill
                            ' The old image is disposed only after the new one is in place, so the
                            ' PictureBox never points at a disposed image.
                            Dim previmage As Image = .Image
                            .Image = img
                            .Tag = stillpath
                            previmage?.Dispose()
                            .SizeMode = PictureBoxSizeMode.StretchImage
                        End With
                    End If
                    stillmanager.Initialize(Me.Size, cue.Layout)
                    With Me.imgstill
                        .Visible = True
                        .BringToFront()
                    End With
                Else
                    ' Exit Sub here also skips Status_Still, so no media status is sent for an
                    ' unknown file.
                    logit("invalid media file specified for still", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                    Exit Sub
                End If
            ' Hide only hides the box; the image and Tag remain, so Status_Still still reports a
            ' still as loaded.
            ElseIf .Action = ShowCue.eCueAction.Hide Then
                Me.imgstill.Visible = False
            End If
        End With
        Status_Still()
    End Sub
    ''' <summary>
    ''' Action is tested bit by bit, so one cue can combine steps. They run in this order: layout,
    ''' pause or stop, restart, resume, show, loop mode, load, then play. For example, Load Or show
    ''' lays out, shows, clears looping and stages the file without playing it.
    ''' </summary>
    Private Sub Service_WMP(ByVal cue As WMPCue)
        Me.currentWmpCue = cue
        With Me.currentWmpCue
            Dim wmpfile As String = ""
            ' A Hide bit wins over every other bit: playback stops, the player is hidden and
            ' nothing else in the cue runs, including Respond_Media.
            If .Action And ShowCue.eCueAction.Hide Then
                Me.WMP.Visible = False
                Me.WMP.uiMode = "invisible"
                Me.WMP.Ctlcontrols.stop()
                Me.WMP.SendToBack()
                Return
            End If
            ' An empty File leaves wmpfile empty and skips the repository check; an unknown name
            ' returns before any other player change.
            If .File <> "" Then
                If ShowRepository.Current.ExistsWMPVideoEntry(.File) Then
                    wmpfile = ShowRepository.Current.GetWMPVideoEntry(.File).FullPath
                Else
                    logit("invalid media file specified for WMP: " + Me.currentWmpCue.File, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                    Return
                End If
            End If
            logit($"evaluated to wmpfile: {wmpfile} for action: {.Action.ToString}", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
            If .Action And (ShowCue.eCueAction.show Or ShowCue.eCueAction.play Or ShowCue.eCueAction.Loop Or ShowCue.eCueAction.Load) Then
                Me.WMP.stretchToFit = True
                wmpmanager.Initialize(Me.Size, cue.Layout)
            End If
            ' A stop cue is handled as pause, which keeps the current position.
            If (.Action And ShowCue.eCueAction.pause) OrElse (.Action And ShowCue.eCueAction.stop) Then
                Me.WMP.Ctlcontrols.pause()
            End If
            If .Action And ShowCue.eCueAction.Restart Then
                Me.WMP.Ctlcontrols.stop()
                Me.WMP.Ctlcontrols.play()
                Me.WMP.settings.volume = Me.currentWmpCue.Volume
            End If
            If .Action And ShowCue.eCueAction.Resume Then
                Me.WMP.Ctlcontrols.play()
                Me.WMP.settings.volume = Me.currentWmpCue.Volume
            End If
            If .Action And ShowCue.eCueAction.show Then
                Me.WMP.Visible = True
                Me.WMP.BringToFront()
                Me.WMP.uiMode = "none"
                Me.WMP.settings.volume = Me.currentWmpCue.Volume
            End If
            ' Set on every cue, so looping stays on only while each cue carries the Loop bit.
            Me.WMP.settings.setMode("loop", CBool(.Action And ShowCue.eCueAction.Loop))
            ' Load stages the media as the current item without starting it, and keeps the player
            ' UI invisible unless the control is already shown.
            If .Action And ShowCue.eCueAction.Load Then
                ' stage media 
                Dim cued As WMPLib.IWMPMedia
                cued = WMP.newMedia(wmpfile)
                Me.WMP.currentMedia = cued
                If Not Me.WMP.Visible Then
                    Me.WMP.uiMode = "invisible"
                End If
                Me.WMP.settings.volume = Me.currentWmpCue.Volume
            End If
            If .Action And (ShowCue.eCueAction.play Or ShowCue.eCueAction.Loop) Then
                Me.WMP.Visible = True
                Me.WMP.BringToFront()
                Me.WMP.uiMode = "none"
                ' The URL is reassigned only when it changes, so a play cue for the file already
                ' loaded does not set it again.
                If Me.WMP.URL <> wmpfile Then
                    Me.WMP.URL = wmpfile
                End If
                Me.WMP.Ctlcontrols.play()
                Me.WMP.settings.volume = Me.currentWmpCue.Volume
            End If
            ' Reports the resulting player state at once instead of waiting for the next timer
            ' tick.
            Respond_Media()
        End With
    End Sub
    ''' <summary>
    ''' Reuses the WMP fields of rsMedia to report the still output: a still that has been loaded
    ''' reports paused, and the visibility flag mirrors imgstill.
    ''' </summary>
    Private Sub Status_Still()
        Dim mediarsp As New lorvitroComm.rsMedia()
        With mediarsp
            If Convert.ToString(imgstill.Tag) <> "" Then
                .WMPPlayState = lorvitroComm.eMediaState.paused
            End If
            ' Iif(False, -1, 0) is 0 and Iif(True, -1, 0) is -1. A visible still therefore gives
            ' CBool(-1) = True, and a hidden still gives CBool(0) = False.
            .WMPVisible = CBool([Iif](imgstill.Visible, [Iif](True, -1, 0), [Iif](False, -1, 0)))
        End With
        djslcomm_avp.Respond_Media(mediarsp, "*")
    End Sub
    ''' <summary>
    ''' The static count keeps its value between ticks, so Respond_Media runs on every second tick.
    ''' </summary>
    Private Sub tmrMedia_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMedia.Tick
        Static count As Integer = 0
        Dim obstacles As New Collections.Generic.List(Of Control)

        ' Slides are always obstacles while visible. Camera, still and WMP outputs count only when
        ' their cue layout has a negative ZOrder.
        If Me.pbCameraOutput.Visible AndAlso Me.currentCameraCue.Layout.ZOrder < 0 Then
            obstacles.Add(Me.pbCameraOutput)
        End If
        If Me.pbSlides.Visible Then
            obstacles.Add(Me.pbSlides)
        End If
        If Me.imgstill.Visible AndAlso Me.currentStillCue.Layout.ZOrder < 0 Then
            obstacles.Add(Me.imgstill)
        End If
        If Me.WMP.Visible AndAlso Me.currentWmpCue.Layout.ZOrder < 0 Then
            obstacles.Add(Me.WMP)
        End If
        ' All four managers drift on each tick; Drift itself does nothing for a manager whose
        ' layout has no drift or was never initialized.
        Me.cameramanager.Drift(Me.Size, obstacles)
        Me.wmpmanager.Drift(Me.Size, obstacles)
        Me.stillmanager.Drift(Me.Size, obstacles)
        Me.slideManager.Drift(Me.Size, obstacles)
        count += 1
        If count >= 2 Then
            Respond_Media()
            count = 0
        End If
    End Sub
    ''' <summary>
    ''' Logs each entry in the player's error list with code, description and remedy; with zero
    ''' errors the loop does not run.
    ''' </summary>
    Private Sub WMP_ErrorEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles WMP.ErrorEvent
        Dim message As WMPLib.IWMPErrorItem
        Dim countoferrors As Integer
        Dim i As Integer
        With WMP
            countoferrors = .Error.errorCount
            For i = 0 To countoferrors - 1
                message = .Error(i)
                logit("WMP_Error: Code(" & message.errorCode & "),Desc(" & message.errorDescription & "),Remedy(" & message.remedy & ")", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            Next
        End With
    End Sub
    ''' <summary>
    ''' Each player status change pushes a media status update, except during shutdown.
    ''' </summary>
    Private Sub WMP_StatusChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles WMP.StatusChange
        If Not _isClosing Then
            Respond_Media()
        End If
    End Sub
    ''' <summary>
    ''' Places one control from a percentage layout and moves it each timer tick, reversing
    ''' direction at the window edges and at the first visible obstacle it overlaps.
    ''' </summary>
    Public Class clsOutputControl
        ''' <summary>
        ''' At Drift 100, each step is 1/200 of the container size on each axis, so crossing the
        ''' container takes about 200 ticks. Lower Drift values make the steps smaller.
        ''' </summary>
        Private Const transition = 200
        Private layout As clsLayout
        Private _control As Control = Nothing
        Private _Direction As New Point(0, 0)
        Private _size As New Size(0, 0)
        Private _xIncr As Integer = 0
        Private _yIncr As Integer = 0
        ''' <summary>
        ''' Hides the control at once; cue handlers make it visible when they show it.
        ''' </summary>
        Public Sub New(ctrl As Control)
            _control = ctrl
            _control.Visible = False
        End Sub
        ''' <summary>
        ''' Tests the position one step ahead. Edge contact reverses the axis, then an obstacle hit
        ''' may reverse again, and the control moves by the final direction. Example: Left 2 with X
        ''' step -5 gives pLeft -3, X becomes 5 and Left becomes 7. The control moves even while
        ''' hidden.
        ''' </summary>
        Public Sub Drift(container As Size, obstacles As IEnumerable(Of Control))
            If Not layout Is Nothing AndAlso Not _control Is Nothing AndAlso layout.Drift > 0 Then
                Dim pLeft As Integer = _control.Left + _Direction.X
                Dim pTop As Integer = _control.Top + _Direction.Y
                Dim pRect As New Rectangle(pLeft, pTop, _control.Width, _control.Height)
                ' container bounce check
                If pRect.Left <= 0 OrElse pRect.Right >= container.Width Then
                    _Direction.X = -_Direction.X
                End If

                If pRect.Top <= 0 OrElse pRect.Bottom >= container.Height Then
                    _Direction.Y = -_Direction.Y
                End If
                ' collision bounce check
                If obstacles IsNot Nothing Then
                    For Each obstacle As Control In obstacles
                        ' The overlap shape picks the axis: a 4-pixel-wide, 50-pixel-tall overlap
                        ' is narrower than tall, so X reverses.
                        If obstacle IsNot _control AndAlso
                        obstacle.Visible AndAlso
                        pRect.IntersectsWith(obstacle.Bounds) Then
                            ' Collision detected
                            ' Calculate overlap to determine which axis to bounce
                            Dim overlapRect As Rectangle = Rectangle.Intersect(pRect, obstacle.Bounds)

                            ' Simple bounce logic based on overlap dimensions:
                            If overlapRect.Width < overlapRect.Height Then
                                ' Overlap is smaller horizontally, likely hit the side
                                _Direction.X = -_Direction.X
                            Else
                                ' Overlap is smaller vertically, likely hit the top/bottom
                                _Direction.Y = -_Direction.Y
                            End If
                            Exit For ' Only deflect once per frame
                        End If
                    Next
                End If
                ' apply movement
                _control.Left += _Direction.X
                _control.Top += _Direction.Y
            End If
        End Sub
        ''' <summary>
        ''' Percentages become pixels: Size 50×25 and Point 10×20 in a 1920×1080 window give a
        ''' 960×270 control at (192, 216).
        ''' </summary>
        Public Sub Initialize(container As Size, layout As clsLayout)
            Me.layout = layout
            _size.Width = Me.layout.Size.Width / 100 * container.Width
            _size.Height = Me.layout.Size.Height / 100 * container.Height
            Dim _location As New Point
            _location.X = Me.layout.Point.X / 100 * container.Width
            _location.Y = Me.layout.Point.Y / 100 * container.Height
            ' The absolute ZOrder is the control's index among its siblings, so 0 is frontmost.
            ' The sign only marks the output as an obstacle in tmrMedia_Tick.
            _control.Parent.Controls.SetChildIndex(_control, Math.Abs(Me.layout.ZOrder))
            If Me.layout.Drift > 0 Then
                ' Step = container / (200 / (Drift/100)). Drift 50 gives 1920/400 = 4.8 and
                ' 1080/400 = 2.7, stored as 5 and 3 pixels. Int(2*Rnd()+1) is 1 or 2, giving each
                ' axis a random starting sign.
                _xIncr = container.Width / (transition / (Me.layout.Drift / 100))
                _yIncr = container.Height / (transition / (Me.layout.Drift / 100))
                Randomize()
                _Direction.X = If(Int(2 * Rnd() + 1) = 1, _xIncr, -_xIncr)
                _Direction.Y = If(Int(2 * Rnd() + 1) = 1, _yIncr, -_yIncr)
            End If
            _control.Size = _size
            _control.Location = _location
        End Sub
    End Class

    ''' <summary>
    ''' The cue's Action is matched exactly here, not as bits. Camera0 means no camera: it is never
    ''' started, and a hide or stop for it clears any running camera.
    ''' </summary>
    Private Async Sub Service_Camera(ByVal cue As CameraCue)
        Me.currentCameraCue = cue
        Select Case Me.currentCameraCue.Action
            Case ShowCue.eCueAction.none
                Exit Sub
            Case ShowCue.eCueAction.Hide, ShowCue.eCueAction.stop
                ' A hide or stop for some other camera than the readied one is ignored, so it
                ' cannot stop the camera that is running.
                If Me.currentCameraCue.CameraName = "Camera0" OrElse String.IsNullOrEmpty(Me.currentCameraCue.CameraName) OrElse (Not Me.readycue Is Nothing AndAlso Me.currentCameraCue.CameraName = Me.readycue.CameraName) Then
                    Me.pbCameraOutput.Visible = False
                    Me.pbCameraOutput.Image = Nothing
                    Await VideoHandler.StopVideo()
                    Me._cameraready = False
                    Me.readycue = Nothing
                End If
            Case ShowCue.eCueAction.Ready
                ' Ready starts capture into the hidden camera box, so a later show for the same
                ' camera only lays it out and makes it visible. The camera must have an assignment
                ' whose Index is above -1.
                If Me.currentCameraCue.CameraName <> "Camera0" AndAlso Me.Cameras.ByAssignment(Me.currentCameraCue.CameraName).Index > -1 Then
                    Me.readycue = Me.currentCameraCue
                    Me.pbCameraOutput.Visible = False
                    Me.pbCameraOutput.Image = Nothing
                    cameramanager.Initialize(Me.Size, Me.currentCameraCue.Layout)
                    ' While StartVideo is awaited the UI thread keeps processing queued requests,
                    ' so other cues may run before _cameraready is set.
                    Await VideoHandler.StartVideo(Me.pbCameraOutput, Me.Cameras.ByAssignment(Me.currentCameraCue.CameraName))
                    _cameraready = True
                End If
            Case ShowCue.eCueAction.show
                If Me.currentCameraCue.CameraName <> "Camera0" AndAlso Me.Cameras.ByAssignment(Me.currentCameraCue.CameraName).Index > -1 Then
                    If Me._cameraready AndAlso Not Me.readycue Is Nothing AndAlso Me.currentCameraCue.CameraName = Me.readycue.CameraName Then
                        Me.cameramanager.Initialize(Me.Size, Me.currentCameraCue.Layout)
                        Me.pbCameraOutput.Visible = True
                        Me.pbCameraOutput.BringToFront()
                    Else
                        ' Show without a prior Ready for this camera starts it here first, then
                        ' shows it once capture has started.
                        logit("camera display received but camera not ready", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                        Me.readycue = Me.currentCameraCue
                        Me.pbCameraOutput.Visible = False
                        Me.pbCameraOutput.Image = Nothing
                        cameramanager.Initialize(Me.Size, Me.currentCameraCue.Layout)
                        Await VideoHandler.StartVideo(Me.pbCameraOutput, Me.Cameras.ByAssignment(Me.currentCameraCue.CameraName))
                        _cameraready = True
                        Me.pbCameraOutput.Visible = True
                        Me.pbCameraOutput.BringToFront()
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Contains no Await, so it runs to completion synchronously on the UI thread, as
    ''' Service_rqScene below does.
    ''' </summary>
    Private Async Sub Service_rqDeviceCues(ByVal rqcues As lorvitroComm.rqDeviceCues)
        If (rqcues Is Nothing) Then
            logit("cues request is nothing", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            Exit Sub
        End If
        Service_DeviceCues(rqcues.DeviceCues)
    End Sub
    Private Async Sub Service_rqScene(ByVal rqscene As lorvitroComm.rqScene)
        If (rqscene Is Nothing) Then
            logit("scene request is nothing", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            Exit Sub
        End If
        ' A scene is applied as its set of show cues through the same path as a device cue
        ' request.
        Service_DeviceCues(rqscene.Scene.ShowCues)
    End Sub
End Class
