' Connects to a fixed named-pipe server and exchanges chord commands with it as XML. A request is
' an rqChord carrying a flag set of actions, an optional song length and rqChordEntry cues keyed
' by their elapsed time. Its constructors build it from an action alone or from a song's scenes,
' and Request_Chord hands it to the base SendRequest. Incoming packets that the base class leaves
' unhandled go through OnUnhandledRequest, which deserializes rqChord payloads and raises
' comm_chord_request. ChordActionString turns the action flags into readable text for status
' output.
Imports System.Xml.Serialization

''' <summary>
''' Client for the "lorvitroChord" server; sends a song's chord cues and actions as XML and raises
''' comm_chord_request for incoming ones.
''' </summary>
Public Class lorvitroComm_Chord
    Inherits lorvitroComm
    Private Const SERVER_NAME As String = "lorvitroChord"

    Public Sub New(ByVal diagmode As eDiagMode, Optional ByVal realtimelogging As Boolean = False, Optional ByVal raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub

    Public Overloads Sub Initialize(ihandle As IntPtr, ByVal client_name As String)
        Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
    End Sub

    Public Overloads Sub Initialize()
        Initialize(SERVER_NAME)
    End Sub

    Enum eAppReqType
        rqChord = 100
    End Enum

    <Flags>
    Enum eChordAction
        a_None = 0
        a_Load = 1
        a_Play = 2
        a_Stop = 4
        a_Reset = 8
        a_Resume = 16
        a_Restart = 32
    End Enum

    Public Event comm_chord_request(chord As rqChord, senderName As String)

    Public Sub Request_Chord(action As eChordAction, Optional ByVal respreq As Boolean = False)
        Dim chordReq As New rqChord(action, respreq)
        Request_Chord(chordReq)
    End Sub

    Public Sub Request_Chord(action As eChordAction, ByVal song As clsSong, Optional ByVal respreq As Boolean = False)
        Dim chordReq As New rqChord(action, song, respreq)
        Request_Chord(chordReq)
    End Sub

    Public Sub Request_Chord(ByVal rqload As rqChord)
        SendRequest(rqload)
    End Sub

    ''' <summary>
    ''' Builds a comma-separated list in place: the first item is stored as is and later ones get a
    ''' leading comma, so "load" then "play" gives "load,play".
    ''' </summary>
    Private Shared Sub append(ByRef base As String, ByVal add As String)
        If base = "" Then
            base = add
        Else
            base += "," + add
        End If
    End Sub

    ''' <summary>
    ''' Each flag is tested on its own, because action And flag is a nonzero Integer that VB treats
    ''' as True, so a combined action lists every set flag in a fixed order. For example, 6 (a_Play
    ''' + a_Stop) gives "play,stop", 0 gives "none", and a value with only unlisted bits, such as
    ''' 64, gives an empty string.
    ''' </summary>
    Public Shared Function ChordActionString(action As Integer) As String
        Dim rval As String = ""
        If action = eChordAction.a_None Then append(rval, "none")
        If action And eChordAction.a_Load Then append(rval, "load")
        If action And eChordAction.a_Play Then append(rval, "play")
        If action And eChordAction.a_Stop Then append(rval, "stop")
        If action And eChordAction.a_Reset Then append(rval, "reset")
        If action And eChordAction.a_Resume Then append(rval, "resume")
        If action And eChordAction.a_Restart Then append(rval, "restart")
        Return rval
    End Function

    Protected Overrides Sub OnUnhandledRequest(packet As lorvitroIPC.Packet)
        If String.IsNullOrWhiteSpace(packet.AppXML) Then
            MyBase.OnUnhandledRequest(packet)
            Return
        End If

        Dim dx As New lorvitroXML
        Select Case True
            ' Packets are matched by request name; any other name, like an empty payload above, is
            ' left to the base class.
            Case packet.Request("rqChord")
                Dim chordReq = dx.Deserialize(Of rqChord)(packet.AppXML)
                If chordReq IsNot Nothing Then
                    RaiseEvent comm_chord_request(chordReq, packet.SourcePartner.Name)
                Else
                    Raise_Message(New lorvitroMessage($"Error: Failed to deserialize rqChord packet from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msError))
                End If

            Case Else
                MyBase.OnUnhandledRequest(packet)
        End Select

        ' Checked after the Select so parser errors are reported whether or not the event fired. A
        ' summary message comes first, then each stored error as its own message.
        If dx.ContainsErrors Then
            Raise_Message(New lorvitroMessage("Warning: Communication packet request deserialization failed inside lorvitroComm_Chord child.", lorvitroMessage.eSeverity.msError))
            For Each msg In dx.Stack(False)
                Raise_Message(New lorvitroMessage($"Inner XML Error: {msg.Message(lorvitroMessage.eMessageFormat.mfMessage)}", lorvitroMessage.eSeverity.msError))
            Next
        End If
    End Sub

    <XmlRoot(rqChord.XMLHEADER)>
    Public Class rqChord
        Inherits lorvitroBase

        Public Const XMLHEADER As String = "rqChord"

        <XmlElement("Action")>
        Public Property action As eChordAction = eChordAction.a_None

        <XmlElement("Length")>
        Public Property Length As Decimal

        <XmlElement("RespReq")>
        Public Property respreq As Boolean = False

        ''' <summary>
        ''' XmlSerializer writes and reads the entries through this array because the dictionary
        ''' itself is ignored; each array item becomes one rqChordEntry element.
        ''' </summary>
        <XmlElement("rqChordEntry")>
        Public Property EntriesArray As rqChordEntry()
            Get
                Return If(Entries Is Nothing, Array.Empty(Of rqChordEntry)(), Entries.Values.ToArray)
            End Get
            Set(value As rqChordEntry())
                ' The setter replaces all existing entries. When several items share an Elapsed
                ' value only the first is kept, so reading such XML does not fail on duplicate
                ' keys.
                Entries.Clear()
                If value IsNot Nothing Then
                    For Each item In value
                        If Not Entries.ContainsKey(item.Key) Then Entries.Add(item.Key, item)
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Keyed by each entry's Elapsed, so there is at most one cue per point in time.
        ''' </summary>
        <XmlIgnore()> Public Entries As New Dictionary(Of Decimal, rqChordEntry)

        <XmlIgnore>
        Private _ReqType As eAppReqType = eAppReqType.rqChord

        <XmlIgnore>
        Public ReadOnly Property DisplayString As String
            Get
                ' For example, a Play request with three entries and no response needed shows
                ' actionstr(play) entries(3) respreq(False).
                Return $"reqtype({_ReqType.ToString}) & action({action.ToString}) actionstr({ChordActionString(action)}) entries({Entries.Count.ToString}) respreq({respreq.ToString})"
            End Get
        End Property

        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                ' The summary line comes first, followed by one line per entry in dictionary
                ' order.
                Dim stk As New lorvitroStack
                With stk
                    .Push(DisplayString, lorvitroMessage.eSeverity.msInfo)
                    For Each kvp In Entries
                        .Push(kvp.Value.EntryAsString, lorvitroMessage.eSeverity.msInfo)
                    Next
                End With
                Return stk
            End Get
        End Property

        ''' <summary>
        ''' Parameterless constructor used by XmlSerializer; it leaves action at a_None with no
        ''' entries.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(action As eChordAction, Optional ByVal respreq As Boolean = False)
            Me.action = action
            Me.respreq = respreq
        End Sub

        Public Sub New(action As eChordAction, ByVal song As clsSong, Optional ByVal respreq As Boolean = False)
            Me.action = action
            ' Length comes from the song, while entries come only from scenes that carry a
            ' clsChordCue; scenes without one add nothing.
            Me.Length = song.Length

            For Each scene As clsScenes.clsScenesEntry In song.Scenes
                If scene.DeviceCues.DevicecueExists(Of clsChordCue)() Then
                    Dim chordcontrol = scene.DeviceCues.DevicecueOfByDeviceName(Of clsChordCue)("Chord")
                    ' Elapsed values must differ between such scenes, since Dictionary.Add throws
                    ' on a key that is already present.
                    Dim entry As New rqChordEntry(scene.Elapsed, chordcontrol)
                    Entries.Add(entry.Key, entry)
                End If
            Next

            Me.respreq = respreq
        End Sub

    End Class

    <XmlType("rqChordEntry")>
    Public Class rqChordEntry
        Inherits lorvitroBase

        Public Const XMLHEADER As String = "rqChordEntry"

        <XmlElement("Chord")>
        Property Chord As String

        <XmlElement("Elapsed")>
        Property Elapsed As Decimal

        <XmlElement("Notes")>
        Property Notes As String

        <XmlIgnore>
        Public ReadOnly Property EntryAsString As String
            Get
                Return $"{Elapsed.ToString}({Chord}:{Notes})"
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property Key As Decimal
            Get
                ' The entry's time doubles as its dictionary key in rqChord.Entries.
                Return Elapsed
            End Get
        End Property

        <XmlIgnore>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim stk As New lorvitroStack()
                stk.Push($"elapsed:{Elapsed.ToString} chord:{Chord} notes:{Notes}", lorvitroMessage.eSeverity.msInfo)
                Return stk
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies the chord and notes out of the cue into this entry's own properties; chordcontrol
        ''' must not be Nothing, or reading .Chord throws.
        ''' </summary>
        Public Sub New(elapsed As Decimal, chordcontrol As clsChordCue)
            Me.Elapsed = elapsed
            With chordcontrol
                Me.Chord = .Chord
                Me.Notes = .Notes
            End With
        End Sub

    End Class

End Class
