' Runs a count-down/count-up timer window that takes commands from other processes over an
' inter-process channel and reports through a logging client. Form_Load starts the logger, then
' the command channel, restores the saved position, and then either enters control mode or waits
' hidden for the client that launched it. Form_Closing tears these down in reverse order and saves
' the location. Incoming commands are routed by comm_command_request to the Service_ routines,
' which also back the on-screen buttons and the Ctrl+V key. The count lives in _value and _incr,
' which the user commands set and Timer_Tick advances and renders through Display.
Imports System.Threading
Imports ixdevio
Imports ixdevio.clsMusicShow
Imports System.Runtime.InteropServices.RuntimeInformation

Public Class frmsyraLor


    'Utility Routines - logging and communication
    'logger communication (client component for naviCATComm)
    Public WithEvents logger As djslClient_Log
    ''' <summary>
    ''' Both global exception handlers are hooked before the logger is created, so a failure during
    ''' or after logger setup still reaches Process_Global_Exception.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "",
                            Optional diagmode As djslComm.eDiagMode = djslComm.eDiagMode.NotConfigured,
                            Optional realtimelogging As Boolean = False)

        'Register global exception handlers
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        'initialize logger ipc connection (**must be the first ipc initialized)
        logger = New djslClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
        logger.FlushStartupEvents()
    End Sub

    'We process any error responses now inside the logging object. Use logger.Error_Primary_Pull() to access them. There is no
    ' reason to process any other responses unless you are getting responses to other types of request.
    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.", False)>
    Private Sub logger_Response_handler(packet As djslIPC.Packet) Handles logger.Response
        'nothing to do because we're looking for the log buffer response but the logger is doing that for us with the request type
    End Sub

    ''' <summary>
    ''' Logs its own termination first, while the channel is still open; any failure from Term is
    ''' discarded so shutdown continues.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger", djslMessage.eSeverity.Status)
        Try
            'terminate the logger ipc channel (**must be the last ipc terminated
            If logger IsNot Nothing Then
                logger.Term()
            End If

        Catch ex As Exception
            'eat it because we are shutting down
        End Try
    End Sub

    ''' <summary>
    ''' All logging funnels through here; while logger is Nothing (before logger_init or after
    ''' logger_Term fails to create it) messages are silently dropped rather than raising.
    ''' </summary>
    Public Sub logit(message As djslMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If
    End Sub


    ''' <summary>
    ''' Wraps plain text in a djslMessage, defaulting to Status severity.
    ''' </summary>
    Public Sub logit(message As String, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.Status, Optional responsereq As Boolean = False)
        logit(New djslMessage(message, severity), responsereq)
    End Sub

    ''' <summary>
    ''' Logs each message of the stack separately, each keeping its own severity; a Nothing stack
    ''' logs nothing.
    ''' </summary>
    Public Sub logit(stack As djslStack, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.Status)
        If stack IsNot Nothing Then
            For Each message In stack.Messages
                logit(message)
            Next
        End If
    End Sub

#Region "exception handling"


    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' ExceptionObject need not be an Exception when non-CLS code throws, so a generic
        ' Exception replaces it to keep one logging path.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If

        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    Private Sub Process_Global_Exception(ex As Exception, context As String)
        ' 1. Log the exception via logit BEFORE the app object disintegrates
        Dim shortMessage As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        ' The message and the stack trace go out as two Critical entries and are saved before the
        ' process exits with code 1.
        logit(New djslMessage(shortMessage, djslMessage.eSeverity.Critical))
        logit(New djslMessage($"Global Exception Stack Trace: {ex.StackTrace}", djslMessage.eSeverity.Critical))
        ' Force any pending logger messages to be written
        logger?.Save_Messages()

        ' 2. Gracefully exit the app to prevent a corrupted or frozen background state
        Environment.Exit(1)
    End Sub

#End Region

    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
        [Exit]()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        ' Help is loaded from an HTML file resolved against this form's type; a load failure is
        ' shown to the user instead of reaching the global handler.
        Try
            ' Force the context of this form (Me) just in case
            Using helpForm As djslHelp = djslHelp.FromFile("Music Show - Help", "Log Help.htm", Me.GetType())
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
        ' The verbose toggle state is handled by the comm object; a click passes True, while
        ' Form_Load passes False to set the starting state.
        djslcomm_countdown.SetVerboseButtonState(DirectCast(sender, Button), True)
    End Sub

    ''' <summary>
    ''' KeyPreview, set in Form_Load, lets the form see Ctrl+V even when a button has focus; the
    ''' shortcut brings back the control buttons from hidden mode.
    ''' </summary>
    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        'see if ctrl-v for control mode
        If e.Control And e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub

    'Routines that are unique to the client, but always included
    Public WithEvents djslcomm_countdown As djslComm_CountDown

    'window IPC
    Private Sub comm_message(message As djslMessage) Handles djslcomm_countdown.Message
        logit(message)
    End Sub
    ''' <summary>
    ''' Runs after logger_init so the Message events this object raises can be logged.
    ''' </summary>
    Private Sub comm_Init(Optional diagmode As djslComm.eDiagMode = djslComm.eDiagMode.NotConfigured)
        'initialize server/client comm including request/response socket
        djslcomm_countdown = New djslComm_CountDown(diagmode, False, True)
        djslcomm_countdown.Initialize()
    End Sub

    ''' <summary>
    ''' When the last client goes away the window closes itself, which runs Form_Closing and its
    ''' full shutdown.
    ''' </summary>
    Private Sub comm_NoClients() Handles djslcomm_countdown.NoClients
        logit("no clients")
        Me.Close()
    End Sub
    ''' <summary>
    ''' Clearing the reference afterwards makes SendResponse skip the channel.
    ''' </summary>
    Private Sub comm_Term()
        If djslcomm_countdown IsNot Nothing Then
            logit("shutting down server comm")
            logit(djslcomm_countdown.Status)
            djslcomm_countdown.Close()
            djslcomm_countdown = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The reply text is prepared only when the request asks for a response and is sent after the
    ''' command has run, so a command that does not ask gets no reply.
    ''' </summary>
    Private Sub comm_command_request(cmd As djslComm.rqCommand, senderName As String) Handles djslcomm_countdown.comm_command_request

        Dim responsetext As String = ""
        If (cmd.RespReq) Then
            responsetext = "request command " & cmd.Command.ToString() & " received"
        End If

        'process each request here
        Select Case cmd.Command
            ' Exit closes the form and Form_Closing clears djslcomm_countdown, so SendResponse
            ' then finds no channel and sends nothing.
            Case djslComm.eStdCommand.Exit
                Service_Command_Exit()

            Case djslComm.eStdCommand.Status
                Service_Command_Status()

            Case djslComm.eStdCommand.Reposition
                Service_Command_Reposition()

            Case djslComm.eStdCommand.Activate
                Service_Command_Ready()

            Case djslComm.eStdCommand.ControlMode
                Service_Command_ControlMode()

            Case djslComm.eStdCommand.Minimize
                Service_Command_Minimize()

            Case djslComm.eStdCommand.User
                ' User commands are told apart by the prefix of Parm; the first matching case
                ' wins, and only COUNTDOWN: uses the rest of the parameter.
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
                        logit("unsupported user command received:" & cmd.Parm, djslMessage.eSeverity.Warning)
                End Select

            Case Else
                logit("unsupported command received:" & cmd.Command.ToString, djslMessage.eSeverity.Warning)
        End Select
        ' Reached for supported and unsupported commands alike.
        SendResponse(responsetext, senderName)
    End Sub

    Private Sub SendResponse(responseText As String, senderName As String) 'centralize how we do responses (in case we ever want to change it
        ' Nothing is sent when no text was prepared or the channel is already gone.
        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_countdown IsNot Nothing Then logit("response requested from:" & senderName) : djslcomm_countdown.Respond_Message(New djslComm.rsMessage(responseText), senderName)
    End Sub

    'application specific command Routines 
    Private Sub Service_Command_ControlMode()
        ' Control mode shows the exit, status and verbose buttons, which Reposition alone never
        ' shows, then repositions without sending the activate notice.
        logit("controlmode enabled")

        Buttone.Enabled = True
        Buttone.Visible = True
        Buttons.Enabled = True
        Buttons.Visible = True
        Buttonv.Enabled = True
        Buttonv.Visible = True
        Service_Command_Reposition(False)
    End Sub
    Private Sub Service_Command_Exit()
        [Exit]()

    End Sub
    Private Sub Service_Command_Minimize()
        MyBase.WindowState = FormWindowState.Minimized
    End Sub
    Private Sub Service_Command_Ready()
        ' Hidden mode removes all six buttons, the sizing border and the title; the positions
        ' logged before and after show what the special hook changed.
        logit($"before ready: position({MyBase.Location.ToString}) current size({MyBase.Size.ToString})")
        'aggressively reposition for hidden mode
        ButtonH.Hide()
        ButtonM.Hide()
        Buttone.Hide()
        Buttons.Hide()
        Buttonv.Hide()
        Buttonhelp.Hide()
        MyBase.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Text = ""
        Service_Command_Ready_special()
        logit($"after ready: position({MyBase.Location.ToString}) current size({MyBase.Size.ToString})")

    End Sub
    ''' <summary>
    ''' Restores a normal sizable window at the working area's top-left with the size captured in
    ''' Form_Settings; only the H, M and help buttons come back. With notify True it tells the
    ''' server it is active, using the title just set to the assembly name.
    ''' </summary>
    Private Sub Service_Command_Reposition(Optional notify As Boolean = True)

        'Buttons for control
        ButtonH.Show()
        ButtonH.BringToFront()
        ButtonM.Show()
        ButtonM.BringToFront()
        Buttonhelp.Show()
        Buttonhelp.BringToFront()

        MyBase.WindowState = FormWindowState.Normal
        MyBase.FormBorderStyle = FormBorderStyle.Sizable
        MyBase.Size = _originalsize
        Me.Text = My.Application.Info.AssemblyName
        MyBase.Top = SystemInformation.WorkingArea.Top
        MyBase.Left = SystemInformation.WorkingArea.Left
        Service_Command_Reposition_special()

        'notify server that we are up and ready
        If notify Then
            logit("responding with activate")
            djslcomm_countdown.Respond_Command_Activate(Me.Text, "")
        End If

    End Sub
    Private Sub Service_Command_Status()
        ' The header asks the logger for a response; the detail lines do not.
        logit("--Status--", djslMessage.eSeverity.Status, True)

        Dim statckStatus As New djslStack

        statckStatus.PushStatus("version", My.Application.Info.Version.ToString)
        ' Line breaks are stripped from the embedded build text so it fits on one status line.
        statckStatus.PushStatus("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")))
        statckStatus.PushStatus("form", $"position({MyBase.Location.ToString}) current size({MyBase.Size.ToString})")
        statckStatus.PushStatus("runtime", $"framework description: {FrameworkDescription}")

        'this allows derived classes to add status info
        Service_Command_Status_special(statckStatus)

        ' Only the message text of each entry is logged, in push order.
        For Each messageln As djslMessage In statckStatus.Messages
            logit(messageln.Message(djslMessage.eMessageFormat.MessageOnly))
        Next
    End Sub


    'Special Code
    Private Sub [Exit]()
        ' Closing the form instead of ending the process lets Form_Closing run the ordered
        ' shutdown.
        logit("exit")

        Me.Close()
    End Sub

    'place any special code here
    Private Sub Service_Command_Ready_special()
    End Sub
    Private Sub Service_Command_Reposition_special()
    End Sub
    Private Sub Service_Command_Status_special(stack As djslStack)
        stack.Push(Me.djslcomm_countdown.Status, djslMessage.eSeverity.Status)
    End Sub
    ''' <summary>
    ''' Counting up is always white; otherwise the colour follows the value: lime above 30, yellow
    ''' above 10, orange-red at 10 or less, so 15 shows yellow and 10 orange-red. The value and
    ''' label text then go to ShowTime.
    ''' </summary>
    Private Sub Display(ivalue As Double)
        With lblTimer
            If _incr > 0 Then
                .ForeColor = Color.White
            Else
                Select Case ivalue
                    Case Is > 30
                        .ForeColor = Color.Lime
                    Case Is > 10
                        .ForeColor = Color.Yellow
                    Case Else
                        .ForeColor = Color.OrangeRed
                End Select
            End If
        End With
        ShowTime(CDec(ivalue), lblTimer.Text)
    End Sub

    ''' <summary>
    ''' Shows a modal box built from the exception message, the caller-supplied module name and the
    ''' name of the method that threw.
    ''' </summary>
    Public Shared Sub DisplayException(
                ByVal moduleName As String,
                ByVal e As Exception)

        Dim msg As String =
            "Exception: " & e.Message & vbCrLf &
            "Module: " & moduleName & vbCrLf &
            "Method: " & e.TargetSite.Name

        Dim title As String = "Unexpected Exception"

        MessageBox.Show(msg, title, MessageBoxButtons.OK)
    End Sub


    'Form Events
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The command channel closes first while the logger can still record it, the window
        ' location is saved for the next start, and the logger closes last.
        logit("closing")
        comm_Term()
        My.Settings.FormPoint = MyBase.Location
        My.Settings.Save()
        logger_Term()
    End Sub


    'form Settings
    Dim _originalsize As Size = Nothing

    'Form Controller
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles Me.Load
        ' The logger starts before the command channel so channel messages have somewhere to go.
        logger_init()
        comm_Init()

        ' Records _originalsize, which Reposition relies on, so it must run before control mode is
        ' entered below.
        Form_Settings()

        'control/diag mode
        Me.KeyPreview = True
        logit("ctrl-v for diag mode enabled")

        'start in control mode if not launched by a client else hidden mode
        If Not djslcomm_countdown.Client_Launched Then Service_Command_ControlMode()

        'set the default state of the verbose mode button
        djslcomm_countdown.SetVerboseButtonState(Buttonv, False)

    End Sub


    ''' <summary>
    ''' An empty saved point keeps the designer location; otherwise WinEnviron.FormLocation places
    ''' the form from the saved point and current size. The size is recorded either way.
    ''' </summary>
    Private Sub Form_Settings()
        Dim environment As New WinEnviron

        'setup cascading of windows
        If Not My.Settings.FormPoint.IsEmpty Then
            MyBase.Location = environment.FormLocation(My.Settings.FormPoint, MyBase.Size)
        End If
        _originalsize = MyBase.Size
    End Sub

    Private Sub Service_UserCommand_CountDown(command As String)
        Try
            ' Strips the COUNTDOWN: prefix and converts the rest, so COUNTDOWN:90 gives 90, and
            ' CInt rounds 2.5 to the even 2. Text that cannot convert or is too large for an
            ' Integer is logged and leaves the running count unchanged.
            _value = CInt(command.Remove(0, ("COUNTDOWN:").Length))
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            logit("invalid countdown value:" & command, djslMessage.eSeverity.Warning)
            Exit Sub
        End Try
        ' Counting down subtracts a quarter each tick.
        _incr = -0.25
        logit("countdown request value:" & _value.ToString)
        Display(_value)
        Timer.Enabled = True
    End Sub

    Private Sub Service_UserCommand_CountUp()
        ' Counting up starts from zero and adds a quarter each tick; the value then never falls to
        ' zero, so it runs until stopped or reset.
        _value = 0
        _incr = 0.25
        logit("countup request")
        Display(_value)
        Timer.Enabled = True
    End Sub

    Private Sub Service_UserCommand_Reset()
        ' Display afterwards recolours the label from the current increment.
        lblTimer.ForeColor = Color.White
        _value = 0
        logit("reset request")
        Timer.Enabled = False
        Display(_value)
    End Sub

    ''' <summary>
    ''' Resume and stop only switch the timer and keep value and direction, so resume continues
    ''' where stop left off.
    ''' </summary>
    Private Sub Service_UserCommand_Resume()
        Timer.Enabled = True
    End Sub

    Private Sub Service_UserCommand_Stop()
        Timer.Enabled = False
    End Sub

    ''' <summary>
    ''' _value holds the displayed count and _incr its per-tick step: negative for count-down,
    ''' positive for count-up, zero until either is requested.
    ''' </summary>
    Dim _value As Double
    Dim _incr As Double
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As EventArgs) Handles Timer.Tick
        ' Once the value reaches zero or below, the timer stops and "timer expired" goes to all
        ' ("*") clients. From 1 the fourth tick lands on 0 and expires, and that final value is
        ' still displayed.
        _value = _value + _incr

        If _value <= 0 Then
            Timer.Enabled = False
            djslcomm_countdown.Respond_Message(New djslComm.rsMessage("timer expired"), "*")
        End If

        Display(_value)
        ' Lets pending window messages, including the label repaint, be processed within the tick.
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
