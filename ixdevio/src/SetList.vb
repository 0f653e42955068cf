' Models a show's set list: a named, ordered collection of SetListEntry items, each pointing at a
' song file with play and next commands and delays. Entries live in a dictionary keyed by their
' Order. XML reads and writes go through EntriesArray, which sorts on the way out and drops
' duplicate orders on the way in. After deserialization each entry loads its Song from
' ShowRepository.Current, which then feeds the twelve device cue display properties. Validate
' checks the object and every entry and gathers all failures into one message list.
Imports System.Linq
Imports System.Xml.Serialization

<XmlRoot("SetList")>
Public Class SetList
    Inherits ixdevio.lorvitroXMLBase
    ''' <summary>
    ''' Name of the entity
    ''' </summary>
    Dim _EntityName As String
    ''' <summary>
    ''' Keyed by each entry's Order; EntriesArray and Create both keep the key and Order equal.
    ''' </summary>
    Dim _SetListEntries As Dictionary(Of Integer, SetListEntry)
    Public Const XMLHEADER = "SetList"
    Public Const XMLSUFFIX = ".SetList.xml"

#Region "Properties"
    <XmlElement("EntityName", Order:=1)>
    Public Property EntityName As String
        Get
            Return _EntityName
        End Get
        Set(ByVal value As String)
            _EntityName = value
        End Set
    End Property
    ''' <summary>
    ''' Serialized as repeated SetListEntry elements with no wrapping element, since the attribute
    ''' sits on an array.
    ''' </summary>
    <XmlElement("SetListEntry", Order:=2)>
    Public Property EntriesArray As SetList.SetListEntry()
        Get
            If SetListEntries Is Nothing Then Return {}
            ' Sorting by Order writes entries to the file in ascending order whatever the
            ' dictionary's insertion order, so entries added as 3, 1, 2 are written 1, 2, 3.
            Return SetListEntries.Values.OrderBy(Function(x)
                                                     Return x.Order
                                                 End Function).ToArray
        End Get
        Set(value As SetList.SetListEntry())
            ' Deserialization assigns the whole array here, so the dictionary is rebuilt from
            ' scratch; a Nothing array leaves it empty.
            Me.SetListEntries.Clear()
            If value Is Nothing Then Exit Property
            For Each sle In value
                ' The first entry with a given Order wins: an array with orders 2, 1, 2 keeps the
                ' first 2 and the 1 and drops the second 2.
                If Me.SetListEntries.ContainsKey(sle.Order) Then Continue For
                Me.SetListEntries.Add(sle.Order, sle)
            Next
        End Set
    End Property
    <XmlIgnore>
    Public Property SetListEntries As Dictionary(Of Integer, SetListEntry)
        Get
            Return _SetListEntries
        End Get
        Set(ByVal value As Dictionary(Of Integer, SetListEntry))
            _SetListEntries = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' The dictionary must exist before the EntriesArray setter or Create runs, since both call
    ''' Clear on it.
    ''' </summary>
    Public Sub New()
        Me.SetListEntries = New Dictionary(Of Integer, SetListEntry)
        Me.SetListEntries = New Dictionary(Of Integer, SetListEntry)
    End Sub

    ''' <summary>
    ''' Resolves each entry's Song from its SongFile; entries with no file, or with no current
    ''' repository, keep whatever Song they had.
    ''' </summary>
    Private Sub LoadSongs()
        For Each kvp In SetListEntries
            kvp.Value.LoadSong()
        Next
    End Sub
    Protected Overrides Sub DeSerializedSuccess()
        MyBase.DeSerializedSuccess()
        ' Runs after the base hook, so entries freshly read from XML get their Song objects, which
        ' the device cue display properties need.
        LoadSongs()
    End Sub

#Region "Status"

    <XmlIgnore>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs = Me.lorvitroMessages.StatusMessages(Me.GetType.Name, "Status")
            msgs.StoreSep($"{Me.GetType().Name} {EntityName}", "Status")
            msgs.StoreTitled("entityname", EntityName, "Status")
            msgs.Store(MyBase.Status)
            ' Nothing and an empty dictionary both report "none found".
            If SetListEntries Is Nothing OrElse SetListEntries.Count = 0 Then
                msgs.StoreTitled("setlistentries", "none found", "Status")
            Else
                msgs.StoreSep2("Entries", "Status")
                ' Entries are listed in dictionary enumeration order, not sorted by Order as in
                ' EntriesArray.
                For Each kvp In SetListEntries
                    msgs.Chain(kvp.Value.Status, "Status")
                Next
            End If
            Return msgs
        End Get
    End Property
#End Region

#Region "Validate"
    ''' <summary>
    ''' Collects failures from this object and every entry. On failure, lorvitroMessages is replaced by
    ''' the collected list.
    ''' </summary>
    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim messages = Me.ValidationMessages(Me.GetType.Name)
        Dim Valid As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                Valid = True
                If Valid AndAlso MyBase.Validate(eValidateType.Shallow) = False Then Valid = False : messages.Store(Me.lorvitroMessages)
                ' Every entry is checked even after an earlier failure, so the message list holds
                ' all failing entries, not just the first.
                For Each kvp In SetListEntries
                    If kvp.Value.Validate(eValidateType.Shallow) = False Then
                        Valid = False
                        messages.Store(kvp.Value.lorvitroMessages)
                    End If
                Next
            Case eValidateType.Deep
                Valid = True
                ' The object itself is checked at Deep level, but the entries below are checked
                ' with Shallow.
                If Valid AndAlso MyBase.Validate(eValidateType.Deep) = False Then Valid = False : messages.Store(Me.lorvitroMessages)
                For Each kvp In SetListEntries
                    If kvp.Value.Validate(eValidateType.Shallow) = False Then
                        Valid = False
                        messages.Store(kvp.Value.lorvitroMessages)
                    End If
                Next
        End Select
        ' An empty entry dictionary leaves the outcome to the base check alone; an unknown
        ' validatetype is reported invalid.
        If Valid = False Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Store(messages)
        End If
        Return Valid
    End Function
#End Region

    ''' <summary>
    ''' Replaces all entries with length fresh ones, keyed and ordered 1 to length, each Manual with
    ''' no song and zero delays. The default gives 1 to 6, and a length of zero or less leaves the
    ''' list empty. Songs are not loaded here.
    ''' </summary>
    Sub Create(entityname As String, Optional length As Integer = 6)
        Me.EntityName = entityname
        Me.SetListEntries.Clear()
        For i = 1 To length
            Dim sle = New SetListEntry With {.Order = i}
            Me.SetListEntries.Add(i, sle)
        Next
    End Sub

    <XmlRoot("SetListEntry")>
    Public Class SetListEntry
        Inherits lorvitroXMLBase

        Dim _NextDelay As [Decimal]
        Dim _Order As Integer
        Dim _PlayDelay As [Decimal]
        Dim _SongFile As String
        Dim _NextCommand As eSetListAction
        Dim _PlayCommand As eSetListAction


        Dim _Song As Song
        Public Const XMLHEADER = "SetListEntry"


#Region "Properties"
        ''' <summary>
        ''' The enum is written as its integer, 0 for Manual and 1 for Timed. CType does not check
        ''' the range, so a file value such as 5 is kept as an undefined action.
        ''' </summary>
        <XmlElement("NextCommand", Order:=1)>
        Public Property NextCommandInt As Integer
            Get
                Return CInt(NextCommand)
            End Get
            Set(ByVal value As Integer)
                NextCommand = CType(value, eSetListAction)
            End Set
        End Property
        <XmlElement("NextDelay", Order:=2)>
        Public Property NextDelay As [Decimal]
            Get
                Return _NextDelay
            End Get
            Set(ByVal value As [Decimal])
                _NextDelay = value
            End Set
        End Property
        ''' <summary>
        ''' Becomes the dictionary key in the owning SetList.
        ''' </summary>
        <XmlElement("Order", Order:=3)>
        Public Property Order As Integer
            Get
                Return _Order
            End Get
            Set(ByVal value As Integer)
                _Order = value
            End Set
        End Property
        <XmlElement("PlayCommand", Order:=4)>
        Public Property PlayCommandInt As Integer
            Get
                Return CInt(Me.PlayCommand)
            End Get
            Set(ByVal value As Integer)
                PlayCommand = CType(value, eSetListAction)
            End Set
        End Property
        <XmlElement("PlayDelay", Order:=5)>
        Public Property PlayDelay As [Decimal]
            Get
                Return _PlayDelay
            End Get
            Set(ByVal value As [Decimal])
                _PlayDelay = value
            End Set
        End Property
        <XmlElement("SongFile", Order:=6)>
        Public Property SongFile As String
            Get
                Return _SongFile
            End Get
            Set(ByVal value As String)
                _SongFile = value
            End Set
        End Property
        ''' <summary>
        ''' Not serialized directly; NextCommandInt stores it, as PlayCommandInt does for
        ''' PlayCommand below.
        ''' </summary>
        <XmlIgnore>
        Public Property NextCommand As eSetListAction
            Get
                Return _NextCommand
            End Get
            Set(ByVal value As eSetListAction)
                _NextCommand = value
            End Set
        End Property
        <XmlIgnore>
        Public Property PlayCommand As eSetListAction
            Get
                Return _PlayCommand
            End Get
            Set(ByVal value As eSetListAction)
                _PlayCommand = value
            End Set
        End Property

        ''' <summary>
        ''' Runtime only: filled by LoadSong and read by DeviceCueDisplay.
        ''' </summary>
        <XmlIgnore>
        Public Property Song As Song
            Get
                Return _Song
            End Get
            Set(ByVal value As Song)
                _Song = value
            End Set
        End Property
        ''' <summary>
        ''' Twelve fixed slots, 1 to 12, each giving the device name for that slot from the loaded
        ''' Song's scenes.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property DeviceCue1Display As String
            Get
                Return DeviceCueDisplay(1)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue2Display As String
            Get
                Return DeviceCueDisplay(2)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue3Display As String
            Get
                Return DeviceCueDisplay(3)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue4Display As String
            Get
                Return DeviceCueDisplay(4)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue5Display As String
            Get
                Return DeviceCueDisplay(5)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue6Display As String
            Get
                Return DeviceCueDisplay(6)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue7Display As String
            Get
                Return DeviceCueDisplay(7)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue8Display As String
            Get
                Return DeviceCueDisplay(8)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue9Display As String
            Get
                Return DeviceCueDisplay(9)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue10Display As String
            Get
                Return DeviceCueDisplay(10)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue11Display As String
            Get
                Return DeviceCueDisplay(11)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property DeviceCue12Display As String
            Get
                Return DeviceCueDisplay(12)
            End Get
        End Property


        ''' <summary>
        ''' Gives an empty string when no Song is loaded or it has no Scenes, so the display
        ''' properties read empty until LoadSong succeeds.
        ''' </summary>
        Private Function DeviceCueDisplay(slot As Integer) As String
            If Me.Song IsNot Nothing AndAlso Me.Song.Scenes IsNot Nothing Then
                Return Me.Song.Scenes.DeviceNamebySlot(slot)
            End If
            Return String.Empty
        End Function


#End Region
        ''' <summary>
        ''' Both commands start as Manual, and SongFile starts as empty rather than Nothing, which
        ''' LoadSong treats as nothing to load.
        ''' </summary>
        Sub New()
            Me.NextCommand = eSetListAction.Manual
            Me.PlayCommand = eSetListAction.Manual
            Me.SongFile = String.Empty
        End Sub
        ''' <summary>
        ''' Load the Song
        ''' </summary>
        Sub LoadSong()
            ' Returning early keeps any Song already set; the lookup happens only with a file name
            ' and a current repository.
            If String.IsNullOrEmpty(SongFile) Then Return
            If ShowRepository.Current Is Nothing Then Return
            Me.Song = ShowRepository.Current.GetSong(SongFile, False)
        End Sub
#Region "Status"

        <XmlIgnore()>
        Public Overrides ReadOnly Property Status() As lorvitroMessages
            Get
                Dim msgs = Me.StatusMessages(Me.GetType.Name)
                msgs.StoreSep($"{Me.GetType().Name} {Order}", "Status")
                msgs.StoreTitled("order", Me.Order.ToString, "Status")
                msgs.StoreTitled("songfile", Me.SongFile, "Status")
                ' Delay and action share one line; in a culture using a decimal point, PlayDelay
                ' 2.5 with Timed shows 2.5/Timed.
                msgs.StoreTitled("playdelay/action", $"{Me.PlayDelay}/{Me.PlayCommand}", "Status")
                msgs.StoreTitled("nextdelay/action", $"{Me.NextDelay}/{Me.NextCommand}", "Status")
                Return msgs
            End Get
        End Property
#End Region

#Region "Validate"
        Public Overrides Function Validate(validatetype As eValidateType) As Boolean
            Dim messages = Me.ValidationMessages(Me.GetType.Name)
            Dim Valid As Boolean = False
            Select Case validatetype
                Case eValidateType.Shallow
                    Valid = True
                    If Valid AndAlso MyBase.Validate(eValidateType.Shallow) = False Then Valid = False : messages.Store(Me.lorvitroMessages)
                    ' A missing current repository fails the same way as a missing song, with the
                    ' same message.
                    If ShowRepository.Current Is Nothing OrElse ShowRepository.Current.ExistsSongEntry(Me.SongFile) = False Then Valid = False : messages.Store($"Song '{Me.SongFile}' does not exist.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, "Validate")
                ' Deep performs no checks of its own, so an entry is always Deep-valid and its
                ' messages are left unchanged.
                Case eValidateType.Deep
                    Valid = True
            End Select
            If Valid = False Then
                Me.lorvitroMessages.Clear()
                Me.lorvitroMessages.Store(messages)
            End If
            Return Valid
        End Function
#End Region

        ''' <summary>
        ''' Stored as integers through NextCommandInt and PlayCommandInt, so these numbers are part
        ''' of the file format.
        ''' </summary>
        Public Enum eSetListAction
            Manual = 0
            Timed = 1
        End Enum
    End Class
End Class
