' Connects a client process to a server process by exchanging XML-serialized Packet objects,
' either over named pipes or over shared memory guarded by a named event and mutex. A client calls
' the first Initialize, which starts its own receiver. It then either registers by sending a
' Register packet or launches the server executable with its partner record written on the command
' line. A server calls the second Initialize, which reads that command line, registers the
' launching client and starts its receiver. Incoming text is read on a BackgroundWorker thread,
' handed back through ProgressChanged, deserialized into a Packet and dispatched by
' Packet_Handler, while outgoing packets go through Send and diagnostics from every nested class
' pass the DiagMode filter in Raise_Messages.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Pipes
Imports System.IO.MemoryMappedFiles
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading
Imports System.Xml.Serialization

''' <summary>
''' Holds one side of the link. MyRole describes this process, Server is the partner a client talks
''' to, and Clients holds the partners a server has registered, keyed by Name.
''' </summary>
Public Class lorvitroIPC
    Inherits lorvitroBase

    ''' <summary>
    ''' Chooses the transport. Values start at 1, so 0 is not a member. ptPipe is the default
    ''' wherever no choice is made, and the member name is passed as text on a launched server's
    ''' command line.
    ''' </summary>
    Public Enum eIPCType
        ptPipe = 1
        ptSharedMemory = 2
    End Enum

    ''' <summary>
    ''' Carried in every Packet. Register and Deregister change the server's client table, and
    ''' Request and Response are handed to the host through events. Any other value, TestingXML
    ''' included, is only logged as unknown by Packet_Handler.
    ''' </summary>
    Public Enum ePacketType
        [Error] = 0
        Register
        Request
        Response
        Deregister
        TestingXML
    End Enum 'packet

    ''' <summary>
    ''' Error is 0, Client 1 and Server 2. Partner.CommandString writes these integers, not the
    ''' names, and the string constructor of Partner parses them back.
    ''' </summary>
    Public Enum eRole
        [Error] = 0
        Client
        Server
    End Enum

    ''' <summary>
    ''' Pending is the first member and so the default of a new Partner. Active is set once a
    ''' receiver is running or the server process has been found.
    ''' </summary>
    Public Enum eState
        Pending
        [Error]
        Active
    End Enum 'state

    ''' <summary>
    ''' Raised only from Client_Register, when a registering client asks for a higher diagnostic
    ''' mode than the current one or for output file writing.
    ''' </summary>
    Public Event DiagReq(ByVal diagrequest As lorvitroIPC.DiagRequest)
    ''' <summary>
    ''' Carries the diagnostics that passed the DiagMode filter in Raise_Messages, plus
    ''' deserialization failure stacks that are raised directly without that filter.
    ''' </summary>
    Public Event Messages(ByVal stack As lorvitroMessages)
    ''' <summary>
    ''' Raised by Client_Check after a client-launched server has found no live clients and closed
    ''' its receiver.
    ''' </summary>
    Public Event No_Clients()
    ''' <summary>
    ''' Request_Received and Response_Received hand a parsed packet to the host from Packet_Handler.
    ''' Which one fires depends only on the packet's PacketType.
    ''' </summary>
    Public Event Request_Received(ByVal packet As lorvitroIPC.Packet)
    Public Event Response_Received(ByVal packet As lorvitroIPC.Packet)

    ''' <summary>
    ''' Separates the six fields of Partner.CommandString. Chr(1) does not print, so SepToStr shows
    ''' it as PARTNERSTR in log text.
    ''' </summary>
    Public Shared ReadOnly PARTNERSEP As String = Chr(1)
    Public Const MESSAGESOURCE As String = "InterComm"
    Public Const PARTNERSTR As String = "[partnersep]"
    ''' <summary>
    ''' Splits the client(|...|/client) section of a server's command line, and Client_Register
    ''' takes the partner record from the second piece.
    ''' </summary>
    Public Const CMDSEP As String = "|"
    Public Const CMDSTR As String = "[cmdsep]"
    ''' <summary>
    ''' CMDHEADER and CMDFOOTER bracket the partner record on the command line. CommandLine_DiagMode
    ''' and CommandLine_OutputFileWriting also require both of them before they read their tokens.
    ''' </summary>
    Private Const CMDHEADER As String = "client("
    Private Const CMDFOOTER As String = "/client)"
    ''' <summary>
    ''' Start_Server places this first in the arguments. Client_Launched searches for it
    ''' case-insensitively anywhere on the command line.
    ''' </summary>
    Private Const CLIENTLAUNCHEDTAG As String = "CLIENT_LAUNCHED"
    ''' <summary>
    ''' Server-only timer that drives Client_Check. It is created only for a client-launched server.
    ''' </summary>
    Private WithEvents ClientChecker As WinEnviron.Timer
    ''' <summary>
    ''' Created only by the server Initialize, so it is Nothing on a client. Client_Count removes
    ''' dead partners from it.
    ''' </summary>
    Private Clients As Dictionary(Of String, Partner)
    Public MyRole As Partner
    ''' <summary>
    ''' Receiver and Sender serve pipes, while ShmReceiver and ShmSender serve shared memory. Only
    ''' the pair matching _ipcType is created, and WithEvents lets the handlers below follow
    ''' whichever object is currently assigned.
    ''' </summary>
    Private WithEvents Receiver As PipeIn
    Private WithEvents Sender As PipeOut
    Private Server As Partner
    ''' <summary>
    ''' Client-only timer, made when the server was launched without waiting. serverchecker_tick
    ''' drops it once the server is found.
    ''' </summary>
    Private WithEvents ServerChecker As WinEnviron.Timer
    Private WithEvents ShmReceiver As ShmIn
    Private WithEvents ShmSender As ShmOut
    Private _ipcType As eIPCType = eIPCType.ptPipe
    ''' <summary>
    ''' Threshold used by Raise_Messages. A client takes it from its DiagRequest, and a server takes
    ''' it from its Initialize argument.
    ''' </summary>
    Private _DiagMode As lorvitroComm.eDiagMode

    ''' <summary>
    ''' CallerMemberName fills callerMember with the calling method's name, so each message is
    ''' tagged with its origin without passing it by hand. The single message then goes through the
    ''' same DiagMode filter as the stacks from child objects.
    ''' </summary>
    Private Sub Raise_Message(ByVal messageText As String, ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity, ByVal type As lorvitroMessages.lorvitroMessage.eMessageType, <CallerMemberName> Optional ByVal callerMember As String = "")
        Dim imessages As lorvitroMessages = VerboseMessages(callerMember)
        imessages.Store(messageText, severity, type, callerMember)
        Raise_Messages(imessages)
    End Sub

    Private Sub Raise_Messages(stack As lorvitroMessages)
        Dim diag As New lorvitroComm.DiagRoute
        Dim tstack As lorvitroMessages = TraceMessages("Raise_Messages")
        Dim message As lorvitroMessages.lorvitroMessage

        ' A message is copied into the fresh trace stack only when DiagRoute.RouteMode accepts it
        ' for the current DiagMode. The event is skipped when none pass, so listeners never
        ' receive an empty stack.
        For Each message In stack
            If diag.RouteMode(DiagMode, message) Then
                tstack.Chain(message, "Raise_Messages")
            End If
        Next
        If tstack.Count > 0 Then
            RaiseEvent Messages(tstack)
        End If
    End Sub


    ''' <summary>
    ''' Client_Count inside Client_Check does the liveness test, so each tick can remove dead
    ''' clients and may close the server.
    ''' </summary>
    Private Sub clientchecker_tick() Handles ClientChecker.Tick
        Client_Check()
    End Sub

    ''' <summary>
    ''' Both receivers raise Packet only after a successful deserialization, so the packet here
    ''' always has a parsed PacketType. Register and Deregister touch Clients, which exists only on
    ''' a server.
    ''' </summary>
    Private Sub Packet_Handler(ByVal packet As Packet) Handles Receiver.Packet, ShmReceiver.Packet
        Dim property_messages As String = "sourcepartner:" & packet.SourcePartner.Name

        Select Case packet.PacketType
            Case ePacketType.Deregister
                Raise_Message(property_messages & " type:deregister - calling client_deregister with packet parm", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                Client_Deregister(packet)

            Case ePacketType.Register
                Raise_Message(property_messages & " type: register - calling client_register with packet parm", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                Client_Register(packet)

            Case ePacketType.Request
                Raise_Message(property_messages & " type:request - raising event request_received with packet parm", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                RaiseEvent Request_Received(packet)

            Case ePacketType.Response
                Raise_Message(property_messages & " type:response - raising event response_received with packet parm", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                RaiseEvent Response_Received(packet)

            ' TestingXML and Error arrive here and are only logged, together with the packet's
            ' DisplayString.
            Case Else
                Raise_Message(property_messages & " type:unknown - packet type " & packet.DisplayString, lorvitroMessages.lorvitroMessage.eSeverity.msError, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        End Select
    End Sub

    ''' <summary>
    ''' Stacks from child objects are not raised directly. They pass through Raise_Messages, so the
    ''' pipe and shared memory classes follow this object's DiagMode.
    ''' </summary>
    Private Sub Pipe_Messages_Handler(stack As lorvitroMessages) Handles Receiver.Messages, Sender.Messages, ShmReceiver.Messages, ShmSender.Messages
        Raise_Messages(stack)
    End Sub

    ''' <summary>
    ''' Server_Active blocks for up to 2500 ms on each tick while the server is absent. Once it
    ''' succeeds, the timer is disabled and released; because the field is WithEvents, assigning
    ''' Nothing also detaches this handler.
    ''' </summary>
    Private Sub serverchecker_tick() Handles ServerChecker.Tick
        If Server_Active() Then
            ServerChecker.Enabled = False
            ServerChecker = Nothing
        End If
    End Sub


    <XmlIgnore>
    Public Shadows ReadOnly Property Status As lorvitroMessages
        Get
            Dim imessages As lorvitroMessages = StatusMessages("Status")

            With imessages
                .Source = "lorvitroIPC_" & MyRole.Name
                .StoreSep("lorvitroIPC status", "Status")
                .StoreTitled("diagmode", DiagMode.ToString, "Status")
                .StoreTitled("ipctype", _ipcType.ToString, "Status")
                .Chain(MyRole.Status, "Status")

                ' Only one receiver kind exists at a time, so the pipe receiver is checked first
                ' and shared memory second.
                If Not (Receiver Is Nothing) Then
                    .Chain(Receiver.Status, "Status")
                ElseIf Not (ShmReceiver Is Nothing) Then
                    .Chain(ShmReceiver.Status, "Status")
                Else
                    .Store("receiver Not instantiated", "Status")
                End If

                If MyRole.Role = eRole.Client Then
                    .StoreSep("client specific role info", "Status")
                    .StoreTitled("server", Server.Name, "Status")
                    .StoreTitled("serverstate", Server.State.ToString, "Status")
                    .StoreTitled("serverhandle", Server.Handle.ToString, "Status")
                    .StoreTitled("serverpid", Server.Pid.ToString, "Status")
                    If Not (ServerChecker Is Nothing) Then
                        .StoreTitled("ServerChecker Timer", ServerChecker.Enabled.ToString, "Status")
                    Else
                        .StoreTitled("ServerChecker Timer", "Not instantiated", "Status")
                    End If
                End If

                If MyRole.Role = eRole.Server Then
                    .StoreSep("server specific role info", "Status")
                    .StoreTitled("client_launched", Client_Launched.ToString, "Status")
                    ' The command line is shown with Chr(1) replaced, because the partner record
                    ' sits inside it.
                    .StoreTitled("command line", SepToStr(Environment.CommandLine), "Status")
                    If Not (ClientChecker Is Nothing) Then
                        .StoreTitled("ClientChecker Timer", ClientChecker.Enabled.ToString, "Status")
                    Else
                        .StoreTitled("ClientChecker Timer", "Not instantiated", "Status")
                    End If
                    ' Reading Client_Count prunes dead clients as a side effect, so asking for
                    ' status can shrink the client table.
                    .StoreTitled("client count", Client_Count.ToString, "Status")
                    If Client_Count > 0 Then
                        .Chain(ClientList, "Status")
                    End If
                End If
            End With

            Return imessages
        End Get
    End Property

    ''' <summary>
    ''' Numbers the clients from 0 in dictionary enumeration order, each followed by that partner's
    ''' own Status. Unlike Client_Count it removes nothing, and because Clients exists only on a
    ''' server, it serves only the server role.
    ''' </summary>
    Public ReadOnly Property ClientList As lorvitroMessages
        Get
            Dim imessages As lorvitroMessages = GeneralMessages("ClientList")
            Dim cnt As Integer = -1

            imessages.StoreSep("clients", "ClientList")
            For Each check In Clients
                cnt += 1
                imessages.Store("client " & cnt.ToString, "ClientList")
                imessages.Chain(check.Value.Status, "ClientList")
            Next
            Return imessages
        End Get
    End Property


    ''' <summary>
    ''' A getter with side effects. A client with Pid 0 is dropped without a lookup, and any other
    ''' client is dropped when Partner_Active finds neither its pid nor a process of its name.
    ''' Removal happens after the scan, because a Dictionary can't change while it is enumerated.
    ''' Example: three clients, one with Pid 0 and one whose process exited with no other process of
    ''' that name running, leave a count of 1.
    ''' </summary>
    Public ReadOnly Property Client_Count() As Integer
        Get
            Dim DeadClients As New List(Of String)

            ' checks off clients to make sure they are still active; a copy of the list, as the
            ' receiving thread may register a client while the checker's timer thread runs here
            For Each check In Clients.ToList()
                ' Partner_Active writes 0 here when GetProcessById fails and its name lookup finds
                ' nothing as well.
                If check.Value.Pid = 0 Then
                    DeadClients.Add(check.Key)
                Else
                    If Not Partner_Active(check.Value) Then
                        DeadClients.Add(check.Key)
                        Raise_Message(check.Value.Name & " not_active", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                    End If
                End If
            Next

            ' anybody found to be dead is removed
            For Each deadkey As String In DeadClients
                Clients.Remove(deadkey)
            Next

            Return Clients.Count
        End Get
    End Property

    ''' <summary>
    ''' True when CLIENT_LAUNCHED appears anywhere on this process's command line in any letter
    ''' case, which Start_Server ensures for the servers it launches.
    ''' </summary>
    Public ReadOnly Property Client_Launched() As Boolean
        Get
            Return Environment.CommandLine.ToUpper.Contains(CLIENTLAUNCHEDTAG)
        End Get
    End Property


    ''' <summary>
    ''' Reads DIAGMODE:&lt;name&gt; only from a command line that contains client( and ends with
    ''' /client), as Start_Server builds it. The first space-separated token with that prefix is
    ''' parsed case-insensitively, and its value is used only when it is above dmNormal. A name that
    ''' is not a member of eDiagMode makes Enum.Parse throw out of this getter.
    ''' </summary>
    Public ReadOnly Property CommandLine_DiagMode As lorvitroComm.eDiagMode
        Get
            Dim workdiag As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal

            If Environment.CommandLine.Contains(CMDHEADER) AndAlso Environment.CommandLine.EndsWith(CMDFOOTER) AndAlso Environment.CommandLine.Contains("DIAGMODE:") Then
                ' The split is on single spaces, so a path containing spaces yields extra tokens,
                ' but only a token that starts with DIAGMODE: is examined.
                Dim args As String() = Split(Environment.CommandLine, " ")
                For Each splitstr In args
                    If splitstr.StartsWith("DIAGMODE:") Then
                        Dim diagstr As String = Mid(splitstr, Len("DIAGMODE:") + 1)
                        Dim iworkdiag As lorvitroComm.eDiagMode = [Enum].Parse(GetType(lorvitroComm.eDiagMode), diagstr, True)
                        If iworkdiag > workdiag Then
                            workdiag = iworkdiag
                        End If
                        Exit For
                    End If
                Next
            End If
            Return workdiag
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other command-line readers, this one needs no client( wrapper and matches the
    ''' prefix case-insensitively. It falls back to ptPipe when the value does not parse. Example:
    ''' /IPCTYPE:ptSharedMemory, as Start_Server writes it, gives ptSharedMemory, while /IPCTYPE:foo
    ''' gives ptPipe.
    ''' </summary>
    Public ReadOnly Property CommandLine_IPCType As eIPCType
        Get
            Dim workType As eIPCType = eIPCType.ptPipe ' Default

            If Environment.CommandLine.IndexOf("/IPCTYPE:", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Dim args As String() = Split(Environment.CommandLine, " ")
                For Each arg In args
                    If arg.ToUpper.StartsWith("/IPCTYPE:") Then
                        Dim typeStr As String = arg.Substring("/IPCTYPE:".Length)
                        Dim parseResult As eIPCType

                        ' Attempt to parse the enum from the string
                        If [Enum].TryParse(typeStr, True, parseResult) Then
                            workType = parseResult
                        End If
                        Exit For
                    End If
                Next
            End If

            Return workType
        End Get
    End Property

    ''' <summary>
    ''' Uses the same wrapper test as CommandLine_DiagMode. The value after OUTPUTFILE: comes from
    ''' Boolean.ToString in DiagRequest.OutputFileCMD, so it reads True or False, and CBool throws
    ''' on text it can't convert.
    ''' </summary>
    Public ReadOnly Property CommandLine_OutputFileWriting As Boolean
        Get
            Dim writeIt As Boolean = False

            If Environment.CommandLine.Contains(CMDHEADER) AndAlso Environment.CommandLine.EndsWith(CMDFOOTER) AndAlso Environment.CommandLine.Contains("OUTPUTFILE:") Then
                Dim args As String() = Split(Environment.CommandLine, " ")
                For Each splitstr In args
                    If splitstr.StartsWith("OUTPUTFILE:") Then
                        Dim outstr As String = Mid(splitstr, Len("OUTPUTFILE:") + 1)
                        writeIt = CBool(outstr)
                        Exit For
                    End If
                Next
            End If
            Return writeIt
        End Get
    End Property


    Public Property DiagMode() As lorvitroComm.eDiagMode
        Get
            Return _DiagMode
        End Get
        Set(value As lorvitroComm.eDiagMode)
            _DiagMode = value
        End Set
    End Property

    ''' <summary>
    ''' A client reports its server's state, which tracks discovery and launch. A server reports its
    ''' own state, which is set Active at the end of its Initialize.
    ''' </summary>
    Public ReadOnly Property State As eState
        Get
            Dim workstate As eState = eState.Pending

            Select Case MyRole.Role
                Case eRole.Error
                    workstate = eState.Error
                Case eRole.Client
                    workstate = Server.State
                Case eRole.Server
                    workstate = MyRole.State
            End Select

            Return workstate
        End Get
    End Property

    ''' <summary>
    ''' Runs on each ClientChecker tick. With no live clients, a client-launched server stops the
    ''' timer, closes its receiver and raises No_Clients. Otherwise the static cnt keeps the last
    ''' count reported, so the list is logged only when the count changes. Example: counts of 2, 2
    ''' and 1 on successive ticks log the list on the first and third ticks only.
    ''' </summary>
    Private Sub Client_Check()
        Static cnt As Integer = 0
        Dim checkcnt As Integer

        Raise_Message("timer interval:" & ClientChecker.Interval.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        checkcnt = Client_Count
        If checkcnt = 0 Then
            If Client_Launched Then
                Raise_Message("no clients & client_launched", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                Raise_Message("disable clientcheck timer", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                ClientChecker.Enabled = False
                Raise_Message("call close", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                Close()
                RaiseEvent No_Clients()
            Else
                Raise_Message("no clients, & not client_launched = no action", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            End If
        Else
            ' The Then branch is empty: an unchanged count logs nothing.
            If checkcnt = cnt Then
            Else
                cnt = checkcnt
                Raise_Message("client count:" & Clients.Count.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                Dim cntr As Integer = -1
                ' ToList takes a snapshot, so this loop is not disturbed if the receiving side
                ' registers a client meanwhile.
                For Each check In Clients.ToList()
                    cntr += 1

                    Raise_Message(CMDHEADER & cntr.ToString & ") " & check.Value.DiagMessage, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Removal is keyed by the sender's Name. An unknown name is ignored, so a repeated deregister
    ''' has no effect.
    ''' </summary>
    Private Sub Client_Deregister(ByVal packet As Packet)
        Raise_Message("client:" & packet.SourcePartner.Name & " appstring:" & packet.AppStr, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)

        If Clients.ContainsKey(packet.SourcePartner.Name) Then
            Clients.Remove(packet.SourcePartner.Name)
            Raise_Message("removed " & packet.SourcePartner.Name & " from _clients", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        End If
    End Sub

    ''' <summary>
    ''' Registers the launching client from the server's own command line. Splitting CLIENT_LAUNCHED
    ''' ... client(|rec|/client) on | gives three pieces, ending in client(, rec and /client), so
    ''' parts(1) is the Chr(1)-joined partner record. The packet built here carries a String
    ''' payload, which fails the DiagRequest test in the packet overload, so only the table entry is
    ''' added.
    ''' </summary>
    Private Sub Client_Register(ByVal commandline As String)
        Dim partners As Partner
        Dim parts As String()
        Dim register As Packet

        If commandline.Contains(CMDHEADER) AndAlso commandline.EndsWith(CMDFOOTER) Then
            Raise_Message("commandline:" & SepToStr(commandline), lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            parts = Split(commandline, CMDSEP)
            partners = New Partner(parts(1))
            ' The target is a throwaway Partner named self; registration reads only the source.
            register = New Packet(ePacketType.Register, partners, New Partner(eRole.Server, "self"), "from command line")

            Client_Register(register)
        End If
    End Sub

    ''' <summary>
    ''' Shared by packets from either transport and by the command-line overload. A DiagRequest
    ''' payload is deserialized first, and the host hears of it through DiagReq only when the
    ''' payload asks for more than the current DiagMode or for output file writing. Example: a
    ''' request for dmNormal without file writing, on a server at dmNormal, raises nothing.
    ''' </summary>
    Private Sub Client_Register(ByVal packet As Packet)
        Dim request As lorvitroIPC.DiagRequest
        Dim doit As Boolean

        ' this is defaulted to run only from the server, always, and during client launch

        If packet("DiagRequest") Then
            request = New lorvitroIPC.DiagRequest
            request.FromXmlString(packet.AppXML)
            If request.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                Raise_Message("register included diag diagmode(" & request.DiagMode.ToString & ") realtimelog(" & request.OutputFileWriting.ToString & ") salutation(" & request.Salutation & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
                doit = False
                If request.DiagMode > Me.DiagMode Then
                    doit = True
                End If
                If request.OutputFileWriting Then
                    doit = True
                End If
                If doit Then
                    ' Salutation is overwritten before the event is raised, so a handler sees this
                    ' text rather than what the client sent.
                    request.Salutation = "from client registr"
                    RaiseEvent DiagReq(request)
                End If
            Else
                ' A failed deserialization goes straight to Messages, bypassing the DiagMode
                ' filter. The client is still registered below.
                Dim failmsgs As lorvitroMessages = XMLDiagMessages("Client_Register")
                failmsgs.Store("Registration deserialization failed.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "Client_Register")
                failmsgs.Chain(request.lorvitroMessages, "Client_Register")
                RaiseEvent Messages(failmsgs)
            End If
        End If

        ' The first registration under a Name wins. A later Register with the same Name keeps the
        ' stored partner, including its old Pid.
        If Not Clients.ContainsKey(packet.SourcePartner.Name) Then
            Clients.Add(packet.SourcePartner.Name, packet.SourcePartner)
            Raise_Message("registered " & packet.SourcePartner.Name & " " & packet.AppXML, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        Else
            Raise_Message("client " & packet.SourcePartner.Name & " already registered", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        End If
    End Sub

    ''' <summary>
    ''' A client sends the deregister only when Partner_Active finds the server process, which
    ''' avoids waiting out the 5 s pipe connect against a missing server. Both roles then stop their
    ''' receivers. MyRole, Server and Clients are left as they are.
    ''' </summary>
    Public Sub Close()
        Dim deregpacket As Packet

        Raise_Message("role:" & MyRole.Role.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        If MyRole.Role = eRole.Client AndAlso Partner_Active(Me.Server) Then
            Raise_Message(Server.Name & " found active, sending deregister", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            deregpacket = New Packet(ePacketType.Deregister, MyRole, Server, "deregister request")
            ' For pipes on Windows, PipeOut waits until the server has drained the deregister
            ' before Send returns.
            Send(deregpacket)
            Raise_Message("deregister sent", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        End If

        ' this clears receivers for both client & server
        If Not (Me.Receiver Is Nothing) Then
            Me.Receiver.Close()
        End If

        If Not (Me.ShmReceiver Is Nothing) Then
            Me.ShmReceiver.Close()
        End If
    End Sub


    ''' <summary>
    ''' Client-side setup. The receiver starts before anything is sent, so something is listening
    ''' before a response to the Register can arrive. With shared memory, clientname app and
    ''' servername srv give the addresses shm_app_srv_resp and shm_srv. The server's Name stays srv
    ''' so that process lookups find srv.exe.
    ''' </summary>
    Public Sub Initialize(ByVal ihandle As IntPtr, ByVal clientname As String, ByVal servername As String, ByVal diagrequest As lorvitroIPC.DiagRequest, ByVal waitforserver As Boolean, Optional ByVal ipctype As eIPCType = eIPCType.ptPipe)
        Dim shmprefix As String

        _ipcType = ipctype
        Me.DiagMode = diagrequest.DiagMode
        ' The prefix goes into both addresses here and into the server's own name in the server
        ' Initialize, which reads the same choice from /IPCTYPE:, so both ends agree on the names.
        shmprefix = If(_ipcType = eIPCType.ptSharedMemory, "shm_", "")

        MyRole = New Partner(eRole.Client, $"{shmprefix}{clientname}_{servername}_resp", clientname, "na", ihandle, Process.GetCurrentProcess().Id)
        ' Executable is an absolute path beside this application. Start_Server combines it again
        ' with StartupPath, and Path.Combine returns a rooted second argument unchanged.
        Server = New Partner(eRole.Server, $"{shmprefix}{servername}", servername, Path.Combine(My.Application.Info.DirectoryPath, servername & ".exe"), IntPtr.Zero, 0)

        Raise_Message("role:" & RoleString() & " ipctype:" & _ipcType.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)

        If _ipcType = eIPCType.ptSharedMemory Then
            ' The client listens on its Addr, the _resp name. A server sends responses to that
            ' Addr after reading it from the Register packet or from its command line.
            ShmReceiver = New lorvitroIPC.ShmIn(MyRole.Addr)
            ShmReceiver.Connect()

            Raise_Message("shared memory receiver initialized", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        Else
            Receiver = New lorvitroIPC.PipeIn(MyRole.Addr)
            ' this becomes a pipeserver, back to the pipeclient as default receiver
            Receiver.Connect()

            Raise_Message("pipeserver (for server response) initialized", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        End If

        MyRole.State = eState.Active    ' makes this active, _client should already be active

        ' Server_Active polls for up to 2500 ms, so a client whose server is not running waits
        ' that long before launching it.
        If Server_Active() Then
            Raise_Message("registering through send", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            ' The DiagRequest travels as the Register payload, serialized to XML by the Packet
            ' constructor.
            Me.Send(New Packet(ePacketType.Register, MyRole, Server, diagrequest))
        Else
            Raise_Message("starting server exe " & Server.Addr & " will register through cmdline", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            ' A launched server registers this client from its own command line instead of from a
            ' packet.
            Start_Server(diagrequest)
            Server.State = eState.Pending
            ' With waitforserver this blocks for up to another 2500 ms and does not use the
            ' result. Otherwise a ServerChecker timer keeps retrying through serverchecker_tick.
            If waitforserver Then
                Server_Active()
            Else
                Me.ServerChecker = New WinEnviron.Timer(500, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Server-side setup. The IPC type comes from the command line, not from a parameter, so it
    ''' matches what a launching client asked for. The receiver listens on MyRole.Name, for example
    ''' shm_srv, which equals the Addr that clients give their Server partner. The server has no
    ''' Server partner and sends only responses.
    ''' </summary>
    Public Sub Initialize(ByVal servername As String, ByVal diagmode As lorvitroComm.eDiagMode)
        Dim shmprefix As String

        Me._DiagMode = diagmode
        _ipcType = CommandLine_IPCType
        shmprefix = If(_ipcType = eIPCType.ptSharedMemory, "shm_", "")

        ' to keep it simple, server has to start up and wait
        ' it has no _server, and no connect nor sends
        MyRole = New Partner(eRole.Server, $"{shmprefix}{servername}") With {.Pid = Process.GetCurrentProcess().Id}

        ' to keep it simple, server only has this one pipein receiver, clients have two sets
        Clients = New Dictionary(Of String, Partner)

        ' as long as we are connected at launch, we assign client
        If Client_Launched Then
            ' we will process the client launch here, which will parse the partner and add the client to the partnercollection
            '   this works in conjunction with the regisration that happens on receiver holdup
            '  this sets up client_checker processing for the timer that waits for disconnects

            Client_Register(Environment.CommandLine)

            ' now that server is up and running on pipein
            Raise_Message("client_checker started", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            ' The client checker only runs for a client-launched server. A server started any
            ' other way never closes itself when its clients are gone. It ticks on the thread that
            ' made it, the server's window thread, since No_Clients closes that window.
            ClientChecker = New WinEnviron.Timer(2500, True)
        Else
            ' A server started any other way registers no client from its command line and gets no
            ' ClientChecker. Clients can still register later with Register packets.
            Raise_Message("not client launched, no checker started/nor diags", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        End If

        Raise_Message("instantiating receiver on mode: " & _ipcType.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        ' The launching client was registered above, before this receiver starts, so the table
        ' already holds it when its first packets arrive.
        If _ipcType = eIPCType.ptSharedMemory Then
            ShmReceiver = New lorvitroIPC.ShmIn(MyRole.Name)
            ShmReceiver.Connect()
        Else
            Receiver = New lorvitroIPC.PipeIn(MyRole.Name)
            Receiver.Connect()
        End If
        Raise_Message("receiver instantiated", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        ' The server becomes Active only after its receiver's worker has been started.
        MyRole.State = eState.Active
    End Sub

    ''' <summary>
    ''' Tries the stored Pid first. If that process no longer exists, GetProcessById throws and Pid
    ''' is reset to 0, and the function falls back to a lookup by Name, adopting the first match's
    ''' Id. Example: Pid 4321 gone and one srv process with Id 5000 running returns True, and Pid
    ''' becomes 5000.
    ''' </summary>
    Public Function Partner_Active(ByRef partner As Partner) As Boolean
        Dim isActive As Boolean

        ' Check if the process is running
        If Not partner.Pid <= 0 Then
            Try
                ' A process that exists but has exited counts as inactive, and the function
                ' returns here without a name lookup.
                isActive = Not Process.GetProcessById(partner.Pid).HasExited
                Return isActive
            Catch
                partner.Pid = 0
            End Try
        End If

        ' if we got this far, pid is wrong, let check get handle of name
        Dim procs1 As Process() = ProcessesByName(partner.Name)
        If procs1.Length > 0 Then
            ' When several processes match, the first in GetProcesses order is taken.
            partner.Pid = procs1(0).Id
            ' needs to clean house here as well, by disposing the other handles we created in vain.
            For Each proc As Process In procs1
                proc.Dispose()
            Next

            isActive = True
        Else
            isActive = False
        End If

        Return isActive
    End Function


    ''' <summary>
    ''' Processes whose program name is name, ignoring case. Under Mono every managed program is
    ''' named "mono", so there the name is taken from the .exe on its command line, and as Mono
    ''' keeps named pipes in $TMPDIR only a program with this one's TMPDIR can be reached. A
    ''' process that exits while being read is skipped.
    ''' </summary>
    Private Shared Function ProcessesByName(name As String) As Process()
        Return Process.GetProcesses().Where(Function(proc)
                                                Try
                                                    ' On Windows, ProcessName is the file name without
                                                    ' .exe, so it is compared with name directly.
                                                    If WinEnviron.isWindows Then Return String.Equals(proc.ProcessName, name, StringComparison.OrdinalIgnoreCase)
                                                    ' Both /proc files hold null-separated strings; for
                                                    ' example, a cmdline of mono, /opt/x/srv.exe matches
                                                    ' the name srv. A process with no TMPDIR entry
                                                    ' compares as TMPDIR= with nothing after it, which
                                                    ' matches only when this process's TMPDIR is also
                                                    ' unset or empty.
                                                    Return File.ReadAllText($"/proc/{proc.Id}/cmdline").Split(Chr(0)).Any(Function(arg) arg.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(Path.GetFileNameWithoutExtension(arg), name, StringComparison.OrdinalIgnoreCase)) AndAlso
                                                        File.ReadAllText($"/proc/{proc.Id}/environ").Split(Chr(0)).Where(Function(v) v.StartsWith("TMPDIR=")).DefaultIfEmpty("TMPDIR=").First() = "TMPDIR=" & Environment.GetEnvironmentVariable("TMPDIR")
                                                Catch
                                                    ' A process that exits or can't be read is left out,
                                                    ' rather than failing the whole lookup.
                                                    Return False
                                                End Try
                                            End Function).ToArray()
    End Function

    ''' <summary>
    ''' Used for log text only. A client branch reads Server, so this must run after both partners
    ''' exist.
    ''' </summary>
    Private Function RoleString() As String
        Dim workstr As String = ""
        Select Case MyRole.Role
            Case eRole.Client
                workstr = "client_" & MyRole.Name & "_" & Server.Name
            Case eRole.Server
                workstr = "server_" & MyRole.Name
            Case Else
                workstr = "unknown"
        End Select
        Return workstr
    End Function


    ''' <summary>
    ''' Each send makes a new sender and assigns it to the WithEvents field, so its Messages reach
    ''' Pipe_Messages_Handler. The call is synchronous, and a pipe send can block for up to 5000 ms
    ''' on connect. A target that Partner_Active can't find gets nothing, and the packet is dropped
    ''' with an info message.
    ''' </summary>
    Private Sub Send(ByVal packet As Packet)
        If Me.Partner_Active(packet.TargetPartner) Then
            If _ipcType = eIPCType.ptSharedMemory Then
                Raise_Message("instantiating shmclient", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Trace)
                ShmSender = New lorvitroIPC.ShmOut()
                Raise_Message("sending shm packet", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Trace)
                ShmSender.SendPacket(packet)
            Else
                Raise_Message("instantiating pipeclient", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Trace)
                Sender = New lorvitroIPC.PipeOut()
                ' Len counts the characters of AppXML, not the encoded bytes. A Nothing payload
                ' counts as 0.
                Raise_Message("sending pipe packet, " & Len(packet.AppXML) & " appxml bytes", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Trace)
                Sender.SendPacket(packet)
            End If
        Else
            Raise_Message(packet.TargetPartner.Name & " not active, maybe do some cleanup?", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        End If
    End Sub

    ' this is for client to send to the server only - only the server sends will other partners
    Public Sub SendRequest(ByVal irequest As Object)
        Raise_Message("sending to " & Server.Name, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Trace)
        Send(New Packet(ePacketType.Request, MyRole, Server, irequest))
    End Sub

    ' this is for server to send to the clients
    Public Sub SendResponse(ByVal iresponse As Object, Optional ByVal target As String = "*")
        For Each client In Clients
            Raise_Message("checking clients:" & client.Value.Name, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Trace)
            If target = "*" OrElse target = client.Value.Name Then
                Raise_Message("sending to " & client.Value.Name, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Trace)
                Send(New Packet(ePacketType.Response, MyRole, client.Value, iresponse))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Display only. Example: a record 1, Chr(1), addr becomes 1[partnersep]addr in the log.
    ''' </summary>
    Private Function SepToStr(work As String) As String
        Return work.Replace(PARTNERSEP, PARTNERSTR)
    End Function

    ' checks on the server for current status
    Private Function Server_Active() As Boolean
        Dim isActive As Boolean = False
        Dim timeoutMilliseconds As Integer = 2500 ' Adjust the timeout as needed
        Dim watch As New Stopwatch()
        Dim iterations As Integer = 0

        Raise_Message("Checking for " & Server.Name & " (waiting up to " & timeoutMilliseconds.ToString & "ms)", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)

        watch.Start()

        ' Loop until the process is found or the timeout is reached
        While watch.ElapsedMilliseconds < timeoutMilliseconds
            ' Get the current processes
            Dim processes As Process() = ProcessesByName(Server.Name)
            For Each proc In processes
                ' A process that exited between the lookup and this check is skipped, and the next
                ' match is tried.
                If Not proc.HasExited Then
                    ' Update the server properties
                    isActive = True
                    With Me.Server
                        ' Reading Process.Handle opens a handle to the server process, which is
                        ' kept in Server.Handle.
                        .Handle = proc.Handle
                        .Pid = proc.Id
                        .State = eState.Active
                    End With
                    Exit For ' Exit the For loop since we found our process
                End If
            Next

            If isActive Then
                Exit While ' Exit the While loop if the process is found
            Else
                iterations += 1
                Thread.Sleep(100) ' Wait for a short period before checking again
            End If
        End While

        watch.Stop()

        If isActive Then
            Raise_Message("Found name/handle/pid " & Server.Name & "/" & Server.Handle.ToString & "/" & Server.Pid.ToString & " after " & watch.ElapsedMilliseconds.ToString & "ms and " & iterations.ToString & " iterations", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        Else
            Raise_Message(Server.Name & " not active within the " & timeoutMilliseconds.ToString & "ms timeout", lorvitroMessages.lorvitroMessage.eSeverity.msError, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        End If

        Return isActive
    End Function


    ''' <summary>
    ''' Launches the server unless a process with its program name is already running, in which case
    ''' only its Pid is recorded and no command-line registration happens. Example arguments:
    ''' CLIENT_LAUNCHED DIAGMODE:dmNormal OUTPUTFILE:False /IPCTYPE:ptPipe
    ''' client(|1&lt;sep&gt;app_srv_resp&lt;sep&gt;app&lt;sep&gt;na&lt;sep&gt;0&lt;sep&gt;4321|/client),
    ''' where each &lt;sep&gt; is Chr(1).
    ''' </summary>
    Private Sub Start_Server(diagrequest As DiagRequest)
        Dim processName As String = Path.GetFileNameWithoutExtension(Server.Executable)
        ' Check if the application is already running

        Raise_Message("Checking if process '" & processName & "' is already running.", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
        Dim existingProcesses() As Process = ProcessesByName(processName)
        If existingProcesses.Length > 0 Then
            Raise_Message("Process is already active. No need to start.", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            ' Update server information
            Server.Pid = existingProcesses(0).Id

            For Each proc In existingProcesses
                proc.Dispose()
            Next

            Exit Sub
        End If

        ' If not running, start the application
        Raise_Message("Process not found. Starting a new instance.", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)

        Dim executablePath As String = System.Windows.Forms.Application.StartupPath ' Directory where the application is running
        Dim exePath As String = Path.Combine(executablePath, Server.Executable)

        Dim partnerProcess As New Process
        With partnerProcess
            .StartInfo.FileName = exePath

            ' Adjust arguments to include necessary flags and MyRole information
            .StartInfo.Arguments = $"{CLIENTLAUNCHEDTAG.ToUpper} {diagrequest.DiagModeCMD} {diagrequest.OutputFileCMD} /IPCTYPE:{_ipcType.ToString} client(|{MyRole.CommandString}|/client)"

            ' The server starts with this application's directory as its working directory, so
            ' relative paths resolve from there.
            .StartInfo.WorkingDirectory = executablePath
        End With


        ' Disposing the Process object in Finally releases only this object; the launched server
        ' keeps running.
        Try
            ' Start the process to create a new instance of PartnerApp
            partnerProcess.Start()
            ' Its pid is known from here on, before the new process shows its name to a lookup.
            Me.Server.Pid = partnerProcess.Id

            Raise_Message("Successfully launched new process: " & exePath, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            Me.Server.State = eState.Pending
        Catch ex As Exception
            Raise_Message("Failed to start process: " & ex.Message, lorvitroMessages.lorvitroMessage.eSeverity.msError, lorvitroMessages.lorvitroMessage.eMessageType.Verbose)
            Me.Server.State = eState.[Error]
        Finally
            ' Dispose of the process object
            partnerProcess.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Request sent with Register, or as DIAGMODE: and OUTPUTFILE: tokens on a launched server's
    ''' command line, asking the server for more diagnostics.
    ''' </summary>
    <XmlRoot(DiagRequest.XMLHEADER)>
    Public Class DiagRequest
        Inherits lorvitroXMLBase

        Public Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean
            Return True
        End Function

        Public Const XMLHEADER As String = "DiagRequest"
        Public Const DIAGMODETAG As String = "DIAGMODE:"
        Public Const OUTPUTFILETAG As String = "OUTPUTFILE:"

        ''' <summary>
        ''' Order fixes the element sequence in the serialized XML: AppTypeOf, DiagMode,
        ''' OutputFileWriting, then Salutation.
        ''' </summary>
        <XmlElement(NameOf(AppTypeOf), Order:=1)>
        Public Property AppTypeOf As String

        <XmlElement(NameOf(DiagMode), Order:=2)>
        Public Property DiagMode As lorvitroComm.eDiagMode

        <XmlElement(NameOf(OutputFileWriting), Order:=3)>
        Public Property OutputFileWriting As Boolean

        <XmlElement(NameOf(Salutation), Order:=4)>
        Public Property Salutation As String

        ''' <summary>
        ''' The defaults ask for nothing extra: dmNormal and no file writing, which never trigger
        ''' DiagReq on a server already at dmNormal. AppTypeOf records the runtime type name, in the
        ''' + form used for nested types.
        ''' </summary>
        Public Sub New()
            Me.DiagMode = lorvitroComm.eDiagMode.dmNormal
            Me.OutputFileWriting = False
            Me.Salutation = "Hello world"
            Me.AppTypeOf = Me.GetType.ToString
        End Sub

        ''' <summary>
        ''' MyClass.New applies the defaults first, and these two settings then override them.
        ''' </summary>
        Public Sub New(ByVal diagmode As lorvitroComm.eDiagMode, ByVal outputfilewriting As Boolean)
            MyClass.New()
            Me.DiagMode = diagmode
            Me.OutputFileWriting = outputfilewriting
        End Sub

        <XmlIgnore>
        Public ReadOnly Property Status As lorvitroMessages
            Get
                Dim imessages As lorvitroMessages = StatusMessages(NameOf(Status))

                With imessages
                    .Source = XMLHEADER
                    .Procedure = NameOf(Status)
                End With

                With imessages
                    .StoreTitled("diagmode", DiagMode.ToString, NameOf(Status))
                    .StoreTitled("outputfilewriting", OutputFileWriting.ToString, NameOf(Status))
                End With

                Return imessages
            End Get
        End Property

        ''' <summary>
        ''' Yields the token CommandLine_DiagMode looks for, for example DIAGMODE:dmNormal.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property DiagModeCMD() As String
            Get
                Return DIAGMODETAG & Me.DiagMode.ToString
            End Get
        End Property

        ''' <summary>
        ''' Yields OUTPUTFILE:True or OUTPUTFILE:False, the texts CommandLine_OutputFileWriting
        ''' expects.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property OutputFileCMD() As String
            Get
                Return OUTPUTFILETAG & Me.OutputFileWriting.ToString
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Envelope for every message on either transport. It holds a type, a timestamp, source and
    ''' target partners, and a payload kept as text in AppXML with its type name in AppTypeOf.
    ''' </summary>
    <XmlRoot(Packet.XMLHEADER)>
    Public Class Packet
        Inherits lorvitroXMLBase

        Public Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean
            Return True
        End Function

        Public Const XMLHEADER As String = "Packet"
        Private Const STRINGTYPE As String = "System.String"

        <XmlIgnore>
        Private _AppObject As Object

        ''' <summary>
        ''' A non-string payload reads as undefined, so log lines never print the XML of objects
        ''' through this property.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property AppStr() As String
            Get
                Dim workstr As String
                If AppTypeOf = STRINGTYPE Then
                    workstr = AppXML
                Else
                    workstr = "undefined"
                End If
                Return workstr
            End Get
        End Property


        ''' <summary>
        ''' Reads the first four characters of AppXML as an integer. It returns -1 when AppXML is
        ''' empty, shorter than four characters or not numeric there. Example: 0042rest gives 42,
        ''' and an XML payload starting with &lt; gives -1.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property AppType As Integer
            Get
                Dim workint As Integer
                If Not String.IsNullOrEmpty(AppXML) Then
                    If AppXML.Length >= 4 AndAlso Integer.TryParse(AppXML.Substring(0, 4), workint) Then
                        Return workint
                    End If
                End If
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' The XML order is PacketType, TimeStamp, AppTypeOf, Source, Target, then the payload
        ''' under the element name AppObject.
        ''' </summary>
        <XmlElement(NameOf(AppTypeOf), Order:=3)>
        Public Property AppTypeOf As String

        <XmlElement("AppObject", Order:=6)>
        Public Property AppXML As String

        <XmlElement(NameOf(PacketType), Order:=1)>
        Public Property PacketType As ePacketType

        ''' <summary>
        ''' Source and Target serialize as nested Partner elements. Partner.State is not serialized,
        ''' so a received partner arrives Pending.
        ''' </summary>
        <XmlElement("Source", Order:=4)>
        Public Property SourcePartner As Partner

        <XmlElement("Target", Order:=5)>
        Public Property TargetPartner As Partner

        ''' <summary>
        ''' Set to Date.Now, in local time, by the building constructor. Status and DisplayString
        ''' show it to the second.
        ''' </summary>
        <XmlElement(NameOf(TimeStamp), Order:=2)>
        Public Property TimeStamp As Date

        <XmlIgnore>
        Public ReadOnly Property Status As lorvitroMessages
            Get
                Dim imessages As lorvitroMessages = StatusMessages(NameOf(Status))

                With imessages
                    .Source = XMLHEADER
                    .Procedure = NameOf(Status)
                    .StoreSep(XMLHEADER, NameOf(Status))
                End With


                With imessages
                    .StoreTitled("packettype", PacketType.ToString, NameOf(Status))
                    .StoreTitled("apptypeof", AppTypeOf, NameOf(Status))
                    .Chain(SourcePartner.Status, NameOf(Status))
                    .Chain(TargetPartner.Status, NameOf(Status))
                    .StoreTitled("appmessage", AppXML, NameOf(Status))
                    .StoreTitled("timestamp", String.Format("{0:yyyy-MM-dd HH:mm:ss}", TimeStamp), NameOf(Status))
                End With

                Return imessages
            End Get
        End Property

        ''' <summary>
        ''' One-line summary for logs. The payload is appended only for a string payload.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property DisplayString() As String
            Get
                Dim workMessage As String = ""

                If AppTypeOf = STRINGTYPE Then
                    workMessage = $" appmessage({AppXML})"
                End If

                Return $"packettype({PacketType.ToString}) timestamp({String.Format("{0:yyyy-MM-dd HH:mm:ss}", TimeStamp)}) source({SourcePartner.Name}) target({TargetPartner.Name}) apptypeof({AppTypeOf}){workMessage}"
            End Get
        End Property

        ''' <summary>
        ''' The match is a case-insensitive suffix test on the full type name. For example,
        ''' "ixdevio.lorvitroIPC+DiagRequest" matches "DiagRequest".
        ''' </summary>
        Default Public ReadOnly Property XCheck(ByVal [class] As String) As Boolean
            Get
                ' Because this is a suffix test, a shorter name also matches; for example, Request
                ' matches a DiagRequest payload.
                Return AppTypeOf.ToUpper.EndsWith([class].ToUpper)
            End Get
        End Property


        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor. This one also fills both
        ''' partners, so Status and DisplayString can read them before anything is loaded.
        ''' </summary>
        Public Sub New()
            Me.SourcePartner = New Partner
            Me.TargetPartner = New Partner
        End Sub

        ''' <summary>
        ''' A Nothing payload gives AppTypeOf Nothing and an empty AppXML, and a String is stored as
        ''' it is. A lorvitroXMLBase payload is serialized and its XMLState copied onto the packet.
        ''' Example: a DiagRequest payload gives an AppTypeOf ending in +DiagRequest and an AppXML
        ''' holding its XML.
        ''' </summary>
        Public Sub New(ByVal ipackettype As ePacketType, ByVal isourcepartner As lorvitroIPC.Partner, ByVal itargetpartner As Partner, ByVal iappobject As Object)
            MyClass.New()

            Me.PacketType = ipackettype
            Me.SourcePartner = isourcepartner
            Me.TargetPartner = itargetpartner
            Me.TimeStamp = Date.Now
            _AppObject = iappobject

            If Not (iappobject Is Nothing) Then
                ' we are ensuring correct type of object is passed on first lane test for requests exchange
                Me.AppTypeOf = iappobject.GetType.ToString
                ' Only strings and lorvitroXMLBase payloads fill AppXML. Any other type sets
                ' AppTypeOf but leaves AppXML unset.
                If TypeOf iappobject Is String Then
                    Me.AppXML = iappobject.ToString
                Else
                    If TypeOf iappobject Is lorvitroXMLBase Then
                        Dim basex As lorvitroXMLBase = CType(iappobject, lorvitroXMLBase)
                        Me.AppXML = basex.ToXmlString(False)
                        Me.XMLState = basex.XMLState
                        ' If the payload fails to serialize, the packet is still built. Its
                        ' payload is cleared to "Nothing"/"", and the failure messages are carried
                        ' in lorvitroMessages.
                        If Not (basex.XMLState = lorvitroXMLBase.eXmlState.SerializedSuccess) Then
                            Me.lorvitroMessages.Chain(basex.lorvitroMessages, ".ctor")
                            Me.AppTypeOf = "Nothing"
                            Me.AppXML = ""
                        End If
                    End If
                End If
            Else
                Me.AppTypeOf = "Nothing"
                Me.AppXML = ""
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One endpoint. Addr is the channel name others send to, Name is the program name used for
    ''' process lookups, and Role, Pid and Handle identify the process. A Partner travels as XML
    ''' inside packets and as the Chr(1)-joined CommandString on a server's command line.
    ''' </summary>
    <XmlRoot(Partner.XMLHEADER)>
    Public Class Partner
        Inherits lorvitroXMLBase

        Public Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean
            Return True
        End Function

        Public Const XMLHEADER As String = "Partner"

        ''' <summary>
        ''' The IntPtr is excluded from XML; HandleInt carries it instead, as an Int32 element named
        ''' Handle.
        ''' </summary>
        <XmlIgnore>
        Public Handle As IntPtr
        <XmlElement(NameOf(Addr), Order:=1)>
        Public Property Addr As String    ' path for server executable, name of client
        <XmlElement(NameOf(Executable), Order:=2)>
        Public Property Executable As String
        ''' <summary>
        ''' Handle.ToInt32 throws OverflowException when the handle doesn't fit in 32 bits. Values
        ''' that fit round-trip exactly.
        ''' </summary>
        <XmlElement("Handle", Order:=6)>
        Public Property HandleInt As Integer
            Get
                Return Handle.ToInt32
            End Get
            Set(value As Integer)
                Handle = New IntPtr(value)
            End Set
        End Property
        <XmlElement(NameOf(Name), Order:=3)>
        Public Property Name As String
        <XmlElement(NameOf(Pid), Order:=5)>
        Public Property Pid As Integer
        <XmlElement(NameOf(Role), Order:=4)>
        Public Property Role As eRole
        ''' <summary>
        ''' Not serialized, so every partner read from XML starts Pending from the constructor.
        ''' </summary>
        <XmlIgnore>
        Public State As eState

        <XmlIgnore>
        Public ReadOnly Property Status As lorvitroMessages
            Get
                Dim imessages As lorvitroMessages = StatusMessages(NameOf(Status))

                With imessages
                    .Source = XMLHEADER
                    .Procedure = NameOf(Status)
                    .StoreSep(XMLHEADER, NameOf(Status))
                End With

                With imessages
                    .StoreTitled("role", Role.ToString, NameOf(Status))
                    .StoreTitled("addr", Addr, NameOf(Status))
                    .StoreTitled("name", Name, NameOf(Status))
                    .StoreTitled("executable", Executable, NameOf(Status))
                    .StoreTitled("handle", Handle.ToString, NameOf(Status))
                    .StoreTitled("pid", Pid.ToString, NameOf(Status))
                    .StoreTitled("state", Me.State.ToString, NameOf(Status))
                End With

                Return imessages
            End Get
        End Property

        ''' <summary>
        ''' Every other constructor chains here, so State always starts Pending.
        ''' </summary>
        Public Sub New()
            Me.State = eState.Pending
            Me.State = eState.Pending
        End Sub

        ''' <summary>
        ''' Leaves Addr, Executable, Handle and Pid at their defaults. The server builds MyRole with
        ''' this form and sets Pid afterwards.
        ''' </summary>
        Public Sub New(ByRef ipartnertype As eRole, ByVal iname As String)
            MyClass.New()
            Me.Role = ipartnertype
            Me.Name = iname
        End Sub

        Public Sub New(ByVal ipartnertype As eRole, ByVal iaddr As String, iName As String, iexe As String, ByVal ihandle As IntPtr, ByVal ipid As Integer)
            MyClass.New()
            Me.Role = ipartnertype
            Me.Addr = iaddr
            Me.Name = iName
            Me.Executable = iexe
            Me.Handle = ihandle
            Me.Pid = ipid
        End Sub

        ''' <summary>
        ''' Parses a CommandString. Any field count other than six, or a field that doesn't convert,
        ''' sets Role to Error, and fields assigned before a failing one keep their values. Example:
        ''' 1&lt;sep&gt;app_srv_resp&lt;sep&gt;app&lt;sep&gt;na&lt;sep&gt;0&lt;sep&gt;4321 gives a
        ''' Client with Pid 4321.
        ''' </summary>
        Public Sub New(ByVal istr As String)
            MyClass.New()

            ' the partner names are only used on the server to track existence
            Dim parts As String() = Split(istr, PARTNERSEP)
            ' An upper bound of 5 means six pieces. A string with no Chr(1) splits into one piece
            ' and so gets an Error role.
            If Not parts.GetUpperBound(0) = 5 Then
                Me.Role = eRole.Error
            Else
                Try
                    ' Role is parsed as an integer because CommandString writes CInt(Role), for
                    ' example 2 for Server.
                    Me.Role = Integer.Parse(parts(0))
                    Me.Addr = parts(1)
                    Me.Name = parts(2)
                    Me.Executable = parts(3)
                    Me.Handle = New IntPtr(CInt(parts(4)))
                    Me.Pid = parts(5)
                Catch ex As Exception
                    Me.Role = eRole.Error
                End Try
            End If
        End Sub

        <XmlIgnore>
        Public ReadOnly Property CommandString As String
            Get
                ' The inverse of the string constructor: Role as its integer, then Addr, Name,
                ' Executable, Handle and Pid, joined by Chr(1).
                Return $"{CInt(Role)}{PARTNERSEP}{Addr}{PARTNERSEP}{Name}{PARTNERSEP}{Executable}{PARTNERSEP}{Handle.ToString}{PARTNERSEP}{Pid.ToString}"
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property DiagMessage As String
            Get
                Return $"partner({Name}) partnertype({Role.ToString}) addr({Addr}) name({Name}) exe({Executable}) handle({Handle.ToString}) pid({Pid.ToString})"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Pipe receiver. Connect starts a BackgroundWorker that accepts one connection at a time on
    ''' the pipe name and reads each connection to its end as one packet. The worker reports with
    ''' percentage 0 for status text and 1 for packet XML. BackgroundWorker raises ProgressChanged
    ''' through the synchronization context captured when RunWorkerAsync ran, so on a window thread
    ''' the Packet event arrives on that thread.
    ''' </summary>
    Private Class PipeIn
        Inherits lorvitroXMLBase

        Public Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean
            Return True
        End Function


        Public Event Messages(stack As lorvitroMessages)
        Public Event Packet(obj_packet As Packet)

        ''' <summary>
        ''' Counts the packet texts received, whether or not they parse; shown in Status.
        ''' </summary>
        Private packetcount As Integer
        Private pipename As String
        Private running As Boolean
        ''' <summary>
        ''' The server instance currently waiting for a connection, kept so that Close can dispose
        ''' it.
        ''' </summary>
        Private listening As NamedPipeServerStream
        Private WithEvents worker As BackgroundWorker

        Public Sub New(ByVal iname As String)
            pipename = iname
        End Sub

        Public ReadOnly Property Status As lorvitroMessages
            Get
                Dim imessages As lorvitroMessages = StatusMessages("Status")
                With imessages
                    .StoreTitled("pipename", pipename, NameOf(Status))
                    .StoreTitled("running", running.ToString, NameOf(Status))
                    .StoreTitled("packet count", packetcount.ToString, NameOf(Status))
                    If Not (worker Is Nothing) Then
                        .StoreTitled("worker_busy", worker.IsBusy.ToString, NameOf(Status))
                        .StoreTitled("worker_cancellationpending", worker.CancellationPending.ToString, NameOf(Status))
                    End If
                End With
                Return imessages
            End Get
        End Property

        ''' <summary>
        ''' The worker checks the cleared running flag after its current connection ends; the
        ''' instance waiting for one is closed, so the pipe name is given up at once.
        ''' </summary>
        Public Sub Close()
            ' Only a busy worker is stopped; Close before Connect, or a second Close, does
            ' nothing.
            If Not (worker Is Nothing) AndAlso worker.IsBusy Then
                Raise_Message("worker busy, CancelAsync")
                running = False
                worker.CancelAsync()
                ' The ?. covers a worker that has not yet made its first instance.
                listening?.Dispose()
            End If
        End Sub

        Public Sub Connect()
            Raise_Message("instantiating worker")
            worker = New BackgroundWorker
            AddHandler worker.DoWork, AddressOf DoWorkHandler
            AddHandler worker.ProgressChanged, AddressOf ProgressChangedHandler
            With worker
                .WorkerSupportsCancellation = True
                .WorkerReportsProgress = True
                ' Set first: a worker that starts at once must find it set, or it leaves its loop
                ' before listening.
                running = True
                ' The pipe name travels as the DoWork argument and is read back by the worker as
                ' e.Argument.
                .RunWorkerAsync(Me.pipename)
            End With
            Raise_Message("worker instantiated")
        End Sub

        Private Sub DoWorkHandler(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Dim packetstr As String
            Dim threadpipename As String = CStr(e.Argument)
            ' Holds the instance made right after a connection, so the next pass waits on it
            ' instead of creating another one.
            Dim nextserver As NamedPipeServerStream = Nothing

            ' Each pass serves one connection, which PipeOut uses for one packet.
            While running AndAlso Not worker.CancellationPending
                Try
                    ' This creates one server instance per connection. A max instance count of -1
                    ' means the system allows any number of instances under this name. The flags
                    ' in the outer loop are checked only after a connection ends. The next instance
                    ' is made as soon as one connects, so the name never stops listening: a packet
                    ' sent right behind another is kept for it instead of being dropped.
                    Using pipeserver = If(nextserver, New NamedPipeServerStream(threadpipename, PipeDirection.[In], -1))
                        nextserver = Nothing
                        worker.ReportProgress(0, "Waiting for client connection...")
                        listening = pipeserver
                        ' Blocks the worker until a sender connects.
                        pipeserver.WaitForConnection()
                        nextserver = New NamedPipeServerStream(threadpipename, PipeDirection.[In], -1)
                        listening = nextserver
                        worker.ReportProgress(0, "Client connected.")

                        Using pipereader = New StreamReader(pipeserver, Encoding.Unicode)
                            While pipeserver.IsConnected AndAlso Not worker.CancellationPending
                                ' ReadToEnd returns only when the sender closes its end, so the
                                ' text is a whole packet, including the newline that WriteLine
                                ' added. An empty read means the sender left without sending data.
                                packetstr = pipereader.ReadToEnd
                                If packetstr <> "" Then
                                    worker.ReportProgress(1, packetstr)
                                Else
                                    worker.ReportProgress(0, "Client disconnected.")
                                    Exit While
                                End If
                            End While
                        End Using
                        pipeserver.Close()
                    End Using
                Catch ex As IOException
                    ' Handle specific IO exceptions, e.g., pipe broken
                    worker.ReportProgress(0, "Error: " & ex.Message)
                Catch ex As Exception
                    ' General exception handler
                    Try
                        ' ReportProgress can itself throw; swallowing that keeps the loop alive.
                        worker.ReportProgress(0, "Unexpected error: " & ex.Message)
                    Catch e2 As Exception
                    End Try
                End Try
            End While
        End Sub


        ' on progress report, the received packet is logged and passed on
        Private Sub ProgressChangedHandler(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
            Dim message As String
            Dim packetstr As String
            Dim obj_packet As Packet

            message = "pipe/" & pipename & " "
            ' A null UserState carries nothing and is ignored.
            If Not (e.UserState Is Nothing) Then
                packetstr = e.UserState.ToString
                ' Percentage 0 is status text, and the text System.ComponentModel.BackgroundWorker
                ' is removed from it before logging.
                If e.ProgressPercentage = 0 Then
                    Raise_Message(message & packetstr.Replace("System.ComponentModel.BackgroundWorker", ""))
                Else
                    Dim tracemsgs As lorvitroMessages = TraceMessages("ProgressChangedHandler")
                    tracemsgs.Store(message & packetstr.Length.ToString & " bytes", "ProgressChangedHandler")
                    tracemsgs.Store(message & "xml:" & packetstr, "ProgressChangedHandler")

                    ' The raw XML is logged as trace before parsing, so a packet that fails to
                    ' parse is still visible.
                    Raise_Messages(tracemsgs)

                    ' packetcount rises before parsing, so failed packets are counted too.
                    packetcount += 1
                    obj_packet = New Packet
                    obj_packet.FromXmlString(packetstr)
                    If obj_packet.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                        Raise_Message(message & " packet:" & obj_packet.DisplayString)
                        ' Only a parsed packet is raised, and Packet_Handler then dispatches it by
                        ' type.
                        RaiseEvent Packet(obj_packet)
                    Else
                        Dim messages1 As lorvitroMessages = VerboseMessages("ProgressChangedHandler")
                        messages1.Store($"IPC Deserialization Failed on pipe '{Me.pipename}'.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, "ProgressChangedHandler")
                        messages1.Store("userstate: " & packetstr, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, "ProgressChangedHandler")

                        messages1.Chain(obj_packet.lorvitroMessages, "ProgressChangedHandler")
                        ' The failure is raised together with the bad text and the parser's
                        ' messages; the packet itself is dropped.
                        RaiseEvent Messages(messages1)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Messages from this class are verbose and leave through the Messages event to the owning
        ''' object, which filters them by DiagMode.
        ''' </summary>
        Private Sub Raise_Message(ByVal messageText As String, Optional ByVal asError As Boolean = False, <CallerMemberName> Optional ByVal callerMember As String = "")
            Dim imessages As lorvitroMessages = VerboseMessages(callerMember)
            imessages.Store(messageText, If(asError, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo), "Raise_Message")
            Raise_Messages(imessages, callerMember)
        End Sub

        Private Sub Raise_Messages(ByVal stack As lorvitroMessages, <CallerMemberName> Optional ByVal callerMember As String = "")
            RaiseEvent Messages(stack)
        End Sub
    End Class


    ''' <summary>
    ''' Pipe sender. SendPacket serializes the packet, connects to the target's Addr on this machine
    ''' and writes the XML as one UTF-16 line.
    ''' </summary>
    Private Class PipeOut
        Inherits lorvitroXMLBase

        Public Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean
            Return True
        End Function


        Public Event Messages(ByVal stack As lorvitroMessages)

        Public Sub New()
        End Sub

        Public ReadOnly Property Status As lorvitroMessages
            Get
                Dim imessages As lorvitroMessages = StatusMessages(NameOf(Status))
                imessages.StoreSep("clspipeout", NameOf(Status))
                Return imessages
            End Get
        End Property

        Private Sub Raise_Message(ByVal messageText As String, Optional ByVal asError As Boolean = False, <CallerMemberName> Optional ByVal callerMember As String = "")
            Dim imessages As lorvitroMessages = TraceMessages(callerMember)

            imessages.Store(messageText, If(asError, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo), "Raise_Message")
            Raise_Messages(imessages, callerMember)
        End Sub

        Private Sub Raise_Messages(ByVal stack As lorvitroMessages, <CallerMemberName> Optional ByVal callerMember As String = "")

            RaiseEvent Messages(stack)
        End Sub

        ' pipeout sender since both server/client appear to use the same code
        Public Sub SendPacket(ByVal packet As Packet)
            ' On a serialization failure the error is reported and no connection is attempted.
            Dim packetstr As String = packet.ToXmlString(True)

            If packet.XMLState = lorvitroXMLBase.eXmlState.SerializedSuccess Then
                Raise_Message("packet serialized " & packetstr.Length & " bytes")
                ' The whole XML is logged at trace level before it is sent.
                Raise_Message(packetstr)
            Else
                Dim failmsgs As lorvitroMessages = TraceMessages("SendPacket")
                failmsgs.Store($"IPC Serialization Failed For packet destined To '{packet.TargetPartner.Addr}'.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, "SendPacket")
                failmsgs.Chain(packet.lorvitroMessages, "SendPacket")
                RaiseEvent Messages(failmsgs)
                Exit Sub
            End If

            Try
                ' "." names the local machine. The pipe name is the target's Addr, the name its
                ' PipeIn listens on.
                Using client As New NamedPipeClientStream(".", packet.TargetPartner.Addr, PipeDirection.Out)
                    Raise_Message("Connecting to pipein " & packet.TargetPartner.Addr)
                    ' Waits up to 5000 ms for a listening instance, then throws TimeoutException,
                    ' which is caught below.
                    client.Connect(5000) ' Connect with a timeout of 5000 milliseconds (5 seconds)
                    Raise_Message("Connected to pipein")
                    ' AutoFlush pushes the line out at WriteLine, and PipeIn reads with the same
                    ' Encoding.Unicode.
                    Using writer As New StreamWriter(client, Encoding.Unicode) With {.AutoFlush = True}
                        writer.WriteLine(packetstr)

                        ' The byte count is for the log only. UTF-16 uses two bytes per char, so
                        ' 500 chars plus CrLf on Windows give 1000 + 4 = 1004.
                        Dim msgBytes As Integer = writer.Encoding.GetByteCount(packetstr)
                        Dim newlineBytes As Integer = writer.Encoding.GetByteCount(writer.NewLine)
                        Dim totalBytes As Integer = msgBytes + newlineBytes

                        ' Waits until the server has read every byte before the pipe is disposed.
                        ' A deregister is sent from Close, after which the client may exit right
                        ' away. Off Windows a pipe is a socket whose written bytes outlive the client,
                        ' and WaitForPipeDrain is not supported there.
                        If packet.PacketType = lorvitroIPC.ePacketType.Deregister AndAlso WinEnviron.isWindows Then client.WaitForPipeDrain()

                        Raise_Message("packet sent, writer bytes: " & totalBytes.ToString)
                    End Using
                End Using

            Catch ex As Exception When TypeOf ex Is TimeoutException OrElse (ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is TimeoutException)
                Raise_Message("Failed to connect to the server within the timeout period.", True)
            Catch ex As IOException
                ' This catch block will handle IO errors that might occur during the pipe communication.
                ' For example, if the client tries to write to a closed pipe.
                If ex.Message.IndexOf("Pipe is broken", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Raise_Message("The pipe connection was broken by the server.", True)
                Else
                    Raise_Message("An I/O error occurred: " & ex.Message, True)
                End If
            Catch ex As Exception
                ' This block handles any other unforeseen errors.
                Raise_Message("Unexpected error: " & ex.Message, True)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Shared memory receiver. Three kernel objects share one base name: iname_map holds a 4-byte
    ''' length followed by the UTF-16 packet bytes, iname_event signals a write, and iname_mutex
    ''' keeps the reader and writer apart. The worker waits on the event, reads under the mutex and
    ''' reports the text back as PipeIn does.
    ''' </summary>
    Private Class ShmIn
        Inherits lorvitroXMLBase

        Public Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean
            Return True
        End Function


        Public Event Messages(stack As lorvitroMessages)
        Public Event Packet(obj_packet As Packet)

        Private eventName As String
        Private packetcount As Integer
        Private mapName As String
        Private running As Boolean
        Private WithEvents worker As BackgroundWorker
        Private writeMutexName As String

        Public Sub New(ByVal iname As String)
            ' These suffixes must match the names ShmOut builds from the target's Addr; for
            ' example, base shm_srv gives shm_srv_map, shm_srv_event and shm_srv_mutex.
            Me.mapName = iname & "_map"
            Me.eventName = iname & "_event"
            Me.writeMutexName = iname & "_mutex"
        End Sub

        Public Overloads ReadOnly Property Status As lorvitroMessages
            Get
                ' Extends MyBase.Status with the object names and counters.
                Dim imessages As lorvitroMessages = MyBase.Status
                With imessages
                    .StoreTitled("mapname", Me.mapName, NameOf(Status))
                    .StoreTitled("eventname", Me.eventName, NameOf(Status))
                    .StoreTitled("running", Me.running.ToString, NameOf(Status))
                    .StoreTitled("packet count", Me.packetcount.ToString, NameOf(Status))
                End With

                Return imessages
            End Get
        End Property

        ''' <summary>
        ''' The worker may sit in an untimed WaitOne on the event, so Close opens the same named
        ''' event and sets it. The worker wakes, sees running False and leaves its loop. A failure
        ''' to open the event is ignored.
        ''' </summary>
        Public Sub Close()
            If Not (Me.worker Is Nothing) AndAlso Me.worker.IsBusy Then
                running = False
                Try
                    Using e As New EventWaitHandle(False, EventResetMode.AutoReset, Me.eventName)
                        e.Set()
                    End Using
                Catch
                End Try
                ' CancelAsync only sets CancellationPending, which the worker checks after it
                ' wakes.
                Me.worker.CancelAsync()
            End If
        End Sub

        Public Sub Connect()
            Raise_Messages("instantiating worker")
            worker = New BackgroundWorker
            AddHandler worker.DoWork, AddressOf DoWorkHandler
            AddHandler worker.ProgressChanged, AddressOf ProgressChangedHandler
            With worker
                .WorkerSupportsCancellation = True
                .WorkerReportsProgress = True
                ' running is set before the worker starts, so its loop never sees it False.
                running = True
                ' No argument is passed, because the object names are already fields.
                .RunWorkerAsync()
            End With
            Raise_Messages("worker instantiated")
        End Sub

        Private Sub DoWorkHandler(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Dim packetstr As String
            Dim readMutex As Mutex = Nothing
            Dim hasMutex As Boolean
            Dim messageBytes As Byte()
            Dim length As Integer
            Dim syncEvent As EventWaitHandle = Nothing

            ' Initialize the EventWaitHandle and Mutex here
            Try
                ' Constructing a named event or mutex opens the existing object if a sender made
                ' it first, so either side may start first. If either one fails, the error is
                ' reported and the worker ends at once, leaving nothing listening.
                syncEvent = New EventWaitHandle(False, EventResetMode.AutoReset, Me.eventName)
                readMutex = New Mutex(False, Me.writeMutexName)
            Catch ex As Exception
                Me.worker.ReportProgress(0, "Error creating sync objects: " & ex.Message)
                Return
            End Try

            While Me.running AndAlso Not Me.worker.CancellationPending
                ' Wait for a signal from the writer
                syncEvent.WaitOne()

                ' A wake-up can come from a packet or from Close, and the flags tell them apart
                ' before anything is read.
                If Not Me.running OrElse Me.worker.CancellationPending Then Exit While

                hasMutex = False
                Try
                    Try
                        ' Add explicit timeout for mutex wait
                        hasMutex = readMutex.WaitOne(3000) ' Wait up to 3 seconds for mutex
                    Catch ex As AbandonedMutexException
                        ' Previous owner abandoned the mutex - we can still proceed
                        hasMutex = True
                    End Try

                    ' Without the mutex after 3 s, this signal is dropped and the loop waits for
                    ' the next one.
                    If hasMutex Then
                        Try
                            ' Open the memory-mapped file and create a stream to read
                            Using mapFile As MemoryMappedFile = MemoryMappedFile.OpenExisting(Me.mapName)
                                ' The view starts at offset 0, where ShmOut wrote the Int32
                                ' length.
                                Using stream = mapFile.CreateViewStream()
                                    Using reader = New BinaryReader(stream, Encoding.Unicode)
                                        ' Read the length of the message
                                        length = reader.ReadInt32()
                                        ' Validate length is reasonable
                                        If length > 0 AndAlso length < 1000000 Then
                                            ' Read the message data
                                            messageBytes = reader.ReadBytes(length)
                                            ' Example: a length of 600 reads 600 bytes, decoded as
                                            ' 300 UTF-16 chars. A length of 0 or less, or 1000000
                                            ' or more, skips the read and reports nothing.
                                            packetstr = Encoding.Unicode.GetString(messageBytes)
                                            ' Use async reporting to prevent blocking, include the actual message content
                                            Me.worker.ReportProgress(1, packetstr)
                                        End If
                                    End Using
                                End Using
                            End Using
                        Finally
                            ' Always release the mutex
                            readMutex.ReleaseMutex()
                        End Try
                    End If
                Catch ex As FileNotFoundException
                    ' do nothing
                Catch ex As Exception
                    ' A FileNotFoundException from OpenExisting, raised when no map of that name
                    ' exists, is dropped silently above. Any other error is reported as status
                    ' text, and the loop keeps waiting.
                    Me.worker.ReportProgress(0, "Error reading shared memory: " & ex.Message)
                End Try
            End While

            ' Dispose of the EventWaitHandle and Mutex here
            If Not (syncEvent Is Nothing) Then syncEvent.Dispose()
            ' Both handles are disposed when the loop ends, on the worker thread that created
            ' them.
            If Not (readMutex Is Nothing) Then readMutex.Dispose()
        End Sub

        ''' <summary>
        ''' Mirrors PipeIn's handler: 0 carries status text, and 1 carries packet XML to parse and
        ''' raise.
        ''' </summary>
        Private Sub ProgressChangedHandler(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
            Dim packetstr As String
            Dim message As String
            Dim obj_packet As Packet
            Dim failmsgs As lorvitroMessages

            message = "shm/" & mapName & " "
            If Not (e.UserState Is Nothing) Then
                packetstr = e.UserState.ToString

                ' For percentage 0, it's an error or status message
                If e.ProgressPercentage = 0 Then
                    Raise_Messages(message & packetstr.Replace("System.ComponentModel.BackgroundWorker", ""))
                Else
                    ' For percentage 1, it's a successful packet
                    packetcount += 1
                    obj_packet = New Packet
                    obj_packet.FromXmlString(packetstr)
                    If obj_packet.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                        Raise_Messages(message & " packet:" & obj_packet.DisplayString)
                        RaiseEvent Packet(obj_packet)
                    Else
                        failmsgs = TraceMessages(NameOf(ProgressChangedHandler))
                        failmsgs.Store($"IPC Deserialization Failed on '{message}'.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf(ProgressChangedHandler))
                        ' Each child message is raised to error severity before chaining, so the
                        ' details carry the same severity as the failure line.
                        For Each onemessage As lorvitroMessages.lorvitroMessage In obj_packet.lorvitroMessages
                            onemessage.Route.Severity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError
                            failmsgs.Chain(onemessage, NameOf(ProgressChangedHandler))
                        Next
                        RaiseEvent Messages(failmsgs)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Unlike in PipeIn, messages here are trace level and tagged with this method's name
        ''' rather than the caller's.
        ''' </summary>
        Private Sub Raise_Messages(ByVal messageText As String, Optional ByVal asError As Boolean = False, <CallerMemberName> Optional ByVal callerMember As String = "")
            Dim imessages As lorvitroMessages = TraceMessages(NameOf(Raise_Messages))
            imessages.Store(messageText, If(asError, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo), NameOf(Raise_Messages))

            RaiseEvent Messages(imessages)
        End Sub
    End Class

    ''' <summary>
    ''' Shared memory sender. Each call writes one packet into the target's map while holding its
    ''' mutex, then sets its event.
    ''' </summary>
    Private Class ShmOut
        Inherits lorvitroXMLBase

        Public Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean
            Return True
        End Function


        Public Event Messages(stack As lorvitroMessages)

        Public Sub New()
        End Sub

        Public ReadOnly Property Status As lorvitroMessages
            Get
                Dim imessages As lorvitroMessages = StatusMessages(NameOf(Status))
                imessages.StoreSep("shmout", NameOf(Status))

                Return imessages
            End Get
        End Property

        Private Sub Raise_Messages(ByVal messageText As String, Optional ByVal asError As Boolean = False, <CallerMemberName> Optional ByVal callerMember As String = "")
            Dim imessages As lorvitroMessages = TraceMessages(NameOf(Raise_Messages))
            imessages.Store(messageText, If(asError, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo), NameOf(Raise_Messages))

            RaiseEvent Messages(imessages)
        End Sub

        ' shared memory sender since both server/client use the same code
        Public Sub SendPacket(ByVal packet As Packet)
            Dim packetstr As String = packet.ToXmlString(True)
            Dim rawBytes As Byte()
            Dim rawLength As Integer

            ' A packet that fails to serialize is reported as an error, and nothing is written.
            If packet.XMLState <> lorvitroXMLBase.eXmlState.SerializedSuccess Then
                Raise_Messages($"Packet serialization failed: {packet.XMLState.ToString}", True)
                Exit Sub
            End If

            rawBytes = Encoding.Unicode.GetBytes(packetstr)
            ' Example: a 300-char packet gives 600 bytes, so the map needs 604, of which 4 hold
            ' the Int32 length ahead of the data.
            rawLength = rawBytes.Length

            ' Follows ShmIn's suffixes on the target's Addr; for example, Addr shm_app_srv_resp
            ' gives shm_app_srv_resp_map plus the matching event and mutex.
            Dim mapName As String = $"{packet.TargetPartner.Addr}_map"
            Dim eventName As String = $"{packet.TargetPartner.Addr}_event"
            Dim writeMutexName As String = $"{packet.TargetPartner.Addr}_mutex"

            ' We'll allocate space for the message plus an integer to indicate the size of the message.
            Dim shmsize As Long = rawLength + 4

            Dim syncEvent As EventWaitHandle = Nothing
            Dim writeMutex As Mutex = Nothing
            ' hasMutex guards the release in Finally, because releasing a mutex this thread
            ' doesn't own throws.
            Dim hasMutex As Boolean = False

            Try
                ' Create or open the event and mutex for synchronization
                syncEvent = New EventWaitHandle(False, EventResetMode.AutoReset, eventName)
                writeMutex = New Mutex(False, writeMutexName)

                ' Wait a short time for the mutex to ensure another write operation is not in progress
                hasMutex = writeMutex.WaitOne(5000) ' adjust the timeout as appropriate
                If Not hasMutex Then
                    ' A timeout is turned into an exception so that the single catch below reports
                    ' it.
                    Throw New TimeoutException("Timeout waiting for shared memory write lock.")
                End If

                ' Create or open the memory-mapped file
                Using mmf As MemoryMappedFile = MemoryMappedFile.CreateOrOpen(mapName, shmsize, MemoryMappedFileAccess.ReadWrite)
                    ' CreateOrOpen reuses an existing map of the same name. BinaryWriter writes
                    ' the Int32 little-endian, which BinaryReader.ReadInt32 reads back in ShmIn.
                    Using stream As MemoryMappedViewStream = mmf.CreateViewStream()
                        Using writer As New BinaryWriter(stream, Encoding.Unicode)
                            ' The length goes first so the reader knows how far to read. Stale
                            ' bytes past it, left by an earlier longer packet, are ignored.
                            writer.Write(rawLength)  ' Write the length of the message
                            writer.Write(rawBytes)   ' Write the message data
                        End Using
                    End Using
                End Using

                ' Signal the client
                syncEvent.Set()

            Catch ex As Exception
                ' report the failure so the calling code is aware
                Raise_Messages("Shared memory transmission failed: " & ex.Message, True)
            Finally
                ' Always release the mutex
                If hasMutex Then
                    ' The event was set while the mutex was still held. A woken reader then blocks
                    ' on the mutex until this Finally releases it, so it never reads a
                    ' half-written map.
                    Try
                        writeMutex.ReleaseMutex()
                    Catch
                        ' Silent catch if releasing the mutex fails
                    End Try
                End If

                ' Dispose of the event and mutex
                If syncEvent IsNot Nothing Then
                    ' Disposing closes this process's handles only; the objects stay alive while
                    ' the receiver holds its own handles.
                    syncEvent.Dispose()
                End If
                If writeMutex IsNot Nothing Then
                    writeMutex.Dispose()
                End If
            End Try
        End Sub

    End Class

End Class
