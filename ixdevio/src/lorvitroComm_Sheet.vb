' Pipe client for the sheet server named by SERVER_NAME, built on lorvitroComm. Every
' Request_Sheet overload ends in the one that sends an rqSheet, which is built either from an
' action alone or from a Song's sheet and length together with an action. Incoming packets
' carrying rqSheet XML are rebuilt and raised as comm_sheet_request with the sender's name. If
' rebuilding fails, error and XMLDiag messages are raised instead. Any other packet goes to the
' base handler. SheetActionString turns an action bit mask into a comma-separated list of names.
Imports System.Xml.Serialization

Public Class lorvitroComm_Sheet
  Inherits lorvitroComm

  ''' <summary>
  ''' a_None is 0 and each action is one bit from 1 to 32, so a_Load Or a_Play is 3.
  ''' </summary>
  <Flags()>
  Public Enum eSheetAction
    a_None = 0
    a_Load = 2 ^ 0
    a_Play = 2 ^ 1
    a_Stop = 2 ^ 2
    a_Reset = 2 ^ 3
    a_Resume = 2 ^ 4
    a_Restart = 2 ^ 5
  End Enum

  Public Enum eAppReqType
    rqSheet = 100
  End Enum

#Region "Client Pipe"
  Private Const SERVER_NAME As String = "lanvoZo"
  Public Sub New(diagmode As eDiagMode, Optional realtimelogging As Boolean = False)
    MyBase.New(diagmode, realtimelogging)
  End Sub
  ''' <summary>
  ''' Unlike the log client, the fourth argument, which that client fills from waitforserver, is
  ''' fixed to False here.
  ''' </summary>
  Public Overloads Sub Initialize(ihandle As IntPtr, client_name As String)
    MyBase.Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
  End Sub
  ''' <summary>
  ''' Calls the Initialize overload that takes a single string, with the server name as its
  ''' argument.
  ''' </summary>
  Public Overloads Sub Initialize()
    Initialize(SERVER_NAME)
  End Sub
#End Region

#Region "Comm Requests"
  Public Sub Request_Sheet(action As eSheetAction)
    Request_Sheet(New rqSheet(action))
  End Sub
  Public Sub Request_Sheet(song As Song, action As eSheetAction)
    Request_Sheet(New rqSheet(song, action))
  End Sub
  Public Sub Request_Sheet(obj_sheet As rqSheet)
    SendRequest(obj_sheet)
  End Sub
#End Region

  ''' <summary>
  ''' Takes an Integer so that any mask can be named. Zero gives "none"; otherwise each set flag is
  ''' appended in declaration order, so 3 gives "load,play" and 33 gives "load,restart". Bits above
  ''' 32 add nothing, so 64 gives an empty string.
  ''' </summary>
  Public Shared Function SheetActionString(action As Integer) As String
    Dim result As String = ""
    If action = eSheetAction.a_None Then
      append(result, "none")
    End If
    If (action And eSheetAction.a_Load) <> 0 Then
      append(result, "load")
    End If
    If (action And eSheetAction.a_Play) <> 0 Then
      append(result, "play")
    End If
    If (action And eSheetAction.a_Stop) <> 0 Then
      append(result, "stop")
    End If
    If (action And eSheetAction.a_Reset) <> 0 Then
      append(result, "reset")
    End If
    If (action And eSheetAction.a_Resume) <> 0 Then
      append(result, "resume")
    End If
    If (action And eSheetAction.a_Restart) <> 0 Then
      append(result, "restart")
    End If
    Return result
  End Function
  ''' <summary>
  ''' Joins with commas and no leading separator: an empty base plus "load" gives "load", and adding
  ''' "play" then gives "load,play".
  ''' </summary>
  Private Shared Sub append(ByRef base As String, add As String)
    If base = "" Then
      base = add
    Else
      base += "," & add
    End If
  End Sub

  Protected Overrides Sub NonStandardRequest(packet As lorvitroIPC.Packet)
    Select Case True
      ' The blank-XML test is the first case, so for such packets the packet("rqSheet") test is
      ' never evaluated.
      Case String.IsNullOrWhiteSpace(packet.AppXML)
        MyBase.NonStandardRequest(packet)
        Return

      Case packet("rqSheet")
        Dim rq As New rqSheet()
        rq.FromXmlString(packet.AppXML)
        If rq.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
          RaiseEvent comm_sheet_request(rq, packet.SourcePartner.Name)
        Else
          ' Errors here are collected with LogMessages, whereas the log client uses
          ' XMLDiagMessages.
          Dim msgs = LogMessages()
          msgs.Store($"Error: Failed to deserialize rqSheet packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf([NonStandardRequest]))
          msgs.Chain(rq.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), NameOf([NonStandardRequest]))
          Raise_Messages(msgs)
        End If
        Return

      Case Else
        MyBase.NonStandardRequest(packet)
    End Select
  End Sub

#Region "Comm Events"
  Public Event comm_sheet_request(sheet As rqSheet, senderName As String)

#End Region
  ''' <summary>
  ''' Places a separator with the class name, and the server name, ahead of the base status. Because
  ''' it is Shadows, it is used only through a lorvitroComm_Sheet reference.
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
  <XmlRoot("rqSheet")>
  Public Class rqSheet
    Inherits lorvitroXMLBase
    Implements IComparable


    Public Const XMLHEADER As String = "rqSheet"
    Public Shadows Function Validate(validatetype As lorvitroBase.eValidateType) As Boolean
      Return True
    End Function

    <XmlElement("Action")>
    Public Property action As eSheetAction
    <XmlElement("Length")>
    Public Property Length As Decimal
    <XmlElement("Sheet")>
    Public Property Sheet As String = String.Empty
    ''' <summary>
    ''' As in rqConfig, respreq is written as text, and text that is not a Boolean leaves it
    ''' unchanged.
    ''' </summary>
    <XmlElement("RespReq")>
    Public Property RespReqString As String
      Get
        Return Me.respreq.ToString
      End Get
      Set(value As String)
        Dim b As Boolean
        If Boolean.TryParse(value, b) Then
          respreq = b
        End If
      End Set
    End Property
    ''' <summary>
    ''' Lists action, length and sheet, but not respreq.
    ''' </summary>
    Public Shadows ReadOnly Property Status As lorvitroMessages
      Get
        Dim stsMsgs = StatusMessages()
        With stsMsgs
          .StoreSep(XMLHEADER)
          .StoreTitled("Action", action.ToString)
          .StoreTitled("length", Length.ToString)
          .StoreTitled("sheet", Sheet)
        End With
        Return stsMsgs
      End Get
    End Property
    <XmlIgnore>
    Public Property respreq As Boolean = False
    <XmlIgnore>
    Private _reqtype As eAppReqType = eAppReqType.rqSheet
    <XmlIgnore>
    Public ReadOnly Property DisplayString As String
      Get
        ' Shows both the enum name and SheetActionString. For example, action 3 gives
        ' action(a_Load, a_Play) actionstr(load,play).
        Return "reqtype(" & _reqtype.ToString & ") action(" & action.ToString & ") actionstr(" & lorvitroComm_Sheet.SheetActionString(action) & ") sheet(" & Sheet & ") length(" & Length.ToString & ") respreq(" & respreq.ToString & ")"
      End Get
    End Property

    Public Sub New()
    End Sub
    Public Sub New(iaction As eSheetAction)
      Me.New()
      Me.action = iaction
    End Sub
    ''' <summary>
    ''' The only constructor that sets respreq; the others leave it False.
    ''' </summary>
    Public Sub New(iaction As eSheetAction, sheet As String, length As Decimal, Optional irespreq As Boolean = False)
      Me.New()
      Me.action = iaction
      Me.Sheet = sheet
      Me.Length = length
      Me.respreq = irespreq
    End Sub
    ''' <summary>
    ''' Copies the song's sheet and length. Passing Nothing for song raises a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(song As Song, action As eSheetAction)
      Me.New()
      Me.action = action
      Me.Sheet = song.Sheet
      Me.Length = song.Length
    End Sub
    ''' <summary>
    ''' Returns 0 only when action and Sheet match, and Length and respreq are ignored. Otherwise
    ''' requests are ordered by action, then by Sheet, and anything that is not an rqSheet sorts first.
    ''' </summary>
    Public Function CompareTo(x As Object) As Integer Implements IComparable.CompareTo
      Dim b As rqSheet = TryCast(x, rqSheet)
      If b Is Nothing Then Return 1
      ' Compares the numeric masks, so a_Load (1) sorts before a_Load Or a_Play (3), which sorts
      ' before a_Stop (4).
      If action <> b.action Then Return CInt(action).CompareTo(CInt(b.action))
      ' The ordinal comparison goes by character code, so "B" sorts before "a".
      Return String.CompareOrdinal(Sheet, b.Sheet)
    End Function

  End Class
#End Region
End Class
