' Manages the form's optional client connections: DMX, Helios, log, sheet and switch. Each has an
' init method that checks product licensing, and sometimes device or config support, before
' creating the client and registering it in servers. It also has a Term method that shuts the
' client down and clears its field, and thin wrappers that forward requests only while the client
' field is not Nothing. Client message events and global exceptions are routed into the logger, so
' logger_init must run before the other clients for their messages to be recorded. The file also
' holds an elapsed-time display driven by a Stopwatch plus an anchor value, and button handlers
' that load scenes, scene lists and set lists.
Imports ixdevio
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Windows.Forms

Partial Public Class frmShow
    Inherits Form

    ''' <summary>
    ''' These fields are WithEvents so the Handles clauses below can bind to them; assigning Nothing
    ''' detaches those handlers from the old instance.
    ''' </summary>
    Public WithEvents helios As lorvitroClient_Helios
    Public WithEvents logger As lorvitroClient_Log
    Public WithEvents sheet As lorvitroClient_Sheet
    Public WithEvents switch As lorvitroClient_Switch

    ''' <summary>
    ''' Created during field initialization with a reference to this form; it is only started or
    ''' stopped from btntest_Click.
    ''' </summary>
    Private WithEvents StressTester As New clsStressTester(Me)

    ''' <summary>Current server clients active</summary>
    Private servers As New Generic.Dictionary(Of String, lorvitroComm)

#Region "DMX Client"

    ''' <summary>
    ''' Gating runs in a fixed order, license first and then device support. On either failure dmx
    ''' is left Nothing, so DmxIsActive is False and every dmx_ wrapper becomes a no-op.
    ''' </summary>
    Public Sub dmx_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)
        If Not clsMusicShow.Product.Current.FeatureSupported(clsMusicShow.Product.eFeature.DMX) Then
            dmx = Nothing
            logit("DMX feature not licensed", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            InitializeMessage("dmx (not licensed)", 15, True)
            Return
        End If
        ' Licensed but with no DMX-capable devices in the repository, the client is not created
        ' and the fall-through branch below reports "no devices".
        If ShowRepository.Current.SupportDMX() Then
            dmx = New lorvitroClient_DMX(Me, clientname, diagmode, False)
            ' The indexer assignment replaces any earlier "dmx" entry instead of throwing on a
            ' duplicate key, so a repeated init overwrites the registration.
            servers("dmx") = dmx
            InitializeMessage("dmx initialized", 15, True)
            Return
        End If
        dmx = Nothing
        logit("DMX not supported by devices, DMX client not initialized", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        InitializeMessage("dmx (no devices)", 15, True)
    End Sub

    ''' <summary>
    ''' Message stacks raised by the client are forwarded to the logger at info severity; nothing is
    ''' logged while logger is Nothing.
    ''' </summary>
    Private Sub dmx_messages_handler(stack As lorvitroMessages) Handles dmx.Messages
        logit(stack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    ''' <summary>
    ''' Only the response's Message text is logged; senderName is not used.
    ''' </summary>
    Private Sub dmx_message_response(rsmessage As lorvitroComm.rsMessage, senderName As String) Handles dmx.comm_message_response
        logit("message " & rsmessage.Message, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
    End Sub

    ''' <summary>
    ''' Term is wrapped so that a failure during shutdown is logged as an error instead of
    ''' propagating.
    ''' </summary>
    Private Sub dmx_term()
        If dmx IsNot Nothing Then
            Try
                dmx.Term()
            Catch ex As Exception
                logit(String.Format("Error during DMX teardown: {0}", ex.Message), lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
            Finally
                ' Clearing the field in Finally guarantees DmxIsActive turns False even when Term
                ' throws.
                dmx = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reports only whether a client object exists, not whether its connection is healthy.
    ''' </summary>
    Public ReadOnly Property DmxIsActive As Boolean
        Get
            Return dmx IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Does nothing when either the client or the button is missing; the client decides how to
    ''' apply toggle to the button state.
    ''' </summary>
    Public Sub dmx_SetVerbose(btn As Button, Optional toggle As Boolean = False)
        If dmx IsNot Nothing AndAlso btn IsNot Nothing Then
            dmx.SetVerboseButtonState(btn, toggle)
        End If
    End Sub

    ''' <summary>
    ''' The caller's stack receives either the client's own status chain or a single titled
    ''' placeholder line, so a report always has an entry for DMX.
    ''' </summary>
    Public Sub dmx_AppendStatus(targetStack As lorvitroMessages)
        If targetStack IsNot Nothing Then
            If dmx IsNot Nothing Then
                targetStack.Chain(dmx.Status, "dmx_AppendStatus")
                Return
            End If
            targetStack.StoreTitled("dmx", "not active / not licensed", "dmx_AppendStatus")
        End If
    End Sub

    ''' <summary>
    ''' Builds a boxed status report, requests a fresh status from the client, then logs the report.
    ''' The report holds the status known at call time; any reply to the request arrives later
    ''' through the client's events.
    ''' </summary>
    Public Sub dmx_Status()
        Dim statusStack As New lorvitroMessages(Me.Name, lorvitroMessages.lorvitroMessage.eMessageType.status)
        statusStack.StoreBox("DMX Client Status", "dmx_Status")
        dmx_AppendStatus(statusStack)
        dmx_Request_Command_Status()
        logit(statusStack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Public Sub dmx_Request_Command_Status()
        If dmx IsNot Nothing Then
            dmx.Request_Command_Status(False)
        End If
    End Sub

    Public Sub dmx_Request_Command_Reposition()
        If dmx IsNot Nothing Then
            dmx.Request_Command_Reposition(False)
        End If
    End Sub

    Public Sub dmx_Request_Command_ControlMode()
        If dmx IsNot Nothing Then
            dmx.Request_Command_ControlMode(False)
        End If
    End Sub

    Public Sub dmx_Request_Command_Ready()
        If dmx IsNot Nothing Then
            dmx.Request_Command_Ready(False)
        End If
    End Sub

    Public Sub dmx_Request_Command_AppOff()
        If dmx IsNot Nothing Then
            dmx.Request_Command_AppOff(False)
        End If
    End Sub

    ''' <summary>
    ''' Cues are requested only when the show contains at least one DMXCue or DMXSDCue, so shows
    ''' without DMX cues send nothing to the client.
    ''' </summary>
    Public Sub dmx_Request_DeviceCues(showcues As ShowCues)
        If dmx IsNot Nothing AndAlso showcues IsNot Nothing Then
            If showcues.DevicecueExists(Of DMXCue)() OrElse showcues.DevicecueExists(Of DMXSDCue)() Then
                dmx.Request_DeviceCues(showcues, False)
            End If
        End If
    End Sub

#End Region

#Region "Helios Client"

    ''' <summary>
    ''' Unlike DMX, the second gate is the show configuration, not device support. When showconfig
    ''' is Nothing the config check is skipped and the client is still created.
    ''' </summary>
    Public Sub helios_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)
        If Not clsMusicShow.Product.Current.FeatureSupported(clsMusicShow.Product.eFeature.Helios) Then
            helios = Nothing
            logit("Helios feature not licensed", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            InitializeMessage("helios (not licensed)", 15, True)
            Return
        End If
        ' Refuses only when a config exists and explicitly has HeliosSupport off.
        If showconfig IsNot Nothing AndAlso Not showconfig.HeliosSupport Then
            helios = Nothing
            logit("Helios not enabled in show config, Helios client not initialized", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            InitializeMessage("helios (disabled in config)", 15, True)
            Return
        End If
        ' Registered under "helios" in servers, replacing any previous entry with that key.
        helios = New lorvitroClient_Helios(Me, clientname, diagmode, False)
        servers("helios") = helios
        InitializeMessage("helios initialized", 15, True)
    End Sub

    Private Sub helios_messages_handler(stack As lorvitroMessages) Handles helios.Messages
        logit(stack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Private Sub helios_message_response(rsmessage As lorvitroComm.rsMessage, senderName As String) Handles helios.comm_message_response
        logit("message " & rsmessage.Message, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
    End Sub

    ''' <summary>
    ''' Same teardown pattern as dmx_term: errors are logged, and the field is always cleared in
    ''' Finally.
    ''' </summary>
    Private Sub helios_term()
        If helios IsNot Nothing Then
            Try
                helios.Term()
            Catch ex As Exception
                logit(String.Format("Error during Helios teardown: {0}", ex.Message), lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
            Finally
                helios = Nothing
            End Try
        End If
    End Sub

    Public ReadOnly Property HeliosIsActive As Boolean
        Get
            Return helios IsNot Nothing
        End Get
    End Property

    Public Sub helios_SetVerbose(btn As Button, Optional toggle As Boolean = False)
        If helios IsNot Nothing AndAlso btn IsNot Nothing Then
            helios.SetVerboseButtonState(btn, toggle)
        End If
    End Sub

    ''' <summary>
    ''' Writes either the Helios client's status chain or a placeholder line into the caller's
    ''' stack, mirroring dmx_AppendStatus.
    ''' </summary>
    Public Sub helios_AppendStatus(targetStack As lorvitroMessages)
        If targetStack IsNot Nothing Then
            If helios IsNot Nothing Then
                targetStack.Chain(helios.Status, "helios_AppendStatus")
                Return
            End If
            targetStack.StoreTitled("helios", "not active / not licensed", "helios_AppendStatus")
        End If
    End Sub

    ''' <summary>
    ''' Order matches the other status methods: box title, then appended status, then a status
    ''' request, then the log write.
    ''' </summary>
    Public Sub helios_Status()
        Dim statusStack As New lorvitroMessages(Me.Name, lorvitroMessages.lorvitroMessage.eMessageType.status)
        statusStack.StoreBox("Helios Client Status", "helios_Status")
        helios_AppendStatus(statusStack)
        helios_Request_Command_Status()
        logit(statusStack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Public Sub helios_Request_Command_Status()
        If helios IsNot Nothing Then
            helios.Request_Command_Status(False)
        End If
    End Sub

    Public Sub helios_Request_Command_Reposition()
        If helios IsNot Nothing Then
            helios.Request_Command_Reposition(False)
        End If
    End Sub

    Public Sub helios_Request_Command_ControlMode()
        If helios IsNot Nothing Then
            helios.Request_Command_ControlMode(False)
        End If
    End Sub

    Public Sub helios_Request_Command_Ready()
        If helios IsNot Nothing Then
            helios.Request_Command_Ready(False)
        End If
    End Sub

    ''' <summary>
    ''' Short-circuit evaluation means DevicecueExists is only called when both the client and
    ''' showcues are present; only HeliosCue entries trigger the request.
    ''' </summary>
    Public Sub helios_Request_DeviceCues(showcues As ShowCues)
        If helios IsNot Nothing AndAlso showcues IsNot Nothing AndAlso showcues.DevicecueExists(Of HeliosCue)() Then
            helios.Request_DeviceCues(showcues, False)
        End If
    End Sub

#End Region

#Region "Log Client"

    ''' <summary>
    ''' This is the only init that is Private, and it takes an extra realtimelogging flag that is
    ''' passed to the log client.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal, Optional realtimelogging As Boolean = False)
        InitializeMessage("Establishing logging", -1, False)
        ' The global exception hooks are registered before the logger exists. An exception raised
        ' in that window still exits the process, but nothing is written.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        ' From this point the logit overloads start forwarding; before it, every logit call is
        ' silently dropped.
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        servers("logger") = logger
        ' Startup events are flushed only after logger is assigned and registered, so the flush
        ' goes through a fully set-up client.
        logger.FlushStartupEvents()
    End Sub

    Private Sub logger_Term()
        ' Logged before Term so the shutdown message still goes through the live logger.
        logit("terminating logger", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If
        Catch ex As Exception
        Finally
            ' Any exception from Term is discarded, and the field is cleared regardless, so
            ' LoggerIsActive reads False afterwards.
            logger = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Every logit overload returns without effect while logger is Nothing. The Boolean responsereq
    ''' is converted to its string form before it is passed on.
    ''' </summary>
    Public Sub logit(message As lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, CStr(responsereq))
        End If
    End Sub

    Public Sub logit(message As String, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, severity, CStr(responsereq))
        End If
    End Sub

    ''' <summary>
    ''' A Nothing stack is ignored, and "logit" is passed as the caller tag for every stack logged
    ''' this way.
    ''' </summary>
    Public Sub logit(stack As lorvitroMessages, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If stack IsNot Nothing AndAlso logger IsNot Nothing Then
            logger.Logit(stack, severity, "logit")
        End If
    End Sub

    Public ReadOnly Property LoggerIsActive As Boolean
        Get
            Return logger IsNot Nothing
        End Get
    End Property

    Public Sub logger_SetVerbose(btn As Button, Optional toggle As Boolean = False)
        If logger IsNot Nothing AndAlso btn IsNot Nothing Then
            logger.SetVerboseButtonState(btn, toggle)
        End If
    End Sub

    ''' <summary>
    ''' Uses the placeholder text "not active" without the licensing wording, since no license check
    ''' guards the logger.
    ''' </summary>
    Public Sub logger_AppendStatus(targetStack As lorvitroMessages)
        If targetStack IsNot Nothing Then
            If logger IsNot Nothing Then
                targetStack.Chain(logger.Status, "logger_AppendStatus")
                Return
            End If
            targetStack.StoreTitled("logger", "not active", "logger_AppendStatus")
        End If
    End Sub

    Public Sub logger_Status()
        Dim statusStack As New lorvitroMessages(Me.Name, lorvitroMessages.lorvitroMessage.eMessageType.status)
        statusStack.StoreBox("Log Client Status", "logger_Status")
        logger_AppendStatus(statusStack)
        logger_Request_Command_Status()
        logit(statusStack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Public Sub logger_Request_Command_Status()
        If logger IsNot Nothing Then
            logger.Request_Command_Status(False)
        End If
    End Sub

    Public Sub logger_Request_Command_Reposition()
        If logger IsNot Nothing Then
            logger.Request_Command_Reposition(False)
        End If
    End Sub

    Public Sub logger_Request_Command_ControlMode()
        If logger IsNot Nothing Then
            logger.Request_Command_ControlMode(False)
        End If
    End Sub

    Public Sub logger_Request_Command_Ready()
        If logger IsNot Nothing Then
            logger.Request_Command_Ready(False)
        End If
    End Sub

    ''' <summary>
    ''' Receives exceptions that Windows Forms routes from the UI thread and sends them to the
    ''' common fatal path.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(sender As Object, e As System.Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(sender As Object, e As System.UnhandledExceptionEventArgs)
        ' ExceptionObject is typed Object and can be a non-Exception value; such values are
        ' wrapped so Process_Global_Exception always gets an Exception.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Writes two error entries (message, then stack trace), forces a save, and then ends the
    ''' process with exit code 1. Exit happens even when no logger exists, in which case nothing is
    ''' recorded.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim errorMessage As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        If logger IsNot Nothing Then
            logger.Logit(errorMessage, lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Logit(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            ' Saved explicitly because Environment.Exit on the next line ends the process without
            ' returning here.
            logger.Save_Messages()
        End If
        Environment.Exit(1)
    End Sub

#End Region

#Region "Sheet Client"

    ''' <summary>
    ''' Sheet status report built in the same order as the other clients: box, appended status,
    ''' status request, log.
    ''' </summary>
    Public Sub sheet_Status()
        Dim statusStack As New lorvitroMessages(Me.Name, lorvitroMessages.lorvitroMessage.eMessageType.status)
        statusStack.StoreBox("Sheet Client Status", "sheet_Status")
        sheet_AppendStatus(statusStack)
        sheet_Request_Command_Status()
        logit(statusStack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    ''' <summary>
    ''' Loads the song's sheet when it has one, and otherwise resets the sheet client. Either way a
    ''' tag is appended to infoText, for example "" becomes "sheet(y)" and "audio" becomes "audio
    ''' sheet(y)". When the client or song is Nothing, infoText is left unchanged.
    ''' </summary>
    Public Sub sheet_Song_Load(song As Song, ByRef infoText As String)
        If sheet IsNot Nothing AndAlso song IsNot Nothing Then
            If Not String.IsNullOrEmpty(song.Sheet) Then
                infoText = infoText & If(String.IsNullOrEmpty(infoText), "sheet(y)", " sheet(y)")
                sheet.Request_Sheet(song, lorvitroComm_Sheet.eSheetAction.a_Load)
                Return
            End If
            infoText = infoText & If(String.IsNullOrEmpty(infoText), "sheet(n)", " sheet(n)")
            ' Reset is sent so the client does not keep showing the previous song's sheet when the
            ' new song has none.
            sheet.Request_Sheet(lorvitroComm_Sheet.eSheetAction.a_Reset)
        End If
    End Sub

    ''' <summary>
    ''' Play is requested only for songs whose Sheet is non-empty; songs without a sheet send
    ''' nothing.
    ''' </summary>
    Public Sub sheet_Song_Play(song As Song)
        If sheet IsNot Nothing AndAlso song IsNot Nothing AndAlso Not String.IsNullOrEmpty(song.Sheet) Then
            sheet.Request_Sheet(song, lorvitroComm_Sheet.eSheetAction.a_Play)
        End If
    End Sub

    ''' <summary>
    ''' Stop carries no song, so it is sent whenever the client exists.
    ''' </summary>
    Public Sub sheet_Song_Stop()
        If sheet IsNot Nothing Then
            sheet.Request_Sheet(lorvitroComm_Sheet.eSheetAction.a_Stop)
        End If
    End Sub

    ''' <summary>
    ''' Sheet has only the license gate; there is no device or config check, so a licensed build
    ''' always creates the client.
    ''' </summary>
    Friend Sub sheet_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)
        If clsMusicShow.Product.Current.FeatureSupported(clsMusicShow.Product.eFeature.Sheet) Then
            sheet = New lorvitroClient_Sheet(Me, clientname, diagmode, False)
            servers("sheet") = sheet
            InitializeMessage("sheet initialized", 2, True)
            Return
        End If
        sheet = Nothing
        logit("Sheet feature not licensed", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        InitializeMessage("sheet (not licensed)", 2, True)
    End Sub

    Private Sub sheet_messages_handler(stack As lorvitroMessages) Handles sheet.Messages
        logit(stack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Private Sub sheet_message_response(rsmessage As lorvitroComm.rsMessage, senderName As String) Handles sheet.comm_message_response
        logit("message " & rsmessage.Message, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
    End Sub

    ''' <summary>
    ''' Teardown errors are logged rather than rethrown, and sheet is always set to Nothing.
    ''' </summary>
    Private Sub sheet_Term()
        If sheet IsNot Nothing Then
            Try
                sheet.Term()
            Catch ex As Exception
                logit(String.Format("Error during Sheet teardown: {0}", ex.Message), lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
            Finally
                sheet = Nothing
            End Try
        End If
    End Sub

    Public ReadOnly Property SheetIsActive As Boolean
        Get
            Return sheet IsNot Nothing
        End Get
    End Property

    Public Sub sheet_SetVerbose(btn As Button, Optional toggle As Boolean = False)
        If sheet IsNot Nothing AndAlso btn IsNot Nothing Then
            sheet.SetVerboseButtonState(btn, toggle)
        End If
    End Sub

    Public Sub sheet_AppendStatus(targetStack As lorvitroMessages)
        If targetStack IsNot Nothing Then
            If sheet IsNot Nothing Then
                targetStack.Chain(sheet.Status, "sheet_AppendStatus")
                Return
            End If
            targetStack.StoreTitled("sheet", "not active / not licensed", "sheet_AppendStatus")
        End If
    End Sub

    Public Sub sheet_Request_Command_Status()
        If sheet IsNot Nothing Then
            sheet.Request_Command_Status(False)
        End If
    End Sub

    Public Sub sheet_Request_Command_Reposition()
        If sheet IsNot Nothing Then
            sheet.Request_Command_Reposition(False)
        End If
    End Sub

    Public Sub sheet_Request_Command_ControlMode()
        If sheet IsNot Nothing Then
            sheet.Request_Command_ControlMode(False)
        End If
    End Sub

    Public Sub sheet_Request_Command_Ready()
        If sheet IsNot Nothing Then
            sheet.Request_Command_Ready(False)
        End If
    End Sub

    ''' <summary>
    ''' Overload for actions that need no song, such as reset or stop, forwarded only while the
    ''' client exists.
    ''' </summary>
    Public Sub sheet_Request_Sheet(action As lorvitroComm_Sheet.eSheetAction)
        If sheet IsNot Nothing Then
            sheet.Request_Sheet(action)
        End If
    End Sub

    ''' <summary>
    ''' Forwards song and action as given; unlike sheet_Song_Play, it does not check song or
    ''' song.Sheet first.
    ''' </summary>
    Public Sub sheet_Request_Sheet(song As Song, action As lorvitroComm_Sheet.eSheetAction)
        If sheet IsNot Nothing Then
            sheet.Request_Sheet(song, action)
        End If
    End Sub

#End Region

#Region "Switch Client"

    ''' <summary>
    ''' The license gate runs first and device support second, mirroring dmx_init, but the client
    ''' name is rewritten before construction.
    ''' </summary>
    Public Sub switch_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)
        If Not clsMusicShow.Product.Current.FeatureSupported(clsMusicShow.Product.eFeature.Switch) Then
            switch = Nothing
            logit("Switch feature not licensed", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            InitializeMessage("switch (not licensed)", 5, True)
            Return
        End If
        If ShowRepository.Current.SupportSwitch() Then
            ' The client name is always prefixed with the assembly name. With assembly name A, an
            ' empty clientname gives "A" and clientname "B" gives "A_B".
            If String.IsNullOrEmpty(clientname) Then
                clientname = My.Application.Info.AssemblyName
            Else
                clientname = My.Application.Info.AssemblyName & "_" & clientname
            End If
            switch = New lorvitroClient_Switch(Me, clientname, diagmode, False)
            servers("switch") = switch
            InitializeMessage("switch initialized", 5, True)
            Return
        End If
        ' Reached only when licensed but no switch-capable devices are present.
        switch = Nothing
        logit("Switch not supported by devices, Switch client not initialized", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        InitializeMessage("switch (no devices)", 5, True)
    End Sub

    Private Sub switch_messages_handler(stack As lorvitroMessages) Handles switch.Messages
        logit(stack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Private Sub switch_message_response(rsmessage As lorvitroComm.rsMessage, senderName As String) Handles switch.comm_message_response
        logit("message " & rsmessage.Message, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
    End Sub

    ''' <summary>
    ''' Same teardown pattern: log any Term failure and always clear switch.
    ''' </summary>
    Private Sub switch_Term()
        If switch IsNot Nothing Then
            Try
                switch.Term()
            Catch ex As Exception
                logit(String.Format("Error during Switch teardown: {0}", ex.Message), lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
            Finally
                switch = Nothing
            End Try
        End If
    End Sub

    Public ReadOnly Property SwitchIsActive As Boolean
        Get
            Return switch IsNot Nothing
        End Get
    End Property

    Public Sub switch_SetVerbose(btn As Button, Optional toggle As Boolean = False)
        If switch IsNot Nothing AndAlso btn IsNot Nothing Then
            switch.SetVerboseButtonState(btn, toggle)
        End If
    End Sub

    ''' <summary>
    ''' Appends the switch client's status chain, or a placeholder line when it is not active.
    ''' </summary>
    Public Sub switch_AppendStatus(targetStack As lorvitroMessages)
        If targetStack IsNot Nothing Then
            If switch IsNot Nothing Then
                targetStack.Chain(switch.Status, "switch_AppendStatus")
                Return
            End If
            targetStack.StoreTitled("switch", "not active / not licensed", "switch_AppendStatus")
        End If
    End Sub

    Public Sub switch_Status()
        Dim statusStack As New lorvitroMessages(Me.Name, lorvitroMessages.lorvitroMessage.eMessageType.status)
        statusStack.StoreBox("Switch Client Status", "switch_Status")
        switch_AppendStatus(statusStack)
        switch_Request_Command_Status()
        logit(statusStack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Public Sub switch_Request_Command_Status()
        If switch IsNot Nothing Then
            switch.Request_Command_Status(False)
        End If
    End Sub

    Public Sub switch_Request_Command_Reposition()
        If switch IsNot Nothing Then
            switch.Request_Command_Reposition(False)
        End If
    End Sub

    Public Sub switch_Request_Command_ControlMode()
        If switch IsNot Nothing Then
            switch.Request_Command_ControlMode(False)
        End If
    End Sub

    Public Sub switch_Request_Command_Ready()
        If switch IsNot Nothing Then
            switch.Request_Command_Ready(False)
        End If
    End Sub

    Public Sub switch_Request_DeviceCues(showcues As ShowCues)
        If switch IsNot Nothing AndAlso showcues IsNot Nothing Then
            ' Only USBRelay4Cue or USBRelay8Cue entries cause a cue request; other cue types are
            ' ignored by this client.
            If showcues.DevicecueExists(Of USBRelay4Cue)() OrElse showcues.DevicecueExists(Of USBRelay8Cue)() Then
                switch.Request_DeviceCues(showcues, False)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Toggles the stress tester between running and stopped. The button text and color always
    ''' track the state it was switched to.
    ''' </summary>
    Private Sub btntest_Click(sender As Object, e As EventArgs) Handles btntest.Click

        ' Outside dev mode the click does nothing at all, including no change to the button.
        If clsMusicShow.Product.IsDevMode Then
            If StressTester.IsRunning Then
                StressTester.Stop()
                btntest.Text = "Stress Test (OFF)"
                btntest.BackColor = SystemColors.Control
            Else
                ' The 4 is passed straight to the tester, and the label is updated only after
                ' Start returns.
                StressTester.Start(4)
                btntest.Text = "Stress Test (RUNNING)"
                btntest.BackColor = Color.LightGreen
            End If
        End If
    End Sub

#Region "Elapsed Timer"

    ''' <summary>
    ''' Reset to zero on Start_Elapsed and on a resetToZero stop; it is not otherwise updated in
    ''' this region.
    ''' </summary>
    Private _lastSyncElapsed As Decimal = 0
    ''' <summary>
    ''' Position in seconds at the moment the stopwatch was last restarted. The current position is
    ''' always this anchor plus the stopwatch's elapsed time.
    ''' </summary>
    Private _elapsedAnchor As Decimal = 0
    ''' <summary>
    ''' ReadOnly because only this one instance is restarted or reset; it is never replaced.
    ''' </summary>
    Private ReadOnly _elapsedWatch As New Stopwatch()

    ' Stop current elapsed timer
    Private Sub Stop_Elapsed(Optional resetToZero As Boolean = False)
        ' With resetToZero False and the timer already disabled, _elapsedcurrent keeps its value,
        ' so a second pause does not change the position.
        If resetToZero Then
            ' Complete reset - back to zero (used at song Play)
            _elapsedcurrent = 0
            _lastSyncElapsed = 0
        ElseIf Timer_Elapsed.Enabled Then
            ' Capture current position before stopping (used at Pause)
            _elapsedcurrent = _elapsedAnchor + CDec(_elapsedWatch.Elapsed.TotalSeconds)
        End If
        ' Anchors at the captured position with the watch reset and the timer off. For example,
        ' anchor 12.5 with 3.2 seconds on the watch pauses at 15.7.
        AnchorElapsedTimer(False)
    End Sub

    ' Resume current elapsed timer from current position (used at Resume)
    Private Sub Resume_Elapsed()
        ' Re-anchors at the paused position and restarts the watch. Resuming at 15.7 then reads
        ' 15.7 plus new watch time, so no time is lost or counted twice.
        AnchorElapsedTimer(True)
    End Sub

    ' Start a new elapsed timer
    Private Sub Start_Elapsed(targetSeconds As Decimal)
        ' A new song always starts from zero with the given target length.
        _elapsedcurrent = 0
        _elapsedtarget = targetSeconds
        _lastSyncElapsed = 0 ' Reset sync timing
        Dim currentDisplay As String = ""
        Dim targetDisplay As String = ""
        ' ShowTime fills the two display strings, and the label shows them as "current/target"
        ' before the timer starts.
        clsMusicShow.ShowTime(_elapsedcurrent, currentDisplay)
        clsMusicShow.ShowTime(_elapsedtarget, targetDisplay)
        LabelElapsed.Text = currentDisplay & "/" & targetDisplay
        AnchorElapsedTimer(True)
    End Sub
    ''' <summary>
    ''' Single place that keeps anchor, stopwatch and timer consistent. The anchor is taken first,
    ''' so the watch always measures time since that anchor.
    ''' </summary>
    Private Sub AnchorElapsedTimer(running As Boolean)
        _elapsedAnchor = _elapsedcurrent
        If running Then
            ' Restart zeroes and starts the watch in one call, so an earlier run does not leak
            ' into the new anchor.
            _elapsedWatch.Restart()
            Timer_Elapsed.Enabled = True
        Else
            ' Reset both stops and zeroes the watch, so a later read while stopped gives just the
            ' anchor.
            _elapsedWatch.Reset()
            Timer_Elapsed.Enabled = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' InitializeComponent must run before any control or handler in this file touches the form's
    ''' controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Direct call to dmx command for client applications to enable light levels to be set for like cleanup at end or shutdown for show</summary>
    Private Sub btndmxOff_Click(sender As Object, e As EventArgs) Handles btndmxoff.Click
        ' Does nothing when the DMX client is not active.
        dmx_Request_Command_AppOff()
    End Sub

    Private Sub btnsceneload_Click(sender As Object, e As EventArgs) Handles btnsceneload.Click
        ' A Nothing result leaves the current scene, index and active mode unchanged.
        _scene = ShowRepository.Current.PromptScene(Me)
        If _scene IsNot Nothing Then
            lblscenefile.Text = "file:" & _lorvitroData.filepart(_scene.XMLFile, True)
            ' A single scene's cues are its entry at 0 (its start), the one Scene_Manage sends.
            _sceneindex = 0
            ' Entry(0) is the scene's start entry, stored so Scene_Manage can send it.
            _ScenesEntry = _scene.Scenes.Entry(_sceneindex)
            _active = eActive.eScene
            Scene_Manage()
        End If
    End Sub

    ''' <summary>
    ''' Passes Nothing to the prompt, unlike the single-scene prompt, which is given this form.
    ''' </summary>
    Private Sub btnScenesLoad_Click(sender As Object, e As EventArgs) Handles btnscenesload.Click
        Dim picked As SceneList = ShowRepository.Current.PromptSceneList(Nothing)
        If picked IsNot Nothing Then
            _SceneList = picked
            _active = eActive.eScenes
            sceneslabel.Text = "file:" & _SceneList.XMLFile
            UcSceneList1.LoadSceneList(_SceneList.Scenes)
            ' Scene lists start at index 1, unlike a single scene, which uses entry 0.
            _sceneindex = 1
            SceneList_Manage()
        End If
    End Sub

    ''' <summary>
    ''' Steps the index by one with no range check here; SceneList_Manage acts on whatever value
    ''' results.
    ''' </summary>
    Private Sub btnScenesNext_Click(sender As Object, e As EventArgs) Handles btnscenesnext.Click
        _sceneindex += 1
        SceneList_Manage()
    End Sub
    ''' <summary>
    ''' Steps back by one with no lower bound in this handler, then lets SceneList_Manage act on the
    ''' new index.
    ''' </summary>
    Private Sub btnScenesPrev_Click(sender As Object, e As EventArgs) Handles btnscenesprev.Click
        _sceneindex -= 1
        SceneList_Manage()
    End Sub

    Private Sub btnsetload_Click(sender As Object, e As EventArgs) Handles btnsetload.Click
        'MUST call FileDialog in the main GUI-thread
        Dim picked As SetList = ShowRepository.Current.PromptSetList(Nothing)
        ' A cancelled or empty pick leaves the current set list and its index untouched.
        If picked IsNot Nothing Then
            _SetList = picked
            _active = eActive.eSet
            songslabel.Text = _SetList.XMLFile
            UcSet1.LoadSet(_SetList)
            ' Set list positions start at 1, so a newly loaded set begins at its first song.
            _setindex = 1
            SetList_Manage(eListDelayType.dtPlay)
        End If
    End Sub

    Private Sub btnsetnext_Click(sender As Object, e As EventArgs) Handles btnsetnext.Click
        ' Advances only while the index is below the entry count, so it stops at the last song.
        ' With 5 entries, index 4 moves to 5, and index 5 stays put.
        If _SetList IsNot Nothing AndAlso _setindex < _SetList.SetListEntries.Count Then
            _setindex += 1
            logit("btnsetnext songindex:" & _setindex.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            SetList_Manage(eListDelayType.dtPlay)
        End If
    End Sub

End Class
