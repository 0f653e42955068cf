' Puts scene lists, single scenes, songs and config objects behind one interface, so that a single
' editor can read and change any of them. Each wrapper holds the wrapped object and passes edits
' straight to its Scenes collection. On the first GetScenes call, each wrapper builds a sorted
' BindingList of scene entries that leaves out the entry whose Elapsed is -3. Save writes that
' list back into ScenesArray with the -3 entry appended again, then commits the object through the
' matching file collection on clsShowSupport.Current. CreateNew swaps in a fresh object and drops
' the cached list, so the next GetScenes reads the new object's scenes.
Imports System.ComponentModel
Imports ixdevio
Imports ixdevio.clsAVCueItem
Imports ixdevio.clsCue
Imports ixdevio.clsDeviceCue
Imports ixdevio.clsHeliosCue
Imports ixdevio.clsILDACue
Imports ixdevio.clsLightCue
Imports ixdevio.clsScenes
Imports ixdevio.clsSoundCue
Imports ixdevio.clsSubsAPI
Imports ixdevio.modHelpers

Public Module modWrappers

    ''' <summary>
    ''' Members the editor calls without knowing which kind of document is behind them. The four
    ''' classes below implement every member, including the ones in the Config Only region.
    ''' </summary>
    Public Interface IEditorSource
        Function File() As String
        Function GetColumnDeviceName(ByVal slot As Integer) As String
        Function GetScenes() As BindingList(Of clsScenesEntry)
        ''' <summary>
        ''' Lets the editor branch on the kind of document. The three document wrappers return a
        ''' fixed value; ConfigWrapper returns whatever value its constructor was given.
        ''' </summary>
        Function GetSourceType() As eEditType
        Property Length As Double
        Property Note As String
        Property Title As String
        ReadOnly Property Status As djslStack

        Sub AddScene(ByVal scene As clsScenesEntry)
        Sub ClearColumn(ByVal colIndex As Integer)
        Sub CreateNew(ByVal title As String, ByVal length As Integer)
        Sub RemoveScene(ByVal elapsed As Double)
        Sub AdjustLength(ByVal newlength As Double)
        Sub Save(ByVal title As String)
        Sub SetColumnDeviceName(ByVal slot As Integer, ByVal deviceName As String)
#Region "Config Only"
        ''' <summary>
        ''' The three document wrappers return False, 0 or an empty string here and ignore writes.
        ''' ConfigWrapper routes these members to clsDMXConfig or clsShowConfig when the wrapped
        ''' object is one of those types.
        ''' </summary>
        ReadOnly Property IsDMX As Boolean
        Property Universe As Integer
        Property OpenDMX As String
        Property ILDADefault As String
        ReadOnly Property IsShow As Boolean
        Property HeliosSupport As Boolean
#End Region
    End Interface

    ''' <summary>
    ''' Wraps a clsSceneList. Scene and slot edits go straight to its Scenes collection, and the row
    ''' list from GetScenes is written back to the object only when Save runs.
    ''' </summary>
    Public Class SceneListWrapper
        Implements IEditorSource

        ''' <summary>
        ''' Replaced by CreateNew, so any reference the caller kept to the original clsSceneList
        ''' stops receiving edits after that call.
        ''' </summary>
        Private _sceneList As clsSceneList
        ''' <summary>
        ''' Built on the first GetScenes call and kept until CreateNew. While it is Nothing, Save
        ''' leaves ScenesArray as it is.
        ''' </summary>
        Private _trackedList As BindingList(Of clsScenesEntry)

        Public Sub New(ByVal sceneList As clsSceneList)
            _sceneList = sceneList
        End Sub

        ''' <summary>
        ''' Goes only to the underlying collection. _trackedList is not touched, so a list already
        ''' returned by GetScenes does not gain this entry.
        ''' </summary>
        Public Sub AddScene(ByVal scene As clsScenesEntry) Implements IEditorSource.AddScene
            _sceneList.Scenes.Scene_Update(scene)
        End Sub

        ''' <summary>
        ''' The column index is passed unchanged as a slot number, so editor columns and slots share
        ''' one numbering.
        ''' </summary>
        Public Sub ClearColumn(ByVal colIndex As Integer) Implements IEditorSource.ClearColumn
            _sceneList.Scenes.Slot_Delete(colIndex)
        End Sub

        ''' <summary>
        ''' Builds a new scene list with the given name and passes the length to Create. Clearing
        ''' _trackedList makes the next GetScenes read the new object rather than the cached rows of
        ''' the old one.
        ''' </summary>
        Public Sub CreateNew(ByVal name As String, ByVal length As Integer) Implements IEditorSource.CreateNew
            _sceneList = New clsSceneList() With {.Name = name}
            _trackedList = Nothing
            _sceneList.Create(length)
        End Sub

        ''' <summary>
        ''' Returns the XMLFile value of the wrapped scene list.
        ''' </summary>
        Function File() As String Implements IEditorSource.File
            Return _sceneList.XMLFile
        End Function

        Public Property Length As Double Implements IEditorSource.Length
            Get
                Return _sceneList.Length
            End Get
            Set(value As Double)
                _sceneList.Length = value
            End Set
        End Property

        ''' <summary>
        ''' The scene list stores no note here: reads give an empty string and written values are
        ''' dropped.
        ''' </summary>
        Public Property Note As String Implements IEditorSource.Note
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property

        ''' <summary>
        ''' Passed through from the wrapped object.
        ''' </summary>
        Public ReadOnly Property Status As djslStack Implements IEditorSource.Status
            Get
                Return _sceneList.Status
            End Get
        End Property

        Public Property Title As String Implements IEditorSource.Title
            Get
                Return _sceneList.Name
            End Get
            Set(value As String)
                _sceneList.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the device name stored for a slot. SetColumnDeviceName writes these names into the
        ''' -3 entry.
        ''' </summary>
        Public Function GetColumnDeviceName(index As Integer) As String Implements IEditorSource.GetColumnDeviceName
            Return _sceneList.Scenes.DeviceNamebySlot(index)
        End Function

        ''' <summary>
        ''' On the first call, takes a snapshot of ScenesArray, drops the -3 entry and sorts the
        ''' rest by Elapsed in ascending order. For example, Elapsed values 5, -3, 0 and 2.5 become
        ''' the rows 0, 2.5 and 5. A Nothing array gives an empty list. Later calls return the same
        ''' BindingList instance, so rows added or removed through it accumulate until Save.
        ''' </summary>
        Public Function GetScenes() As BindingList(Of clsScenesEntry) Implements IEditorSource.GetScenes
            If _trackedList Is Nothing Then
                Dim col = _sceneList.Scenes.ScenesArray
                Dim list As List(Of clsScenesEntry)
                If col IsNot Nothing Then
                    ' The -3 entry is filtered out so the editor never shows or reorders it as a
                    ' timed row. Save appends it again.
                    list = (From s In col
                            Where s.Elapsed <> -3
                            Order By s.Elapsed
                            Select s).ToList
                Else
                    list = New List(Of clsScenesEntry)
                End If
                _trackedList = New BindingList(Of clsScenesEntry)(list)
            End If
            Return _trackedList
        End Function

        ''' <summary>
        ''' Deletes by elapsed time in the underlying collection only. Like AddScene, it leaves
        ''' _trackedList unchanged.
        ''' </summary>
        Public Sub RemoveScene(ByVal elapsed As Double) Implements IEditorSource.RemoveScene
            _sceneList.Scenes.Scene_Delete(elapsed)
        End Sub

        Public Sub AdjustLength(ByVal newlenghth As Double) Implements IEditorSource.AdjustLength

        End Sub

        ''' <summary>
        ''' Sets the name first, then rebuilds ScenesArray from the tracked rows if GetScenes was
        ''' ever called, then commits through SceneListFiles. The -3 entry has to be added back
        ''' because GetScenes removed it; without this step the saved array would lose the slot
        ''' device cues. For example, tracked rows at 0 and 5 plus an existing -3 entry save as an
        ''' array of three, with -3 last.
        ''' </summary>
        Public Sub Save(title As String) Implements IEditorSource.Save
            _sceneList.Name = title

            If _trackedList IsNot Nothing Then
                Dim l = _trackedList.ToList()
                ' If no -3 entry exists, the array is saved with only the tracked rows.
                If _sceneList.Scenes.ScenesEntries.ContainsKey(-3) Then
                    l.Add(_sceneList.Scenes.ScenesEntries.Item(-3))
                End If
                _sceneList.Scenes.ScenesArray = l.ToArray
            End If

            ' Uses the shared clsShowSupport.Current instance. Each wrapper commits through the
            ' file collection that matches its document kind.
            clsShowSupport.Current.SceneListFiles.Commit(_sceneList)
        End Sub

        ''' <summary>
        ''' Creates a slot cue that carries the device name and slot, then hands it to
        ''' Devicecue_Update on the DeviceCues of the -3 entry. This needs the -3 entry to be
        ''' present in ScenesEntries.
        ''' </summary>
        Public Sub SetColumnDeviceName(slot As Integer, deviceName As String) Implements IEditorSource.SetColumnDeviceName
            Dim t As New clsSlotCue() With {.DeviceName = deviceName, .Slot = slot}
            _sceneList.Scenes.ScenesEntries(-3).DeviceCues.Devicecue_Update(t)
        End Sub

        ''' <summary>
        ''' Fixed value identifying this source as a scene list.
        ''' </summary>
        Public Function GetSourceType() As eEditType Implements IEditorSource.GetSourceType
            Return eEditType.SceneList
        End Function

        ''' <summary>
        ''' Scene lists carry no DMX or show settings, so this property and the other config-only
        ''' members below return fixed defaults.
        ''' </summary>
        ReadOnly Property IsDMX As Boolean Implements IEditorSource.IsDMX
            Get
                Return False
            End Get
        End Property

        ReadOnly Property IsShow As Boolean Implements IEditorSource.IsShow
            Get
                Return False
            End Get
        End Property

        Property HeliosSupport As Boolean Implements IEditorSource.HeliosSupport
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Public Property Universe As Integer Implements IEditorSource.Universe
            Get
                Return 0
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Property OpenDMX As String Implements IEditorSource.OpenDMX
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property

        Public Property ILDADefault As String Implements IEditorSource.ILDADefault
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same pattern as SceneListWrapper, but for a clsScene. Length is fixed at 1, AddScene and
    ''' RemoveScene leave the scene unchanged, and Save commits through SceneFiles.
    ''' </summary>
    Public Class SingleSceneWrapper
        Implements IEditorSource

        Private _scene As clsScene
        Private _trackedList As BindingList(Of clsScenesEntry)

        Public Sub New(ByVal scene As clsScene)
            _scene = scene
        End Sub

        ''' <summary>
        ''' Has no effect on the wrapped scene.
        ''' </summary>
        Public Sub AddScene(ByVal scene As clsScenesEntry) Implements IEditorSource.AddScene
            'nothing
        End Sub

        Public Sub ClearColumn(ByVal colIndex As Integer) Implements IEditorSource.ClearColumn
            _scene.Scenes.Slot_Delete(colIndex)
        End Sub

        ''' <summary>
        ''' The length argument is ignored; Create is called without one.
        ''' </summary>
        Public Sub CreateNew(ByVal title As String, ByVal length As Integer) Implements IEditorSource.CreateNew
            _scene = New clsScene() With {.Name = title}
            _trackedList = Nothing
            _scene.Create()
        End Sub

        Function File() As String Implements IEditorSource.File
            Return _scene.XMLFile
        End Function

        ''' <summary>
        ''' Always reports 1 and ignores writes.
        ''' </summary>
        Public Property Length As Double Implements IEditorSource.Length
            Get
                Return 1
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property Note As String Implements IEditorSource.Note
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property

        Public ReadOnly Property Status As djslStack Implements IEditorSource.Status
            Get
                Return _scene.Status
            End Get
        End Property

        Public Property Title As String Implements IEditorSource.Title
            Get
                Return _scene.Name
            End Get
            Set(value As String)
                _scene.Name = value
            End Set
        End Property

        Public Function GetColumnDeviceName(index As Integer) As String Implements IEditorSource.GetColumnDeviceName
            Return _scene.Scenes.DeviceNamebySlot(index)
        End Function

        ''' <summary>
        ''' Same lazy filter-and-sort as SceneListWrapper.GetScenes: rows are ordered by Elapsed,
        ''' leave out the -3 entry and are cached until CreateNew.
        ''' </summary>
        Public Function GetScenes() As BindingList(Of clsScenesEntry) Implements IEditorSource.GetScenes
            If _trackedList Is Nothing Then
                Dim col = _scene.Scenes.ScenesArray
                Dim list As List(Of clsScenesEntry)
                If col IsNot Nothing Then
                    list = (From s In col
                            Where s.Elapsed <> -3
                            Order By s.Elapsed
                            Select s).ToList
                Else
                    list = New List(Of clsScenesEntry)
                End If
                _trackedList = New BindingList(Of clsScenesEntry)(list)
            End If
            Return _trackedList
        End Function

        ''' <summary>
        ''' Has no effect on the wrapped scene.
        ''' </summary>
        Public Sub RemoveScene(ByVal elapsed As Double) Implements IEditorSource.RemoveScene
            'do nothing
        End Sub

        Public Sub AdjustLength(ByVal newlenghth As Double) Implements IEditorSource.AdjustLength

        End Sub

        ''' <summary>
        ''' Same write-back as the other wrappers: the name, then the tracked rows plus the -3
        ''' entry, then a commit, here to SceneFiles.
        ''' </summary>
        Public Sub Save(title As String) Implements IEditorSource.Save
            _scene.Name = title

            If _trackedList IsNot Nothing Then
                Dim l = _trackedList.ToList()
                If _scene.Scenes.ScenesEntries.ContainsKey(-3) Then
                    l.Add(_scene.Scenes.ScenesEntries.Item(-3))
                End If
                _scene.Scenes.ScenesArray = l.ToArray
            End If

            clsShowSupport.Current.SceneFiles.Commit(_scene)
        End Sub

        ''' <summary>
        ''' Writes the slot's device name into the -3 entry of the scene. This needs that entry to
        ''' exist.
        ''' </summary>
        Public Sub SetColumnDeviceName(slot As Integer, deviceName As String) Implements IEditorSource.SetColumnDeviceName
            Dim t As New clsSlotCue() With {.DeviceName = deviceName, .Slot = slot}
            _scene.Scenes.ScenesEntries(-3).DeviceCues.Devicecue_Update(t)
        End Sub

        Public Function GetSourceType() As eEditType Implements IEditorSource.GetSourceType
            Return eEditType.Scene
        End Function

        ReadOnly Property IsDMX As Boolean Implements IEditorSource.IsDMX
            Get
                Return False
            End Get
        End Property

        ReadOnly Property IsShow As Boolean Implements IEditorSource.IsShow
            Get
                Return False
            End Get
        End Property

        Property HeliosSupport As Boolean Implements IEditorSource.HeliosSupport
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Public Property Universe As Integer Implements IEditorSource.Universe
            Get
                Return 0
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Property OpenDMX As String Implements IEditorSource.OpenDMX
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property

        Public Property ILDADefault As String Implements IEditorSource.ILDADefault
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Wraps a clsSong. It follows the same pattern as the other document wrappers, and it is the
    ''' only one that passes Note and AdjustLength through to the wrapped object.
    ''' </summary>
    Public Class SongWrapper
        Implements IEditorSource

        Private _song As clsSong
        Private _trackedList As BindingList(Of clsScenesEntry)

        Public Sub New(ByVal song As clsSong)
            _song = song
        End Sub

        Public Sub AddScene(ByVal scene As clsScenesEntry) Implements IEditorSource.AddScene
            _song.Scenes.Scene_Update(scene)
        End Sub

        Public Sub ClearColumn(ByVal colIndex As Integer) Implements IEditorSource.ClearColumn
            _song.Scenes.Slot_Delete(colIndex)
        End Sub

        ''' <summary>
        ''' Unlike SingleSceneWrapper, this passes the length on to Create.
        ''' </summary>
        Public Sub CreateNew(ByVal title As String, ByVal length As Integer) Implements IEditorSource.CreateNew
            _song = New clsSong() With {.Name = title}
            _trackedList = Nothing
            _song.Create(length)
        End Sub

        Function File() As String Implements IEditorSource.File
            Return _song.XMLFile
        End Function

        ''' <summary>
        ''' Goes through clsSong.AdjustLength, whereas the Length setter assigns the value directly.
        ''' </summary>
        Public Sub AdjustLength(ByVal newlength As Double) Implements IEditorSource.AdjustLength
            _song.AdjustLength(newlength)
        End Sub

        Public Property Length As Double Implements IEditorSource.Length
            Get
                Return _song.Length
            End Get
            Set(ByVal value As Double)
                _song.Length = value
            End Set
        End Property

        ''' <summary>
        ''' Passed through to the song, so edits to the note are saved with it.
        ''' </summary>
        Public Property Note As String Implements IEditorSource.Note
            Get
                Return _song.Note
            End Get
            Set(value As String)
                _song.Note = value
            End Set
        End Property

        Public Property Title As String Implements IEditorSource.Title
            Get
                Return _song.Name
            End Get
            Set(value As String)
                _song.Name = value
            End Set
        End Property

        Public ReadOnly Property Status As djslStack Implements IEditorSource.Status
            Get
                Return _song.Status
            End Get
        End Property

        Public Function GetColumnDeviceName(ByVal index As Integer) As String Implements IEditorSource.GetColumnDeviceName
            Return _song.Scenes.DeviceNamebySlot(index)
        End Function

        ''' <summary>
        ''' Same lazy filter-and-sort as the other wrappers: rows are ordered by Elapsed, leave out
        ''' the -3 entry and are cached until CreateNew.
        ''' </summary>
        Public Function GetScenes() As BindingList(Of clsScenesEntry) Implements IEditorSource.GetScenes
            If _trackedList Is Nothing Then
                Dim col = _song.Scenes.ScenesArray
                Dim list As List(Of clsScenesEntry)
                If col IsNot Nothing Then
                    list = (From s In col
                            Where s.Elapsed <> -3
                            Order By s.Elapsed
                            Select s).ToList
                Else
                    list = New List(Of clsScenesEntry)
                End If
                _trackedList = New BindingList(Of clsScenesEntry)(list)
            End If
            Return _trackedList
        End Function

        ''' <summary>
        ''' Deletes by elapsed time in the underlying collection only. _trackedList is left
        ''' unchanged.
        ''' </summary>
        Public Sub RemoveScene(ByVal elapsed As Double) Implements IEditorSource.RemoveScene
            _song.Scenes.Scene_Delete(elapsed)
        End Sub

        ''' <summary>
        ''' Writes the name, then the tracked rows with the -3 entry appended, and commits through
        ''' SongFiles.
        ''' </summary>
        Public Sub Save(ByVal title As String) Implements IEditorSource.Save
            _song.Name = title

            If _trackedList IsNot Nothing Then
                Dim l = _trackedList.ToList()
                If _song.Scenes.ScenesEntries.ContainsKey(-3) Then
                    l.Add(_song.Scenes.ScenesEntries.Item(-3))
                End If
                _song.Scenes.ScenesArray = l.ToArray
            End If

            clsShowSupport.Current.SongFiles.Commit(_song)
        End Sub

        ''' <summary>
        ''' Records the device name for a slot in the -3 entry of the song. This needs that entry to
        ''' exist.
        ''' </summary>
        Public Sub SetColumnDeviceName(ByVal slot As Integer, ByVal deviceName As String) Implements IEditorSource.SetColumnDeviceName
            Dim t As New clsSlotCue() With {.DeviceName = deviceName, .Slot = slot}
            _song.Scenes.ScenesEntries(-3).DeviceCues.Devicecue_Update(t)
        End Sub

        Public Function GetSourceType() As eEditType Implements IEditorSource.GetSourceType
            Return eEditType.Song
        End Function

        ReadOnly Property IsDMX As Boolean Implements IEditorSource.IsDMX
            Get
                Return False
            End Get
        End Property

        ReadOnly Property IsShow As Boolean Implements IEditorSource.IsShow
            Get
                Return False
            End Get
        End Property

        Property HeliosSupport As Boolean Implements IEditorSource.HeliosSupport
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Public Property Universe As Integer Implements IEditorSource.Universe
            Get
                Return 0
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Property OpenDMX As String Implements IEditorSource.OpenDMX
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property

        Public Property ILDADefault As String Implements IEditorSource.ILDADefault
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Exposes a clsDeviceCue through ResultCue, read and written as a property.
    ''' </summary>
    Public Interface IDeviceCueEditor
        Property ResultCue As clsDeviceCue
    End Interface

    ''' <summary>
    ''' Wraps any config type T that derives from clsConfigBase(Of T) and has a parameterless
    ''' constructor, which is what lets CreateNew call New T(). Scene data lives in the config's
    ''' SceneList, which may be Nothing. Most members then fall back to defaults, while GetScenes,
    ''' Save and SetColumnDeviceName create a SceneList when it is missing.
    ''' </summary>
    Public Class ConfigWrapper(Of T As {clsConfigBase(Of T), New})
        Implements IEditorSource

        Private _master As T
        Private _trackedList As BindingList(Of clsScenesEntry)
        ''' <summary>
        ''' Supplied by the caller rather than derived from T, and returned unchanged by
        ''' GetSourceType.
        ''' </summary>
        Private _editType As eEditType

        Public Sub New(ByVal master As T, ByVal editType As eEditType)
            _master = master
            _editType = editType
        End Sub

        ''' <summary>
        ''' Does nothing when the config has no scene list yet.
        ''' </summary>
        Public Sub AddScene(ByVal scene As clsScenesEntry) Implements IEditorSource.AddScene
            If _master.SceneList IsNot Nothing Then
                _master.SceneList.Scenes.Scene_Update(scene)
            End If
        End Sub

        Public Sub ClearColumn(ByVal colIndex As Integer) Implements IEditorSource.ClearColumn
            If _master.SceneList IsNot Nothing Then
                _master.SceneList.Scenes.Slot_Delete(colIndex)
            End If
        End Sub

        ''' <summary>
        ''' The length argument is ignored and no SceneList is created here. One is attached later
        ''' by GetScenes, Save or SetColumnDeviceName.
        ''' </summary>
        Public Sub CreateNew(ByVal title As String, ByVal length As Integer) Implements IEditorSource.CreateNew
            _master = New T() With {.Name = title}
            _trackedList = Nothing
        End Sub

        ''' <summary>
        ''' Always returns an empty string; this wrapper exposes no file path for configs.
        ''' </summary>
        Function File() As String Implements IEditorSource.File
            Return String.Empty
        End Function

        ''' <summary>
        ''' Reads 0 and ignores writes until a SceneList exists.
        ''' </summary>
        Public Property Length As Double Implements IEditorSource.Length
            Get
                If _master.SceneList Is Nothing Then Return 0
                Return _master.SceneList.Length
            End Get
            Set(value As Double)
                If _master.SceneList IsNot Nothing Then _master.SceneList.Length = value
            End Set
        End Property

        Public Property Note As String Implements IEditorSource.Note
            Get
                Return String.Empty
            End Get
            Set(value As String)

            End Set
        End Property

        Public Property Title As String Implements IEditorSource.Title
            Get
                Return _master.Name
            End Get
            Set(value As String)
                _master.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Always returns Nothing for configs, so callers reading Status have to handle Nothing.
        ''' </summary>
        ReadOnly Property Status As djslStack Implements IEditorSource.Status
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string while the config has no scene list.
        ''' </summary>
        Public Function GetColumnDeviceName(ByVal slot As Integer) As String Implements IEditorSource.GetColumnDeviceName
            If _master.SceneList IsNot Nothing Then
                Return _master.SceneList.Scenes.DeviceNamebySlot(slot)
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Has a side effect on first use: a config without a SceneList gets a new one that is
        ''' built with Create(8). After that it uses the same filter and sort by Elapsed as the
        ''' other wrappers and caches the result until CreateNew.
        ''' </summary>
        Public Function GetScenes() As BindingList(Of clsScenesEntry) Implements IEditorSource.GetScenes
            If _trackedList Is Nothing Then
                If _master.SceneList Is Nothing Then
                    _master.SceneList = New clsSceneList
                    _master.SceneList.Create(8)
                End If
                Dim col = _master.SceneList.Scenes.ScenesArray
                Dim list As List(Of clsScenesEntry)
                If col IsNot Nothing Then
                    list = (From s In col
                            Where s.Elapsed <> -3
                            Order By s.Elapsed
                            Select s).ToList
                Else
                    list = New List(Of clsScenesEntry)
                End If
                _trackedList = New BindingList(Of clsScenesEntry)(list)
            End If
            Return _trackedList
        End Function

        Public Function GetSourceType() As eEditType Implements IEditorSource.GetSourceType
            Return _editType
        End Function

        Public Sub RemoveScene(ByVal elapsed As Double) Implements IEditorSource.RemoveScene
            If _master.SceneList IsNot Nothing Then
                _master.SceneList.Scenes.Scene_Delete(elapsed)
            End If
        End Sub

        Public Sub AdjustLength(ByVal newlength As Double) Implements IEditorSource.AdjustLength

        End Sub

        ''' <summary>
        ''' Applies the title to both the config and its scene list, creating the scene list if
        ''' needed, and writes back the tracked rows with the -3 entry. It then commits the config
        ''' through the file collection chosen from its runtime type.
        ''' </summary>
        Public Sub Save(ByVal title As String) Implements IEditorSource.Save
            _master.Name = title
            If _master.SceneList Is Nothing Then _master.SceneList = New clsSceneList() With {.Name = title}
            _master.SceneList.Name = title

            If _trackedList IsNot Nothing Then
                Dim l = _trackedList.ToList()
                If _master.SceneList.Scenes.ScenesEntries.ContainsKey(-3) Then
                    l.Add(_master.SceneList.Scenes.ScenesEntries.Item(-3))
                End If
                _master.SceneList.Scenes.ScenesArray = l.ToArray
            End If

            ' The first matching TypeOf case wins. If the config is none of these four types, Save
            ' updates the object in memory but commits nothing and raises no error.
            Select Case True
                Case TypeOf _master Is clsDMXConfig
                    clsShowSupport.Current.DMXConfigFiles.Commit(_master)
                Case TypeOf _master Is clsShowConfig
                    clsShowSupport.Current.ShowConfigFiles.Commit(_master)
                Case TypeOf _master Is clsAVConfig
                    clsShowSupport.Current.AVConfigFiles.Commit(_master)
                Case TypeOf _master Is clsHeliosConfig
                    clsShowSupport.Current.HeliosConfigFiles.Commit(_master)
            End Select
        End Sub

        ''' <summary>
        ''' Creates a clsSceneList when none exists, then writes the slot cue into the -3 entry, as
        ''' the other wrappers do.
        ''' </summary>
        Public Sub SetColumnDeviceName(ByVal slot As Integer, ByVal deviceName As String) Implements IEditorSource.SetColumnDeviceName
            If _master.SceneList Is Nothing Then
                _master.SceneList = New clsSceneList
            End If
            Dim t As New clsSlotCue() With {.DeviceName = deviceName, .Slot = slot}
            _master.SceneList.Scenes.ScenesEntries(-3).DeviceCues.Devicecue_Update(t)
        End Sub

        ''' <summary>
        ''' Decided by the runtime type of the wrapped config, not by _editType.
        ''' </summary>
        Public ReadOnly Property IsDMX As Boolean Implements IEditorSource.IsDMX
            Get
                Return TypeOf _master Is clsDMXConfig
            End Get
        End Property

        Public ReadOnly Property IsShow As Boolean Implements IEditorSource.IsShow
            Get
                Return TypeOf _master Is clsShowConfig
            End Get
        End Property

        ''' <summary>
        ''' Only a clsShowConfig carries this flag. For any other config, reads return False and
        ''' writes are dropped.
        ''' </summary>
        Public Property HeliosSupport As Boolean Implements IEditorSource.HeliosSupport
            Get
                Dim master = TryCast(_master, clsShowConfig)
                If master Is Nothing Then Return False
                Return master.HeliosSupport
            End Get
            Set(value As Boolean)
                Dim master = TryCast(_master, clsShowConfig)
                If master Is Nothing Then Exit Property
                master.HeliosSupport = value
            End Set
        End Property

        ''' <summary>
        ''' Only a clsDMXConfig carries a universe. Otherwise reads give 0 and writes are dropped.
        ''' </summary>
        Public Property Universe As Integer Implements IEditorSource.Universe
            Get
                Dim master = TryCast(_master, clsDMXConfig)
                If master Is Nothing Then Return 0
                Return master.Universe
            End Get
            Set(value As Integer)
                Dim master = TryCast(_master, clsDMXConfig)
                If master Is Nothing Then Exit Property
                master.Universe = value
            End Set
        End Property

        ''' <summary>
        ''' Passed through to a clsDMXConfig. Any other config reads an empty string and drops
        ''' writes.
        ''' </summary>
        Public Property OpenDMX As String Implements IEditorSource.OpenDMX
            Get
                Dim master = TryCast(_master, clsDMXConfig)
                If master Is Nothing Then Return String.Empty
                Return master.OpenDMX
            End Get
            Set(value As String)
                Dim master = TryCast(_master, clsDMXConfig)
                If master Is Nothing Then Exit Property
                master.OpenDMX = value
            End Set
        End Property

        ''' <summary>
        ''' Maps to SDDeviceName on a clsDMXConfig, despite the different property name. Any other
        ''' config reads an empty string and ignores writes.
        ''' </summary>
        Public Property ILDADefault As String Implements IEditorSource.ILDADefault
            Get
                Dim master = TryCast(_master, clsDMXConfig)
                If master Is Nothing Then Return String.Empty
                Return master.SDDeviceName
            End Get
            Set(value As String)
                Dim master = TryCast(_master, clsDMXConfig)
                If master Is Nothing Then Exit Property
                master.SDDeviceName = value
            End Set
        End Property
    End Class

End Module
