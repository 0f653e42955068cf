' Client and listener for a logging server over djslComm IPC, carrying two XML-serialized request
' kinds: rqConfig for log settings and rqMsg for log messages. Every sender overload builds an
' rqConfig or rqMsg and hands it to the inherited SendRequest. Incoming packets that the base
' class leaves unhandled reach OnUnhandledRequest. It matches the header, deserializes AppXML,
' stamps the sender's name on the result and raises the matching typed event. Deserialization
' errors collected during that pass are reported afterwards through Raise_Message, and the
' Initialize overloads bind the connection to SERVER_NAME.
Imports System.Xml.Serialization

Public Class djslComm_Log
    Inherits djslComm

    'PUBLIC SPECIFIC - CHANGES BASED ON SERVER - these values will be used by children
    Public Const SERVER_NAME As String = "renneFen"
    Public Const IPCTYPE As djslIPC.eIPCType = djslIPC.eIPCType.ptPipe

    'REQUEST TYPES
    Public Enum eAppReqType
        rqConfig = 100
        rqLog = 101
        rqFlowerBox = 102
        rqMsg = 103
    End Enum

    'LOG DESTINATIONS
    <Flags>
    Public Enum eLogDest
        ''' <summary>
        ''' Values are distinct powers of two so destinations combine with Or; for example lForm Or
        ''' lFile gives 5, and ToString on that value yields "lForm, lFile".
        ''' </summary>
        lForm = 1
        lSystem = 2
        lFile = 4
        lConsole = 8
        lDatabase = 16
    End Enum

    'SAVE DESTINATIONS
    Public Enum eSaveType
        ''' <summary>
        ''' Plain ordinals rather than flags, so exactly one save policy applies to a config.
        ''' </summary>
        Force_If_Any = 0
        Prompt_If_Any = 1
        Force_If_Error = 2
        Prompt_If_Error = 3
        Never = 4
    End Enum

    'CONFIG
    <XmlRoot("rqConfig")>
    Public Class rqConfig
        Inherits djslBase
        Public Const XMLHEADER As String = "rqConfig"

        <XmlElement("LogDest")>
        Public Property LogDest As eLogDest = eLogDest.lForm
        <XmlElement>
        Public Property LogPath As String = clsMusicShow.MUSICSHOWLOGS
        <XmlElement>
        Public Property SaveType As eSaveType = eSaveType.Prompt_If_Error
        <XmlElement>
        Public Property Source As String
        <XmlElement>
        Public Property Speech As Boolean = False
        ''' <summary>
        ''' The Boolean travels as text under the RespReq element; the getter writes "True" or
        ''' "False", and the setter accepts those case-insensitively through Boolean.TryParse but
        ''' ignores anything else, so "yes" leaves RespReq at its previous value (False by default).
        ''' </summary>
        <XmlElement("RespReq")>
        Public Property RespReqString As String
            Get
                Return RespReq.ToString
            End Get
            Set(value As String)
                Dim ibool As Boolean
                If Boolean.TryParse(value, ibool) Then RespReq = ibool
            End Set
        End Property
        <XmlIgnore>
        Public Property RespReq As Boolean = False
        ''' <summary>
        ''' Not serialized; it is filled only on the receiving side from the packet's source partner
        ''' name.
        ''' </summary>
        <XmlIgnore>
        Public Property RequestSource As String = ""
        ''' <summary>
        ''' Fixed to rqConfig and read only to label DisplayString and ChildStatus output.
        ''' </summary>
        <XmlIgnore>
        Private _ReqType As eAppReqType = eAppReqType.rqConfig

        <XmlIgnore>
        Public ReadOnly Property DisplayString As String
            Get
                Return "reqtype(" & _ReqType.ToString & ") source(" & Source & ") logdest(" & LogDest.ToString & ") logpath(" & LogPath & ") savetype(" & SaveType.ToString & ") speech(" & Speech.ToString & ") respreq(" & RespReq.ToString & ")"
            End Get
        End Property

        ''' <summary>
        ''' Builds a status stack headed by a major separator named XMLHEADER, followed by one
        ''' name/value entry per setting in the same order as DisplayString.
        ''' </summary>
        <XmlIgnore>
        Public Overrides ReadOnly Property ChildStatus As djslStack
            Get
                Dim istack As New djslStack
                With istack
                    .PushSep(XMLHEADER, djslStack.eSepType.maj)
                    .PushStatus("reqtype", _ReqType.ToString)
                    .PushStatus("source", Source)
                    .PushStatus("logdest", LogDest.ToString)
                    .PushStatus("logpath", LogPath)
                    .PushStatus("savetype", SaveType.ToString)
                    .PushStatus("speech", Speech.ToString)
                    .PushStatus("respreq", RespReq.ToString)
                End With
                Return istack
            End Get
        End Property

        <XmlIgnore>
        Public Property XMLFile As String = ""

        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor; it creates the object first and then
        ''' assigns each element present, so settings missing from the XML keep their initializer
        ''' defaults.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(isource As String, ilogdest As eLogDest, ilogpath As String, isavetype As eSaveType, Optional ispeech As Boolean = False, Optional respreq As Boolean = False)
            Source = isource
            LogDest = ilogdest
            LogPath = ilogpath
            SaveType = isavetype
            Speech = ispeech
            ' Me is required because the respreq parameter hides the property of the same name.
            Me.RespReq = respreq
        End Sub
    End Class
    <XmlRoot("rqMsg")>
    Public Class rqMsg
        Inherits djslBase
        Public Const XMLHEADER As String = "rqMsg"

        <XmlElement("Message")>
        Public Property Message As djslMessage
        <XmlElement("RespReq")>
        Public Property RespReqString As String
            Get
                Return RespReq.ToString
            End Get
            Set(value As String)
                Dim ibool As Boolean
                If Boolean.TryParse(value, ibool) Then RespReq = ibool
            End Set
        End Property
        <XmlIgnore>
        Public Property RespReq As Boolean = False
        <XmlIgnore>
        Private _ReqType As eAppReqType = eAppReqType.rqMsg
        ''' <summary>
        ''' Message text is pushed only when a message exists, while the respreq line is always
        ''' pushed, so a request without a message still yields one entry.
        ''' </summary>
        <XmlIgnore>
        Public Overrides ReadOnly Property ChildStatus As djslStack
            Get
                Dim istack As New djslStack
                If Message IsNot Nothing Then istack.Push(Message.Message, djslMessage.eSeverity.msInfo)
                istack.Push("respreq:" & RespReq.ToString, djslMessage.eSeverity.msInfo)
                Return istack
            End Get
        End Property

        <XmlIgnore>
        Public Property XMLFile As String = ""

        Public Sub New()
            ' Gives a default-constructed or freshly deserialized rqMsg a non-null Message;
            ' deserialization replaces it only when the XML has a Message element.
            Message = New djslMessage
        End Sub
        ''' <summary>
        ''' The argument is stored as given, so passing Nothing leaves Message null, which is why
        ''' ChildStatus and the listener check for it.
        ''' </summary>
        Public Sub New(Message As djslMessage, Optional respreq As Boolean = False)
            Me.Message = Message
            Me.RespReq = respreq
        End Sub
    End Class

    'EVENTS 
    Public Event comm_config_request(config As rqConfig, senderName As String)
    ''' <summary>
    ''' Both request events are raised only from OnUnhandledRequest, after the sender's name has
    ''' been stamped onto the request.
    ''' </summary>
    Public Event comm_message_request(msg As rqMsg, senderName As String)

    'SENDERS
    Public Sub Request_Config(rqcontrol As rqConfig)
        SendRequest(rqcontrol)
    End Sub
    Public Sub Request_FlowerBox(isource As String, imessage As String, Optional iseverity As djslMessage.eSeverity = djslMessage.eSeverity.msInfo, Optional respreq As Boolean = False)
        ' Flower-box text is sent as an ordinary rqMsg whose djslMessage carries the source and
        ' AsFlowerBox = True, so receivers tell it apart by that flag rather than by request type.
        Request_Msg(New rqMsg(New djslMessage(imessage, iseverity) With {.Source = isource, .AsFlowerBox = True}, respreq))
    End Sub
    Public Sub Request_Msg(msg As djslMessage, Optional respreq As Boolean = False)
        Request_Msg(New rqMsg(msg, respreq))
    End Sub
    Public Sub Request_Msg(msg As String, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.msInfo, Optional respreq As Boolean = False)
        Request_Msg(New rqMsg(New djslMessage(msg, severity), respreq))
    End Sub
    ''' <summary>
    ''' Every Request_Msg and Request_FlowerBox overload ends here, making this the single point
    ''' where message requests enter SendRequest.
    ''' </summary>
    Public Sub Request_Msg(rqmsg As rqMsg)
        SendRequest(rqmsg)
    End Sub

    'CONSTRUCTOR
    Public Sub New(diagmode As eDiagMode, Optional realtimelogging As Boolean = False, Optional raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub

    'SUBSCRIBERS
    Public Overloads Sub Initialize(ihandle As IntPtr, client_name As String, Optional waitforserver As Boolean = True)
        ' Binds to SERVER_NAME over a pipe; waitforserver defaults to True, so unless told
        ' otherwise the base call is asked to wait for the server.
        Initialize(ihandle, client_name, SERVER_NAME, waitforserver, djslIPC.eIPCType.ptPipe, Nothing)
    End Sub
    Public Overloads Sub Initialize()
        ' Passes only the server name, leaving handle, client name and transport to the base
        ' overload.
        Initialize(SERVER_NAME)
    End Sub

    'LISTENERS
    Protected Overloads Overrides Sub OnUnhandledRequest(packet As djslIPC.Packet)
        ' Packets without application XML cannot hold either request type, so they go straight to
        ' the base handler and skip the error report below.
        If String.IsNullOrWhiteSpace(packet.AppXML) Then
            MyBase.OnUnhandledRequest(packet)
            Exit Sub
        End If
        Dim ixml As New djslXML
        ' Select Case True runs the first branch whose packet(...) test is True, so a packet
        ' matching both headers would be treated as rqConfig.
        Select Case True
            Case packet(rqConfig.XMLHEADER)
                Dim rqcfg = ixml.Deserialize(Of rqConfig)(packet.AppXML)
                If rqcfg IsNot Nothing Then
                    ' The sender's name is kept here because RequestSource is not serialized and
                    ' so never arrives in the XML.
                    rqcfg.RequestSource = packet.SourcePartner.Name
                    RaiseEvent comm_config_request(rqcfg, packet.SourcePartner.Name)
                Else
                    Raise_Message(New djslMessage($"Error: Failed to deserialize rqConfig packet from '{packet.SourcePartner.Name}'.", djslMessage.eSeverity.msError))
                End If
            Case packet(rqMsg.XMLHEADER)
                Dim rqMsg = ixml.Deserialize(Of rqMsg)(packet.AppXML)
                If rqMsg IsNot Nothing Then
                    ' Overwrites whatever Application the sender put in the message with the
                    ' partner name the packet actually came from.
                    If rqMsg.Message IsNot Nothing Then
                        rqMsg.Message.Application = packet.SourcePartner.Name
                    End If
                    RaiseEvent comm_message_request(rqMsg, packet.SourcePartner.Name)
                Else
                    Raise_Message(New djslMessage($"Error: Failed to deserialize rqMsg packet from '{packet.SourcePartner.Name}'.", djslMessage.eSeverity.msError))
                End If
            Case Else
                MyBase.OnUnhandledRequest(packet)
        End Select
        ' Checked after the Select, so a failed deserialization is reported both by the branch's
        ' own error and by one message per inner XML error.
        If ixml.ContainsErrors Then
            Raise_Message(New djslMessage("Warning: Communication packet deserialization failed inside djslComm_Log child.", djslMessage.eSeverity.msError))
            For Each msg In ixml.Stack(False)
                Raise_Message(New djslMessage($"Inner XML Error: {msg.Message}", djslMessage.eSeverity.msError))
            Next
        End If
    End Sub

End Class
