' Keeps an in-memory catalog of a show's support files, one group per entity type, built by
' scanning fixed base directories and then loading each XML-backed entry into its domain object.
' The constructor registers the instance as the shared Current and creates a path resolver and a
' group for every type except InValid and All. It then runs BuildFiles before BuildObjects,
' because loading walks the entries the scan produced. Each group is a case-insensitive dictionary
' of clsShowEntity keyed by display name; lookups fall back to file name or path, and a miss
' returns an empty placeholder rather than Nothing. Commit saves a domain object through its
' group's resolver and diverts sample templates to a new name, while the Get* functions return
' cached objects, load from disk, or prompt the user.
Imports System.Reflection

Public Class clsShowSupport
    Inherits lorvitroBase
    Implements IEnumerable(Of clsShowEntity)

#Region "Internal File Types"
    ''' <summary>
    ''' InValid is the first member and so has value 0, which the constructor matches with Case 0.
    ''' InValid and All get no resolver or group, and All is only a request value that tells
    ''' BuildFiles and BuildObjects to handle every type.
    ''' </summary>
    Public Enum eEntityType
        InValid
        All
        Audio
        AVConfig
        Device
        DMXConfig
        EnttecUniverse
        Helios
        HeliosConfig
        ILDA
        ILDASingle
        ILDAMulti
        OpenDMX
        Scene
        SceneList
        SDCard
        SetList
        DMXCue
        DMXSDCue
        DMXSDConfig
        ShowConfig
        SlideShow
        Song
        StillImage
        SwitchConfig
        WMPVideo
    End Enum

    ''' <summary>
    ''' Maps one entity type to its base directory and XML suffix and combines them with a name.
    ''' Each group holds the resolver for its own type, created once in the constructor. A type with
    ''' no directory yields an empty string, which callers treat as "cannot resolve".
    ''' </summary>
    Friend Class SupportFilePathResolver
        Private ReadOnly _fileType As eEntityType
        Public Sub New(fileType As eEntityType)
            _fileType = fileType
        End Sub
        ''' <summary>
        ''' Several types share a folder: Audio, AVConfig, WMPVideo and StillImage all use the AV
        ''' folder, Helios and HeliosConfig share one, and ILDA shares the single-ILDA folder.
        ''' EnttecUniverse, OpenDMX, InValid and All fall to the empty default, so nothing can be
        ''' resolved or saved for them.
        ''' </summary>
        Public ReadOnly Property BaseDirectory As String
            Get
                Select Case _fileType
                    Case eEntityType.Audio, eEntityType.AVConfig,
                         eEntityType.WMPVideo, eEntityType.StillImage
                        Return clsMusicShow.MUSICSHOWAV
                    Case eEntityType.Device
                        Return clsMusicShow.MUSICSHOWDEVICES
                    Case eEntityType.DMXConfig
                        Return clsMusicShow.MUSICSHOWDMX
                    Case eEntityType.DMXCue
                        Return clsMusicShow.MUSICSHOWDMXCUES
                    Case eEntityType.DMXSDConfig
                        Return clsMusicShow.MUSICSHOWDMXSD
                    Case eEntityType.DMXSDCue
                        Return clsMusicShow.MUSICSHOWDMXSDCUES
                    Case eEntityType.Helios, eEntityType.HeliosConfig
                        Return clsMusicShow.MUSICSHOWHELIOS
                    Case eEntityType.ILDA, eEntityType.ILDASingle
                        Return clsMusicShow.MUSICSHOWILDASINGLE
                    Case eEntityType.ILDAMulti
                        Return clsMusicShow.MUSICSHOWILDAMULTI
                    Case eEntityType.Scene
                        Return clsMusicShow.MUSICSHOWSCENES
                    Case eEntityType.SceneList
                        Return clsMusicShow.MUSICSHOWSCENELISTS
                    Case eEntityType.SDCard
                        Return clsMusicShow.MUSICSHOWDMXSDSDCARD
                    Case eEntityType.SetList
                        Return clsMusicShow.MUSICSHOWSETLISTS
                    Case eEntityType.ShowConfig
                        Return clsMusicShow.MUSICSHOW
                    Case eEntityType.SlideShow
                        Return clsMusicShow.MUSICSHOWSLIDESHOWS
                    Case eEntityType.Song
                        Return clsMusicShow.MUSICSHOWSONGS
                    Case eEntityType.SwitchConfig
                        Return clsMusicShow.MUSICSHOWSWITCH
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Media and hardware types (Audio, StillImage, WMPVideo, the ILDA types, SDCard,
        ''' EnttecUniverse, OpenDMX) get no suffix, so their names are used as given. DMXCue and
        ''' DMXSDCue share the DeviceCue suffix and are told apart only by their base directories.
        ''' Each suffix includes its leading dot so it can be appended straight onto a bare name.
        ''' </summary>
        Public ReadOnly Property XmlSuffix As String
            Get
                Select Case _fileType
                    Case eEntityType.AVConfig
                        Return ".AVConfig.xml"
                    Case eEntityType.Device
                        Return ".Device.xml"
                    Case eEntityType.DMXConfig
                        Return ".DMXConfig.xml"
                    Case eEntityType.HeliosConfig
                        Return ".HeliosConfig.xml"
                    Case eEntityType.Scene
                        Return ".Scene.xml"
                    Case eEntityType.SceneList
                        Return ".SceneList.xml"
                    Case eEntityType.SetList
                        Return ".SetList.xml"
                    Case eEntityType.ShowConfig
                        Return ".ShowConfig.xml"
                    Case eEntityType.SlideShow
                        Return ".SlideShow.xml"
                    Case eEntityType.Song
                        Return ".Song.xml"
                    Case eEntityType.SwitchConfig
                        Return ".SwitchConfig.xml"
                    Case eEntityType.DMXCue, eEntityType.DMXSDCue
                        Return ".DeviceCue.xml"
                    Case eEntityType.DMXSDConfig
                        Return ".DMXSDConfig.xml"
                    Case eEntityType.Helios
                        Return ".Helios.xml"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Builds a save path for a name without touching the disk, so the file need not exist yet.
        ''' For a Song named Opener the result is the songs folder combined with Opener plus
        ''' .Song.xml. Passing Opener.Song.xml gives the same path, because the suffix check ignores
        ''' case and skips the append. An empty name, or a type without a base directory, returns an
        ''' empty string, which Commit reports as a save path it cannot determine.
        ''' </summary>
        Public Function GetCanonicalPath(objectName As String) As String
            If String.IsNullOrEmpty(objectName) Then Return ""
            Dim baseDir = Me.BaseDirectory
            Dim suffix = Me.XmlSuffix ' Get suffix once
            If String.IsNullOrEmpty(baseDir) Then Return ""

            Dim path = System.IO.Path.Combine(baseDir, objectName)
            If Not String.IsNullOrEmpty(suffix) AndAlso Not path.EndsWith(suffix, StringComparison.OrdinalIgnoreCase) Then
                path &= suffix
            End If
            Return path
        End Function
        ''' <summary>
        ''' Resolves a short name or a relative path into a canonical full system path.
        ''' Prepends the correct base directory and appends the correct XML suffix
        ''' if they are missing from the input path.
        ''' </summary>
        ''' <param name="inputPath">The short name (e.g., "MyDevice") or relative path (e.g., "DAT/MyDevice").</param>
        ''' <returns>The canonical full path (e.g., "C:\...\DAT\MyDevice.Device.xml").</returns>
        Public Function ResolvePath(inputPath As String) As String

            ' Empty input returns an empty string before any file check, so callers can test the
            ' result with IsNullOrEmpty alone.
            If String.IsNullOrEmpty(inputPath) Then Return ""
            Dim canonicalPath As String
            Dim baseDir = Me.BaseDirectory
            Dim suffix = Me.XmlSuffix

            ' --- Handle short name ---
            If Not System.IO.Path.IsPathRooted(inputPath) AndAlso Not inputPath.Contains(System.IO.Path.DirectorySeparatorChar) Then
                ' We were given just a name (no root path, no folders). Prepend the base directory.
                canonicalPath = System.IO.Path.Combine(baseDir, inputPath)
            Else
                ' We were given a full or relative path.
                canonicalPath = inputPath
            End If

            ' Now, ensure the canonical path has the correct suffix
            If Not String.IsNullOrEmpty(suffix) AndAlso Not canonicalPath.EndsWith(suffix, StringComparison.OrdinalIgnoreCase) Then
                ' The suffix is appended to full paths as well as to short names, so a rooted
                ' D:\show\Opener becomes D:\show\Opener.Song.xml for the Song type. Only
                ' DirectorySeparatorChar decides whether input is a short name. A relative path
                ' that contains it is kept as given and is checked against the process's current
                ' directory.
                canonicalPath &= suffix
            End If

            ' 1. Try the Canonical Path (base + suffix)
            If System.IO.File.Exists(canonicalPath) Then
                ' A path is returned only after File.Exists confirms it, unlike GetCanonicalPath.
                ' GetLoadedObject can therefore go straight to loading the result.
                Return canonicalPath
            End If

            ' 2. Fallback: Try Input Path without suffix (Handles "..\..\file.Audio" case)
            If Not String.IsNullOrEmpty(suffix) Then
                ' The fallback retries the path with the suffix text removed, which covers files
                ' stored without the XML suffix; that form too is returned only if it exists.
                Dim strippedPath = canonicalPath.Replace(suffix, "") ' Strip suffix from the canonical path
                If System.IO.File.Exists(strippedPath) Then
                    Return strippedPath
                End If
            End If

            ' Failed to resolve
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Wraps one catalog entry: either a file path that LoadObject can turn into a domain object,
    ''' or an object built in memory with no path. Its Key is its Display text, so the display name
    ''' decides where a group stores the entry and which entry a later Add replaces.
    ''' </summary>
    Public Class clsShowEntity
        Inherits lorvitroBase

        ''' <summary>
        ''' Stays empty for file-backed entries unless set, in which case the Display getter derives
        ''' a name from the file.
        ''' </summary>
        Private _display As String = ""
        ''' <summary>
        ''' Friend so that clsShowEntities can attach a freshly loaded or saved object, and reset
        ''' validation, without going through LoadObject.
        ''' </summary>
        Friend _isValidated As Boolean = False
        Friend _loadedObject As Object = Nothing

        Private _FileType As eEntityType
        ''' <summary>
        ''' An empty path marks an in-memory entry; Commit, the device prompt and OnValidate all
        ''' branch on that.
        ''' </summary>
        Private _FullPath As String = String.Empty
        ''' <summary>Creates in in memory (useful for devices now but not in the future)</summary>
        Public Sub New(displayOrName As String, filetype As eEntityType, loadedObject As Object)
            'capture
            _FileType = filetype
            ' Display is set explicitly because there is no file to derive it from, and the entry
            ' counts as validated from creation since there is no file to check.
            Me.Display = displayOrName
            _loadedObject = loadedObject
            _isValidated = True
        End Sub

        ''' <summary>
        ''' Records only the path and type. Nothing is read until LoadObject runs, so LoadedObject
        ''' stays Nothing and Validated stays False until then. Any string is accepted; BuildFiles
        ''' passes non-path text such as "0" for the ENTTEC universe.
        ''' </summary>
        Public Sub New(fullpath As String, filetype As eEntityType)
            'capture
            _FullPath = fullpath
            _FileType = filetype
        End Sub

        ''' <summary>
        ''' Builds a status block headed by the runtime type name and Display, followed by one line
        ''' of file facts. The validation flag is shown only for types that support validation. A
        ''' loaded object's own Status is appended when it is a lorvitroBase, so nested problems
        ''' surface under this entry.
        ''' </summary>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim result As New lorvitroStack
                Dim validstring As String = String.Empty

                result.PushSep($"{Me.GetType.Name} {Me.Display}")
                If Me.SupportsValidation Then
                    validstring = $"IsValidated({Me.Validated})"
                End If

                result.Push($"File({Me.File}) FullPath({Me.FullPath}) Type({Me.FileType}) valid({Me.IsValid}) {validstring}")

                If _loadedObject IsNot Nothing Then
                    Dim b As lorvitroBase = TryCast(_loadedObject, lorvitroBase)
                    If b IsNot Nothing Then
                        result.Push(b.Status)
                    End If
                End If

                Return result
            End Get
        End Property
        ''' <summary>
        ''' Returns Nothing rather than throwing when nothing is loaded or the loaded object is some
        ''' other type, because GetLoadedObject uses TryCast.
        ''' </summary>
        Public ReadOnly Property Device As clsShowControl.clsDevice
            Get
                Return Me.GetLoadedObject(Of clsShowControl.clsDevice)()
            End Get
        End Property
        ''' <summary>
        ''' Resolves in this order: the loaded device's DeviceName for Device entries, then Display
        ''' when there is no file, then the file name up to its first dot. For the cue file
        ''' Mover.Open.DeviceCue.xml this yields Mover, which DMXCueFile and DMXSDCueFile compare
        ''' against the requested device. A file name that starts with a dot gives index 0, which
        ''' fails the ix &gt; 0 test, so the whole file name is returned.
        ''' </summary>
        Public ReadOnly Property DeviceName As String
            Get
                'if its it a device file then return the device name
                If Me.FileType = eEntityType.Device AndAlso Me.Device IsNot Nothing Then
                    Return Me.Device.DeviceName
                End If

                'otherwise if the file is blank use the display property
                If String.IsNullOrEmpty(Me.File) Then
                    Return Me.Display
                End If

                'otherwise return anything before .
                Dim ix As Integer = Me.File.IndexOf("."c)
                If ix > 0 Then
                    Return Me.File.Substring(0, ix)
                End If

                'otherwise return file
                Return Me.File
            End Get
        End Property
        ''' <summary>
        ''' Falls back to the file name up to its first dot when no display was set, so
        ''' Opener.Song.xml gives Opener; a set value always wins. Because Key returns Display,
        ''' changing Display after the entry has been added to a group leaves its dictionary key
        ''' unchanged.
        ''' </summary>
        Public Property Display As String
            Get
                If String.IsNullOrEmpty(_display) AndAlso Not String.IsNullOrEmpty(File) Then
                    'default display to the portion of the file name before the "."
                    Dim ix As Integer = File.IndexOf("."c)
                    Return If(ix > 0, File.Substring(0, ix), File)
                End If
                Return _display
            End Get
            Set(value As String)
                _display = value
            End Set
        End Property
        ''' <summary>
        ''' Returns just the file name from FullPath, or an empty string for in-memory entries, so
        ''' the string comparisons made on it elsewhere do not meet Nothing.
        ''' </summary>
        Public ReadOnly Property File As String
            Get
                If String.IsNullOrEmpty(FullPath) Then Return String.Empty
                Return System.IO.Path.GetFileName(Me.FullPath)
            End Get
        End Property
        Public ReadOnly Property FileType As eEntityType
            Get
                Return _FileType
            End Get
        End Property
        Public ReadOnly Property FullPath As String
            Get
                Return _FullPath
            End Get
        End Property
        ''' <summary>
        ''' The dictionary key used by clsShowEntities.Add. Two entries whose Display values match,
        ''' ignoring case, cannot both be held in one group.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Return Me.Display
            End Get
        End Property
        Public ReadOnly Property LoadedObject As Object
            Get
                Return _loadedObject
            End Get
        End Property

        ''' <summary>
        ''' Media and hardware entries are only catalogued: LoadObject never loads them, and
        ''' OnValidate stops right after marking them validated. Every other type, including
        ''' InValid, counts as supporting validation.
        ''' </summary>
        Public ReadOnly Property SupportsValidation As Boolean
            Get
                Select Case Me.FileType
                    Case eEntityType.Audio,
                        eEntityType.EnttecUniverse,
                            eEntityType.ILDA, eEntityType.ILDASingle, eEntityType.ILDAMulti,
                        eEntityType.OpenDMX,
                        eEntityType.SDCard,
                        eEntityType.StillImage,
                        eEntityType.WMPVideo
                        Return False
                    Case Else
                        Return True
                End Select
            End Get
        End Property
        Public ReadOnly Property Validated As Boolean
            Get
                Return _isValidated
            End Get
        End Property

        ''' <summary>
        ''' Lets an entry be cast to a device with CType. A Nothing entry, and an entry without a
        ''' loaded device, both give Nothing.
        ''' </summary>
        Public Shared Narrowing Operator CType(sf As clsShowEntity) As clsShowControl.clsDevice
            If sf Is Nothing Then Return Nothing
            Return sf.Device
        End Operator

        ''' <summary>
        ''' Gives Nothing instead of an exception when the object is missing or of another type.
        ''' This is why the Get* functions can call it on a prompt placeholder.
        ''' </summary>
        Public Function GetLoadedObject(Of T As Class)() As T
            Return TryCast(_loadedObject, T)
        End Function
        ''' <summary>
        ''' Loads at most once: an existing object, including an in-memory one, ends the call at
        ''' once. A missing or empty path, or a non-validating type, leaves the entry unloaded
        ''' without any message. Each supported type maps to its own class for lorvitroXML, and a
        ''' type with no case here, such as InValid, leaves the object Nothing.
        ''' </summary>
        Public Sub LoadObject()
            'exit if we already are loaded
            If _loadedObject IsNot Nothing Then Exit Sub

            'load only if there is no object loaded, we SUPPORT validation, and file exists (path may be "" file maybe missing)
            If SupportsValidation AndAlso Not String.IsNullOrEmpty(Me.FullPath) AndAlso System.IO.File.Exists(Me.FullPath) Then
                ' A new lorvitroXML for each load keeps its message stack specific to this one
                ' file, and that stack is copied onto the entry below.
                Dim supportfile As New lorvitroXML

                'try to load the xml class data (note: To do strong-typing, we need to put these in a dictionary of objects e.g. Dictionary(of clsDevice))
                Select Case Me.FileType
                    Case eEntityType.AVConfig
                        _loadedObject = supportfile.LoadFromFile(Of clsAVConfig)(Me.FullPath) 'LOAD all data

                    Case eEntityType.Device
                        _loadedObject = supportfile.LoadFromFile(Of clsShowControl.clsDevice)(Me.FullPath) 'LOAD all data

                    Case eEntityType.DMXConfig
                        _loadedObject = supportfile.LoadFromFile(Of clsDMXConfig)(Me.FullPath) 'LOAD all Data

                    Case eEntityType.HeliosConfig
                        _loadedObject = supportfile.LoadFromFile(Of clsHeliosConfig)(Me.FullPath) 'LOAD all data

                    Case eEntityType.Scene
                        _loadedObject = supportfile.LoadFromFile(Of clsScene)(Me.FullPath)

                    Case eEntityType.SceneList
                        _loadedObject = supportfile.LoadFromFile(Of clsSceneList)(Me.FullPath)

                    Case eEntityType.SetList
                        _loadedObject = supportfile.LoadFromFile(Of clsSetList)(Me.FullPath)

                    Case eEntityType.DMXCue
                        _loadedObject = supportfile.LoadFromFile(Of clsDMXCue)(Me.FullPath)
                        ' Cue objects take their device name from the file name prefix, not from
                        ' their XML. DeviceName returns the text before the first dot because
                        ' FileType is not Device, so Mover.Open.DeviceCue.xml sets DeviceName to
                        ' Mover.
                        If _loadedObject IsNot Nothing Then CType(_loadedObject, clsDMXCue).DeviceName = Me.DeviceName

                    Case eEntityType.DMXSDCue
                        _loadedObject = supportfile.LoadFromFile(Of clsDMXSDCue)(Me.FullPath)
                        If _loadedObject IsNot Nothing Then CType(_loadedObject, clsDMXSDCue).DeviceName = Me.DeviceName

                    Case eEntityType.DMXSDConfig
                        _loadedObject = supportfile.LoadFromFile(Of clsShowControl.clsDMXSD.clsDMXSDConfig)(Me.FullPath)

                    Case eEntityType.ShowConfig
                        _loadedObject = supportfile.LoadFromFile(Of clsShowConfig)(Me.FullPath)

                    Case eEntityType.SlideShow
                        _loadedObject = supportfile.LoadFromFile(Of clsSlideShowEngine.clsSlideShow)(Me.FullPath)

                    Case eEntityType.Song
                        _loadedObject = supportfile.LoadFromFile(Of clsSong)(Me.FullPath)

                    Case eEntityType.SwitchConfig
                        _loadedObject = supportfile.LoadFromFile(Of clsSwitchConfig)(Me.FullPath)

                    Case eEntityType.Helios
                        _loadedObject = supportfile.LoadFromFile(Of clsILDA.Helios)(Me.FullPath)

                End Select

                ' Loader messages are kept on this entry's stack at info severity. OnValidate
                ' later forwards that stack when the object is a lorvitroBase.
                If supportfile.Stack.AddCount > 0 Then Me.Push(supportfile.Stack, lorvitroMessage.eSeverity.msInfo)

                'if the object supports xml file then set it to us
                Dim a As lorvitroBase = TryCast(_loadedObject, lorvitroBase)
                ' Recording the source path lets a later Commit write back to the same file.
                ' TryCast gives Nothing when loading failed, so IsLoaded is set to True whenever
                ' this branch runs.
                If a IsNot Nothing Then
                    a.XMLFile = Me.FullPath
                    a.IsLoaded = (_loadedObject IsNot Nothing)
                End If
            End If
        End Sub


        ''' <summary>
        ''' return the status of ALL children off us and their children (if any)
        ''' </summary>
        ''' <param name="validationstack"></param>
        Protected Overrides Sub OnValidate(ByRef validationstack As lorvitroStack)
            'mark as validated even if nothingness
            _isValidated = True

            ' Non-validating types stop here with no messages, already counted as validated.
            If Not SupportsValidation Then Exit Sub

            ' With no object, the two messages tell a file that vanished from disk apart from an
            ' in-memory entry that never had an object. A path that exists but was never loaded,
            ' such as an entry rebuilt by a forced scan, adds nothing.
            If _loadedObject Is Nothing Then
                If Not String.IsNullOrEmpty(Me.FullPath) AndAlso Not System.IO.File.Exists(Me.FullPath) Then
                    validationstack.PushStatus("File Missing", $"File does not exist on disk: '{Me.FullPath}'")
                ElseIf String.IsNullOrEmpty(Me.FullPath) Then
                    validationstack.PushStatus("Object Missing", $"In-memory object '{Me.Display}' is Nothing.")
                End If
            Else
                'if its a valid djslbase then check it otherwise we consider it valid (e.g. Bitmap)
                Dim v As lorvitroBase = TryCast(_loadedObject, lorvitroBase)
                ' Objects that are not a lorvitroBase add nothing, and neither does a valid one
                ' that has no loader messages. An invalid object's own stack is placed under a
                ' separator naming the type and the file.
                If v IsNot Nothing Then
                    'add info
                    If Not v.IsValid Then
                        validationstack.PushSep($"{Me.FileType} File: {Me.File}")
                        validationstack.Push(v.Stack)
                    End If

                    ' Messages pushed to this entry by LoadObject are added whenever the object is
                    ' a lorvitroBase, valid or not.
                    If Me.Stack.AddCount > 0 Then validationstack.Push(Me.Stack)
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Holds every entry of one type in a dictionary whose keys ignore case, together with the
    ''' type's path resolver for saving and on-demand loading. The indexer and ContainsKey accept a
    ''' display name, a file name, a file name without its last extension, or a full path. When a
    ''' second entry arrives under an existing key it replaces the first, so entries are never
    ''' duplicated.
    ''' </summary>
    Public Class clsShowEntities
        Inherits lorvitroBase
        Implements IEnumerable(Of clsShowEntity)

        ''' <summary>
        ''' Keys are entry Display values; OrdinalIgnoreCase makes Opener and opener the same entry.
        ''' </summary>
        Private ReadOnly _dict As New Dictionary(Of String, clsShowEntity)(StringComparer.OrdinalIgnoreCase)
        Public Property FileType As eEntityType

        ''' <summary>
        ''' Concatenates each entry's Status in dictionary order, with no header of its own.
        ''' </summary>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim result As New lorvitroStack

                For Each fs In _dict.Values
                    result.Push(fs.Status)
                Next

                Return result
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _dict.Count
            End Get
        End Property
        ''' <summary>
        ''' Never returns Nothing: blank keys and misses both produce a new, unattached entry with
        ''' an empty path and this group's type. Callers therefore test FullPath or LoadedObject
        ''' rather than Nothing. The placeholder is not added to the group.
        ''' </summary>
        Default Public ReadOnly Property Item(key As String) As clsShowEntity
            Get
                '1. if no item
                If String.IsNullOrWhiteSpace(key) Then Return New clsShowEntity(String.Empty, Me.FileType)

                '2. return the easy way using the key
                If _dict.ContainsKey(key) Then Return _dict(key)

                '3. return a different search methodology by file or full path
                For Each sf In _dict.Values
                    ' The slow path runs only after an exact key miss and returns the first entry,
                    ' in dictionary order, that matches any of four forms. For Opener.Song.xml,
                    ' the key Opener.Song matches through GetFileNameWithoutExtension, which
                    ' strips only the last extension; Commit's lookup after a save depends on
                    ' this.
                    Dim fnwithoutextension As String = System.IO.Path.GetFileNameWithoutExtension(sf.File)
                    If sf.Display.Equals(key, StringComparison.OrdinalIgnoreCase) OrElse
                        sf.File.Equals(key, StringComparison.OrdinalIgnoreCase) OrElse
                        fnwithoutextension.Equals(key, StringComparison.OrdinalIgnoreCase) OrElse
                        sf.FullPath.Equals(key, StringComparison.OrdinalIgnoreCase) Then
                        Return sf
                    End If
                Next

                '4. give it up
                Return New clsShowEntity(String.Empty, Me.FileType)
            End Get
        End Property
        ''' <summary>
        ''' Nothing for groups made by the outer Item fallback; Commit and GetLoadedObject then skip
        ''' path resolution.
        ''' </summary>
        Friend ReadOnly Property PathResolver As SupportFilePathResolver

        ''' <summary>
        ''' Exposes the live dictionary values, so adding to or clearing the group while a caller
        ''' enumerates this view makes that enumeration fail.
        ''' </summary>
        Public ReadOnly Property Values As IEnumerable(Of clsShowEntity)
            Get
                Return _dict.Values
            End Get
        End Property
        ''' <summary>
        ''' Friend so that groups are created by clsShowSupport, which pairs each one with its
        ''' type's resolver; the outer Item fallback passes Nothing instead.
        ''' </summary>
        Friend Sub New(fileType As eEntityType, pathResolver As SupportFilePathResolver)
            Me.FileType = fileType
            _PathResolver = pathResolver
        End Sub
        ''' <summary>
        ''' Ignores Nothing and any entry whose Key is empty, so a placeholder or an in-memory entry
        ''' with no display is never stored. A second entry with the same key replaces the first.
        ''' Because LoadDefaultDevices runs after the scan, a device file named Audio.Device.xml is
        ''' replaced in the group by the built-in Audio device.
        ''' </summary>
        Public Sub Add([file] As clsShowEntity)
            If [file] Is Nothing OrElse String.IsNullOrEmpty([file].Key) Then Exit Sub

            If Not _dict.ContainsKey([file].Key) Then
                _dict.Add([file].Key, [file])
            Else
                ' overwrite the existing entry
                _dict([file].Key) = [file]
            End If
        End Sub
        ''' <summary>
        ''' Drops every entry, in-memory ones included; BuildFiles calls this before rescanning a
        ''' type.
        ''' </summary>
        Public Sub Clear()
            _dict.Clear()
        End Sub

        ''' <summary>
        ''' Saves a domain object as XML and brings the group's entry in line with the saved file.
        ''' The save path is the object's own XMLFile when set, otherwise the canonical path built
        ''' from its name. Names starting with sample, and read-only files, are not overwritten: the
        ''' user must give a new name, which renames the object itself before it is saved. On
        ''' success the object's XMLFile and IsLoaded are updated and the entry holding it is marked
        ''' unvalidated.
        ''' </summary>
        Public Function Commit(Of T As lorvitroBase)(domainObject As T) As Boolean
            If domainObject Is Nothing Then
                Me.Push("Cannot commit a Nothing object.", lorvitroMessage.eSeverity.msError)
                Return False
            End If

            Dim entityName = GetEntityName(domainObject)
            Dim targetPath = domainObject.XMLFile
            ' Only an object without an XMLFile falls back to the resolver, so an object loaded
            ' from a file saves back to that file even if its name has since changed.
            If String.IsNullOrEmpty(targetPath) AndAlso PathResolver IsNot Nothing AndAlso Not String.IsNullOrEmpty(entityName) Then
                targetPath = PathResolver.GetCanonicalPath(entityName)
            End If

            ' --- Save Path Resolution ---
            Dim isSampleName = Not String.IsNullOrEmpty(entityName) AndAlso entityName.StartsWith("sample", StringComparison.OrdinalIgnoreCase)
            ' Both checks lead to the same prompt: a name beginning with sample, matched without
            ' regard to case, or an existing file that has the ReadOnly attribute.
            Dim isSamplePath = IsFileReadOnly(targetPath)

            If isSampleName OrElse isSamplePath Then
                Dim prompt = $"'{entityName}' is a read-only sample template. Please enter a new name to save a custom copy:"
                ' The suggested replacement turns sampleSong into my_Song. A read-only file whose
                ' name is not a sample, such as Opener, is offered Opener_copy.
                Dim suggestedName = If(isSampleName, entityName.Replace("sample", "my_"), entityName & "_copy")
                ' InputBox returns an empty string when the user cancels, and the next test treats
                ' that the same as a blank entry.
                Dim newName = InputBox(prompt, "Save Copy As", suggestedName)

                ' Re-entering the same name would overwrite the template, so it is refused just
                ' like a cancel.
                If String.IsNullOrWhiteSpace(newName) OrElse newName.Equals(entityName, StringComparison.OrdinalIgnoreCase) Then
                    Me.Push("Save cancelled: Sample templates cannot be overwritten directly.", lorvitroMessage.eSeverity.msWarn)
                    Return False
                End If

                ' The object is renamed before saving so the written XML carries the new name. The
                ' property is chosen by the same lookup order as GetEntityName.
                SetEntityName(domainObject, newName.Trim())

                If PathResolver IsNot Nothing Then
                    ' When a resolver is present, the new path always comes from it, even if the
                    ' object had its own XMLFile, so the copy is placed in the type's base folder.
                    targetPath = PathResolver.GetCanonicalPath(newName.Trim())
                End If
            End If

            ' --- Validation and Save ---
            If String.IsNullOrEmpty(targetPath) Then
                ' An empty path here means the object had no XMLFile and either there was no
                ' resolver or no readable name; nothing is written.
                Me.Push($"Cannot determine save path for object '{domainObject.GetType().Name}'.", lorvitroMessage.eSeverity.msError)
                Return False
            End If

            Dim supportfile As New lorvitroXML
            Try
                ' SaveToFile can report problems through ContainsErrors without throwing, and it
                ' can also throw. Either way the object's XMLFile and IsLoaded are left untouched
                ' and False is returned.
                supportfile.SaveToFile(domainObject, targetPath)
                If supportfile.ContainsErrors Then
                    Me.Push(supportfile.Stack, lorvitroMessage.eSeverity.msInfo)
                    Return False
                End If
            Catch ex As Exception
                Me.Push($"Error saving '{targetPath}': {ex.Message}", lorvitroMessage.eSeverity.msError)
                Return False
            End Try

            ' --- Local State Sync ---
            domainObject.XMLFile = targetPath
            ' Setting XMLFile only after a successful write means a later Commit of the same
            ' object reuses this path, including the path of a renamed sample copy.
            domainObject.IsLoaded = True

            ' The key is the file name without its last extension, for example Opener.Song for
            ' ...\Opener.Song.xml. The indexer's fallback matches it against an entry keyed
            ' Opener.
            Dim key = System.IO.Path.GetFileNameWithoutExtension(targetPath)
            Dim existingEntity = Me(key)

            ' cover case where perhaps the existing came back Nothing
            If existingEntity Is Nothing OrElse String.IsNullOrEmpty(existingEntity.FullPath) Then
                ' An entry with no path, including the indexer's placeholder for a miss, is swapped
                ' for a new entry backed by the saved file. Add keys it by Display, the file name up
                ' to its first dot.
                existingEntity = New clsShowEntity(targetPath, Me.FileType)
                Me.Add(existingEntity) 'MUST add the new entry to the dictionary
            End If

            ' Update the wrapper's loaded object and validation status
            existingEntity._loadedObject = domainObject
            ' Clearing Validated makes the next validation pass recheck the saved object. The
            ' entry now holds the same instance that the caller keeps editing.
            existingEntity._isValidated = False

            ' A success message goes on the group's stack, so each successful commit leaves one
            ' line there.
            Me.Push($"Successfully committed '{domainObject.GetType().Name}' to '{targetPath}'", lorvitroMessage.eSeverity.msInfo)
            Return True
        End Function

        ''' <summary>
        ''' Uses the same four fallback forms as the indexer but answers False for blank keys
        ''' instead of returning a placeholder, so it can tell a real hit from the indexer's empty
        ''' entry.
        ''' </summary>
        Public Function ContainsKey(key As String) As Boolean
            If String.IsNullOrWhiteSpace(key) Then Return False

            If _dict.ContainsKey(key) Then Return True

            For Each fs In _dict.Values
                Dim fnwithoutextension As String = System.IO.Path.GetFileNameWithoutExtension(fs.File)
                If fs.Display.Equals(key, StringComparison.OrdinalIgnoreCase) OrElse
                       fs.File.Equals(key, StringComparison.OrdinalIgnoreCase) OrElse
                       fnwithoutextension.Equals(key, StringComparison.OrdinalIgnoreCase) OrElse
                       fs.FullPath.Equals(key, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Reads, via reflection, the first public property found in the order Name, Title,
        ''' DeviceName, so classes without a shared base property can still be named. If a Name
        ''' property exists but returns Nothing, the result is an empty string; the lookup does not
        ''' move on to Title in that case.
        ''' </summary>
        Private Function GetEntityName(domainObject As Object) As String
            If domainObject Is Nothing Then Return String.Empty

            Dim prop = domainObject.GetType().GetProperty("Name")
            If prop Is Nothing Then prop = domainObject.GetType().GetProperty("Title")
            If prop Is Nothing Then prop = domainObject.GetType().GetProperty("DeviceName")

            If prop IsNot Nothing AndAlso prop.CanRead Then
                Dim val = prop.GetValue(domainObject)
                If val IsNot Nothing Then Return val.ToString()
            End If

            Return String.Empty
        End Function
        ''' <summary>
        ''' Enumerates the live dictionary values, in the same order as Values.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of clsShowEntity) Implements IEnumerable(Of clsShowEntity).GetEnumerator
            Return _dict.Values.GetEnumerator
        End Function
        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' Tries three sources in order: an entry already holding an object of type T, then a file
        ''' found by ResolvePath and loaded as T, then, if asked, a user pick among file-backed
        ''' entries. A cached entry holding some other type is passed over, not converted. A disk
        ''' load adds a new entry under the file's display name, replacing any entry with that key,
        ''' and returns the object while the entry is marked unvalidated.
        ''' </summary>
        Public Function GetLoadedObject(Of T As lorvitroBase)(keyOrPath As String, Optional promptIfNotFound As Boolean = False, Optional owner As Form = Nothing) As T
            '1. Attempt to get from cache by key (short name).
            'The indexer (Item(key)) already includes logic to search by key, file name, or path.
            Dim fileEntity = Me(keyOrPath) ' Get-Loaded-Object-Or-Nothing

            ' The indexer never returns Nothing and Add rejects Nothing, so a miss shows up here
            ' as LoadedObject being Nothing.
            If fileEntity IsNot Nothing AndAlso fileEntity.LoadedObject IsNot Nothing AndAlso TypeOf fileEntity.LoadedObject Is T Then
                Return TryCast(fileEntity.LoadedObject, T)
            End If

            '2. If not in memory, attempt to load from disk using short name or full path.
            If PathResolver IsNot Nothing Then
                ' The lookup uses keyOrPath, not the cached entry's path. A Song key Opener
                ' resolves to Opener.Song.xml in the songs folder, and a key that matched an entry
                ' with no object is loaded here from that resolved file.
                Dim resolvedPath As String = PathResolver.ResolvePath(keyOrPath)
                If Not String.IsNullOrEmpty(resolvedPath) AndAlso System.IO.File.Exists(resolvedPath) Then
                    Dim supportfile As New lorvitroXML
                    'Loads the object and returns it
                    Dim obj = supportfile.LoadFromFile(Of T)(resolvedPath)
                    If obj IsNot Nothing Then
                        'Update the cache entry (or create a new one if it wasn't there)
                        Dim newEntity As New clsShowEntity(resolvedPath, Me.FileType)
                        newEntity._loadedObject = obj
                        newEntity._isValidated = False ' Invalidate validation status on reload
                        Me.Add(newEntity)

                        If supportfile.Stack.AddCount > 0 Then Me.Push(supportfile.Stack, lorvitroMessage.eSeverity.msInfo)
                        Return obj
                    Else
                        ' A file that exists but fails to load returns Nothing at once, so the
                        ' prompt in the third step is not offered.
                        Me.Push($"Failed to load '{resolvedPath}' into type '{GetType(T).Name}'.", lorvitroMessage.eSeverity.msError)
                        Return Nothing
                    End If
                End If
            End If

            '3. If still Nothing and prompting is enabled, launch the selection UI.
            If promptIfNotFound Then
                'Prompt using the correct helper function for the entity type
                Dim promptedFile = PromptForSupportFile(Me.Values.Where(Function(s) Not String.IsNullOrEmpty(s.FullPath)).ToList, $"Select {Me.FileType} File", $"Available {Me.FileType} Files:", owner:=owner)

                ' Only an entry whose object is already loaded and of type T is returned. Choosing
                ' an unloaded entry, or cancelling, gives Nothing.
                If promptedFile IsNot Nothing AndAlso promptedFile.LoadedObject IsNot Nothing AndAlso TypeOf promptedFile.LoadedObject Is T Then
                    Return TryCast(promptedFile.LoadedObject, T)
                End If
            End If

            Return Nothing ' Not found, no prompt or prompt cancelled
        End Function
        ''' <summary>
        ''' Missing files and failures to read attributes both count as writable, so a new save path
        ''' never triggers the sample prompt.
        ''' </summary>
        Private Function IsFileReadOnly(filePath As String) As Boolean
            If String.IsNullOrEmpty(filePath) OrElse Not System.IO.File.Exists(filePath) Then Return False
            Try
                Dim attributes = System.IO.File.GetAttributes(filePath)
                Return attributes.HasFlag(System.IO.FileAttributes.ReadOnly)
            Catch
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Only entries of validating types are considered, and an entry is reported only when its
        ''' IsValid is False; the outer Validated test does not change that outcome. Reports are
        ''' grouped under one heading naming this group's type, and nothing is pushed when every
        ''' entry passes.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
            Dim result As New lorvitroStack

            For Each sf In _dict.Values
                If sf.SupportsValidation Then
                    If Not sf.Validated OrElse Not sf.IsValid Then
                        If Not sf.IsValid Then
                            'add the file
                            result.PushSep($"File: {sf.File}")
                            result.Push(sf.Stack)
                        End If
                    End If
                End If
            Next

            If result.AddCount > 0 Then
                validatestack.PushSep($"{Me.FileType.ToString} Files")
                validatestack.Push(result)
            End If
        End Sub
        ''' <summary>
        ''' Never returns Nothing: an empty list, a cancelled or blank choice, and an unmatched
        ''' choice all give an InValid placeholder with no path, so callers check LoadedObject or
        ''' FullPath. Entries are listed by Display, sorted without regard to case. The chosen text
        ''' is mapped back to the first entry with that display in sorted order.
        ''' </summary>
        Friend Function PromptForSupportFile(filteredFiles As List(Of clsShowEntity), caption As String, Optional promptLabel As String = "Select an item:", Optional owner As Form = Nothing) As clsShowEntity
            If filteredFiles Is Nothing OrElse filteredFiles.Count = 0 Then
                Return New clsShowEntity(String.Empty, eEntityType.InValid)
            End If

            Dim orderedFiles As List(Of clsShowEntity) = filteredFiles.OrderBy(Function(f) f.Display, StringComparer.OrdinalIgnoreCase).ToList

            Dim displays As New List(Of String)
            For Each item In orderedFiles
                displays.Add(item.Display)
            Next

            Dim selected = modHelpers.PromptForSelection(displays, caption, promptLabel, owner:=owner)

            If String.IsNullOrEmpty(selected) Then Return New clsShowEntity(String.Empty, eEntityType.InValid)

            For Each item In orderedFiles
                If item.Display.Equals(selected, StringComparison.OrdinalIgnoreCase) Then Return item
            Next
            Return New clsShowEntity(String.Empty, eEntityType.InValid)
        End Function
        ''' <summary>
        ''' Writes through the same property lookup as GetEntityName (Name, then Title, then
        ''' DeviceName), so a later GetEntityName reports the new name. A Nothing object or an empty
        ''' name is ignored.
        ''' </summary>
        Private Sub SetEntityName(domainObject As Object, newName As String)
            If domainObject Is Nothing OrElse String.IsNullOrEmpty(newName) Then Return

            Dim prop = domainObject.GetType().GetProperty("Name")
            If prop Is Nothing Then prop = domainObject.GetType().GetProperty("Title")
            If prop Is Nothing Then prop = domainObject.GetType().GetProperty("DeviceName")


            If prop IsNot Nothing AndAlso prop.CanRead Then
                prop.SetValue(domainObject, newName)
            End If
        End Sub
    End Class
#End Region

#Region "Internal File Definitions"

    ''' <summary>
    ''' One group per type except InValid and All, filled in the constructor; the typed group
    ''' properties index it directly.
    ''' </summary>
    Private ReadOnly _groups As New Dictionary(Of eEntityType, clsShowEntities)
    ''' <summary>
    ''' Filled before the groups so that each group can be handed its own type's resolver.
    ''' </summary>
    Private ReadOnly _pathResolvers As New Dictionary(Of eEntityType, SupportFilePathResolver)
    ''' <summary>
    ''' Shared, so Current points at the most recently constructed instance.
    ''' </summary>
    Private Shared _current As clsShowSupport = Nothing
    ''' <summary>
    ''' This flag and _isObjecting are shared across instances. While any instance is scanning or
    ''' loading, a nested call, or another instance's constructor, skips that work.
    ''' </summary>
    Private Shared _isFiling As Boolean = False
    Private Shared _isObjecting As Boolean = False
    ''' <summary>
    ''' A single Random shared by all instances serves every PickRandom call.
    ''' </summary>
    Private Shared ReadOnly _rnd As New Random()

#Region "Interface Definitions"
    ''' <summary>
    ''' Produces one titled block per group in dictionary order, with "no files found" for an empty
    ''' group, all under a single Support Files separator.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim result As New lorvitroStack
            result.PushSep($"Support Files")
            For Each grp In _groups.Values
                result.Push(Me.FileList_Status(grp.FileType.ToString & " Files", grp))
            Next
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Routes the object to the group for its runtime type through a chain of TypeOf tests, and the
    ''' first match wins. That group supplies the path resolver and receives the updated entry. The
    ''' double CType through Object converts the generic T to each concrete class as a runtime cast.
    ''' An object of any other type is refused with an error message and False, and nothing is
    ''' saved.
    ''' </summary>
    Public Function Commit(Of T As lorvitroBase)(domainObject As T) As Boolean
        If domainObject Is Nothing Then
            Me.Push("Cannot commit a Nothing object.", lorvitroMessage.eSeverity.msError, procname:="Commit")
            Return False
        End If

        ' Dispatch to the correct group based on the object's type
        If TypeOf domainObject Is clsShowControl.clsDevice Then Return DeviceFiles.Commit(CType(CType(domainObject, Object), clsShowControl.clsDevice))
        If TypeOf domainObject Is clsSong Then Return SongFiles.Commit(CType(CType(domainObject, Object), clsSong))
        If TypeOf domainObject Is clsScene Then Return SceneFiles.Commit(CType(CType(domainObject, Object), clsScene))
        If TypeOf domainObject Is clsSceneList Then Return SceneListFiles.Commit(CType(CType(domainObject, Object), clsSceneList))
        If TypeOf domainObject Is clsSetList Then Return SetlistFiles.Commit(CType(CType(domainObject, Object), clsSetList))
        If TypeOf domainObject Is clsAVConfig Then Return AVConfigFiles.Commit(CType(CType(domainObject, Object), clsAVConfig))
        If TypeOf domainObject Is clsDMXConfig Then Return DMXConfigFiles.Commit(CType(CType(domainObject, Object), clsDMXConfig))
        If TypeOf domainObject Is clsHeliosConfig Then Return HeliosConfigFiles.Commit(CType(CType(domainObject, Object), clsHeliosConfig))
        If TypeOf domainObject Is clsShowConfig Then Return ShowConfigFiles.Commit(CType(CType(domainObject, Object), clsShowConfig))
        If TypeOf domainObject Is clsSwitchConfig Then Return SwitchConfigFiles.Commit(CType(CType(domainObject, Object), clsSwitchConfig))
        If TypeOf domainObject Is clsSlideShowEngine.clsSlideShow Then Return SlideShowFiles.Commit(CType(CType(domainObject, Object), clsSlideShowEngine.clsSlideShow))
        If TypeOf domainObject Is clsShowControl.clsDMXSD.clsDMXSDConfig Then Return DMXSDConfigFiles.Commit(CType(CType(domainObject, Object), clsShowControl.clsDMXSD.clsDMXSDConfig))
        If TypeOf domainObject Is clsILDA.Helios Then Return HeliosFiles.Commit(CType(CType(domainObject, Object), clsILDA.Helios))
        If TypeOf domainObject Is clsDMXCue Then Return DMXCueFiles.Commit(CType(CType(domainObject, Object), clsDMXCue))
        If TypeOf domainObject Is clsDMXSDCue Then Return DMXSDCueFiles.Commit(CType(CType(domainObject, Object), clsDMXSDCue))

        Me.Push($"Commit failed: Object type '{domainObject.GetType.Name}' is not registered with a support group.", lorvitroMessage.eSeverity.msError, procname:="Commit")
        Return False
    End Function
    ''' <summary>
    ''' Gives a titled block for one group, with a single "no files found" line when the group is
    ''' Nothing or empty.
    ''' </summary>
    Private Function FileList_Status(title As String, grp As clsShowEntities) As lorvitroStack
        Dim result As New lorvitroStack
        result.PushSep(title)

        If grp Is Nothing OrElse grp.Count = 0 Then
            result.Push($"no files found")
        Else
            For Each sf In grp.Values
                result.Push(sf.Status)
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Copies every group's entries into one list, so the result is a snapshot and groups may
    ''' change while it is enumerated. ILDA files appear twice: once in the ILDA group and once in
    ''' the single or multi group they came from.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of clsShowEntity) Implements IEnumerable(Of clsShowEntity).GetEnumerator
        Dim result As New List(Of clsShowEntity)
        For Each sf In _groups.Values
            result.AddRange(sf.Values)
        Next
        Return result.GetEnumerator
    End Function
    Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' A pattern not starting with * gets one prefixed, so ".ild" becomes "*.ild". A missing
    ''' directory yields an empty list instead of an exception. Subfolders are searched only when
    ''' asked, which the SD card scan does.
    ''' </summary>
    Private Function GetFiles(path As String, pattern As String, Optional includeSubFolders As Boolean = False) As List(Of String)
        If Left(pattern, 1) <> "*" Then
            pattern = "*" & pattern
        End If
        Dim result As New List(Of String)
        If System.IO.Directory.Exists(path) Then
            Dim options As System.IO.SearchOption = If(includeSubFolders, System.IO.SearchOption.AllDirectories, System.IO.SearchOption.TopDirectoryOnly)
            Dim files = System.IO.Directory.GetFiles(path, pattern, options)
            result.AddRange(files)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Normalizes each listed extension to lowercase with a leading dot, so "*.MP3" and "mp3" both
    ''' become ".mp3". It then keeps top-level files whose lowercased last extension is in that
    ''' list; clip.backup.mp3 matches ".mp3". A missing folder or a Nothing extension list gives an
    ''' empty result.
    ''' </summary>
    Private Function GetMediaFiles(path As String, extensions As String()) As List(Of String)
        Dim result As New List(Of String)
        If System.IO.Directory.Exists(path) AndAlso extensions IsNot Nothing Then

            Dim exts As New List(Of String)
            For Each ext In extensions
                Dim e As String = ext.Replace("*", "").Trim.ToLower
                If Not e.StartsWith(".") Then e = "." & e
                exts.Add(e)
            Next

            For Each f In System.IO.Directory.GetFiles(path)
                Dim fext As String = System.IO.Path.GetExtension(f).ToLower
                If exts.Contains(fext) Then result.Add(f)
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Adds six in-memory devices that have no file path, keyed by device name. Each is already
    ''' loaded and validated, so LoadObject skips it, and the file-only device prompt leaves it out.
    ''' Camera carries four channels numbered 1 to 4. Running this again replaces the same six
    ''' entries rather than duplicating them.
    ''' </summary>
    Private Sub LoadDefaultDevices()

        Dim device = New clsShowControl.clsDevice With {.DeviceName = "Slide", .DeviceType = clsShowControl.clsDevice.eDeviceType.slide}
        DeviceFiles.Add(New clsShowEntity(device.DeviceName, eEntityType.Device, device))

        device = New clsShowControl.clsDevice With {.DeviceName = "Audio", .DeviceType = clsShowControl.clsDevice.eDeviceType.audio}
        DeviceFiles.Add(New clsShowEntity(device.DeviceName, eEntityType.Device, device))

        device = New clsShowControl.clsDevice With {.DeviceName = "Still", .DeviceType = clsShowControl.clsDevice.eDeviceType.still}
        DeviceFiles.Add(New clsShowEntity(device.DeviceName, eEntityType.Device, device))

        device = New clsShowControl.clsDevice With {.DeviceName = "WMP", .DeviceType = clsShowControl.clsDevice.eDeviceType.wmp}
        DeviceFiles.Add(New clsShowEntity(device.DeviceName, eEntityType.Device, device))

        device = New clsShowControl.clsDevice With {.DeviceName = "Camera", .DeviceType = clsShowControl.clsDevice.eDeviceType.camera}
        device.Channels.AddChannel(New clsShowControl.clsChannels.clsChannel With {.ChannelNumber = 1, .ChannelFunction = "Camera1"})
        device.Channels.AddChannel(New clsShowControl.clsChannels.clsChannel With {.ChannelNumber = 2, .ChannelFunction = "Camera2"})
        device.Channels.AddChannel(New clsShowControl.clsChannels.clsChannel With {.ChannelNumber = 3, .ChannelFunction = "Camera3"})
        device.Channels.AddChannel(New clsShowControl.clsChannels.clsChannel With {.ChannelNumber = 4, .ChannelFunction = "Camera4"})
        DeviceFiles.Add(New clsShowEntity(device.DeviceName, eEntityType.Device, device))

        device = New clsShowControl.clsDevice With {.DeviceName = "Helios", .DeviceType = clsShowControl.clsDevice.eDeviceType.helios}
        DeviceFiles.Add(New clsShowEntity(device.DeviceName, eEntityType.Device, device))
    End Sub

    ''' <summary>
    ''' Checks the groups in a fixed list that leaves out EnttecUniverse and OpenDMX, pushing the
    ''' stack of each group whose IsValid is False. A type without a group is skipped rather than
    ''' failing. Nothing is added when every listed group passes.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
        Dim result As New lorvitroStack

        'list groups to check
        Dim grps As eEntityType() = {eEntityType.Audio, eEntityType.StillImage, eEntityType.WMPVideo,
                                       eEntityType.ILDA, eEntityType.ILDASingle, eEntityType.ILDAMulti,
                                       eEntityType.Device, eEntityType.SDCard, eEntityType.DMXCue, eEntityType.DMXSDCue, eEntityType.Helios,
                                       eEntityType.AVConfig, eEntityType.DMXConfig, eEntityType.DMXSDConfig, eEntityType.HeliosConfig, eEntityType.SwitchConfig, 'config
                                       eEntityType.Scene, eEntityType.SceneList, eEntityType.Song, eEntityType.SetList, eEntityType.ShowConfig, eEntityType.SlideShow} 'other


        'check each group
        For Each grp In grps
            If _groups.ContainsKey(grp) Then
                If Not _groups(grp).IsValid Then result.Push(_groups(grp).Stack)
            End If
        Next

        'put result on stack if files
        If result.AddCount > 0 Then
            validatestack.PushSep($"Support Files")
            validatestack.Push(result)
        End If
    End Sub

    ''' <summary>
    ''' Will pick a random key from the given group of files, then return that
    ''' supportfile from the list. Great for selecting random images from a slideshow
    ''' </summary>
    ''' <param name="group">group of files</param>
    ''' <param name="prefix">file prefix filter (e.g. "scale" for cuestacks). Pass "" for no filter</param>
    ''' <returns>a random supportfile</returns>
    Public Function PickRandom(group As clsShowEntities, Optional prefix As String = "") As String
        ' With an empty prefix every entry is a candidate. Otherwise the file name must start with
        ' the prefix followed by a dot, so prefix scale matches scale.up.xml but not scaleUp.xml,
        ' and in-memory entries with no file never match. Display names, not paths, are collected
        ' and returned.
        Dim result As New List(Of String)
        For Each sf In group.Values
            If prefix = String.Empty Then
                result.Add(sf.Display)
            Else
                If sf.File.StartsWith(prefix & ".", StringComparison.OrdinalIgnoreCase) Then
                    result.Add(sf.Display)
                End If
            End If
        Next

        Return Me.PickRandom(result)
    End Function

    ''' <summary>
    ''' simply pick a random key from a given list of keys
    ''' </summary>
    ''' <param name="list">list of keys</param>
    ''' <returns>key or "" if keys is empty</returns>
    Private Function PickRandom(list As List(Of String)) As String
        ' Next(Count) returns an index from 0 to Count minus 1, so with three keys any of indexes
        ' 0, 1 and 2 can be chosen. An empty or Nothing list gives an empty string.
        If list Is Nothing OrElse list.Count = 0 Then
            Return String.Empty
        Else
            Return list.Item(_rnd.Next(list.Count))
        End If
    End Function
#End Region

    'get me a reference to the support file object
    Public ReadOnly Property AudioFiles As clsShowEntities
        Get
            ' These group properties index _groups directly. Every type with a property here gets
            ' a group in the constructor before any scan runs, so the lookups find their group
            ' from then on.
            Return _groups.Item(eEntityType.Audio)
        End Get
    End Property
    Public ReadOnly Property AVConfigFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.AVConfig)
        End Get
    End Property
    Public ReadOnly Property DeviceFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.Device)
        End Get
    End Property
    Public ReadOnly Property DMXConfigFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.DMXConfig)
        End Get
    End Property
    Public ReadOnly Property DMXCueFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.DMXCue)
        End Get
    End Property
    Public ReadOnly Property DMXSDConfigFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.DMXSDConfig)
        End Get
    End Property
    Public ReadOnly Property DMXSDCueFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.DMXSDCue)
        End Get
    End Property
    ''' <summary>
    ''' Holds a single fixed entry, universe 0, rebuilt by BuildFiles; no folder is scanned for it.
    ''' </summary>
    Public ReadOnly Property EnttecUniverses As clsShowEntities
        Get
            Return _groups.Item(eEntityType.EnttecUniverse)
        End Get
    End Property
    Public ReadOnly Property HeliosConfigFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.HeliosConfig)
        End Get
    End Property
    Public ReadOnly Property HeliosFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.Helios)
        End Get
    End Property
    Public ReadOnly Property IldaFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.ILDA)
        End Get
    End Property
    Public ReadOnly Property IldaSingleFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.ILDASingle)
        End Get
    End Property
    Public ReadOnly Property IldaMultiFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.ILDAMulti)
        End Get
    End Property
    ''' <summary>
    ''' Holds a single fixed entry rebuilt by BuildFiles; no folder is scanned for it.
    ''' </summary>
    Public ReadOnly Property OpenDMX As clsShowEntities
        Get
            Return _groups.Item(eEntityType.OpenDMX)
        End Get
    End Property
    Public ReadOnly Property SceneFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.Scene)
        End Get
    End Property
    Public ReadOnly Property SceneListFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.SceneList)
        End Get
    End Property
    ''' <summary>
    ''' Its entries come from a recursive scan of the SD card folder for .ild files.
    ''' </summary>
    Public ReadOnly Property SDILDAs As clsShowEntities
        Get
            Return _groups.Item(eEntityType.SDCard)
        End Get
    End Property
    Public ReadOnly Property SetlistFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.SetList)
        End Get
    End Property
    Public ReadOnly Property ShowConfigFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.ShowConfig)
        End Get
    End Property
    Public ReadOnly Property SlideShowFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.SlideShow)
        End Get
    End Property
    Public ReadOnly Property SongFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.Song)
        End Get
    End Property
    Public ReadOnly Property StillFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.StillImage)
        End Get
    End Property
    Public ReadOnly Property SwitchConfigFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.SwitchConfig)
        End Get
    End Property
    Public ReadOnly Property WMPFiles As clsShowEntities
        Get
            Return _groups.Item(eEntityType.WMPVideo)
        End Get
    End Property

    'prompt for a specific file
    Public ReadOnly Property AudioFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            ' Each of these parameterised properties shows a picker, and force rescans that type's
            ' folder first. A rescan replaces the group's entries with unloaded ones, so a pick
            ' made afterwards carries no loaded object until LoadObject or a keyed lookup loads
            ' it.
            If force Then BuildFiles(eEntityType.Audio)
            Return AudioFiles.PromptForSupportFile(AudioFiles.Values.ToList, "Select Audio File", "Available Audio Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property AVConfigFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.AVConfig)
            Return AVConfigFiles.PromptForSupportFile(AVConfigFiles.Values.ToList, "Select AV Config File", "Available AV Config Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property DeviceFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.Device)
            ' Only file-backed devices are offered, because the built-in devices have no path.
            ' With force, the rescan clears the group and so also removes the built-in devices;
            ' they come back only when LoadDefaultDevices runs again, which only BuildObjects
            ' does.
            Return DeviceFiles.PromptForSupportFile(DeviceFiles.Values.Where(Function(sf) Not String.IsNullOrEmpty(sf.FullPath)).ToList, "Select Device File", "Available Device Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property DMXConfigFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.DMXConfig)
            Return DMXConfigFiles.PromptForSupportFile(DMXConfigFiles.Values.ToList, "Select DMX Config File", "Available DMX Config Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property DMXCueFile(devicename As String, Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.DMXCue)

            ' Keeps the entries whose DeviceName, the file name before its first dot, equals the
            ' requested device without regard to case. A Nothing or unmatched device name leaves
            ' the list empty, and the prompt then returns its placeholder without showing
            ' anything.
            Dim pass1 As New List(Of clsShowEntity)
            For Each sf In DMXCueFiles
                If sf.DeviceName.Equals(devicename, StringComparison.OrdinalIgnoreCase) Then pass1.Add(sf)
            Next

            Return DMXCueFiles.PromptForSupportFile(pass1, "Select DMX Cue File", "Available DMX Cue Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property DMXSDConfigFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.DMXSDConfig)
            Return DMXSDConfigFiles.PromptForSupportFile(DMXSDConfigFiles.Values.ToList, "Select DMXSD Config File", "Available DMXSD Config Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property DMXSDCueFile(devicename As String, Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.DMXSDCue)

            ' Applies the same device filter as DMXCueFile, but to the DMX SD cue group.
            Dim pass1 As New List(Of clsShowEntity)
            For Each sf In DMXSDCueFiles
                If sf.DeviceName.Equals(devicename, StringComparison.OrdinalIgnoreCase) Then pass1.Add(sf)
            Next

            Return DMXSDCueFiles.PromptForSupportFile(pass1, "Select DMX SD Cue File", "Available DMX SD Cue Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property ENTTECUniverse(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            ' force rebuilds the single universe-0 entry, and that one entry is all the picker
            ' offers.
            If force Then BuildFiles(eEntityType.EnttecUniverse)
            Return EnttecUniverses.PromptForSupportFile(EnttecUniverses.Values.ToList, "Select ENTTEC universe support", "Available ENTTEC Universes:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property HeliosConfigFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.HeliosConfig)
            Return HeliosConfigFiles.PromptForSupportFile(HeliosConfigFiles.Values.ToList, "Select Helios Config File", "Available Helios Config Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property HeliosFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.Helios)
            Return HeliosFiles.PromptForSupportFile(HeliosFiles.Values.ToList, "Select Helios File", "Available Helios Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property IldaFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.ILDA)
            Return IldaFiles.PromptForSupportFile(IldaFiles.Values.ToList, "Select ILDA File", "Available ILDA Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property IldaSingleFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.ILDASingle)
            Return IldaSingleFiles.PromptForSupportFile(IldaSingleFiles.Values.ToList, "Select Single ILDA File", "Available Single ILDA Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property IldaMultiFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.ILDAMulti)
            Return IldaMultiFiles.PromptForSupportFile(IldaMultiFiles.Values.ToList, "Select Multi ILDA File", "Available Multi ILDA Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property OpenDMXEntry(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.OpenDMX)
            Return OpenDMX.PromptForSupportFile(OpenDMX.Values.ToList, "Select OpenDMX support", "Available OpenDMX:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property SceneFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.Scene)
            Return SceneFiles.PromptForSupportFile(SceneFiles.Values.ToList, "Select Scene File", "Available Scene Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property SceneListFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.SceneList)
            Return SceneListFiles.PromptForSupportFile(SceneListFiles.Values.ToList, "Select SceneList File", "Available SceneList Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property SDILDA(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.SDCard)
            Return SDILDAs.PromptForSupportFile(SDILDAs.Values.ToList, "Select SD Card ILDA File", "Available SD Card ILDA Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property SetlistFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.SetList)
            Return SetlistFiles.PromptForSupportFile(SetlistFiles.Values.ToList, "Select SetList File", "Available SetList Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property ShowConfigFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.ShowConfig)
            Return ShowConfigFiles.PromptForSupportFile(ShowConfigFiles.Values.ToList, "Select Show Config File", "Available Show Config Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property SlideShowFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.SlideShow)
            Return SlideShowFiles.PromptForSupportFile(SlideShowFiles.Values.ToList, "Select SlideShow File", "Available SlideShow Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property SongFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.Song)
            Return SongFiles.PromptForSupportFile(SongFiles.Values.ToList, "Select Song File", "Available Song Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property StillFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.StillImage)
            Return StillFiles.PromptForSupportFile(StillFiles.Values.ToList, "Select Still File", "Available Still Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property SwitchConfigFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.SwitchConfig)
            Return SwitchConfigFiles.PromptForSupportFile(SwitchConfigFiles.Values.ToList, "Select Switch Config File", "Available Switch Config Files:", owner:=owner)
        End Get
    End Property
    Public ReadOnly Property WMPFile(Optional force As Boolean = False, Optional owner As Form = Nothing) As clsShowEntity
        Get
            If force Then BuildFiles(eEntityType.WMPVideo)
            Return WMPFiles.PromptForSupportFile(WMPFiles.Values.ToList, "Select AV File", "Available AV Files:", owner:=owner)
        End Get
    End Property

    'get the loaded object directly from the support file (if available)
    ''' <summary>
    ''' Retrieves the loaded AVConfig object, prompting for selection if necessary.
    ''' </summary>
    Public Function GetAVConfig(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsAVConfig
        ' In each Get* function, an empty keyOrPath shows the picker and returns the chosen
        ' entry's object only if it is already loaded and of the right class. Any other key goes
        ' through the group's three-step lookup with prompting left off, so owner is passed along
        ' but no dialog appears on that path.
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.AVConfigFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsAVConfig)())
        End If
        Return AVConfigFiles.GetLoadedObject(Of clsAVConfig)(keyOrPath, owner:=owner)
    End Function
    ''' <summary>
    ''' Retrieves the Loaded Device object given a filename or nothing to prompt for the file
    ''' </summary>
    ''' <param name="keyOrPath"></param>
    ''' <returns></returns>
    Public Function GetDevice(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsShowControl.clsDevice
        If String.IsNullOrEmpty(keyOrPath) Then
            ' The picker lists only file-backed devices. A built-in device must be asked for by
            ' name, for example GetDevice("Camera"), which finds the cached entry and returns its
            ' device.
            Dim f As clsShowEntity = Me.DeviceFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsShowControl.clsDevice)())
        End If
        Return DeviceFiles.GetLoadedObject(Of clsShowControl.clsDevice)(keyOrPath, owner:=owner)
    End Function
    Public Function GetDMXConfig(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsDMXConfig
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.DMXConfigFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsDMXConfig)())
        End If
        Return DMXConfigFiles.GetLoadedObject(Of clsDMXConfig)(keyOrPath, owner:=owner)
    End Function
    ''' <summary>
    ''' Retrieves the Loaded DMX cue given a devicename or nothing to prompt for the file
    ''' </summary>
    ''' <param name="devicename"></param>
    ''' <returns></returns>
    Public Function GetDMXCue(devicename As String, Optional owner As Form = Nothing) As clsDMXCue
        ' Always prompts, over the cue files for the given device; unlike most Get* functions
        ' there is no direct-key path.
        Dim f As clsShowEntity = Me.DMXCueFile(devicename, owner:=owner)
        Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsDMXCue)())
    End Function
    Public Function GetDMXSDConfig(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsShowControl.clsDMXSD.clsDMXSDConfig
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.DMXSDConfigFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsShowControl.clsDMXSD.clsDMXSDConfig)())
        End If
        Return DMXSDConfigFiles.GetLoadedObject(Of clsShowControl.clsDMXSD.clsDMXSDConfig)(keyOrPath, owner:=owner)
    End Function
    ''' <summary>
    ''' Retrieves the Loaded DMXSD cue given a devicename or nothing to prompt for the file
    ''' </summary>
    ''' <param name="devicename"></param>
    ''' <returns></returns>
    Public Function GetDMXSDCue(devicename As String, Optional owner As Form = Nothing) As clsDMXSDCue
        ' Always prompts, over the DMX SD cue files whose name prefix matches the given device.
        Dim f As clsShowEntity = Me.DMXSDCueFile(devicename, owner:=owner)
        Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsDMXSDCue)())
    End Function
    Public Function GetHelios(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsILDA.Helios
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.HeliosFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsILDA.Helios)())
        End If
        Return HeliosFiles.GetLoadedObject(Of clsILDA.Helios)(keyOrPath, owner:=owner)
    End Function
    Public Function GetHeliosConfig(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsHeliosConfig
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.HeliosConfigFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsHeliosConfig)())
        End If
        Return HeliosConfigFiles.GetLoadedObject(Of clsHeliosConfig)(keyOrPath, owner:=owner)
    End Function
    Public Function GetScene(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsScene
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.SceneFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsScene)())
        End If
        Return SceneFiles.GetLoadedObject(Of clsScene)(keyOrPath, owner:=owner)
    End Function
    Public Function GetSceneList(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsSceneList
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.SceneListFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsSceneList)())
        End If
        Return SceneListFiles.GetLoadedObject(Of clsSceneList)(keyOrPath, owner:=owner)
    End Function
    Public Function GetSetList(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsSetList
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.SetlistFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsSetList)())
        End If
        Return SetlistFiles.GetLoadedObject(Of clsSetList)(keyOrPath, owner:=owner)
    End Function
    Public Function GetShowConfig(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsShowConfig
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.ShowConfigFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsShowConfig)())
        End If
        Return ShowConfigFiles.GetLoadedObject(Of clsShowConfig)(keyOrPath, owner:=owner)
    End Function
    Public Function GetSlideShow(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsSlideShowEngine.clsSlideShow
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.SlideShowFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsSlideShowEngine.clsSlideShow)())
        End If
        Return SlideShowFiles.GetLoadedObject(Of clsSlideShowEngine.clsSlideShow)(keyOrPath, owner:=owner)
    End Function
    Public Function GetSong(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsSong
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.SongFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsSong)())
        End If
        Return SongFiles.GetLoadedObject(Of clsSong)(keyOrPath, owner:=owner)
    End Function
    Public Function GetSwitchConfig(Optional keyOrPath As String = "", Optional owner As Form = Nothing) As clsSwitchConfig
        If String.IsNullOrEmpty(keyOrPath) Then
            Dim f As clsShowEntity = Me.SwitchConfigFile(owner:=owner)
            Return If(f Is Nothing, Nothing, f.GetLoadedObject(Of clsSwitchConfig)())
        End If
        Return SwitchConfigFiles.GetLoadedObject(Of clsSwitchConfig)(keyOrPath, owner:=owner)
    End Function

#End Region

    ''' <summary>
    ''' This shared property allows easy access to the unique instance of the class from anywhere in your code
    ''' </summary>
    Public Shared ReadOnly Property Current As clsShowSupport
        Get
            ' Returns whichever instance was constructed last, or Nothing before any construction.
            Return clsShowSupport._current
        End Get
    End Property
    ''' <summary>
    ''' A type with no group, which after construction means InValid or All, gets a new empty group
    ''' with no resolver. That group is not stored, so adding to it does not change this catalog.
    ''' </summary>
    Public ReadOnly Property Item(fileType As eEntityType) As clsShowEntities
        Get
            If _groups.ContainsKey(fileType) Then Return _groups(fileType)

            Return New clsShowEntities(fileType, Nothing)
        End Get
    End Property

    Public Sub New()
        ' Registered first so that code reached during the builds below can already use Current.
        _current = Me

        'setup each of the path resolvers
        For Each ft As eEntityType In System.Enum.GetValues(GetType(eEntityType))
            ' Skip the meta types
            Select Case ft
                ' Case 0 matches InValid, the first enum member; together with All these are
                ' request values, not file types.
                Case 0, eEntityType.All
                    Continue For
            End Select

            _pathResolvers(ft) = New SupportFilePathResolver(ft)
        Next

        For Each ft As eEntityType In System.Enum.GetValues(GetType(eEntityType))
            ' Skip the meta types
            Select Case ft
                Case 0, eEntityType.All
                    Continue For
            End Select

            ' A second loop is used because every group needs its resolver from the first loop.
            _groups(ft) = New clsShowEntities(ft, _pathResolvers(ft))
        Next

        ' Files are scanned before objects are loaded because BuildObjects walks the entries
        ' BuildFiles creates. It also adds the built-in devices after the device scan, which would
        ' otherwise clear them. The shared flags skip either step if another instance is
        ' mid-build.
        If Not _isFiling Then Me.BuildFiles(eEntityType.All)
        If Not _isObjecting Then Me.BuildObjects(eEntityType.All)
        Me.FlushStack() 'flush for console display if any
    End Sub

    ''' <summary>
    ''' Rebuilds the entries of one type, or all of them, from disk. Each section clears its group
    ''' and adds one unloaded entry per matching file, so objects already loaded and in-memory
    ''' entries in that group are dropped. The shared flag makes a nested call return at once, and
    ''' the Finally block resets it even when a directory read throws; the exception itself still
    ''' propagates.
    ''' </summary>
    Private Sub BuildFiles(supportfiletype As eEntityType)
        If _isFiling Then Exit Sub

        Try
            _isFiling = True
            Dim isAll As Boolean = (supportfiletype = eEntityType.All)

            'media files
            If isAll OrElse supportfiletype = eEntityType.Audio Then
                AudioFiles.Clear()
                ' Media folders are read with the extension lists of the matching cue classes, top
                ' level only.
                For Each f In GetMediaFiles(AudioFiles.PathResolver.BaseDirectory, clsAudioCue.Extensions)
                    AudioFiles.Add(New clsShowEntity(f, eEntityType.Audio))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.StillImage Then
                StillFiles.Clear()
                For Each f In GetMediaFiles(StillFiles.PathResolver.BaseDirectory, clsStillCue.Extensions)
                    StillFiles.Add(New clsShowEntity(f, eEntityType.StillImage))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.WMPVideo Then
                WMPFiles.Clear()
                For Each f In GetMediaFiles(WMPFiles.PathResolver.BaseDirectory, clsWMPCue.Extensions)
                    WMPFiles.Add(New clsShowEntity(f, eEntityType.WMPVideo))
                Next
            End If

            'ilda files
            Dim doSingle As Boolean = isAll OrElse supportfiletype = eEntityType.ILDASingle OrElse supportfiletype = eEntityType.ILDA
            ' A request for ILDA rescans both the single and multi folders, because the ILDA group
            ' is a merge of the two.
            Dim doMulti As Boolean = isAll OrElse supportfiletype = eEntityType.ILDAMulti OrElse supportfiletype = eEntityType.ILDA

            If doSingle Then
                IldaSingleFiles.Clear()
                For Each f In GetFiles(IldaSingleFiles.PathResolver.BaseDirectory, "*.ild")
                    IldaSingleFiles.Add(New clsShowEntity(f, eEntityType.ILDASingle))
                Next
            End If

            If doMulti Then
                IldaMultiFiles.Clear()
                For Each f In GetFiles(IldaMultiFiles.PathResolver.BaseDirectory, "*.ild")
                    IldaMultiFiles.Add(New clsShowEntity(f, eEntityType.ILDAMulti))
                Next
            End If

            ' The ILDA group is rebuilt from the single and multi groups as new entries with the
            ' same path and display, and a multi entry replaces a single entry with the same
            ' display name. Rescanning ILDASingle alone also rebuilds this merge, using the multi
            ' group as it currently stands.
            If doSingle OrElse doMulti OrElse supportfiletype = eEntityType.ILDA Then
                IldaFiles.Clear()
                For Each sf In IldaSingleFiles.Values
                    IldaFiles.Add(New clsShowEntity(sf.FullPath, eEntityType.ILDA) With {.Display = sf.Display})
                Next
                For Each sf In IldaMultiFiles.Values
                    IldaFiles.Add(New clsShowEntity(sf.FullPath, eEntityType.ILDA) With {.Display = sf.Display})
                Next
            End If

            'devices
            If isAll OrElse supportfiletype = eEntityType.Device Then
                DeviceFiles.Clear()
                ' Only files ending in .Device.xml are taken, so each device entry's Display is
                ' its file name before the first dot.
                Dim deviceFilePaths As List(Of String) = GetFiles(DeviceFiles.PathResolver.BaseDirectory, "*.Device.xml")
                For Each f In deviceFilePaths
                    DeviceFiles.Add(New clsShowEntity(f, eEntityType.Device))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.EnttecUniverse Then
                EnttecUniverses.Clear()
                ' Holds one fixed entry whose path field is the text 0 rather than a file. It is
                ' never loaded, because its type does not support validation.
                EnttecUniverses.Add(New clsShowEntity("0", eEntityType.EnttecUniverse) With {.Display = "0"})
            End If

            If isAll OrElse supportfiletype = eEntityType.OpenDMX Then
                OpenDMX.Clear()
                ' Likewise holds one fixed entry, with path text Enttec and display enttec; the
                ' display is its key.
                OpenDMX.Add(New clsShowEntity("Enttec", eEntityType.OpenDMX) With {.Display = "enttec"})
            End If

            If isAll OrElse supportfiletype = eEntityType.Helios Then
                HeliosFiles.Clear()
                For Each f In GetFiles(HeliosFiles.PathResolver.BaseDirectory, "*.Helios.xml")
                    HeliosFiles.Add(New clsShowEntity(f, eEntityType.Helios))
                Next
            End If

            'config files
            If isAll OrElse supportfiletype = eEntityType.AVConfig Then
                AVConfigFiles.Clear()
                For Each f In GetFiles(AVConfigFiles.PathResolver.BaseDirectory, "*.AVConfig.xml")
                    AVConfigFiles.Add(New clsShowEntity(f, eEntityType.AVConfig))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.DMXConfig Then
                DMXConfigFiles.Clear()
                For Each f In GetFiles(DMXConfigFiles.PathResolver.BaseDirectory, "*.DMXConfig.xml")
                    DMXConfigFiles.Add(New clsShowEntity(f, eEntityType.DMXConfig))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.DMXCue Then
                DMXCueFiles.Clear()
                For Each f In GetFiles(DMXCueFiles.PathResolver.BaseDirectory, "*.DeviceCue.xml")
                    ' Display is the first two dot-separated parts of the file name:
                    ' Mover.Open.DeviceCue.xml gives Mover.Open, so several cues for one device
                    ' get distinct keys. Split here is the Visual Basic runtime function.
                    Dim parts As String() = Split(System.IO.Path.GetFileName(f), ".")
                    Dim deviceName As String = parts(0)
                    Dim cueName As String = If(parts.Length > 1, parts(1), deviceName)
                    DMXCueFiles.Add(New clsShowEntity(f, eEntityType.DMXCue) With {.Display = deviceName & "." & cueName})
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.DMXSDConfig Then
                DMXSDConfigFiles.Clear()
                For Each f In GetFiles(DMXSDConfigFiles.PathResolver.BaseDirectory, "*.DMXSDConfig.xml")
                    DMXSDConfigFiles.Add(New clsShowEntity(f, eEntityType.DMXSDConfig))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.DMXSDCue Then
                DMXSDCueFiles.Clear()
                ' DMX SD cues follow the same naming rule and suffix as DMX cues, read from their
                ' own folder.
                For Each f In GetFiles(DMXSDCueFiles.PathResolver.BaseDirectory, "*.DeviceCue.xml")
                    Dim parts As String() = Split(System.IO.Path.GetFileName(f), ".")
                    Dim deviceName As String = parts(0)
                    Dim cueName As String = If(parts.Length > 1, parts(1), deviceName)
                    DMXSDCueFiles.Add(New clsShowEntity(f, eEntityType.DMXSDCue) With {.Display = deviceName & "." & cueName})
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.HeliosConfig Then
                HeliosConfigFiles.Clear()
                For Each f In GetFiles(HeliosConfigFiles.PathResolver.BaseDirectory, "*.HeliosConfig.xml")
                    HeliosConfigFiles.Add(New clsShowEntity(f, eEntityType.HeliosConfig))
                Next
            End If

            'show files
            If isAll OrElse supportfiletype = eEntityType.Scene Then
                SceneFiles.Clear()
                For Each f In GetFiles(SceneFiles.PathResolver.BaseDirectory, "*.Scene.xml")
                    SceneFiles.Add(New clsShowEntity(f, eEntityType.Scene))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.SceneList Then
                SceneListFiles.Clear()
                For Each f In GetFiles(SceneListFiles.PathResolver.BaseDirectory, "*.SceneList.xml")
                    SceneListFiles.Add(New clsShowEntity(f, eEntityType.SceneList))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.SDCard Then
                SDILDAs.Clear()
                ' This is the only recursive scan; GetFiles turns the pattern .ild into *.ild.
                ' Files in different subfolders that share a name before the first dot share a
                ' key, and the one found later replaces the earlier.
                For Each f In GetFiles(SDILDAs.PathResolver.BaseDirectory, ".ild", True)
                    SDILDAs.Add(New clsShowEntity(f, eEntityType.SDCard))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.SetList Then
                SetlistFiles.Clear()
                For Each f In GetFiles(SetlistFiles.PathResolver.BaseDirectory, "*.SetList.xml")
                    SetlistFiles.Add(New clsShowEntity(f, eEntityType.SetList))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.ShowConfig Then
                ShowConfigFiles.Clear()
                For Each f In GetFiles(ShowConfigFiles.PathResolver.BaseDirectory, "*.ShowConfig.xml")
                    ShowConfigFiles.Add(New clsShowEntity(f, eEntityType.ShowConfig))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.SlideShow Then
                SlideShowFiles.Clear()
                For Each f In GetFiles(SlideShowFiles.PathResolver.BaseDirectory, "*.SlideShow.xml")
                    SlideShowFiles.Add(New clsShowEntity(f, eEntityType.SlideShow))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.Song Then
                SongFiles.Clear()
                For Each f In GetFiles(SongFiles.PathResolver.BaseDirectory, "*.Song.xml")
                    SongFiles.Add(New clsShowEntity(f, eEntityType.Song))
                Next
            End If

            If isAll OrElse supportfiletype = eEntityType.SwitchConfig Then
                SwitchConfigFiles.Clear()
                For Each f In GetFiles(SwitchConfigFiles.PathResolver.BaseDirectory, "*.SwitchConfig.xml")
                    SwitchConfigFiles.Add(New clsShowEntity(f, eEntityType.SwitchConfig))
                Next
            End If
        Finally
            _isFiling = False
        End Try
    End Sub

    ''' <summary>
    ''' Loads the domain objects for the entries of one type, or every type, by calling LoadObject
    ''' on each; entries already holding an object are left as they are. Requests for Device or All
    ''' add the built-in devices first. A request for Device alone adds only the built-ins and loads
    ''' no device files, because Device is then not put in the type list. The shared flag blocks
    ''' nested runs and is reset in the Finally block.
    ''' </summary>
    Private Sub BuildObjects(supportfiletype As eEntityType)
        If _isObjecting Then Exit Sub

        Dim types As List(Of eEntityType)
        Try
            _isObjecting = True
            Dim isAll As Boolean = (supportfiletype = eEntityType.All)
            types = New List(Of eEntityType)

            'built-in devices
            If isAll OrElse supportfiletype = eEntityType.Device Then
                LoadDefaultDevices()
            End If

            If isAll Then
                ' The All list leaves out EnttecUniverse and OpenDMX, whose entries would not load
                ' anyway. Media and ILDA types are listed, but LoadObject returns without loading
                ' them.
                types.AddRange({eEntityType.Audio, eEntityType.StillImage, eEntityType.WMPVideo,
                                eEntityType.ILDA, eEntityType.ILDASingle, eEntityType.ILDAMulti,
                                eEntityType.Device, eEntityType.SDCard, eEntityType.DMXCue, eEntityType.DMXSDCue, eEntityType.Helios,
                                eEntityType.AVConfig, eEntityType.DMXConfig, eEntityType.DMXSDConfig, eEntityType.HeliosConfig, eEntityType.SwitchConfig,
                                eEntityType.Scene, eEntityType.SceneList, eEntityType.Song, eEntityType.SetList, eEntityType.ShowConfig, eEntityType.SlideShow})
            ElseIf supportfiletype <> eEntityType.Device Then
                types.Add(supportfiletype)
            End If

            'load the objects of each group
            For Each ft In types.Distinct
                ' The ContainsKey check covers a requested type with no group, such as InValid,
                ' which would otherwise make _groups(ft) throw.
                If _groups.ContainsKey(ft) Then
                    For Each sf In _groups(ft).Values
                        ' LoadObject records load problems on each entry's own stack, so a file
                        ' that fails to load only stops the loop if the loader throws.
                        sf.LoadObject()
                    Next
                End If
            Next
        Finally
            _isObjecting = False
        End Try
    End Sub

End Class
