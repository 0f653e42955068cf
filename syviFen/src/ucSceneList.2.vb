''' <summary>
''' Shows a scene list as a two-column list view and ties each row to an elapsed time, so callers
''' and selections can move between scenes. LoadSceneList or LoadSong rebuild the rows through
''' LoadScenes, which fills two dictionaries via LoadScene: row index to elapsed time, and elapsed
''' time to the first row with that time. NextScene, PrevScene and SelectScene move the selection by
''' time while _raise is held false, so these moves fire no SceneChange. A selection change made
''' while _raise is true raises SceneChange with the row's elapsed time, and _index tracks the
''' current row for stepping.
''' </summary>
Public Class ucSceneList

    Public Event SceneChange(elapsed As Double)
    ''' <summary>
    ''' Maps each distinct elapsed time to the first row loaded with it; later rows with the same
    ''' time are left out, so SelectScene for that time lands on the earliest such row.
    ''' </summary>
    Private _elapsedtoindex As New Dictionary(Of Double, Integer)
    ''' <summary>
    ''' Current row used by NextScene and PrevScene; reset to 0 after each load and set when a
    ''' selection raises SceneChange.
    ''' </summary>
    Private _index As Integer
    ''' <summary>
    ''' Every row has an entry here, keyed by its position in ListView.Items at the moment it was
    ''' added.
    ''' </summary>
    Private _indextoelapsed As New Dictionary(Of Integer, Double)
    ''' <summary>
    ''' Gates SceneChange; it is false during loads and while SelectScene changes the selection.
    ''' </summary>
    Private _raise As Boolean = False

    ''' <summary>
    ''' Builds a verbose dump of both dictionaries, a header message for each map followed by one
    ''' message per key and value.
    ''' </summary>
    Public ReadOnly Property status As ixdevio.lorvitroStack
        Get
            Dim msg As New ixdevio.lorvitroStack

            msg.Push("indextoelapsed", ixdevio.lorvitroMessage.eSeverity.verbose_, "C:\Users\devuser\Documents\Visual Studio 2022\Projects\MusicShow\brisaVel\ucSceneList.vb", "status")
            For Each i In _indextoelapsed
                msg.Push("    key:" & i.Key.ToString() & " value:" & i.Value.ToString(), ixdevio.lorvitroMessage.eSeverity.verbose_, "C:\Users\devuser\Documents\Visual Studio 2022\Projects\MusicShow\brisaVel\ucSceneList.vb", "status")
            Next

            msg.Push("elapsedtoindex", ixdevio.lorvitroMessage.eSeverity.verbose_, "C:\Users\devuser\Documents\Visual Studio 2022\Projects\MusicShow\brisaVel\ucSceneList.vb", "status")
            For Each i In _elapsedtoindex
                msg.Push("    key:" & i.Key.ToString() & " value:" & i.Value.ToString(), ixdevio.lorvitroMessage.eSeverity.verbose_, "C:\Users\devuser\Documents\Visual Studio 2022\Projects\MusicShow\brisaVel\ucSceneList.vb", "status")
            Next

            Return msg
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        init()
    End Sub

    ''' <summary>
    ''' Clearing the list view also removes its columns, so both columns are re-added each time; the
    ''' maps are cleared with the rows so row indexes stay in step with their keys.
    ''' </summary>
    Private Sub init()
        With ListView
            .Clear()
            .FullRowSelect = True
            .MultiSelect = False
            .GridLines = True
            .Columns.Add("Elap", 75, HorizontalAlignment.Left)
            .Columns.Add("Action", 200, HorizontalAlignment.Left)
            .View = View.Details
        End With
        _indextoelapsed.Clear()
        _elapsedtoindex.Clear()
    End Sub

    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView.SelectedIndexChanged

        ' Static keeps the last raised elapsed time across calls, so selecting a row whose time
        ' equals it raises nothing, e.g. a second row at 12.5 right after the first. The first
        ' selection raises unless a scene has elapsed -99.
        Static prevelapsed As Double = -99

        If _raise Then

            ' MultiSelect is off, so at most one item is selected; Exit For stops after the first
            ' raise.
            For Each lvl As ListViewItem In ListView.SelectedItems
                If _indextoelapsed(lvl.Index) <> prevelapsed Then
                    _index = lvl.Index
                    prevelapsed = _indextoelapsed(lvl.Index)
                    RaiseEvent SceneChange(prevelapsed)
                    Exit For
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the rows from the scene entries, skipping entries whose Content is false, and turns
    ''' each entry's device cues into a comma-separated action summary.
    ''' </summary>
    Private Sub LoadScenes(_scenes As ixdevio.clsScenes)

        init()


        For Each en As ixdevio.clsScenes.clsScenesEntry In _scenes

            If en.Content Then

                Dim action As String = ""

                'build action string
                If en.DeviceCues.DevicecueExists(Of ixdevio.clsAudioCue) Then
                    action &= "A,"
                End If
                If en.DeviceCues.DevicecueExists(Of ixdevio.clsCameraCue) Then
                    ' The camera part shows the display string of the cue on the device named
                    ' "Camera" rather than a fixed letter.
                    Dim c = en.DeviceCues.DevicecueOfByDeviceName(Of ixdevio.clsCameraCue)("Camera")
                    Dim d As String = c.DisplayString
                    action &= (d & ",")
                End If
                If en.DeviceCues.DevicecueExists(Of ixdevio.clsChordCue) Then
                    action &= "CH,"
                End If
                If en.DeviceCues.DevicecueExists(Of ixdevio.clsDMXCue) OrElse en.DeviceCues.DevicecueExists(Of ixdevio.clsDMXSDCue) Then
                    action &= "D,"
                End If
                If en.DeviceCues.DevicecueExists(Of ixdevio.clsHeliosCue) Then
                    action &= "H,"
                End If
                If en.DeviceCues.DevicecueExists(Of ixdevio.clsStillCue) Then
                    action &= "J,"
                End If
                If en.DeviceCues.DevicecueExists(Of ixdevio.clsWMPCue) Then
                    action &= "W,"
                End If

                ' Each code is appended with a trailing comma, so trimming removes the last one;
                ' "A,CH," becomes "A,CH", and an entry with none of these cues gives an empty
                ' string.
                action = action.TrimEnd(","c)

                ' Select Case True runs the first case whose condition holds; a title entry
                ' matches an empty case and gets no row.
                Select Case True

                    Case en.SceneType = ixdevio.clsScenes.clsScenesEntry.eSceneType.title
                    Case en.SceneType = ixdevio.clsScenes.clsScenesEntry.eSceneType.prestop
                        LoadScene(en.Elapsed, "pre", action)
                    Case en.SceneType = ixdevio.clsScenes.clsScenesEntry.eSceneType.delaystop
                        ' Delay rows show the entry's Value as formatted by ShowTime instead of
                        ' the cue summary.
                        Dim st As String
                        ixdevio.clsMusicShow.ShowTime(en.Value, st)
                        LoadScene(en.Elapsed, "delay", st)
                    Case en.SceneType = ixdevio.clsScenes.clsScenesEntry.eSceneType.start
                        LoadScene(en.Elapsed, "start", action)
                    Case en.SceneType = ixdevio.clsScenes.clsScenesEntry.eSceneType.songstop
                        ' Song stop rows are labelled with their own elapsed time as formatted by
                        ' ShowTime.
                        Dim st As String
                        ixdevio.clsMusicShow.ShowTime(en.Elapsed, st)
                        LoadScene(en.Elapsed, st, action)
                    Case en.SceneType = ixdevio.clsScenes.clsScenesEntry.eSceneType.end_
                        LoadScene(en.Elapsed, "end", action)
                    Case en.SceneType = ixdevio.clsScenes.clsScenesEntry.eSceneType.delayend
                        Dim st As String
                        ixdevio.clsMusicShow.ShowTime(en.Value, st)
                        LoadScene(en.Elapsed, "delay", st)
                    Case en.SceneType = ixdevio.clsScenes.clsScenesEntry.eSceneType.postend
                        LoadScene(en.Elapsed, "post", action)

                End Select

            End If

        Next

        ' Goes through SelectScene, so a row is selected only if -2 is a loaded elapsed time;
        ' _index restarts at the first row either way.
        SelectScene(-2)
        _index = 0

    End Sub

    ''' <summary>
    ''' After Add, the new row's index is Count - 1, which is the key used in both maps.
    ''' </summary>
    Private Sub LoadScene(elapsed As Double, text As String, action As String)
        Dim lvi As New ListViewItem
        lvi.SubItems(0).Text = text
        lvi.SubItems.Add(action)
        ListView.Items.Add(lvi)
        _indextoelapsed.Add(ListView.Items.Count - 1, elapsed)
        If Not _elapsedtoindex.ContainsKey(elapsed) Then
            _elapsedtoindex.Add(elapsed, ListView.Items.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' _raise stays false for the whole rebuild and is turned on only afterwards, so loading raises
    ''' no SceneChange.
    ''' </summary>
    Public Sub LoadSceneList(scenes As ixdevio.clsScenes)

        _raise = False
        LoadScenes(scenes)
        _raise = True

    End Sub
    ''' <summary>
    ''' Unlike LoadSceneList, _raise is left false and the list view is disabled, so no SceneChange
    ''' is raised after a song load until LoadSceneList runs.
    ''' </summary>
    Public Sub LoadSong(song As ixdevio.clsSong)

        _raise = False
        LoadScenes(song.Scenes)
        ListView.Enabled = False 'debug

    End Sub

    ''' <summary>
    ''' Steps by row, then selects by that row's elapsed time; if an earlier row shares the time,
    ''' the selection lands there while _index keeps the new position.
    ''' </summary>
    Public Sub NextScene()
        If _index < ListView.Items.Count - 1 Then
            _index += 1
            SelectScene(_indextoelapsed(_index))
        End If
    End Sub

    Public Sub PrevScene()
        If _index > 0 Then
            _index -= 1
            SelectScene(_indextoelapsed(_index))
        End If

    End Sub

    Public Sub SelectScene(elapsed As Double)

        ' An unknown elapsed value changes nothing. When the value is found, _raise is restored
        ' afterwards.
        If _elapsedtoindex.ContainsKey(elapsed) Then
            ' Restoring the previous value instead of setting true keeps a false _raise false,
            ' e.g. after LoadSong.
            Dim prevraise As Boolean = _raise
            _raise = False
            ListView.Items(_elapsedtoindex(elapsed)).Selected = True
            ListView.Items(_elapsedtoindex(elapsed)).EnsureVisible()
            _raise = prevraise
        End If

    End Sub

End Class
