' Holds the shared communication base for helper processes, built on one lorvitroIPC instance
' whose events feed everything here. Incoming request and response packets are turned into typed
' comm_* events when typed routing is on, or passed on as raw packets otherwise. Every diagnostic
' line, local or from the pipe, goes through Raise_Message, which stores it and filters it against
' the current diagnostic mode. It then routes the line to the Message event, the in-memory stack
' and an optional realtime CSV file. Messages raised before Initialize are only buffered, and are
' filtered and replayed once Initialize sets _diagModeInitialized. Close saves the buffer under
' some conditions and then closes the pipe.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Pipes
Imports System.Security.Principal
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Shared base for the helper processes: owns one lorvitroIPC pipe, turns incoming packets into
''' typed or legacy events, and routes diagnostic messages by severity to events, the in-memory
''' stack and an optional realtime CSV file.
''' </summary>
Public MustInherit Class lorvitroComm
    Inherits lorvitroBase

    ''' <summary>
    ''' Raised by Raise_Message for a message that passes the mode filter and whose target is
    ''' mtToEvent, and by ProcessBufferedMessages for buffered messages that meet the same two
    ''' conditions.
    ''' </summary>
    Public Event Message(ByVal message As lorvitroMessage)
    ''' <summary>
    ''' Raised after the IPC reports that no clients remain; by then _djslipc has already been set
    ''' to Nothing.
    ''' </summary>
    Public Event NoClients()
    ''' <summary>
    ''' Raised for every request when typed routing is off, when a request's XML payload is blank,
    ''' and by the default OnUnhandledRequest when no typed case matches.
    ''' </summary>
    <Obsolete("Legacy raw request packet event. Transition to strongly typed comm_*_request events.")>
    Public Event Request(ByVal packet As lorvitroIPC.Packet)
    ''' <summary>
    ''' Raised for every response when typed routing is off, when a response's XML payload is blank,
    ''' and by the default OnUnhandledResponse.
    ''' </summary>
    <Obsolete("Legacy raw response packet event. Transition to strongly typed comm_*_response events.")>
    Public Event Response(ByVal packet As lorvitroIPC.Packet)
    ''' <summary>
    ''' Forwards the IPC Error event directly, so these messages skip the severity filter, the stack
    ''' and the realtime file.
    ''' </summary>
    Public Event [Error](ByVal message As lorvitroMessage)

    ' ================================================================================================================
    ' new comm_*_request/response events - that can be called from the parent class
    ' ================================================================================================================
    Public Event comm_command_request(ByVal cmd As rqCommand, ByVal senderName As String)
    ''' <summary>
    ''' The typed events below are raised only when the instance was built with raiseTypedEvents
    ''' True and the payload deserializes to a non-Nothing object; senderName is the packet's
    ''' SourcePartner.Name.
    ''' </summary>
    Public Event comm_devicecues_request(ByVal cues As rqDeviceCues, ByVal senderName As String)
    Public Event comm_scene_request(ByVal scene As rqScene, ByVal senderName As String)

    ''' <summary>
    ''' The response counterparts follow the same rule, fed by ipc_Response.
    ''' </summary>
    Public Event comm_command_response(ByVal cmd As rsCommand, ByVal senderName As String)
    Public Event comm_media_response(ByVal media As rsMedia, ByVal senderName As String)
    Public Event comm_message_response(ByVal msg As rsMessage, ByVal senderName As String)

    ''' <summary>
    ''' Every diagnostic path in the class ends here, including the pipe's own DiagMsg events, so
    ''' the target routing, the mode filter and the buffering happen in one place.
    ''' </summary>
    Public Sub Raise_Message(ByVal message As lorvitroMessage)
        ' Re-entry guard. A message raised on the thread that is still handling another, for
        ' example from a Message event handler, is dropped rather than queued, so a handler that
        ' logs cannot recurse without end. One raised meanwhile on another thread is queued and
        ' raised after.
        SyncLock _raiseLock
            If _isRaisingMessage Then
                If _raisingThread IsNot Threading.Thread.CurrentThread Then _raiseQueue.Enqueue(message)
                Return
            End If
            _isRaisingMessage = True
            _raisingThread = Threading.Thread.CurrentThread
        End SyncLock
        Try
            ' Any error sets _hasError, even one the mode filter drops later, so Close will still
            ' save the buffer.
            If message.Severity = lorvitroMessage.eSeverity.msError Then _hasError = True
            With message
                ' The target is decided at raise time from the DiagRoute in place then. A message
                ' buffered before Initialize keeps the route of the constructor's default
                ' DiagRoute, where every target is mtToFile. Verbose and trace severities both
                ' read TraceTarget.
                Select Case .Severity
                    Case lorvitroMessage.eSeverity.msError
                        .Target = _diagroute.ErrorTarget
                    Case lorvitroMessage.eSeverity.msWarn
                        .Target = _diagroute.WarnTarget
                    Case lorvitroMessage.eSeverity.msInfo
                        .Target = _diagroute.InfoTarget
                    Case lorvitroMessage.eSeverity.msVerbose
                        .Target = _diagroute.TraceTarget
                    Case lorvitroMessage.eSeverity.msTrace
                        .Target = _diagroute.TraceTarget
                    Case Else
                        .Target = _diagroute.ErrorTarget      ' if message criticality is not recognised - then set target to error
                End Select
                ' Messages without an application name are stamped with msgapp, which is
                ' "CommBase" until an Initialize overload renames it.
                If .Application = "" Then .Application = msgapp
            End With
            ' Before Initialize, messages are stored unfiltered, because the final mode is not yet
            ' known. The Return still runs the Finally block, so the re-entry flag is cleared and
            ' any queued message is handled.
            If Not _diagModeInitialized Then
                Push(message)
                Return
            End If

            ' The filter compares numeric values. With _diagmode at dmNormal (4), any severity
            ' whose value is above 4 is dropped here. At dmTrace (16), everything up to 16 passes.
            If message.Severity > _diagmode Then Return

            ' Internal buffer and file writing always capture everything permitted by current DiagMode.
            If Not _realtimefile Is Nothing Then _realtimefile.Push(message)

            ' Always push to the internal buffer
            Push(message)

            ' Dispatch to external subscribers only if the target is configured to route to events
            If message.Target = lorvitroMessage.eMessageTarget.mtToEvent Then
                RaiseEvent Message(message)
            End If
        Finally
            ' Only one queued message is taken per call, but the recursive Raise_Message ends in
            ' this same block, so the queue is drained one message at a time until it is empty.
            Dim queued As lorvitroMessage = Nothing
            SyncLock _raiseLock
                _isRaisingMessage = False
                _raisingThread = Nothing
                If _raiseQueue.Count > 0 Then queued = _raiseQueue.Dequeue()
            End SyncLock
            If queued IsNot Nothing Then Raise_Message(queued)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the buffer only when it holds something. For example, with msgapp "a_b" the file is
    ''' messages_a_b_ followed by a yyMMddHHmmss stamp and .csv under the show log folder. The
    ''' confirmation message is raised after the save, so it is not in that file.
    ''' </summary>
    Public Sub Save_Messages()
        If Stack.QueuedCount > 0 Then
            Stack.SaveAsCSV(clsMusicShow.MUSICSHOWLOGS & "messages_" & msgapp & "_" & Now.ToString("yyMMddHHmmss") & ".csv")
            Raise_Message(New lorvitroMessage("messages saved to " & clsMusicShow.MUSICSHOWLOGS))
        End If
    End Sub

    ' ------------------------------------------------------------
    ' LEGACY SAFETY NET
    <Obsolete("Legacy helper. Transition derived classes to strongly typed comm_* events.")>
    Protected Sub RaiseRequestEvent(packet As lorvitroIPC.Packet)
        ' Lets derived classes raise the legacy packet events themselves, since VB only allows
        ' RaiseEvent from the declaring class.
        RaiseEvent Request(packet)
    End Sub

    <Obsolete("Legacy helper. Transition derived classes to strongly typed comm_* events.")>
    Protected Sub RaiseResponseEvent(packet As lorvitroIPC.Packet)
        RaiseEvent Response(packet)
    End Sub

    ' ================================================================================================================
    ' Communication for the inheriting classes
    ' ================================================================================================================
    ' If InterComm is raising objects on the same thread

    Private WithEvents _djslipc As lorvitroIPC
    ''' <summary>
    ''' Diagnostic lines from the pipe layer are treated exactly like local ones, so they are
    ''' filtered by this instance's mode and route.
    ''' </summary>
    Private Sub ipc_diagmsg(message As lorvitroMessage) Handles _djslipc.DiagMsg
        Raise_Message(message)
    End Sub
    ''' <summary>
    ''' The mode acts as a numeric ceiling on message severity (dmNormal 4, dmVerbose 8, dmTrace
    ''' 16).
    ''' </summary>
    Private _diagmode As eDiagMode
    ''' <summary>
    ''' Replaced by a type-specific DiagRoute in each Initialize overload. Until then it is the
    ''' all-mtToFile default.
    ''' </summary>
    Private _diagroute As DiagRoute
    ''' <summary>
    ''' A remote request can only raise verbosity and only switch file writing on. For example, at
    ''' dmVerbose a request for dmTrace is applied, but a request for dmNormal is ignored. Once file
    ''' writing is on it stays on.
    ''' </summary>
    Public Sub ipc_diagreq(ByVal diagrequest As lorvitroIPC.DiagRequest) Handles _djslipc.DiagReq
        If diagrequest.DiagMode > _diagmode Then
            _diagmode = diagrequest.DiagMode
            Raise_Message(New lorvitroMessage("diag set to " & diagrequest.DiagMode.ToString & " by ipc event"))
        End If
        ' SetOutputFile creates the realtime file only once, so repeated requests do not open new
        ' files.
        If diagrequest.OutputFileWriting AndAlso _outputfilewriting = False Then
            _outputfilewriting = True
            SetOutputFile()
            Raise_Message(New lorvitroMessage("realtimelog set by ipc event"))
        End If
    End Sub
    ''' <summary>
    ''' The message is passed on as it arrives from the pipe, without severity routing.
    ''' </summary>
    Public Sub ipc_error(ByVal message As lorvitroMessage) Handles _djslipc.[Error]
        RaiseEvent [Error](message)
    End Sub
    ''' <summary>
    ''' Clearing the WithEvents field also unhooks these handlers. Afterwards State reports
    ''' eState.Error, and members that call _djslipc directly have no pipe to use.
    ''' </summary>
    Private Sub ipc_No_Clients() Handles _djslipc.No_Clients
        Raise_Message(New lorvitroMessage("no clients"))
        _djslipc = Nothing
        RaiseEvent NoClients()
    End Sub

    ''' <summary>
    ''' Stays Nothing until SetOutputFile runs. Both Raise_Message and ProcessBufferedMessages write
    ''' to it only when it exists.
    ''' </summary>
    Private _realtimefile As lorvitroStack
    ''' <summary>
    ''' Set by the constructor, and later only switched on, by ipc_diagreq. Close reads it to decide
    ''' whether to save the buffer.
    ''' </summary>
    Private _outputfilewriting As Boolean = False
    ''' <summary>
    ''' Typed routing deserializes AppXML into the class whose flag the packet reports, then raises
    ''' the matching comm_*_request event. Failures are logged as errors instead of falling back to
    ''' the legacy event. Unknown types go to OnUnhandledRequest.
    ''' </summary>
    Private Sub ipc_Request(ByVal packet As lorvitroIPC.Packet) Handles _djslipc.Request_Received
        Raise_Message(New lorvitroMessage("intercomm_request", lorvitroMessage.eSeverity.msVerbose))

        ' Route Dispatch Switchboard
        If Not _raiseTypedEvents Then

            ' Route 1: Legacy Fallback for un-migrated classes
            RaiseEvent Request(packet)
        Else
            ' Route 2: Strongly Typed Routing with Deserialization Diagnostics
            If String.IsNullOrWhiteSpace(packet.AppXML) Then
                ' A blank payload is logged as an error and still handed to the legacy Request
                ' event, so a legacy subscriber can see it.
                Raise_Message(New lorvitroMessage($"Error: Empty XML payload from '{packet.SourcePartner.Name}' during request processing.", lorvitroMessage.eSeverity.msError))
                RaiseEvent Request(packet)
                Return
            End If

            ' A new parser per packet means ContainsErrors below reflects only this packet's
            ' deserialization.
            Dim xmlparser As New lorvitroXML()

            ' Select Case True runs the first branch whose packet flag is True, so if several
            ' flags were set, the earlier type wins.
            Select Case True
                Case packet("rqCommand")
                    Dim cmd = xmlparser.Deserialize(Of rqCommand)(packet.AppXML)
                    ' A Nothing result means the XML did not map to the type. The parser's own
                    ' error stack is reported again after the Select.
                    If Not cmd Is Nothing Then
                        RaiseEvent comm_command_request(cmd, packet.SourcePartner.Name)
                    Else
                        Raise_Message(New lorvitroMessage($"Error: Failed to deserialize rqCommand packet from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msError))
                    End If

                Case packet("rqDeviceCues")
                    Dim cues = xmlparser.Deserialize(Of rqDeviceCues)(packet.AppXML)
                    If Not cues Is Nothing Then
                        RaiseEvent comm_devicecues_request(cues, packet.SourcePartner.Name)
                    Else
                        Raise_Message(New lorvitroMessage($"Error: Failed to deserialize rqDeviceCues packet from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msError))
                    End If

                Case packet("rqScene")
                    Dim scene = xmlparser.Deserialize(Of rqScene)(packet.AppXML)
                    If Not scene Is Nothing Then
                        RaiseEvent comm_scene_request(scene, packet.SourcePartner.Name)
                    Else
                        Raise_Message(New lorvitroMessage($"Error: Failed to deserialize rqScene packet from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msError))
                    End If

                Case Else
                    ' If a message type isn't recognized by the inherited client (e.g., a core infrastructure message)
                    ' pass it to the overridable fallback handler
                    OnUnhandledRequest(packet)

            End Select

            ' Surface internal XML deserialization errors if the XML string is malformed
            If xmlparser.ContainsErrors Then
                ' This summary and the inner errors are logged in addition to the per-type failure
                ' message above, so one bad packet yields several error lines.
                Raise_Message(New lorvitroMessage("Warning: Communication packet deserialization failed inside base lorvitroComm.", lorvitroMessage.eSeverity.msError))
                For Each openmessage In xmlparser.Stack(False)
                    Raise_Message(New lorvitroMessage($"Inner XML Error: {openmessage.Message()}", lorvitroMessage.eSeverity.msError))
                Next

            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors ipc_Request for responses, with extra verbose trace lines around each step that only
    ''' appear at a high enough mode.
    ''' </summary>
    Private Sub ipc_Response(ByVal packet As lorvitroIPC.Packet) Handles _djslipc.Response_Received
        Raise_Message(New lorvitroMessage("ipc_response", lorvitroMessage.eSeverity.msVerbose))

        If Not _raiseTypedEvents Then
            RaiseEvent Response(packet)
            Return
        End If

        ' Guard against running an empty payload string through deserialization infrastructure
        If String.IsNullOrWhiteSpace(packet.AppXML) Then
            ' Unlike requests, a blank response payload is passed to the legacy event without any
            ' error message.
            RaiseEvent Response(packet)
            Return
        End If

        Dim xmlparser As New lorvitroXML()

        ' Route Dispatch Switchboard: Evaluate packet boolean metadata flags
        Select Case True
            ' Each branch logs receipt, deserializes, and either raises the typed event or logs an
            ' error naming the packet type and sender.
            Case packet("rsCommand")
                Raise_Message(New lorvitroMessage($"rsCommand packet received from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msVerbose))
                Dim cmd = xmlparser.Deserialize(Of rsCommand)(packet.AppXML)
                If Not cmd Is Nothing Then
                    Raise_Message(New lorvitroMessage("raising comm_command_response", lorvitroMessage.eSeverity.msVerbose))
                    RaiseEvent comm_command_response(cmd, packet.SourcePartner.Name)
                Else
                    Raise_Message(New lorvitroMessage($"Error: Failed to deserialize rsCommand packet from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msError))
                End If

            Case packet("rsMedia")
                Raise_Message(New lorvitroMessage($"rsMedia packet received from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msVerbose))
                Dim media = xmlparser.Deserialize(Of rsMedia)(packet.AppXML)
                If Not media Is Nothing Then
                    Raise_Message(New lorvitroMessage("raising comm_media_response", lorvitroMessage.eSeverity.msVerbose))
                    RaiseEvent comm_media_response(media, packet.SourcePartner.Name)
                Else
                    Raise_Message(New lorvitroMessage($"Error: Failed to deserialize rsmedia packet from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msError))
                End If

            Case packet("rsMessage")
                Raise_Message(New lorvitroMessage($"rsMessage packet received from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msVerbose))
                Dim msg = xmlparser.Deserialize(Of rsMessage)(packet.AppXML)
                If Not msg Is Nothing Then
                    Raise_Message(New lorvitroMessage("raising comm_message_response", lorvitroMessage.eSeverity.msVerbose))
                    RaiseEvent comm_message_response(msg, packet.SourcePartner.Name)
                Else
                    Raise_Message(New lorvitroMessage($"Error: Failed to deserialize rsMessage packet from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msError))
                End If

            ' Unknown response types are logged only at verbose level before the overridable
            ' fallback runs.
            Case Else
                Raise_Message(New lorvitroMessage($"Unhandled packet type received from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msVerbose))
                Raise_Message(New lorvitroMessage("calling OnUnhandledResponse", lorvitroMessage.eSeverity.msVerbose))
                OnUnhandledResponse(packet)
        End Select

        ' Surface internal XML deserialization errors if the XML string is malformed
        If xmlparser.ContainsErrors Then
            Raise_Message(New lorvitroMessage("Warning: Communication packet response deserialization failed inside base lorvitroComm.", lorvitroMessage.eSeverity.msError))
            For Each openmessage In xmlparser.Stack(False)
                Raise_Message(New lorvitroMessage($"Inner XML Error: {openmessage.Message()}", lorvitroMessage.eSeverity.msError))
            Next

        End If
    End Sub
    ''' <summary>
    ''' Derived classes can override this to handle extra request types. The default warns and hands
    ''' the packet to the legacy Request event.
    ''' </summary>
    Protected Overridable Sub OnUnhandledRequest(ByVal packet As lorvitroIPC.Packet)
        Raise_Message(New lorvitroMessage($"Warning: Unhandled request packet received from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msWarn))
        RaiseEvent Request(packet)
    End Sub
    ''' <summary>
    ''' Default fallback for responses: a warning, then the legacy Response event.
    ''' </summary>
    Protected Overridable Sub OnUnhandledResponse(ByVal packet As lorvitroIPC.Packet)
        Raise_Message(New lorvitroMessage($"Warning: Unhandled response packet received from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msWarn))
        RaiseEvent Response(packet)
    End Sub


    ' ================================================================================================================
    ' SERVER-CLIENT COMMUNICATIONS:
    ' Client methods sending requests to server
    ' then updating properites for newly created packets to provide read-only access to props
    ' ================================================================================================================

    Public Sub Request_Command_ControlMode(Optional ByVal respreq As Boolean = False)
        ' The request helpers all build an rqCommand with an empty parm. respreq is carried in the
        ' packet as the RespReq text element.
        _djslipc.SendRequest(New rqCommand(eStdCommand.cControlMode, "", respreq))
    End Sub
    Public Sub Request_Command_Exit(Optional ByVal respreq As Boolean = False)
        _djslipc.SendRequest(New rqCommand(eStdCommand.cExit, "", respreq))
    End Sub
    Public Sub Request_Command_Minimize(Optional ByVal respreq As Boolean = False)
        _djslipc.SendRequest(New rqCommand(eStdCommand.cMinimize, "", respreq))
    End Sub
    Public Sub Request_Command_Ready(Optional ByVal respreq As Boolean = False)
        _djslipc.SendRequest(New rqCommand(eStdCommand.cReady, "", respreq))
    End Sub
    Public Sub Request_Command_Reposition(Optional ByVal respreq As Boolean = False)
        _djslipc.SendRequest(New rqCommand(eStdCommand.cReposition, "", respreq))
    End Sub
    Public Sub Request_Command_Status(Optional ByVal respreq As Boolean = False)
        _djslipc.SendRequest(New rqCommand(eStdCommand.cStatus, "", respreq))
    End Sub
    ''' <summary>
    ''' The only standard command that carries a caller-supplied parameter.
    ''' </summary>
    Public Sub Request_Command_User(Optional ByVal parm As String = "", Optional ByVal respreq As Boolean = False)
        _djslipc.SendRequest(New rqCommand(eStdCommand.cUser, parm, respreq))
    End Sub
    ''' <summary>
    ''' A respreq of Nothing on a Boolean is False, so this overload defaults like the others.
    ''' </summary>
    Public Sub Request_DeviceCues(ByVal cues As clsShowCues, Optional ByVal respreq As Boolean = Nothing)
        Dim rqcues As New rqDeviceCues
        With rqcues
            .DeviceCues = cues
            .RespReq = respreq
        End With
        ' Wraps the cues into a new request object and delegates, so both overloads end in
        ' SendRequest.
        Request_DeviceCues(rqcues)
    End Sub
    Public Sub Request_DeviceCues(ByVal rqcues As rqDeviceCues)
        SendRequest(rqcues)
    End Sub
    ''' <summary>
    ''' Same wrapping pattern as the device cues overload, ending in a direct call to the pipe.
    ''' </summary>
    Public Sub Request_Scene(ByVal scene As clsScenes.clsScenesEntry, Optional ByVal respreq As Boolean = False)
        Dim rqscene As New rqScene
        With rqscene
            .Scene = scene
            .RespReq = respreq
        End With
        Request_Scene(rqscene)
    End Sub
    Public Sub Request_Scene(ByVal rqscene As rqScene)
        _djslipc.SendRequest(rqscene)
    End Sub
    ' ================================================================================================================
    ' SERVER-CLIENT COMMUNICATIONS:
    ' Response methods replying to requests from client
    ' then updating properites for newly created packets to provide read-only access to props
    ' ================================================================================================================
    Public Sub Respond_Command_Activate(ByVal windowname As String, Optional itarget As String = "")
        ' Always broadcasts to "*", with the window name sent as the command's Parm.
        _djslipc.SendResponse(New rsCommand(eStdCommand.cActivate, windowname), "*")
    End Sub
    ''' <summary>
    ''' Sent to every client unless a target name is given.
    ''' </summary>
    Public Sub Respond_Media(ByVal obj_media As lorvitroComm.rsMedia, Optional ByVal target As String = "*")
        SendResponse(obj_media, target)
    End Sub
    ''' <summary>
    ''' The caller must supply the target; "*" reaches every client, as in SendResponse.
    ''' </summary>
    Public Sub Respond_Message(ByVal rsmessage As rsMessage, ByVal itarget As String)
        _djslipc.SendResponse(rsmessage, itarget)
    End Sub

    ' ================================================================================================================
    ' Constructors & (Destructors) & Properties & Methods
    ' ================================================================================================================
    Public Sub New(ByVal diagmode As eDiagMode, ByVal realtimelogging As Boolean, Optional ByVal raiseTypedEvents As Boolean = False)
        ' The constructor only stores settings and creates the pipe object. No routing is
        ' type-specific and no realtime file exists until an Initialize overload runs.
        _diagmode = diagmode
        _outputfilewriting = realtimelogging      ' true if realtime messages should be written to file
        _raiseTypedEvents = raiseTypedEvents
        _diagModeInitialized = False
        _isRaisingMessage = False
        ' Setup the diagnostic routing
        _diagroute = New DiagRoute                ' create the factory default diagnostic routing
        ' Created here so that the DiagMode setter, status queries and the Initialize overloads
        ' have a pipe to call before it is connected.
        _djslipc = New lorvitroIPC
    End Sub

    ''' <summary>
    ''' Decides between typed comm_* events and legacy packet events for every incoming packet; it
    ''' is fixed at construction.
    ''' </summary>
    Private _raiseTypedEvents As Boolean = False
    Private _diagModeInitialized As Boolean = False
    Private _isRaisingMessage As Boolean = False
    ''' <summary>
    ''' _raiseLock guards _isRaisingMessage, _raisingThread and _raiseQueue together, so the checks
    ''' and updates in Raise_Message happen as one step.
    ''' </summary>
    Private ReadOnly _raiseLock As New Object
    Private ReadOnly _raiseQueue As New Queue(Of lorvitroMessage)
    ''' <summary>
    ''' Identifies the thread currently inside Raise_Message, so a nested call on that thread can be
    ''' told apart from a call from another thread.
    ''' </summary>
    Private _raisingThread As Threading.Thread

    ''' <summary>
    ''' Filled from the pipe during Initialize. They report the command-line diagnostic settings,
    ''' and Close also reads the file-writing flag.
    ''' </summary>
    Private _cachedCommandLineDiagMode As eDiagMode = eDiagMode.dmNormal
    Private _cachedCommandLineOutputFileWriting As Boolean = False

    ''' <summary>
    ''' Used as the application name on messages and as part of log file names. Each Initialize
    ''' overload overwrites it.
    ''' </summary>
    Private msgapp As String = "CommBase"
    ''' <summary>
    ''' Once set it is never cleared, so one error anywhere makes Close save the buffer.
    ''' </summary>
    Private _hasError As Boolean = False

    ''' <summary>
    ''' Returns dmNormal until an Initialize overload has read the pipe's command-line value.
    ''' </summary>
    Public ReadOnly Property CommandLine_DiagMode As eDiagMode
        Get
            Return _cachedCommandLineDiagMode
        End Get
    End Property
    Public ReadOnly Property CommandLine_OutputFileWriting As Boolean
        Get
            Return _cachedCommandLineOutputFileWriting
        End Get
    End Property

    ''' <summary>
    ''' Reads through to the pipe, so it needs _djslipc to be set.
    ''' </summary>
    Public ReadOnly Property Client_Launched As Boolean
        Get
            Return _djslipc.Client_Launched
        End Get
    End Property
    ''' <summary>
    ''' Indicates how verbose the client-server application diagnostics should be
    ''' should be only set - NOT read after being set 
    ''' if the underlying intraprocess communication pipe has to be set with a different verbose state
    ''' it's state will be read and updated accordingly
    ''' if the commandline has a different verbose state then client will initialise with greater verbose (ie; only from low to hig)
    ''' </summary>
    ''' <returns></returns>
    Public Property DiagMode As eDiagMode
        Get
            Return _diagmode
        End Get
        Set(ByVal value As eDiagMode)
            ' The setter also pushes the mode into the pipe object, so local filtering and the
            ' pipe's own mode change together.
            _diagmode = value
            _djslipc.DiagMode = value
            If Not _diagroute Is Nothing Then
                ' A realtime file is created only when verbose or trace output is routed to file
                ' and the mode is at least dmVerbose (8). With the dtClient and dtServer routes
                ' everything goes to events, so this never triggers.
                If _diagroute.VerboseTarget = lorvitroMessage.eMessageTarget.mtToFile OrElse
                    _diagroute.TraceTarget = lorvitroMessage.eMessageTarget.mtToFile Then
                    If _diagmode >= eDiagMode.dmVerbose Then SetOutputFile()
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' the current state of intercomm - currently running client-server or not running
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property State As lorvitroIPC.eState
        Get
            ' Falls back to eState.Error once the pipe has been released, for example after the
            ' last client disconnects.
            If Not _djslipc Is Nothing Then
                Return _djslipc.State
            End If
            Return lorvitroIPC.eState.Error
        End Get
    End Property
    ''' <summary>
    ''' Only the first call creates the file. Its name uses msgapp as it stands at that moment; for
    ''' example, the client Initialize calls it before renaming msgapp, giving "CommBase_" plus a
    ''' yyMMddHHmmss stamp and .csv.
    ''' </summary>
    Private Sub SetOutputFile()
        If _realtimefile Is Nothing Then _realtimefile = New lorvitroStack With {
                .OutputFile = clsMusicShow.MUSICSHOWLOGS & msgapp & "_" & Now.ToString("yyMMddHHmmss") & ".csv"
            }
    End Sub
    <Xml.Serialization.XmlIgnore>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            ' Builds a status block from this class's settings followed by the route and pipe
            ' status blocks.
            Dim istack As New lorvitroStack
            istack.Source = "lorvitroComm"

            With istack
                .PushSep("lorvitroComm", lorvitroStack.eSepType.maj)
                .PushStatus("DiagMode", DiagMode.ToString)
                .PushStatus("RaiseTypedEvents", _raiseTypedEvents.ToString)

                ' simultaneously push status of child objects
                .Push(_diagroute.Status)
                If Not _djslipc Is Nothing Then .Push(_djslipc.Status) Else .PushStatus("InterComm", "Not Initialized")
            End With
            Return istack
        End Get
    End Property
    Public Sub Close()
        If Not Stack Is Nothing Then
            ' The buffer is saved only if it holds messages and one of the following is true:
            ' realtime logging was requested, command-line file writing was set, the mode is
            ' verbose or higher, or an error was ever raised.
            If Stack.QueuedCount > 0 AndAlso (_outputfilewriting OrElse
               _cachedCommandLineOutputFileWriting OrElse _diagmode >= eDiagMode.dmVerbose OrElse _hasError) Then
                Save_Messages()
            End If
        End If

        ' The pipe is closed after the save, so Save_Messages' own confirmation line is raised
        ' while the pipe still exists.
        If Not _djslipc Is Nothing Then
            _djslipc.Close()
        End If
    End Sub
    ' ----------------------------------------------------------------------------------------------------------------
    ' Initialization methods
    ' Starts the IntraProcess Comunication with the server
    ' consists of a server, client and an inheriting client class
    ' lorvitroComm is a base class inherited by client classes
    ' use this class to overload the handling of intercomm requests.
    ' the underlying class instant can send requests to the server by calling SendRequest
    ' the inherited class (the one using lorvitroComm) can just call (of the inherited class)
    ' but if the server replies with a response, the response will be directed
    ' this class that is descended from a client - to the client variable (in the inherited class
    ' initialize - sets up a client.)
    ' without waiting for the server to start
    ' ----------------------------------------------------------------------------------------------------------------
    Public Sub Initialize(ByVal ihandle As IntPtr, ByVal clientname As String, ByVal servername As String,
                          Optional ByVal waitforserver As Boolean = False,
                          Optional ByVal ipctype As lorvitroIPC.eIPCType = lorvitroIPC.eIPCType.ptPipe,
                          Optional parentForm As System.Windows.Forms.Form = Nothing)

        ' This server name selects the log-client route: errors, verbose and trace go to file,
        ' while warnings and info go to events.
        If servername = "renneFen" Then
            _diagroute = New DiagRoute(eDiagType.dtLogClient)
        Else
            _diagroute = New DiagRoute(eDiagType.dtClient)
        End If

        ' The realtime file is created before the pipe starts, so messages raised during the
        ' pipe's start-up can be written to it.
        If _outputfilewriting Then SetOutputFile()

        ' The client passes its requested mode and file-writing flag to the pipe as a DiagRequest.
        _djslipc.Initialize(ihandle, clientname, servername, New lorvitroIPC.DiagRequest(_diagmode, _outputfilewriting),
                 waitforserver, ipctype)

        ' For example, client "a" and server "b" give msgapp "a_b".
        msgapp = clientname & "_" & servername ' set djslmessage app variable to a cocatenation of both names
        ' On the client side the command-line values are only cached. Unlike the server overload,
        ' they do not raise _diagmode here.
        _cachedCommandLineDiagMode = _djslipc.CommandLine_DiagMode
        _cachedCommandLineOutputFileWriting = _djslipc.CommandLine_OutputFileWriting

        ' From here on, Raise_Message filters and routes immediately instead of only buffering.
        _diagModeInitialized = True

        ' Defer buffered flush until the parent context window handle is completely loaded
        If Not parentForm Is Nothing Then
            ' Deferring through the form's message queue runs the flush after the form finishes
            ' loading, so Message handlers that touch its controls find them ready. BeginInvoke
            ' requires the form's handle to exist.
            parentForm.BeginInvoke(New Action(Sub()
                                                  FlushStartupEvents()
                                              End Sub))
        Else
            ' Without a form the buffered messages are replayed immediately on the calling thread.
            ProcessBufferedMessages()
        End If
    End Sub
    ''' <summary>
    ''' Server set-up. It uses the all-events server route and lets the command line raise the mode
    ''' before the pipe is started.
    ''' </summary>
    Public Sub Initialize(ByVal servername As String)
        _diagroute = New DiagRoute(eDiagType.dtServer)

        _cachedCommandLineDiagMode = _djslipc.CommandLine_DiagMode
        _cachedCommandLineOutputFileWriting = _djslipc.CommandLine_OutputFileWriting
        ' The mode can only be raised this way. For example, constructed at dmNormal with dmTrace
        ' on the command line gives dmTrace, while a dmNormal command line leaves dmVerbose
        ' unchanged.
        If _cachedCommandLineDiagMode > _diagmode Then _diagmode = _cachedCommandLineDiagMode
        ' Either the constructor flag or the command-line flag is enough to start the realtime
        ' file.
        If _outputfilewriting OrElse _cachedCommandLineOutputFileWriting Then
            SetOutputFile()
        End If

        ' Uses the possibly raised mode through the DiagMode getter.
        _djslipc.Initialize(servername, DiagMode)
        msgapp = servername ' set djslmessage app variable to the name of the server serving client classes
        _diagModeInitialized = True
        ' The server has no deferred-flush option, so buffered messages are replayed as soon as
        ' set-up ends.
        ProcessBufferedMessages()
    End Sub

    ''' <summary>
    ''' server-client communications
    ''' Send interrequest to the server
    ''' </summary>
    ''' <param name="irequest"></param>
    ''' <remarks>
    ''' THIS FUNCTION is meant to be private but api must allow clientside to call sendrequest to server
    ''' </remarks>
    Public Sub SendRequest(ByVal irequest As Object)
        ' Public pass-through to the pipe. The request helpers above also go through this method
        ' or call the pipe directly.
        _djslipc.SendRequest(irequest)
    End Sub
    ''' <summary>
    ''' Server-client communications
    ''' Sends response to client identified by its handle or "*" for all clients
    ''' </summary>
    ''' <param name="iresponse">inteface to contain xml data to safely transmitt object between processes</param>
    ''' <param name="client">"*" for all clients - or string that matches the window handle of a specific clent</param>
    ''' <remarks></remarks>
    Public Sub SendResponse(ByVal iresponse As Object, Optional ByVal client As String = "*")
        ' The client argument is passed unchanged to the pipe.
        _djslipc.SendResponse(iresponse, client)
    End Sub

    ''' <summary>
    ''' Sets the UI button to show the current diagnostic mode, optionally cycling the mode first
    ''' </summary>
    ''' <param name="button">UI button object that displays the current verbose state</param>
    ''' <param name="increment">Indicates whether the diagnostic mode should be incremented:default is false:not incremented</param>
    ''' <remarks>
    ''' if increment is false then the UI button is set based on the current mode-no changes to be made
    ''' </remarks>
    Public Sub SetVerboseButtonState(ByVal button As Button, Optional ByVal increment As Boolean = False)
        ' Cycles N to V to T and back to N; any other value resets to Normal. Changes go through
        ' the DiagMode setter, so the pipe and the realtime file follow.
        If increment Then
            Select Case DiagMode
                Case eDiagMode.dmNormal : DiagMode = eDiagMode.dmVerbose
                Case eDiagMode.dmVerbose : DiagMode = eDiagMode.dmTrace
                Case eDiagMode.dmTrace : DiagMode = eDiagMode.dmNormal
                Case Else : DiagMode = eDiagMode.dmNormal
            End Select
            Raise_Message(New lorvitroMessage("diag mode set to " & DiagMode.ToString & " by button"))
        End If
        ' The button only reflects the mode, with a letter and colour per level; an unknown value
        ' shows "?".
        Select Case DiagMode
            Case eDiagMode.dmNormal
                button.Text = "N"
                button.BackColor = SystemColors.Control
                button.ForeColor = SystemColors.ControlText
            Case eDiagMode.dmVerbose
                button.Text = "V"
                button.BackColor = System.Drawing.Color.LightGreen
                button.ForeColor = System.Drawing.Color.Gray
            Case eDiagMode.dmTrace
                button.Text = "T"
                button.BackColor = System.Drawing.Color.LightPink
                button.ForeColor = System.Drawing.Color.DarkGray
            Case Else
                button.Text = "?"
        End Select
    End Sub

    ' ================================================================================================================
    ' Supporting utility classes
    ' ================================================================================================================
    Private Sub ProcessBufferedMessages()
        ' The stack is copied, cleared and then refilled from the copy in the same order. Each
        ' message is filtered against the current mode and, like in Raise_Message, pushed to the
        ' realtime file and raised as an event if its target allows.
        If Not Stack Is Nothing AndAlso Stack.QueuedCount > 0 Then
            Dim messages = Stack(False).ToList()
            FlushStack()
            For Each msg In messages
                ' For example, a message buffered at verbose severity is discarded here when the
                ' final mode is dmNormal.
                If msg.Severity <= _diagmode Then
                    Push(msg)

                    If Not _realtimefile Is Nothing Then _realtimefile.Push(msg)
                    If msg.Target = lorvitroMessage.eMessageTarget.mtToEvent Then RaiseEvent Message(msg)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Public entry point so the deferred BeginInvoke call, or a caller, can trigger the replay.
    ''' </summary>
    Public Sub FlushStartupEvents()
        ProcessBufferedMessages()
    End Sub

    ''' <summary>
    ''' Holds one target per severity level. Raise_Message reads it for each message, and the
    ''' DiagMode setter and the status output also read it.
    ''' </summary>
    Private Class DiagRoute
        Public Sub New()
            ErrorTarget = lorvitroMessage.eMessageTarget.mtToFile
            WarnTarget = lorvitroMessage.eMessageTarget.mtToFile
            InfoTarget = lorvitroMessage.eMessageTarget.mtToFile
            VerboseTarget = lorvitroMessage.eMessageTarget.mtToFile
            TraceTarget = lorvitroMessage.eMessageTarget.mtToFile
        End Sub
        ''' <summary>
        ''' A value outside the three eDiagType cases leaves every target at its default, the enum's
        ''' zero value.
        ''' </summary>
        Public Sub New(ByVal diagtype As eDiagType)
            Select Case diagtype
                ' The log client sends only warnings and info to events. Errors, verbose and trace
                ' lines go to file.
                Case eDiagType.dtLogClient
                    ErrorTarget = lorvitroMessage.eMessageTarget.mtToFile
                    WarnTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    InfoTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    VerboseTarget = lorvitroMessage.eMessageTarget.mtToFile
                    TraceTarget = lorvitroMessage.eMessageTarget.mtToFile
                ' Client and server routes are identical, sending every level to events.
                Case eDiagType.dtClient
                    ErrorTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    WarnTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    InfoTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    VerboseTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    TraceTarget = lorvitroMessage.eMessageTarget.mtToEvent
                Case eDiagType.dtServer
                    ErrorTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    WarnTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    InfoTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    VerboseTarget = lorvitroMessage.eMessageTarget.mtToEvent
                    TraceTarget = lorvitroMessage.eMessageTarget.mtToEvent
            End Select
        End Sub
        Public Property ErrorTarget As lorvitroMessage.eMessageTarget
        Public Property InfoTarget As lorvitroMessage.eMessageTarget
        Public Property TraceTarget As lorvitroMessage.eMessageTarget
        Public Property VerboseTarget As lorvitroMessage.eMessageTarget
        Public Property WarnTarget As lorvitroMessage.eMessageTarget
        ''' <summary>
        ''' Lists all five targets for status displays.
        ''' </summary>
        Public ReadOnly Property Status As lorvitroStack
            Get
                Dim istack As New lorvitroStack
                istack.Source = "DiagRoute"
                With istack
                    .PushSep("DiagRoute", lorvitroStack.eSepType.maj)
                    .PushStatus("errortarget", ErrorTarget.ToString)
                    .PushStatus("infotarget", InfoTarget.ToString)
                    .PushStatus("tracetarget", TraceTarget.ToString)
                    .PushStatus("verbosetarget", VerboseTarget.ToString)
                    .PushStatus("warntarget", WarnTarget.ToString)
                End With
                Return istack
            End Get
        End Property
    End Class

    ' ================================================================================================================
    ' XML - STRUCTURED MESSAGES TO xeq.dll
    ' ================================================================================================================

    <Xml.Serialization.XmlRoot("rqCommand")>
    Public Class rqCommand
        Inherits lorvitroBase

        ''' <summary>
        ''' The XML root name, used as the element and type name in packets.
        ''' </summary>
        Public Const XMLHEADER = "rqCommand"
        ''' <summary>
        ''' The parameterless constructor is the one the XML serializer uses. It sets the default
        ''' request flag and the internal type tag.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            RespReq = False
            _reqtype = eStdReqType.rqCommand
            XMLFile = ""
        End Sub
        ''' <summary>
        ''' Chains to the parameterless constructor first, so the type tag and XMLFile defaults are
        ''' set before the command fields.
        ''' </summary>
        Public Sub New(ByVal command As eStdCommand, Optional ByVal parm As String = "", Optional ByVal respreq As Boolean = False)
            Me.New
            Me.Command = command
            Me.Parm = parm
            Me.RespReq = respreq
        End Sub

        ''' <summary>
        ''' Private and ignored by the serializer. It only appears in DisplayString.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Private _reqtype As eStdReqType        ' enum to identifying the class instance for the de-serialization process

        <Xml.Serialization.XmlElement("Command", Order:=1)>
        Public Property Command As eStdCommand

        <Xml.Serialization.XmlElement("Parm", Order:=2)>
        Public Property Parm As String

        ''' <summary>
        ''' RespReq travels as text. Any value Boolean.TryParse rejects leaves RespReq unchanged,
        ''' which is False for a freshly deserialized object.
        ''' </summary>
        <Xml.Serialization.XmlElement("RespReq", Order:=3)>
        Public Property RespReqString As String
            Get
                Return RespReq.ToString
            End Get
            Set(ByVal ibool As String)
                Dim obool As Boolean
                If Boolean.TryParse(ibool, obool) Then
                    RespReq = obool
                End If
            End Set
        End Property
        ''' <summary>
        ''' The serializer reads and writes this only through RespReqString.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property RespReq As Boolean

        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property DisplayString As String
            Get
                Return "reqtype(" & _reqtype.ToString & ") command(" & Command.ToString & ") parm(" & Parm & ") respreq(" & RespReq.ToString & ")"
            End Get
        End Property

        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property ParmCheck(ByVal Parm As String) As Boolean
            Get
                ' Case-insensitive prefix test. For example, with Parm "Volume 5",
                ' ParmCheck("vol") is True and ParmCheck("vo5") is False. An empty argument always
                ' matches.
                Return Me.Parm.ToUpper.StartsWith(Parm.ToUpper)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim istack As New lorvitroStack("rqCommand Status")
                With istack
                    .Push("Command:" & Command.ToString)
                    .Push("Parm:" & Parm)
                    .Push("RespReq:" & RespReq.ToString)
                End With
                Return istack
            End Get
        End Property

        ''' <summary>
        ''' Not serialized; the constructor sets it to an empty string.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property XMLFile As String
    End Class

    <Xml.Serialization.XmlRoot("rqDeviceCues")>
    Public Class rqDeviceCues
        Inherits lorvitroBase

        Public Const XMLHEADER = "rqDeviceCues"

        ''' <summary>
        ''' Starts with an empty cue set so ChildStatus and callers have an object before any data
        ''' is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            RespReq = False
            _reqtype = eStdReqType.rqDeviceCues
            DeviceCues = New clsShowCues
        End Sub
        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim istack As New lorvitroStack
                With istack
                    .Source = XMLHEADER
                    .PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                    If Not DeviceCues Is Nothing Then .Push(DeviceCues.Status)
                End With
                Return istack
            End Get
        End Property
        <Xml.Serialization.XmlIgnore>
        Private _reqtype As eStdReqType        '  to identifying the class instance for the de-serialization process
        <Xml.Serialization.XmlElement("DeviceCues", Order:=1)>
        Public Property DeviceCues As clsShowCues
        ''' <summary>
        ''' Unlike rqCommand, RespReq is serialized directly as a Boolean element here.
        ''' </summary>
        <Xml.Serialization.XmlElement("RespReq", Order:=2)>
        Public Property RespReq As Boolean
    End Class


    <Xml.Serialization.XmlRoot("rqScene")>
    Public Class rqScene
        Inherits lorvitroBase

        Public Const XMLHEADER = "rqScene"

        ''' <summary>
        ''' Same pattern as rqDeviceCues: a blank scene entry and RespReq False until set.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            RespReq = False
            _reqtype = eStdReqType.rqScene
            Scene = New clsScenes.clsScenesEntry
        End Sub
        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim istack As New lorvitroStack
                With istack
                    .Source = XMLHEADER
                    .PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                    If Not Scene Is Nothing Then .Push(Scene.Status)
                End With
                Return istack
            End Get
        End Property
        <Xml.Serialization.XmlIgnore>
        Private _reqtype As eStdReqType        '  to identifying the class instance for the de-serialization process
        <Xml.Serialization.XmlElement("Scene", Order:=1)>
        Public Property Scene As clsScenes.clsScenesEntry
        <Xml.Serialization.XmlElement("RespReq", Order:=2)>
        Public Property RespReq As Boolean
    End Class

    <Xml.Serialization.XmlRoot("rsCommand")>
    Public Class rsCommand
        Inherits lorvitroBase

        Public Const XMLHEADER = "rsCommand"
        ''' <summary>
        ''' Mirrors rqCommand. Command and Parm are serialized, and RespReq goes through its text
        ''' property.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            RespReq = False
            _rsptype = eStdRspType.rsCommand
            XMLFile = ""
        End Sub
        Public Sub New(ByVal command As eStdCommand, Optional ByVal parm As String = "", Optional ByVal respreq As Boolean = False)
            Me.New
            Me.Command = command
            Me.Parm = parm
            Me.RespReq = respreq
        End Sub

        <Xml.Serialization.XmlElement("Command", Order:=1)>
        Public Property Command As eStdCommand

        <Xml.Serialization.XmlElement("Parm", Order:=2)>
        Public Property Parm As String

        ''' <summary>
        ''' Same text round trip as rqCommand: unparseable input keeps the current RespReq.
        ''' </summary>
        <Xml.Serialization.XmlElement("RespReq", Order:=3)>
        Public Property RespReqString As String
            Get
                Return RespReq.ToString
            End Get
            Set(ByVal ibool As String)
                Dim obool As Boolean
                If Boolean.TryParse(ibool, obool) Then
                    RespReq = obool
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim istack As New lorvitroStack
                With istack
                    .PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                    .PushStatus("Command", Command.ToString)
                    .PushStatus("Parm", Parm)
                End With
                Return istack
            End Get
        End Property

        <Xml.Serialization.XmlIgnore>
        Public Property RespReq As Boolean

        ''' <summary>
        ''' Private and only read by DisplayString.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Private _rsptype As eStdRspType        '  to identifying the class instance for the de-serialization process
        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property DisplayString As String
            Get
                Return "rsptype(" & _rsptype.ToString & ") command(" & Command.ToString & ") parm(" & Parm & ")  respreq(" & RespReq.ToString & ")"
            End Get
        End Property

        <Xml.Serialization.XmlIgnore>
        Public Property XMLFile As String

    End Class

    <Xml.Serialization.XmlRoot("rsMedia")>
    Public Class rsMedia
        Inherits lorvitroBase

        Public Const XMLHEADER = "rsMedia"

        ''' <summary>
        ''' The defaults are the values a receiver sees for any field the sender leaves unset: a
        ''' zero snap, "undefined" texts, -1 for duration and position, and Undefined play state.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Snap = New clsSnap(New Point(0, 0), New Size(0, 0))
            WMPMedia = "clip undefined"
            WMPStatus = "description undefined"
            WMPDuration = -1
            WMPDurationString = "duration string undefined"
            WMPVisible = False
            WMPPos = -1
            WMPPlayState = eMediaState.Undefined
            _RspType = eStdRspType.rsMedia
        End Sub

        ''' <summary>
        ''' Carries a window position and size. Point and Size fields are not serialized themselves;
        ''' four integer properties expose them to the XML serializer.
        ''' </summary>
        <Xml.Serialization.XmlType("clsSnap")>
        Public Class clsSnap
            Inherits lorvitroBase

            <Xml.Serialization.XmlIgnore>
            Public Overrides ReadOnly Property ChildStatus As lorvitroStack
                Get
                    Dim istack As New lorvitroStack
                    istack.Source = "valrebex_comm-rsmedia-clssnap"
                    istack.PushStatus("snap", DisplayString)
                    Return istack
                End Get
            End Property
            Public Sub New()
                MyBase.New()
            End Sub
            ''' <summary>
            ''' Stores the given point and size unchanged.
            ''' </summary>
            Public Sub New(ByVal point As Point, ByVal size As Size)
                MyBase.New() : Me.point = point : Me.size = size
            End Sub
            ''' <summary>
            ''' Takes the form's current size and location.
            ''' </summary>
            Public Sub New(ByVal frm As Form)
                MyBase.New() : Me.size = frm.Size : Me.point = frm.Location
            End Sub
            ''' <summary>
            ''' Parses "x,y,w,h". For example, "10,20,300,200" gives point (10,20) and size 300x200.
            ''' Text with a different number of parts leaves everything at zero.
            ''' </summary>
            Public Sub New(ByVal istr As String)
                MyBase.New()
                If istr <> "" Then
                    Dim s() As String = Split(istr, ",")
                    If s.GetUpperBound(0) = 3 Then
                        ' A conversion failure is swallowed and keeps whatever was already set.
                        ' For example, "10,20,abc,5" gives X 10, Y 20 and a zero size.
                        Try
                            point.X = CInt(s(0))
                            point.Y = CInt(s(1))
                            size.Width = CInt(s(2))
                            size.Height = CInt(s(3))
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End Sub


            ''' <summary>
            ''' Two snaps are equal when both point and size match. Anything that is not a clsSnap
            ''' is unequal.
            ''' </summary>
            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Dim snap As clsSnap = TryCast(obj, clsSnap)
                If snap Is Nothing Then Return False
                Return Me.size = snap.size AndAlso Me.point = snap.point
            End Function

            ''' <summary>
            ''' Each of these properties reads or writes one member of the point or size field,
            ''' which is what the XML element order 1 to 4 records.
            ''' </summary>
            <Xml.Serialization.XmlElement("PointX", Order:=1)>
            Public Property PointX As Integer
                Get
                    Return point.X
                End Get
                Set(value As Integer)
                    point.X = value
                End Set
            End Property
            <Xml.Serialization.XmlElement("PointY", Order:=2)>
            Public Property PointY As Integer
                Get
                    Return point.Y
                End Get
                Set(value As Integer)
                    point.Y = value
                End Set
            End Property
            <Xml.Serialization.XmlElement("SizeW", Order:=3)>
            Public Property SizeW As Integer
                Get
                    Return size.Width
                End Get
                Set(value As Integer)
                    size.Width = value
                End Set
            End Property
            <Xml.Serialization.XmlElement("SizeH", Order:=4)>
            Public Property SizeH As Integer
                Get
                    Return size.Height
                End Get
                Set(value As Integer)
                    size.Height = value
                End Set
            End Property
            ''' <summary>
            ''' Produces the same comma-separated form that the string constructor parses.
            ''' </summary>
            <Xml.Serialization.XmlIgnore>
            Public ReadOnly Property AsString As String
                Get
                    Return point.X.ToString & "," & point.Y.ToString & "," & size.Width.ToString & "," & size.Height.ToString
                End Get
            End Property
            <Xml.Serialization.XmlIgnore>
            Public ReadOnly Property DisplayString As String
                Get
                    Return "point(" & point.ToString & ") size(" & size.ToString & ")"
                End Get
            End Property
            '-----------------------------------------------------------------------------------------------------------
            ' Fields
            '-----------------------------------------------------------------------------------------------------------
            <Xml.Serialization.XmlIgnore> Public point As Point = New Point(0, 0)
            ''' <summary>
            ''' Point and Size are structures, so the property setters above change these fields in
            ''' place.
            ''' </summary>
            <Xml.Serialization.XmlIgnore> Public size As Size = New Size(0, 0)
        End Class

        ''' <summary>
        ''' The constructor always assigns a snap, so DisplayString and ChildStatus can read it. A
        ''' deserialized object needs the clsSnap element for the same guarantee.
        ''' </summary>
        <Xml.Serialization.XmlElement("clsSnap", Order:=1)>
        Public Property Snap As clsSnap
        <Xml.Serialization.XmlElement("WMPMedia", Order:=2)>
        Public Property WMPMedia As String
        <Xml.Serialization.XmlElement("WMPStatus", Order:=3)>
        Public Property WMPStatus As String
        <Xml.Serialization.XmlElement("WMPDuration", Order:=4)>
        Public Property WMPDuration As Double
        <Xml.Serialization.XmlElement("WMPDurationString", Order:=5)>
        Public Property WMPDurationString As String
        <Xml.Serialization.XmlElement("WMPVisible", Order:=6)>
        Public Property WMPVisible As Boolean
        <Xml.Serialization.XmlElement("WMPPos", Order:=7)>
        Public Property WMPPos As Double
        <Xml.Serialization.XmlElement("WMPPlayState", Order:=8)>
        Public Property WMPPlayState As eMediaState
        <Xml.Serialization.XmlIgnore>
        Private _duration As Decimal

        ''' <summary>
        ''' The label "hidden" shows WMPVisible's value.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property DisplayString As String
            Get
                Return "hidden(" & WMPVisible.ToString & ") clip(" & WMPMedia & ") pos(" & WMPPos.ToString & ") dur(" & WMPDuration.ToString & ") durstr(" & WMPDurationString & ")" &
                       " state(" & WMPPlayState.ToString & ") desc(" & WMPStatus & ") snap(" & Snap.DisplayString & ")"
            End Get
        End Property

        ' --------------------------------------------
        ' Outputs comm to the master control monitor
        ' --------------------------------------------
        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                ' Lists every media field on its own line, with the snap's status block inserted
                ' before the play state.
                Dim istack As New lorvitroStack
                istack.Push("valrebex_comm rsmedia status")
                istack.Push("clip:" & WMPMedia)
                istack.Push("description:" & WMPStatus)
                istack.Push("duration:" & WMPDuration.ToString)
                istack.Push("durationstring:" & WMPDurationString)
                istack.Push("hidden:" & WMPVisible.ToString)
                istack.Push("pos:" & WMPPos.ToString)
                istack.Push(Snap.Status)
                istack.Push("state:" & WMPPlayState.ToString)
                Return istack
            End Get
        End Property

        ''' <summary>
        ''' Private and not used by any member shown.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Private _RspType As eStdRspType        '  to identifying the class instance for the de-serialization process
    End Class

    <Xml.Serialization.XmlRoot("rsMessage")>
    Public Class rsMessage
        Inherits lorvitroBase

        Public Const XMLHEADER = "rsMessage"

        ''' <summary>
        ''' The parameterless constructor is used by the XML serializer. Message and Parm stay
        ''' Nothing until set.
        ''' </summary>
        Public Sub New()
            _rspType = eStdRspType.rsMessage
            XMLFile = ""
        End Sub
        Public Sub New(ByVal message As String)
            _rspType = eStdRspType.rsMessage
            XMLFile = "" : Me.Message = message
        End Sub

        ''' <summary>
        ''' No element order is given here, unlike the other packet classes.
        ''' </summary>
        <Xml.Serialization.XmlElement("Message")>
        Public Property Message As String
        <Xml.Serialization.XmlElement("Parm")>
        Public Property Parm As String

        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim istack As New lorvitroStack
                istack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                istack.PushStatus("Message", Message)
                istack.PushStatus("Parm", Parm)
                Return istack
            End Get
        End Property

        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property DisplayString As String
            Get
                Return "resptype(" & _rspType.ToString & ") message(" & Message & ") parm(" & Parm & ")"
            End Get
        End Property

        ''' <summary>
        ''' Not serialized; both constructors set it to an empty string.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property XMLFile As String

        <Xml.Serialization.XmlIgnore>
        Private _rspType As eStdRspType        '  to identifying the class instance for the de-serialization process
    End Class
End Class
