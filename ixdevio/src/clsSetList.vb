''' <summary>
''' Keeps an ordered list of songs for a show and maps it to and from XML: entries are written as
''' SetListEntry elements sorted by Order, and read back into a dictionary keyed by Order. While
''' reading, each entry tries to resolve its song through clsShowSupport.Current, so songs only
''' resolve if that object is set before deserializing. The nested entry class holds each song's
''' actions and delays and exposes device names for slots 1 to 12 from its song's scenes. Both
''' classes report status and validation messages through lorvitroStack, and the list nests the
''' messages of each invalid entry under its own header.
''' </summary>
<Xml.Serialization.XmlRoot(XMLHEADER)>
Public Class clsSetList
    Inherits lorvitroBase
    Public Const XMLHEADER As String = "SetList"
    ''' <summary>
    ''' Evaluates to ".SetList.xml".
    ''' </summary>
    Public Const XMLSUFFIX As String = "." & XMLHEADER & ".xml"

    <Xml.Serialization.XmlElement("Title", order:=1)>
    Public Property Title() As String
    <Xml.Serialization.XmlElement("SetListEntry", order:=2)>
    Public Property EntriesArray() As clsSetListEntry()
        Get
            ' Returns an empty array rather than Nothing when there is no dictionary. Sorting by
            ' Order makes the output independent of insertion order: entries added with orders 3,
            ' 1, 2 are written as 1, 2, 3.
            If SetListEntries Is Nothing Then Return Array.Empty(Of clsSetListEntry)()
            Return SetListEntries.Values.OrderBy(Function(x) x.Order).ToArray
        End Get
        Set(entries As clsSetListEntry())
            ' Clearing first makes an assignment replace the list rather than merge into it;
            ' assigning Nothing leaves the list empty.
            SetListEntries.Clear()
            If entries Is Nothing Then Return
            For Each entry In entries
                ' The song is resolved before the duplicate check, so an entry that is then
                ' skipped has still attempted its load.
                entry.LoadSong()
                ' When orders repeat, the first entry wins. Two entries with Order 2 keep only the
                ' earlier one.
                If SetListEntries.ContainsKey(entry.Order) Then Continue For
                SetListEntries.Add(entry.Order, entry)
            Next
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property SetListEntries() As New Dictionary(Of Integer, clsSetListEntry)
    Sub New()
        MyBase.New
        IsLoaded = False
        SetListEntries = New Dictionary(Of Integer, clsSetListEntry)
    End Sub
    <Xml.Serialization.XmlIgnore()>
    Public Overrides ReadOnly Property ChildStatus() As lorvitroStack
        Get
            ' Reports entries in dictionary enumeration order, not sorted by Order as EntriesArray
            ' is.
            Dim stack As New lorvitroStack
            With stack
                .Source = XMLHEADER
                .PushSep(XMLHEADER)
                .PushSep(NameOf(SetListEntries))
                For Each entry In SetListEntries
                    .Push(entry.Value.Status)
                Next
            End With

            Return stack
        End Get
    End Property
    ''' <summary>
    ''' Replaces all entries with placeholders numbered 1 to length. The default 6 gives "Song 1"
    ''' through "Song 6"; a length of 0 or less leaves the list empty. Placeholders have no
    ''' SongFile, so their Song stays Nothing and their cue displays are empty.
    ''' </summary>
    Public Sub CreateSetList(Optional length As Integer = 6)
        SetListEntries.Clear()
        For index = 1 To length
            Dim entry As New clsSetListEntry With {.Order = index, .Title = $"Song {index.ToString}"}
            SetListEntries.Add(index, entry)
        Next index
    End Sub
    ''' <summary>
    ''' An empty list yields a single warning. Otherwise each invalid entry adds a warning naming
    ''' its key, followed by that entry's own messages.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
        Dim stack As New lorvitroStack
        If SetListEntries.Count = 0 Then
            stack.Push("No SetList Entries defined", lorvitroMessage.eSeverity.msWarn)
        Else
            For Each kvp As KeyValuePair(Of Integer, clsSetListEntry) In SetListEntries
                With kvp.Value
                    If Not .IsValid Then
                        stack.Push($"SetList Entry {kvp.Key.ToString} is invalid", lorvitroMessage.eSeverity.msWarn)
                        stack.Push(.Stack)
                    End If
                End With
            Next kvp
        End If

        ' A header is added only when something was pushed, so a valid list leaves validatestack
        ' untouched.
        If stack.AddCount > 0 Then
            validatestack.PushSep(XMLHEADER)
            validatestack.Push(stack)
        End If
    End Sub

    <Xml.Serialization.XmlType(XMLHEADER)>
    Public Class clsSetListEntry
        Inherits lorvitroBase
        Public Const XMLHEADER As String = "SetListEntry"

        ''' <summary>
        ''' Stored in XML as an integer: Manual is 0 and Timed is 1. CType does no range check, so a
        ''' value such as 5 is kept as an undefined enum value.
        ''' </summary>
        <Xml.Serialization.XmlElement("NextCommand")>
        Public Property NextCommandInt() As Integer
            Get
                Return NextCommand
            End Get
            Set(value As Integer)
                NextCommand = CType(value, eSetListAction)
            End Set
        End Property
        <Xml.Serialization.XmlElement("NextDelay")>
        Public Property NextDelay() As Decimal
        ''' <summary>
        ''' Serves both as the dictionary key and as the sort key in the parent list.
        ''' </summary>
        <Xml.Serialization.XmlElement("Order")>
        Public Property Order() As Integer
        <Xml.Serialization.XmlElement("PlayCommand")>
        Public Property PlayCommandInt() As Integer
            Get
                Return PlayCommand
            End Get
            Set(value As Integer)
                PlayCommand = CType(value, eSetListAction)
            End Set
        End Property
        <Xml.Serialization.XmlElement("PlayDelay")>
        Public Property PlayDelay() As Decimal
        ''' <summary>
        ''' An empty value means no song: LoadSong skips the lookup and validation reports no
        ''' missing file.
        ''' </summary>
        <Xml.Serialization.XmlElement("SongFile")>
        Public Property SongFile() As String = String.Empty
        <Xml.Serialization.XmlElement("Title")>
        Public Property Title() As String

        Enum eSetListAction
            Manual
            Timed
        End Enum
        <Xml.Serialization.XmlIgnore()>
        Public Property NextCommand() As eSetListAction = eSetListAction.Manual
        <Xml.Serialization.XmlIgnore()>
        Public Property PlayCommand() As eSetListAction = eSetListAction.Manual
        ''' <summary>
        ''' Not serialized; it is filled by LoadSong or by OnValidate from SongFile.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property Song() As clsSong
        ''' <summary>
        ''' Slots 1 to 12 are exposed as twelve separate read-only properties, and each one
        ''' delegates to DeviceCueDisplay.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue1Display() As String
            Get
                Return DeviceCueDisplay(1)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue2Display() As String
            Get
                Return DeviceCueDisplay(2)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue3Display() As String
            Get
                Return DeviceCueDisplay(3)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue4Display() As String
            Get
                Return DeviceCueDisplay(4)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue5Display() As String
            Get
                Return DeviceCueDisplay(5)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue6Display() As String
            Get
                Return DeviceCueDisplay(6)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue7Display() As String
            Get
                Return DeviceCueDisplay(7)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue8Display() As String
            Get
                Return DeviceCueDisplay(8)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue9Display() As String
            Get
                Return DeviceCueDisplay(9)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue10Display() As String
            Get
                Return DeviceCueDisplay(10)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue11Display() As String
            Get
                Return DeviceCueDisplay(11)
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DeviceCue12Display() As String
            Get
                Return DeviceCueDisplay(12)
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string when no song is loaded or the song has no scenes; otherwise the
        ''' slot lookup is handed to the song's scenes.
        ''' </summary>
        Private Function DeviceCueDisplay(slot As Integer) As String
            If Song IsNot Nothing AndAlso Song.Scenes IsNot Nothing Then
                Return Song.Scenes.DeviceNamebySlot(slot)
            Else
                Return String.Empty
            End If
        End Function
        Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' When SongFile is empty or there is no current support object, Song is left as it was
        ''' rather than cleared.
        ''' </summary>
        Public Sub LoadSong()
            If Not String.IsNullOrEmpty(SongFile) AndAlso clsShowSupport.Current IsNot Nothing Then
                Song = clsShowSupport.Current.SongFiles.GetLoadedObject(Of clsSong)(SongFile)
            End If
        End Sub

        Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
            Dim stack As New lorvitroStack
            ' Without a current support object, nothing is checked and no messages are added.
            If clsShowSupport.Current IsNot Nothing Then
                If Not String.IsNullOrEmpty(SongFile) AndAlso Not clsShowSupport.Current.SongFiles.ContainsKey(SongFile) Then
                    stack.Push($"{SongFile} not found in support files", lorvitroMessage.eSeverity.msWarn)
                Else
                    ' Reloads the song so validation checks the current object. Its messages are
                    ' nested under a "songfile:" separator naming the file.
                    Song = clsShowSupport.Current.SongFiles.GetLoadedObject(Of clsSong)(SongFile)
                    If Song IsNot Nothing Then
                        If Not Song.IsValid Then
                            stack.PushSep($"songfile:{SongFile}")
                            stack.Push(Song.Stack)
                        End If
                    End If
                End If
            End If

            If stack.AddCount > 0 Then
                validatestack.PushSep(XMLHEADER)
                validatestack.Push(stack)
            End If
        End Sub
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property ChildStatus() As lorvitroStack
            Get
                ' Next* values are reported as post- and Play* values as pre-. Order appears
                ' twice, labelled setlistentry and order.
                Dim stack As New lorvitroStack With {.Source = XMLHEADER}
                With stack
                    .PushSep(XMLHEADER)
                    With stack
                        .PushStatus("setlistentry", Order.ToString)
                        .PushStatus("songfile", SongFile)
                        .PushStatus("order", Order.ToString)
                        .PushStatus("postaction", NextCommand.ToString)
                        .PushStatus("postdelay", NextDelay.ToString)
                        .PushStatus("preaction", PlayCommand.ToString)
                        .PushStatus("predelay", PlayDelay.ToString)
                    End With
                End With

                Return stack
            End Get
        End Property

    End Class

End Class
