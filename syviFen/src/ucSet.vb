' Lists the songs of a set list in a four-column ListView showing order, how each song starts, its
' file name, and how the next song follows. The loaded entries are kept in _entries, keyed by
' their Order. LoadSet rebuilds the list and selects a row, and NextSong, PrevSong and SelectSong
' move the selection through the _index row position. The _raise flag is cleared around these
' programmatic selections, so SongChange is raised only for selections made while it is set,
' carrying the zero-based row index.
Imports ixdevio

Public Class ucSet
    Inherits System.Windows.Forms.UserControl
    Dim _raise As Boolean = False
    Dim _index As Integer
    ''' <summary>
    ''' Keyed by SetListEntry.Order. Dictionary.Add throws if two entries share an Order.
    ''' </summary>
    Dim _entries As New Dictionary(Of Integer, SetList.SetListEntry)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        init()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' ListView.Clear removes the columns too, so they are re-added. _entries and _index are reset
    ''' to match the empty list.
    ''' </summary>
    Private Sub init()
        With ListView
            .Clear()
            .FullRowSelect = True
            .MultiSelect = False
            .GridLines = True
            .Columns.Add("#", 35, HorizontalAlignment.Center)
            .Columns.Add("Play", 55, HorizontalAlignment.Center)
            .Columns.Add("Song", 105, HorizontalAlignment.Center)
            .Columns.Add("Next", 55, HorizontalAlignment.Center)
            .View = View.Details
        End With
        _entries.Clear()
        _index = 0
    End Sub

    Public Event SongChange(index As Integer)

    Public Sub NextSong()
        If _index < ListView.Items.Count - 1 Then
            _index += 1
            SelectSong()
        End If
    End Sub

    Public Sub PrevSong()
        If _index > 0 Then
            _index -= 1
            SelectSong()
        End If
    End Sub

    ''' <summary>
    ''' An index that is an Order key moves _index to index - 1, so Order 3 selects row 2. A value
    ''' of -1 or an unknown key reselects the current _index. The row must exist, or the Items
    ''' lookup throws.
    ''' </summary>
    Public Sub SelectSong(Optional index As Integer = -1)
        If index <> -1 AndAlso _entries.ContainsKey(index) Then
            _index = index - 1
        End If
        _raise = False
        ListView.Items(_index).Selected = True
        ListView.Items(_index).EnsureVisible()
        _raise = True
    End Sub

    Public Sub LoadSet(setlist As ixdevio.SetList)
        Dim _livecues As New ixdevio.clsMusicShow()
        Dim _setListEntry As SetList.SetListEntry
        _raise = False
        init()
        For Each _entry As KeyValuePair(Of Integer, SetList.SetListEntry) In setlist.SetListEntries
            Dim _lvi As New ListViewItem
            _setListEntry = _entry.Value
            Dim _order As String = _setListEntry.Order.ToString()
            Dim _playaccordto As String
            ' Timed starts show the delay as two digits, so a PlayDelay of 5 gives "delay 05".
            If _setListEntry.PlayCommand = SetList.SetListEntry.eSetListAction.Timed Then
                _playaccordto = "delay " & Format(_setListEntry.PlayDelay, "00")
            Else
                _playaccordto = "manual"
            End If
            Dim _nextaccordto As String
            ' With keys 1 to 3, entry 3 is not below the count of 3, so the last song gets an
            ' empty Next column.
            If _entry.Key < setlist.SetListEntries.Count Then
                If _setListEntry.NextCommand = SetList.SetListEntry.eSetListAction.Timed Then
                    _nextaccordto = "delay " & Format(_setListEntry.NextDelay, "00")
                Else
                    _nextaccordto = "manual"
                End If
            Else
                _nextaccordto = ""
            End If
            Dim _songfile As String = ixdevio.modHelpers.filepart(_setListEntry.SongFile, True)
            _entries.Add(_setListEntry.Order, _entry.Value)
            _setListEntry = Nothing
            _lvi.SubItems(0).Text = _order
            _lvi.SubItems.Add(_playaccordto)
            _lvi.SubItems.Add(_songfile)
            _lvi.SubItems.Add(_nextaccordto)
            ListView.Items.Add(_lvi)
        Next
        ' SelectSong clears _raise while selecting, so loading raises no SongChange.
        If ListView.Items.Count > 0 Then SelectSong(0)
        _raise = True
    End Sub

    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView.SelectedIndexChanged
        ' Stores the row index plus one, so the initial 0 never equals a real row and the first
        ' selection of row 0 still raises.
        Static _curindex As Integer
        If _raise Then
            For Each _ListViewItem As ListViewItem In ListView.SelectedItems
                ' _index follows the user's selection even when no event is raised.
                _index = _ListViewItem.Index
                ' Reselecting the row last raised is skipped.
                If _ListViewItem.Index + 1 = _curindex Then
                    ' skip
                Else
                    _curindex = _ListViewItem.Index + 1
                    RaiseEvent SongChange(_ListViewItem.Index)
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds an informational status message with a key line, then a play, song and next line, for
    ''' each stored entry.
    ''' </summary>
    Public ReadOnly Property status() As ixdevio.lorvitroMessages
        Get
            Dim _msgroute As New lorvitroMessages.lorvitroMessage.MessageRoute(lorvitroMessages.lorvitroMessage.eMessageType.Status,
                                                                  lorvitroMessages.lorvitroMessage.eSeverity.msInfo,
                                                                  lorvitroMessages.lorvitroMessage.eMessageTarget.mtNA)
            Dim _msgorigin As New lorvitroMessages.lorvitroMessage.MessageOrigin(MyBase.Name, "Status")
            Dim _msg As New lorvitroMessages(MyBase.Name, (New lorvitroMessages.MessageParams(_msgroute, _msgorigin)))
            Dim _musicshow As New clsMusicShow
            _msg.Store("entries", "status")
            For Each _setlistentry In _entries
                Dim _entry As SetList.SetListEntry = _setlistentry.Value
                _msg.Store("key:" & _setlistentry.Key.ToString, "status")
                _msg.Store("   play:" & _entry.PlayCommand.ToString & "/" & _entry.PlayDelay.ToString _
                           & " song:" & ixdevio.modHelpers.filepart(_entry.SongFile, True) _
                           & " next:" & _entry.NextCommand.ToString & "/" & _entry.NextDelay.ToString, "status")
                _entry = Nothing
            Next
            Return _msg
        End Get
    End Property

End Class
