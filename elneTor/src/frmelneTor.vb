' Drives a 4- or 8-channel USB HID relay board from show cues that arrive over a lorvitroComm
' switch channel or from buttons on the form. Form_Load sets up logging, the comm channel, saved
' settings and the switch config, then creates the HIDRelay and lets Manage_USB pick a matching
' port and start it. Incoming command, scene and device-cue requests go either to the
' Service_Command_* methods or to Service_Switch. Service_Switch keeps the relay bitmask in
' _value, writes it to the board and repaints the eight indicator buttons. Form_Closing tears down
' the relay, then comm, then settings, and ends with the logger, because every earlier step still
' logs through it.
#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms

Imports ixdevio

#End Region

Public Class frmelneTor

#Region " Declarations "

    ''' <summary>
    ''' ledset paints an indicator with COFF when its relay is off and with CON when it is on.
    ''' </summary>
    Private COFF As Color = Color.Gray

    Private CON As Color = Color.LimeGreen

    ''' <summary>
    ''' The chosen relay device, which Manage_Label reads for channel names. Manage_USB also uses
    ''' this field as its loop variable, so it only holds the selection once that method's Select
    ''' Case has assigned it.
    ''' </summary>
    Private switchDevice As Device

    ''' <summary>
    ''' Declared WithEvents, so assigning a new HIDRelay instance rewires the Connected, InError and
    ''' Message handlers without any AddHandler call.
    ''' </summary>
    Private WithEvents HIDRelay As HIDRelay

    ''' <summary>
    ''' Created in Form_Load and read only for its Status report; config and device lookups go
    ''' through ShowRepository.Current instead.
    ''' </summary>
    Private WithEvents repository As ShowRepository

    Private currentConfig As SwitchConfig

    ''' <summary>
    ''' Captured in Form_Settings after the saved location is restored; Service_Command_Reposition
    ''' puts the form back to this size.
    ''' </summary>
    Private _originalsize As Size = Nothing

    ''' <summary>
    ''' Relay bitmask in which bit ix-1 stands for relay ix. For example 5 (binary 101) means relays
    ''' 1 and 3 are on.
    ''' </summary>
    Private _value As Integer

    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
        [Exit]()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.Switch)
    End Sub

    Private Sub ButtonH_Click(sender As Object, e As EventArgs) Handles ButtonH.Click
        Service_Command_Ready()
    End Sub

    Private Sub ButtonM_Click(sender As Object, e As EventArgs) Handles Buttonm.Click
        Service_Command_Minimize()
    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Service_Command_Status()
    End Sub

    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        djslcomm_switch.SetVerboseButtonState(sender, True)
    End Sub

    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview, set in Form_Load, lets the form see Ctrl+V even when a child control has
        ' focus.
        If e.Control AndAlso e.KeyCode = Keys.V Then 'activate/deactivate ctrlmode
            Service_Command_ControlMode()
        End If
    End Sub

#End Region

#Region " HID "

    ''' <summary>
    ''' The timer is enabled through Invoke so that the change happens on the form's thread.
    ''' HIDConnect_Tick then switches the timer off again, so the labels refresh once for each
    ''' Connected event.
    ''' </summary>
    Private Sub HIDRelay_Connected() Handles HIDRelay.Connected
        logit("hid connected", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        Me.Invoke(
            Sub()
                HIDConnect.Enabled = True
            End Sub)
    End Sub

    Private Sub HIDRelay_InError(message As String) Handles HIDRelay.InError
        logit("hid error:" & message, lorvitroMessages.lorvitroMessage.eSeverity.msError)

    End Sub

    ''' <summary>
    ''' Only creates the relay; nothing is opened until Manage_USB calls Start with a port name.
    ''' </summary>
    Private Sub HIDRelay_Init()
        HIDRelay = New HIDRelay()
        logit("HIDRelay initialized", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Private Sub HIDRelay_Message(message As String) Handles HIDRelay.Message
        logit("hid message:" & message, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    ''' <summary>
    ''' Setting the field to Nothing after Close means a second call only logs "released".
    ''' </summary>
    Private Sub HIDRelay_Term()
        logit("hidrelay finis", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If HIDRelay Is Nothing Then
            logit("hidrelay released", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        Else
            logit("hidrelay releasing", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
            HIDRelay.Close()
            HIDRelay = Nothing
        End If
    End Sub

#End Region

#Region " Logging "

    ''' <summary>
    ''' Registered in logger_init for exceptions raised on the UI thread.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        Process_Global_Exception(e.Exception, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        ' ExceptionObject need not derive from Exception, so it is wrapped to give
        ' Process_Global_Exception a message and stack trace to log.
        If ex Is Nothing Then ex = New Exception("An unknown non-CLS unhandled exception occurred.")

        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Saves the log before Environment.Exit(1) ends the process, so the message and trace reach
    ''' storage. With no logger, the process exits without recording anything.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim errorMessage As String = $"Unhandled Exception ({context}): {ex.Message}"

        If logger IsNot Nothing Then
            logger.Logit(errorMessage, lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Save_Messages()
        End If

        Environment.Exit(1)
    End Sub

    Public WithEvents logger As lorvitroClient_Log

    ''' <summary>
    ''' The global handlers are attached before the logger exists; an exception raised in that gap
    ''' still exits with code 1 but is not logged.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmTrace, Optional realtimelogging As Boolean = False)
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub

    ''' <summary>
    ''' Exceptions from Term are swallowed so shutdown can finish; this runs last in Form_Closing.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each logit overload drops the message silently when the logger is Nothing, for example
    ''' before logger_init or after logger_Term.
    ''' </summary>
    Public Overloads Sub logit(message As lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message)
    End Sub

    Public Overloads Sub logit(message As String, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, severity)
    End Sub

    ''' <summary>
    ''' A Nothing stack is ignored rather than passed on.
    ''' </summary>
    Public Overloads Sub logit(stack As lorvitroMessages, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If stack IsNot Nothing Then
            If logger IsNot Nothing Then logger.Logit(stack, severity, "logit")
        End If
    End Sub

#End Region

#Region " Comm "

    ''' <summary>
    ''' An empty or Nothing text sends no reply. Handlers rely on this and leave response empty when
    ''' the request did not ask for one.
    ''' </summary>
    Private Sub SendResponse(responseText As String, senderName As String)
        If Not String.IsNullOrEmpty(responseText) Then
            logit("response requested from:" & senderName)
            djslcomm_switch.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)
        End If
    End Sub

    Public WithEvents djslcomm_switch As lorvitroComm_Switch


    ''' <summary>
    ''' The acknowledgement text is built only when RespReq is set and is sent after the command
    ''' runs. An unsupported command still gets it, since response is filled in before the Select
    ''' Case.
    ''' </summary>
    Private Sub comm_command_request(cmd As lorvitroComm.rqCommand, sendername As String) Handles djslcomm_switch.comm_command_request
        Dim response As String = ""
        logit("typed command request received from:" & sendername, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        logit(cmd.DisplayString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

        If cmd.RespReq Then response = "request command " & cmd.Command.ToString & " received"
        Select Case cmd.Command
            Case lorvitroComm.eStdCommand.cExit
                ' Exit replies first and then clears response. Closing the form runs comm_Term,
                ' which sets djslcomm_switch to Nothing, and with response empty the final
                ' SendResponse sends nothing.
                SendResponse(response, sendername)
                response = ""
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
        SendResponse(response, sendername)
    End Sub

    ''' <summary>
    ''' Only the first USBRelay4Cue or USBRelay8Cue in the list is acted on, and any later relay
    ''' cues are ignored. A Nothing request, or one without cues, gets no reply.
    ''' </summary>
    Private Sub comm_devicecues_request(rqdevicecues As lorvitroComm.rqDeviceCues, senderName As String) Handles djslcomm_switch.comm_devicecues_request
        If rqdevicecues IsNot Nothing AndAlso rqdevicecues.DeviceCues IsNot Nothing Then

            Dim deviceCue As ShowCue = Nothing
            For Each sc As Object In rqdevicecues.DeviceCues
                If TypeOf sc Is USBRelay4Cue OrElse TypeOf sc Is USBRelay8Cue Then
                    deviceCue = CType(sc, ShowCue)
                    Exit For
                End If
            Next
            If deviceCue IsNot Nothing Then Service_Switch(deviceCue)

            Dim response As String = ""
            If rqdevicecues.RespReq Then response = "request devicecues received"
            SendResponse(response, senderName)
        End If
    End Sub

    Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmTrace)
        djslcomm_switch = New lorvitroComm_Switch(diagmode, False)
        djslcomm_switch.Initialize()
    End Sub

    Private Sub comm_message(stack As lorvitroMessages) Handles djslcomm_switch.Messages
        logit(stack)
    End Sub

    ''' <summary>
    ''' Closing here runs the full Form_Closing teardown once no clients remain.
    ''' </summary>
    Private Sub comm_NoClients() Handles djslcomm_switch.NoClients
        logit("no clients")
        Close()
    End Sub

    ''' <summary>
    ''' Same selection as comm_devicecues_request, but the cue is taken from the scene's ShowCues.
    ''' </summary>
    Private Sub comm_scene_request(scene As lorvitroComm.rqScene, senderName As String) Handles djslcomm_switch.comm_scene_request
        If scene IsNot Nothing AndAlso scene.Scene IsNot Nothing AndAlso scene.Scene.ShowCues IsNot Nothing Then
            Dim deviceCue As ShowCue = Nothing
            For Each sc As Object In scene.Scene.ShowCues
                If TypeOf sc Is USBRelay4Cue OrElse TypeOf sc Is USBRelay8Cue Then
                    deviceCue = CType(sc, ShowCue)
                    Exit For
                End If
            Next
            If deviceCue IsNot Nothing Then Service_Switch(deviceCue)

            Dim response As String = ""
            If scene.RespReq Then response = "request scene received"
            SendResponse(response, senderName)
        End If

    End Sub

    ''' <summary>
    ''' Logs the channel status before Close, because the field is Nothing afterwards.
    ''' </summary>
    Private Sub comm_Term()
        If djslcomm_switch IsNot Nothing Then
            logit("shutting down server comm")
            logit(djslcomm_switch.Status)
            djslcomm_switch.Close()
            djslcomm_switch = Nothing
        End If
    End Sub

#End Region

#Region " Commands "

    ''' <summary>
    ''' Makes the exit, status and verbose buttons visible, then repositions with notify False so no
    ''' Activate reply is sent.
    ''' </summary>
    Private Sub Service_Command_ControlMode()
        logit("controlmode enabled", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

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
    ''' Hides all six control buttons, switches to a fixed dialog border and blanks the title. The
    ''' before and after log lines record the effect on position and size.
    ''' </summary>
    Private Sub Service_Command_Ready()
        logit("before ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

        ButtonH.Hide()
        Buttonm.Hide()
        Buttone.Hide()
        Buttons.Hide()
        Buttonv.Hide()
        Buttonhelp.Hide()

        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Text = ""
        Service_Command_Ready_special()
        logit("after ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    ''' <summary>
    ''' Restores only the Ready, Minimize and Help buttons; the exit, status and verbose buttons
    ''' belong to control mode. The form returns to its original size at the top-left of the working
    ''' area.
    ''' </summary>
    Private Sub Service_Command_Reposition(Optional notify As Boolean = True)
        ButtonH.Show()
        ButtonH.BringToFront()
        Buttonm.Show()
        Buttonm.BringToFront()
        Buttonhelp.Show()
        Buttonhelp.BringToFront()


        Me.WindowState = FormWindowState.Normal
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Size = _originalsize

        ' The title is set before Service_Command_Reposition_special, because the Activate reply
        ' sends Me.Text, which is the assembly name at this point.
        Me.Text = My.Application.Info.AssemblyName
        Me.Top = SystemInformation.WorkingArea.Top
        Me.Left = SystemInformation.WorkingArea.Left

        Service_Command_Reposition_special(notify)
    End Sub

    ''' <summary>
    ''' Collects version, build, form geometry and runtime into one titled stack, lets
    ''' Service_Command_Status_special append device and channel details, and logs the whole stack
    ''' in one call.
    ''' </summary>
    Private Sub Service_Command_Status()
        logit("--Status--", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, True)
        Dim stack As New lorvitroMessages(Me.Name)

        stack.StoreTitled("version", My.Application.Info.Version.ToString, "Service_Command_Status")
        ' Line breaks are stripped from the BuildData resource so the entry stays on one line.
        stack.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), "Service_Command_Status")
        stack.StoreTitled("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", "Service_Command_Status")
        stack.StoreTitled("runtime", "framework description: " & RuntimeInformation.FrameworkDescription, "Service_Command_Status")

        Service_Command_Status_special(stack)
        logit(stack)
    End Sub

#End Region

#Region " Service "

    ''' <summary>
    ''' Close raises FormClosing, which performs all of the teardown.
    ''' </summary>
    Private Sub [Exit]()
        logit("exit", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        Me.Close()
    End Sub

    Private Sub Service_Command_Ready_special()

    End Sub

    ''' <summary>
    ''' Only a notify of True sends Activate; Service_Command_ControlMode passes False.
    ''' </summary>
    Private Sub Service_Command_Reposition_special(notify As Boolean)
        If notify Then
            logit("responding with activate", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
            djslcomm_switch.Respond_Command_Activate(Me.Text, "")
        End If
    End Sub

    ''' <summary>
    ''' Adds the relay status and each queued relay message, or a "hid not connected" note. It then
    ''' adds an enumeration of HID ports, followed by the repository and comm statuses.
    ''' </summary>
    Private Sub Service_Command_Status_special(stack As lorvitroMessages)
        If HIDRelay IsNot Nothing Then
            stack.Chain(HIDRelay.Status, "Service_Command_Status_special")
            For Each msg In HIDRelay.lorvitroMessages
                stack.StoreTitled("HIDRelay queue", msg.ToFormat(lorvitroMessages.lorvitroMessage.ePresentationFormat.pfMessage, 0), "Service_Command_Status_special")
            Next
        Else
            stack.Store("hid not connected", "Service_Command_Status_special")
        End If

        Dim ports = New WinEnviron.Ports(WinEnviron.Ports.PortType.ptHID, "*")
        stack.Chain(ports.Status, "Service_Command_Status_special")

        stack.Chain(repository.Status, "Service_Command_Status_special")

        stack.Chain(djslcomm_switch.Status, "Service_Command_Status_special")
    End Sub

#End Region

#Region " Form "

    ''' <summary>
    ''' Replaces the relay with a fresh instance that has not been started; Manage_USB is what calls
    ''' Start.
    ''' </summary>
    Private Sub btnConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
        HIDRelay = New HIDRelay()
    End Sub

    ''' <summary>
    ''' A loaded config rebuilds the scene buttons in gbscenes; otherwise a warning is logged.
    ''' </summary>
    Private Sub Buttonconfigload_Click(sender As Object, e As EventArgs) Handles Buttonconfigload.Click
        currentConfig = ShowRepository.Current.PromptSwitchConfig(Me)

        If currentConfig IsNot Nothing Then
            logit(currentConfig.Status)
            currentConfig.Initialize_Buttons(gbscenes)
        Else
            logit("device control/presets not loaded", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End If
    End Sub

    Private Sub ButtonDevice_Click(sender As Object, e As EventArgs) Handles ButtonDevice.Click
        Manage_USB()
    End Sub

    Public Shared Sub DisplayException(ByVal moduleName As String, ByVal e As Exception)
        '   standard exception handler for most main-level events in application

        Dim message As String = ("Exception: " & e.Message & vbCrLf &
                    "Module: " & moduleName & vbCrLf & "Method: " &
                    e.TargetSite.Name)
        ' The message lists the exception text, the module passed in and the failing method taken
        ' from TargetSite.
        Dim caption As String = "Unexpected Exception"

        MessageBox.Show(message, caption, MessageBoxButtons.OK)
    End Sub
    ''' <summary>
    ''' Teardown runs relay first, then comm, then settings, with the logger last so earlier steps
    ''' can still log.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        logit("closing", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        HIDRelay_Term()
        comm_Term()
        ' Read back by Form_Settings on the next start.
        My.Settings.FormPoint = Me.Location
        My.Settings.Save()
        logger_Term()
    End Sub

    ''' <summary>
    ''' The logger comes first so later steps can log. Form_Settings must capture _originalsize
    ''' before control mode calls Service_Command_Reposition, and HIDRelay_Init must run before
    ''' Manage_USB reads State and calls Start.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        logger_init()
        comm_Init()

        repository = New ShowRepository

        Form_Settings()

        Me.KeyPreview = True 'else control-V won't work as form KeyPress event disabled 

        logit("ctrl-v for diag mode enabled", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        ' When no client launched the process, control mode starts immediately, which also moves
        ' the form to the top-left of the working area.
        If Not djslcomm_switch.Client_Launched Then Service_Command_ControlMode()

        djslcomm_switch.SetVerboseButtonState(Buttonv, False)

        HIDRelay_Init()
        logit(HIDRelay.Status)

        Manage_USB()
    End Sub

    ''' <summary>
    ''' The saved location is adjusted by WinEnviron.FormLocation for the current size. The config
    ''' named in settings is used only if the repository has that entry; otherwise
    ''' MUSICSHOWSWITCHCONFIG is loaded.
    ''' </summary>
    Private Sub Form_Settings()
        Dim environ As New WinEnviron()

        If Not My.Settings.FormPoint.IsEmpty Then Me.Location = environ.FormLocation(My.Settings.FormPoint, Me.Size)

        _originalsize = Me.Size


        If My.Settings.SwitchConfig <> "" AndAlso ShowRepository.Current.ExistsSwitchConfigEntry(My.Settings.SwitchConfig) Then
            currentConfig = ShowRepository.Current.GetSwitchConfig(My.Settings.SwitchConfig)
        Else
            logit("no master control file in settings, loading " & ShowRepository.MUSICSHOWSWITCHCONFIG)
            currentConfig = ShowRepository.Current.GetSwitchConfig(ShowRepository.MUSICSHOWSWITCHCONFIG)
        End If

        If currentConfig Is Nothing Then
            logit("device control/presets not loaded", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            Exit Sub
        End If

        currentConfig.Initialize_Buttons(gbscenes)
    End Sub

    ''' <summary>
    ''' Runs once per connection, because it switches its own timer off before updating the labels.
    ''' </summary>
    Private Sub HIDConnect_Tick(sender As Object, e As EventArgs) Handles HIDConnect.Tick
        HIDConnect.Enabled = False
        lblstate.Text = HIDRelay.State
        lblstate.BackColor = Color.LightGreen
        LblName.Text = HIDRelay.Name & "/" & HIDRelay.FeatureData

        led()
    End Sub

    ''' <summary>
    ''' Indicators R1 to R8 map to relays 1 to 8.
    ''' </summary>
    Private Sub led()
        ledset(R1, 1)
        ledset(R2, 2)
        ledset(R3, 3)
        ledset(R4, 4)
        ledset(R5, 5)
        ledset(R6, 6)
        ledset(R7, 7)
        ledset(R8, 8)
    End Sub


    ''' <summary>
    ''' With btnDisplay checked, the indicator shows a bit of _value; otherwise it asks the device.
    ''' Tag keeps the shown state for update_relay: 0 when off, and when on 1 in device mode or ix
    ''' in display mode.
    ''' </summary>
    Private Sub ledset(led As Control, ix As Integer)
        If btnDisplay.Checked Then
            ' For example, with ix 3 the mask is 2^2 = 4; with _value 5, 4 And 5 = 4, which is
            ' nonzero, so relay 3 shows on.
            If CLng(2 ^ (ix - 1)) And _value Then
                led.BackColor = CON
                led.Tag = ix
            Else
                led.BackColor = COFF
                led.Tag = 0
            End If
        Else
            If HIDRelay.QueryR(ix) Then
                led.BackColor = CON
                led.Tag = 1
            Else
                led.BackColor = COFF
                led.Tag = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Labels a relay button with its channel function, or "unassigned". switchDevice must be set;
    ''' Manage_USB calls this only after its Nothing check.
    ''' </summary>
    Private Sub Manage_Label(channel As Integer, target As Button)
        If switchDevice.Channels.ContainsChannel(channel) Then
            target.Text = switchDevice.Channels.Channel(channel).ChannelFunction
        Else
            target.Text = "unassigned"
        End If
    End Sub

    Private Sub Manage_USB()
        '   prompt for desired hiddevice if more than one available

        Dim response As New lorvitroMessages(Me.Name, lorvitroMessages.lorvitroMessage.eMessageType.General)
        Dim slct As String = String.Empty
        Dim wrk As New Dictionary(Of String, Device)

        '   get available devices

        For Each switchDevice In (ShowRepository.Current.GetAllDevices())
            If switchDevice.DeviceType = Device.eDeviceType.usbrelay4 OrElse switchDevice.DeviceType = Device.eDeviceType.usbrelay8 Then
                ' Devices are keyed by lower-case type name; a later device of the same type
                ' takes the place of an earlier one.
                wrk(switchDevice.DeviceType.ToString.ToLower) = switchDevice
            End If
        Next

        '   identify matching hid devices

        Dim ports = New WinEnviron.Ports()
        ' A port matches when its lower-cased name equals a key in wrk, such as "usbrelay8" from
        ' that enum value.
        Dim matcheddevices As New List(Of String)

        For Each port In ports.PortList
            If wrk.ContainsKey(port.Name.ToLower) Then
                matcheddevices.Add(port.Name)
            End If
        Next

        '   prompt if multiple

        For Each slct In matcheddevices
            response.Store(slct)
        Next
        logit(response)

        ' With no match, no device is chosen. With one match, the device comes from wrk. With
        ' several, the user picks a port name and the device is looked up by that name; an empty
        ' pick counts as none.
        Select Case matcheddevices.Count
            Case 0
                logit("no matching usb devices found", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                switchDevice = Nothing
            Case 1
                switchDevice = wrk.Item(matcheddevices.Item(0).ToString.ToLower)
                slct = matcheddevices.Item(0).ToString
            Case Else
                slct = modHelpers.PromptForSelection(matcheddevices, "Select Switch Device", "Available Switch Devices:")
                If Not String.IsNullOrEmpty(slct) Then
                    switchDevice = ShowRepository.Current.GetDevice(slct)
                Else
                    switchDevice = Nothing
                End If
        End Select


        ' The state label turns pink and the name shows unknown; the relay is left unstarted.
        If switchDevice Is Nothing Then
            logit("no device selected", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            lblstate.Text = HIDRelay.State
            lblstate.BackColor = Color.LightPink
            LblName.Text = "unknown/unknown"

            Exit Sub

        End If

        ' A connected board is first sent an all-zero 8-channel cue, then closed and replaced, so
        ' no relay stays energised while the device changes.
        If HIDRelay IsNot Nothing AndAlso HIDRelay.IsConnected Then
            logit("resetting HID", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
            Service_Switch(New USBRelay8Cue("0,0,0,0,0,0,0,0")) 'reset relay
            HIDRelay.Close()
            HIDRelay = New HIDRelay()
        End If

        ' slct holds the chosen port name from the Select Case above.
        HIDRelay.Start(slct)

        Manage_Label(1, R1)
        Manage_Label(2, R2)
        Manage_Label(3, R3)
        Manage_Label(4, R4)
        Manage_Label(5, R5)
        Manage_Label(6, R6)
        Manage_Label(7, R7)
        Manage_Label(8, R8)
    End Sub

    ''' <summary>
    ''' The last character of the control name is the relay index; for example R3 gives "3", which
    ''' is converted to 3 for update_relay.
    ''' </summary>
    Private Sub R_Click(sender As Object, e As EventArgs) Handles R1.Click, R2.Click, R3.Click, R4.Click, R5.Click, R6.Click, R7.Click, R8.Click
        update_relay(sender, Strings.Right(sender.name, 1))
    End Sub

    ''' <summary>
    ''' Cues are ignored when no relay is connected or when the cue type is neither relay cue. With
    ''' btnDisplay checked, _value and the indicators change but nothing is written to the board.
    ''' </summary>
    Private Sub Service_Switch(switchcue As ShowCue)
        If switchcue Is Nothing Then Exit Sub

        If HIDRelay Is Nothing OrElse Not HIDRelay.IsConnected Then
            logit("switch command ignored - no device connected", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            Return
        End If
        Select Case True
            Case TypeOf switchcue Is USBRelay4Cue
                _value = CType(switchcue, USBRelay4Cue).IntVal

            Case TypeOf switchcue Is USBRelay8Cue
                _value = CType(switchcue, USBRelay8Cue).IntVal

            Case Else
                Exit Sub

        End Select

        logit("service_switch request:" & _value.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

        lblValue.Text = _value.ToString

        If Not btnDisplay.Checked AndAlso HIDRelay.IsConnected Then
            HIDRelay.SetAll = _value
        End If

        led()
    End Sub

    ''' <summary>
    ''' Toggles one relay from the state stored in the indicator's Tag, where "1" means on. It then
    ''' repaints the indicator and reads the full bitmask back from the device so _value and the
    ''' label match the hardware.
    ''' </summary>
    Private Sub update_relay(icntl As Control, idx As Integer)
        If HIDRelay Is Nothing OrElse Not HIDRelay.IsConnected Then
            logit("relay click ignored - no device connected", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            Exit Sub
        End If

        If icntl.Tag = "1" Then
            HIDRelay.SetR(idx) = False
        Else
            HIDRelay.SetR(idx) = True
        End If

        ledset(icntl, idx)

        _value = HIDRelay.QueryAll
        lblValue.Text = _value
    End Sub

    Private Async Sub Buttonscene_Click(sender As Object, e As EventArgs) Handles Buttonscene1.Click, Buttonscene2.Click, Buttonscene3.Click, Buttonscene4.Click

        logit("preset clicked:" & sender.tag.ToString)
        ' The clicked button's Tag is used as the index into ScenesEntries.
        Dim entry As Scenes.ScenesEntry = currentConfig.SceneList.Scenes.ScenesEntries(CInt(sender.tag))
        logit(entry.Status)

        ' Slot 1 holds a 4- or 8-channel cue; Service_Switch takes either.
        Dim biux As ShowCue = entry.ShowCues.DevicecueBySlot(1)

        ' Only cues whose action is Show are sent to the relay.
        If biux.Action = ShowCue.eCueAction.Show Then Service_Switch(biux) 'generic handler for all mods to bypass 

    End Sub

#End Region

End Class
