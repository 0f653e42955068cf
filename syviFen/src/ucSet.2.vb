''' <summary>
''' Shows a set list as a four-column list view and lets callers step or jump between songs. LoadSet
''' rebuilds the rows and an _entries map keyed by one-based order, then selects the first row.
''' NextSong, PrevSong and SelectSong move the zero-based _index and select that row with _raise
''' off, so SongChange, carrying the zero-based row index, comes only from selection changes made
''' while _raise is true.
''' </summary>
Public Class ucSet
    Public Event SongChange(index As Integer)
    ''' <summary>
    ''' Gates SongChange; off during LoadSet and while SelectSong changes the selection.
    ''' </summary>
    Private _raise As Boolean = False
    Private _index As Integer
    ''' <summary>
    ''' Keyed by Order + 1, the same number shown in the "#" column.
    ''' </summary>
    Private _entries As New Dictionary(Of Integer, ixdevio.clsSetList.clsSetListEntry)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        init()

    End Sub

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

    End Sub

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
    ''' The optional index is one-based like the "#" column, so 3 selects row 2; -1 or an unknown
    ''' number keeps the current _index. At least one row must exist, and _raise ends true rather
    ''' than restored.
    ''' </summary>
    Public Sub SelectSong(Optional index As Integer = -1)

        If index <> -1 Then
            If _entries.ContainsKey(index) Then
                _index = index - 1
            End If
        End If

        _raise = False
        ListView.Items(_index).Selected = True
        ListView.Items(_index).EnsureVisible()
        _raise = True

    End Sub

    Public Sub LoadSet(setlist As ixdevio.clsSetList)

        Dim ms As New ixdevio.clsMusicShow

        _raise = False
        init()

        For Each i In setlist.SetListEntries

            Dim lvl As New ListViewItem

            Dim en = i.Value
            Dim c0, c1, c2, c3 As String

            ' Order is zero-based, so it is shown one higher.
            c0 = (en.Order + 1).ToString
            If en.PlayCommand = ixdevio.clsSetList.clsSetListEntry.eSetListAction.Delay Then
                c1 = "delay " & Format(en.PlayDelay, "00")
            Else
                c1 = "manual"
            End If
            ' Only entries whose key is below Count - 1 get a Next value; with 4 entries, key 3
            ' gets an empty cell.
            If i.Key < setlist.SetListEntries.Count - 1 Then
                If en.NextCommand = ixdevio.clsSetList.clsSetListEntry.eSetListAction.Delay Then
                    c3 = "delay " & Format(en.NextDelay, "00")
                Else
                    c3 = "manual"
                End If
            Else
                c3 = ""
            End If
            c2 = ixdevio.modHelpers.filepart(en.SongFile, True)

            ' Dictionary.Add throws if two entries share the same Order.
            _entries.Add(en.Order + 1, i.Value)

            lvl.SubItems(0).Text = c0
            lvl.SubItems.Add(c1)
            lvl.SubItems.Add(c2)
            lvl.SubItems.Add(c3)

            ListView.Items.Add(lvl)

        Next

        ' Start from the first row of the new set. With no rows there is nothing to select.
        _index = 0
        If ListView.Items.Count > 0 Then SelectSong()

        ' SelectSong already sets _raise true when rows exist; this line covers an empty set.
        _raise = True

    End Sub

    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView.SelectedIndexChanged

        ' Static prev holds the one-based number of the last raised row, starting at 0, so the
        ' first selection of any row raises and reselecting that same row is silent. _index
        ' follows the selection even when nothing is raised.
        Static prev As Integer

        If _raise Then

            For Each lvl As ListViewItem In ListView.SelectedItems
                _index = lvl.Index
                If lvl.Index + 1 <> prev Then
                    prev = lvl.Index + 1
                    RaiseEvent SongChange(lvl.Index)
                    Exit For
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Builds a verbose dump with one key message and one detail message per entry: play and next
    ''' commands with their delays, and the song file part.
    ''' </summary>
    Public ReadOnly Property status As ixdevio.lorvitroStack
        Get
            Dim msg As New ixdevio.lorvitroStack, ms As New ixdevio.clsMusicShow

            msg.Push("entries", ixdevio.lorvitroMessage.eSeverity.verbose_, "C:\Users\devuser\Documents\Visual Studio 2022\Projects\MusicShow\brisaVel\ucSet.vb", "status")
            For Each i In _entries
                Dim en = i.Value
                msg.Push("key:" & i.Key.ToString(), ixdevio.lorvitroMessage.eSeverity.verbose_, "C:\Users\devuser\Documents\Visual Studio 2022\Projects\MusicShow\brisaVel\ucSet.vb", "status")
                msg.Push("   play:" & en.PlayCommand.ToString() & "/" & en.PlayDelay.ToString() & " song:" & ixdevio.modHelpers.filepart(en.SongFile, True) & " next:" & en.NextCommand.ToString() & "/" & en.NextDelay.ToString(), ixdevio.lorvitroMessage.eSeverity.verbose_, "C:\Users\devuser\Documents\Visual Studio 2022\Projects\MusicShow\brisaVel\ucSet.vb", "status")
            Next

            Return msg
        End Get
    End Property

End Class
