' Pipe client for a chord server that sends and receives rqChord requests carrying a set of action
' flags and, optionally, a song's chord timeline. The outgoing Request_Chord overloads build an
' rqChord and hand it to SendRequest. One builds it from the action alone; another builds it from
' the action plus a Song, walking the song's scenes and taking each scene's Chord device cue as an
' rqChordEntry keyed by elapsed time. Incoming, NonStandardRequest deserializes rqChord and raises
' comm_chord_request, or logs XML diagnostics if that fails. ChordActionString turns the flags
' into a comma list used by DisplayString.
Imports System.Xml.Serialization

Public Class lorvitroComm_Chord
    Inherits lorvitroComm

    Const SERVER_NAME As String = "lorvitroChord"

    Public Sub New(ByVal diagmode As eDiagMode, Optional realtimelogging As Boolean = False)
        MyBase.New(diagmode, realtimelogging)
    End Sub

    Public Overloads Sub Initialize(ByVal ihandle As IntPtr, ByVal client_name As String)
        MyBase.Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
    End Sub

    Public Overloads Sub Initialize()
        MyBase.Initialize(SERVER_NAME)
    End Sub


    Public Enum eAppReqType As Integer
        rqChord = 100
    End Enum


    Public Overloads Sub Request_Chord(ByVal action As eChordAction, Optional respreq As Boolean = False)
        Request_Chord(New rqChord(action, respreq))
    End Sub

    ''' <summary>
    ''' The song overload records the song length and one entry per scene that has a chord cue; the
    ''' action-only overload sends no entries.
    ''' </summary>
    Public Overloads Sub Request_Chord(ByVal action As eChordAction, ByVal song As Song, Optional respreq As Boolean = False)
        Request_Chord(New rqChord(action, song, respreq))
    End Sub

    Public Overloads Sub Request_Chord(ByVal rqload As rqChord)
        SendRequest(rqload)
    End Sub

    ''' <summary>
    ''' Raised only for rqChord packets that deserialize successfully; the second argument is the
    ''' sending partner's name.
    ''' </summary>
    Public Event comm_chord_request(ByVal chord As rqChord, ByVal senderName As String)


    ''' <summary>
    ''' ByRef, so the caller's string grows in place. The first item is stored as it is and each
    ''' later one is prefixed with a comma, giving for example "load,play" with no leading comma.
    ''' </summary>
    Private Shared Sub append(ByRef base As String, ByVal add As String)
        If base = "" Then
            base = add
        Else
            base = $"{base},{add}"
        End If
    End Sub


    ''' <summary>
    ''' Tests each flag in declaration order, so the output order is fixed however the value was
    ''' built. For example, 3 (a_Load Or a_Play) gives "load,play", 40 (a_Reset Or a_Restart) gives
    ''' "reset,restart", and bits above 32 add nothing.
    ''' </summary>
    Public Shared Function ChordActionString(ByVal action As Integer) As String
        ChordActionString = ""

        Dim t As Integer
        ' Because a_None is 0, this mask is always 0 and the branch adds nothing; an action of 0
        ' therefore yields an empty string.
        t = action And eChordAction.a_None
        If CBool(t) Then
            append(ChordActionString, "none")
        End If

        t = action And eChordAction.a_Load
        If CBool(t) Then
            append(ChordActionString, "load")
        End If

        t = action And eChordAction.a_Play
        If CBool(t) Then
            append(ChordActionString, "play")
        End If

        t = action And eChordAction.a_Stop
        If CBool(t) Then
            append(ChordActionString, "stop")
        End If

        t = action And eChordAction.a_Reset
        If CBool(t) Then
            append(ChordActionString, "reset")
        End If

        t = action And eChordAction.a_Resume
        If CBool(t) Then
            append(ChordActionString, "resume")
        End If

        t = action And eChordAction.a_Restart
        If CBool(t) Then
            append(ChordActionString, "restart")
        End If

    End Function

    ''' <summary>
    ''' Each value is a distinct bit, so several actions can be combined in one request, for example
    ''' a_Load Or a_Play = 3.
    ''' </summary>
    <Flags>
    Public Enum eChordAction
        a_None = 0
        'above is legacy usage
        a_Load = 1
        a_Play = 2
        a_Stop = 4
        a_Reset = 8
        a_Resume = 16
        a_Restart = 32
    End Enum


    Protected Overrides Sub NonStandardRequest(ByVal packet As lorvitroIPC.Packet)
        Dim [true] As Boolean = True
        ' A blank payload cannot be an rqChord, so it goes straight to base handling.
        If String.IsNullOrWhiteSpace(packet.AppXML) Then GoTo NonStandard

        If [true] = packet("rqChord") Then
            Dim rq As New rqChord
            rq.FromXmlString(packet.AppXML)
            ' If deserialization fails, no event is raised; the error and the deserializer's
            ' XMLDiag messages are chained and raised instead.
            If rq.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                RaiseEvent comm_chord_request(rq, packet.SourcePartner.Name)
            Else
                Dim msg As lorvitroMessages = LogMessages("NonStandardRequest")
                msg.Store($"Error: Failed to deserialize rqChord packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "NonStandardRequest")
                msg.Chain(rq.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "NonStandardRequest")
                Raise_Messages(msg)
            End If
        Else
NonStandard:
            MyBase.NonStandardRequest(packet)
        End If
    End Sub

    ''' <summary>
    ''' Produces a header with the runtime class name and server name, then chains the base
    ''' connection status after it.
    ''' </summary>
    Shadows ReadOnly Property Status As lorvitroMessages

        Get
            Dim m As lorvitroMessages = StatusMessages("Status")

            m.Source = Me.GetType.Name
            m.StoreSep(Me.GetType.Name, "Status")
            m.StoreTitled("Server_Name", SERVER_NAME, "Status")

            m.Chain(MyBase.Status, "Status")

            Return m

        End Get

    End Property


    <XmlRoot("rqChord")>
    Public Class rqChord
        Inherits lorvitroXMLBase

        Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
            Return True
        End Function

        Public Const XMLHEADER As String = "rqChord"

        <XmlElement("Action")>
        Public Property action As eChordAction = eChordAction.a_None

        <XmlElement("Length")>
        Public Property Length As Decimal

        <XmlElement("RespReq")>
        Public Property respreq As Boolean = False

        ''' <summary>
        ''' XML sees the entries as a flat list of rqChordEntry elements. The getter returns the
        ''' dictionary's values. The setter rebuilds the dictionary keyed by Elapsed: it keeps the
        ''' first entry for any repeated time, drops later ones, and leaves the dictionary empty for
        ''' Nothing.
        ''' </summary>
        <XmlElement("rqChordEntry")>
        Public Property EntriesArray As rqChordEntry()
            Get
                If Entries Is Nothing Then
                    Return {}
                Else
                    Return Entries.Values.ToArray
                End If
            End Get
            Set(ByVal value As rqChordEntry())
                Entries.Clear()
                If value IsNot Nothing Then
                    For Each entry As rqChordEntry In value
                        If Not Entries.ContainsKey(entry.Key) Then
                            Entries.Add(entry.Key, entry)
                        End If
                    Next
                End If
            End Set
        End Property
        ''' <summary>
        ''' Keyed by elapsed time, so there is at most one chord entry per time point.
        ''' </summary>
        <XmlIgnore>
        Public Entries As New Dictionary(Of Decimal, rqChordEntry)

        <XmlIgnore>
        Private _ReqType As eAppReqType = eAppReqType.rqChord

        <XmlIgnore>
        Public ReadOnly Property DisplayString As String
            Get
                ' For example, action 3 with two entries and no response request gives
                ' reqtype(rqChord) & action(3) actionstr(load,play) entries(2) respreq(False).
                Return $"reqtype({_ReqType.ToString}) & action({action.ToString}) actionstr({lorvitroComm_Chord.ChordActionString(action)}) entries({Entries.Count.ToString}) respreq({respreq.ToString})"
            End Get
        End Property

        Shadows ReadOnly Property Status As lorvitroMessages
            Get
                Dim m As lorvitroMessages = StatusMessages("Status")

                With m
                    .Store(DisplayString, "Status")
                    For Each entry In Entries
                        .Store(entry.Value.EntryAsString, "Status")
                    Next
                End With

                Return m
            End Get
        End Property


        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor; the field initializers still give
        ''' action a_None, respreq False and an empty Entries.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal action As eChordAction, Optional respreq As Boolean = False)
            MyBase.New()
            Me.action = action
            Me.respreq = respreq
        End Sub

        ''' <summary>
        ''' song must not be Nothing, since its Length is read straight away.
        ''' </summary>
        Public Sub New(ByVal action As eChordAction, ByVal song As Song, Optional respreq As Boolean = False)
            MyBase.New()

            Me.action = action
            Me.Length = song.Length

            'get all chord cues in the song and build a rqChord entry for each
            For Each scene As Scenes.ScenesEntry In song.Scenes
                ' Only scenes that hold a ChordCue contribute, and the cue is looked up by the
                ' device name "Chord".
                If scene.ShowCues.DevicecueExists(Of ChordCue)() Then
                    Dim cue As ChordCue = scene.ShowCues.DevicecueOfByDeviceName(Of ChordCue)("Chord")
                    Dim e As New rqChordEntry(scene.Elapsed, cue)
                    ' Dictionary.Add throws if two scenes share the same Elapsed value, unlike the
                    ' EntriesArray setter, which skips duplicates.
                    Entries.Add(e.Key, e)
                End If
            Next

            Me.respreq = respreq
        End Sub

    End Class

    <XmlRoot("rqChordEntry")>
    Public Class rqChordEntry
        Inherits lorvitroBase

        Public Const XMLHEADER As String = "rqChordEntry"

        <XmlElement("Chord")>
        Public Property Chord As String

        <XmlElement("Elapsed")>
        Public Property Elapsed As Decimal

        <XmlElement("Notes")>
        Public Property Notes As String

        <XmlIgnore>
        Public ReadOnly Property EntryAsString As String
            Get
                ' For example, Elapsed 12.5, Chord "Am" and Notes "A C E" give "12.5(Am:A C E)".
                Return $"{Elapsed.ToString}({Chord}:{Notes})"
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property Key As Decimal
            Get
                ' Exposes Elapsed as the dictionary key that rqChord.Entries uses.
                Return Elapsed
            End Get
        End Property

        <XmlIgnore>
        Shadows ReadOnly Property Status As lorvitroMessages
            Get
                Dim m As lorvitroMessages = StatusMessages("Status")

                m.Store($"elapsed:{Elapsed.ToString} chord:{Chord} notes:{Notes}", "Status")

                Return m
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies only Chord and Notes from the cue; passing Nothing for chordcontrol would throw
        ''' at the inner With.
        ''' </summary>
        Public Sub New(ByVal elapsed As Decimal, ByVal chordcontrol As ChordCue)
            With Me
                .Elapsed = elapsed
                With chordcontrol
                    Me.Chord = .Chord
                    Me.Notes = .Notes
                End With
            End With
        End Sub


    End Class

End Class
