' Wraps a lorvitroIPC channel for applications: it turns incoming request and response packets
' into typed objects and raises them as events, and offers helpers that build and send requests
' and responses. Diagnostic messages all pass through Raise_Messages. It buffers them until an
' Initialize overload or ProcessBufferedMessages marks the object ready, then filters each one by
' the current eDiagMode and sends it to the realtime log file or to the Messages event, following
' the DiagRoute that Initialize chose. The nested rq and rs classes are the XML payloads carried
' in packets, and XmlElement attributes fix their element order. A subclass is constructed, one
' Initialize overload is called, then requests and responses flow, and Close saves collected
' messages when diagnostics or file writing are on.
Imports System.ComponentModel
Imports System.Xml.Serialization
Public MustInherit Class lorvitroComm  'this class contains the client side comm methods and variables provided to applications using it
    Inherits lorvitroBase

#Region "events"
    '****************************************************************************************************************************
    Public Delegate Sub MessagesEventHandler(ByVal stack As lorvitroMessages)
    ''' <summary>
    ''' Raised once per routed batch by Raise_Messages, carrying only the messages whose target
    ''' resolved to mtToEvent; a batch where none did raises nothing.
    ''' </summary>
    Public Event Messages As MessagesEventHandler
    Public Delegate Sub NoClientsEventHandler()
    ''' <summary>
    ''' Raised by ipc_No_Clients after the IPC reports no clients and this object has released its
    ''' IPC instance.
    ''' </summary>
    Public Event NoClients As NoClientsEventHandler
    'this class contains the client side comm methods and variables provided to applications using
    Public Delegate Sub comm_command_requestEventHandler(ByVal cmd As rqCommand, ByVal senderName As String)
    ''' <summary>
    ''' Request events are raised by ipc_Request, each only after the packet payload deserialized
    ''' successfully; senderName is the name of the packet's source partner.
    ''' </summary>
    Public Event comm_command_request As comm_command_requestEventHandler
    Public Delegate Sub comm_command_responseEventHandler(ByVal cmd As rsCommand, ByVal senderName As String)
    Public Event comm_command_response As comm_command_responseEventHandler
    Public Delegate Sub comm_devicecues_requestEventHandler(ByVal cues As rqDeviceCues, ByVal senderName As String)
    Public Event comm_devicecues_request As comm_devicecues_requestEventHandler

    ''' <summary>
    ''' Response events are raised by ipc_Response under the same success rule; a response with an
    ''' empty payload raises none of them.
    ''' </summary>
    Public Delegate Sub comm_media_responseEventHandler(ByVal media As rsMedia, ByVal senderName As String)
    Public Event comm_media_response As comm_media_responseEventHandler
    Public Delegate Sub comm_message_responseEventHandler(ByVal msg As rsMessage, ByVal senderName As String)
    Public Event comm_message_response As comm_message_responseEventHandler
    Public Delegate Sub comm_partnerstate_responseEventHandler(ByVal state As rsPartnerState, ByVal senderName As String)
    Public Event comm_partnerstate_response As comm_partnerstate_responseEventHandler
    Public Delegate Sub comm_scene_requestEventHandler(ByVal scene As rqScene, ByVal senderName As String)
    Public Event comm_scene_request As comm_scene_requestEventHandler
    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses below attach to whichever instance the field
    ''' holds, and assigning Nothing detaches them all.
    ''' </summary>
    Private WithEvents _djslipc As lorvitroIPC
#End Region
    ''' <summary>
    ''' Source name for the stacks built in Raise_Message and the base of log file names; the client
    ''' Initialize replaces it with client and server names joined by an underscore, the server
    ''' Initialize with the server name.
    ''' </summary>
    Private msgapp As String = "lorvitroComm"
    ''' <summary>
    ''' Command-line diagnostic settings read from the IPC; only the server Initialize overload
    ''' fills them, so a client keeps dmNormal and False here.
    ''' </summary>
    Private _cachedCommandLineDiagMode As eDiagMode = eDiagMode.dmNormal
    Private _cachedCommandLineOutputFileWriting As Boolean = False

#Region "members"
    ''' <summary>
    ''' Current diagnostic level; compared with &gt; and &gt;= elsewhere, which works because
    ''' eDiagMode values grow with detail.
    ''' </summary>
    Private _diagmode As eDiagMode
    ''' <summary>
    ''' While False, Raise_Messages only buffers; read and set under the _pendingStack lock by
    ''' Raise_Messages and ProcessBufferedMessages.
    ''' </summary>
    Private _diagModeInitialized As Boolean = False
    ''' <summary>
    ''' Stacks raised before initialization, kept in arrival order; the list object also serves as
    ''' the lock guarding the initialized flag.
    ''' </summary>
    Private _pendingStack As New List(Of lorvitroMessages)
    ''' <summary>
    ''' Decides, per message, whether it is kept and where it goes; replaced by each Initialize
    ''' overload.
    ''' </summary>
    Private _diagroute As DiagRoute
    Private _hasError As Boolean = False
    Private _outputfilewriting As Boolean = False
    ''' <summary>
    ''' These four fields are guarded by _raiseLock: the busy flag and owning thread detect a
    ''' routing pass under way, and the queue holds stacks from other threads until that pass ends.
    ''' </summary>
    Private _isRaisingMessage As Boolean = False
    Private ReadOnly _raiseLock As New Object
    Private _raiseQueue As New Queue(Of lorvitroMessages)
    Private _raisingThread As Threading.Thread
#End Region
    ''' <summary>
    ''' Selects the routing preset a DiagRoute is built with.
    ''' </summary>
    Public Enum eDiagType
        dtLogClient = 0
        dtClient = 1
        dtServer = 2
    End Enum
    ''' <summary>
    ''' Values double at each level, so a larger value means more detail: dmTrace (16) &gt;
    ''' dmVerbose (8) &gt; dmNormal (4).
    ''' </summary>
    Public Enum eDiagMode
        dmNormal = 4
        dmVerbose = 8
        dmTrace = 16
    End Enum
#Region "constructors"
    ''' <summary>
    ''' Only stores the settings and creates the helpers; no output file is opened and nothing is
    ''' routed until an Initialize overload or ProcessBufferedMessages runs, and the IPC object is
    ''' connected only by Initialize.
    ''' </summary>
    Public Sub New(ByVal diagmode As eDiagMode, ByVal realtimelogging As Boolean)
        _diagmode = diagmode
        _outputfilewriting = realtimelogging
        _diagModeInitialized = False
        _isRaisingMessage = False
        ' The parameterless DiagRoute sends every kind of message to file; it governs only stacks
        ' flushed before an Initialize overload replaces it, and a file-bound message is kept only
        ' when _realtimefile exists.
        _diagroute = New DiagRoute
        _djslipc = New lorvitroIPC
    End Sub
#End Region

    '****************************************************************************************************************************
    Public Sub FlushStartupEvents()
        ProcessBufferedMessages()
    End Sub
    ''' <summary>
    ''' Marks the object ready and routes every buffered stack in the order it was raised. The copy
    ''' is taken and the list cleared under the lock while routing runs outside it, so a stack
    ''' raised during the flush routes at once instead of being buffered; a second call finds an
    ''' empty list.
    ''' </summary>
    Public Sub ProcessBufferedMessages()
        ' Enable direct logging for future Raise_Messages calls
        Dim pendingMessages As List(Of lorvitroMessages)
        SyncLock _pendingStack
            _diagModeInitialized = True
            pendingMessages = New List(Of lorvitroMessages)(_pendingStack)
            _pendingStack.Clear()
        End SyncLock

        ' Each stack takes the normal Raise_Messages path, so the queueing and same-thread rules
        ' apply during the flush as well.
        For Each msgStack In pendingMessages
            Raise_Messages(msgStack)
        Next
    End Sub
    ''' <summary>
    ''' Wraps one message in a fresh status stack sourced from msgapp and routes it, so a single
    ''' message gets the same filtering and targeting as a whole stack.
    ''' </summary>
    Public Sub Raise_Message(ByVal message As lorvitroMessages.lorvitroMessage)
        Dim m As lorvitroMessages = StatusMessages(msgapp)
        m.Chain(message, "Raise_Message")
        Raise_Messages(m)
    End Sub
    ''' <summary>
    ''' Routes a stack in three phases: buffer while uninitialized, claim the routing pass under
    ''' _raiseLock, then filter and target each message. After the pass it takes one stack off the
    ''' queue and routes it by calling itself, and that call takes the next, so the queue drains one
    ''' stack per nesting level.
    ''' </summary>
    Public Sub Raise_Messages(ByVal stack As lorvitroMessages)
        SyncLock _pendingStack
            ' The flag is tested under the same lock ProcessBufferedMessages uses to copy the
            ' buffer, so a stack is either buffered before that copy or routed directly, never
            ' both.
            If Not _diagModeInitialized Then
                _pendingStack.Add(stack)
                Return
            End If
        End SyncLock

        ' A call made on the thread that is still routing returns at once, and its stack is
        ' neither routed nor queued. For example, a Messages handler that raises a message lands
        ' here. This keeps such a handler from recursing back into routing. A call from another
        ' thread meanwhile is queued and routed once the current routing ends.
        SyncLock _raiseLock
            If _isRaisingMessage Then
                If _raisingThread Is Threading.Thread.CurrentThread Then Return
                _raiseQueue.Enqueue(stack)
                Return
            End If
            _isRaisingMessage = True
            _raisingThread = Threading.Thread.CurrentThread
        End SyncLock
        Try
            ' Collects only the messages bound for the Messages event; file-bound ones are
            ' appended to _realtimefile instead.
            Dim outmessages As lorvitroMessages = VerboseMessages("Raise_Messages")
            For Each message In stack
                ' The decision is written onto the message itself, so afterwards
                ' message.Route.Target records it; a message the current DiagMode filters out
                ' becomes mtDelete and goes nowhere. For example, a Verbose-type info message is
                ' dropped at dmNormal, while at dmVerbose under a client route it goes to the
                ' event.
                If _diagroute.RouteMode(DiagMode, message) Then
                    message.Route.Target = _diagroute.RouteTarget(message)
                Else
                    message.Route.Target = lorvitroMessages.lorvitroMessage.eMessageTarget.mtDelete
                End If
                Select Case message.Route.Target
                    Case lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
                        ' Null-conditional: a file-bound message is appended only after
                        ' SetOutputFile has created _realtimefile; otherwise nothing is done with
                        ' it.
                        _realtimefile?.Chain(message, "Raise_Messages")
                    Case lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                        outmessages.Chain(message, "Raise_Messages")
                End Select
            Next
            ' Skipping the event for an empty batch means handlers never receive an empty stack.
            If outmessages.Count > 0 Then
                RaiseEvent Messages(outmessages)
            End If
        Finally
            ' Released in Finally so an exception from routing or from a Messages handler does not
            ' leave the object refusing or queueing every later stack.
            SyncLock _raiseLock
                _isRaisingMessage = False
                _raisingThread = Nothing
            End SyncLock
        End Try
        ' The queue is read only after the pass is released, so the queued stack starts a new pass
        ' on this thread rather than meeting the same-thread check.
        Dim queued As lorvitroMessages = Nothing
        SyncLock _raiseLock
            If _raiseQueue.Count > 0 Then queued = _raiseQueue.Dequeue()
        End SyncLock
        If queued IsNot Nothing Then Raise_Messages(queued)
    End Sub
    ''' <summary>
    ''' Writes the collected messages to messages_&lt;msgapp&gt;_&lt;yyMMddHHmmss&gt;.csv in the
    ''' MUSICSHOWSUPPORTREPORTS folder, then announces it through normal routing; does nothing when
    ''' the collection is empty.
    ''' </summary>
    Public Sub Save_Messages()
        If Me.lorvitroMessages.Count > 0 Then
            WriteCSV(ShowRepository.MUSICSHOWSUPPORTREPORTS & "messages_" & msgapp & "_" & Now.ToString("yyMMddHHmmss") & ".csv")
            Raise_Message(Create("messages saved to " & ShowRepository.MUSICSHOWSUPPORTREPORTS, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "Save_Messages"))
        End If
    End Sub

    '****************************************************************************************************************************
    Public Sub ipc_diagreq(diagrequest As lorvitroIPC.DiagRequest) Handles _djslipc.DiagReq
        If diagrequest.DiagMode > _diagmode Then
            _diagmode = diagrequest.DiagMode
            Raise_Message(Create("diag set to " & diagrequest.DiagMode.ToString & " by ipc event", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "ipc_diagreq"))
        End If
        ' Turning file writing on also creates the realtime file, so file-routed messages are kept
        ' from then on; a request to turn it off is ignored.
        If diagrequest.OutputFileWriting = True AndAlso _outputfilewriting = False Then
            _outputfilewriting = True
            SetOutputFile()
            Raise_Message(Create("realtimelog set by ipc event", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "ipc_diagreq"))
        End If
    End Sub
    ''' <summary>
    ''' Messages relayed by the IPC are wrapped in a verbose stack and routed locally like any
    ''' raised here.
    ''' </summary>
    Private Sub ipc_messages(ByVal Messages As lorvitroMessages) Handles _djslipc.Messages
        Dim outmessages As lorvitroMessages = VerboseMessages("ipc_messages")
        outmessages.Chain(Messages, "ipc_messages")
        Raise_Messages(outmessages)
    End Sub
    ''' <summary>
    ''' The info message is raised while the IPC is still attached. Clearing the WithEvents field
    ''' then detaches every handler; afterwards State reports Error and Status shows InterComm as
    ''' Not Initialized, and members that call _djslipc without a Nothing check must not be called.
    ''' </summary>
    Private Sub ipc_No_Clients() Handles _djslipc.No_Clients
        Raise_Message(Create("no clients", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "ipc_No_Clients"))
        _djslipc = Nothing
        RaiseEvent NoClients()
    End Sub
    ''' <summary>
    ''' Turns a request packet into a typed object and raises the matching request event, with the
    ''' sender's partner name.
    ''' </summary>
    Private Sub ipc_Request(ByVal packet As lorvitroIPC.Packet) Handles _djslipc.Request_Received
        Raise_Message(Create("intercomm_request", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose, "ipc_Request"))

        ' Check for an empty or null XML payload before attempting to parse.
        If String.IsNullOrWhiteSpace(packet.AppXML) Then
            Raise_Message(Create($"Error: Empty XML payload from '{packet.SourcePartner.Name}' during request processing.", lorvitroMessages.lorvitroMessage.eSeverity.msError, lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag, "ipc_Request"))
            Return
        End If

        ' Select Case True takes the first Case whose packet check is True, so checks run
        ' rqCommand, rqDeviceCues, rqScene in turn, and a packet none of them claims goes to the
        ' overridable NonStandardRequest.
        Select Case True
            Case packet("rqCommand")
                Dim obj As New rqCommand()
                obj.FromXmlString(packet.AppXML)
                ' The event fires only when XMLState is DeserializedSuccess; any other state
                ' leaves the request unraised.
                If obj.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                    RaiseEvent comm_command_request(obj, packet.SourcePartner.Name)
                Else
                    ' On failure an error line naming the sender is stored in a log stack along
                    ' with the object's XMLDiag messages; every packet type below repeats this
                    ' pattern.
                    Dim s = LogMessages("ipc_Request")
                    s.Store($"Error: Failed to deserialize rqCommand packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "ipc_Request")
                    s.Chain(obj.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "ipc_Request")
                End If
            Case packet("rqDeviceCues")
                Dim obj As New rqDeviceCues()
                obj.FromXmlString(packet.AppXML)
                If obj.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                    RaiseEvent comm_devicecues_request(obj, packet.SourcePartner.Name)
                Else
                    Dim s = LogMessages("ipc_Request")
                    s.Store($"Error: Failed to deserialize rqDeviceCues packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "ipc_Request")
                    s.Chain(obj.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "ipc_Request")
                End If
            Case packet("rqScene")
                Dim obj As New rqScene()
                obj.FromXmlString(packet.AppXML)
                If obj.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                    RaiseEvent comm_scene_request(obj, packet.SourcePartner.Name)
                Else
                    Dim s = LogMessages("ipc_Request")
                    s.Store($"Error: Failed to deserialize rqScene packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "ipc_Request")
                    s.Chain(obj.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "ipc_Request")
                End If
            Case Else
                NonStandardRequest(packet)
        End Select
    End Sub
    ''' <summary>
    ''' Response counterpart of ipc_Request, checking rsCommand, rsMedia, rsMessage and
    ''' rsPartnerState in that order; an empty or whitespace payload is passed over without any
    ''' error message.
    ''' </summary>
    Private Sub ipc_Response(ByVal packet As lorvitroIPC.Packet) Handles _djslipc.Response_Received
        Raise_Message(Create("ipc_response", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose, "ipc_Response"))
        If Not String.IsNullOrWhiteSpace(packet.AppXML) Then
            Select Case True
                Case packet("rsCommand")
                    Dim obj As New rsCommand()
                    obj.FromXmlString(packet.AppXML)
                    If obj.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                        RaiseEvent comm_command_response(obj, packet.SourcePartner.Name)
                    Else
                        Dim s = LogMessages("ipc_Response")
                        s.Store($"Error: Failed to deserialize rsCommand packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "ipc_Response")
                        s.Chain(obj.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "ipc_Response")
                    End If
                Case packet("rsMedia")
                    Dim obj As New rsMedia()
                    obj.FromXmlString(packet.AppXML)
                    If obj.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                        RaiseEvent comm_media_response(obj, packet.SourcePartner.Name)
                    Else
                        Dim s = LogMessages("ipc_Response")
                        s.Store($"Error: Failed to deserialize rsMedia packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "ipc_Response")
                        s.Chain(obj.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "ipc_Response")
                    End If
                Case packet("rsMessage")
                    Dim obj As New rsMessage()
                    obj.FromXmlString(packet.AppXML)
                    If obj.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                        RaiseEvent comm_message_response(obj, packet.SourcePartner.Name)
                    Else
                        Dim s = LogMessages("ipc_Response")
                        s.Store($"Error: Failed to deserialize rsMessage packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "ipc_Response")
                        s.Chain(obj.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "ipc_Response")
                    End If
                Case packet("rsPartnerState")
                    Dim obj As New rsPartnerState()
                    obj.FromXmlString(packet.AppXML)
                    If obj.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                        RaiseEvent comm_partnerstate_response(obj, packet.SourcePartner.Name)
                    Else
                        Dim s = LogMessages("ipc_Response")
                        s.Store($"Error: Failed to deserialize rsPartnerState packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "ipc_Response")
                        s.Chain(obj.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "ipc_Response")
                    End If
                Case Else
                    NonStandardResponse(packet)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Default for request types the dispatch does not recognise: a Log-type warning naming the
    ''' sender. Subclasses override it to process their own request packets.
    ''' </summary>
    Protected Overridable Sub NonStandardRequest(packet As lorvitroIPC.Packet)
        Raise_Message(Create($"Warning: Unhandled request packet received from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msWarn, lorvitroMessages.lorvitroMessage.eMessageType.Log, "NonStandardRequest"))
    End Sub
    ''' <summary>
    ''' Response counterpart of NonStandardRequest, with the same warning.
    ''' </summary>
    Protected Overridable Sub NonStandardResponse(packet As lorvitroIPC.Packet)
        Raise_Message(Create($"Warning: Unhandled response packet received from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msWarn, lorvitroMessages.lorvitroMessage.eMessageType.Log, "NonStandardResponse"))
    End Sub
    '****************************************************************************************************************************
    Public Sub Request_Command_ControlMode(Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cControlMode, , respreq)
        _djslipc.SendRequest(rq)
    End Sub
    Public Sub Request_Command_Exit(Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cExit, , respreq)
        _djslipc.SendRequest(rq)
    End Sub
    Public Sub Request_Command_Minimize(Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cMinimize, , respreq)
        _djslipc.SendRequest(rq)
    End Sub
    Public Sub Request_Command_Ready(Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cReady, , respreq)
        _djslipc.SendRequest(rq)
    End Sub
    Public Sub Request_Command_Reposition(Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cReposition, , respreq)
        _djslipc.SendRequest(rq)
    End Sub
    Public Sub Request_Command_ResetDMXRepository(Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cResetDMXRepository, , respreq)
        _djslipc.SendRequest(rq)
    End Sub
    Public Sub Request_Command_ResetShowRepository(Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cResetShowRepository, , respreq)
        _djslipc.SendRequest(rq)
    End Sub
    ''' <summary>
    ''' Asks for the partner state; respreq is fixed at False here rather than left to the caller.
    ''' </summary>
    Public Sub Request_Command_ServerState()
        Dim rq As New rqCommand(eStdCommand.cPartnerState, False, False)
        _djslipc.SendRequest(rq)
    End Sub
    Public Sub Request_Command_Status(Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cStatus, , respreq)
        _djslipc.SendRequest(rq)
    End Sub
    ''' <summary>
    ''' send the synchronize command to the server, used to synchonize the clocks in the client and server instances,
    ''' which is particularly important for ipc mediaplayers
    ''' </summary>
    ''' <param name="elapsedseconds">the number of seconds the client has been playing a show</param>
    ''' <param name="respreq"></param>
    Public Sub Request_Command_Synchronize(ByVal elapsedseconds As Decimal, Optional ByVal respreq As Boolean = False)
        'parm is comma-delimited list - the number of elapsed seconds
        Dim rq As New rqCommand(eStdCommand.cSynchronize, elapsedseconds.ToString(Globalization.CultureInfo.InvariantCulture) & "," & DateTime.UtcNow.ToString("o"), respreq)
        ' The parm just built holds two comma-separated fields, elapsed seconds then the current
        ' UTC time in round-trip format; elapsedseconds 12.5 gives 12.5, then the comma, then the
        ' timestamp. Invariant culture keeps the decimal point a period on every locale, so it
        ' never clashes with the comma delimiter.
        _djslipc.SendRequest(rq)
    End Sub
    ''' <summary>
    ''' parm is passed through as given; nothing here builds or checks its contents.
    ''' </summary>
    Public Sub Request_Command_User(Optional ByVal parm As String = "", Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCommand(eStdCommand.cUser, parm, respreq)
        _djslipc.SendRequest(rq)
    End Sub
    ''' <summary>
    ''' Wraps the cues and respreq in an rqDeviceCues and forwards to the overload below, which
    ''' sends through SendRequest.
    ''' </summary>
    Public Sub Request_DeviceCues(ByVal cues As ShowCues, Optional ByVal respreq As Boolean = False)
        Dim rq As New rqDeviceCues
        rq.DeviceCues = cues
        rq.RespReq = respreq
        Request_DeviceCues(rq)
    End Sub
    Public Sub Request_DeviceCues(ByVal rqcues As rqDeviceCues)
        SendRequest(rqcues)
    End Sub
    ''' <summary>
    ''' Sends a prepared scene request; the overload below builds one from a ScenesEntry and
    ''' respreq.
    ''' </summary>
    Public Sub Request_Scene(ByVal rqscene As rqScene)
        _djslipc.SendRequest(rqscene)
    End Sub
    Public Sub Request_Scene(ByVal scene As Scenes.ScenesEntry, Optional ByVal respreq As Boolean = False)
        Dim rq As New rqScene()
        rq.Scene = scene
        rq.RespReq = respreq
        Request_Scene(rq)
    End Sub

    '****************************************************************************************************************************
    Public Sub Respond_Command_Activate(ByVal windowname As String, Optional ByVal itarget As String = "")
        ' Sends an activate response to the all-clients target "*", carrying windowname as its
        ' parm and respreq False.
        _djslipc.SendResponse(New rsCommand(eStdCommand.cActivate, windowname, False), "*")
    End Sub
    ''' <summary>
    ''' The default target "*" is the same all-clients target SendResponse defaults to.
    ''' </summary>
    Public Sub Respond_Media(ByVal obj_media As rsMedia, Optional ByVal target As String = "*")
        SendResponse(obj_media, target)
    End Sub
    ''' <summary>
    ''' Builds and sends a partner state response to the named target; the overload below sends one
    ''' already built.
    ''' </summary>
    Public Sub Respond_PartnerState(ByVal partnerstate As ePartnerState, ByVal message As String, ByVal itarget As String)
        _djslipc.SendResponse(New rsPartnerState(partnerstate, message), itarget)
    End Sub
    Public Sub Respond_PartnerState(ByVal rspartnerstate As rsPartnerState, ByVal itarget As String)
        _djslipc.SendResponse(rspartnerstate, itarget)
    End Sub
    ''' <summary>
    ''' Builds an rsMessage from plain text, leaving its Parm unset, and sends it to the named
    ''' target.
    ''' </summary>
    Public Sub Respond_Message(ByVal message As String, ByVal itarget As String)
        _djslipc.SendResponse(New rsMessage(message), itarget)
    End Sub
    Public Sub Respond_Message(ByVal rsmessage As rsMessage, ByVal itarget As String)
        _djslipc.SendResponse(rsmessage, itarget)
    End Sub

    '****************************************************************************************************************************
    ''' <summary>
    ''' Status returns a collection of status information for debugging issues  
    ''' </summary>
    ''' <value></value>
    ''' <returns>lorvitroMessages</returns>
    ''' <remarks>
    ''' This property is similar to information retreived via status XMLrq/rs calls and using it for a similar purpose
    ''' However, historically djs applications haven't provided such an api
    ''' implemented in inheriting classes, this method would provide access to internal status information from inherited objects
    ''' 
    '''       returns something like the following
    '''              Public ReadOnly Property Status() As Types
    '''            Get
    '''                Dim itypes As Types
    '''                itypes = lorvitroComm.Status
    '''                itypes.Source = "lorvitroMidi"
    '''                itypes.Store("--------------------------------------------------" & "Status")
    '''                itypes.Store("known device ports" & "Status")
    '''                
    '''                itypes.Store("expression" & _DeviceCues("dxMidi").ModifiedExpression & "Status")
    '''                itypes.Store("expression changed" & _DeviceCues("dxMidi").ModifiedExpressionChangedString & "Status")
    '''                
    '''                Return itypes
    '''            End Get
    '''        End Property
    ''' </remarks>
    <XmlIgnore()> Public Shadows ReadOnly Property Status() As lorvitroMessages
        Get
            ' Assembles the report as a separator, the current DiagMode, the DiagRoute targets,
            ' then the IPC's own status; declared Shadows, so only code holding a lorvitroComm or
            ' subclass reference sees this version.
            Dim s As lorvitroMessages = StatusMessages("Status")
            s.Source = "lorvitroComm"
            s.StoreSep("lorvitroComm", "Status")
            s.StoreTitled("DiagMode", DiagMode.ToString, "Status")
            s.Chain(_diagroute.Status, "Status")
            ' The IPC field is Nothing after ipc_No_Clients, hence the check before chaining its
            ' status.
            If _djslipc IsNot Nothing Then
                s.Chain(_djslipc.Status, "Status")
            Else
                s.StoreTitled("InterComm", "Not Initialized", "Status")
            End If
            Return s
        End Get
    End Property
    Public ReadOnly Property Client_Launched() As Boolean
        Get
            Return _djslipc.Client_Launched
        End Get
    End Property
    ''' <summary>
    ''' Both command-line properties return what the server Initialize overload cached; before that
    ''' call, or on a client, they give dmNormal and False.
    ''' </summary>
    Public ReadOnly Property CommandLine_DiagMode() As eDiagMode
        Get
            Return _cachedCommandLineDiagMode
        End Get
    End Property
    Public ReadOnly Property CommandLine_OutputFileWriting() As Boolean
        Get
            Return _cachedCommandLineOutputFileWriting
        End Get
    End Property
    Public Property DiagMode() As eDiagMode
        Get
            Return _diagmode
        End Get
        Set(value As eDiagMode)
            ' Setting the mode copies it to the IPC, then may open the realtime file if it does
            ' not exist yet; under dtLogClient, stepping to dmVerbose opens it, while under
            ' dtClient or dtServer nothing is opened.
            _diagmode = value
            _djslipc.DiagMode = value
            If _diagroute IsNot Nothing Then
                ' Only verbose and trace targets matter, since those message types are the ones
                ' RouteMode admits just at the higher modes.
                If _diagroute.VerboseTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile OrElse _diagroute.TraceTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile Then
                    If _diagmode >= eDiagMode.dmVerbose Then
                        SetOutputFile()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reports Error once the IPC has been released instead of dereferencing Nothing.
    ''' </summary>
    Public ReadOnly Property State() As lorvitroIPC.eState
        Get
            If _djslipc IsNot Nothing Then
                Return _djslipc.State
            Else
                Return lorvitroIPC.eState.Error
            End If
        End Get
    End Property
    ''' <summary>
    ''' Saves collected messages only when there is a reason to keep them: file writing requested by
    ''' the constructor, the command line or an IPC request, a verbose or trace mode, or a flagged
    ''' error. The IPC, if it still exists, is closed whether or not anything was saved.
    ''' </summary>
    Public Sub Close()
        If Me.lorvitroMessages.Count > 0 Then
            If _outputfilewriting OrElse _cachedCommandLineOutputFileWriting OrElse _diagmode >= eDiagMode.dmVerbose OrElse _hasError Then
                Save_Messages()
            End If
        End If
        If _djslipc IsNot Nothing Then
            _djslipc.Close()
        End If
    End Sub
    ''' <summary>
    ''' Client setup, in an order that matters: choose the route, open the realtime file if
    ''' requested, connect the IPC with the current diagnostic settings, rename msgapp, and only
    ''' then release the buffered messages.
    ''' </summary>
    Public Sub Initialize(ByVal ihandle As IntPtr, ByVal clientname As String, ByVal servername As String, Optional ByVal waitforserver As Boolean = False, Optional ByVal ipctype As lorvitroIPC.eIPCType = lorvitroIPC.eIPCType.ptPipe, Optional ByVal parentForm As System.Windows.Forms.Form = Nothing)
        ' A client whose server is "renneFen" writes errors, verbose and trace messages to file
        ' and sends warnings and info as events. Every other client sends all of them as events.
        _diagroute = If(servername = "renneFen", New DiagRoute(eDiagType.dtLogClient), New DiagRoute(eDiagType.dtClient))


        ' Runs before msgapp is renamed, so when the constructor asked for file writing the file
        ' name starts with lorvitroComm_; later SetOutputFile calls keep that name because the
        ' file is created once.
        If _outputfilewriting Then SetOutputFile()

        ' Initialize the IPC component.
        _djslipc.Initialize(ihandle, clientname, servername, New lorvitroIPC.DiagRequest(_diagmode, _outputfilewriting), waitforserver, ipctype)
        ' Now that the connection is established, re-route subsequent messages.
        msgapp = $"{clientname}_{servername}"

        ' Set outside the _pendingStack lock and ahead of the flush, so a message raised from here
        ' on routes directly and, when the flush is posted to the form, can be routed before the
        ' buffered ones.
        _diagModeInitialized = True

        ' With a parent form the flush is posted by BeginInvoke, so it runs later on that form's
        ' thread and Messages handlers run there; without one, buffered stacks are routed on the
        ' calling thread before Initialize returns.
        If parentForm IsNot Nothing Then
            parentForm.BeginInvoke(New Action(Sub()
                                                  FlushStartupEvents()
                                              End Sub))
        Else
            ProcessBufferedMessages()
        End If
    End Sub
    ''' <summary>
    ''' Server setup: every message type routes to the event, and command-line settings from the IPC
    ''' can raise but never lower the constructor's mode. A constructor dmNormal (4) with
    ''' command-line dmTrace (16) runs at trace; constructor dmTrace with command-line dmNormal
    ''' stays at trace.
    ''' </summary>
    Public Sub Initialize(ByVal servername As String)
        _diagroute = New DiagRoute(eDiagType.dtServer)

        _cachedCommandLineDiagMode = _djslipc.CommandLine_DiagMode
        _cachedCommandLineOutputFileWriting = _djslipc.CommandLine_OutputFileWriting

        If _cachedCommandLineDiagMode > _diagmode Then
            _diagmode = _cachedCommandLineDiagMode
        End If

        ' Either the constructor flag or the command-line flag opens the realtime file, whose name
        ' uses the default msgapp because msgapp changes only after the IPC is initialized.
        If _outputfilewriting OrElse _cachedCommandLineOutputFileWriting Then
            SetOutputFile()
        End If

        ' Initialize the IPC component.
        _djslipc.Initialize(servername, DiagMode)
        ' Now that the connection is established, re-route subsequent messages.
        msgapp = servername

        ' Unlike the client overload, buffered stacks are always routed on the calling thread
        ' here.
        _diagModeInitialized = True
        ProcessBufferedMessages()
    End Sub
    ''' <summary>
    ''' Thin pass-throughs to the IPC; the object is handed over as given, and the response target
    ''' defaults to the all-clients value "*".
    ''' </summary>
    Public Sub SendRequest(ByVal irequest As Object)
        _djslipc.SendRequest(irequest)
    End Sub
    Public Sub SendResponse(ByVal iresponse As Object, Optional ByVal client As String = "*")
        _djslipc.SendResponse(iresponse, client)
    End Sub
    ''' <summary>
    ''' Lazily created stack that collects every message routed to file; its OutputFile is fixed
    ''' when first created.
    ''' </summary>
    Private _realtimefile As lorvitroMessages
    Private Sub SetOutputFile()
        ' Created at most once, so the name and timestamp from the first call stand for the
        ' object's life: MUSICSHOWSUPPORTREPORTS, msgapp, an underscore, the yyMMddHHmmss time,
        ' then .csv.
        If _realtimefile Is Nothing Then
            _realtimefile = LogMessages("SetOutputFile")
            _realtimefile.OutputFile = ShowRepository.MUSICSHOWSUPPORTREPORTS & msgapp & "_" & Now.ToString("yyMMddHHmmss") & ".csv"
        End If

    End Sub
    ''' <summary>
    ''' With increment True the mode steps Normal to Verbose to Trace and back to Normal through the
    ''' DiagMode setter, so the IPC and output file follow; any other value resets to Normal. The
    ''' button then shows N, V or T, or ? for an unknown mode.
    ''' </summary>
    Public Sub SetVerboseButtonState(ByVal button As System.Windows.Forms.Button, Optional ByVal increment As Boolean = False)
        Select Case increment
            Case True
                Select Case DiagMode
                    Case eDiagMode.dmNormal : DiagMode = eDiagMode.dmVerbose
                    Case eDiagMode.dmVerbose : DiagMode = eDiagMode.dmTrace
                    Case eDiagMode.dmTrace : DiagMode = eDiagMode.dmNormal
                    Case Else : DiagMode = eDiagMode.dmNormal
                End Select
                ' Raised after the change, so it is routed under the new mode; as a Log-type info
                ' message it passes the filter at each of the three modes.
                Raise_Message(Create("diag mode set to " & DiagMode.ToString & " by button", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Log, "SetVerboseButtonState"))
        End Select
        Select Case DiagMode
            Case eDiagMode.dmNormal
                button.Text = "N"
                button.BackColor = SystemColors.Control
                button.ForeColor = System.Drawing.SystemColors.ControlText
            Case eDiagMode.dmVerbose
                button.Text = "V"
                button.BackColor = Color.LightGreen
                button.ForeColor = Color.Gray
            Case eDiagMode.dmTrace
                button.Text = "T"
                button.BackColor = Color.LightPink
                button.ForeColor = Color.DarkGray
            Case Else
                button.Text = "?"
        End Select
    End Sub
    ''' <summary>
    ''' Holds one target per severity or message type and answers, per message, whether it passes
    ''' the current DiagMode and where it goes.
    ''' </summary>
    Public Class DiagRoute
        Inherits lorvitroBase
        ''' <summary>
        ''' Sends every severity and type to file. This is the routing a lorvitroComm uses from its
        ''' constructor until an Initialize overload replaces it.
        ''' </summary>
        Public Sub New()
            ErrorTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
            WarnTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
            InfoTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
            VerboseTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
            TraceTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
        End Sub
        ''' <summary>
        ''' Each of the three eDiagType cases sets all five targets; dtClient and dtServer give
        ''' identical routing, everything to the event.
        ''' </summary>
        Public Sub New(ByVal diagtype As eDiagType)
            ' Calls the lorvitroBase constructor, not the parameterless DiagRoute one, so the
            ' all-to-file defaults are not applied first.
            MyBase.New()
            Select Case diagtype
                Case eDiagType.dtLogClient
                    ErrorTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
                    WarnTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    InfoTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    VerboseTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
                    TraceTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToFile
                Case eDiagType.dtClient
                    ErrorTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    WarnTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    InfoTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    VerboseTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    TraceTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                Case eDiagType.dtServer
                    ErrorTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    WarnTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    InfoTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    VerboseTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
                    TraceTarget = lorvitroMessages.lorvitroMessage.eMessageTarget.mtToEvent
            End Select
        End Sub
        ''' <summary>
        ''' Lists the five targets in alphabetical order of their titles, for the lorvitroComm
        ''' status report.
        ''' </summary>
        Public Shadows ReadOnly Property Status() As lorvitroMessages
            Get
                Dim m As lorvitroMessages = StatusMessages("Status")
                m.Source = "DiagRoute"
                m.StoreSep("DiagRoute", "Status")
                m.StoreTitled("errortarget", ErrorTarget.ToString, "Status")
                m.StoreTitled("infotarget", InfoTarget.ToString, "Status")
                m.StoreTitled("tracetarget", TraceTarget.ToString, "Status")
                m.StoreTitled("verbosetarget", VerboseTarget.ToString, "Status")
                m.StoreTitled("warntarget", WarnTarget.ToString, "Status")
                Return m
            End Get
        End Property

        Public Property ErrorTarget As lorvitroMessages.lorvitroMessage.eMessageTarget
        Public Property InfoTarget As lorvitroMessages.lorvitroMessage.eMessageTarget
        Public Property TraceTarget As lorvitroMessages.lorvitroMessage.eMessageTarget
        Public Property VerboseTarget As lorvitroMessages.lorvitroMessage.eMessageTarget
        Public Property WarnTarget As lorvitroMessages.lorvitroMessage.eMessageTarget

        ''' <summary>
        ''' Errors always pass. Trace-type messages pass only at dmTrace, Verbose-type at dmVerbose
        ''' or dmTrace, and every other type at any of the three modes. For example, a Trace-type
        ''' warning at dmVerbose returns False, while a Log-type info at dmNormal returns True.
        ''' </summary>
        Public Function RouteMode(ByVal diagmode As eDiagMode, ByVal message As lorvitroMessages.lorvitroMessage) As Boolean
            RouteMode = False
            Select Case message.Route.Severity
                Case lorvitroMessages.lorvitroMessage.eSeverity.msError
                    RouteMode = True
                Case Else
                    ' Severity is checked before type, so an msError message of Trace type still
                    ' passes at dmNormal.
                    Select Case message.Route.MessageType
                        Case lorvitroMessages.lorvitroMessage.eMessageType.Trace
                            Select Case True
                                Case diagmode = eDiagMode.dmTrace
                                    RouteMode = True
                            End Select
                        Case lorvitroMessages.lorvitroMessage.eMessageType.Verbose
                            Select Case True
                                Case diagmode = eDiagMode.dmTrace, diagmode = eDiagMode.dmVerbose
                                    RouteMode = True
                            End Select
                        ' A mode outside the three defined values matches no Case here, leaving
                        ' RouteMode False and the message dropped.
                        Case Else
                            'everything else
                            Select Case True
                                Case diagmode = eDiagMode.dmTrace
                                    RouteMode = True
                                Case diagmode = eDiagMode.dmVerbose
                                    RouteMode = True
                                Case diagmode = eDiagMode.dmNormal
                                    Select Case message.Route.MessageType
                                        Case lorvitroMessages.lorvitroMessage.eMessageType.Trace, lorvitroMessages.lorvitroMessage.eMessageType.Verbose
                                        Case Else
                                            RouteMode = True
                                    End Select
                            End Select
                    End Select
            End Select
        End Function
        ''' <summary>
        ''' Picks by precedence: error severity first, then Trace type, then Verbose type, then
        ''' warning or info severity, with ErrorTarget as the fallback. A Verbose-type warning
        ''' therefore takes VerboseTarget rather than WarnTarget, so under dtLogClient it goes to
        ''' file, not to the event.
        ''' </summary>
        Public Function RouteTarget(ByVal message As lorvitroMessages.lorvitroMessage) As lorvitroMessages.lorvitroMessage.eMessageTarget
            Select Case True
                Case message.Route.Severity = lorvitroMessages.lorvitroMessage.eSeverity.msError
                    RouteTarget = ErrorTarget
                Case message.Route.MessageType = lorvitroMessages.lorvitroMessage.eMessageType.Trace
                    RouteTarget = TraceTarget
                Case message.Route.MessageType = lorvitroMessages.lorvitroMessage.eMessageType.Verbose
                    RouteTarget = VerboseTarget
                Case message.Route.Severity = lorvitroMessages.lorvitroMessage.eSeverity.msWarn
                    RouteTarget = WarnTarget
                Case message.Route.Severity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo
                    RouteTarget = InfoTarget
                Case Else
                    RouteTarget = ErrorTarget
            End Select
        End Function
    End Class

#Region "request_management"
#Region "requests"
    ''' <summary>
    ''' enumerated list of request types 
    ''' </summary>
    ''' <remarks>
    ''' deprecated, deprecate the request type in communication packets, each type of request will use its own type of packet,
    ''' we will be changing to requests/response types appropriate for each application.  Application can be selected to utilize 
    ''' the features that are required
    ''' </remarks>
    Public Enum eStdReqType
        ''' <summary>
        ''' Member names match the XmlRoot names of the request classes below.
        ''' </summary>
        rqCommand
        rqDeviceCues
        rqScene
    End Enum
#End Region

#Region "requests - api"
#Region "requests - classes"
    ''' <summary>
    ''' struct to code a command request for export to xml serialization
    ''' </summary>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlRoot("rqCommand")>
    Public Class rqCommand
        Inherits lorvitroXMLBase
        ''' <summary>
        ''' Root element name, matching the XmlRoot attribute; every payload class carries the same
        ''' kind of constant.
        ''' </summary>
        Public Const XMLHEADER As String = "rqCommand"
        ''' <summary>
        ''' Declared Shadows, so a call through a lorvitroXMLBase reference reaches the base
        ''' Validate; this version accepts any validatetype.
        ''' </summary>
        Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' XmlSerializer writes the command as its eStdCommand member name, such as cSynchronize,
        ''' so renaming a member changes what is sent.
        ''' </summary>
        <XmlElement("Command", order:=1)> Public Property Command() As eStdCommand
        <XmlElement("Parm", order:=2)> Public Property Parm() As String
        ''' <summary>
        ''' RespReq travels as text through this wrapper while the Boolean itself is XmlIgnore.
        ''' Boolean.TryParse accepts True or False in any letter case; an unparsable value such as
        ''' yes leaves RespReq as it was, False for a new object.
        ''' </summary>
        <XmlElement("RespReq", order:=3)> Public Property RespReqString() As String
            Get
                Return RespReq.ToString
            End Get
            Set(ByVal value As String)
                Dim bool As Boolean
                If Boolean.TryParse(value, bool) = True Then
                    RespReq = bool
                End If
            End Set
        End Property
        ''' <summary>
        ''' Parameterless constructor for XmlSerializer; Command starts as cStatus, the first enum
        ''' member, and Parm as Nothing until the XML is read.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            _reqtype = eStdReqType.rqCommand
            _RespReq = False
            _XMLFile = ""
        End Sub
        ''' <summary>
        ''' parm defaults to an empty string, so Parm is not Nothing when an object is built through
        ''' this constructor.
        ''' </summary>
        Public Sub New(ByVal command As eStdCommand, Optional ByVal parm As String = "", Optional ByVal respreq As Boolean = False)
            MyBase.New()
            _reqtype = eStdReqType.rqCommand
            Me.Command = command
            Me.Parm = parm
            _RespReq = respreq
            _XMLFile = ""
        End Sub
        ''' <summary>
        ''' Shadows, like Validate; lists command, parm and respreq for diagnostics.
        ''' </summary>
        <XmlIgnore()> Public Shadows ReadOnly Property Status() As lorvitroMessages
            Get
                Dim messages As lorvitroMessages = StatusMessages("rqCommand Status")
                messages.Store("Command:" & Command.ToString, "Status")
                messages.Store("Parm:" & Parm, "Status")
                messages.Store("RespReq:" & _RespReq.ToString, "Status")
                Return messages
            End Get
        End Property
        <XmlIgnore()> Public ReadOnly Property DisplayString() As String
            Get
                Return "reqtype(" & _reqtype.ToString & ") command(" & Command.ToString & ") parm(" & Parm & ") respreq(" & RespReq.ToString & ")"
            End Get
        End Property
        ''' <summary>
        ''' Default property: cmd("load") tests whether Parm starts with the given text, ignoring
        ''' case. It is a prefix test, so with Parm "LOADING x" both "load" and "loading" return
        ''' True.
        ''' </summary>
        <XmlIgnore()> Default Public ReadOnly Property ParmCheck(ByVal Parm As String) As Boolean 'check the first word of parm
            Get
                Return Me.Parm.ToUpper.StartsWith(Parm.ToUpper) = True
            End Get
        End Property
        <XmlIgnore()> Public Property RespReq() As Boolean
            Get
                Return _RespReq
            End Get
            Set(ByVal value As Boolean)
                _RespReq = value
            End Set
        End Property
        <XmlIgnore()> Public Property XMLFile() As String
            Get
                Return _XMLFile
            End Get
            Set(ByVal value As String)
                _XMLFile = value
            End Set
        End Property
#Region "requests - classes - requests - members"
        ''' <summary>
        ''' _reqtype is set by both constructors and read only by DisplayString; _RespReq and
        ''' _XMLFile back properties that are XmlIgnore, so none of the three is serialized.
        ''' </summary>
        <XmlIgnore()> Dim _reqtype As eStdReqType
        Dim _RespReq As Boolean
        Dim _XMLFile As String
#End Region
    End Class
    ''' <summary>
    ''' Members travel by name, so their order is not part of the XML; code that stores or compares
    ''' them as integers depends on it.
    ''' </summary>
    Public Enum eStdCommand
        cStatus
        cControlMode
        cReposition
        cReady
        cActivate
        cExit
        cMinimize
        cUser
        cPartnerState
        cResetShowRepository
        cResetDMXRepository
        cSynchronize
    End Enum


    <System.Xml.Serialization.XmlRoot("rqDeviceCues")>
    Public Class rqDeviceCues
        Inherits lorvitroXMLBase
        Public Const XMLHEADER As String = "rqDeviceCues"
        Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' The constructor fills DeviceCues with an empty ShowCues; Status still checks for
        ''' Nothing, since deserialization or assignment can replace it.
        ''' </summary>
        <XmlElement("DeviceCues", Order:=1)> Public Property DeviceCues() As ShowCues
        ''' <summary>
        ''' Unlike rqCommand, RespReq is serialized as a Boolean directly, so the element holds true
        ''' or false.
        ''' </summary>
        <XmlElement("RespReq", Order:=2)> Public Property RespReq() As Boolean
        <XmlIgnore()> Private _reqtype As eStdReqType
        Public Sub New()
            MyBase.New()
            _RespReq = False
            _reqtype = eStdReqType.rqDeviceCues
            DeviceCues = New ShowCues
        End Sub
        <XmlIgnore()> Public Shadows ReadOnly Property Status() As lorvitroMessages
            Get
                Dim messages As lorvitroMessages = StatusMessages("Status")
                With messages
                    .Source = XMLHEADER
                    .StoreSep(XMLHEADER, "Status")
                    If DeviceCues IsNot Nothing Then .Chain(DeviceCues.Status, "Status")

                End With
                Return messages
            End Get
        End Property
    End Class
    <System.Xml.Serialization.XmlRoot("rqScene")>
    Public Class rqScene
        Inherits lorvitroXMLBase
        Public Const XMLHEADER As String = "rqScene"
        Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Order attributes, not declaration order, set the sequence: Scene is written first, then
        ''' RespReq.
        ''' </summary>
        <XmlElement("RespReq", Order:=2)> Public Property RespReq() As Boolean
        <XmlElement("Scene", Order:=1)> Public Property Scene() As Scenes.ScenesEntry
        <XmlIgnore()> Private _reqtype As eStdReqType
        Public Sub New()
            MyBase.New()
            _RespReq = False
            _reqtype = eStdReqType.rqScene
            ' Starts with an empty ScenesEntry so Status has something to chain before a scene is
            ' assigned.
            Scene = New Scenes.ScenesEntry
        End Sub
        <XmlIgnore()> Public Shadows ReadOnly Property Status() As lorvitroMessages
            Get
                Dim messages As lorvitroMessages = StatusMessages("Status")
                With messages
                    .Source = XMLHEADER
                    .StoreSep(XMLHEADER, "Status")
                    If Scene IsNot Nothing Then .Chain(Scene.Status, "Status")
                End With
                Return messages
            End Get
        End Property
    End Class
#End Region
#End Region
#End Region
#Region "responses"
    ''' <summary>
    ''' enumeration of response types
    ''' </summary>
    ''' <remarks>
    ''' deprecate in communication packets after we modify serialize and deserialize methods to utilize root node names instead
    ''' </remarks>
    Public Enum eStdRspType
        ''' <summary>
        ''' Member names match the XmlRoot names of the response classes below.
        ''' </summary>
        rsCommand
        rsMedia
        rsMessage
        rsPartnerState
    End Enum
#Region "responses - api"

#Region "responses - classes"
    ''' <summary>
    ''' struct to code a command response for export to xml serialization
    ''' </summary>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlRoot("rsCommand")>
    Public Class rsCommand
        Inherits lorvitroXMLBase
        ''' <summary>
        ''' Status here lists Command and Parm but not RespReq, which appears only in DisplayString.
        ''' </summary>
        Public Const XMLHEADER As String = "rsCommand"
        Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
            Return True
        End Function
        <XmlElement("Command", order:=1)> Public Property Command() As eStdCommand
        <XmlElement("Parm", order:=2)> Public Property Parm() As String
        ''' <summary>
        ''' Same text wrapper as rqCommand: a value TryParse rejects keeps the current RespReq.
        ''' </summary>
        <XmlElement("RespReq", Order:=3)> Public Property RespReqString() As String
            Get
                Return RespReq.ToString
            End Get
            Set(ByVal value As String)
                Dim bool As Boolean
                If Boolean.TryParse(value, bool) = True Then
                    RespReq = bool
                End If
            End Set
        End Property
        ''' <summary>
        ''' XMLFile is set through its property here, while rqCommand sets the backing field; the
        ''' effect is the same.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            _rsptype = eStdRspType.rsCommand
            _RespReq = False
            XMLFile = ""
        End Sub
        Public Sub New(ByVal command As eStdCommand, Optional ByVal parm As String = "", Optional ByVal respreq As Boolean = False)
            MyBase.New()
            _rsptype = eStdRspType.rsCommand
            Me.Command = command
            Me.Parm = parm
            _RespReq = respreq
            XMLFile = ""
        End Sub
        Public Shadows ReadOnly Property Status() As lorvitroMessages
            Get
                Dim messages As lorvitroMessages = StatusMessages("Status")
                With messages
                    .StoreSep(XMLHEADER, "Status")
                    .StoreTitled("Command", Command.ToString, "Status")
                    .StoreTitled("Parm", Parm, "Status")
                End With
                Return messages
            End Get
        End Property
        <XmlIgnore()> Public ReadOnly Property DisplayString() As String
            Get
                Return "rsptype(" & _rsptype.ToString & ") command(" & Command.ToString & ") parm(" & Parm & ")  respreq(" & RespReq.ToString & ")"
            End Get
        End Property
        <XmlIgnore()> Public Property RespReq() As Boolean
            Get
                Return _RespReq
            End Get
            Set(ByVal value As Boolean)
                _RespReq = value
            End Set
        End Property
        <XmlIgnore()> Public Property XMLFile() As String
            Get
                Return _XMLFile
            End Get
            Set(ByVal value As String)
                _XMLFile = value
            End Set
        End Property
        <XmlIgnore()> Dim _rsptype As eStdRspType
        Dim _RespReq As Boolean
        Dim _XMLFile As String
    End Class
    ''' <summary>
    ''' enumeration of media viewer states
    ''' so we can code an event in the calling/initiating application to know what state its in so it can handle events properly
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eMediaState
        ''' <summary>
        ''' Sent by member name in rsMedia.WMPPlayState; Undefined is both the first member and the
        ''' rsMedia default.
        ''' </summary>
        Undefined
        Stopped
        Paused
        Playing
        ScanForward
        ScanReverse
        Buffering
        Waiting
        MediaEnded
        Transitioning
        Ready
        Reconnecting
    End Enum
    ''' <summary>
    ''' rsPartnerState.Status prints the integer value, so its output depends on this order:
    ''' ssUnknown 0, ssActive 1, ssPending 2, ssError 3.
    ''' </summary>
    Public Enum ePartnerState
        ssUnknown
        ssActive
        ssPending
        ssError
    End Enum
    <System.Xml.Serialization.XmlRoot("rsMedia")>
    Public Class rsMedia
        Inherits lorvitroXMLBase
        Public Const XMLHEADER As String = "rsMedia"
        Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' The Order values give the element sequence clsSnap, WMPMedia, WMPStatus, WMPDuration,
        ''' WMPDurationString, WMPVisible, WMPPos, WMPPlayState, whatever the declaration order.
        ''' </summary>
        <XmlElement("clsSnap", Order:=1)> Public Property Snap() As clsSnap
        <XmlElement("WMPDuration", Order:=4)> Public Property WMPDuration() As Double
        <XmlElement("WMPDurationString", Order:=5)> Public Property WMPDurationString() As String
        <XmlElement("WMPMedia", Order:=2)> Public Property WMPMedia() As String
        <XmlElement("WMPPlayState", Order:=8)> Public Property WMPPlayState() As lorvitroComm.eMediaState
        <XmlElement("WMPPos", Order:=7)> Public Property WMPPos() As Double
        <XmlElement("WMPStatus", Order:=3)> Public Property WMPStatus() As String
        <XmlElement("WMPVisible", order:=6)> Public Property WMPVisible() As Boolean
        ''' <summary>
        ''' Defaults mark every field as unset: -1 for duration and position, placeholder text for
        ''' the strings, Undefined state, a zero-size snap at the origin, and not visible.
        ''' </summary>
        Public Sub New()
            Snap = New clsSnap(New Point(0, 0), New Size(0, 0))
            WMPDuration = -1
            WMPDurationString = "duration string undefined"
            WMPMedia = "clip undefined"
            WMPPlayState = eMediaState.Undefined
            WMPPos = -1
            WMPStatus = "description undefined"
            WMPVisible = False
            _RspType = eStdRspType.rsMedia
        End Sub
        <XmlIgnore()> Public Shadows ReadOnly Property Status() As lorvitroMessages
            Get
                Dim s As lorvitroMessages = StatusMessages("Status")
                s.Store("valrebex_comm rsmedia status", "Status")
                s.Store("clip:" & WMPMedia, "Status")
                s.Store("description:" & WMPStatus, "Status")
                s.Store("duration:" & WMPDuration.ToString, "Status")
                s.Store("durationstring:" & WMPDurationString, "Status")
                s.Store("hidden:" & WMPVisible.ToString, "Status")
                s.Store("pos:" & WMPPos.ToString, "Status")
                s.Chain(Snap.Status, "Status")
                s.Store("state:" & WMPPlayState.ToString, "Status")
                Return s
            End Get
        End Property
        <XmlIgnore()> Public ReadOnly Property DisplayString() As String
            Get
                Return "hidden(" & WMPVisible.ToString & ") clip(" & WMPMedia & ") pos(" & WMPPos.ToString & ") dur(" & WMPDuration.ToString & ") durstr(" & WMPDurationString & ") state(" & WMPPlayState.ToString & ") desc(" & WMPStatus & ") snap(" & Snap.DisplayString & ")"
            End Get
        End Property
        ''' <summary>
        ''' XmlSerializer sees only the four integer properties; the data lives in the point and
        ''' size fields, which are XmlIgnore.
        ''' </summary>
        <System.Xml.Serialization.XmlRoot("clsSnap")>
        Public Class clsSnap
            Inherits lorvitroXMLBase
            <XmlIgnore()> Public point As Point
            <XmlIgnore()> Public size As Size
            Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
                Return True
            End Function
            ''' <summary>
            ''' The setters change point and size in place, which works only because they are
            ''' fields; as properties, point.X = value would target a copy of the structure and VB
            ''' would reject it.
            ''' </summary>
            <XmlElement("PointX", Order:=1)> Public Property PointX() As Integer
                Get
                    Return point.X
                End Get
                Set(value As Integer)
                    point.X = value
                End Set
            End Property
            <XmlElement("PointY", Order:=2)> Public Property PointY() As Integer
                Get
                    Return point.Y
                End Get
                Set(value As Integer)
                    point.Y = value
                End Set
            End Property
            <XmlElement("SizeH", Order:=4)> Public Property SizeH() As Integer
                Get
                    Return size.Height
                End Get
                Set(value As Integer)
                    size.Height = value
                End Set
            End Property
            <XmlElement("SizeW", Order:=3)> Public Property SizeW() As Integer
                Get
                    Return size.Width
                End Get
                Set(value As Integer)
                    size.Width = value
                End Set
            End Property
            Public Sub New()
                MyBase.new()
                point = New Point(0, 0)
                size = New Size(0, 0)
            End Sub
            ''' <summary>
            ''' Copies the form's current location and size; the zero values assigned just before
            ''' are overwritten at once.
            ''' </summary>
            Public Sub New(ByVal frm As Form)
                MyBase.new()
                point = New Point(0, 0)
                size = New Size(0, 0)
                size = frm.Size
                point = frm.Location
            End Sub
            ''' <summary>
            ''' Parses x,y,width,height in the AsString format and needs exactly four comma parts:
            ''' "10,20,300,200" gives point (10,20) and size 300 by 200, while "10,20,300" leaves
            ''' everything zero. Each part is converted implicitly to Integer.
            ''' </summary>
            Public Sub New(ByVal istr As String)
                MyBase.new()
                point = New Point(0, 0)
                size = New Size(0, 0)
                If istr <> "" Then
                    Dim pstr() As String = Split(istr, ",")
                    If pstr.GetUpperBound(0) = 3 Then
                        ' A part that will not convert throws and is swallowed, leaving the parts
                        ' already assigned: "10,abc,300,200" yields X 10, Y 0 and a zero size.
                        Try
                            point.X = pstr(0)
                            point.Y = pstr(1)
                            size.Width = pstr(2)
                            size.Height = pstr(3)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End Sub
            ''' <summary>
            ''' The parameter names hide the fields, hence the Me qualifier on each assignment.
            ''' </summary>
            Public Sub New(ByVal point As Point, ByVal size As Size)
                MyBase.new()
                Me.point = New Point(0, 0)
                Me.size = New Size(0, 0)
                Me.point = point
                Me.size = size
            End Sub
            ''' <summary>
            ''' Produces exactly the text the string constructor parses, so AsString and New(String)
            ''' round-trip.
            ''' </summary>
            <XmlIgnore()>
            Public ReadOnly Property AsString() As String
                Get
                    Return point.X.ToString & "," & point.Y.ToString & "," & size.Width.ToString & "," & size.Height.ToString
                End Get
            End Property
            <XmlIgnore()>
            Public Shadows ReadOnly Property Status() As lorvitroMessages
                Get
                    Dim s As lorvitroMessages = StatusMessages("Status")
                    s.Source = "valrebex_comm-rsmedia-clssnap"
                    s.StoreTitled("snap", DisplayString(), "Status")
                    Return s
                End Get
            End Property

            <XmlIgnore()>
            Public ReadOnly Property DisplayString() As String
                Get
                    Return "point(" & point.ToString & ") size(" & size.ToString & ")"
                End Get
            End Property
            ''' <summary>
            ''' Two snaps are equal when both point and size match; anything that is not a clsSnap,
            ''' Nothing included, is unequal.
            ''' </summary>
            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Dim rs As clsSnap = TryCast(obj, clsSnap)
                Return If(rs Is Nothing, False, size = rs.size AndAlso point = rs.point)
            End Function
        End Class
        <XmlIgnore()> Dim _duration As Decimal
        <XmlIgnore()> Private _RspType As eStdRspType
    End Class
    ''' <summary>
    ''' struct to code a prtner state response for export to xml serialization in communication
    ''' </summary>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlRoot("rsPartnerState")>
    Public Class rsPartnerState
        Inherits lorvitroXMLBase
        Public Const XMLHEADER As String = "rsPartnerState"
        <XmlElement("Message")> Public Property Message() As String
        <XmlElement("ServerState")> Public Property ServerState() As ePartnerState

        ''' <summary>
        ''' ServerState is not set here, so it starts at ssUnknown, the first enum member, and
        ''' Message at Nothing until the XML is read.
        ''' </summary>
        Public Sub New()
            _rspType = eStdRspType.rsPartnerState
            XMLFile = ""
        End Sub
        Public Sub New(ByVal serverstate As ePartnerState, ByVal message As String)
            _rspType = eStdRspType.rsPartnerState
            XMLFile = ""
            Me.ServerState = serverstate
            Me.Message = message
        End Sub
        Public Shadows ReadOnly Property Status() As lorvitroMessages
            Get

                Dim messages As lorvitroMessages = StatusMessages("Status")
                messages.StoreSep(XMLHEADER, "Status")
                messages.StoreTitled("Message", Message, "Status")
                ' Stores the state as an integer, for example 2 for ssPending, while DisplayString
                ' shows the member name.
                messages.StoreTitled("SeverState", CInt(ServerState), "Status")
                Return messages
            End Get
        End Property
        <XmlIgnore()> Public ReadOnly Property DisplayString() As String
            Get
                Return "resptype(" & _rspType.ToString & ") message(" & Message & ") serverstate(" & ServerState.ToString & ")"
            End Get
        End Property
        <XmlIgnore()> Public Property XMLFile() As String
            Get
                Return _XMLFile
            End Get
            Set(ByVal value As String)
                _XMLFile = value
            End Set
        End Property
        <XmlIgnore()> Dim _rspType As eStdRspType
        Dim _XMLFile As String
    End Class
    ''' <summary>
    ''' struct to code messagae responses for export to xml serialization for communication
    ''' </summary>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlRoot("rsMessage")>
    Public Class rsMessage
        Inherits lorvitroXMLBase
        Public Const XMLHEADER As String = "rsMessage"
        <XmlElement("Message")> Public Property Message() As String
        <XmlElement("Parm")> Public Property Parm() As String
        Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
            Return True
        End Function

        Public Sub New()
            _rspType = eStdRspType.rsMessage
            XMLFile = ""
        End Sub
        ''' <summary>
        ''' Only Message is set; Parm stays Nothing unless assigned, and Status and DisplayString
        ''' then show it empty.
        ''' </summary>
        Public Sub New(ByVal message As String)
            _rspType = eStdRspType.rsMessage
            XMLFile = ""
            Me.Message = message
        End Sub
        Public Shadows ReadOnly Property Status() As lorvitroMessages
            Get
                Dim messages As lorvitroMessages = StatusMessages("Status")
                messages.StoreSep(XMLHEADER, "Status")
                messages.StoreTitled("Message", Message, "Status")
                messages.StoreTitled("Parm", Parm, "Status")
                Return messages
            End Get
        End Property
        <XmlIgnore()> Public ReadOnly Property DisplayString() As String
            Get
                Return "resptype(" & _rspType.ToString & ") message(" & Message & ") parm(" & Parm & ")"
            End Get
        End Property
        <XmlIgnore()> Public Property XMLFile() As String
            Get
                Return _XMLFile
            End Get
            Set(ByVal value As String)
                _XMLFile = value
            End Set
        End Property
        <XmlIgnore()> Dim _rspType As eStdRspType
        Dim _XMLFile As String
    End Class
#End Region
#End Region
#End Region
End Class
