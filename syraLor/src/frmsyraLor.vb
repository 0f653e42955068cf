' Shows a count-down or count-up timer that is driven by commands from the lorvitroComm channel
' and by the form's own buttons. Form_Load creates the logger first, then the comm object, then
' restores the saved window position. Incoming commands go through comm_command_request to the
' Service_ methods. The timer value is computed as an anchor value plus or minus stopwatch time,
' and Synchronize can realign it with a partner. Closing shuts down comm, saves the location and
' stops the logger last. Global exception handlers log the failure and end the process.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports ixdevio
Imports ixdevio.lorvitroComm

Public Class frmsyraLor

    ''' <summary>
    ''' Created in logger_init. Every logit overload checks it for Nothing, so calls made before
    ''' logger_init are dropped silently.
    ''' </summary>
    Public WithEvents logger As lorvitroClient_Log

    ''' <summary>
    ''' Registers the process-wide exception handlers before the logger exists.
    ''' Process_Global_Exception checks the logger for Nothing, so an early failure still exits
    ''' cleanly.
    ''' </summary>
    Private Sub logger_init(Optional ByVal clientname As String = "",
                            Optional ByVal diagmode As lorvitroComm.eDiagMode = eDiagMode.dmNormal,
                            Optional ByVal realtimelogging As Boolean = False)

        'global exception handlers (exception handler module)
        'thread exceptions
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler

        'unhandled exceptions for non-UI threads
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()

    End Sub

    Private Sub logger_Term()

        ' Logged before Term so that this message still goes through a live logger.
        logit("terminating logger")

        ' Exceptions from Term are swallowed so that form closing can finish.
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If

        Catch ex As Exception
            'supress all exceptions
            Exit Try
        End Try
    End Sub

    Public Sub logit(ByVal message As lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message)
        End If
    End Sub

    Public Sub logit(ByVal message As String,
                     Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo,
                     Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, severity)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing message stack is ignored, as is a missing logger.
    ''' </summary>
    Public Sub logit(ByVal stack As lorvitroMessages,
                     Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

        If stack IsNot Nothing AndAlso logger IsNot Nothing Then
            logger.Logit(stack, severity)
        End If
    End Sub

    ''' <summary>
    ''' Raised for exceptions on the UI thread that no code catches.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception

        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    ''' <summary>
    ''' ExceptionObject may not be an Exception (a non-CLS throw), so it is wrapped in a new one to
    ''' keep one code path.
    ''' </summary>
    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If

        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Logs the message and the stack trace at error severity, saves the logger's messages, then
    ''' ends the process with exit code 1.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim errorMsg As String = $"Unhandled Exception ({context}): {ex.Message}"

        If logger IsNot Nothing Then
            ' Log detailed trace information
            logger.Logit(errorMsg, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)

            ' Ensure all messages are saved before quitting
            logger.Save_Messages()
        End If

        ' Crucial step: Exit the application to prevent unpredictable behavior 
        ' after a fatal exception.
        Environment.Exit(1)
    End Sub

    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
        [Exit]()

    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.CountDown)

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

    ''' <summary>
    ''' Passes the clicked button and True to the comm object. Form_Load makes the same call with
    ''' False.
    ''' </summary>
    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        djslcomm_countdown.SetVerboseButtonState(sender, True)

    End Sub

    ''' <summary>
    ''' This sees keys only while another control has focus because Form_Load sets KeyPreview.
    ''' Ctrl+V turns on control mode.
    ''' </summary>
    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Control And e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub

    ''' <summary>
    ''' Created in comm_Init and set to Nothing in comm_Term. Its Messages, NoClients and
    ''' comm_command_request events are handled below.
    ''' </summary>
    Public WithEvents djslcomm_countdown As lorvitroComm_CountDown

    Private Sub comm_message(ByVal stack As lorvitroMessages) Handles djslcomm_countdown.Messages
        logit(stack)
    End Sub

    Private Sub comm_Init(Optional ByVal diagmode As lorvitroComm.eDiagMode = eDiagMode.dmNormal)

        djslcomm_countdown = New lorvitroComm_CountDown(diagmode, False)
        djslcomm_countdown.Initialize()

    End Sub

    ''' <summary>
    ''' Closing the form runs Form_Closing, which shuts down comm and the logger in order.
    ''' </summary>
    Private Sub comm_NoClients() Handles djslcomm_countdown.NoClients
        logit("no clients")
        Me.Close()
    End Sub

    ''' <summary>
    ''' Logs the comm status before Close, then clears the reference so SendResponse and later calls
    ''' skip it.
    ''' </summary>
    Private Sub comm_Term()

        If djslcomm_countdown IsNot Nothing Then
            logit("shutting down server comm")
            logit(djslcomm_countdown.Status)
            djslcomm_countdown.Close()
            djslcomm_countdown = Nothing
        End If

    End Sub


    Private Sub comm_command_request(cmd As lorvitroComm.rqCommand, senderName As String) Handles djslcomm_countdown.comm_command_request

        ' The response text is built only when the sender asked for one. An empty string means
        ' SendResponse sends nothing.
        Dim responsetext As String = ""

        If cmd.RespReq Then
            responsetext = "request command " & cmd.Command.ToString & " received"
        End If

        Select Case cmd.Command
            Case eStdCommand.cExit
                Service_Command_Exit()

            Case eStdCommand.cStatus
                Service_Command_Status()

            Case eStdCommand.cReposition
                Service_Command_Reposition()

            Case eStdCommand.cReady
                Service_Command_Ready()

            Case eStdCommand.cControlMode
                Service_Command_ControlMode()

            Case eStdCommand.cMinimize
                Service_Command_Minimize()

            Case eStdCommand.cSynchronize
                Service_Command_Synchronize(cmd.Parm)

            Case eStdCommand.cUser
                ' Select Case True picks the first prefix that matches. For example, parm
                ' "COUNTDOWN:90" goes to the countdown handler with the full parm, so that handler
                ' removes the prefix itself.
                Select Case True
                    Case cmd.ParmCheck("COUNTDOWN:")
                        Service_UserCommand_CountDown(cmd.Parm)

                    Case cmd.ParmCheck("COUNTUP:")
                        Service_UserCommand_CountUp()

                    Case cmd.ParmCheck("STOP:")
                        Service_UserCommand_Stop()

                    Case cmd.ParmCheck("RESET:")
                        Service_UserCommand_Reset()

                    Case cmd.ParmCheck("RESUME:")
                        Service_UserCommand_Resume()

                    Case Else
                        logit("unsupported user command received:" & cmd.Parm, severity:=ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                End Select

            Case Else
                logit("unsupported command received:" & cmd.Command.ToString, severity:=ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End Select

        ' Runs after dispatch, including for unsupported commands, so a requested acknowledgement
        ' is always attempted.
        SendResponse(responsetext, senderName)

    End Sub

    Private Sub SendResponse(responseText As String, senderName As String)
        ' Skips the reply when comm_Term has already cleared the comm object.
        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_countdown IsNot Nothing Then
            logit("response requested from:" & senderName)
            djslcomm_countdown.Respond_Message(New rsMessage(responseText), senderName)
        End If

    End Sub


    ''' <summary>
    ''' Makes the exit, status and verbose buttons usable, then restores the window without sending
    ''' the activate reply.
    ''' </summary>
    Private Sub Service_Command_ControlMode()

        logit("controlmode enabled")

        With Me.Buttone
            .Enabled = True
            .Visible = True
        End With

        With Me.Buttons
            .Enabled = True
            .Visible = True
        End With

        With Me.Buttonv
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
    ''' Presentation layout: hides every button, fixes the border and clears the title. The position
    ''' is logged before and after because the border change can shift the window.
    ''' </summary>
    Private Sub Service_Command_Ready()
        logit("before ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
        Me.ButtonH.Hide()
        Me.ButtonM.Hide()
        Me.Buttone.Hide()
        Me.Buttons.Hide()
        Me.Buttonv.Hide()
        Me.Buttonhelp.Hide()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Text = ""

        Service_Command_Ready_special()

        logit("after ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")

    End Sub

    ''' <summary>
    ''' Undoes Ready. It restores the buttons, a sizable border, the size saved in Form_Settings and
    ''' the assembly name as title, then moves the window to the working-area corner.
    ''' </summary>
    Private Sub Service_Command_Reposition(Optional ByVal notify As Boolean = True)
        Me.ButtonH.Show()
        Me.ButtonH.BringToFront()

        Me.ButtonM.Show()
        Me.ButtonM.BringToFront()

        Me.Buttonhelp.Show()
        Me.Buttonhelp.BringToFront()

        Me.WindowState = FormWindowState.Normal
        Me.FormBorderStyle = FormBorderStyle.Sizable
        Me.Size = Me._originalsize
        ' Reposition_special sends this title in the activate reply.
        Me.Text = My.Application.Info.AssemblyName

        'now move the window to the top corner, fully visible on screen (made top left for projection)
        With Me
            'just do these due to problems moving divisionally right
            .Top = Windows.Forms.SystemInformation.WorkingArea.Top
            .Left = Windows.Forms.SystemInformation.WorkingArea.Left
        End With

        Service_Command_Reposition_special(notify)

    End Sub

    ''' <summary>
    ''' Builds a titled message stack with version, build data, window geometry and runtime, then
    ''' adds the comm status and logs it all.
    ''' </summary>
    Private Sub Service_Command_Status()

        logit("--Status--", severity:=ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, responsereq:=True)

        Dim stack As New ixdevio.lorvitroMessages(Me.Name)

        stack.StoreTitled("version", My.Application.Info.Version.ToString)
        ' Line breaks are removed so the build data fits on one titled entry.
        stack.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")))
        stack.StoreTitled("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
        stack.StoreTitled("runtime", "framework description: " & RuntimeInformation.FrameworkDescription)

        Service_Command_Status_special(stack)

        logit(stack)

    End Sub

    ''' <summary>
    ''' Brackets are needed because Exit is a VB keyword. Closing the form runs the normal
    ''' Form_Closing teardown.
    ''' </summary>
    Private Sub [Exit]()

        logit("exit")

        Me.Close()

    End Sub

    ''' <summary>
    ''' An empty hook that Ready calls after its standard layout changes.
    ''' </summary>
    Private Sub Service_Command_Ready_special()
    End Sub

    Private Sub Service_Command_Reposition_special(ByVal notify As Boolean)
        If notify Then
            logit("responding with activate")
            ' Tells the client the window is active and passes the current title.
            djslcomm_countdown.Respond_Command_Activate(Me.Text, "")
        End If
    End Sub

    Private Sub Service_Command_Status_special(ByVal stack As lorvitroMessages)
        stack.Chain(djslcomm_countdown.Status)
    End Sub

    'periodic timing sync message stamped with message send time
    Private Sub Service_Command_Synchronize(ByVal cmdparm As String)
        ' The parm is the partner's seconds value, a comma, and its send time in round-trip ("o")
        ' format. Any fields after the second are ignored.
        Dim parts() As String
        Dim partnerSeconds As Double
        Dim partnerUtc As DateTime
        Dim elapsedSeconds As Double
        Dim adjustedPartnerSeconds As Double
        Dim previousValue As Double

        ' An empty parm returns without logging anything.
        If String.IsNullOrWhiteSpace(cmdparm) Then Return

        parts = cmdparm.Split(","c)

        If parts.Length < 2 Then
            logit($"synchronize invalid parms: {cmdparm}", severity:=ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            Return
        End If

        ' Invariant culture makes "12.5" parse no matter which decimal separator the local system
        ' uses.
        If Not Double.TryParse(parts(0).Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, partnerSeconds) OrElse Not DateTime.TryParseExact(parts(1).Trim, "o", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind, partnerUtc) Then
            logit($"synchronize parse failed: {cmdparm}", severity:=ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            Return
        End If

        ' Transit time is now minus the partner's send time. A negative result from clock skew is
        ' clamped to 0 below.
        elapsedSeconds = (DateTime.UtcNow - partnerUtc.ToUniversalTime).TotalSeconds

        If elapsedSeconds < 0 Then elapsedSeconds = 0

        adjustedPartnerSeconds = partnerSeconds

        ' Transit time is added only while running, because a stopped timer did not advance after
        ' the message was sent.
        If Timer.Enabled Then
            adjustedPartnerSeconds += elapsedSeconds
        End If

        previousValue = _value

        ' Example countdown: initial 60, partner 20 and transit 0.5 while running give 60 - 20.5 =
        ' 39.5. AnchorTimer then restarts the stopwatch from 39.5. When stopped, only the anchor
        ' is set, so Resume continues from the synced value.
        Select Case _currentMode
            Case "COUNTUP:"
                _value = adjustedPartnerSeconds

                If Timer.Enabled Then
                    AnchorTimer(True)

                Else
                    _anchorValue = _value

                End If

            Case "COUNTDOWN:"
                _value = _initialCountDownSeconds - adjustedPartnerSeconds

                ' A countdown synced past zero stops at 0 and sends "timer expired" to "*", just
                ' as Timer_Tick does.
                If _value <= 0 Then
                    _value = 0
                    AnchorTimer(False)
                    djslcomm_countdown.Respond_Message(New rsMessage("timer expired"), "*")

                ElseIf Timer.Enabled Then
                    AnchorTimer(True)

                Else
                    _anchorValue = _value

                End If

            ' With no mode set by a count command, the value and display are left alone.
            Case Else
                logit($"synchronize ignored; inactive mode({_currentMode})", severity:=ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                Return
        End Select

        ' Drift is the new value minus the previous one, so a positive number means this display
        ' was behind.
        logit($"synchronize({_currentMode}): prev({previousValue:F3}) partner({partnerSeconds:F3}) transit({elapsedSeconds:F3}s) new({_value:F3}) drift({(_value - previousValue):F3}s)")

        Display(_value)

    End Sub

    ''' <summary>
    ''' Only the sign is used in the value arithmetic: positive counts up, negative counts down.
    ''' Display also uses a positive value to choose white text.
    ''' </summary>
    Private _incr As Double

    ''' <summary>
    ''' Recorded in Form_Settings and restored by Reposition.
    ''' </summary>
    Private _originalsize As New Drawing.Size

    ''' <summary>
    ''' The last computed timer reading in seconds, and the value that Display shows.
    ''' </summary>
    Private _value As Double


    ' Timer accumulator handling
    Private _currentMode As String = "" 'COUNTUP or COUNTDOWN (or "" for unknown)
    ''' <summary>
    ''' The starting seconds of the countdown. Synchronize subtracts the partner's elapsed seconds
    ''' from it.
    ''' </summary>
    Private _initialCountDownSeconds As Double = 0
    ''' <summary>
    ''' The value when the stopwatch last restarted. The current value is this plus or minus the
    ''' stopwatch seconds, so accuracy does not depend on how regularly Tick fires.
    ''' </summary>
    Private _anchorValue As Double = 0
    Private ReadOnly _anchorWatch As New Stopwatch()


    ''' <summary>
    ''' Copies _value into the anchor before the stopwatch restarts or resets, so callers must set
    ''' _value to the current reading first. Any elapsed time not already in _value is discarded.
    ''' </summary>
    Private Sub AnchorTimer(running As Boolean)
        _anchorValue = _value

        If running Then
            _anchorWatch.Restart()
            Timer.Enabled = True

        Else
            _anchorWatch.Reset()
            Timer.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Count-up shows white. Countdown shows lime above 30, yellow above 10 and orange-red at 10 or
    ''' below. For example, 10.5 is yellow and 10 is red.
    ''' </summary>
    Private Sub Display(ivalue As Double)

        With lblTimer
            If _incr > 0 Then
                .ForeColor = Color.White
            Else
                Select Case ivalue
                    Case Is > 30
                        'green
                        .ForeColor = Color.Lime
                    Case Is > 10
                        'yellow
                        .ForeColor = Color.Yellow
                    Case Else
                        'red
                        .ForeColor = Color.OrangeRed
                End Select
            End If
        End With

        'text
        Dim tvalue As Decimal = CDec(ivalue)
        ' The value is converted to Decimal for clsMusicShow.ShowTime, which is given the label
        ' text.
        clsMusicShow.ShowTime(tvalue, lblTimer.Text)

    End Sub
    ''' <summary>
    ''' A shared helper that shows the exception message, the module name passed in and the name of
    ''' the failing method from TargetSite.
    ''' </summary>
    Public Shared Sub DisplayException(ByVal moduleName As String, ByVal e As Exception)
        Dim message As String
        Dim caption As String

        message = "Exception: " & e.Message & vbCrLf _
        & "Module: " & moduleName & vbCrLf _
        & "Method: " & e.TargetSite.Name
        caption = "Unexpected Exception"
        MessageBox.Show(message, caption, MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Order matters: comm_Term logs the comm status, so logger_Term must come last.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        logit("closing")

        comm_Term()

        ' Form_Settings reads this location back on the next load.
        My.Settings.FormPoint = Me.Location
        My.Settings.Save()

        logger_Term()

    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The logger is created first so that comm setup and the later steps can log.
        logger_init()
        comm_Init()

        Form_Settings()

        ' Required for the Ctrl+V handler in Common_KeyDown.
        Me.KeyPreview = True

        logit("ctrl-v for diag mode enabled")

        ' When comm reports Client_Launched as false, the control buttons are shown so the window
        ' can be used on its own.
        If Not djslcomm_countdown.Client_Launched Then
            Service_Command_ControlMode()
        End If

        'set verbose to button state
        djslcomm_countdown.SetVerboseButtonState(Buttonv, False)

    End Sub

    Private Sub Form_Settings()
        ' Applies a saved location only if it is non-empty. WinEnviron.FormLocation adjusts it
        ' using the current form size.
        Dim myenviron As New WinEnviron

        If Not My.Settings.FormPoint.IsEmpty Then
            'form is updated based on user vertical positioning
            Me.Location = myenviron.FormLocation(My.Settings.FormPoint, Me.Size)

        End If

        ' Taken after the location is restored. Reposition later restores this size.
        Me._originalsize = Me.Size

    End Sub

    Private Sub Service_UserCommand_CountDown(ByVal command As String)
        Try
            ' Drops the first 10 characters (the prefix length), so "COUNTDOWN:90" gives 90. CDbl
            ' follows the current culture.
            _initialCountDownSeconds = CDbl(command.Remove(0, "COUNTDOWN:".Length))
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            logit("invalid countdown value:" & command, severity:=ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            Exit Sub
        End Try
        _currentMode = "COUNTDOWN:"
        _value = _initialCountDownSeconds

        _incr = -1 / 4

        logit("countdown request value:" & _value.ToString)
        Display(_value)
        ' Anchors the stopwatch at the new starting value and starts the timer.
        AnchorTimer(True)

    End Sub

    ''' <summary>
    ''' Starts counting up from 0 and clears any countdown start so that Synchronize uses count-up
    ''' rules.
    ''' </summary>
    Private Sub Service_UserCommand_CountUp()
        _currentMode = "COUNTUP:"
        _initialCountDownSeconds = 0
        _value = 0
        _incr = +1 / 4

        logit("countup request")
        Display(_value)
        AnchorTimer(True)

    End Sub

    ''' <summary>
    ''' Clearing the mode makes Resume and Synchronize do nothing until a new count command arrives.
    ''' </summary>
    Private Sub Service_UserCommand_Reset()

        'reset all aspects
        lblTimer.ForeColor = Color.White
        _value = 0
        _currentMode = ""
        _initialCountDownSeconds = 0

        logit("reset request")

        AnchorTimer(False)
        Display(_value)

    End Sub

    ''' <summary>
    ''' Restarts the stopwatch from the current _value and keeps the mode and direction.
    ''' </summary>
    Private Sub Service_UserCommand_Resume()

        'just resume existing...let previous conditions stand
        If _currentMode <> "" Then
            AnchorTimer(True)

        End If

    End Sub

    Private Sub Service_UserCommand_Stop()
        If Timer.Enabled Then

            'stop increment and store current accumulated time in display variable
            _value = _anchorValue + Math.Sign(_incr) * _anchorWatch.Elapsed.TotalSeconds

            ' A countdown stopped after passing zero is clamped so it never shows a negative
            ' value.
            If _currentMode = "COUNTDOWN:" AndAlso _value < 0 Then
                _value = 0
            End If

        End If

        AnchorTimer(False)
        Display(_value)

    End Sub

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick

        ' The value is recomputed from the anchor each tick, so a missed or late tick causes no
        ' error that adds up over time.
        _value = _anchorValue + Math.Sign(_incr) * _anchorWatch.Elapsed.TotalSeconds

        ' On reaching zero, the countdown stops at 0 and sends "timer expired" to "*", which is
        ' also used elsewhere as the broadcast target.
        If _currentMode = "COUNTDOWN:" AndAlso _value <= 0 Then
            _value = 0
            AnchorTimer(False)
            djslcomm_countdown.Respond_Message(New rsMessage("timer expired"), "*")
        End If

        Display(_value)

    End Sub

End Class
