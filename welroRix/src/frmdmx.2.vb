' Runs a DMX output service as a form: on load it starts the logger, opens the comm channel,
' restores settings and the DMX config, opens the enttec device and builds the show-control
' config. Commands come from buttons, Ctrl+V, or comm channel events, and each is routed to a
' Service_Command method. Cue and scene requests go into showcontrol.UpdateDMXBuffer, and
' Enttec_Update then copies showcontrol.DMXBuffer onto enttec.Buffer. Form_Settings must run
' before enttec_Init and the showcontrol build, because both read dmxconfig. Closing shuts down
' the device, then comm, saves settings, and stops the logger last so shutdown messages still
' reach it.
Imports ixdevio

Public Class frmdmx

    ''' <summary>
    ''' Created at the end of Form_Load and holds the DMX buffer that Enttec_Update sends to the
    ''' device.
    ''' </summary>
    Private showcontrol As clsShowControl
    ''' <summary>
    ''' Set by Form_Settings and replaced by the config load button. It is read for the universe,
    ''' scene buttons, status, the ILDA device name, and the control file saved on close.
    ''' </summary>
    Private dmxconfig As clsDMXConfig
    Private _isInitializingComponent As Boolean

    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
        [Exit]()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        clsMusicShow.ShowHelp("DMX", "")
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
        ' Form_Load calls the same method on this button with False; a click passes True.
        djslcomm_dmx.SetVerboseButtonState(CType(sender, Button), True)
    End Sub
    'Handle the KeyDown event for the common key
    'also need event handler sub to each control/kbd you want this capability

    Private Sub Common_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The form only sees Ctrl+V while a child control has focus because Form_Load sets
        ' KeyPreview.
        If e.Control AndAlso e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub
    Private WithEvents enttec As ENTTEC
    Private Sub enttec_Init(Optional forcemsg As Boolean = False)
        '
        'check the driver is installed
        If forcemsg OrElse (WinEnviron.isWindows(WinEnviron.eWindowsVersion.any) AndAlso Not WinEnviron.InstalledDriver("FTDIBUS")) Then
            logit("FTDIBUS driver not installed", lorvitroMessage.eSeverity.alert)
            MessageBox.Show("FTDIBUS driver not installed, DMX will be unavailable" & vbCrLf &
            "Either download & install from the ftdi website @" & vbCrLf &
            "https://ftdichip.com/drivers/." & vbCrLf &
            "Or from Device Manager search for driver software @" & vbCrLf &
            "C:\Music Show\DMX\FT232 USB UART." & vbCrLf &
            "Once completed DMX should be detectable and usable.", "DMX Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        'Enttec initialization
        enttec = New ENTTEC()
        ' There are three outcomes: the device is not ready, it is ready but fails to open, or it
        ' opens. Only an open device fills the serial number and description labels.
        If enttec.IsReady Then
            ' The universe comes from dmxconfig, so Form_Settings must already have loaded a
            ' config.
            enttec.Open(dmxconfig.Universe, True)
            If enttec.IsOpen Then
                logit("enttec using " & enttec.SerialNumber & "/" & enttec.Description, lorvitroMessage.eSeverity.information)
                With LabelStatus
                    .Text = "Open/Connected"
                    .BackColor = Color.LightGreen
                End With
                LabelSerialNumber.Text = enttec.SerialNumber
                LabelDescripton.Text = enttec.Description
            Else
                logit(enttec.Status, lorvitroMessage.eSeverity.warning)
                With LabelStatus
                    .Text = "Error/Invalid"
                    .BackColor = Color.LightPink
                End With
                LabelSerialNumber.Text = ""
                LabelDescripton.Text = ""
            End If
        Else
            logit(enttec.Status, lorvitroMessage.eSeverity.warning)
            With LabelStatus
                .Text = "Error/Invalid"
                .BackColor = Color.LightPink
            End With
            LabelSerialNumber.Text = ""
            LabelDescripton.Text = ""
        End If
        ' Runs after every branch, so the device's message stack is logged whether or not it
        ' opened.
        logit(enttec.Stack, lorvitroMessage.eSeverity.information)
    End Sub

    ''' <summary>
    ''' Raised by the enttec object through its WithEvents field; the message is only logged, and
    ''' the status labels are left as enttec_Init set them.
    ''' </summary>
    Private Sub enttec_OpenError(errormessage As String) Handles enttec.OpenError
        logit("enttec error:" & errormessage, lorvitroMessage.eSeverity.alert)
    End Sub

    Private Sub enttec_Term()
        ' enttec stays Nothing if Form_Load stopped before enttec_Init, and closing still calls
        ' this method.
        If enttec IsNot Nothing Then
            logit("shutting down dmx", lorvitroMessage.eSeverity.information)
            enttec.Close(True)

        Else
            logit("enttec was not initialized", lorvitroMessage.eSeverity.alert)

        End If
    End Sub
    Public WithEvents logger As lorvitroClient_Log
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.debug, Optional realtimelogging As Boolean = False)
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
        ' Startup events held by the logger are flushed once it is constructed.
        logger.FlushStartupEvents()
    End Sub
    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.", False)>
    Private Sub logger_Response_handler(packet As lorvitroIPC.Packet) Handles logger.Response
        'this is a legacy handler, so no processing needed
    End Sub

    Private Sub logger_Term()
        ' This is logged before Term so it can still go out through the live logger.
        logit("terminating logger", lorvitroMessage.eSeverity.information)
        ' Any exception from Term is ignored so Form_Closing can finish.
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Every logit overload ends here. While logger is Nothing, messages are discarded without
    ''' error.
    ''' </summary>
    Public Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If
    End Sub
    Public Sub logit(message As String, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.information, Optional responsereq As Boolean = False)

        ' VB is case-insensitive, so Logit resolves to the lorvitroMessage overload above.
        Logit(New lorvitroMessage(message, severity), responsereq)

    End Sub

    Public Sub logit(stack As lorvitroStack, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.information)
        If stack IsNot Nothing Then
            ' Each message's Severity is overwritten with the given value. Status stacks are
            ' therefore logged at whatever level the caller passes, regardless of what they were
            ' pushed with.
            For Each message As lorvitroMessage In stack.Messages(False)
                message.Severity = severity
                logit(message)
            Next
        End If

    End Sub

    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)

        Dim ex = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")

    End Sub

    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)

        Dim ex = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")

    End Sub

    Private Sub Process_Global_Exception(ByVal ex As Exception, ByVal context As String)
        Dim vec As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        Logit(New lorvitroMessage(vec, lorvitroMessage.eSeverity.alert))
        Logit(New lorvitroMessage(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), lorvitroMessage.eSeverity.alert))
        ' Environment.Exit ends the process without running Form_Closing, so logger_Term never
        ' runs. Pending messages are saved here instead.
        If logger IsNot Nothing Then
            logger.Save_Messages()
        End If
        Environment.Exit(1)
    End Sub

    Public WithEvents djslcomm_dmx As lorvitroComm_DMX
    Private Sub comm_message(message As lorvitroMessage) Handles djslcomm_dmx.Message
        'djslcomm_dmx triggers whenever a djslbase message occurs
        logit(message)
    End Sub

    Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.debug)
        djslcomm_dmx = New lorvitroComm_DMX(diagmode, False, True)
        djslcomm_dmx.Initialize()
    End Sub

    '
    '---------------------------------------------------------------------------------------------------
    '             comm_NoClients    
    '---------------------------------------------------------------------------------------------------
    '
    Private Sub comm_NoClients() Handles djslcomm_dmx.NoClients
        ' Close raises FormClosing, which runs the full teardown in Form_Closing.
        logit("no clients", lorvitroMessage.eSeverity.information)
        Close()
    End Sub
    '
    '---------------------------------------------------------------------------------------------------
    '             comm_Term    
    '---------------------------------------------------------------------------------------------------
    '
    Private Sub comm_Term()
        If djslcomm_dmx IsNot Nothing Then
            logit("shutting down server comm", lorvitroMessage.eSeverity.information)
            logit(djslcomm_dmx.Status, lorvitroMessage.eSeverity.information)
            djslcomm_dmx.Close()
            ' Clearing the field lets SendResponse and later calls detect that comm is gone.
            djslcomm_dmx = Nothing
        End If
    End Sub
    '
    '---------------------------------------------------------------------------------------------------
    '             comm_command_request
    '---------------------------------------------------------------------------------------------------
    '            a request command was received, the lorvitroCmd contains the command which must be implemented
    Private Sub comm_command_request(cmd As lorvitroComm.rqCommand, senderName As String) Handles djslcomm_dmx.comm_command_request
        ' respText stays empty unless RespReq is set, and SendResponse sends nothing for an empty
        ' string. For example, a status request with RespReq True logs the status and then replies
        ' "request command status received".
        Dim respText As String = ""

        'if response required tell sender commandrequest was received
        If cmd.RespReq Then
            respText = "request command " & cmd.Command.ToString & " received"
        End If

        Select Case cmd.Command
            Case lorvitroComm.eStdCommand.close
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
            Case lorvitroComm.eStdCommand.userButton
                ' Only an exact, case-sensitive "OFF" parameter is acted on; any other userButton
                ' parameter does nothing.
                If cmd.parm = "OFF" Then
                    Service_UserCommand_Off()
                End If
            Case Else
                logit("unsupported command received:" & cmd.Command.ToString, lorvitroMessage.eSeverity.alert)
        End Select

        'if any response text then send a response message     
        SendResponse(respText, senderName)

    End Sub
    Private Sub comm_devicecues_request(rqdevicecues As lorvitroComm.rqDeviceCues, senderName As String) Handles djslcomm_dmx.comm_devicecues_request
        Service_Command_rqDeviceCues(rqdevicecues)
    End Sub
    '
    '---------------------------------------------------------------------------------------------------
    '             comm_scene_request    
    '---------------------------------------------------------------------------------------------------
    '      a scene was requested
    Private Sub comm_scene_request(scene As lorvitroComm.rqScene, senderName As String) Handles djslcomm_dmx.comm_scene_request
        Service_Command_rqScene(scene)
    End Sub

    Private Sub SendResponse(responseText As String, senderName As String)
        ' Requires both a non-empty text and a live comm object; otherwise the call does nothing
        ' and logs nothing.
        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_dmx IsNot Nothing Then
            logit("response requested from:" & senderName)

            'respond message
            djslcomm_dmx.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)
        End If
    End Sub


    ''' <summary>
    ''' Control mode reveals the exit, status and verbose buttons, which Ready hides. It passes
    ''' False to Reposition so no Activate response is sent for a local switch.
    ''' </summary>
    Private Sub Service_Command_ControlMode()
        logit("controlmode enabled")
        'reveal ctrl-v for ctrl mode functions 
        With Buttone
            .Enabled = True : .Visible = True
        End With
        With Buttons
            .Enabled = True : .Visible = True
        End With
        With Buttonv
            .Enabled = True : .Visible = True
        End With
        ' put window back in normal/moveable state
        Service_Command_Reposition(False)

    End Sub
    Private Sub Service_Command_Exit()
        [Exit]()
    End Sub

    Private Sub Service_Command_Minimize()
        WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Ready mode hides every button, locks the border and clears the title. Reposition reverses
    ''' this. Position and size are logged before and after to trace the layout change.
    ''' </summary>
    Private Sub Service_Command_Ready()
        logit("before ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
        ButtonH.Hide() : Buttonm.Hide()
        Buttone.Hide() : Buttons.Hide() : Buttonv.Hide()
        ButtonHelp.Hide()
        FormBorderStyle = FormBorderStyle.FixedDialog
        Text = ""

        Service_Command_Ready_special()
        logit("after ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
    End Sub

    ''' <summary>
    ''' Restores the size captured in Form_Settings and moves the window to the top-left of the
    ''' working area.
    ''' </summary>
    Private Sub Service_Command_Reposition(Optional notify As Boolean = True)
        '
        'Reveal buttons that are hidden in readymode when repositioning into control mode 
        ButtonH.Show() : ButtonH.BringToFront()
        Buttonm.Show() : Buttonm.BringToFront()
        ButtonHelp.Show() : ButtonHelp.BringToFront()
        WindowState = FormWindowState.Normal
        FormBorderStyle = FormBorderStyle.Sizable
        Size = Me._originalsize
        ' Text must be set before the Activate response, because that response carries Text as its
        ' first argument.
        Text = My.Application.Info.AssemblyName
        Top = Windows.Forms.SystemInformation.WorkingArea.Top
        Left = Windows.Forms.SystemInformation.WorkingArea.Left
        Service_Command_Reposition_special()
        If notify Then
            logit("responding with activate")
            ' djslcomm_dmx is used without a Nothing check, so this path assumes comm_Init has
            ' run.
            djslcomm_dmx.Respond_Command_Activate(Text, "")
        End If
    End Sub

    Private Sub Service_Command_Status()
        'request ok, send status
        logit("--Status--", lorvitroMessage.eSeverity.information, True)
        Dim s As New lorvitroStack
        s.PushStatus("version", My.Application.Info.Version.ToString, 21)
        ' Carriage returns and line feeds are stripped so the build data becomes a single status
        ' line.
        s.PushStatus("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), 21)       '/q less tokens in email :)
        s.PushStatus("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", 21)
        s.PushStatus("runtime", "framework description: " & System.Runtime.InteropServices.RuntimeInformation.FrameworkDescription, 21)
        Service_Command_Status_special(s)
        logit(s)
    End Sub
    Private Sub [Exit]()
        logit("exit", lorvitroMessage.eSeverity.information)
        Close()
    End Sub
    Private Sub Service_Command_Ready_special()
        Buttonconfigload.Hide()
        ButtonILDA.Hide()
    End Sub
    Private Sub Service_Command_Reposition_special()
        Buttonconfigload.BringToFront() : Buttonconfigload.Show()
        ButtonILDA.BringToFront() : ButtonILDA.Show()
    End Sub
    Private Sub Service_Command_Status_special(ByVal stack As lorvitroStack)
        ' dmxconfig and djslcomm_dmx are dereferenced directly, so status needs Form_Load to have
        ' completed; only enttec is checked.
        stack.Push(dmxconfig.Status, lorvitroMessage.eSeverity.information)
        stack.Push(djslcomm_dmx.Status, lorvitroMessage.eSeverity.information)
        If enttec IsNot Nothing Then
            stack.Push(enttec.Status, lorvitroMessage.eSeverity.information)
        Else
            ' enttec is Nothing until enttec_Init runs, and a placeholder entry is pushed instead.
            stack.Push("enttec", "not initialized")
        End If

        stack.Push(djslcomm_dmx.Status, lorvitroMessage.eSeverity.information)
    End Sub
    Private Sub Buttonilda_Click(sender As Object, e As EventArgs) Handles ButtonILDA.Click

        ' The SD config is rebuilt on each click from the current dmxconfig, so a config loaded
        ' since startup is used.
        showcontrol.Build_DMXSDConfig(Me.dmxconfig.SDDeviceName)
        Dim ild As clsShowControl.clsDMXSD.clsDMXSDConfig.clsDMXSDConfigEntry = Me.showcontrol.DMXSDConfig.SelectILDA
        ' When SelectILDA returns Nothing, nothing is sent to the device.
        If ild IsNot Nothing Then
            logit(ild.Status, lorvitroMessage.eSeverity.information)
            ' The single ILDA cue is wrapped in a fresh cue set, so UpdateDMXBuffer receives the
            ' same type the scene and cue requests pass.
            Dim devicecues As New clsShowCues
            devicecues.Devicecue_Update(ild.DMXCue)
            showcontrol.UpdateDMXBuffer(devicecues)
            Enttec_Update()
        End If

    End Sub

    Private Sub ButtonOff_Click(sender As Object, e As EventArgs) Handles Buttonoff.Click
        Service_UserCommand_Off()
    End Sub

    Private Sub Buttonconfigload_Click(sender As Object, e As EventArgs) Handles Buttonconfigload.Click
        ' dmxconfig is replaced only after the IsLoaded check succeeds, so after a failed load the
        ' previous config stays in use by the scene and ILDA buttons and is saved on close.
        Dim newconfig As New clsDMXConfig(String.Empty)
        If Not newconfig.IsLoaded Then
            logit("device control/presets not loaded", lorvitroMessage.eSeverity.warning)
            Exit Sub
        Else
            dmxconfig = newconfig
            logit("loaded " + Me.dmxconfig.XMLFile, lorvitroMessage.eSeverity.information)
        End If
        ' Scene buttons are rebuilt only after a successful load; the early exit leaves the old
        ' buttons bound to the old config.
        Me.dmxconfig.Initialize_Buttons(Me.gbscenes)
    End Sub
    Public Sub Enttec_Update()
        ' Assigns the whole showcontrol buffer to the device. Both enttec and showcontrol must
        ' exist, which Form_Load guarantees only after it completes.
        enttec.Buffer = Me.showcontrol.DMXBuffer
    End Sub

    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        logit("closing", lorvitroMessage.eSeverity.information)
        ' The device closes first, then comm. Settings are saved while dmxconfig is still
        ' available, and the logger stops last so each earlier step is still logged.
        enttec_Term()
        comm_Term()
        My.Settings.FormPoint = Me.Location
        ' The config file path is saved so Form_Settings reloads it on the next start.
        My.Settings.ControlFile = Me.dmxconfig.XMLFile
        My.Settings.Save()
        logger_Term()
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        logger_init()
        comm_Init()
        Form_Settings()
        ' Enables form-level key handling for Common_KeyDown.
        Me.KeyPreview = True
        logit("ctrl-v for diag mode enabled")
        ' When no client launched the form, it opens straight into control mode for standalone
        ' use.
        If Not djslcomm_dmx.Client_Launched Then
            Service_Command_ControlMode()
        End If
        djslcomm_dmx.SetVerboseButtonState(Me.Buttonv, False)
        enttec_Init()
        showcontrol = New clsShowControl
        ' Built after Form_Settings, because it reads the SD device name from dmxconfig.
        showcontrol.Build_DMXSDConfig(Me.dmxconfig.SDDeviceName)
    End Sub
    ''' <summary>
    ''' Set once in Form_Settings after the saved location is applied; Reposition restores this
    ''' size.
    ''' </summary>
    Private _originalsize As New System.Drawing.Size
    Private Sub Form_Settings()
        Dim w As New WinEnviron
        'we only reposition if specific settings exist
        If Not My.Settings.FormPoint.IsEmpty Then
            Me.Location = w.FormLocation(My.Settings.FormPoint, Me.Size)
        End If
        'remember the original size
        _originalsize = Me.Size

        'load last config loaded
        If My.Settings.ControlFile <> "" AndAlso System.IO.File.Exists(My.Settings.ControlFile) Then
            dmxconfig = New clsDMXConfig(My.Settings.ControlFile)
        Else
            dmxconfig = New clsDMXConfig(clsMusicShow.MUSICSHOWDMXMASTER)
        End If
        Me.dmxconfig.Initialize_Buttons(Me.gbscenes)

    End Sub

    ''' <summary>
    ''' Shared path for cue and scene requests: update the show buffer, log a dump of it, then push
    ''' it to the device.
    ''' </summary>
    Public Sub Service_Command_DeviceCues(devicecues As clsShowCues)
        showcontrol.UpdateDMXBuffer(devicecues)
        logit(showcontrol.DMXBuffer_Dump)
        Enttec_Update()


    End Sub

    Public Sub Service_Command_rqDeviceCues(rqdevicecues As lorvitroComm.rqDeviceCues)
        Service_Command_DeviceCues(rqdevicecues.DeviceCues)
    End Sub
    ''' <summary>
    ''' perform the service command with rqscene
    ''' </summary>
    ''' <param name="rqscene"></param>
    Public Sub Service_Command_rqScene(rqscene As lorvitroComm.rqScene)
        Service_Command_DeviceCues(rqscene.Scene.DeviceCues)
    End Sub

    Private Sub Service_UserCommand_Off()
        logit("sending off/clear", lorvitroMessage.eSeverity.information)
        ' Only the device buffer is cleared here; showcontrol.DMXBuffer is not touched.
        enttec.ClearBuffer()

    End Sub
    Private Async Sub Buttonscene_Click(sender As Object, e As EventArgs) Handles Buttonscene7.Click, Buttonscene8.Click, Buttonscene6.Click, Buttonscene5.Click, Buttonscene4.Click, Buttonscene3.Click, Buttonscene2.Click, Buttonscene1.Click
        logit("preset clicked:" & CType(sender, Object).tag.ToString, lorvitroMessage.eSeverity.information)
        ' Each scene button's Tag holds its index into ScenesEntries. For example, a Tag of "3"
        ' selects ScenesEntries.Item(3), whose cues go into the buffer and then to the device.
        Dim scene As clsScenes.clsScenesEntry = Me.dmxconfig.SceneList.Scenes.ScenesEntries.Item(CInt(DirectCast(sender, Object).tag))
        logit(scene.Status, lorvitroMessage.eSeverity.information)
        Me.showcontrol.UpdateDMXBuffer(scene.DeviceCues)
        Me.Enttec_Update()
    End Sub

End Class
