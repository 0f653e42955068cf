' Client side of a named-pipe link to the server named by SERVER_NAME, built on lorvitroComm.
' Outgoing calls wrap either a log configuration or a single message in an XML request object and
' pass it to SendRequest. Incoming packets whose application XML is an rqConfig or rqMessage are
' rebuilt into those same nested classes and raised as events, together with the sender's name.
' When a packet cannot be rebuilt, diagnostic messages are raised in place of the event. Packets
' with no application XML, or of any other kind, go to the base handler.
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports ixdevio.lorvitroComm_Log.rqMessage

Public Class lorvitroComm_Log
  Inherits lorvitroComm

  ''' <summary>
  ''' Values start at 100, so rqLog is 101 and rqMessage is 102. These values only label requests in
  ''' DisplayString and Status.
  ''' </summary>
  Public Enum eAppReqType
    rqConfig = 100
    rqLog
    rqMessage
  End Enum

  ''' <summary>
  ''' Each value is one bit (2 ^ n gives 1, 2, 4, 8 and 16), so destinations can be combined: lForm
  ''' Or lFile is 5.
  ''' </summary>
  <Flags()>
  Public Enum eLogDest
    lForm = 2 ^ 0
    lSystem = 2 ^ 1
    lFile = 2 ^ 2
    lConsole = 2 ^ 3
    lDatabase = 2 ^ 4
  End Enum

  ''' <summary>
  ''' Carried in rqConfig.SaveType, which defaults to Prompt_If_Error.
  ''' </summary>
  Public Enum eSaveType
    Force_If_Any
    Prompt_If_Any
    Force_If_Error
    Prompt_If_Error
    Never
  End Enum

#Region "Comm Requests"
  Public Sub Request_Config(rqcontrol As rqConfig)
    SendRequest(rqcontrol)
  End Sub
  Public Sub Request_Msg(msg As lorvitroMessages.lorvitroMessage, <CallerMemberName()> Optional ByVal member As String = "")
    ' Wraps the message in a new rqMessage so that it travels as XML, the same way a config
    ' request does.
    SendRequest(New rqMessage(msg))
  End Sub
#End Region

#Region "Client Pipe"
  Public Const SERVER_NAME As String = "renneFen"
  Public Sub New(diagmode As eDiagMode, Optional realtimelogging As Boolean = False)
    MyBase.New(diagmode, realtimelogging)
  End Sub
  ''' <summary>
  ''' waitforserver defaults to True and is passed through unchanged. The server name and pipe
  ''' transport are fixed, and the last argument is Nothing.
  ''' </summary>
  Public Overloads Sub Initialize(ihandle As IntPtr, client_name As String, Optional waitforserver As Boolean = True)
    MyBase.Initialize(ihandle, client_name, SERVER_NAME, waitforserver, lorvitroIPC.eIPCType.ptPipe, Nothing)
  End Sub

  ''' <summary>
  ''' Calls the Initialize overload that takes a single string, with the server name as its
  ''' argument. No window handle is given.
  ''' </summary>
  Public Overloads Sub Initialize()
    Initialize(SERVER_NAME)
  End Sub

  Protected Overrides Sub NonStandardRequest(packet As lorvitroIPC.Packet)
    ' A packet without application XML cannot hold either nested request, so it goes straight to
    ' the base handler.
    If String.IsNullOrWhiteSpace(packet.AppXML) Then
      MyBase.NonStandardRequest(packet)
      Return
    End If

    ' Select Case True takes the first branch whose packet test is True, so an rqConfig match is
    ' checked before rqMessage.
    Select Case True
      Case packet("rqConfig")
        Dim rq As New rqConfig()
        rq.FromXmlString(packet.AppXML)
        If rq.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
          ' RequestSource is XmlIgnore, so it never arrives over the pipe. It is set from the
          ' sending partner before any handler sees the request.
          rq.RequestSource = packet.SourcePartner.Name
          RaiseEvent comm_config_request(rq, packet.SourcePartner.Name)
        Else
          ' When deserialization fails, no event is raised. An error, followed by the object's
          ' XMLDiag messages, is raised through Raise_Messages instead.
          Dim msgs = XMLDiagMessages(NameOf([NonStandardRequest]))
          msgs.Store($"Error: Failed to deserialize rqConfig packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf([NonStandardRequest]))
          msgs.Chain(rq.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), NameOf([NonStandardRequest]))
          Raise_Messages(msgs)
        End If
      Case packet("rqMessage")
        Dim rq As New rqMessage()
        rq.FromXmlString(packet.AppXML)
        ' Unlike rqConfig, no RequestSource is set here, so handlers learn the sender only from
        ' the event's second argument.
        If rq.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
          RaiseEvent comm_message_request(rq, packet.SourcePartner.Name)
        Else
          Dim msgs = XMLDiagMessages(NameOf([NonStandardRequest]))
          msgs.Store($"Error: Failed to deserialize rqMsg packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf([NonStandardRequest]))
          msgs.Chain(rq.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), NameOf([NonStandardRequest]))
          Raise_Messages(msgs)
        End If
      Case Else
        MyBase.NonStandardRequest(packet)
    End Select
  End Sub

#End Region

#Region "Comm Events"
  Public Event comm_config_request(config As rqConfig, senderName As String)
  Public Event comm_message_request(msg As rqMessage, senderName As String)
#End Region
  ''' <summary>
  ''' This is Shadows, not Overrides, so it is only used through a lorvitroComm_Log reference. The
  ''' separator and server name come before the base status.
  ''' </summary>
  Public Shadows ReadOnly Property Status As lorvitroMessages
    Get
      Dim msgs = StatusMessages()
      msgs.Source = Me.GetType.Name
      msgs.StoreSep(Me.GetType.Name)
      msgs.StoreTitled("Server_Name", SERVER_NAME)
      msgs.Chain(MyBase.Status)
      Return msgs
    End Get
  End Property
#Region "XML Objects"
  <XmlRoot("rqConfig")>
  Public Class rqConfig
    Inherits lorvitroXMLBase

    Public Const XMLHEADER As String = "rqConfig"
    ''' <summary>
    ''' This is Shadows, so it is not reached through a lorvitroXMLBase reference. It accepts
    ''' every request.
    ''' </summary>
    Public Shadows Function Validate(validatetype As lorvitroBase.eValidateType) As Boolean
      Return True
    End Function

    <XmlElement("LogDest")>
    Public Property LogDest As eLogDest = eLogDest.lForm
    <XmlElement("LogPath")>
    Public Property LogPath As String = ShowRepository.MUSICSHOWSUPPORTREPORTS
    <XmlElement("SaveType")>
    Public Property SaveType As eSaveType = eSaveType.Prompt_If_Error
    <XmlElement("Source")>
    Public Property Source As String
    <XmlElement("Speech")>
    Public Property Speech As Boolean = False

    ''' <summary>
    ''' RespReq is written as text. The setter keeps the current value when the text is not a
    ''' Boolean, so "yes" leaves RespReq unchanged, while "true" or " False " parse.
    ''' </summary>
    <XmlElement("RespReq")>
    Public Property RespReqString As String
      Get
        Return RespReq.ToString
      End Get
      Set(value As String)
        Dim b As Boolean
        If Boolean.TryParse(value, b) Then
          RespReq = b
        End If
      End Set
    End Property

    <XmlIgnore>
    Public Property RespReq As Boolean = False
    <XmlIgnore>
    Public Property RequestSource As String = ""

    <XmlIgnore>
    Private _ReqType As eAppReqType = eAppReqType.rqConfig

    <XmlIgnore>
    Public ReadOnly Property DisplayString As String
      Get
        ' For example, lForm Or lFile appears as logdest(lForm, lFile).
        Return "reqtype(" & _ReqType.ToString & ")" &
          " source(" & Source & ")" &
          " logdest(" & LogDest.ToString & ")" &
          " logpath(" & LogPath & ")" &
          " savetype(" & SaveType.ToString & ")" &
          " speech(" & Speech.ToString & ")" &
          " respreq(" & RespReq.ToString & ")"
      End Get
    End Property
    <XmlIgnore>
    Public Shadows ReadOnly Property Status As lorvitroMessages
      Get
        Dim msgs = StatusMessages()
        msgs.StoreSep(XMLHEADER)
        msgs.StoreTitled("reqtype", _ReqType.ToString)
        msgs.StoreTitled("source", Source)
        msgs.StoreTitled("logdest", LogDest.ToString)
        msgs.StoreTitled("logpath", LogPath)
        msgs.StoreTitled("savetype", SaveType.ToString)
        msgs.StoreTitled("speech", Speech.ToString)
        msgs.StoreTitled("respreq", RespReq.ToString)
        Return msgs
      End Get
    End Property

    <XmlIgnore>
    Public Property XMLFile As String = ""

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Sets every serialized property; RequestSource and XMLFile keep their defaults.
    ''' </summary>
    Public Sub New(isource As String, ilogdest As lorvitroComm_Log.eLogDest, ilogpath As String, isavetype As eSaveType, Optional ByVal ispeech As Boolean = False, Optional ByVal respreq As Boolean = False)
      Source = isource
      LogDest = ilogdest
      LogPath = ilogpath
      SaveType = isavetype
      Speech = ispeech
      Me.RespReq = respreq
    End Sub

  End Class

  <XmlRoot("rqMessage")>
  Public Class rqMessage
    Inherits lorvitroXMLBase

    Public Const XMLHEADER As String = "rqMessage"
    Public Shadows Function Validate(validatetype As lorvitroBase.eValidateType) As Boolean
      Return True
    End Function

    <XmlElement("Message")>
    Public Property message As lorvitroMessages.lorvitroMessage
    <XmlIgnore>
    Private _ReqType As eAppReqType = eAppReqType.rqMessage

    <XmlIgnore>
    Public Shadows ReadOnly Property Status As lorvitroMessages
      Get
        Dim msgs = StatusMessages()
        ' message is Nothing only when the one-argument constructor was given Nothing. In that
        ' case no content line is added.
        If message IsNot Nothing Then
          msgs.Store(message.Content.ToFormat(lorvitroMessages.lorvitroMessage.ePresentationFormat.pfFull))
        End If
        Return msgs
      End Get
    End Property

    <XmlIgnore>
    Public Property XMLFile As String = ""

    Public Sub New()
      ' Starts with a fresh message, so message is set after plain construction.
      message = New lorvitroMessages.lorvitroMessage()
    End Sub

    Public Sub New(message As lorvitroMessages.lorvitroMessage)
      Me.message = message
    End Sub

  End Class
#End Region
End Class
