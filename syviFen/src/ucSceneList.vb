' Shows the scenes of a scene list or song as rows of a two-column ListView. It keeps two
' dictionaries: one maps each row index to its scene's elapsed value, and the other maps each
' elapsed value back to the first row that has it. LoadSceneList or LoadSong rebuild the rows
' through LoadScenes and LoadScene. SelectScene, NextScene and PrevScene then move the selection
' by elapsed value or by row position. The _raise flag is cleared around programmatic selections,
' so SceneChange is raised only for selections made while it is set, and it carries the selected
' row's elapsed value.
Imports ixdevio

Public Class ucSceneList
    Inherits System.Windows.Forms.UserControl

    Public Event SceneChange(elapsed As Double)
    ''' <summary>
    ''' Keyed by elapsed value. When several rows share one value, only the first row's index is
    ''' kept, so every lookup by elapsed lands on that first row.
    ''' </summary>
    Dim _elapsedtoindex As New Dictionary(Of Double, Integer)
    ''' <summary>
    ''' Row position used by NextScene and PrevScene. It is set to 0 after a load and to the row
    ''' index whenever a selection raises SceneChange.
    ''' </summary>
    Private _index As Integer
    ''' <summary>
    ''' Holds every loaded row, keyed by its zero-based ListView index.
    ''' </summary>
    Dim _indextoelapsed As New Dictionary(Of Integer, Double)
    ''' <summary>
    ''' While False, SelectedIndexChanged returns at once without raising SceneChange.
    ''' </summary>
    Dim _raise As Boolean = False

    Sub New()
        MyBase.New()
        ' This call is required by the designer.
        InitializeComponent()
        init()
    End Sub

    ''' <summary>
    ''' Builds an informational status message with one line per key and value of both dictionaries,
    ''' for inspecting the row and elapsed mapping.
    ''' </summary>
    Public ReadOnly Property status() As ixdevio.lorvitroMessages
        Get
            Dim _msgroute As New lorvitroMessages.lorvitroMessage.MessageRoute(lorvitroMessages.lorvitroMessage.eMessageType.Status,
                                                                       lorvitroMessages.lorvitroMessage.eSeverity.msInfo,
                                                                       lorvitroMessages.lorvitroMessage.eMessageTarget.mtNA)
            Dim _msgorigin As New lorvitroMessages.lorvitroMessage.MessageOrigin(MyBase.Name, "Status")
            Dim _msg As New lorvitroMessages(MyBase.Name, (New lorvitroMessages.MessageParams(_msgroute, _msgorigin)))
            _msg.Store("indextoelapsed", "status")
            For Each _kvp As KeyValuePair(Of Int32, Double) In _indextoelapsed
                _msg.Store("    key:" & _kvp.Key.ToString & " value:" & _kvp.Value.ToString, "status")
            Next
            _msg.Store("elapsedtoindex", "status")
            For Each _kvp As KeyValuePair(Of Double, Int32) In _elapsedtoindex
                _msg.Store("    key:" & _kvp.Key.ToString & " value:" & _kvp.Value.ToString, "status")
            Next
            Return _msg
        End Get
    End Property

    ''' <summary>
    ''' ListView.Clear removes the columns as well as the items, so both columns are added again on
    ''' each call. The dictionaries are emptied so they match the empty list.
    ''' </summary>
    Private Sub init()
        With ListView
            .Clear()
            .FullRowSelect = True
            .MultiSelect = False
            .GridLines = True
            .Columns.Add("Elap", 75, HorizontalAlignment.Left)
            ' 0
            .Columns.Add("Action", 105, HorizontalAlignment.Left)
            ' 1
            .View = View.Details
        End With
        _indextoelapsed.Clear()
        _elapsedtoindex.Clear()
    End Sub

    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView.SelectedIndexChanged
        ' Remembers the last elapsed value raised. Starting at -99 lets the first real selection
        ' differ from it.
        Static _curelapsed As Double = -99
        If Not _raise Then
            Return
        End If
        For Each _ListViewItem As ListViewItem In ListView.SelectedItems
            ' Selecting a row whose elapsed equals the last raised value, such as a second row
            ' sharing that value, raises nothing.
            If _indextoelapsed(_ListViewItem.Index) = _curelapsed Then
                ' skip
            Else
                _index = _ListViewItem.Index
                _curelapsed = _indextoelapsed(_ListViewItem.Index)
                RaiseEvent SceneChange(_curelapsed)
                Return
            End If
        Next
    End Sub

    Private Sub LoadScenes(_scenes As Scenes)
        init()
        For Each _Scene As Scenes.ScenesEntry In _scenes
            ' Entries whose Content is False get no row, so row indexes count only content scenes.
            If _Scene.Content Then
                ' Builds a comma list of cue abbreviations. For example, audio plus DMX cues give
                ' "A,D,", which TrimEnd turns into "A,D".
                Dim _actions As String = String.Empty
                If _Scene.ShowCues.DevicecueExists(Of AudioCue) Then _actions &= "A,"
                ' A camera cue shows the DisplayString of the cue for the device named Camera
                ' instead of a fixed letter.
                If _Scene.ShowCues.DevicecueExists(Of CameraCue) Then _actions &= _Scene.ShowCues.DevicecueOfByDeviceName(Of CameraCue)("Camera").DisplayString & ","
                If _Scene.ShowCues.DevicecueExists(Of ChordCue) Then _actions &= "CH,"
                If _Scene.ShowCues.DevicecueExists(Of DMXCue) OrElse _Scene.ShowCues.DevicecueExists(Of DMXSDCue) Then _actions &= "D,"
                If _Scene.ShowCues.DevicecueExists(Of HeliosCue) Then _actions &= "H,"
                If _Scene.ShowCues.DevicecueExists(Of StillCue) Then _actions &= "J,"
                If _Scene.ShowCues.DevicecueExists(Of WMPCue) Then _actions &= "W,"
                _actions = _actions.TrimEnd(","c)
                Select Case True
                    ' Unknown scenes match here and get no row.
                    Case _Scene.SceneType = Scenes.ScenesEntry.eSceneType.Unknown
                    Case _Scene.SceneType = Scenes.ScenesEntry.eSceneType.Pre
                        LoadScene(_Scene.Elapsed, "pre", _actions)
                    ' Delay rows show Value, formatted through ShowTime, in the action column
                    ' instead of the cue letters.
                    Case _Scene.SceneType = Scenes.ScenesEntry.eSceneType.DelayStart
                        Dim _timetext As String
                        clsMusicShow.ShowTime(_Scene.Value, _timetext)
                        LoadScene(_Scene.Elapsed, "delay", _timetext)
                    Case _Scene.SceneType = Scenes.ScenesEntry.eSceneType.Start
                        LoadScene(_Scene.Elapsed, "start", _actions)
                    ' Interim rows are labelled with their own elapsed value, formatted through
                    ' ShowTime.
                    Case _Scene.SceneType = Scenes.ScenesEntry.eSceneType.Interim
                        Dim _timesig As String
                        clsMusicShow.ShowTime(_Scene.Elapsed, _timesig)
                        LoadScene(_Scene.Elapsed, _timesig, _actions)
                    Case _Scene.SceneType = Scenes.ScenesEntry.eSceneType.[End]
                        LoadScene(_Scene.Elapsed, "end", _actions)
                    Case _Scene.SceneType = Scenes.ScenesEntry.eSceneType.DelayEnd
                        Dim _timetext As String
                        clsMusicShow.ShowTime(_Scene.Value, _timetext)
                        LoadScene(_Scene.Elapsed, "delay", _timetext)
                    Case _Scene.SceneType = Scenes.ScenesEntry.eSceneType.Post
                        LoadScene(_Scene.Elapsed, "post", _actions)
                End Select
            End If
        Next
        ' Selects the row whose elapsed is -2.0 if such a row was loaded; otherwise no row is
        ' selected.
        SelectScene(-2.0)
        _index = 0
    End Sub

    Private Sub LoadScene(elapsed As Double, text As String, action As String)
        Dim _lvi As New ListViewItem()
        _lvi.SubItems(0).Text = text
        _lvi.SubItems.Add(action)
        ListView.Items.Add(_lvi)
        ' The new row is the last item, so Count - 1 is its index.
        _indextoelapsed.Add(ListView.Items.Count - 1, elapsed)
        If _elapsedtoindex.ContainsKey(elapsed) Then
            ' skip
        Else
            _elapsedtoindex.Add(elapsed, ListView.Items.Count - 1)
        End If
    End Sub

    Public Sub LoadSceneList(scenes As ixdevio.Scenes)
        ' Keeps the rebuild's own selection changes from raising SceneChange. The list is then
        ' enabled and raising is restored so that user selections raise it.
        _raise = False
        LoadScenes(scenes)
        ListView.Enabled = True
        _raise = True
    End Sub

    Public Sub LoadSong(song As ixdevio.Song)
        _raise = False
        LoadScenes(song.Scenes)
        ' The list is disabled for a song, so the user cannot change the selection.
        ListView.Enabled = False
    End Sub

    Public Sub NextScene()
        If _index < ListView.Items.Count - 1 Then
            _index += 1
            ' Selection goes through the elapsed value. With a duplicate elapsed, the first row
            ' having it is selected while _index keeps the new position.
            SelectScene(_indextoelapsed(_index))
        End If
    End Sub

    Public Sub PrevScene()
        If _index > 0 Then
            _index -= 1
            SelectScene(_indextoelapsed(_index))
        End If
    End Sub

    ''' <summary>
    ''' Elapsed values with no row are ignored. When a row is found, _raise is cleared while
    ''' selecting so no SceneChange is raised, then set to True whatever its earlier value.
    ''' </summary>
    Public Sub SelectScene(elapsed As Double)
        If _elapsedtoindex.ContainsKey(elapsed) Then
            _raise = False
            ListView.Items(_elapsedtoindex(elapsed)).Selected = True
            ListView.Items(_elapsedtoindex(elapsed)).EnsureVisible()
            _raise = True
        End If
    End Sub
End Class
