' Client and listener for a sheet-playback server over djslComm IPC, using one XML-serialized
' request, rqSheet, which carries a combinable action, a sheet string and a length. The sender
' overloads build an rqSheet from an action or a song, or take a ready-made one, and pass it to
' the inherited SendRequest. Incoming packets that the base class leaves unhandled are matched by
' header in OnUnhandledRequest, deserialized and raised as comm_sheet_request with the sender's
' name. SheetActionString turns an action value into readable text for DisplayString.
Imports System.Xml.Serialization

Public Class djslComm_Sheet
    Inherits djslComm

    'PRIVATE
    Private Const SERVER_NAME As String = "lanvoZo"

    'REQUEST TYPES
    Public Enum eAppReqType
        rqSheet = 100
    End Enum

    'ACTIONS
    <Flags>
    Public Enum eSheetAction
        ''' <summary>
        ''' a_None is zero and the rest are single bits, so one request can ask for several steps,
        ''' e.g. a_Load Or a_Play = 3.
        ''' </summary>
        a_None = 0
        a_Load = 1
        a_Play = 2
        a_Stop = 4
        a_Reset = 8
        a_Resume = 16
        a_Restart = 32
    End Enum

    'SHEET
    <XmlRoot("rqSheet")>
    Public Class rqSheet
        Inherits djslBase
        Implements IComparable
        Public Const XMLHEADER As String = "rqSheet"

        <XmlElement("Action")>
        Public Property action As eSheetAction
        <XmlElement("Length")>
        Public Property Length As Decimal
        <XmlElement("Sheet")>
        Public Property Sheet As String
        <XmlElement("RespReq")>
        Public Property RespReqString As String
            Get
                ' Text-backed Boolean: "true" or "False" parse case-insensitively, while any other
                ' text leaves respreq unchanged.
                Return respreq.ToString
            End Get
            Set(value As String)
                Dim ibool As Boolean
                If Boolean.TryParse(value, ibool) Then respreq = ibool
            End Set
        End Property

        ''' <summary>
        ''' Reports action, length and sheet under a major separator; respreq is not included.
        ''' </summary>
        Public Overrides ReadOnly Property ChildStatus As djslStack
            Get
                Dim istack As New djslStack
                With istack
                    .PushSep(XMLHEADER, djslStack.eSepType.maj)
                    .PushStatus("Action", action.ToString)
                    .PushStatus("length", Length.ToString)
                    .PushStatus("sheet", Sheet)
                End With
                Return istack
            End Get
        End Property

        <XmlIgnore>
        Public Property respreq As Boolean = False
        <XmlIgnore>
        Private _reqtype As eAppReqType = eAppReqType.rqSheet

        <XmlIgnore>
        Public ReadOnly Property DisplayString As String
            Get
                Return "reqtype(" & _reqtype.ToString & ") action(" & action.ToString & ") actionstr(" & SheetActionString(action) & ") sheet(" & Sheet & ") length(" & Length.ToString & ") respreq(" & respreq.ToString & ")"
            End Get

        End Property

        Public Sub New()
            ' Starting Sheet as an empty string keeps it non-null for requests built from an
            ' action alone; every other constructor chains here first.
            Me.Sheet = String.Empty
        End Sub
        Public Sub New(iaction As eSheetAction)
            Me.New()
            Me.action = iaction
        End Sub
        Public Sub New(iaction As eSheetAction, ByVal sheet As String, length As Decimal, Optional irespreq As Boolean = False)
            Me.New()
            Me.action = iaction
            ' Me is required because VB names are case-insensitive, so the sheet parameter hides
            ' the Sheet property.
            Me.Sheet = sheet
            Me.Length = length
            Me.respreq = irespreq
        End Sub
        Public Sub New(song As clsSong, action As eSheetAction)
            Me.New()
            Me.action = action
            Me.Sheet = song.Sheet
            ' respreq is not set here, so song-based requests keep the default False.
            Me.Length = song.Length
        End Sub
        ''' <summary>
        ''' Orders by the numeric action first, then by sheet text compared ordinally (by character
        ''' code, so "B" sorts before "a"); anything that is not an rqSheet, including Nothing,
        ''' makes this instance compare as 1. Example: action 2 against 4 gives -1 whatever the
        ''' sheets.
        ''' </summary>
        Public Function CompareTo(ByVal x As Object) As Integer Implements IComparable.CompareTo
            Dim rs As rqSheet = TryCast(x, rqSheet)
            If rs Is Nothing Then Return 1
            If action <> rs.action Then Return CInt(action).CompareTo(CInt(rs.action))
            Return String.CompareOrdinal(Sheet, rs.Sheet)
        End Function
    End Class

    'EVENTS
    Public Event comm_sheet_request(sheet As rqSheet, senderName As String)

    'CONSTRUCTOR
    Public Sub New(diagmode As eDiagMode, Optional realtimelogging As Boolean = False, Optional raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub

    'SUBSCRIBERS
    Public Overloads Sub Initialize(ihandle As IntPtr, client_name As String)
        ' Unlike the log client, this always passes False for the wait-for-server argument.
        Initialize(ihandle, client_name, SERVER_NAME, False, djslIPC.eIPCType.ptPipe, Nothing)
    End Sub
    Public Overloads Sub Initialize()
        Initialize(SERVER_NAME)
    End Sub

    'SENDERS
    Public Sub Request_Sheet(action As eSheetAction)
        Request_Sheet(New rqSheet(action))
    End Sub
    Public Sub Request_Sheet(song As clsSong, action As eSheetAction)
        Request_Sheet(New rqSheet(song, action))
    End Sub
    Public Sub Request_Sheet(obj_sheet As rqSheet)
        SendRequest(obj_sheet)
    End Sub

    'HELPERS
    Private Shared Sub append(ByRef base As String, ByVal add As String)
        If base = "" Then
            base = add
        Else
            base = base & "," & add
        End If
    End Sub
    ''' <summary>
    ''' Takes an Integer so any combination works: 0 gives "none", 36 (a_Stop Or a_Restart) gives
    ''' "stop,restart", and a value whose only bits lie above 32, such as 64, gives an empty string.
    ''' </summary>
    Public Shared Function SheetActionString(action As Integer) As String
        Dim istring As String = ""
        ' "none" appears only when the whole value is zero, never alongside other names.
        If action = eSheetAction.a_None Then append(istring, "none")
        If (action And eSheetAction.a_Load) <> 0 Then append(istring, "load")
        If (action And eSheetAction.a_Play) <> 0 Then append(istring, "play")
        If (action And eSheetAction.a_Stop) <> 0 Then append(istring, "stop")
        If (action And eSheetAction.a_Reset) <> 0 Then append(istring, "reset")
        If (action And eSheetAction.a_Resume) <> 0 Then append(istring, "resume")
        If (action And eSheetAction.a_Restart) <> 0 Then append(istring, "restart")
        Return istring
    End Function

    'LISTENERS
    Protected Overloads Overrides Sub OnUnhandledRequest(packet As djslIPC.Packet)
        ' Without application XML there is nothing to deserialize, so the base handler takes the
        ' packet and the error report below is skipped.
        If String.IsNullOrWhiteSpace(packet.AppXML) Then
            MyBase.OnUnhandledRequest(packet)
            Exit Sub
        End If

        Dim ixml As New djslXML
        Select Case True
            Case packet(rqSheet.XMLHEADER)
                Dim rqsheet = ixml.Deserialize(Of rqSheet)(packet.AppXML)
                If rqsheet IsNot Nothing Then
                    ' No sender name is stamped onto the request, so handlers learn the sender
                    ' only from the event's second argument.
                    RaiseEvent comm_sheet_request(rqsheet, packet.SourcePartner.Name)
                Else
                    Raise_Message(New djslMessage($"Error: Failed to deserialize rqSheet packet from '{packet.SourcePartner.Name}'.", djslMessage.eSeverity.msError))
                End If
            Case Else
                MyBase.OnUnhandledRequest(packet)
        End Select
        ' Checked after the Select, so a failed deserialization yields the branch's own error plus
        ' one message per inner XML error.
        If ixml.ContainsErrors Then
            Raise_Message(New djslMessage("Warning: Communication packet request deserialization failed inside djslComm_Sheet child.", djslMessage.eSeverity.msError))
            For Each msg In ixml.Stack(False)
                Raise_Message(New djslMessage($"Inner XML Error: {msg.Message}", djslMessage.eSeverity.msError))
            Next
        End If
    End Sub


End Class
