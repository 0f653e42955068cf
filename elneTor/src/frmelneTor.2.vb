' Main form of a controller that drives a USB HID relay board from local buttons, preset scene
' buttons and requests arriving through a lorvitroComm_Switch. Form_Load builds the logger, the
' comm switch, the saved settings and switch config, the device list and the HID relay in that
' order. It then ends in Manage_USB, which matches a configured relay device to a present port and
' starts the relay on it. Remote scene, device-cue and command requests and local clicks all end
' in Service_Switch or the Service_Command_* methods. These share the _value bit mask (bit n-1 is
' relay n) and the HIDRelay instance. Form_Closing tears down HID, comm, settings and logger, with
' logging kept alive until last.
Option Explicit On
Imports System.Runtime.InteropServices
Imports ixdevio

Public Class frmelneTor
	Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
		[Exit]()
	End Sub

	Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
		Try
			' The Using block disposes the help form once the modal dialog returns; any failure to
			' build it is reported in a message box rather than propagated.
			Using help As lorvitroHelp = lorvitroHelp.FromFile("Music Show - Help", "Log Help.htm", Me.GetType())
				help.ShowDialog() ' Show the form modally, you could also use .Show() for modeless
			End Using
		Catch ex As Exception
			MessageBox.Show("Could not load the help file: " & ex.Message, "Help Error")
		End Try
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
		Me.djslcomm_switch.SetVerboseButtonState(DirectCast(sender, Button), True)
	End Sub

	''' <summary>
	''' Reaches the form only because Form_Load sets KeyPreview, so Ctrl+V is seen even when a child
	''' control has focus; it reveals the control buttons.
	''' </summary>
	Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
		If e.Control AndAlso e.KeyCode = Keys.V Then
			Service_Command_ControlMode()
		End If
	End Sub

	Private WithEvents HIDRelay As HIDRelay
	''' <summary>
	''' Raised by HIDRelay, possibly off the UI thread, so the timer is enabled through Invoke; the
	''' timer's Tick then updates the labels on the UI thread.
	''' </summary>
	Private Sub HIDRelay_Connected() Handles HIDRelay.Connected
		logit("hid connected")
		Me.Invoke(Sub()
						  HIDConnect.Enabled = True
					  End Sub)
	End Sub
	Private Sub HIDRelay_InError(message As String) Handles HIDRelay.InError
		logit($"hid error:{message}", lorvitroMessage.eSeverity.CriticalError)
	End Sub
	Private Sub HIDRelay_Init()
		HIDRelay = New HIDRelay
		logit("HIDRelay initialized")
	End Sub
	Private Sub HIDRelay_Message(message As String) Handles HIDRelay.Message
		logit($"hid message:{message}")
	End Sub
	''' <summary>
	''' Safe to call when the relay was never created; otherwise the relay is closed and the field
	''' cleared so later null checks treat it as gone.
	''' </summary>
	Private Sub HIDRelay_Term()
		logit("hidrelay finis")
		If HIDRelay Is Nothing Then
			logit("hidrelay released")
		Else
			logit("hidrelay releasing")
			HIDRelay.Close()
			HIDRelay = Nothing
		End If
	End Sub

	Public WithEvents logger As lorvitroClient_Log
	''' <summary>
	''' The global exception handlers are attached before the logger exists. An exception in that
	''' window still ends the process, but its log lines are dropped because logit ignores a null
	''' logger.
	''' </summary>
	Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.adaptive, Optional realtimelogging As Boolean = False)
		AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
		AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
		logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
		logger.FlushStartupEvents()
	End Sub
	<Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.")>
	Private Sub logger_Response_handler(packet As lorvitroIPC.Packet) Handles logger.Response
	End Sub
	''' <summary>
	''' Any exception from logger.Term is swallowed so that closing the form cannot fail at this
	''' last step.
	''' </summary>
	Private Sub logger_Term()
		logit("terminating logger")
		Try
			If logger IsNot Nothing Then logger.Term()
		Catch ex As Exception

		End Try
	End Sub
	Public Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)
		If logger IsNot Nothing Then logger.Logit(message, responsereq)
	End Sub
	''' <summary>
	''' Wraps the text in a lorvitroMessage with the given severity and forwards it to the message
	''' overload, which is the single path into the logger.
	''' </summary>
	Public Sub logit(message As String, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.info, Optional responsereq As Boolean = False)
		logit(New lorvitroMessage(message, severity), responsereq)
	End Sub
	''' <summary>
	''' Forwards each message of the stack one by one through the message overload; a null stack
	''' logs nothing.
	''' </summary>
	Public Sub logit(stack As lorvitroStack, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.info)
		If stack IsNot Nothing Then
			For Each message In stack.Messages(False)
				logit(message)
			Next
		End If
	End Sub
	Private Sub Global_ThreadException_Handler(sender As Object, e As System.Threading.ThreadExceptionEventArgs)
		Dim ex As Exception = e.Exception
		Process_Global_Exception(ex, "UI Thread Exception")
	End Sub
	Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
		Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
		If ex Is Nothing Then ex = New Exception("An unknown non-CLS unhandled exception occurred.")
		Process_Global_Exception(ex, "Background Thread/Task Exception")
	End Sub
	''' <summary>
	''' Shared sink for UI-thread and background exceptions: logs message and stack trace as
	''' critical, asks the logger to save queued messages, then ends the process with exit code 1,
	''' so nothing after this runs.
	''' </summary>
	Private Sub Process_Global_Exception(ex As Exception, context As String)
		' 1. Log the exception
		Dim errorMessage As String = $"Unhandled Exception ({context}): {ex.Message}"
		logit(New lorvitroMessage(errorMessage, lorvitroMessage.eSeverity.CriticalError))
		logit(New lorvitroMessage($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessage.eSeverity.CriticalError))
		' Attempt to forcing flushing of all queues during a catastrophic crash
		If logger IsNot Nothing Then logger.Save_Messages()
		Environment.Exit(1)
	End Sub

	Public WithEvents djslcomm_switch As lorvitroComm_Switch
	Private Sub comm_message(message As lorvitroMessage) Handles djslcomm_switch.Message
		logit(message)
	End Sub
	Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.adaptive)
		djslcomm_switch = New lorvitroComm_Switch(diagmode, False, True)
		djslcomm_switch.Initialize()
	End Sub
	''' <summary>
	''' When the comm switch reports that no clients remain, the form closes itself, which runs
	''' Form_Closing and the full teardown.
	''' </summary>
	Private Sub comm_NoClients() Handles djslcomm_switch.NoClients
		logit("no clients")
		Me.Close()
	End Sub
	''' <summary>
	''' Logs the switch status before closing it, then clears the field; code that runs after this
	''' and still uses djslcomm_switch would find it Nothing.
	''' </summary>
	Private Sub comm_Term()
		If djslcomm_switch IsNot Nothing Then
			logit("shutting down server comm")
			logit(djslcomm_switch.Status)
			djslcomm_switch.Close()
			djslcomm_switch = Nothing
		End If
	End Sub
	''' <summary>
	''' Builds an acknowledgement only when the request asks for one, dispatches the command, then
	''' sends the acknowledgement; an unsupported command is logged as a warning but still
	''' acknowledged.
	''' </summary>
	Private Sub comm_command_request(ByVal cmd As lorvitroComm.rqCommand, senderName As String) Handles djslcomm_switch.comm_command_request
		Dim responsetext As String = ""

		logit("typed command request received from:" & senderName, lorvitroMessage.eSeverity.CriticalError)
		logit(cmd.DisplayString, lorvitroMessage.eSeverity.CriticalError)
		If cmd.RespReq Then
			responsetext = "request command " & cmd.Command.ToString & " received"
		End If
		Select Case cmd.Command
			Case lorvitroComm.eStdCommand.exit
				' Exit closes the form synchronously, and Form_Closing clears djslcomm_switch, so
				' the acknowledgement is sent first. The text is then emptied so the final
				' SendResponse does nothing after the switch is gone.
				SendResponse(responsetext, senderName)
				responsetext = ""
				Service_Command_Exit()
			Case lorvitroComm.eStdCommand.status
				Service_Command_Status()
			Case lorvitroComm.eStdCommand.reposition
				Service_Command_Reposition()
			Case lorvitroComm.eStdCommand.ready
				Service_Command_Ready()
			Case lorvitroComm.eStdCommand.controlmode
				Service_Command_ControlMode()
			Case lorvitroComm.eStdCommand.minimize
				Service_Command_Minimize()
			Case Else
				logit("unsupported command received:" & cmd.Command.ToString, lorvitroMessage.eSeverity.Warning)
		End Select
		SendResponse(responsetext, senderName)
	End Sub
	''' <summary>
	''' The USBRelay8 cue is checked after the USBRelay4 cue, so when both exist the relay8 cue
	''' wins. When neither exists a null cue reaches Service_Switch, which logs a warning and
	''' returns.
	''' </summary>
	Private Sub comm_devicecues_request(rqdevicecues As lorvitroComm.rqDeviceCues, senderName As String) Handles djslcomm_switch.comm_devicecues_request
		Dim devicecue As clsDeviceCue = Nothing
		'find relevant cue
		If rqdevicecues.DeviceCues.DevicecueExists(Of clsUSBRelay4Cue)() Then
			devicecue = rqdevicecues.DeviceCues.DevicecueOfByDeviceName(Of clsUSBRelay4Cue)("USBRelay4")
		End If
		If rqdevicecues.DeviceCues.DevicecueExists(Of clsUSBRelay8Cue)() Then
			devicecue = rqdevicecues.DeviceCues.DevicecueOfByDeviceName(Of clsUSBRelay8Cue)("USBRelay8")
		End If
		Service_Switch(DirectCast(devicecue, clsUSBRelay8Cue))
		Dim responsetext = ""
		If rqdevicecues.RespReq Then
			responsetext = "request devicecues received"
		End If
		SendResponse(responsetext, senderName)
	End Sub
	''' <summary>
	''' Same cue selection as the device-cue request, but taken from the scene's cue list; the
	''' acknowledgement is sent after the relays are switched.
	''' </summary>
	Private Sub comm_scene_request(scene As lorvitroComm.rqScene, senderName As String) Handles djslcomm_switch.comm_scene_request
		Dim devicecue As clsDeviceCue = Nothing
		'find relevant cue
		If scene.Scene.DeviceCues.DevicecueExists(Of clsUSBRelay4Cue)() Then
			devicecue = scene.Scene.DeviceCues.DevicecueOfByDeviceName(Of clsUSBRelay4Cue)("USBRelay4")
		End If
		If scene.Scene.DeviceCues.DevicecueExists(Of clsUSBRelay8Cue)() Then
			devicecue = scene.Scene.DeviceCues.DevicecueOfByDeviceName(Of clsUSBRelay8Cue)("USBRelay8")
		End If
		Service_Switch(DirectCast(devicecue, clsUSBRelay8Cue))
		Dim responsetext = ""
		If scene.RespReq Then
			responsetext = "request scene received"
		End If
		SendResponse(responsetext, senderName)
	End Sub
	''' <summary>
	''' An empty text is the signal that no response was requested, so nothing is sent.
	''' </summary>
	Private Sub SendResponse(responseText As String, senderName As String)
		If Not String.IsNullOrEmpty(responseText) Then
			logit("response requested from:" & senderName)
			djslcomm_switch.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)
		End If
	End Sub
	''' <summary>
	''' Shows the exit, status and verbose buttons, then repositions without notify so no activate
	''' response goes back to the comm switch.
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
		[Exit]() ' Call primary exit function
	End Sub
	Private Sub Service_Command_Minimize()
		Me.WindowState = FormWindowState.Minimized
	End Sub
	''' <summary>
	''' Hides every control button and strips the title so the form shows only the relay display;
	''' positions before and after are logged.
	''' </summary>
	Private Sub Service_Command_Ready()
		logit("before ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
		' standard
		Me.ButtonH.Hide()
		Me.Buttonm.Hide()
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
	''' Restores a normal sizable window at the size captured in Form_Settings, titled with the
	''' assembly name and pinned to the working area's top-left corner. Unless notify is False, it
	''' reports the new title back through an activate response.
	''' </summary>
	Private Sub Service_Command_Reposition(Optional notify As Boolean = True)
		'available buttons
		Me.ButtonH.Show() : Me.ButtonH.BringToFront()
		Me.Buttonm.Show() : Me.Buttonm.BringToFront()
		Buttonhelp.Show() : Buttonhelp.BringToFront()

		'other button configurations
		Me.WindowState = FormWindowState.Normal
		Me.FormBorderStyle = FormBorderStyle.Sizable
		Me.Size = _originalsize
		Me.Text = My.Application.Info.AssemblyName
		Me.Top = SystemInformation.WorkingArea.Top
		Me.Left = SystemInformation.WorkingArea.Left

		Service_Command_Reposition_special()

		If notify Then
			logit("responding with activate")
			Me.djslcomm_switch.Respond_Command_Activate(Me.Text, "")
		End If
	End Sub
	''' <summary>
	''' The header line is logged with a response requested. A status stack is then filled with
	''' version, build data (with line breaks removed), form geometry and runtime, extended with
	''' HID, port, device and comm status, and logged as one batch.
	''' </summary>
	Private Sub Service_Command_Status()
		logit("--Status--", lorvitroMessage.eSeverity.info, True)
		Dim statusstack As New lorvitroStack

		'dllversion
		statusstack.PushStatus("version", My.Application.Info.Version.ToString, 21)

		'build data
		statusstack.PushStatus("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), 21)

		'form settings
		statusstack.PushStatus("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", 21)

		'runtime
		statusstack.PushStatus("runtime", "framework description: " & RuntimeInformation.FrameworkDescription, 21)

		Service_Command_Status_special(statusstack)

		logit(statusstack)
	End Sub
	Private Sub [Exit]()
		logit("exit")
		Me.Close()
	End Sub
	Private Sub Service_Command_Ready_special()
	End Sub
	Private Sub Service_Command_Reposition_special()
	End Sub
	''' <summary>
	''' With no relay object only "hid not connected" is pushed. Otherwise the relay's own status
	''' and each of its queued messages are added as text.
	''' </summary>
	Private Sub Service_Command_Status_special(stack As lorvitroStack)
		'hid
		If HIDRelay IsNot Nothing Then
			stack.Push(HIDRelay.Status, lorvitroMessage.eSeverity.info)
			For Each message In HIDRelay.Stack.Messages(False)
				stack.PushStatus("HIDRelay queue", message.Message(lorvitroMessage.eMessageFormat.Text), 21)
			Next
		Else
			stack.Push("hid not connected", lorvitroMessage.eSeverity.info)
		End If

		'devices
		Dim ports As New WinEnviron.Ports(WinEnviron.Ports.PortType.all, "*")
		stack.Push(ports.Status, lorvitroMessage.eSeverity.info)
		stack.Push(devicecontrol.Status, lorvitroMessage.eSeverity.info)

		'comms
		stack.Push(Me.djslcomm_switch.Status, lorvitroMessage.eSeverity.info)
	End Sub

	Private WithEvents devicecontrol As clsDeviceControl
	Private _originalsize As New Size
	Private Sub btnConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
		HIDRelay = New HIDRelay
	End Sub
	Private Sub ButtonDevice_Click(sender As Object, e As EventArgs) Handles ButtonDevice.Click
		Manage_USB()
	End Sub
	Public Shared Sub DisplayException(ByVal moduleName As String, ByVal e As Exception)
		Dim errorMsg As String = "Exception: " & e.Message & vbNewLine & _
		  "Module: " & moduleName & vbNewLine & _
		  "Method: " & e.TargetSite.Name
		MessageBox.Show(errorMsg, "Unexpected Exception", MessageBoxButtons.OK)
	End Sub
	''' <summary>
	''' Teardown order matters: HID and comm are closed while the logger still works, the last
	''' location is saved for Form_Settings to restore, and the logger is terminated last.
	''' </summary>
	Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
		logit("closing")
		HIDRelay_Term()
		comm_Term()
		My.Settings.FormPoint = Me.Location 'save last location
		My.Settings.Save()
		logger_Term()
	End Sub
	''' <summary>
	''' Order matters: the logger comes first so every later step can log. The switch is needed
	''' before SetVerboseButtonState, and devicecontrol and HIDRelay must exist before Manage_USB
	''' enumerates devices and starts the relay.
	''' </summary>
	Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
		logger_init(, , False)
		comm_Init(lorvitroComm.eDiagMode.adaptive)
		'form initialization
		Form_Settings()
		Me.KeyPreview = True	'detect control key combination
		logit("ctrl-v for diag mode enabled")

		'start as initial client
		If djslcomm_switch.Client_Launched = False Then
			Service_Command_ControlMode() 'not launched as a client dont hide buttons
		End If
		Me.djslcomm_switch.SetVerboseButtonState(Me.Buttonv, False) 'current settings

		'initialize allfunctions control
		devicecontrol = New clsDeviceControl

		'usb
		HIDRelay_Init()
		logit(HIDRelay.Status)
		Manage_USB()

	End Sub
	''' <summary>
	''' Restores the saved location through WinEnviron.FormLocation using the current size. The size
	''' is recorded as the one Reposition returns to, and the switch config is loaded from the saved
	''' path only if it is set and the file exists, else from the built-in master path.
	''' </summary>
	Private Sub Form_Settings()
		Dim lEnviron As New WinEnviron
		'last location
		If Not My.Settings.FormPoint.IsEmpty Then
			Me.Location = lEnviron.FormLocation(My.Settings.FormPoint, Me.Size)
		End If
		'save original size
		_originalsize = Me.Size
		'configs
		If My.Settings.SwitchMaster <> "" AndAlso IO.File.Exists(My.Settings.SwitchMaster) Then
			switchconfig = New clsSwitchConfig(My.Settings.SwitchMaster)
		Else
			switchconfig = New clsSwitchConfig(clsMusicShow.MUSICSHOWSWITCHMASTER)
		End If

		'setup command buttons
		switchconfig.Initialize_Buttons(gbscenes)


	End Sub
	Private _value As Integer
	Private COFF As Color = Color.Gray
	Private CON As Color = Color.LimeGreen
	Private device As clsDeviceControl.clsDevices.clsDevice
	''' <summary>
	''' Disables itself on the first tick, so it runs once per Connected event, then shows the relay
	''' state, name and feature data and refreshes the LEDs.
	''' </summary>
	Private Sub HIDConnect_Tick(sender As Object, e As EventArgs) Handles HIDConnect.Tick
		HIDConnect.Enabled = False
		lblstate.Text = HIDRelay.State
		lblstate.BackColor = Color.LightGreen
		LblName.Text = HIDRelay.Name & "/" & HIDRelay.FeatureData
		led()
	End Sub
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
	''' In display mode the LED follows bit ix-1 of _value; for example ix=3 tests 2^2=4, and
	''' _value=5 (binary 101) gives 4 And 5 = 4, so LED 3 is on. Otherwise the live relay state is
	''' queried. The Tag records the shown state for update_relay.
	''' </summary>
	Private Sub ledset(led As Control, ix As Integer)
		If Me.btnDisplay.Checked Then
			If (2 ^ (ix - 1)) And _value Then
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
	''' Collects configured usbrelay4/usbrelay8 devices keyed by name (a duplicate name makes
	''' Dictionary.Add throw) and keeps those whose name matches a present port. No match leaves the
	''' labels unknown, one match is used directly, and several prompt the user.
	''' </summary>
	Private Sub Manage_USB()
		'find relevant relay from control
		Dim stack As New lorvitroStack()
		Dim hidusbname As String = String.Empty
		Dim matchingusbs As New List(Of String)
		Dim usbdevices As New Dictionary(Of String, clsDeviceControl.clsDevices.clsDevice)
		For Each change As clsDeviceControl.clsDevices.clsDevice In devicecontrol.Devices
			If change.DeviceType = clsDeviceControl.clsDevices.clsDevice.eDeviceType.usbrelay4 OrElse change.DeviceType = clsDeviceControl.clsDevices.clsDevice.eDeviceType.usbrelay8 Then
				usbdevices.Add(change.DeviceName, change)
			End If
		Next
		Dim portsall As New WinEnviron.Ports(WinEnviron.Ports.PortType.all, "*")
		For Each port In portsall.Ports
			If usbdevices.ContainsKey(port.Name) Then
				matchingusbs.Add(port.Name)
			End If
		Next
		' lorvitro devices
		stack.PushSep("usb devices", lorvitroStack.eSepType.Thin)
		For Each usb In matchingusbs
			stack.Push(usb, lorvitroMessage.eSeverity.info)
		Next
		logit(stack, lorvitroMessage.eSeverity.Warning)
		Select Case matchingusbs.Count
			Case 0 : logit("no matching usb devices found", lorvitroMessage.eSeverity.CriticalError)
			Case 1 : hidusbname = matchingusbs(0)
			Case Else
				hidusbname = PromptForSelection(matchingusbs, "Select Switch Device", "Available Switch Devices:", Nothing)
		End Select
		If hidusbname = String.Empty Then
			logit("no device selected", lorvitroMessage.eSeverity.CriticalError)
			lblstate.Text = HIDRelay.State
			lblstate.BackColor = Color.LightPink
			LblName.Text = "unknown/unknown"
		Else
			device = devicecontrol.Devices.Device(hidusbname)

			' Before switching to another device, a relay that is already connected gets an
			' all-zero cue so every channel is turned off, and is then replaced by a fresh
			' HIDRelay.
			If HIDRelay IsNot Nothing AndAlso HIDRelay.IsConnected Then
				logit("resetting HID")
				Me.Service_Switch(New clsUSBRelay8Cue("0,0,0,0,0,0,0,0"))
				HIDRelay.Close()
				HIDRelay = New HIDRelay()
			End If
			HIDRelay.Start(hidusbname)

			'update labels
			Me.Manage_Label(1, R1)
			Me.Manage_Label(2, R2)
			Me.Manage_Label(3, R3)
			Me.Manage_Label(4, R4)
			Me.Manage_Label(5, R5)
			Me.Manage_Label(6, R6)
			Me.Manage_Label(7, R7)
			Me.Manage_Label(8, R8)
		End If
	End Sub
	''' <summary>
	''' Uses the device chosen in Manage_USB, so it must run only after device has been set;
	''' channels the device does not define show "unassigned".
	''' </summary>
	Private Sub Manage_Label(channel As Integer, target As Button)
		If device.Channels.ContainsChannel(channel) Then
			target.Text = device.Channels.Channel(channel).ChannelFunction
		Else
			target.Text = "unassigned"
		End If
	End Sub
	''' <summary>
	''' The relay index comes from the last character of the control's name, so R3 gives 3; this
	''' relies on late binding and on names R1 to R8.
	''' </summary>
	Private Sub R_Click(sender As Object, e As EventArgs) Handles R1.Click, R2.Click, R3.Click, R4.Click, R5.Click, R6.Click, R7.Click, R8.Click
		update_relay(sender, CInt(Strings.Right(sender.name, 1)))
	End Sub
	''' <summary>
	''' Ignores the cue when no relay is connected or the cue is null. Otherwise it stores the cue's
	''' mask in _value. In display mode only the LEDs change; otherwise the whole mask is written to
	''' the relay.
	''' </summary>
	Private Sub Service_Switch(switchcue As clsUSBRelay8Cue)
		If HIDRelay Is Nothing OrElse Not HIDRelay.IsConnected Then
			logit("switch command ignored - no device connected", lorvitroMessage.eSeverity.CriticalError)
			Exit Sub
		End If
		If switchcue Is Nothing Then
			logit("switch command ignored - no relay cue", lorvitroMessage.eSeverity.Warning)
			Exit Sub
		End If
		_value = switchcue.IntVal
		logit("service_switch request:" & _value.ToString)
		lblValue.Text = CStr(_value)
		If Not btnDisplay.Checked Then
			If HIDRelay.IsConnected Then
				HIDRelay.SetAll = _value
			End If
		End If
		led()
	End Sub
	''' <summary>
	''' Toggles one relay from its LED's Tag (1 means on, so it is switched off), redraws that LED,
	''' then reads the full mask back so _value matches the hardware.
	''' </summary>
	Private Sub update_relay(icntl As Control, idx As Integer) 'directly update relay based on button push
		If HIDRelay IsNot Nothing Then
			If icntl.Tag = 1 Then
				HIDRelay.SetR(idx) = False
			Else
				HIDRelay.SetR(idx) = True
			End If
			ledset(icntl, idx)
			_value = HIDRelay.QueryAll
			lblValue.Text = CStr(_value)
		End If
	End Sub

	Private switchconfig As clsSwitchConfig
	''' <summary>
	''' An empty path is passed to the config constructor; the scene buttons are rebuilt only when
	''' the resulting config reports it is loaded.
	''' </summary>
	Private Sub Buttonconfigload_Click(sender As Object, e As EventArgs) Handles Buttonconfigload.Click
		switchconfig = New clsSwitchConfig(String.Empty) 'to pass empty back to master config
		If Not switchconfig.IsLoaded Then
			logit("device control/presets not loaded", lorvitroMessage.eSeverity.Warning)
			Exit Sub
		End If
		logit(switchconfig.Status)
		'setup command buttons
		switchconfig.Initialize_Buttons(gbscenes)
	End Sub
	''' <summary>
	''' The clicked button's Tag is the index into the scene entries. The cue in slot 1 is treated
	''' as a relay8 cue and applied only when its action is SwOnOff.
	''' </summary>
	Private Async Sub Buttonscene_Click(sender As Object, e As EventArgs) Handles Buttonscene1.Click, Buttonscene2.Click, Buttonscene3.Click, Buttonscene4.Click
		logit("preset clicked:" & sender.tag.ToString)
		Dim scene = switchconfig.SceneList.Scenes.ScenesEntries(CInt(sender.tag))
		logit(scene.Status)
		Dim searchscene As clsUSBRelay8Cue = DirectCast(scene.DeviceCues.DevicecueBySlot(1), clsUSBRelay8Cue)
		If searchscene.Action = clsUSBRelay8Cue.eUSB8Action.SwOnOff Then
			Service_Switch(searchscene)
		End If
	End Sub
End Class
