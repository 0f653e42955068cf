' Drives a media output window that shows stills, Windows Media Player media, audio, camera video
' and slide shows in response to cue requests arriving over the lorvitroComm_AVPlayer link. Typed
' commands and device-cue or scene requests are dispatched to Service_ methods, which resolve
' media paths through Valid_Media and update the matching control. Each visual control is wrapped
' in a clsOutputControl that sizes and places it as percentages of the form and, on every tmrMedia
' tick, drifts it while bouncing off the form edges and off controls whose cue has a negative
' ZOrder. Form_Load must build the logger, comm link, cues and managers before enabling the timer,
' and Form_Closing tears them down with the logger last. Media state goes back to clients after
' WMP cues, from WMP_StatusChange and on every second timer tick.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports syviFen
Imports ixdevio
Imports WMPLib

Public Class frmAVPlayer
    ''' <summary>
    ''' Picks which extra lookup Valid_Media tries after the direct and MUSICSHOWAV checks fail.
    ''' </summary>
    Private Enum eType
        still
        wmp
        slide
    End Enum
    ''' <summary>
    ''' Positions one output control from a cue. Initialize sizes and places it as percentages of
    ''' the container and picks a random drift direction, and Drift, called on each timer tick,
    ''' moves it by that direction while bouncing off edges and obstacles. The cue is held as Object
    ''' and its Drift, Size, Point and ZOrder members are reached by late binding, so any cue type
    ''' exposing them works.
    ''' </summary>
    Public Class clsOutputControl
        ''' <summary>
        ''' Number of ticks a control whose cue has Drift 100 takes to cross the container; see the
        ''' increment calculation in Initialize.
        ''' </summary>
        Private Const transition As Integer = 200
        Private _control As Control = Nothing 'control being managed for position
        Private _cue As Object 'cue governing animation
        ''' <summary>
        ''' Per-tick pixel step in X and Y; the sign of each component flips on a bounce.
        ''' </summary>
        Private _Direction As Point = New Point(0, 0) 'amount to drift
        ''' <summary>
        ''' Pixel size computed from the cue's percentages in Initialize.
        ''' </summary>
        Private _size As Size = New Size(0, 0) 'scale based on size
        ''' <summary>
        ''' Step magnitude per tick; _Direction carries the sign.
        ''' </summary>
        Private _xIncr As Integer = 0 'x increment 
        Private _yIncr As Integer = 0 'y increment 

        ''' <summary>
        ''' Hides the control at once; the Service_ methods make it visible when a cue asks for it.
        ''' </summary>
        Public Sub New(ctrl As Control)
            _control = ctrl
            _control.Visible = False
        End Sub
        ''' <summary>
        ''' Does nothing until Initialize has supplied a cue, or when the cue's Drift is zero or
        ''' less.
        ''' </summary>
        Public Sub Drift(container As Size, obstacles As IEnumerable(Of Control))
            If _cue IsNot Nothing AndAlso _control IsNot Nothing Then
                If _cue.Drift <= 0 Then
                    Return 'nothing to do
                End If
                'based on current direction, find new position
                Dim left As Integer = _control.Left + _Direction.X
                Dim top As Integer = _control.Top + _Direction.Y
                Dim nextRect As Rectangle = New Rectangle(left, top, _control.Width, _control.Height)

                'adjust trajectory to stay on window first
                If nextRect.Left <= 0 OrElse nextRect.Right >= container.Width Then
                    _Direction.X = -_Direction.X
                End If
                ' Top and bottom edges flip Y the same way.
                If nextRect.Top <= 0 OrElse nextRect.Bottom >= container.Height Then
                    _Direction.Y = -_Direction.Y
                End If
                'now adjust direction if overlapping with any other obstacles
                If Not obstacles Is Nothing Then
                    For Each obstacle In obstacles
                        If obstacle IsNot _control AndAlso obstacle.Visible AndAlso nextRect.IntersectsWith(obstacle.Bounds) Then
                            Dim overlap = Rectangle.Intersect(nextRect, obstacle.Bounds)
                            If overlap.Width < overlap.Height Then
                                _Direction.X = -_Direction.X
                            Else
                                _Direction.Y = -_Direction.Y
                            End If
                            ' Stops at the first hit, so two obstacles cannot flip the same axis
                            ' twice and cancel each other.
                            Exit For
                        End If
                    Next obstacle
                End If

                'finally set location in new direction
                _control.Left += _Direction.X
                _control.Top += _Direction.Y

            End If
        End Sub
        ''' <summary>
        ''' Cue Size and Point are percentages of the container: with 800 by 600, Size 50 by 25
        ''' gives 400 by 150 and Point 25 by 10 gives location 200, 60. Each call re-applies the
        ''' layout and picks a fresh random direction.
        ''' </summary>
        Public Sub Initialize(container As Size, cue As Object)
            _cue = cue
            _size.Width = (_cue.Size.Width / 100) * container.Width
            _size.Height = (_cue.Size.Height / 100) * container.Height

            Dim loc As Point = New Point()
            loc.X = (_cue.Point.X / 100) * container.Width
            loc.Y = (_cue.Point.Y / 100) * container.Height
            With _control
                ' Child index 0 is drawn on top, so the absolute ZOrder sets the stacking; the
                ' sign is used in tmrMedia_Tick, which treats negative-ZOrder controls as
                ' obstacles.
                .Parent.Controls.SetChildIndex(_control, Math.Abs(_cue.ZOrder))

                If _cue.Drift > 0 Then
                    'init incr
                    _xIncr = container.Width / (transition / (_cue.Drift / 100))
                    _yIncr = container.Height / (transition / (_cue.Drift / 100))

                    'set intiial trajectory values
                    Randomize()
                    ' Int(2 * Rnd() + 1) yields 1 or 2 with equal odds, so each axis starts moving
                    ' either way.
                    _Direction.X = If(CInt(Int((2 * Rnd()) + 1)) = 1, _xIncr, -_xIncr)
                    _Direction.Y = If(CInt(Int((2 * Rnd()) + 1)) = 1, _yIncr, -_yIncr)

                Else
                    'no drift, so just set initial location
                End If
                ' Size and location are applied whether or not the cue drifts.
                _control.Size = _size
                _control.Location = loc
            End With
        End Sub
    End Class

    ''' <summary>
    ''' Created in logger_init; logit silently drops messages while it is Nothing.
    ''' </summary>
    Public WithEvents logger As lorvitroClient_Log
    ''' <summary>
    ''' Link to clients; its events drive command, device-cue and scene handling, and responses go
    ''' back through it.
    ''' </summary>
    Public WithEvents djslcomm_avp As lorvitroComm_AVPlayer

    Private videorunning As Boolean = False
    Private WithEvents VideoHandler As clsAFVideo

    Private audioOutput As AudioPlayer
    Private audiocue As clsAudioCue

    ''' <summary>
    ''' The latest cue of each kind is kept here; Form_Load creates defaults so tmrMedia_Tick and
    ''' Service_Command_Ready can read them before any request arrives.
    ''' </summary>
    Private cameracue As clsCameraCue
    Private cameramanager As clsOutputControl

    ''' <summary>
    ''' Cue that last started the camera; Service_Camera compares its CameraName to decide whether a
    ''' display cue can just show the running feed.
    ''' </summary>
    Private readycue As clsCameraCue

    Private stillcue As clsStillCue
    Private stillmanager As clsOutputControl

    Private wmpcue As clsWMPCue
    Private wmpmanager As clsOutputControl

    Private slideManager As clsOutputControl
    Private slideEngine As clsSlideShowEngine

    Private deviceControl As clsDeviceControl
    Private Cameras As clsCameras 'hold available cameras

    Private _assigned As Boolean = False
    ''' <summary>
    ''' Set True only after StartVideo has been awaited, and False after a stop cue.
    ''' </summary>
    Private _cameraready As Boolean

    Private _isInitializingComponent As Boolean
    ''' <summary>
    ''' Window size recorded by Form_Settings; Service_Command_Reposition restores it.
    ''' </summary>
    Private _originalsize As Size = New Size(0, 0)

#Region "handlers"
    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
        [Exit]()
    End Sub
    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        Try
            ' A missing or unreadable help file is reported in a message box instead of ending the
            ' program.
            Using helpForm As lorvitroHelp = lorvitroHelp.FromFile("Music Show - Help", "Log Help.htm", Me.GetType())
                helpForm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Could not load the help file: " & ex.Message, "Help Error")
        End Try
    End Sub
    Private Sub ButtonH_Click(sender As Object, e As EventArgs) Handles ButtonH.Click
        Service_Command_Ready()
    End Sub
    Private Sub ButtonM_Click(sender As Object, e As EventArgs) Handles ButtonM.Click
        Service_Command_Minimize()
    End Sub
    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Service_Command_Status()
    End Sub
    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        djslcomm_avp.SetVerboseButtonState(CType(sender, Button), True)
    End Sub
    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The comparison binds before And, so this means Control held together with V; KeyPreview,
        ' set in Form_Load, lets the form see keys before its child controls.
        If e.Control And e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub
#End Region

#Region "logging"
    ''' <summary>
    ''' Hooks the UI-thread and app-domain unhandled-exception events before creating the logger, so
    ''' failures from then on reach Process_Global_Exception.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.Normal, Optional realtimelogging As Boolean = False)
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
        logger.FlushStartupEvents()
    End Sub
    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.", False)>
    Private Sub logger_Response_handler(packet As lorvitroIPC.Packet) Handles logger.Response
    End Sub
    ''' <summary>
    ''' Logs before terminating so the message can still be written; errors during termination are
    ''' swallowed because the form is already closing.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger")
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Messages are dropped when the logger is Nothing, as before logger_init.
    ''' </summary>
    Public Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If
    End Sub
    Public Sub logit(message As String, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.Info, Optional responsereq As Boolean = False)
        logit(New lorvitroMessage(message, severity), responsereq)
    End Sub
    ''' <summary>
    ''' Forwards each message of the stack in turn; a Nothing stack logs nothing.
    ''' </summary>
    Public Sub logit(stack As lorvitroStack, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.Info)
        If stack IsNot Nothing Then
            For Each message As lorvitroMessage In stack.Messages(False)
                logit(message, False)
            Next
        End If
    End Sub
    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub
    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        ' ExceptionObject need not be an Exception, so a placeholder keeps the report path
        ' uniform.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub
    ''' <summary>
    ''' Logs the message and stack trace at Error severity, saves the logger's messages, then ends
    ''' the process with exit code 1, so nothing after this runs.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim msg As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        logit(New lorvitroMessage(msg, lorvitroMessage.eSeverity.Error), False)
        logit(New lorvitroMessage(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), lorvitroMessage.eSeverity.Error), False)
        If logger IsNot Nothing Then
            logger.Save_Messages()
        End If
        Environment.Exit(1)
    End Sub
#End Region

#Region "comm"
    Private Sub comm_message(message As lorvitroMessage) Handles djslcomm_avp.Message
        logit(message, False)
    End Sub
    Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.Normal)
        djslcomm_avp = New lorvitroComm_AVPlayer(diagmode, False, True)
        djslcomm_avp.Initialize()
    End Sub
    ''' <summary>
    ''' Closing the form runs Form_Closing, so the whole player shuts down once no clients remain.
    ''' </summary>
    Private Sub comm_NoClients() Handles djslcomm_avp.NoClients
        logit("no clients")
        Me.Close()
    End Sub
    Private Sub comm_Term()
        If djslcomm_avp IsNot Nothing Then
            logit("shutting down server comm")
            logit(djslcomm_avp.Status)
            djslcomm_avp.Close()
            djslcomm_avp = Nothing
        End If
    End Sub
    ''' <summary>
    ''' A reply is built only when the command asks for one; otherwise response stays empty and
    ''' SendResponse skips it. The reply is sent after the command has run.
    ''' </summary>
    Private Sub comm_command_request(cmd As lorvitroComm.rqCommand, senderName As String) Handles djslcomm_avp.comm_command_request
        Dim response As String = ""
        logit("typed command request received from:" & senderName, lorvitroMessage.eSeverity.Error)
        logit(cmd.DisplayString, lorvitroMessage.eSeverity.Error)
        If cmd.RespReq Then
            response = "request command " & cmd.Command.ToString() & " received"
        End If
        Select Case cmd.Command
            Case lorvitroComm.eStdCommand.Exit
                Service_Command_Exit()
            Case lorvitroComm.eStdCommand.Status
                Service_Command_Status()
            Case lorvitroComm.eStdCommand.Reposition
                ' A client-requested reposition notifies back with Activate; local control mode
                ' does not.
                Service_Command_Reposition(True)
            Case lorvitroComm.eStdCommand.Ready
                Service_Command_Ready()
            Case lorvitroComm.eStdCommand.ControlMode
                Service_Command_ControlMode()
            Case lorvitroComm.eStdCommand.Minimize
                Service_Command_Minimize()
            Case Else
                logit("unsupported command received:" & cmd.Command.ToString(), lorvitroMessage.eSeverity.Warning)
        End Select
        SendResponse(response, senderName)
    End Sub
    Private Sub comm_devicecues_request(cues As lorvitroComm.rqDeviceCues, senderName As String) Handles djslcomm_avp.comm_devicecues_request
        Service_Command_rqDeviceCues(cues)
    End Sub
    Private Sub comm_scene_request(scene As lorvitroComm.rqScene, senderName As String) Handles djslcomm_avp.comm_scene_request
        Service_Command_rqScene(scene)
    End Sub
    Private Sub SendResponse(responseText As String, senderName As String)
        ' After Exit, Form_Closing has already run comm_Term and set djslcomm_avp to Nothing, so
        ' this check avoids replying on a closed link.
        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_avp IsNot Nothing Then
            logit("response requested from:" & senderName)
            djslcomm_avp.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)
        End If
    End Sub
#End Region

#Region "commands"
    ''' <summary>
    ''' Shows the exit, status and verbose buttons, then repositions without notifying clients.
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
    ''' Strips buttons, border and caption, then lays out the output controls for the current window
    ''' size.
    ''' </summary>
    Private Sub Service_Command_Ready()
        logit("before ready: position(" & Me.Location.ToString() & ") current size(" & Me.Size.ToString() & ")")
        ButtonH.Hide()
        ButtonM.Hide()
        Buttone.Hide()
        Buttons.Hide()
        Buttonv.Hide()
        ButtonHelp.Hide()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Text = ""
        Service_Command_Ready_special()
        logit("after ready: position(" & Me.Location.ToString() & ") current size(" & Me.Size.ToString() & ")")
    End Sub
    ''' <summary>
    ''' Returns the window to a normal, sizable frame of its saved size at the top-left of the
    ''' working area and shows the setup buttons.
    ''' </summary>
    Private Sub Service_Command_Reposition(Optional notify As Boolean = True)
        ButtonH.Show()
        ButtonH.BringToFront()
        ButtonM.Show()
        ButtonM.BringToFront()
        ButtonHelp.Show()
        ButtonHelp.BringToFront()
        Me.WindowState = FormWindowState.Normal
        Me.FormBorderStyle = FormBorderStyle.Sizable
        Me.Size = _originalsize
        ' The caption set here is also the text sent with Activate below.
        Me.Text = My.Application.Info.AssemblyName
        Me.Top = SystemInformation.WorkingArea.Top
        Me.Left = SystemInformation.WorkingArea.Left
        Service_Command_Reposition_special()
        If notify Then
            logit("responding with activate")
            djslcomm_avp.Respond_Command_Activate(Me.Text, "")
        End If
    End Sub
    ''' <summary>
    ''' Builds a status stack, lets Service_Command_Status_special add WMP, camera, comm and video
    ''' details, then logs each entry as plain text.
    ''' </summary>
    Private Sub Service_Command_Status()
        logit("--Status--", lorvitroMessage.eSeverity.Info, True)
        Dim stack As New lorvitroStack
        stack.PushStatus("version", My.Application.Info.Version.ToString(), 21)
        stack.PushStatus("build", Trim(Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), 21)
        stack.PushStatus("form", "position(" & Me.Location.ToString() & ") current size(" & Me.Size.ToString() & ")", 21)
        stack.PushStatus("runtime", "framework description: " & RuntimeInformation.FrameworkDescription, 21)
        Service_Command_Status_special(stack)
        For Each message As lorvitroMessage In stack.Messages(False)
            logit(message.Message(lorvitroMessage.eMessageFormat.Plain))
        Next
    End Sub
    Private Sub [Exit]()
        logit("exit")
        Me.Close()
    End Sub
    ''' <summary>
    ''' Stretches the still and WMP controls over the form first, then the managers re-apply each
    ''' current cue's percentage layout over that.
    ''' </summary>
    Private Sub Service_Command_Ready_special()
        ButtonF.Hide()
        With imgstill
            .Top = 0
            .Left = 0
            .Size = Me.Size
        End With
        With WMP
            .Top = 0
            .Left = 0
            .Size = Me.Size
        End With
        cameramanager.Initialize(Me.Size, cameracue)
        stillmanager.Initialize(Me.Size, stillcue)
        wmpmanager.Initialize(Me.Size, wmpcue)
    End Sub
    Private Sub Service_Command_Reposition_special()
        ButtonF.Show()
        ButtonF.BringToFront()
    End Sub
    Private Sub Service_Command_Status_special(stack As lorvitroStack)
        stack.PushStatus("wmp version", WMP.versionInfo, 21)
        stack.Push(Cameras.Status, lorvitroMessage.eSeverity.Info)
        stack.Push(djslcomm_avp.Status, lorvitroMessage.eSeverity.Info)
        stack.Push(VideoHandler.Status, lorvitroMessage.eSeverity.Info)
    End Sub
#End Region

#Region "video"
    Private Sub VideoHandler_Init(Optional verbose As Boolean = False)
        VideoHandler = New clsAFVideo(verbose)
    End Sub
    Private Sub VideoHandler_Term()
        If VideoHandler IsNot Nothing Then
            ' Running video is stopped before the handler is released.
            VideoHandler.StopVideo()
            VideoHandler = Nothing
        End If
    End Sub
    Private Sub VideoHandler_VideoError(sender As Object, e As String) Handles VideoHandler.VideoError
        logit(VideoHandler_SourceName(sender) & " VideoError:" & e, lorvitroMessage.eSeverity.Warning)
    End Sub
    Private Sub VideoHandler_VideoMessage(sender As Object, e As String) Handles VideoHandler.VideoMessage
        logit(VideoHandler_SourceName(sender) & " VideoMessage:" & e)
    End Sub
    Private Sub VideoHandler_VideoStarted(sender As Object, e As clsAFVideo.VideoStartedEventArgs) Handles VideoHandler.VideoStarted
        logit(VideoHandler_SourceName(sender) & " VideoStarted:" & e.CameraInfo)
    End Sub
    Private Sub VideoHandler_VideoStopped(sender As Object, e As clsAFVideo.VideoStoppedEventArgs) Handles VideoHandler.VideoStopped
        logit(VideoHandler_SourceName(sender) & " VideoStopped: cancelled(" & e.WasCancelled.ToString() & ") disposed(" & e.WasDisposed.ToString() & ")")
    End Sub
    ''' <summary>
    ''' Labels log lines with "VideoHandler" when the event came from the current handler, otherwise
    ''' "Unknown".
    ''' </summary>
    Private Function VideoHandler_SourceName(sender As Object) As String
        Dim name As String = "Unknown"
        If sender.Equals(VideoHandler) Then
            name = "VideoHandler"
        End If
        Return name
    End Function
#End Region

#Region "form"
    ''' <summary>
    ''' Maximizes first so Service_Command_Ready lays out the output controls against the maximized
    ''' size.
    ''' </summary>
    Private Sub ButtonF_Click(sender As Object, e As EventArgs) Handles ButtonF.Click
        logit("before full: position(" & Me.Location.ToString() & ") current size(" & Me.Size.ToString() & ")")
        Me.WindowState = FormWindowState.Maximized
        logit("after full: position(" & Me.Location.ToString() & ") current size(" & Me.Size.ToString() & ")")
        Service_Command_Ready()
    End Sub
    ''' <summary>
    ''' Stops the timer first so no tick touches controls being disposed, then closes comm, audio,
    ''' WMP and video, saves the window position, and terminates the logger last so earlier steps
    ''' can still log.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        logit("closing")
        tmrMedia.Enabled = False
        comm_Term()
        If audioOutput IsNot Nothing Then
            logit("shutting down audio player")
            audioOutput.StopPlayback()
            audioOutput.Dispose()
            audioOutput = Nothing
        End If
        If WMP IsNot Nothing Then
            logit("shutting down wmp")
            WMP.Ctlcontrols.stop()
            WMP.Dispose()
            WMP = Nothing
        End If
        VideoHandler_Term()
        logit("saving settings")
        ' Saved so Form_Settings can restore the window position on the next start.
        My.Settings.AVPoint = Me.Location
        My.Settings.Save()
        logger_Term()
        MyBase.Finalize()
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Order matters: the logger comes first so every later step can log, comm must exist before
    ''' its Client_Launched check, and tmrMedia is enabled last because each tick reads the cues and
    ''' managers created here.
    ''' </summary>
    Private Sub Form_Load() Handles Me.Load
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        logger_init()
        comm_Init()
        Form_Settings()
        Me.KeyPreview = True
        logit("ctrl-v for diag mode enabled")
        ' When not started by a client, the control-mode buttons are shown so the window can be
        ' operated directly.
        If Not djslcomm_avp.Client_Launched Then
            Service_Command_ControlMode()
        End If
        djslcomm_avp.SetVerboseButtonState(Buttonv, False)

        logit("instantiate device control")
        deviceControl = New clsDeviceControl

        logit("instantiate audio player and cue")
        audiocue = New clsAudioCue
        audioOutput = New AudioPlayer

        logit("instantiate wmp")
        wmpcue = New clsWMPCue
        ' WMP starts behind other controls with no UI and no autostart; Service_WMP brings it
        ' forward on a show or switch cue.
        With WMP
            .uiMode = "none"
            .stretchToFit = True
            .settings.autoStart = False
            .SendToBack()
            .Enabled = False
        End With
        wmpmanager = New clsOutputControl(WMP)

        logit("instantiate still")
        stillcue = New clsStillCue
        imgstill.Enabled = False
        stillmanager = New clsOutputControl(imgstill)

        logit("instantiate camera support")
        cameracue = New clsCameraCue
        cameramanager = New clsOutputControl(pbCameraOutput)
        logit("video handler init")
        VideoHandler_Init()
        logit(VideoHandler.Status)
        logit("finding cameras")
        Cameras = New clsCameras
        Cameras.AddCameras(clsAFVideo.AvailableCameras())
        logit(Cameras.Status)

        slideEngine = New clsSlideShowEngine(pbSlides, clsMusicShow.MUSICSHOWAV)
        slideManager = New clsOutputControl(pbSlides)

        logit("enabling media timer, still/slide/wmp support")
        ' At 300 ms per tick, drifting controls step about three times a second, and media status
        ' goes out every second tick, about every 0.6 s.
        With tmrMedia
            .Enabled = True
            .Interval = 300
        End With
    End Sub
    ''' <summary>
    ''' The saved location is applied, then passed with the current size through
    ''' WinEnviron.FormLocation, whose result becomes the final location; an empty saved point
    ''' leaves the designer location.
    ''' </summary>
    Private Sub Form_Settings()
        Dim environ As New WinEnviron
        If Not My.Settings.AVPoint.IsEmpty Then
            Me.Location = My.Settings.AVPoint
        End If
        If Not My.Settings.AVPoint.IsEmpty Then
            Me.Location = environ.FormLocation(My.Settings.AVPoint, Me.Size)
        End If
        _originalsize = Me.Size
    End Sub
#End Region

    ''' <summary>
    ''' Returns the first existing path, or String.Empty. Order: the name as given, then MUSICSHOWAV
    ''' plus the name, then by cue type MUSICSHOWAV plus name plus each still or audio extension in
    ''' list order, or MUSICSHOWSLIDESHOWS plus name plus .xml. Paths are joined by plain
    ''' concatenation, so the folder constants carry their own separator.
    ''' </summary>
    Private Function Valid_Media(ByRef ifile As String, cuetype As eType) As String
        Dim file_ready As String = String.Empty
        Dim exists As Boolean = True 'for readability only
        'does it exist?
        'MUSICSHOWAV\[file]
        'MUSICSHOWAV\[file].[extension]
        'MUSICSHOWSLIDESHOWS\[file].xml
        'return file_ready if valid else empty string

        'as passed
        If exists = File.Exists(ifile) Then
            file_ready = ifile
            'MUSICSHOWAV
        ElseIf exists = File.Exists(clsMusicShow.MUSICSHOWAV & ifile) Then
            file_ready = clsMusicShow.MUSICSHOWAV & ifile
        ElseIf exists = (cuetype = eType.still) Then
            For Each ext In clsStillCue.Extensions
                'MUSICSHOWAV + [extension]
                If File.Exists(clsMusicShow.MUSICSHOWAV & ifile & ext) Then
                    file_ready = clsMusicShow.MUSICSHOWAV & ifile & ext
                    Exit For
                End If
            Next
        ElseIf exists = (cuetype = eType.wmp) Then
            For Each ext In clsAudioCue.Extensions
                'MUSICSHOWAV + [extension]
                If File.Exists(clsMusicShow.MUSICSHOWAV & ifile & ext) Then
                    file_ready = clsMusicShow.MUSICSHOWAV & ifile & ext
                    Exit For
                End If
            Next
        ElseIf exists = (cuetype = eType.slide) Then
            If File.Exists(clsMusicShow.MUSICSHOWSLIDESHOWS & ifile & ".xml") Then
                file_ready = clsMusicShow.MUSICSHOWSLIDESHOWS & ifile & ".xml"
            End If
        End If

        Return file_ready

    End Function
    ''' <summary>
    ''' Play and stop are tested independently. Volume is a percentage scaled to the 0 to 1 range,
    ''' so 75 becomes 0.75, and only playloop asks the player to loop.
    ''' </summary>
    Private Sub Service_Audio(audiocue As clsAudioCue)
        Me.audiocue = audiocue 'record latest request
        If audiocue.Action = clsAudioCue.eAudioAction.playonce OrElse
                audiocue.Action = clsAudioCue.eAudioAction.playloop Then
            logit("audio play received for file:" & audiocue.File)
            Dim audiofile As String = Valid_Media(audiocue.File, eType.wmp)
            If audiofile <> String.Empty Then
                audioOutput.PlayFile(audiofile, audiocue.Volume / 100, audiocue.Action = clsAudioCue.eAudioAction.playloop)
            Else
                logit("invalid media file specified for audio", lorvitroMessage.eSeverity.Warning)
            End If
        End If
        If audiocue.Action = clsAudioCue.eAudioAction.stop Then
            logit("audio stop received")
            audioOutput.StopPlayback()
        End If

    End Sub
    ''' <summary>
    ''' As an Async Sub, it returns to its caller at the first Await, so Service_Command_DeviceCues
    ''' goes on to still and WMP cues while the camera starts. An Index above -1 means a camera is
    ''' assigned to the cue's name; otherwise ready and display cues are ignored.
    ''' </summary>
    Private Async Sub Service_Camera(cameracue As clsCameraCue)
        Me.cameracue = cameracue
        If cameracue.Action = clsCameraCue.eCameraAction.none Then
            'nothing to do
        ElseIf cameracue.Action = clsCameraCue.eCameraAction.stop Then
            pbCameraOutput.Visible = False
            Await VideoHandler.StopVideo()
            _cameraready = False
        ElseIf cameracue.Action = clsCameraCue.eCameraAction.ready AndAlso Cameras.ByAssignment(cameracue.CameraName).Index > -1 Then
            readycue = cameracue
            cameramanager.Initialize(Me.Size, cameracue)
            Await VideoHandler.StartVideo(pbCameraOutput, Cameras.ByAssignment(cameracue.CameraName))
            _cameraready = True
        ElseIf cameracue.Action = clsCameraCue.eCameraAction.display AndAlso Cameras.ByAssignment(cameracue.CameraName).Index > -1 Then
            ' AndAlso keeps readycue from being read while it may be Nothing; it is assigned
            ' before _cameraready first becomes True.
            If _cameraready AndAlso cameracue.CameraName = readycue.CameraName Then
                pbCameraOutput.Visible = True
            Else
                logit("camera display received but camera not ready", lorvitroMessage.eSeverity.Warning)
                readycue = cameracue
                cameramanager.Initialize(Me.Size, cameracue)
                Await VideoHandler.StartVideo(pbCameraOutput, Cameras.ByAssignment(cameracue.CameraName))
                _cameraready = True
                pbCameraOutput.Visible = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Play cues re-lay out pbSlides and bring it to the front; a hide cue stops the engine without
    ''' changing pbSlides visibility here.
    ''' </summary>
    Private Sub Service_Slide(cue As clsSlideCue)
        If cue.Action = clsSlideCue.eSlideAction.playonce OrElse cue.Action = clsSlideCue.eSlideAction.playloop Then
            slideManager.Initialize(Me.Size, cue)
            slideEngine.Play(cue.File, cue.Action = clsSlideCue.eSlideAction.playloop)
            pbSlides.Visible = True
            pbSlides.BringToFront()

        ElseIf cue.Action = clsSlideCue.eSlideAction.hide Then
            slideEngine.Stop()
        End If

    End Sub
    ''' <summary>
    ''' A named file that cannot be resolved aborts the whole cue, including hide, and sends no
    ''' status. An empty file name keeps whatever image is already loaded.
    ''' </summary>
    Private Sub Service_Still(stillcue As clsStillCue)
        Dim stillfile As String = ""

        With stillcue
            If .File <> "" Then
                stillfile = Valid_Media(.File, eType.still)
                If stillfile = String.Empty Then
                    logit("invalid media file specified for still", lorvitroMessage.eSeverity.Warning)
                    Return

                End If
            End If
            If .Action = clsStillCue.eStillAction.show Then

                ' Tag holds the path of the loaded image, so repeating the same file skips
                ' reloading; disposing the old image first releases the file it was read from.
                If stillfile = "" OrElse imgstill.Tag?.ToString = stillfile Then
                    'nothing to do
                Else
                    If imgstill.Image IsNot Nothing Then
                        imgstill.Image.Dispose()
                    End If

                    imgstill.Image = Image.FromFile(stillfile)
                    imgstill.Tag = stillfile
                    imgstill.SizeMode = PictureBoxSizeMode.StretchImage

                End If
                ' Layout is re-applied on every show, even when the image is unchanged.
                stillmanager.Initialize(Me.Size, stillcue)
                imgstill.Visible = True
                imgstill.BringToFront()
                imgstill.Refresh()

            End If
            If .Action = clsStillCue.eStillAction.hide Then
                imgstill.Visible = False
            End If
        End With
        Status_Still()
    End Sub
    ''' <summary>
    ''' Action is a set of flags tested with And; hide wins and returns at once without sending
    ''' media status. The remaining flags apply in a fixed order: layout, pause, restart, play,
    ''' show, loop mode, new media, switch.
    ''' </summary>
    Private Sub Service_WMP(wmpcue As clsWMPCue)
        Dim wmp_still As String = "" 'media file after processing
        Dim newMedia As IWMPMedia
        With wmpcue
            If .Action And clsWMPCue.eWMPAction.hide Then
                WMP.Visible = False
                WMP.uiMode = "invisible"
                WMP.Ctlcontrols.stop()
                WMP.SendToBack()
                Return
            End If
            If .File <> "" Then
                'validate file
                wmp_still = Valid_Media(.File, eType.wmp)
                If wmp_still = String.Empty Then
                    logit("invalid media file specified for WMP: " & .File, lorvitroMessage.eSeverity.Warning)
                    Return
                End If
            End If

            If .Action And (clsWMPCue.eWMPAction.media_new Or
                clsWMPCue.eWMPAction.media_switch Or
                clsWMPCue.eWMPAction.show_show) Then
                'display WMP
                WMP.stretchToFit = True
                wmpmanager.Initialize(Me.Size, wmpcue)
            End If
            ' Both the pause and the stop flag pause playback, keeping the current position.
            If .Action And clsWMPCue.eWMPAction.play_pause OrElse
                .Action And clsWMPCue.eWMPAction.play_stop Then
                WMP.Ctlcontrols.pause()
            End If
            If .Action And clsWMPCue.eWMPAction.play_play_restart Then
                WMP.Ctlcontrols.stop()
                WMP.Ctlcontrols.play()
                WMP.settings.volume = .Volume
            End If
            If .Action And clsWMPCue.eWMPAction.play_play Then
                WMP.Ctlcontrols.play()
                WMP.settings.volume = .Volume
            End If
            If .Action And clsWMPCue.eWMPAction.show_show Then
                WMP.Visible = True
                WMP.BringToFront()
                WMP.uiMode = "none"
                WMP.settings.volume = .Volume
            End If
            ' The flag test yields a number; nonzero turns looping on and zero turns it off, on
            ' every cue that gets this far.
            WMP.settings.setMode("loop", .Action And clsWMPCue.eWMPAction.playback_loop)
            If .Action And clsWMPCue.eWMPAction.media_new Then
                ' With autoStart off, the new media is loaded without playing, and stays without
                ' UI while WMP is hidden.
                newMedia = WMP.newMedia(wmp_still)
                WMP.currentMedia = newMedia
                If WMP.Visible = False Then
                    WMP.uiMode = "invisible"
                End If
                WMP.settings.volume = .Volume
            End If
            If .Action And clsWMPCue.eWMPAction.media_switch Then
                WMP.Visible = True
                WMP.BringToFront()
                WMP.uiMode = "none"
                ' The URL is replaced only when it differs from the requested file, then playback
                ' starts either way.
                If WMP.URL <> wmp_still Then
                    WMP.URL = wmp_still
                End If
                WMP.Ctlcontrols.play()
                WMP.settings.volume = .Volume
            End If

            Respond_Media()
        End With
    End Sub

    ''' <summary>
    ''' Both request handlers unwrap their cue collection and pass it to Service_Command_DeviceCues;
    ''' a Nothing request is only logged.
    ''' </summary>
    Private Async Sub Service_Command_rqDeviceCues(rqcues As lorvitroComm.rqDeviceCues)
        If rqcues Is Nothing Then
            logit("cues request is nothing", lorvitroMessage.eSeverity.Warning)
        Else
            Service_Command_DeviceCues(rqcues.DeviceCues)
        End If
    End Sub
    Private Async Sub Service_Command_rqScene(rqscene As lorvitroComm.rqScene)
        If rqscene Is Nothing Then
            logit("scene request is nothing", lorvitroMessage.eSeverity.Warning)
        Else
            Service_Command_DeviceCues(rqscene.Scene.DeviceCues)
        End If
    End Sub

    ''' <summary>
    ''' Cues are handled in a fixed order, slide, audio, camera, still, WMP, each found by its type
    ''' and device name.
    ''' </summary>
    Private Sub Service_Command_DeviceCues(cues As clsDeviceCues)
        If cues Is Nothing Then
            logit("cues request is nothing", lorvitroMessage.eSeverity.Warning)
            Return
        End If
        If cues.DevicecueExists(Of clsSlideCue)() Then
            Dim slidecue As clsSlideCue = cues.DevicecueOfByDeviceName(Of clsSlideCue)("Slide")
            Service_Slide(slidecue)
        End If

        'handle audio
        If cues.DevicecueExists(Of clsAudioCue)() Then
            Dim audiocue As clsAudioCue = cues.DevicecueOfByDeviceName(Of clsAudioCue)("Audio")
            Service_Audio(audiocue)
        End If

        'handle camera
        If cues.DevicecueExists(Of clsCameraCue)() Then
            Dim cameracue = cues.DevicecueOfByDeviceName(Of clsCameraCue)("Camera")
            Service_Camera(cameracue)
        End If

        'handle still

        If cues.DevicecueExists(Of clsStillCue)() Then
            Dim stillcue = cues.DevicecueOfByDeviceName(Of clsStillCue)("Still")
            Service_Still(stillcue)
        End If

        'handle wmp

        If cues.DevicecueExists(Of clsWMPCue)() Then
            Dim wmpcue As clsWMPCue = cues.DevicecueOfByDeviceName(Of clsWMPCue)("WMP")
            Service_WMP(wmpcue)
        End If

    End Sub

    ''' <summary>
    ''' Reports still state: mediaopen when an image path is stored in Tag, and visibility as -1
    ''' when shown, 0 when hidden.
    ''' </summary>
    Private Sub Status_Still()
        Dim msg As New lorvitroComm.rsMedia 'media
        With msg
            If Convert.ToString(imgstill.Tag) <> "" Then
                .WMPPlayState = lorvitroComm.eMediaState.mediaopen
            End If
            .WMPVisible = IIf(imgstill.Visible, IIf(True, -1, 0), IIf(False, -1, 0))
        End With
        djslcomm_avp.Respond_Media(msg, "*")
    End Sub
    ''' <summary>
    ''' Builds a fresh snapshot each time; media fields are filled only when WMP has current media,
    ''' otherwise just snap, status and visibility go out.
    ''' </summary>
    Private Sub Respond_Media()
        Dim msg As New lorvitroComm.rsMedia 'media
        With msg
            .Snap = New lorvitroComm.rsMedia.clsSnap(Me)
            .WMPStatus = WMP.status
            .WMPVisible = WMP.Visible
            If WMP.currentMedia IsNot Nothing Then
                If .WMPDurationString <> WMP.currentMedia.durationString Then
                    .WMPDurationString = WMP.currentMedia.durationString
                    .WMPDuration = WMP.currentMedia.duration
                End If
                If .WMPMedia <> WMP.currentMedia.name Then
                    .WMPMedia = WMP.currentMedia.name
                End If

                If .WMPPos <> WMP.Ctlcontrols.currentPosition Then
                    .WMPPos = WMP.Ctlcontrols.currentPosition
                End If
                If .WMPPlayState <> WMP.playState Then
                    .WMPPlayState = WMP.playState
                End If
            End If
        End With
        djslcomm_avp.Respond_Media(msg, "*")
    End Sub
#Region "Property and Event Handlers"
    'tmrMedia

    Private Sub tmrMedia_Tick(eventSender As Object, EventArgs As System.EventArgs) Handles tmrMedia.Tick

        ' Static keeps the count across ticks.
        Static counter As Integer = 0
        Dim Ontop As List(Of Control) = New List(Of Control)

        ' Visible controls whose cue has a negative ZOrder, plus visible slides, are obstacles;
        ' each manager skips its own control.
        If pbCameraOutput.Visible AndAlso cameracue.ZOrder < 0 Then Ontop.Add(pbCameraOutput)
        If pbSlides.Visible Then Ontop.Add(pbSlides)
        If imgstill.Visible AndAlso stillcue.ZOrder < 0 Then Ontop.Add(imgstill)
        If WMP.Visible AndAlso wmpcue.ZOrder < 0 Then Ontop.Add(WMP)
        cameramanager.Drift(Me.Size, Ontop)
        wmpmanager.Drift(Me.Size, Ontop)
        stillmanager.Drift(Me.Size, Ontop)
        slideManager.Drift(Me.Size, Ontop)

        ' Every second tick sends a media snapshot, then the count restarts.
        counter += 1
        If counter >= 2 Then
            Respond_Media()
            counter = 0
        End If
    End Sub

    'WMP ErrorEvent

    Private Sub WMP_ErrorEvent(eventSender As Object, eventArgs As System.EventArgs)
        ' Logs every error item WMP holds, indexed from 0.
        Dim i As Integer
        With WMP
            ' Error items are indexed from 0.
            For i = 0 To .Error.errorCount - 1
                With .Error.Item(i)
                    logit("WMP_Error: Code(" & .errorCode & "),Desc(" & .errorDescription & "),Remedy(" & .remedy & ")", lorvitroMessage.eSeverity.Error)
                End With
            Next i
        End With
    End Sub

    'WMP StatusChange

    Private Sub WMP_StatusChange(eventSender As Object, eventArgs As System.EventArgs)
        ' Forwards each WMP status change to clients as a media snapshot.
        Respond_Media()
    End Sub

#End Region
End Class
