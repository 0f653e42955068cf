''' <summary>
''' Adapts four kinds of show documents (a generic device configuration, a scene list, a single
''' scene and a song) to one editing interface. An editor can then read and change titles, lengths,
''' scene rows and column device names without knowing which kind it holds. Each wrapper takes its
''' typed object from a ShowRepository entry when constructed. When that object has no EntityName
''' yet, the wrapper initializes it from the prompt result. Scene rows live in the object's Scenes
''' collection, except for a reserved entry with Elapsed -3 that carries the slot-to-device cues:
''' GetScenes hides that entry, and Save appends it again before committing the entry through
''' ShowRepository.Current.
''' </summary>
Public Module modWrappers

    ''' <summary>
    ''' This is the common surface the editor works through. Members a document kind cannot support
    ''' are still implemented, as no-ops or fixed values, so callers must not assume that a setter
    ''' or a command took effect.
    ''' </summary>
    Public Interface IEditorSource
        Property BaseObject As ixdevio.lorvitroXMLBase
        Property Length As Double
        Property Note As String
        ReadOnly Property ShowEntry As ixdevio.ShowRepository.ShowEntry
        ReadOnly Property Status As ixdevio.lorvitroMessages
        Property Title As String

        ''' <summary>
        ''' AddScene and RemoveScene act on the underlying Scenes collection directly, while
        ''' GetScenes returns a separately cached list, so the two views can differ until Save
        ''' writes the cached list back.
        ''' </summary>
        Sub AddScene(scene As ixdevio.Scenes.ScenesEntry)
        Sub AdjustLength(newlength As Double)
        Sub ClearColumn(colIndex As Integer)
        Function File() As String
        ''' <summary>
        ''' Slots address the device columns; SetColumnDeviceName stores their names as SlotCue
        ''' objects inside the reserved Elapsed -3 entry.
        ''' </summary>
        Function GetColumnDeviceName(slot As Integer) As String
        Function GetScenes() As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)
        Sub RemoveScene(elapsed As Double)
        ''' <summary>
        ''' The given title overwrites the document's EntityName first, and the Boolean returned is
        ''' the outcome of committing the show entry.
        ''' </summary>
        Function Save(title As String) As Boolean
        Sub SetColumnDeviceName(slot As Integer, deviceName As String)
    End Interface

    Partial Public Class ConfigWrapper(Of T As {New, ixdevio.ConfigBase(Of T)})
        Implements IEditorSource

        ''' <summary>
        ''' Typed configuration taken from the show entry. The scene-related members check its
        ''' SceneList because a configuration can exist without one.
        ''' </summary>
        Private _config As T
        Private _showEntry As ixdevio.ShowRepository.ShowEntry
        ''' <summary>
        ''' Built by the first GetScenes call and reused afterwards. Save writes its contents back,
        ''' so it must be the same instance the editor binds to.
        ''' </summary>
        Private _trackedList As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)

        ''' <summary>
        ''' Initializes a new instance of the ConfigWrapper class for the specified device configuration using the provided wizard 
        ''' result to set up the configuration.
        ''' </summary>
        ''' <remarks>The wrapper initializes the configuration based on the values in the specified 
        ''' PromptResult. This constructor establishes the relationship between the ShowRepository and the 
        ''' configuration.</remarks>
        ''' <param name="showentry">The repository object that contains information used to access show repository</param>
        ''' <param name="result">The result from the wizard or editor; otherwise, an empty PromptResult is used.</param>
        Public Sub New(showentry As ixdevio.ShowRepository.ShowEntry, Optional result As ixdevio.modHelpers.PromptResult = Nothing)
            _showEntry = showentry
            ' GetTypedObject supplies the stored configuration as T; the wrapper keeps this
            ' instance, and Save commits the entry it came from.
            _config = showentry.GetTypedObject(Of T)

            ' An empty EntityName marks a configuration that has never been named, so only then
            ' does it take the prompt title and receive the reserved slots entry.
            If String.IsNullOrEmpty(_config.EntityName) Then
                _config.EntityName = result.Title
                ' The slots entry (-3) that SceneList.Create adds: the device columns read it.
                _config.SceneList.Scenes.Scene_Update(New ixdevio.Scenes.ScenesEntry With {.Elapsed = -3})
            End If


        End Sub

        ''' <summary>
        ''' Gets or sets the value associated with the Length property.
        ''' </summary>
        ''' <remarks>Setting the value updates the Length property only if it has been previously
        ''' initialized.</remarks>
        Public Property Length As Double Implements IEditorSource.Length
            Get
                ' Without a SceneList the length reads as 0, and the setter below discards the
                ' value.
                If _config.SceneList Is Nothing Then
                    Return 0
                End If
                Return _config.SceneList.Length
            End Get
            Set(value As Double)
                If _config.SceneList IsNot Nothing Then
                    _config.SceneList.Length = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Configurations keep no note: the getter returns an empty string and assigned values are
        ''' discarded.
        ''' </summary>
        Public Property Note As String Implements IEditorSource.Note
            Get
                Return String.Empty
            End Get
            Set(value As String)
                ' Not used in this context.
            End Set
        End Property

        Public ReadOnly Property ShowEntry As ixdevio.ShowRepository.ShowEntry Implements IEditorSource.ShowEntry
            Get
                Return _showEntry
            End Get
        End Property


        Public ReadOnly Property Status As ixdevio.lorvitroMessages Implements IEditorSource.Status
            Get
                Return _config.Status
            End Get
        End Property

        ''' <summary>
        ''' The path comes from the show entry, not from the configuration object.
        ''' </summary>
        Public Function File() As String Implements IEditorSource.File
            Return _showEntry.File
        End Function


        ''' <summary>
        ''' Title maps straight onto EntityName, the same field the constructor tests to decide
        ''' whether the configuration is new.
        ''' </summary>
        Public Property Title As String Implements IEditorSource.Title
            Get
                Return _config.EntityName
            End Get
            Set(value As String)
                _config.EntityName = value
            End Set
        End Property

        Public Sub AddScene(scene As ixdevio.Scenes.ScenesEntry) Implements IEditorSource.AddScene
            ' When no SceneList exists the scene is dropped without error; GetScenes or
            ' SetColumnDeviceName create the list, so one of them must run first for a scene to
            ' land.
            If _config.SceneList IsNot Nothing Then
                _config.SceneList.Scenes.Scene_Update(scene)
            End If
        End Sub
        Public Sub AdjustLength(newlength As Double) Implements IEditorSource.AdjustLength
            ' Not applicable for configurations, but included for interface compliance.
        End Sub

        ''' <summary>
        ''' colIndex is passed to Slot_Delete as a slot number; nothing happens when there is no
        ''' SceneList.
        ''' </summary>
        Public Sub ClearColumn(colIndex As Integer) Implements IEditorSource.ClearColumn
            If _config.SceneList IsNot Nothing Then
                _config.SceneList.Scenes.Slot_Delete(colIndex)
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty string instead of failing when the configuration has no SceneList.
        ''' </summary>
        Public Function GetColumnDeviceName(slot As Integer) As String Implements IEditorSource.GetColumnDeviceName
            If _config.SceneList IsNot Nothing Then
                Return _config.SceneList.Scenes.DeviceNamebySlot(slot)
            End If
            Return String.Empty
        End Function

        Public Function GetScenes() As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry) Implements IEditorSource.GetScenes
            ' Only the first call builds the list. Later calls return the cached instance, even if
            ' AddScene or RemoveScene changed the scene collection in between.
            If _trackedList Is Nothing Then

                ' A configuration opened for scene editing without a SceneList gets one here. It
                ' is created with the same arguments as in SetColumnDeviceName, so either entry
                ' point yields the same starting list.
                If _config.SceneList Is Nothing Then
                    _config.SceneList = New ixdevio.SceneList
                    _config.SceneList.Create(CStr(8), 6)
                End If

                ' The reserved -3 entry is filtered out and the rest is ordered by Elapsed; for
                ' entries at 5, -3 and 2 the list holds 2 then 5. The null-conditional call yields
                ' Nothing when ScenesArray is Nothing, and the If below turns that into an empty
                ' list.
                Dim newlist = _config.SceneList.Scenes.ScenesArray?.
                    Where(Function(s) s.Elapsed <> -3).
                    OrderBy(Function(s) s.Elapsed).
                    ToList()

                _trackedList = New ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)(If(newlist, New List(Of ixdevio.Scenes.ScenesEntry)))
            End If
            Return _trackedList
        End Function

        ''' <summary>
        ''' The entry is chosen by its Elapsed value; the cached list from GetScenes is not changed
        ''' here.
        ''' </summary>
        Public Sub RemoveScene(elapsed As Double) Implements IEditorSource.RemoveScene
            If _config.SceneList IsNot Nothing Then
                _config.SceneList.Scenes.Scene_Delete(elapsed)
            End If
        End Sub

        Public Function Save(title As String) As Boolean Implements IEditorSource.Save
            ' The title goes to the configuration here and, a few lines below, to its SceneList,
            ' so both carry the same name.
            _config.EntityName = title
            ' A configuration saved without ever having a SceneList gets a bare one named after
            ' the title, without the Create call used in GetScenes.
            If _config.SceneList Is Nothing Then
                _config.SceneList = New ixdevio.SceneList With {.EntityName = title}
            End If
            _config.SceneList.EntityName = title

            ' ScenesArray is rebuilt only when the editor has fetched the list. It takes the bound
            ' rows in their current order, followed by the reserved -3 entry from ScenesEntries so
            ' the device columns survive; tracked rows 0 and 12.5 become the array 0, 12.5, -3.
            If _trackedList IsNot Nothing Then
                Dim newlist = _trackedList.ToList
                If _config.SceneList.Scenes.ScenesEntries.ContainsKey(-3) Then
                    newlist.Add(_config.SceneList.Scenes.ScenesEntries(-3))
                End If
                _config.SceneList.Scenes.ScenesArray = newlist.ToArray
            End If

            ' CObj lets the type test run against the generic T. DMX configurations also save
            ' their own repository before the show entry is committed.
            If TypeOf CObj(_config) Is ixdevio.DMXConfig Then
                DMXRepository.Save
            End If

            Return ixdevio.ShowRepository.Current.Commit(_showEntry)
        End Function


        Public Sub SetColumnDeviceName(slot As Integer, deviceName As String) Implements IEditorSource.SetColumnDeviceName
            ' Creating the SceneList on demand lets a device name be assigned before any scene
            ' exists. The ScenesEntries(-3) lookup below needs the reserved entry to be present in
            ' that list.
            If _config.SceneList Is Nothing Then
                _config.SceneList = New ixdevio.SceneList
                _config.SceneList.Create(CStr(8), 6)
            End If

            ' For example, slot 2 named Stage Left becomes a SlotCue with Slot 2 and that
            ' DeviceName, which Devicecue_Update applies to the reserved entry's ShowCues.
            Dim newcue As New ixdevio.SlotCue With {
                .DeviceName = deviceName,
                .Slot = slot
            }

            _config.SceneList.Scenes.ScenesEntries(-3).ShowCues.Devicecue_Update(newcue)
        End Sub

        ''' <summary>
        ''' Setting BaseObject casts the value to T and fails for an object of another type. It
        ''' leaves _trackedList as it was, so GetScenes keeps returning rows built from the earlier
        ''' object.
        ''' </summary>
        Property BaseObject As ixdevio.lorvitroXMLBase Implements IEditorSource.BaseObject
            Get
                Return _config
            End Get
            Set(value As ixdevio.lorvitroXMLBase)
                _config = CType(value, T)
            End Set
        End Property


    End Class

    Public Class SceneListWrapper
        Implements IEditorSource


        ''' <summary>
        ''' The scene list itself is the document, so unlike ConfigWrapper there is no optional
        ''' SceneList to check and the scene members call straight into it.
        ''' </summary>
        Private _sceneList As ixdevio.SceneList
        Private _showEntry As ixdevio.ShowRepository.ShowEntry
        Private _trackedList As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)

        ''' <summary>
        ''' Initializes a new instance of the SceneListWrapper class using the specified ShowEntry.
        ''' </summary>
        ''' <remarks>If the specified ShowEntry does not have a defined EntityName, the method 
        ''' initializes the SceneList object using the provided Result parameter.</remarks>
        ''' <param name="showentry">The ShowEntry object used to retrieve or initialize the SceneList. Must not be null.</param>
        ''' <param name="result">The result object used to configure the SceneList if it is newly created. Optional; if not provided, defaults
        ''' are used.</param>
        Public Sub New(ByRef showentry As ixdevio.ShowRepository.ShowEntry, Optional result As ixdevio.modHelpers.PromptResult = Nothing)
            _showEntry = showentry
            _sceneList = showentry.GetTypedObject(Of ixdevio.SceneList)

            ' A list with no EntityName is treated as new and built by Create from the prompt's
            ' title and length.
            If String.IsNullOrEmpty(_sceneList.EntityName) Then
                _sceneList.Create(result.Title, result.Length)
            End If
        End Sub

        ''' <summary>
        ''' Reads and writes the scene list's own length with no guard.
        ''' </summary>
        Public Property Length As Double Implements IEditorSource.Length
            Get
                Return _sceneList.Length
            End Get
            Set(value As Double)
                _sceneList.Length = value
            End Set
        End Property

        Public Property Note As String Implements IEditorSource.Note
            Get
                Return String.Empty
            End Get
            Set(value As String)
                ' Not used in this context.
            End Set
        End Property

        Public ReadOnly Property ShowEntry As ixdevio.ShowRepository.ShowEntry Implements IEditorSource.ShowEntry
            Get
                Return _showEntry
            End Get
        End Property

        Public ReadOnly Property Status As ixdevio.lorvitroMessages Implements IEditorSource.Status
            Get
                Return _sceneList.Status
            End Get
        End Property

        Public Property Title As String Implements IEditorSource.Title
            Get
                Return _sceneList.EntityName
            End Get
            Set(value As String)
                _sceneList.EntityName = value
            End Set
        End Property


        Public Sub AddScene(scene As ixdevio.Scenes.ScenesEntry) Implements IEditorSource.AddScene
            _sceneList.Scenes.Scene_Update(scene)
        End Sub

        Public Sub AdjustLength(newlenghth As Double) Implements IEditorSource.AdjustLength
            'not used
        End Sub

        Public Sub ClearColumn(colIndex As Integer) Implements IEditorSource.ClearColumn
            _sceneList.Scenes.Slot_Delete(colIndex)
        End Sub

        ''' <summary>
        ''' The path is the scene list's XMLFile, not the show entry's File as in ConfigWrapper and
        ''' SongWrapper.
        ''' </summary>
        Public Function File() As String Implements IEditorSource.File
            Return _sceneList.XMLFile
        End Function

        Public Function GetColumnDeviceName(index As Integer) As String Implements IEditorSource.GetColumnDeviceName
            Return _sceneList.Scenes.DeviceNamebySlot(index)
        End Function

        Public Function GetScenes() As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry) Implements IEditorSource.GetScenes
            ' Same caching, filtering and ordering as in ConfigWrapper.GetScenes, but nothing is
            ' created here because the wrapped object is the list itself.
            If _trackedList Is Nothing Then
                Dim newlist = _sceneList.Scenes.ScenesArray?.
                    Where(Function(s) s.Elapsed <> -3).
                    OrderBy(Function(s) s.Elapsed).
                    ToList()

                _trackedList = New ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)(
                    If(newlist, New List(Of ixdevio.Scenes.ScenesEntry)()))
            End If

            Return _trackedList
        End Function

        Public Sub RemoveScene(elapsed As Double) Implements IEditorSource.RemoveScene
            _sceneList.Scenes.Scene_Delete(elapsed)
        End Sub

        Public Function Save(title As String) As Boolean Implements IEditorSource.Save
            _sceneList.EntityName = title
            ' The tracked rows replace ScenesArray with the -3 entry appended last. If GetScenes
            ' was never called, the array is left untouched and only the title changes before the
            ' commit.
            If _trackedList IsNot Nothing Then
                Dim newlist = _trackedList.ToList
                If _sceneList.Scenes.ScenesEntries.ContainsKey(-3) Then
                    newlist.Add(_sceneList.Scenes.ScenesEntries(-3))
                End If
                _sceneList.Scenes.ScenesArray = newlist.ToArray
            End If
            Return ixdevio.ShowRepository.Current.Commit(_showEntry)
        End Function

        Public Sub SetColumnDeviceName(slot As Integer, deviceName As String) Implements IEditorSource.SetColumnDeviceName
            Dim newcue As New ixdevio.SlotCue With {
                .DeviceName = deviceName,
                .Slot = slot
                }
            ' ScenesEntries(-3) is indexed without a ContainsKey check, so this needs the reserved
            ' entry to come from Create or from the loaded file.
            _sceneList.Scenes.ScenesEntries(-3).ShowCues.Devicecue_Update(newcue)
        End Sub

        ''' <summary>
        ''' Replacing the object casts it to SceneList and keeps the cached tracked list.
        ''' </summary>
        Property BaseObject As ixdevio.lorvitroXMLBase Implements IEditorSource.BaseObject
            Get
                Return _sceneList
            End Get
            Set(value As ixdevio.lorvitroXMLBase)
                _sceneList = CType(value, ixdevio.SceneList)
            End Set
        End Property

    End Class

    Public Class SceneWrapper
        Implements IEditorSource

        ''' <summary>
        ''' A single scene has no timeline here: Length is fixed, and AddScene, RemoveScene and
        ''' AdjustLength do nothing.
        ''' </summary>
        Private _scene As ixdevio.Scene
        Private _showentry As ixdevio.ShowRepository.ShowEntry
        Private _trackedList As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)

        Public Sub New(entry As ixdevio.showrepository.showentry, Optional result As ixdevio.modhelpers.promptresult = Nothing)

            _showentry = entry
            _scene = entry.GetTypedObject(Of ixdevio.Scene)

            ' An unnamed scene first takes the prompt title and then runs Create, which takes no
            ' arguments here, unlike the scene list and song versions.
            If String.IsNullOrEmpty(_scene.EntityName) Then
                _scene.EntityName = result.Title
                _scene.Create()
            End If

        End Sub

        Public Property Length As Double Implements IEditorSource.Length
            Get
                ' Always reports 1 and ignores assignments.
                Return 1
            End Get
            Set(value As Double)
                'not used
            End Set
        End Property

        Public Property Note As String Implements IEditorSource.Note
            Get
                Return String.Empty
            End Get
            Set(value As String)
                'not used
            End Set
        End Property

        Public ReadOnly Property ShowEntry As ixdevio.ShowRepository.ShowEntry Implements IEditorSource.ShowEntry
            Get
                Return _showentry
            End Get
        End Property

        Public ReadOnly Property Status As ixdevio.lorvitroMessages Implements IEditorSource.Status
            Get
                Return _scene.Status
            End Get
        End Property

        Public Property Title As String Implements IEditorSource.Title
            Get
                Return _scene.EntityName
            End Get
            Set(value As String)
                _scene.EntityName = value
            End Set
        End Property

        Public Sub AddScene(scene As ixdevio.Scenes.ScenesEntry) Implements IEditorSource.AddScene
            'not used
        End Sub

        Public Sub AdjustLength(newlenghth As Double) Implements IEditorSource.AdjustLength
            'not used
        End Sub

        Public Sub ClearColumn(colIndex As Integer) Implements IEditorSource.ClearColumn
            ' Column clearing and device names still work because a scene carries its own Scenes
            ' collection with slots.
            _scene.Scenes.Slot_Delete(colIndex)
        End Sub

        Public Function File() As String Implements IEditorSource.File
            Return _scene.XMLFile
        End Function

        Public Function GetColumnDeviceName(index As Integer) As String Implements IEditorSource.GetColumnDeviceName
            Return _scene.Scenes.DeviceNamebySlot(index)
        End Function

        Public Function GetScenes() As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry) Implements IEditorSource.GetScenes
            ' Rows are listed and saved as in the other wrappers. Because AddScene and RemoveScene
            ' are no-ops, adding or removing rows reaches the scene only through this bound list.
            If _trackedList Is Nothing Then
                Dim newlist = _scene.Scenes.ScenesArray?.
                    Where(Function(s) s.Elapsed <> -3).
                    OrderBy(Function(s) s.Elapsed).
                    ToList()

                _trackedList = New ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)(
                    If(newlist, New List(Of ixdevio.Scenes.ScenesEntry)()))
            End If

            Return _trackedList
        End Function

        Public Sub RemoveScene(elapsed As Double) Implements IEditorSource.RemoveScene
            'not used
        End Sub

        Public Function Save(title As String) As Boolean Implements IEditorSource.Save
            _scene.EntityName = title
            ' Same write-back as the other wrappers: the bound rows, then the -3 entry, then the
            ' commit.
            If _trackedList IsNot Nothing Then
                Dim newlist = _trackedList.ToList
                If _scene.Scenes.ScenesEntries.ContainsKey(-3) Then
                    newlist.Add(_scene.Scenes.ScenesEntries(-3))
                End If
                _scene.Scenes.ScenesArray = newlist.ToArray
            End If
            Return ixdevio.ShowRepository.Current.Commit(_showentry)
        End Function

        Public Sub SetColumnDeviceName(slot As Integer, deviceName As String) Implements IEditorSource.SetColumnDeviceName
            Dim newcue As New ixdevio.SlotCue With {
                .DeviceName = deviceName,
                .Slot = slot
                }
            ' This needs the reserved -3 entry, created by Create or present in the loaded file.
            _scene.Scenes.ScenesEntries(-3).ShowCues.Devicecue_Update(newcue)
        End Sub

        Property BaseObject As ixdevio.lorvitroXMLBase Implements IEditorSource.BaseObject
            Get
                Return _scene
            End Get
            Set(value As ixdevio.lorvitroXMLBase)
                ' Casts the value to Scene; the cached list is not rebuilt.
                _scene = CType(value, ixdevio.Scene)
            End Set
        End Property
    End Class

    Public Class SongWrapper
        Implements IEditorSource

        Private _showentry As ixdevio.ShowRepository.ShowEntry
        ''' <summary>
        ''' The song is the only kind here that stores a Note and forwards AdjustLength to the
        ''' document.
        ''' </summary>
        Private _song As ixdevio.Song
        Private _trackedList As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)

        Public Sub New(ByRef showentry As ixdevio.showrepository.showentry, Optional result As ixdevio.modHelpers.PromptResult = Nothing)
            _showentry = showentry
            _song = showentry.GetTypedObject(Of ixdevio.Song)

            ' New songs are created from the prompt's title and length, as in SceneListWrapper.
            If String.IsNullOrEmpty(_song.EntityName) Then
                _song.Create(result.Title, result.Length)
            End If
        End Sub

        ''' <summary>
        ''' The Length setter assigns the song's value directly, while AdjustLength hands the new
        ''' length to the song's own AdjustLength; the two are separate paths.
        ''' </summary>
        Public Property Length As Double Implements IEditorSource.Length
            Get
                Return _song.Length
            End Get
            Set(value As Double)
                _song.Length = value
            End Set
        End Property

        Public Property Note As String Implements IEditorSource.Note
            Get
                Return _song.Note
            End Get
            Set(value As String)
                _song.Note = value
            End Set
        End Property

        Public ReadOnly Property ShowEntry As ixdevio.ShowRepository.ShowEntry Implements IEditorSource.ShowEntry
            Get
                Return _showentry
            End Get
        End Property

        Public ReadOnly Property Status As ixdevio.lorvitroMessages Implements IEditorSource.Status
            Get
                Return _song.Status
            End Get
        End Property

        Public Property Title As String Implements IEditorSource.Title
            Get
                Return _song.EntityName
            End Get
            Set(value As String)
                _song.EntityName = value
            End Set
        End Property

        Public Sub AddScene(scene As ixdevio.Scenes.ScenesEntry) Implements IEditorSource.AddScene
            _song.Scenes.Scene_Update(scene)
        End Sub

        Public Sub AdjustLength(newlength As Double) Implements IEditorSource.AdjustLength
            _song.AdjustLength(newlength)
        End Sub

        Public Sub ClearColumn(colIndex As Integer) Implements IEditorSource.ClearColumn

            _song.Scenes.Slot_Delete(colIndex)
        End Sub

        Public Function File() As String Implements IEditorSource.File
            ' Uses the show entry's path, as ConfigWrapper does.
            Return _showentry.File
        End Function

        Public Function GetColumnDeviceName(index As Integer) As String Implements IEditorSource.GetColumnDeviceName
            Return _song.Scenes.DeviceNamebySlot(index)
        End Function

        Public Function GetScenes() As ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry) Implements IEditorSource.GetScenes
            ' Cached on the first call; later AddScene or RemoveScene calls change the song's
            ' Scenes but not this list.
            If _trackedList Is Nothing Then
                Dim newlist = _song.Scenes.ScenesArray?.
                    Where(Function(s) s.Elapsed <> -3).
                    OrderBy(Function(s) s.Elapsed).
                    ToList()

                _trackedList = New ComponentModel.BindingList(Of ixdevio.Scenes.ScenesEntry)(
                    If(newlist, New List(Of ixdevio.Scenes.ScenesEntry)()))
            End If

            Return _trackedList
        End Function

        Public Sub RemoveScene(elapsed As Double) Implements IEditorSource.RemoveScene
            _song.Scenes.Scene_Delete(elapsed)
        End Sub

        Public Function Save(title As String) As Boolean Implements IEditorSource.Save
            _song.EntityName = title
            ' The bound rows plus the trailing -3 entry replace ScenesArray before the entry is
            ' committed.
            If _trackedList IsNot Nothing Then
                Dim newlist = _trackedList.ToList
                If _song.Scenes.ScenesEntries.ContainsKey(-3) Then
                    newlist.Add(_song.Scenes.ScenesEntries(-3))
                End If
                _song.Scenes.ScenesArray = newlist.ToArray
            End If
            Return ixdevio.ShowRepository.Current.Commit(_showentry)
        End Function

        Public Sub SetColumnDeviceName(slot As Integer, deviceName As String) Implements IEditorSource.SetColumnDeviceName
            Dim newcue As New ixdevio.SlotCue With {
                    .DeviceName = deviceName,
                    .Slot = slot
                    }
            ' Indexes the reserved entry directly, so the song must already contain an Elapsed -3
            ' entry.
            _song.Scenes.ScenesEntries(-3).ShowCues.Devicecue_Update(newcue)
        End Sub

        Property BaseObject As ixdevio.lorvitroXMLBase Implements IEditorSource.BaseObject
            Get
                Return _song
            End Get
            Set(value As ixdevio.lorvitroXMLBase)
                ' Casts the value to Song; _trackedList stays tied to the earlier song.
                _song = CType(value, ixdevio.Song)
            End Set
        End Property
    End Class

End Module
