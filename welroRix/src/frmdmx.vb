' Runs a form that drives a DMX output device from scenes and device cues. At load it starts the
' client logger, opens the server comm link, builds the show repository, restores saved settings
' and loads a DMX configuration, and opens the ENTTEC output only if a DMX repository was created.
' Requests arrive as button clicks or as commands from djslcomm_dmx; cue and scene requests go
' through UpdateDMXBuffer, then Enttec_Update copies the repository buffer into the device. The
' Service_Command_* methods serve both local buttons and remote commands, and the *_special
' methods add this form's own buttons and status. Closing shuts down the device, then comm, saves
' location and config name, and ends the logger last so the earlier steps can still log.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports cyvoVan
Imports ixdevio


Public Class frmdmx
    'driver for devices and szenes
    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click

        ' The exit button and the cExit command both go through [Exit], so every route logs "exit"
        ' before Form_Closing runs its shutdown sequence.
        [Exit]()

    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click

        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.dmx)

    End Sub

    Private Sub ButtonH_Click(sender As Object, e As EventArgs) Handles ButtonH.Click

        ' This has the same effect as a remote cReady command: every control button is hidden and
        ' the border and title are stripped.
        Service_Command_Ready()

    End Sub

    Private Sub ButtonM_Click(sender As Object, e As EventArgs) Handles Buttonm.Click

        Service_Command_Minimize()

    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click

        Service_Command_Status()

    End Sub

    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click

        ' Passes True here, while Form_Load passes False for the same button to set its starting
        ' state.
        Me.djslcomm_dmx.SetVerboseButtonState(sender, True)

    End Sub

    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Form_Load sets KeyPreview, so Ctrl+V reaches the form even when a child control has
        ' focus; it reveals the hidden exit, status and verbose buttons.
        If e.Control AndAlso e.KeyCode = Keys.V Then

            Service_Command_ControlMode()

        End If

    End Sub

    'enttec dmx
    WithEvents enttec As ENTTEC

    Private Sub enttec_Init(Optional forcemsg As Boolean = False)

        ' The message shows when forced, or on Windows when the driver check fails; the device
        ' object is still constructed afterwards, and its IsReady check decides whether output is
        ' usable.
        If forcemsg OrElse (WinEnviron.isWindows(WinEnviron.eWindowsVersion.any) AndAlso Not WinEnviron.InstalledDriver("FTDIBUS")) Then

            logit("FTDIBUS driver not installed", lorvitroMessages.lorvitroMessage.eSeverity.msError)

            MessageBox.Show("FTDIBUS driver not installed, DMX will be unavailable" & vbCrLf &
                        "Either download & install from the ftdi website @" & vbCrLf &
                        "https://ftdichip.com/drivers/." & vbCrLf &
                        "Or from Device Manager search for driver software @" & vbCrLf &
                        ShowRepository.MUSICSHOWDMXSUPPORT & "FT232 USB UART." & vbCrLf &
                        "Once completed DMX should be detectable and usable.", "DMX Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

        enttec = New ENTTEC()

        ' IsReady is tested before Open and IsOpen after it; either failure logs the device Status
        ' as a warning, shows the pink error label and blanks the serial and description labels.
        If enttec.IsReady Then

            ' The universe is read from the currently loaded DMX configuration, which is why
            ' Form_Load calls this only when dmxrepo is set.
            enttec.Open(DMXRepository.Current.DMXConfig.DMX.Universe, True)

            If enttec.IsOpen Then

                logit("enttec using " & enttec.SerialNumber & "/" & enttec.Description, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

                With LabelStatus
                    .Text = "Open/Connected"
                    .BackColor = Color.LightGreen
                End With

                LabelSerialNumber.Text = enttec.SerialNumber
                LabelDescripton.Text = enttec.Description

            Else

                logit(enttec.Status, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)

                With LabelStatus
                    .Text = "Error/Invalid"
                    .BackColor = Color.LightPink
                End With

                LabelSerialNumber.Text = ""
                LabelDescripton.Text = ""

            End If

        Else

            logit(enttec.Status, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)

            With LabelStatus
                .Text = "Error/Invalid"
                .BackColor = Color.LightPink
            End With

            LabelSerialNumber.Text = ""
            LabelDescripton.Text = ""

        End If

        ' The device object's collected messages are forwarded whatever the outcome.
        logit(enttec.lorvitroMessages)

    End Sub

    Private Sub enttec_OpenError(errormessage As String) Handles enttec.OpenError

        logit("enttec error:" & errormessage, lorvitroMessages.lorvitroMessage.eSeverity.msError)

    End Sub

    Private Sub enttec_Term()

        ' Close is only attempted when init ran; Form_Load skips init when no DMX repository
        ' loaded, and that case reaches the error log here.
        If enttec IsNot Nothing Then

            logit("shutting down dmx", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

            enttec.Close(True)

        Else

            logit("enttec was not initialized", lorvitroMessages.lorvitroMessage.eSeverity.msError)

        End If

    End Sub

    'local client logger
    Public WithEvents logger As lorvitroClient_Log

    Private Sub logger_init(Optional clientname As String = "",
                            Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal,
                            Optional realtimelogging As Boolean = False)

        ' Both global handlers are hooked before the logger exists; Process_Global_Exception
        ' checks logger for Nothing, so an early fault still ends the process.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)

        logger.FlushStartupEvents()

    End Sub

    Private Sub logger_Term()

        ' Logged before Term so the message still goes through the live logger.
        logit("terminating logger", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

        ' Any failure while terminating the logger is swallowed so form closing completes.
        Try

            If logger IsNot Nothing Then

                logger.Term()

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' All three logit overloads drop the message silently while logger is Nothing, so calls made
    ''' before logger_init are lost.
    ''' </summary>
    Public Overloads Sub logit(ByVal message As lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)

        If logger IsNot Nothing Then

            logger.Logit(message, responsereq)

        End If

    End Sub

    Public Overloads Sub logit(ByVal message As String,
                   Optional ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo,
                   Optional ByVal responsereq As Boolean = False)

        If logger IsNot Nothing Then

            logger.Logit(message, severity, responsereq)

        End If

    End Sub

    Public Overloads Sub logit(ByVal stack As lorvitroMessages,
                   Optional ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

        ' A Nothing stack is ignored too, so callers can pass status collections without checking
        ' them.
        If stack IsNot Nothing AndAlso logger IsNot Nothing Then

            logger.Logit(stack, severity, "logit")

        End If

    End Sub

    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)

        Dim ex As Exception = e.Exception

        Process_Global_Exception(ex, "UI Thread Exception")

    End Sub

    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)

        ' ExceptionObject need not derive from Exception; a placeholder keeps the shared
        ' processing uniform.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        If ex Is Nothing Then

            ex = New Exception("An unknown non-CLS unhandled exception occurred.")

        End If

        Process_Global_Exception(ex, "Background Thread/Task Exception")

    End Sub

    Private Sub Process_Global_Exception(ByVal ex As Exception, ByVal context As String)

        Dim errorMsg As String = String.Format("Unhandled Exception ({0}): {1}", context,
                                    ex.Message)

        If logger IsNot Nothing Then

            logger.Logit(errorMsg, lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")

            logger.Logit(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")

            ' Messages are saved explicitly before Environment.Exit ends the process with code 1
            ' for both UI and background faults, so control never returns to the failing code.
            logger.Save_Messages()

        End If

        Environment.Exit(1)

    End Sub

    'server comm
    Public WithEvents djslcomm_dmx As lorvitroComm_DMX

    Private Sub comm_message(ByVal stack As lorvitroMessages) Handles djslcomm_dmx.Messages

        logit(stack)

    End Sub

    Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)

        djslcomm_dmx = New lorvitroComm_DMX(diagmode, False)

        djslcomm_dmx.Initialize()

    End Sub

    Private Sub comm_NoClients() Handles djslcomm_dmx.NoClients

        logit("no clients")

        ' When the comm link reports no clients the form closes itself, which runs the normal
        ' Form_Closing shutdown.
        Me.Close()

    End Sub

    Private Sub comm_Term()

        If djslcomm_dmx IsNot Nothing Then

            logit("shutting down server comm")

            logit(djslcomm_dmx.Status)

            djslcomm_dmx.Close()

            ' Cleared after Close so a repeated comm_Term does nothing and SendResponse sees no
            ' link.
            djslcomm_dmx = Nothing

        End If

    End Sub

    Private Sub comm_command_request(ByVal cmd As lorvitroComm.rqCommand, ByVal senderName As String) Handles djslcomm_dmx.comm_command_request

        ' The text stays empty unless the request asked for a reply, and SendResponse sends
        ' nothing for empty text; e.g. cStatus with RespReq logs the status, then answers "request
        ' command cStatus received".
        Dim responseText As String = ""

        If cmd.RespReq Then

            responseText = "request command " & cmd.Command.ToString() & " received"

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

            Case lorvitroComm.eStdCommand.cUser

                ' Only the parameter OFF is acted on; any other cUser parameter does nothing,
                ' though a reply is still sent if one was requested.
                If cmd.Parm = "OFF" Then

                    Service_UserCommand_Off()

                End If

            Case lorvitroComm.eStdCommand.cResetShowRepository

                logit("resetting ShowRepository")

                showrepo.Rebuild()

            Case lorvitroComm.eStdCommand.cResetDMXRepository

                logit("resetting DMXRepository (& showrepository)")

                ' The show repository is rebuilt before Load_DMXRepository, which looks up the
                ' configuration entry through ShowRepository.Current.
                showrepo.Rebuild()
                Load_DMXRepository()

            Case Else

                logit("unsupported command received:" & cmd.Command.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)

        End Select

        ' The reply goes after the command ran; for cExit the close has already run comm_Term and
        ' cleared the link, so SendResponse sends nothing.
        SendResponse(responseText, senderName)

    End Sub

    Private Sub comm_devicecues_request(ByVal rqdevicecues As lorvitroComm.rqDeviceCues, ByVal senderName As String) Handles djslcomm_dmx.comm_devicecues_request

        ' senderName is not used here or in the scene handler, so cue and scene requests never get
        ' a reply.
        Service_Command_rqDeviceCues(rqdevicecues)

    End Sub

    Private Sub comm_scene_request(ByVal scene As lorvitroComm.rqScene, ByVal senderName As String) Handles djslcomm_dmx.comm_scene_request

        Service_Command_rqScene(scene)

    End Sub

    Private Sub SendResponse(responseText As String, senderName As String)

        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_dmx IsNot Nothing Then

            logit("response requested from:" & senderName)
            djslcomm_dmx.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)

        End If

    End Sub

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

        ' Passes False so no activate response is sent to the server comm.
        Service_Command_Reposition(False)

    End Sub

    Private Sub Service_Command_Exit()

        [Exit]()

    End Sub

    Private Sub Service_Command_Minimize()

        Me.WindowState = FormWindowState.Minimized

    End Sub

    Private Sub Service_Command_Ready()

        logit("before ready: position(" & Me.Location.ToString() & ") " &
              "current size(" & Me.Size.ToString & ")")

        ' Every button, help included, is hidden; Reposition later restores only the H, m and help
        ' buttons, and the exit, status and verbose buttons come back only through control mode.
        ButtonH.Hide()
        Buttonm.Hide()
        Buttone.Hide()
        Buttons.Hide()
        Buttonv.Hide()
        ButtonHelp.Hide()

        Me.FormBorderStyle = FormBorderStyle.FixedDialog

        Me.Text = ""

        Service_Command_Ready_special()

        logit("after ready: position(" & Me.Location.ToString() & ") " &
              "current size(" & Me.Size.ToString & ")")

    End Sub

    Private Sub Service_Command_Reposition(Optional notify As Boolean = True)

        ButtonH.Show()
        ButtonH.BringToFront()

        Buttonm.Show()
        Buttonm.BringToFront()

        ButtonHelp.Show()
        ButtonHelp.BringToFront()

        Me.WindowState = FormWindowState.Normal

        Me.FormBorderStyle = FormBorderStyle.FixedSingle

        ' _originalsize was captured in Form_Settings at load, so the window returns to that size
        ' after Ready or minimize.
        Me.Size = _originalsize

        Me.Text = My.Application.Info.AssemblyName

        ' Places the form at the top-left of the primary screen's working area, which excludes the
        ' taskbar.
        Me.Top = System.Windows.Forms.SystemInformation.WorkingArea.Top
        Me.Left = System.Windows.Forms.SystemInformation.WorkingArea.Left

        Service_Command_Reposition_special()

        If notify Then

            logit("responding with activate")

            ' The activate response carries the assembly name just set as the title.
            djslcomm_dmx.Respond_Command_Activate(Me.Text)

        End If

    End Sub

    Private Sub Service_Command_Status()

        ' The header line is logged with responsereq set to True.
        logit("--Status--", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, True)

        Dim stack As New lorvitroMessages(Me.Name)

        stack.StoreTitled("version", My.Application.Info.Version.ToString, "Service_Command_Status")

        ' Line breaks are stripped from the build resource so it fits one status entry.
        stack.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), "Service_Command_Status")

        stack.StoreTitled("form", "position(" & Me.Location.ToString() & ") current size(" & Me.Size.ToString & ")", "Service_Command_Status")
        stack.StoreTitled("runtime", "framework description: " & RuntimeInformation.FrameworkDescription, "Service_Command_Status")

        Service_Command_Status_special(stack)

        logit(stack)

    End Sub

    Private Sub [Exit]()

        logit("exit")

        Me.Close()

        Exit Sub

    End Sub

    'local interface
    Private Sub Service_Command_Ready_special()

        Buttonconfigload.Hide()
        ButtonILDA.Hide()

    End Sub

    Private Sub Service_Command_Reposition_special()

        Buttonconfigload.BringToFront()
        Buttonconfigload.Show()

        ButtonILDA.BringToFront()
        ButtonILDA.Show()

    End Sub

    Private Sub Service_Command_Status_special(ByVal stack As lorvitroMessages)

        ' Chains repository, comm and device status; enttec is Nothing when no DMX configuration
        ' loaded, so a placeholder entry is stored instead.
        stack.Chain(DMXRepository.Current.Status, "Service_Command_Status_special")
        stack.Chain(djslcomm_dmx.Status, "Service_Command_Status_special")

        If enttec IsNot Nothing Then

            stack.Chain(enttec.Status, "Service_Command_Status_special")

        Else

            stack.Store("enttec", "not initialized")

        End If

    End Sub

    Private Sub Buttonilda_Click(sender As Object, e As EventArgs) Handles ButtonILDA.Click

        Dim entry As DMXRepository.clsDMXSD.DMXSDEntry = DMXRepository.Current.dmxsd.SelectILDA()

        Dim showcues As ShowCues

        Dim cue As DMXCue

        ' When SelectILDA returns Nothing the output is left untouched.
        If entry IsNot Nothing Then

            logit(entry.Status)

            showcues = New ShowCues

            cue = New DMXCue
            cue.Action = ShowCue.eCueAction.Play
            cue.DMXString = entry.DMXString
            ' The SD entry's channels are the laser's: UpdateDMXBuffer places them at its address.
            cue.DeviceName = ShowRepository.Current.GetDMXSDDevice(Me).EntityName

            ' A single Play cue wrapped in a ShowCues goes into the buffer, then the buffer is
            ' pushed to the device, the same order used for scene and cue requests.
            showcues.Devicecue_Update(cue)

            Me.dmxrepo.UpdateDMXBuffer(showcues)

            Enttec_Update()

        End If

    End Sub

    Private Sub ButtonOff_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Buttonoff.Click

        Service_UserCommand_Off()

    End Sub

    Private Sub Buttonconfigload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Buttonconfigload.Click

        Dim configentry As ShowRepository.ShowEntry = ShowRepository.Current.PromptDMXConfigEntry(Me)

        If configentry IsNot Nothing Then

            DMXRepository.Current.Load(configentry)

            ' Scene buttons in gbscenes are re-initialised from the newly loaded configuration.
            DMXRepository.Current.DMXConfig.Initialize_Buttons(Me.gbscenes)

        Else

            logit("no config selected", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)

        End If

    End Sub

    Public Sub Enttec_Update()

        ' Assigns the repository's whole buffer to the device; frmDMXBoard receives this method as
        ' a delegate so its edits are pushed the same way.
        enttec.Buffer = dmxrepo.DMXBuffer

    End Sub

    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        logit("closing")

        ' Device and comm are closed while the logger still runs; the logger terminates last.
        enttec_Term()

        comm_Term()

        'save settings
        My.Settings.FormPoint = Me.Location
        ' The config name saved here is the one Load_DMXRepository looks up on the next start.
        If dmxrepo IsNot Nothing Then My.Settings.DMXConfig = DMXRepository.Current.DMXConfig.EntityName

        My.Settings.Save()

        logger_Term()

    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The logger starts first so every later step can log; comm must exist before
        ' Client_Launched and SetVerboseButtonState are used.
        logger_init()

        comm_Init(lorvitroComm.eDiagMode.dmNormal)

        ' Created before Form_Settings runs Load_DMXRepository.
        showrepo = New ShowRepository

        Form_Settings()

        Me.KeyPreview = True

        logit("ctrl-v for diag mode enabled")

        If Not Me.djslcomm_dmx.Client_Launched Then

            'manually, means standalone launch so activate
            Service_Command_ControlMode()

        End If

        Me.djslcomm_dmx.SetVerboseButtonState(Me.Buttonv, False)

        ' The device is opened only when a configuration loaded, since enttec_Init reads the
        ' universe from it.
        If dmxrepo IsNot Nothing Then

            enttec_Init()

            logit(dmxrepo.Status)

        End If

    End Sub

    ''' <summary>
    ''' Set in Form_Settings after any saved location is applied; Service_Command_Reposition
    ''' restores it.
    ''' </summary>
    Private _originalsize As Size = New Size

    Private Sub Form_Settings()

        Dim winsettings As New WinEnviron

        ' An empty saved point means no location was stored yet, so the default placement stays.
        If Not My.Settings.FormPoint.IsEmpty Then

            Me.Location = winsettings.FormLocation(My.Settings.FormPoint, Me.Size)

        End If

        _originalsize = Me.Size

        'program defaults
        Load_DMXRepository()

    End Sub

    Private showrepo As ShowRepository       'showrepository is referenced by buttons to display shows
    Private dmxrepo As DMXRepository         'dmxrepository is passed to buttons to extract presets (dmx entities)

    Private Sub Load_DMXRepository()

        Dim config As ShowRepository.ShowEntry

        ' The saved name is used only if it is non-empty and still exists in the show repository;
        ' otherwise the default config name is tried.
        If Not My.Settings.DMXConfig = "" AndAlso
           ShowRepository.Current.ExistsDMXConfigEntry(My.Settings.DMXConfig) Then

            'present master control file from settings

            config = ShowRepository.Current.GetDMXConfigEntry(My.Settings.DMXConfig)

        Else

            'settings or file missing, try default

            logit("no master control file in settings, loading " & ShowRepository.MUSICSHOWDMXCONFIG)

            config = ShowRepository.Current.GetDMXConfigEntry(ShowRepository.MUSICSHOWDMXCONFIG)

        End If

        ' If neither lookup yields an entry, dmxrepo keeps its previous value (Nothing on first
        ' load) and Form_Load does not open the device.
        If config IsNot Nothing Then

            dmxrepo = New DMXRepository(config)

            DMXRepository.Current.DMXConfig.Initialize_Buttons(Me.gbscenes)

        Else

            logit("device control/presets not loaded", lorvitroMessages.lorvitroMessage.eSeverity.msError)

        End If

    End Sub

    ''' <summary>
    ''' Every cue source ends here: buffer updated, buffer dumped to the log, then sent to the
    ''' device.
    ''' </summary>
    Public Sub Service_Command_DeviceCues(ByVal devicecues As ShowCues)

        Me.dmxrepo.UpdateDMXBuffer(devicecues)

        logit(Me.dmxrepo.DMXBuffer_Dump)

        Me.Enttec_Update()

    End Sub

    Public Sub Service_Command_rqDeviceCues(ByVal rqdevicecues As lorvitroComm.rqDeviceCues)

        Service_Command_DeviceCues(rqdevicecues.DeviceCues)

    End Sub

    Public Sub Service_Command_rqScene(ByVal rqscene As lorvitroComm.rqScene)

        Service_Command_DeviceCues(rqscene.Scene.ShowCues)

    End Sub

    Private Sub Service_UserCommand_Off()

        logit("sending off/clear")

        ' Clears the device's buffer directly without going through the repository.
        enttec.ClearBuffer()

    End Sub

    Private Sub btnboard_Click(sender As Object, e As EventArgs) Handles btnboard.Click

        If Me.dmxrepo IsNot Nothing Then

            ' The board receives the repository buffer and Enttec_Update as a delegate; ShowDialog
            ' blocks until it closes, then Using disposes it.
            Using frmboard As New frmDMXBoard(Me.dmxrepo.DMXBuffer, AddressOf Me.Enttec_Update)

                frmboard.ShowDialog(Me)

            End Using

        End If

    End Sub

    Private Async Sub Buttonscene_Click(sender As Object, e As EventArgs) Handles Buttonscene1.Click, Buttonscene2.Click, Buttonscene3.Click, Buttonscene4.Click, Buttonscene5.Click, Buttonscene6.Click, Buttonscene7.Click, Buttonscene8.Click

        ' Each scene button's Tag holds its index into ScenesEntries, e.g. a Tag of 3 selects
        ' entry 3; sender is typed Object, so Tag is resolved late-bound.
        Me.logit("preset clicked:" & sender.tag.ToString)

        With DMXRepository.Current.DMXConfig.SceneList.Scenes.ScenesEntries(CInt(sender.tag))

            Me.logit(.Status)

            DMXRepository.Current.UpdateDMXBuffer(.ShowCues)

            Me.Enttec_Update()

        End With

    End Sub

End Class
