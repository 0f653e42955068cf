' Keeps an in-memory index of the show's files on disk, one ShowEntries group per eEntryType, each
' filled by scanning that type's folder for its suffixes and wrapping every match in a ShowEntry
' that holds a fresh object from CreateInstance, or none. An entry's object is read from its XML
' file only when LoadedObject is read while the object's XMLState is still NotProcessed, and
' Validate moves EntryState through XML, shallow and deep stages, keeping each failing stage's
' messages. The typed Exists, Get, New and Prompt members all funnel into ExistsEntry, GetEntry
' and PromptEntry, which match names without regard to case and treat a dotted cue name as device
' plus item. Commit, Synchronize and the copy, move and delete methods change disk and then
' reindex the affected groups. The constructor stores the newest instance in the shared Current,
' which Clone, Synchronize and Validate read instead of Me, and the Device group also holds
' built-in virtual devices that have no file.
Imports ixdevio.WinEnviron.Ports
Public Class ShowRepository
    Inherits lorvitroBase

    ''' <summary>
    ''' Raised by Raise_Msgs with its validation stack after every progress line, and by Synchronize
    ''' and Validate with an entry's ValidationInfo when that entry fails.
    ''' </summary>
    Public Event Messages(msgs As lorvitroMessages)

    ''' <summary>
    ''' Carries one type's folder and search suffixes from GetEntryInfo; SaveInfo then fills
    ''' SaveName, Backup and UpdateGroup for Commit to use. An empty Path means the type has no
    ''' folder, so BuildType scans nothing and CopyFileToGroup and MoveEntryToGroup refuse it.
    ''' </summary>
    Public Class EntryInfo
        Public Backup As String = String.Empty
        Public Path As String = String.Empty
        Public SaveName As String = String.Empty
        ''' <summary>
        ''' Each suffix becomes the search pattern "*" plus suffix in BuildType and is stripped from
        ''' file names to form entity names; Commit takes the first one when it re-indexes a file
        ''' left behind by a rename.
        ''' </summary>
        Public Suffixes As New List(Of String)
        ''' <summary>
        ''' Set to True by SaveInfo only when the computed SaveName differs from the entry's current
        ''' FullPath; Commit then fixes up the entry's old key.
        ''' </summary>
        Public UpdateGroup As Boolean = False
    End Class

    ''' <summary>
    ''' BuildGroups makes one group for every value, in this declaration order, which is also the
    ''' order of Status lines and CSV rows. InValid gets no folder from GetEntryInfo, so its group
    ''' stays empty, and Synchronize and Validate skip it.
    ''' </summary>
    Public Enum eEntryType
        InValid = 0
        Audio
        AVConfig
        Device
        DMXConfig
        DMXCue
        DMXSDConfig
        DMXSDCue
        DMXSDPRG
        Helios
        HeliosConfig
        ILDASingle
        ILDAMulti
        Scene
        SceneList
        SetList
        ShowConfig
        SlideShow
        Song
        StillImage
        SwitchConfig
        WMPVideo
        DMXSDPending
        DMXSDValidated
        Backup
        DMXSDCard
    End Enum

    ''' <summary>
    ''' A keyed set of entries for one type. The key is an entry's full path, or its entity name
    ''' when the entry is a virtual device, and lookups by name scan all values instead of using the
    ''' key.
    ''' </summary>
    Public Class ShowEntries
        Inherits lorvitroBase
        Implements IEnumerable(Of ShowEntry)

#Region "Membervariables"

        ''' <summary>
        ''' Keys compare ignoring case, so two paths that differ only in case count as one key, and
        ''' without force the first entry added under it stays.
        ''' </summary>
        Private ReadOnly _dict As New Dictionary(Of String, ShowEntry)(StringComparer.OrdinalIgnoreCase)
        Private _FileType As eEntryType

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Friend, so groups are created only inside the assembly, by the repository's build,
        ''' refresh and device-filter code.
        ''' </summary>
        Friend Sub New(filetype As eEntryType)
            _FileType = filetype
        End Sub

#End Region

#Region "Properties"

        ReadOnly Property FileType As eEntryType
            Get
                Return _FileType
            End Get
        End Property

        ''' <summary>
        ''' Matches EntityName, not the dictionary key, by a linear scan that returns the first hit
        ''' in the dictionary's enumeration order. For example, cue files "Spot1.Intro.ShowCue.xml"
        ''' and "Spot2.Intro.ShowCue.xml" both have the entity name "Intro", so callers narrow to
        ''' one device with GetGroup(type, device) before using this.
        ''' </summary>
        Default ReadOnly Property showentry(entityname As String) As ShowEntry
            Get
                ' A null, empty or blank name returns Nothing before any scan.
                If String.IsNullOrWhiteSpace(entityname) Then
                    Return Nothing
                End If

                For Each kvp In _dict
                    If kvp.Value.EntityName.Equals(entityname, StringComparison.OrdinalIgnoreCase) Then
                        Return kvp.Value
                    End If
                Next

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Shadows, not Overrides: a caller holding this object as lorvitroBase gets the base
        ''' Status, not this aggregate.
        ''' </summary>
        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get

                ' The group's own status comes first; each entry's Status, with its fields and any
                ' failed stage, is chained after it in dictionary order.
                Dim msgs As lorvitroMessages = StatusMessages("Status")

                For Each entry In _dict.Values
                    msgs.Chain(entry.Status, "Status")
                Next

                Return msgs

            End Get
        End Property

        ''' <summary>
        ''' Returns the dictionary's live value collection, not a copy; enumerating it while
        ''' AddEntry or Remove changes the group throws InvalidOperationException, which is why
        ''' Synchronize walks a ToList copy.
        ''' </summary>
        Public ReadOnly Property Values As IEnumerable(Of ShowEntry)
            Get
                Return _dict.Values
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Without force an entry whose key is already present is dropped silently, so the first
        ''' one indexed wins; with force it replaces the existing one. For example the built-in
        ''' "Audio" device is keyed "Audio", while a device read from a file is keyed by its path,
        ''' so both can sit in the Device group together.
        ''' </summary>
        Public Sub AddEntry(entry As ShowEntry, Optional force As Boolean = False)

            If entry Is Nothing Then Exit Sub

            ' IsVirtual reads the entry's object through GetTypedObject, so for a Device entry
            ' whose object is still unprocessed this loads its XML file before the key is chosen.
            Dim key As String = If(entry.IsVirtual, entry.EntityName, entry.FullPath)

            If force Then
                _dict(key) = entry
            Else
                If Not _dict.ContainsKey(key) Then
                    _dict.Add(key, entry)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Takes the dictionary key (a path, or a virtual device's name), not an entity name; an
        ''' absent key is ignored. Commit uses this to drop an old path key.
        ''' </summary>
        Friend Sub Remove(key As String)
            If _dict.ContainsKey(key) Then _dict.Remove(key)
        End Sub

        ''' <summary>
        ''' Enumerates the same live value collection as Values, with the same rule against changing
        ''' the group meanwhile.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ShowEntry) Implements IEnumerable(Of ShowEntry).GetEnumerator

            Return _dict.Values.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' With no entries it returns Nothing, and with exactly one it returns that entry, without
        ''' showing any prompt in either case. Otherwise the names are sorted ignoring case, the
        ''' user picks one through modHelpers.PromptForSelection, and the pick is mapped back to an
        ''' entry by name; a blank pick returns Nothing.
        ''' </summary>
        Public Function PromptForEntry(caption As String, promptLabel As String, Optional owner As Form = Nothing) As ShowEntry

            Dim entryList As New List(Of ShowEntry)

            For Each entry In _dict.Values
                entryList.Add(entry)
            Next

            If entryList.Count = 1 Then
                Return entryList.Item(0)
            ElseIf entryList.Count = 0 Then
                Return Nothing
            End If

            ' List.Sort is not stable, so entries that share a name may come out in either order.
            entryList.Sort(
                              Function(x, y) _
                              String.Compare(x.EntityName, y.EntityName, StringComparison.OrdinalIgnoreCase))

            Dim names As New List(Of String)
            For Each entry In entryList
                names.Add(entry.EntityName)
            Next

            Dim selectedName As String = modHelpers.PromptForSelection(names, caption, promptLabel, owner, "")
            If String.IsNullOrWhiteSpace(selectedName) Then Return Nothing

            ' When two entries share a name only the first in the sorted list can be returned, and
            ' which of them that is follows the unstable sort.
            For Each entry In entryList
                If entry.EntityName.Equals(selectedName, StringComparison.OrdinalIgnoreCase) Then
                    Return entry
                End If
            Next

            Return Nothing
        End Function

#End Region

    End Class

    ''' <summary>
    ''' One indexed file or built-in device: it holds the path, the names taken from the file name
    ''' or the object, the lazily loaded object, and the EntryState that Validate advances, with one
    ''' message stack per validation stage.
    ''' </summary>
    Public Class ShowEntry
        Inherits lorvitroBase
        ''' <summary>
        ''' AssignInitialState sets NotChecked or NotApplicable; Validate moves NotChecked to
        ''' XMLSuccess, then XMLComplete, ShallowSuccess and DeepSuccess, stopping at the first
        ''' Failed state. No code in this class assigns XMLIncomplete, StructureSuccess or
        ''' StructureFailed; they are only read. Synchronize and the repository's Validate detect
        ''' failure by the state's name containing "Failed", so any new failure state needs that
        ''' word in its name.
        ''' </summary>
        Public Enum eEntryState
            NotApplicable
            NotChecked
            XMLFailed
            XMLSuccess
            XMLIncomplete
            XMLComplete
            ShallowFailed
            ShallowSuccess
            DeepFailed
            DeepSuccess
            StructureFailed
            StructureSuccess
            InvalidRequest
        End Enum

#Region "Membervariables"

        ''' <summary>
        ''' Validate clears the XML and Shallow stacks before those checks and stores into the Deep
        ''' stack without clearing it; Status and ValidationInfo pick the stack that matches the
        ''' current EntryState.
        ''' </summary>
        Public ReadOnly DeepValidationStack As New lorvitroMessages("Deep")
        Public ReadOnly ShallowValidationStack As New lorvitroMessages("Shallow")
        Public ReadOnly StructureValidationStack As New lorvitroMessages("Structure")
        Public ReadOnly XmlValidationStack As New lorvitroMessages("XML")

        ''' <summary>
        ''' Taken from the file name's first dotted part for cue types, copied from the entity name
        ''' for Device files, and read from the object's DeviceName property for entries built from
        ''' an object alone; virtual devices report their entity name instead.
        ''' </summary>
        Private _deviceName As String
        Private _entityName As String
        ''' <summary>
        ''' Starts as the empty object CreateInstance built, or as the object a caller passed in;
        ''' LoadedObject fills it from disk on first use.
        ''' </summary>
        Private _loadedObject As lorvitroXMLBase = Nothing

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Builds an entry with no path around an existing object, as the New* methods,
        ''' LoadDefaultDevices and Clone of a virtual device do. Both names are read from the object
        ''' by reflection, so a Device created with EntityName "Slide" gets the entity name "Slide".
        ''' FullPath stays Nothing until SaveInfo sets it.
        ''' </summary>
        Public Sub New(filetype As eEntryType, obj As lorvitroXMLBase)

            _EntryType = filetype
            _loadedObject = obj
            _entityName = LoadedEntityName
            _deviceName = LoadedDeviceName
            ' With no path, a built-in device type makes the entry virtual and NotApplicable; any
            ' other object makes it NotChecked.
            AssignInitialState()
        End Sub

        ''' <summary>
        ''' Builds an entry for a file found on disk. The suffix is removed from the file name
        ''' ignoring case: "Finale.song.xml" with ".Song.xml" gives "Finale". A name that does not
        ''' end in the suffix is kept whole, as with the Backup type's ".*", which no real file name
        ''' ends with.
        ''' </summary>
        Public Sub New(fullpath As String, filetype As eEntryType, obj As lorvitroXMLBase, suffix As String)

            _FullPath = fullpath
            _EntryType = filetype
            _loadedObject = obj

            Dim onlyname As String = IO.Path.GetFileName(fullpath)

            Dim ename As String = If(onlyname.EndsWith(suffix, StringComparison.OrdinalIgnoreCase),
                                        onlyname.Substring(0, onlyname.Length - suffix.Length),
                                        onlyname
                                    )

            _entityName = ename

            If filetype = eEntryType.DMXCue OrElse filetype = eEntryType.DMXSDCue Then
                ' Cue files are named "device.item"; for example "Spot1.Intro" gives device
                ' "Spot1" and entity "Intro". A name without a dot makes the whole name the device
                ' name and leaves it as the entity name too, and parts after the second are
                ' ignored, so "A.B.C" gives device "A" and entity "B".
                Dim parts = ename.Split("."c)

                If parts.Length >= 1 Then
                    _deviceName = parts(0)
                End If
                If parts.Length >= 2 Then
                    _entityName = parts(1)
                End If
            End If

            ' A Device file's device name is simply its own entity name, so filtering by device
            ' finds it.
            If filetype = eEntryType.Device Then
                _deviceName = _entityName
            End If

            ' FullPath is already set here, so for a Device entry the IsVirtual check inside reads
            ' LoadedObject, and the XML file is loaded during construction; entries of other types
            ' stay unloaded.
            AssignInitialState()

        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' The nine column names must stay in the same order as the fields CSVRow writes.
        ''' </summary>
        Public Shared ReadOnly Property CSVHeader As String
            Get
                Return "EntityName,FileType,FullPath,File,SupportsLoad,IsVirtual,DeviceName,EntryState,ValidationInfo"
            End Get
        End Property

        ''' <summary>
        ''' A virtual device reports its own entity name, so GetGroup(Device, "Audio") finds the
        ''' built-in "Audio" device; other entries report the stored device name.
        ''' </summary>
        Public ReadOnly Property DeviceName() As String
            Get
                If IsVirtual() Then
                    Return _entityName
                Else
                    Return _deviceName
                End If
            End Get
        End Property

        Public ReadOnly Property EntityName As String
            Get
                Return _entityName
            End Get
        End Property

        ''' <summary>
        ''' Public and settable; Clone copies it, and setting it back to NotChecked makes the next
        ''' Validate call run the XML stage again.
        ''' </summary>
        Public Property EntryState As eEntryState = eEntryState.NotApplicable

        ''' <summary>
        ''' Set once by the constructors through its backing field and never changed afterwards.
        ''' </summary>
        Public ReadOnly Property EntryType As eEntryType

        ''' <summary>
        ''' Just the file name part of FullPath, or empty for an entry without a path;
        ''' MoveEntryToGroup uses it as the target file name.
        ''' </summary>
        Public ReadOnly Property File As String
            Get
                If String.IsNullOrEmpty(FullPath) Then
                    Return String.Empty
                End If

                Return IO.Path.GetFileName(FullPath)

            End Get
        End Property

        ''' <summary>
        ''' Serves as the entry's dictionary key when it is not virtual. SaveInfo rewrites it
        ''' through the backing field, after which the entry stays under its old key until Commit
        ''' re-adds it.
        ''' </summary>
        Public ReadOnly Property FullPath As String

        ''' <summary>
        ''' Reads a public instance property named DeviceName from the object's runtime type by
        ''' reflection. It yields empty when there is no object, no such property, the property
        ''' cannot be read, or its value is Nothing. It uses the field directly, so it never
        ''' triggers a load.
        ''' </summary>
        ReadOnly Property LoadedDeviceName As String
            Get
                If _loadedObject Is Nothing Then Return String.Empty

                Dim prop = _loadedObject.GetType().GetProperty("DeviceName")
                If prop IsNot Nothing AndAlso prop.CanRead Then
                    Dim val = prop.GetValue(_loadedObject)
                    Return If(val IsNot Nothing, val.ToString(), String.Empty)
                End If

                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Tries the properties EntityName, Name and Title in that order and uses the first one
        ''' that exists. If that property cannot be read the result is empty, and the remaining
        ''' names are not tried.
        ''' </summary>
        ReadOnly Property LoadedEntityName As String
            Get
                If _loadedObject Is Nothing Then Return String.Empty

                Dim prop = _loadedObject.GetType().GetProperty("EntityName")
                If prop Is Nothing Then prop = _loadedObject.GetType().GetProperty("Name")
                If prop Is Nothing Then prop = _loadedObject.GetType().GetProperty("Title")

                If prop IsNot Nothing AndAlso prop.CanRead Then
                    Dim val = prop.GetValue(_loadedObject)
                    Return If(val IsNot Nothing, val.ToString(), String.Empty)
                End If

                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Loads only while the object's XMLState is NotProcessed; once a load has run, whatever
        ''' its outcome, it is not retried. For an entry without a path, or whose file is missing,
        ''' InternalLoad does nothing, the state stays NotProcessed, and the check repeats on every
        ''' read.
        ''' </summary>
        ReadOnly Property LoadedObject As lorvitroXMLBase
            Get
                If _loadedObject IsNot Nothing AndAlso _loadedObject.XMLState = lorvitroXMLBase.eXmlState.NotProcessed Then
                    InternalLoad()
                End If
                Return _loadedObject
            End Get
        End Property

        ''' <summary>
        ''' Lists the entry's fields, then the base status, then the messages of the stage that
        ''' failed, if any.
        ''' </summary>
        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get

                Dim msgs As lorvitroMessages = StatusMessages(Me.GetType.Name)
                msgs.StoreSep($"{Me.GetType.Name} {EntryType.ToString} {EntityName}", "Status")
                msgs.StoreTitled("EntityName", EntityName, "Status")
                msgs.StoreTitled("FileType", EntryType.ToString, "Status")
                msgs.StoreTitled("FullPath", FullPath, "Status")
                msgs.StoreTitled("IsVirtual", IsVirtual.ToString, "Status")
                msgs.StoreTitled("EntryState", EntryState.ToString, "Status")
                If Not String.IsNullOrEmpty(DeviceName) Then msgs.StoreTitled("DeviceName", DeviceName, "Status")
                If _loadedObject IsNot Nothing Then
                    ' Added only when the object's own EntityName differs from the entry's; for
                    ' example, a file "Old.Song.xml" whose object is named "New" shows "Object
                    ' entityname" as "New" until SaveInfo re-reads the name.
                    Dim p = _loadedObject.GetType().GetProperty("EntityName")
                    If p IsNot Nothing AndAlso p.CanRead Then
                        Dim v = p.GetValue(_loadedObject)
                        If v IsNot Nothing AndAlso v <> EntityName Then
                            msgs.StoreTitled("Object entityname", v.ToString, "Status")
                        End If
                    End If
                End If

                msgs.Chain(MyBase.Status, "Status")
                ' Only Failed states add a stack here; XMLIncomplete has its messages in
                ' ValidationInfo but not in Status.
                If EntryState = eEntryState.XMLFailed Then
                    msgs.StoreSep2("XML Validation Failed", "Status")
                    msgs.Chain(XmlValidationStack, "Status")
                ElseIf EntryState = eEntryState.ShallowFailed Then
                    msgs.StoreSep2("Shallow Validation Failed", "Status")
                    msgs.Chain(ShallowValidationStack, "Status")
                ElseIf EntryState = eEntryState.DeepFailed Then
                    msgs.StoreSep2("Deep Validation Failed", "Status")
                    msgs.Chain(DeepValidationStack, "Status")
                ElseIf EntryState = eEntryState.StructureFailed Then
                    msgs.StoreSep2("Structure Validation Failed", "Status")
                    msgs.Chain(StructureValidationStack, "Status")
                End If

                Return msgs

            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' A virtual device gets NotApplicable. An entry with an object gets NotChecked, so
        ''' Validate will work on it. An entry without one gets NotApplicable and Validate refuses
        ''' it; that covers Audio, StillImage, WMPVideo, the ILDA types, DMXSDPRG, DMXSDPending,
        ''' DMXSDValidated, DMXSDCard and Backup, for which CreateInstance returns Nothing.
        ''' </summary>
        Private Sub AssignInitialState()

            If IsVirtual() Then
                EntryState = eEntryState.NotApplicable
                Return
            End If

            If _loadedObject IsNot Nothing Then
                Dim x = TryCast(_loadedObject, lorvitroXMLBase)
                If x IsNot Nothing Then
                    EntryState = eEntryState.NotChecked
                    Return
                Else
                    EntryState = eEntryState.NotApplicable
                End If
            Else
                EntryState = eEntryState.NotApplicable
            End If

        End Sub

        ''' <summary>
        ''' Builds a detached copy that is not added to any group. A file entry gets a fresh object
        ''' read again from disk, so unsaved edits in the original object are not carried over. A
        ''' virtual device gets its name, type and channels copied, and any other case gets an empty
        ''' object. Needs ShowRepository.Current; without it the copy has no object.
        ''' </summary>
        Public Function Clone() As ShowEntry

            Dim inst As lorvitroXMLBase = Nothing
            If ShowRepository.Current IsNot Nothing Then
                inst = ShowRepository.Current.CreateInstance(Me.EntryType)
            End If

            If Not IsVirtual() AndAlso Not String.IsNullOrEmpty(FullPath) AndAlso IO.File.Exists(FullPath) Then
                If inst IsNot Nothing Then
                    inst.LoadFromXmlFile(FullPath)
                End If
            ElseIf IsVirtual() AndAlso TypeOf _loadedObject Is Device Then
                Dim d = DirectCast(_loadedObject, Device)
                Dim dc = TryCast(inst, Device)
                If dc IsNot Nothing AndAlso d IsNot Nothing Then
                    dc.EntityName = d.EntityName
                    dc.DeviceType = d.DeviceType
                    ' New channel objects are made from each channel's number and function, so the
                    ' copy's channel list shares no channel objects with the original's.
                    For Each ch In d.Channels
                        dc.Channels.AddChannel(New Device.clsChannels.clsChannel With {
                    .ChannelNumber = ch.ChannelNumber,
                    .ChannelFunction = ch.ChannelFunction
                })
                    Next
                End If
            End If

            ' The constructors derive names again from the new object or from the path with no
            ' suffix stripped; both names are overwritten just after.
            Dim item As ShowEntry
            If IsVirtual() Then
                item = New ShowEntry(Me.EntryType, inst)
            Else
                item = New ShowEntry(Me.FullPath, Me.EntryType, inst, "")
            End If

            ' Private fields of another instance of the same class are reachable here, which lets
            ' the copy keep the original's names. EntryState is copied as well, so the copy
            ' reports the original's validation result for an object that has not itself been
            ' checked.
            item._entityName = Me._entityName
            item._deviceName = Me._deviceName
            item.EntryState = Me.EntryState

            Return item

        End Function

        ''' <summary>
        ''' Quotes every field except SupportsLoad, IsVirtual and EntryState; only EntityName and
        ''' the validation text have embedded quotes doubled. SupportsLoad is True when the entry
        ''' has an object. Reading IsVirtual and DeviceName may load a Device entry's file.
        ''' </summary>
        Public Function CSVRow() As String
            Return $"""{EntityName.Replace("""", """""")}"",""{EntryType.ToString}"",""{FullPath}"",""{File}"",{Not _loadedObject Is Nothing},{IsVirtual()},""{DeviceName}"",{EntryState.ToString},""{CSVValidation()}"","
        End Function

        ''' <summary>
        ''' Joins the text of each message in the stack for the current state with line feeds and
        ''' doubles its quotes; it is empty when the stack reports an AddCount of zero.
        ''' </summary>
        Private Function CSVValidation() As String

            Dim valinfo As lorvitroMessages = ValidationInfo()
            If valinfo Is Nothing OrElse valinfo.AddCount = 0 Then
                Return ""
            End If

            Dim sb As New Text.StringBuilder
            For Each m In valinfo
                sb.Append(m.Content.Text & vbLf)
            Next

            Return sb.ToString.Replace("""", """""")
        End Function

        ''' <summary>
        ''' Goes through LoadedObject, so the file may be loaded first; it returns Nothing when the
        ''' object is missing or of another type.
        ''' </summary>
        Public Function GetTypedObject(Of T As lorvitroXMLBase)() As T
            Return TryCast(LoadedObject, T)
        End Function

        ''' <summary>
        ''' Does nothing when there is no path or the file is missing, leaving XMLState as it was;
        ''' otherwise the object reads itself from the file.
        ''' </summary>
        Private Sub InternalLoad()

            If String.IsNullOrEmpty(FullPath) Then Exit Sub

            If IO.File.Exists(FullPath) Then
                _loadedObject.LoadFromXmlFile(FullPath)
            End If

        End Sub

        ''' <summary>
        ''' Requires an object and a non-virtual entry; the validation state is not checked here, so
        ''' Synchronize validates before it commits.
        ''' </summary>
        Public Function IsValidForCommit() As Boolean


            If _loadedObject Is Nothing Then Return False
            If IsVirtual() Then Return False

            Return True

        End Function

        ''' <summary>
        ''' True only for Device objects whose type is audio, camera, helios, still, slide or wmp,
        ''' the six types of the built-in devices. A Device file of one of those types is virtual
        ''' too, so it is keyed by name and Commit refuses it. GetTypedObject may load the file
        ''' first.
        ''' </summary>
        Public Function IsVirtual() As Boolean

            Dim dev As Device
            If TypeOf _loadedObject Is Device Then
                dev = GetTypedObject(Of Device)()
                If dev.DeviceType = Device.eDeviceType.audio OrElse
                    dev.DeviceType = Device.eDeviceType.camera OrElse
                    dev.DeviceType = Device.eDeviceType.helios OrElse
                    dev.DeviceType = Device.eDeviceType.still OrElse
                    dev.DeviceType = Device.eDeviceType.slide OrElse
                    dev.DeviceType = Device.eDeviceType.wmp Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Works out where Commit will write and back up. For a Song named "Intro" the save name is
        ''' "Intro.Song.xml" in the type's folder and the backup is "Intro." plus a yyyyMMddHHmmss
        ''' stamp plus ".Song.xml" in the Backups folder. FullPath is changed here, before Commit
        ''' has written anything.
        ''' </summary>
        Public Sub SaveInfo(ByRef entryinfo As EntryInfo)
            Dim suffix As String = SaveSuffix()
            Dim serial As String = Format(Now(), "yyyyMMddHHmmss")

            ' The name comes from the object again, so renaming the object renames the file on its
            ' next commit; an object with none of the three name properties gives an empty name.
            _entityName = LoadedEntityName

            ' Cue files keep the "device.item" form that the path constructor splits, for example
            ' "Spot1.Intro.ShowCue.xml".
            If Me.EntryType = eEntryType.DMXCue OrElse Me.EntryType = eEntryType.DMXSDCue Then
                Dim cue As ShowCue

                ' Precondition: the object is a ShowCue. Otherwise the cast yields Nothing and
                ' reading DeviceName throws. The device name is re-read from the cue, so a cue
                ' given another device is saved under that device; a cue naming none keeps the
                ' indexed device name.
                cue = Me.GetTypedObject(Of ShowCue)
                If Not String.IsNullOrEmpty(cue.DeviceName) Then
                    _deviceName = cue.DeviceName
                End If

                entryinfo.SaveName = IO.Path.Combine(entryinfo.Path, $"{_deviceName}.{EntityName}{suffix}")
                entryinfo.Backup = IO.Path.Combine(MUSICSHOWSUPPORTBACKUPS, $"{_deviceName}.{EntityName}.{serial}{suffix}")
            Else
                entryinfo.SaveName = IO.Path.Combine(entryinfo.Path, $"{EntityName}{suffix}")
                entryinfo.Backup = IO.Path.Combine(MUSICSHOWSUPPORTBACKUPS, $"{EntityName}.{serial}{suffix}")
            End If

            ' An entry built from an object alone has a Nothing FullPath, which differs from any
            ' save name, so its first save always sets UpdateGroup.
            If entryinfo.SaveName <> _FullPath Then
                _FullPath = entryinfo.SaveName
                entryinfo.UpdateGroup = True  ' File was reassigned to a a different device or entityname has changed
            End If

        End Sub

        ''' <summary>
        ''' Must agree with the suffixes in GetEntryInfo, or a scan will not find what Commit wrote.
        ''' Types without a case here get an empty suffix, so their saved file name is the entity
        ''' name alone.
        ''' </summary>
        Private Function SaveSuffix() As String

            Dim suffix As String = String.Empty
            Select Case EntryType
                Case eEntryType.AVConfig
                    suffix = ".AVConfig.xml"
                Case eEntryType.Device
                    suffix = ".Device.xml"
                Case eEntryType.DMXConfig
                    suffix = ".DMXConfig.xml"
                Case eEntryType.HeliosConfig
                    suffix = ".HeliosConfig.xml"
                Case eEntryType.Scene
                    suffix = ".Scene.xml"
                Case eEntryType.SceneList
                    suffix = ".SceneList.xml"
                Case eEntryType.SetList
                    suffix = ".SetList.xml"
                Case eEntryType.ShowConfig
                    suffix = ".ShowConfig.xml"
                Case eEntryType.SlideShow
                    suffix = ".SlideShow.xml"
                Case eEntryType.Song
                    suffix = ".Song.xml"
                Case eEntryType.SwitchConfig
                    suffix = ".SwitchConfig.xml"
                Case eEntryType.DMXCue, eEntryType.DMXSDCue
                    suffix = ".ShowCue.xml"
                Case eEntryType.Helios
                    suffix = ".Helios.xml"
            End Select

            Return suffix


        End Function

        ''' <summary>
        ''' Precondition: the entry has an object. It renames the entry and writes the new name into
        ''' the object's EntityName, Name or Title property, the first one found, if it is writable.
        ''' If the object names an XML file, that path is moved to the same folder under the new
        ''' name. No file on disk is renamed and FullPath is unchanged; the next Commit does that.
        ''' </summary>
        Public Sub UpdateEntityName(ByVal newName As String)
            _entityName = newName

            Dim p = _loadedObject.GetType().GetProperty("EntityName")
            If p Is Nothing Then p = _loadedObject.GetType().GetProperty("Name")
            If p Is Nothing Then p = _loadedObject.GetType().GetProperty("Title")

            If p IsNot Nothing AndAlso p.CanWrite Then
                p.SetValue(_loadedObject, newName)
            End If

            Dim objBase As lorvitroXMLBase = TryCast(_loadedObject, lorvitroXMLBase)

            If objBase IsNot Nothing AndAlso Not String.IsNullOrEmpty(objBase.XMLFile) Then
                Dim dir = IO.Path.GetDirectoryName(objBase.XMLFile)

                ' GetField is case-sensitive without the IgnoreCase flag, so both spellings of the
                ' public static suffix field are tried.
                Dim sfxField = _loadedObject.GetType().GetField("XMLSuffix", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)
                If sfxField Is Nothing Then
                    sfxField = _loadedObject.GetType().GetField("XMLSUFFIX", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)
                End If

                ' Falls back to ".xml" when the type has no such field. For example, with an
                ' XMLSuffix of ".Song.xml", the name "Finale" and the file "Songs\Intro.Song.xml"
                ' this gives "Songs\Finale.Song.xml".
                Dim suff As String = If(sfxField IsNot Nothing, sfxField.GetValue(Nothing).ToString(), ".xml")
                objBase.XMLFile = IO.Path.Combine(dir, $"{newName}{suff}")
            End If
        End Sub

        ''' <summary>
        ''' Runs the stages the requested level needs, each only from the state the previous stage
        ''' left, so stages already passed are not repeated on a second call. The XML stage runs
        ''' from Shallow up, the object's shallow check from Structure up, and the deep check only
        ''' for Deep. Unless the level is Deep or a stage fails, the method ends by returning
        ''' InvalidRequest even after stages ran, so callers read EntryState instead of the result.
        ''' </summary>
        Public Function Validate(type As eValidateType) As eEntryState


            If EntryState = eEntryState.NotApplicable Then
                Return eEntryState.InvalidRequest
            End If

            ' An entry that is NotApplicable, or has no object, gets InvalidRequest and its state
            ' is left as it was.
            If _loadedObject Is Nothing OrElse TypeOf _loadedObject IsNot lorvitroXMLBase Then
                Return eEntryState.InvalidRequest
            End If

            If type >= eValidateType.Shallow Then

                If EntryState = eEntryState.NotChecked Then

                    XmlValidationStack.Clear()
                    ' Reading LoadedObject loads the file first if it is unprocessed. An entry
                    ' built from an object and never saved stays NotProcessed, so it fails this
                    ' stage with the object's messages.
                    Dim xmlok As Boolean = LoadedObject.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess OrElse
                                            LoadedObject.XMLState = lorvitroXMLBase.eXmlState.SerializedSuccess

                    EntryState = If(xmlok, eEntryState.XMLSuccess, eEntryState.XMLFailed)
                    ' The object's own messages are copied into the XML stack so they survive
                    ' later loads and checks.
                    If EntryState <> eEntryState.XMLSuccess Then XmlValidationStack.Store(LoadedObject.lorvitroMessages)
                End If

                If EntryState = eEntryState.XMLFailed Then Return EntryState

                ' XMLSuccess is turned straight into XMLComplete; XMLIncomplete can only come from
                ' a state set elsewhere, and it stops here.
                If EntryState = eEntryState.XMLSuccess Then
                    EntryState = eEntryState.XMLComplete
                End If

                If EntryState = eEntryState.XMLIncomplete Then Return EntryState

            End If

            If type >= eValidateType.Structure Then

                If EntryState = eEntryState.XMLComplete Then
                    ShallowValidationStack.Clear()
                    ' The object's own Validate does the shallow check and reports success as a
                    ' Boolean.
                    Dim shallowok = LoadedObject.Validate(eValidateType.Shallow)

                    EntryState = If(shallowok, eEntryState.ShallowSuccess, eEntryState.ShallowFailed)
                    If EntryState <> eEntryState.ShallowSuccess Then ShallowValidationStack.Store(LoadedObject.lorvitroMessages)
                End If

                If EntryState = eEntryState.ShallowFailed Then Return EntryState

            End If

            ' The deep check runs only from ShallowSuccess; whatever state the entry is in is
            ' returned, including earlier successes.
            If type = eValidateType.Deep Then

                If EntryState = eEntryState.ShallowSuccess Then
                    Dim deepok As Boolean = LoadedObject.Validate(eValidateType.Deep)
                    EntryState = If(deepok, eEntryState.DeepSuccess, eEntryState.DeepFailed)
                    If EntryState <> eEntryState.DeepSuccess Then DeepValidationStack.Store(LoadedObject.lorvitroMessages)
                End If

                Return EntryState

            End If

            Return eEntryState.InvalidRequest

        End Function

        ''' <summary>
        ''' XMLIncomplete shares the XML stack with XMLFailed; every state that has no failed stage
        ''' gets a new, empty stack on each call.
        ''' </summary>
        Public Function ValidationInfo() As lorvitroMessages
            Select Case EntryState
                Case eEntryState.XMLFailed, eEntryState.XMLIncomplete
                    Return XmlValidationStack
                Case eEntryState.ShallowFailed
                    Return ShallowValidationStack
                Case eEntryState.DeepFailed
                    Return DeepValidationStack
                Case eEntryState.StructureFailed
                    Return StructureValidationStack
                Case Else
                    Return New lorvitroMessages("ValidationInfo")
            End Select
        End Function

#End Region

    End Class

#Region "Membervariables"

    Public Const MUSICSHOWWEBURL As String = "https://www.vendor.example/"
    Public Const MUSICSHOWWEBCONTENT As String = "https://www.vendor.example/musicshow/content/"
    Public Const MUSICSHOWWEBMANIFEST As String = "https://www.vendor.example/musicshow/content/content_manifest.json"
    Public Const MUSICSHOWWEBSUBSCRIBE As String = "https://www.vendor.example/subscribe.php"
    ''' <summary>
    ''' Unset (the default), every web URL stays as written. Set, from the environment variable
    ''' MUSICSHOW_WEBHOST such as "http://127.0.0.1:8090", WebUrl sends each URL's path to that host.
    ''' </summary>
    Public Shared WebHost As String = Environment.GetEnvironmentVariable("MUSICSHOW_WEBHOST")
    ''' <summary>
    ''' Keeps only the path and query of url and puts the host, without its trailing slash, in front
    ''' of them, so the two join with one slash. url must be absolute, since New Uri throws
    ''' UriFormatException on a relative one. WebHost is read once when the class is initialized; a
    ''' later change to the environment needs the field assigned.
    ''' </summary>
    Public Shared Function WebUrl(url As String) As String
        Return If(String.IsNullOrEmpty(WebHost), url, WebHost.TrimEnd("/"c) & New Uri(url).PathAndQuery)
    End Function
    Public Const MUSICSHOWTITLE As String = "Music Show"
    ''' <summary>
    ''' These names are given to the built-in devices in LoadDefaultDevices; as virtual entries they
    ''' are keyed by these names.
    ''' </summary>
    Public Const MUSICSHOWDEVICEAUDIO As String = "Audio"
    Public Const MUSICSHOWDEVICECAMERA As String = "Camera"
    Public Const MUSICSHOWDEVICECHORD As String = "Chord"
    Public Const MUSICSHOWDEVICECOUNTDOWN As String = "CountDown"
    Public Const MUSICSHOWDEVICEHELIOS As String = "Helios"
    Public Const MUSICSHOWDEVICESCENE As String = "Scene"
    Public Const MUSICSHOWDEVICESTILL As String = "Still"
    Public Const MUSICSHOWDEVICESLIDE As String = "Slide"
    Public Const MUSICSHOWDEVICEWMP As String = "WMP"

    ''' <summary>
    ''' The last repository constructed; Clone, Synchronize and Validate use it.
    ''' </summary>
    Private Shared _current As ShowRepository
    ''' <summary>
    ''' After Initialize it holds one group for every eEntryType value, so lookups by type find a
    ''' group even when that type's folder does not exist.
    ''' </summary>
    Private ReadOnly _groups As New Dictionary(Of eEntryType, ShowEntries)

    ''' <summary>
    ''' The root of every folder below. Shared initializers run in declaration order, so each folder
    ''' must be declared after the one it extends, and every folder ends with a backslash because
    ''' each is built by plain concatenation.
    ''' </summary>
    Public Shared ReadOnly MUSICSHOW As String = IO.Path.Combine(GetRootDrive(), MUSICSHOWTITLE) & "\"
    Public Shared ReadOnly MUSICSHOWAV As String = MUSICSHOW & "AV\"
    Public Shared ReadOnly MUSICSHOWAVCONFIG As String = "example"
    Public Shared ReadOnly MUSICSHOWCONFIG As String = "example"
    Public Shared ReadOnly MUSICSHOWDEVICES As String = MUSICSHOW & "Devices\"
    Public Shared ReadOnly MUSICSHOWDMX As String = MUSICSHOW & "DMX\"
    Public Shared ReadOnly MUSICSHOWDMXCONFIG As String = "example"
    Public Shared ReadOnly MUSICSHOWDMXCUES As String = MUSICSHOWDMX & "DeviceCues\"
    Public Shared ReadOnly MUSICSHOWDMXSD As String = MUSICSHOWDMX & "DMXSD\"
    Public Shared ReadOnly MUSICSHOWDMXSDCUES As String = MUSICSHOWDMXSD & "DeviceCues\"
    Public Shared ReadOnly MUSICSHOWDMXSDPENDING As String = MUSICSHOWDMXSD & "Pending\"
    Public Shared ReadOnly MUSICSHOWDMXSDSDCARD As String = MUSICSHOWDMXSD & "SDcard\"
    Public Shared ReadOnly MUSICSHOWDMXSDVALIDATED As String = MUSICSHOWDMXSD & "Validated\"
    Public Shared ReadOnly MUSICSHOWDMXSUPPORT As String = MUSICSHOWDMX & "Support\"
    Public Shared ReadOnly MUSICSHOWHELIOS As String = MUSICSHOW & "Helios\"
    Public Shared ReadOnly MUSICSHOWHELIOSCONFIG As String = "example"
    Public Shared ReadOnly MUSICSHOWILDA As String = MUSICSHOW & "ILDA\"
    Public Shared ReadOnly MUSICSHOWILDAMULTI As String = MUSICSHOW & "ILDA\MultiFrame\"
    Public Shared ReadOnly MUSICSHOWILDASINGLE As String = MUSICSHOW & "ILDA\SingleFrame\"
    Public Shared ReadOnly MUSICSHOWSCENELISTS As String = MUSICSHOW & "SceneLists\"
    Public Shared ReadOnly MUSICSHOWSCENES As String = MUSICSHOW & "Scenes\"
    Public Shared ReadOnly MUSICSHOWSETLISTS As String = MUSICSHOW & "SetLists\"
    Public Shared ReadOnly MUSICSHOWSHEETMUSIC As String = MUSICSHOW & "SheetMusic\"
    Public Shared ReadOnly MUSICSHOWSHEETMUSICBARS As String = MUSICSHOWSHEETMUSIC & "bars\"
    Public Shared ReadOnly MUSICSHOWSHEETMUSICLINES As String = MUSICSHOWSHEETMUSIC & "lines\"
    Public Shared ReadOnly MUSICSHOWSHEETMUSICSHEETS As String = MUSICSHOWSHEETMUSIC & "sheets\"
    Public Shared ReadOnly MUSICSHOWSLIDESHOWS As String = MUSICSHOW & "SlideShows\"
    Public Shared ReadOnly MUSICSHOWSONGS As String = MUSICSHOW & "Songs\"
    Public Shared ReadOnly MUSICSHOWSUPPORT As String = MUSICSHOW & "Support\"
    ''' <summary>
    ''' The target of the backups SaveInfo names and the folder the Backup type scans; Commit fails
    ''' if the backup copy cannot be written here.
    ''' </summary>
    Public Shared ReadOnly MUSICSHOWSUPPORTBACKUPS As String = MUSICSHOWSUPPORT & ("Backups\")
    Public Shared ReadOnly MUSICSHOWSUPPORTCONTENT As String = MUSICSHOWSUPPORT & "Content\"
    Public Shared ReadOnly MUSICSHOWSUPPORTDOC As String = MUSICSHOWSUPPORT & "Documentation\"
    Public Shared ReadOnly MUSICSHOWSUPPORTDOCGETTINGSTARTED As String = MUSICSHOWSUPPORTDOC & "getting-started.html"
    Public Shared ReadOnly MUSICSHOWSUPPORTDOCTROUBLESHOOTING As String = MUSICSHOWSUPPORTDOC & "troubleshooting.html"
    Public Shared ReadOnly MUSICSHOWSUPPORTDOCUSERMANUAL As String = MUSICSHOWSUPPORTDOC & "music-show.html"
    Public Shared ReadOnly MUSICSHOWSUPPORTREPORTS As String = MUSICSHOWSUPPORT & "Reports\"
    Public Shared ReadOnly MUSICSHOWSWITCH As String = MUSICSHOW & "Switch\"
    Public Shared ReadOnly MUSICSHOWSWITCHCONFIG As String = "usbrelay4"

    ''' <summary>
    ''' Checked on every read: a local releases folder, when it exists, is used instead of the web
    ''' location.
    ''' </summary>
    Public Shared ReadOnly Property MUSICSHOWWEBUPDATE As String
        Get
            If IO.Directory.Exists("Z:\Releases\") Then
                Return "Z:\Releases\"
            Else
                Return "https://www.vendor.example/app-updates/"
            End If
        End Get
    End Property

    ''' <summary>
    ''' The result is cached in a Static local after the first success. The app's own drive is used
    ''' when it holds the title folder, otherwise C:\. If an exception is caught the cache stays
    ''' empty, the next call tries again, and MUSICSHOW becomes just the title folder relative to
    ''' the current directory.
    ''' </summary>
    Private Shared Function GetRootDrive() As String

        Static rootDrive As String = String.Empty

        If String.IsNullOrEmpty(rootDrive) Then
            Try
                Dim root As String = IO.Path.GetPathRoot(AppDomain.CurrentDomain.BaseDirectory)
                If IO.Directory.Exists(IO.Path.Combine(root, MUSICSHOWTITLE)) Then
                    rootDrive = root
                Else
                    rootDrive = "C:\"
                End If
            Catch ex As Exception
            End Try
        End If

        Return rootDrive

    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Becoming Current replaces any earlier repository for Clone, Synchronize and Validate, and
    ''' the full scan runs inside the constructor.
    ''' </summary>
    Public Sub New()

        _current = Me

        Initialize()

    End Sub

    Public Shared ReadOnly Property Current As ShowRepository
        Get
            Return _current
        End Get
    End Property

    ''' <summary>
    ''' Without a device name it returns the live group itself, so changes made through it change
    ''' the index. With a device name it returns a new group holding only the entries whose
    ''' DeviceName equals it, and changes to that group do not reach the index. An unknown type
    ''' gives Nothing. For example, GetGroup(DMXCue, "Spot1") holds the cues read from
    ''' "Spot1.*.ShowCue.xml".
    ''' </summary>
    Default ReadOnly Property GetGroup(type As eEntryType, Optional devicename As String = "") As ShowEntries
        Get

            Dim group = New ShowEntries(type)

            If Not _groups.ContainsKey(type) Then
                Return Nothing
            End If

            If Not String.IsNullOrEmpty(devicename) Then
                For Each entry In _groups(type)
                    If entry.DeviceName = devicename Then
                        group.AddEntry(entry)
                    End If
                Next
            Else
                group = _groups(type)
            End If

            Return group
        End Get
    End Property

    ''' <summary>
    ''' One line per type that has any entries, in enum order, giving its count.
    ''' </summary>
    Public Shadows ReadOnly Property Status As lorvitroMessages
        Get

            Dim msgs As lorvitroMessages = StatusMessages("Status")

            msgs.StoreSep("ShowRepository Status", "Status")

            For Each key In [Enum].GetValues(GetType(eEntryType))
                If _groups.ContainsKey(key) Then
                    Dim group As ShowEntries = _groups(key)
                    If group.Values.Any Then
                        msgs.StoreTitled(key.ToString, $"{group.Values.Count} entries indexed.", "Status")
                    End If
                End If
            Next

            Return msgs

        End Get
    End Property


    ''' <summary>
    ''' The dictionary's live key collection, which after a build holds every eEntryType value,
    ''' InValid included.
    ''' </summary>
    ReadOnly Property SupportedTypes As IEnumerable(Of eEntryType)
        Get
            Return _groups.Keys
        End Get
    End Property

#End Region

#Region "Typed Access"

    ''' <summary>
    ''' The typed members work through the same few helpers: Exists and Get...Entry go through
    ''' ExistsEntry and GetEntry by entity name, Get returns the entry's object cast to the type or
    ''' Nothing, New builds an entry that is not indexed, and Prompt goes through PromptEntry.
    ''' </summary>
    Public Function ExistsAudioEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.Audio, entryName)
    End Function

    Public Function GetAudioEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.Audio, entryName, False)
    End Function

    Public Function PromptAudioEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.Audio, "", owner, False)
    End Function

    Public Function ExistsAVConfigEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.AVConfig, entryName)
    End Function

    ''' <summary>
    ''' The name is looked up twice, once to test and once to fetch, and reading LoadedObject loads
    ''' the file on first use.
    ''' </summary>
    Public Function GetAVConfig(entryname As String) As AVConfig
        If ExistsAVConfigEntry(entryname) Then
            Return TryCast(GetAVConfigEntry(entryname).LoadedObject, AVConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetAVConfigEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.AVConfig, entryName, False)
    End Function

    ''' <summary>
    ''' The entry has no path and is not indexed until Commit succeeds; it starts NotChecked.
    ''' </summary>
    Public Function NewAVConfigEntry() As ShowEntry
        Return New ShowEntry(eEntryType.AVConfig, New AVConfig)
    End Function

    Public Function PromptAVConfig(Optional owner As Form = Nothing) As AVConfig
        Dim entry As ShowEntry = PromptEntry(eEntryType.AVConfig, "", owner, False)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, AVConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptAVConfigEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.AVConfig, "", owner, False)
    End Function

    ''' <summary>
    ''' True when any Device entry's object has one of the listed types; the built-in devices
    ''' include camera, still, wmp and audio, so this is already True after any build.
    ''' </summary>
    Public Function SupportAV() As Boolean
        Return SupportsAny(Device.eDeviceType.camera, Device.eDeviceType.still, Device.eDeviceType.wmp, Device.eDeviceType.audio)
    End Function

    Public Function SupportChord() As Boolean
        Return SupportsAny(Device.eDeviceType.chord)
    End Function

    Public Function SupportDMX() As Boolean
        Return SupportsAny(Device.eDeviceType.dmx, Device.eDeviceType.dmxsd)
    End Function

    Public Function SupportHelios() As Boolean
        Return SupportsAny(Device.eDeviceType.helios)
    End Function

    ''' <summary>
    ''' Reads LoadedObject for every device entry, so any device not yet loaded is loaded here.
    ''' </summary>
    Private Function SupportsAny(ParamArray types As Device.eDeviceType()) As Boolean
        Return _groups(eEntryType.Device).Values.Any(
            Function(e)
                Dim dev As Device = TryCast(e.LoadedObject, Device)
                Return dev IsNot Nothing AndAlso types.Contains(dev.DeviceType)
            End Function)
    End Function

    Public Function SupportSwitch() As Boolean
        Return SupportsAny(Device.eDeviceType.usbrelay4, Device.eDeviceType.usbrelay8)
    End Function

    ''' <summary>
    ''' A deferred query over the live Device group, evaluated when enumerated; it includes the
    ''' built-in virtual devices and loads unloaded device files.
    ''' </summary>
    Public Function GetAllDevices() As IEnumerable(Of Device)
        Return Me(eEntryType.Device, "").Values _
            .Where(Function(e) TypeOf e.LoadedObject Is Device) _
            .Select(Function(e) DirectCast(e.LoadedObject, Device))
    End Function

    ''' <summary>
    ''' With clone the caller gets a copy of the object read again from its file, so edits to it do
    ''' not touch the indexed object.
    ''' </summary>
    Public Function GetDevice(entryname As String, Optional clone As Boolean = False) As Device
        If ExistsDeviceEntry(entryname) Then
            Dim entry As ShowEntry = GetDeviceEntry(entryname, clone)
            If entry IsNot Nothing Then
                Return TryCast(entry.LoadedObject, Device)
            End If
        End If
        Return Nothing
    End Function

    Public Function GetDeviceEntry(entryName As String, Optional clone As Boolean = False) As ShowEntry
        Return GetEntry(eEntryType.Device, entryName, clone)
    End Function

    ''' <summary>
    ''' Returns the first DMX-eligible device, in group order, whose block starts at DeviceAddress
    ''' and spans ChannelCount channels. An address of 10 with 4 channels covers 10 to 13, so
    ''' channel 14 misses it. When none matches, a new empty Device is returned, not Nothing.
    ''' </summary>
    Public Function GetDMXDeviceByChannel(channel As Integer) As Device
        For Each entry In _groups(eEntryType.Device).Values
            Dim dev As Device = entry.GetTypedObject(Of Device)()
            If dev IsNot Nothing AndAlso dev.DMXEligible AndAlso channel >= dev.DeviceAddress AndAlso channel <= dev.DeviceAddress + dev.Channels.ChannelCount - 1 Then
                Return dev
            End If
        Next
        Return New Device
    End Function

    ''' <summary>
    ''' The prompt offers only devices of type dmxsd; the result follows PromptDevice.
    ''' </summary>
    Public Function GetDMXSDDevice(Optional owner As Form = Nothing) As Device
        Dim types As New List(Of Device.eDeviceType) From {Device.eDeviceType.dmxsd}
        Return PromptDevice(Nothing, types, owner)
    End Function

    ''' <summary>
    ''' Offers named devices not in omit and, when includeTypes is given, only those types, sorted
    ''' ignoring case. Unlike PromptForEntry it prompts even with zero or one choice. No group or a
    ''' blank pick gives a new empty Device instead of Nothing.
    ''' </summary>
    Public Function PromptDevice(omit As List(Of String), Optional includeTypes As List(Of Device.eDeviceType) = Nothing, Optional owner As Form = Nothing) As Device

        Dim group As ShowEntries = Me(eEntryType.Device, "")
        If group Is Nothing Then Return New Device

        Dim devices As New List(Of Device)
        For Each entry In group.Values
            Dim dev As Device = entry.GetTypedObject(Of Device)()
            If dev IsNot Nothing AndAlso Not String.IsNullOrEmpty(dev.EntityName) Then
                ' List.Contains compares with the string's default equality, so omit must match a
                ' device name's case exactly.
                If omit Is Nothing OrElse Not omit.Contains(dev.EntityName) Then
                    If includeTypes Is Nothing OrElse includeTypes.Contains(dev.DeviceType) Then
                        devices.Add(dev)
                    End If
                End If
            End If
        Next

        devices.Sort(Function(x, y) String.Compare(x.EntityName, y.EntityName, StringComparison.OrdinalIgnoreCase))

        Dim names As List(Of String) = devices.Select(Function(d) d.EntityName).ToList()
        Dim selected As String = modHelpers.PromptForSelection(names, "Select Device", "Available Devices", owner, "")

        If Not String.IsNullOrEmpty(selected) Then
            Return devices.FirstOrDefault(Function(d) d.EntityName.Equals(selected, StringComparison.OrdinalIgnoreCase))
        Else
            Return New Device
        End If

    End Function

    ''' <summary>
    ''' Filters like PromptDevice but keeps group order and returns the entry, or Nothing on a blank
    ''' pick. The filter reads the object's name, while the list shows and matches the entry's name.
    ''' </summary>
    Public Function PromptDeviceEntry(omit As List(Of String), Optional includeTypes As List(Of Device.eDeviceType) = Nothing, Optional owner As Form = Nothing) As ShowEntry

        Dim group As ShowEntries = Me(eEntryType.Device, "")
        If group Is Nothing Then Return Nothing

        Dim entries As List(Of ShowEntry) = group.Values.Where(
            Function(entry)
                Dim dev As Device = entry.GetTypedObject(Of Device)()
                If dev Is Nothing OrElse String.IsNullOrEmpty(dev.EntityName) Then Return False
                Dim omitted As Boolean = omit IsNot Nothing AndAlso omit.Contains(dev.EntityName)
                Dim included As Boolean = includeTypes Is Nothing OrElse includeTypes.Contains(dev.DeviceType)
                Return If(omitted, False, included)
            End Function).ToList()

        Dim names As List(Of String) = entries.Select(Function(e) e.EntityName).ToList()
        Dim selected As String = modHelpers.PromptForSelection(names, "Select Device", "Available Devices", owner, "")

        If Not String.IsNullOrEmpty(selected) Then
            Return entries.FirstOrDefault(Function(e) e.EntityName.Equals(selected, StringComparison.OrdinalIgnoreCase))
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Limits the choice to the dmx, dmxsd and relay device types.
    ''' </summary>
    Public Function PromptPhysicalDeviceEntry(Optional owner As Form = Nothing) As ShowEntry
        Dim types As New List(Of Device.eDeviceType) From {Device.eDeviceType.dmx, Device.eDeviceType.dmxsd, Device.eDeviceType.usbrelay4, Device.eDeviceType.usbrelay8}
        Return PromptDeviceEntry(Nothing, types, owner)
    End Function

    ''' <summary>
    ''' Matches a device by its entity name against the port's name, ignoring case; no port or no
    ''' match gives a new empty Device.
    ''' </summary>
    Public Function GetUSBDevice(port As Port) As Device
        If port Is Nothing Then Return New Device

        For Each entry In _groups(eEntryType.Device).Values
            Dim dev As Device = TryCast(entry.LoadedObject, Device)
            If dev IsNot Nothing AndAlso dev.EntityName.Equals(port.Name, StringComparison.OrdinalIgnoreCase) Then
                Return dev
            End If
        Next

        Return New Device
    End Function

    ''' <summary>
    ''' Lists only HID ports whose name matches an indexed device's entity name, ignoring case. The
    ''' pick is matched back to a port exactly, including case. A blank pick or no match returns a
    ''' port named "NotFound" with path "Unknown", never Nothing.
    ''' </summary>
    Public Function PromptUSBPort(Optional owner As Form = Nothing) As Port

        Dim usbPorts As New WinEnviron.Ports(WinEnviron.Ports.PortType.ptHID, "*")
        Dim names As New List(Of String)

        For Each p In usbPorts.PortList
            If _groups(eEntryType.Device).Values.Any(
                Function(e)
                    Dim dev As Device = TryCast(e.LoadedObject, Device)
                    Return dev IsNot Nothing AndAlso dev.EntityName.Equals(p.Name, StringComparison.OrdinalIgnoreCase)
                End Function) Then
                names.Add(p.Name)
            End If
        Next

        Dim selected As String = modHelpers.PromptForSelection(names, "Select USBRelay Device", "Available Devices", owner, "")

        If Not String.IsNullOrEmpty(selected) Then
            For Each p In usbPorts.PortList
                If p.Name = selected Then
                    Return p
                End If
            Next
        End If

        Return New Port With {.Name = "NotFound", .Path = "Unknown"}

    End Function

    Public Function ExistsDeviceEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.Device, entryName)
    End Function

    ''' <summary>
    ''' Converts its argument with CStr and then looks it up like the String overload.
    ''' </summary>
    Public Function GetDeviceEntry(entryName As Object) As ShowEntry
        Return GetEntry(eEntryType.Device, CStr(entryName), False)
    End Function

    Public Function NewDeviceEntry() As ShowEntry
        Return New ShowEntry(eEntryType.Device, New Device)
    End Function

    ''' <summary>
    ''' A plain prompt over the whole Device group, built-in devices included, with none of the
    ''' filters of the overload above.
    ''' </summary>
    Public Function PromptDeviceEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.Device, "", owner, False)
    End Function

    Public Function ExistsDMXConfigEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.DMXConfig, entryName)
    End Function

    Public Function GetDMXConfig(entryname As String) As DMXConfig
        If ExistsDMXConfigEntry(entryname) Then
            Return TryCast(GetDMXConfigEntry(entryname).LoadedObject, DMXConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetDMXConfigEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.DMXConfig, entryName, False)
    End Function

    Public Function NewDMXConfigEntry() As ShowEntry
        Return New ShowEntry(eEntryType.DMXConfig, New DMXConfig)
    End Function

    Public Function PromptDMXConfig(Optional owner As Form = Nothing) As DMXConfig
        Dim entry As ShowEntry = PromptDMXConfigEntry(owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, DMXConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptDMXConfigEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.DMXConfig, "", owner, False)
    End Function

    ''' <summary>
    ''' Builds the "device.item" form that ExistsEntry splits, so neither name may contain a dot:
    ''' "A.B" with "C" would be read as device "A" and item "B".
    ''' </summary>
    Public Function ExistsDMXCueEntry(devicename As String, entryName As String) As Boolean
        Return ExistsEntry(eEntryType.DMXCue, $"{devicename}.{entryName}")
    End Function

    ''' <summary>
    ''' A deferred query over the live DMXCue group that yields only objects that really are DMXCue.
    ''' </summary>
    Public Function GetAllDMXCues() As IEnumerable(Of DMXCue)
        Return Me(eEntryType.DMXCue, "").Values _
            .Where(Function(e) TypeOf e.LoadedObject Is DMXCue) _
            .Select(Function(e) DirectCast(e.LoadedObject, DMXCue))
    End Function

    Public Function GetDMXCue(deviceName As String, entryName As String) As DMXCue
        If ExistsDMXCueEntry(deviceName, entryName) Then
            Return TryCast(GetDMXCueEntry(deviceName, entryName).LoadedObject, DMXCue)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same joining as ExistsDMXCueEntry, with the same rule against dots in either name.
    ''' </summary>
    Public Function GetDMXCueEntry(deviceName As String, entryName As String) As ShowEntry
        Return GetEntry(eEntryType.DMXCue, $"{deviceName}.{entryName}", False)
    End Function

    Public Function NewDMXCueEntry() As ShowEntry
        Return New ShowEntry(eEntryType.DMXCue, New DMXCue)
    End Function

    ''' <summary>
    ''' deviceName becomes PromptEntry's filter, so only that device's cues are offered.
    ''' </summary>
    Public Function PromptDMXCue(deviceName As String, Optional owner As Form = Nothing) As DMXCue
        Dim entry As ShowEntry = PromptDMXCueEntry(deviceName, owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, DMXCue)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptDMXCueEntry(deviceName As String, Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.DMXCue, deviceName, owner, False)
    End Function

    Public Function ExistsDMXSDCardEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.DMXSDCard, entryName)
    End Function

    Public Function GetDMXSDCardEntry(entryName As Object) As ShowEntry
        Return GetEntry(eEntryType.DMXSDCard, CStr(entryName), False)
    End Function

    Public Function PromptDMXSDCardEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.DMXSDCard, "", owner, False)
    End Function

    Public Function ExistsDMXSDConfigEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.DMXSDConfig, entryName)
    End Function

    Public Function GetDMXSDConfig(entryname As String) As DMXRepository.clsDMXSD.clsDMXSDConfig
        If ExistsDMXSDConfigEntry(entryname) Then
            Return TryCast(GetDMXSDConfigEntry(entryname).LoadedObject, DMXRepository.clsDMXSD.clsDMXSDConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetDMXSDConfigEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.DMXSDConfig, entryName, False)
    End Function

    Public Function ExistsDMXSDCueEntry(devicename As String, entryName As String) As Boolean
        Return ExistsEntry(eEntryType.DMXSDCue, $"{devicename}.{entryName}")
    End Function

    Public Function GetAllDMXSDCues() As IEnumerable(Of DMXSDCue)
        Return Me(eEntryType.DMXSDCue, "").Values _
            .Where(Function(e) TypeOf e.LoadedObject Is DMXSDCue) _
            .Select(Function(e) DirectCast(e.LoadedObject, DMXSDCue))
    End Function

    Public Function GetDMXSDCue(deviceName As String, entryName As String) As DMXSDCue
        If ExistsDMXSDCueEntry(deviceName, entryName) Then
            Return TryCast(GetDMXSDCueEntry(deviceName, entryName).LoadedObject, DMXSDCue)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetDMXSDCueEntry(deviceName As String, entryName As String) As ShowEntry
        Return GetEntry(eEntryType.DMXSDCue, $"{deviceName}.{entryName}", False)
    End Function

    Public Function NewDMXSDCueEntry() As ShowEntry
        Return New ShowEntry(eEntryType.DMXSDCue, New DMXSDCue)
    End Function

    Public Function PromptDMXSDCue(deviceName As String, Optional owner As Form = Nothing) As DMXSDCue
        Dim entry As ShowEntry = PromptDMXSDCueEntry(deviceName, owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, DMXSDCue)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptDMXSDCueEntry(deviceName As String, Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.DMXSDCue, deviceName, owner, False)
    End Function

    Public Function ExistsDMXSDPendingEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.DMXSDPending, entryName)
    End Function

    Public Function GetDMXSDPendingEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.DMXSDPending, entryName, False)
    End Function

    Public Function PromptDMXSDPendingEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.DMXSDPending, "", owner, False)
    End Function

    Public Function ExistsDMXSDPRGEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.DMXSDPRG, entryName)
    End Function

    ''' <summary>
    ''' Copies the live group into a new list, so later reindexing does not change what the caller
    ''' holds.
    ''' </summary>
    Public Function GetAllDMXSDPRGEntries() As List(Of ShowEntry)
        Dim entries As New List(Of ShowEntry)
        For Each entry In _groups(eEntryType.DMXSDPRG).Values
            entries.Add(entry)
        Next
        Return entries
    End Function

    Public Function GetDMXSDPRGEntry(entryName As Object) As ShowEntry
        Return GetEntry(eEntryType.DMXSDPRG, CStr(entryName), False)
    End Function

    Public Function PromptDMXSDPRGEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.DMXSDPRG, "", owner, False)
    End Function

    Public Function ExistsDMXSDValidatedEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.DMXSDValidated, entryName)
    End Function

    Public Function GetDMXSDValidatedEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.DMXSDValidated, entryName, False)
    End Function

    Public Function PromptDMXSDValidatedEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.DMXSDValidated, "", owner, False)
    End Function

    Public Function ExistsHeliosEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.Helios, entryName)
    End Function

    Public Function GetHelios(entryname As String) As clsILDA.Helios
        If ExistsHeliosEntry(entryname) Then
            Return TryCast(GetHeliosEntry(entryname).LoadedObject, clsILDA.Helios)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetHeliosEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.Helios, entryName, False)
    End Function

    Public Function NewHeliosEntry() As ShowEntry
        Return New ShowEntry(eEntryType.Helios, New clsILDA.Helios)
    End Function

    Public Function PromptHelios(Optional owner As Form = Nothing) As clsILDA.Helios
        Dim entry As ShowEntry = PromptHeliosEntry(owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, clsILDA.Helios)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptHeliosEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.Helios, "", owner, False)
    End Function

    Public Function ExistsHeliosConfig(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.HeliosConfig, entryName)
    End Function

    Public Function GetHeliosConfig(entryname As String) As HeliosConfig
        If ExistsHeliosConfig(entryname) Then
            Return TryCast(GetHeliosConfigEntry(entryname).LoadedObject, HeliosConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetHeliosConfigEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.HeliosConfig, entryName, False)
    End Function

    Public Function NewHeliosConfigEntry() As ShowEntry
        Return New ShowEntry(eEntryType.HeliosConfig, New HeliosConfig)
    End Function

    Public Function PromptHeliosConfig(Optional owner As Form = Nothing) As HeliosConfig
        Dim entry As ShowEntry = PromptHeliosConfigEntry(owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, HeliosConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptHeliosConfigEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.HeliosConfig, "", owner, False)
    End Function

    Public Function ExistsILDAMultiEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.ILDAMulti, entryName)
    End Function

    ''' <summary>
    ''' ILDA entries have no object, so the file path is what is returned.
    ''' </summary>
    Public Function GetILDAMulti(entryname As String) As String
        If ExistsILDAMultiEntry(entryname) Then
            Return GetILDAMultiEntry(entryname).FullPath
        Else
            Return Nothing
        End If
    End Function

    Public Function GetILDAMultiEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.ILDAMulti, entryName, False)
    End Function

    Public Function PromptILDAMulti(Optional owner As Form = Nothing) As String
        Dim entry As ShowEntry = PromptILDAMultiEntry(owner)
        If entry IsNot Nothing Then
            Return entry.FullPath
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptILDAMultiEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.ILDAMulti, "", owner, False)
    End Function

    Public Function ExistsILDASingleEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.ILDASingle, entryName)
    End Function

    Public Function GetILDASingle(entryname As String) As String
        If ExistsILDASingleEntry(entryname) Then
            Return GetILDASingleEntry(entryname).FullPath
        Else
            Return Nothing
        End If
    End Function

    Public Function GetILDASingleEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.ILDASingle, entryName, False)
    End Function

    Public Function PromptILDASingle(Optional owner As Form = Nothing) As String
        Dim entry As ShowEntry = PromptILDASingleEntry(owner)
        If entry IsNot Nothing Then
            Return entry.FullPath
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptILDASingleEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.ILDASingle, "", owner, False)
    End Function

    Public Function ExistsSceneEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.Scene, entryName)
    End Function

    Public Function GetScene(entryname As String) As Scene
        If ExistsSceneEntry(entryname) Then
            Return TryCast(GetSceneEntry(entryname).LoadedObject, Scene)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetSceneEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.Scene, entryName, False)
    End Function

    Public Function NewSceneEntry() As ShowEntry
        Return New ShowEntry(eEntryType.Scene, New Scene)
    End Function

    Public Function PromptScene(Optional owner As Form = Nothing) As Scene
        Dim entry As ShowEntry = PromptSceneEntry(owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, Scene)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptSceneEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.Scene, "", owner, False)
    End Function

    Public Function ExistsSceneList(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.SceneList, entryName)
    End Function

    Public Function GetSceneList(entryname As String) As SceneList
        If ExistsSceneList(entryname) Then
            Return TryCast(GetSceneListEntry(entryname).LoadedObject, SceneList)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetSceneListEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.SceneList, entryName, False)
    End Function

    Public Function NewSceneListEntry() As ShowEntry
        Return New ShowEntry(eEntryType.SceneList, New SceneList)
    End Function

    Public Function PromptSceneList(Optional owner As Form = Nothing) As SceneList
        Dim entry As ShowEntry = PromptSceneListEntry(owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, SceneList)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptSceneListEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.SceneList, "", owner, False)
    End Function

    Public Function ExistsSetList(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.SetList, entryName)
    End Function

    Public Function GetSetList(entryname As String) As SetList
        If ExistsSetList(entryname) Then
            Return TryCast(GetSetListEntry(entryname).LoadedObject, SetList)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetSetListEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.SetList, entryName, False)
    End Function

    Public Function NewSetListEntry() As ShowEntry
        Return New ShowEntry(eEntryType.SetList, New SetList)
    End Function

    Public Function PromptSetList(Optional owner As Form = Nothing) As SetList
        Dim entry As ShowEntry = PromptSetListEntry(owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, SetList)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptSetListEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.SetList, "", owner, False)
    End Function

    Public Function ExistsShowConfigEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.ShowConfig, entryName)
    End Function

    Public Function GetShowConfig(entryname As String) As ShowConfig
        If ExistsShowConfigEntry(entryname) Then
            Return TryCast(GetShowConfigEntry(entryname).LoadedObject, ShowConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetShowConfigEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.ShowConfig, entryName, False)
    End Function

    Public Function NewShowConfigEntry() As ShowEntry
        Return New ShowEntry(eEntryType.ShowConfig, New ShowConfig)
    End Function

    Public Function PromptShowConfig(Optional owner As Form = Nothing) As ShowConfig
        Dim entry As ShowEntry = PromptShowConfigEntry(owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, ShowConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptShowConfigEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.ShowConfig, "", owner, False)
    End Function

    Public Function ExistsSlideShowEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.SlideShow, entryName)
    End Function

    Public Function GetSlideShow(entryname As String) As clsSlideShowEngine.SlideShow
        If ExistsSlideShowEntry(entryname) Then
            Return TryCast(GetSlideShowEntry(entryname).LoadedObject, clsSlideShowEngine.SlideShow)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetSlideShowEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.SlideShow, entryName, False)
    End Function

    Public Function NewSlideShowEntry() As ShowEntry
        Return New ShowEntry(eEntryType.SlideShow, New clsSlideShowEngine.SlideShow)
    End Function

    Public Function PromptSlideShowEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.SlideShow, "", owner, False)
    End Function

    Public Function ExistsSongEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.Song, entryName)
    End Function

    ''' <summary>
    ''' With clone the returned Song comes from a fresh copy of the entry, read again from its file.
    ''' </summary>
    Public Function GetSong(entryname As String, Optional clone As Boolean = False) As Song
        If ExistsSongEntry(entryname) Then
            Dim entry As ShowEntry = GetSongEntry(entryname, clone)
            If entry IsNot Nothing Then
                Return TryCast(entry.LoadedObject, Song)
            End If
        End If
        Return Nothing
    End Function

    Public Function GetSongEntry(entryName As String, Optional clone As Boolean = False) As ShowEntry
        Return GetEntry(eEntryType.Song, entryName, clone)
    End Function

    Public Function NewSongEntry() As ShowEntry
        Return New ShowEntry(eEntryType.Song, New Song)
    End Function

    Public Function PromptSong(Optional owner As Form = Nothing, Optional clone As Boolean = False) As Song
        Dim entry As ShowEntry = PromptSongEntry(owner, clone)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, Song)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' clone is passed on to PromptEntry, which copies the picked entry.
    ''' </summary>
    Public Function PromptSongEntry(Optional owner As Form = Nothing, Optional clone As Boolean = False) As ShowEntry
        Return PromptEntry(eEntryType.Song, "", owner, clone)
    End Function

    Public Function ExistsStillImageEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.StillImage, entryName)
    End Function

    Public Function GetStillImageEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.StillImage, entryName, False)
    End Function

    Public Function PromptStillImageEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.StillImage, "", owner, False)
    End Function

    Public Function ExistsSwitchConfigEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.SwitchConfig, entryName)
    End Function

    Public Function GetSwitchConfig(entryname As String) As SwitchConfig
        If ExistsSwitchConfigEntry(entryname) Then
            Return TryCast(GetSwitchConfigEntry(entryname).LoadedObject, SwitchConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetSwitchConfigEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.SwitchConfig, entryName, False)
    End Function

    Public Function NewSwitchConfigEntry() As ShowEntry
        Return New ShowEntry(eEntryType.SwitchConfig, New SwitchConfig)
    End Function

    Public Function PromptSwitchConfig(Optional owner As Form = Nothing) As SwitchConfig
        Dim entry As ShowEntry = PromptSwitchConfigEntry(owner)
        If entry IsNot Nothing Then
            Return TryCast(entry.LoadedObject, SwitchConfig)
        Else
            Return Nothing
        End If
    End Function

    Public Function PromptSwitchConfigEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.SwitchConfig, "", owner, False)
    End Function

    Public Function ExistsWMPVideoEntry(entryName As String) As Boolean
        Return ExistsEntry(eEntryType.WMPVideo, entryName)
    End Function

    Public Function GetWMPVideoEntry(entryName As String) As ShowEntry
        Return GetEntry(eEntryType.WMPVideo, entryName, False)
    End Function

    Public Function PromptWMPVideoEntry(Optional owner As Form = Nothing) As ShowEntry
        Return PromptEntry(eEntryType.WMPVideo, "", owner, False)
    End Function

#End Region

#Region "Methods"


    ''' <summary>
    ''' Each group is filled from disk in enum order, and the built-in devices are added last
    ''' without force, so a Device file that is virtual and already holds one of their names keeps
    ''' its place.
    ''' </summary>
    Private Sub BuildGroups()

        For Each key As eEntryType In [Enum].GetValues(GetType(eEntryType))
            _groups(key) = New ShowEntries(key)
            BuildType(key)
        Next

        LoadDefaultDevices()

    End Sub

    ''' <summary>
    ''' A missing folder leaves the type's group empty. DMXSDCard and DMXSDPRG search subfolders
    ''' too; all other types look only at the top folder. Types sharing a folder are kept apart by
    ''' suffix: "*.Helios.xml" does not match "Show.HeliosConfig.xml". Each file gets its own fresh
    ''' object from CreateInstance.
    ''' </summary>
    Private Sub BuildType(type As eEntryType)

        Dim info As EntryInfo = GetEntryInfo(type)

        If String.IsNullOrEmpty(info.Path) OrElse Not IO.Directory.Exists(info.Path) Then
            Return
        End If

        For Each suffix In info.Suffixes

            Dim searchmode As IO.SearchOption
            If type = eEntryType.DMXSDCard OrElse type = eEntryType.DMXSDPRG Then
                searchmode = IO.SearchOption.AllDirectories
            Else
                searchmode = IO.SearchOption.TopDirectoryOnly
            End If
            ' With a three-character extension such as ".ild" or ".prg", the Windows search
            ' pattern also matches longer extensions that begin with it.
            For Each fullpath In IO.Directory.GetFiles(info.Path, $"*{suffix}", searchmode)

                _groups(type).AddEntry(
                    New ShowEntry(fullpath, type, CreateInstance(type), suffix)
                    )

            Next

        Next

    End Sub

    ''' <summary>
    ''' Returns False with a message in lorvitroMessages when the entry is refused, the backup copy
    ''' fails or the save does not end in SerializedSuccess. SaveInfo has already moved FullPath by
    ''' the time any of the later steps can fail.
    ''' </summary>
    Public Function Commit(entry As ShowEntry) As Boolean

        ' Cleared first, so after the call the messages describe only this commit.
        Me.lorvitroMessages.Clear()

        If entry Is Nothing OrElse Not entry.IsValidForCommit() Then
            Me.lorvitroMessages.Store("Cannot commit this entry", lorvitroMessages.lorvitroMessage.eSeverity.msWarn, "Commit")
            Return False
        End If

        Dim entryinfo As EntryInfo = GetEntryInfo(entry.EntryType)
        ' The key the entry is indexed under before SaveInfo may move it; a new entry has none yet.
        Dim indexedkey As String = entry.FullPath

        entry.SaveInfo(entryinfo)

        ' Only an existing target is backed up, so the first save of a new or renamed entry makes
        ' no backup, and an old file left by a rename is not backed up.
        If IO.File.Exists(entryinfo.SaveName) Then
            Try
                IO.File.Copy(entryinfo.SaveName, entryinfo.Backup, True)
                Me.lorvitroMessages.Store($"Backup created:  {entryinfo.Backup}", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, "Commit")
            Catch ex As Exception
                Me.lorvitroMessages.Store($"Failed to create backup {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError, "Commit")
                Return False
            End Try
        End If

        ' Success is judged afterwards by the object's XMLState, not by an exception.
        entry.LoadedObject.SaveToXmlFile(entryinfo.SaveName)

        If entry.LoadedObject.XMLState <> lorvitroXMLBase.eXmlState.SerializedSuccess Then
            Me.lorvitroMessages.Store($"Commit failed for '{entryinfo.SaveName}'", lorvitroMessages.lorvitroMessage.eSeverity.msError, "Commit")
            Return False
        End If
        ' The object now names the file just written, which the editors and the main window show.
        entry.LoadedObject.XMLFile = entryinfo.SaveName

        ' Forced, so the saved entry replaces whatever is indexed under its current path. An old
        ' key that names the same file, spelled with other separators, is dropped. After a save
        ' to another file the old file is still there, so its key gets that file's entry, as a
        ' scan would list it, in place of the entry that has moved.
        If entryinfo.UpdateGroup AndAlso indexedkey IsNot Nothing Then
            ' For example, a Song "Old" renamed to "New": the old key "Songs\Old.Song.xml" and the
            ' save name "Songs\New.Song.xml" differ, so the old key gets a fresh entry for the
            ' file left behind, and the renamed entry is added under its new path.
            If IO.Path.GetFullPath(indexedkey) = IO.Path.GetFullPath(entryinfo.SaveName) Then
                _groups(entry.EntryType).Remove(indexedkey)
            Else
                ' The first suffix of the type is stripped from the old file name to name the
                ' fresh entry, matching what a scan would produce.
                _groups(entry.EntryType).AddEntry(New ShowEntry(indexedkey, entry.EntryType, CreateInstance(entry.EntryType), entryinfo.Suffixes(0)), True)
            End If
        End If
        ' The new path is the key now, because SaveInfo has just set FullPath.
        _groups(entry.EntryType).AddEntry(entry, True)

        Me.lorvitroMessages.Store($"Repository index updated for {entry.EntityName}", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, "Commit")
        Me.lorvitroMessages.Store($"Successfully committed {entry.EntityName} to {entryinfo.SaveName}", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, "Commit")

        Return True

    End Function


    ''' <summary>
    ''' Friend, so Clone can call it through Current. Types that have no object, such as media, ILDA
    ''' files, DMX SD card files and backups, get Nothing, which makes their entries NotApplicable.
    ''' </summary>
    Friend Function CreateInstance(type As eEntryType) As lorvitroXMLBase
        Select Case type
            Case eEntryType.AVConfig : Return New AVConfig
            Case eEntryType.Device : Return New Device
            Case eEntryType.DMXConfig : Return New DMXConfig
            Case eEntryType.DMXCue : Return New DMXCue
            Case eEntryType.DMXSDCue : Return New DMXSDCue
            Case eEntryType.Helios : Return New clsILDA.Helios
            Case eEntryType.HeliosConfig : Return New HeliosConfig
            Case eEntryType.Scene : Return New Scene
            Case eEntryType.SceneList : Return New SceneList
            Case eEntryType.SetList : Return New SetList
            Case eEntryType.ShowConfig : Return New ShowConfig
            Case eEntryType.SlideShow : Return New clsSlideShowEngine.SlideShow
            Case eEntryType.Song : Return New Song
            Case eEntryType.SwitchConfig : Return New SwitchConfig
            Case eEntryType.DMXSDConfig : Return New DMXRepository.clsDMXSD.clsDMXSDConfig

            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' For DMX and DMX SD cues a dot marks a device-qualified name "device.item", as their files
    ''' are named; for example "Spot1.Intro" searches the Spot1 device's entries for "Intro". Parts
    ''' past the second are ignored. Any other type is looked up by its whole name, dots and all.
    ''' entryName must not be Nothing.
    ''' </summary>
    Private Function ExistsEntry(type As eEntryType, entryName As String) As Boolean

        If Not _groups.ContainsKey(type) Then Return False

        Dim found As Boolean = False

        ' A cue name with no dot is matched against entity names across all devices, so "Intro" is
        ' found if any device has a cue with that name.
        If entryName.Contains("."c) AndAlso (type = eEntryType.DMXCue OrElse type = eEntryType.DMXSDCue) Then

            Dim parts() As String = entryName.Split("."c)
            Dim devicePart As String = parts(0)
            Dim itemPart As String = parts(1)

            Dim group = Me.GetGroup(type, devicePart)
            If group IsNot Nothing AndAlso group(itemPart) IsNot Nothing Then found = True

        Else
            Dim group = Me.GetGroup(type)
            If group IsNot Nothing AndAlso group.showentry(entryName) IsNot Nothing Then found = True
        End If

        Return found

    End Function

    ''' <summary>
    ''' Uses the same lookup as ExistsEntry, with the same rule against Nothing; with clone the
    ''' found entry is copied and the copy is returned, leaving the index untouched.
    ''' </summary>
    Private Function GetEntry(type As eEntryType, Optional entryName As String = "", Optional clone As Boolean = False) As ShowEntry

        If Not _groups.ContainsKey(type) Then Return Nothing

        Dim item As ShowEntry = Nothing

        If entryName.Contains("."c) AndAlso (type = eEntryType.DMXCue OrElse type = eEntryType.DMXSDCue) Then

            Dim parts() As String = entryName.Split("."c)
            Dim devicePart As String = parts(0)
            Dim itemPart As String = parts(1)

            Dim group = Me.GetGroup(type, devicePart)
            If group IsNot Nothing Then item = group(itemPart)

        Else
            item = Me.GetGroup(type).showentry(entryName)
        End If

        If item IsNot Nothing AndAlso clone Then
            Return item.Clone
        End If

        Return item

    End Function

    ''' <summary>
    ''' Returns a new object on every call, so callers may fill its save fields freely. InValid has
    ''' no case and gets an empty path, so nothing is scanned for it. AVConfig, Audio, StillImage
    ''' and WMPVideo share the AV folder and are told apart only by suffix.
    ''' </summary>
    Private Function GetEntryInfo(type As eEntryType) As EntryInfo

        Dim info As New EntryInfo

        Select Case type
            Case eEntryType.Backup
                info.Path = MUSICSHOWSUPPORTBACKUPS
                ' ".*" matches every file that has a dot in its name; these entries keep their
                ' whole file name as their entity name.
                info.Suffixes.Add(".*")

            Case eEntryType.Audio
                info.Path = MUSICSHOWAV
                info.Suffixes.AddRange(AudioCue.Extensions)

            Case eEntryType.StillImage
                info.Path = MUSICSHOWAV
                info.Suffixes.AddRange(StillCue.Extensions)

            Case eEntryType.WMPVideo
                info.Path = MUSICSHOWAV
                info.Suffixes.AddRange(WMPCue.Extensions)

            Case eEntryType.AVConfig
                info.Path = MUSICSHOWAV
                info.Suffixes.Add(".AVConfig.xml")

            Case eEntryType.Device
                info.Path = MUSICSHOWDEVICES
                info.Suffixes.Add(".Device.xml")

            Case eEntryType.DMXConfig
                info.Path = MUSICSHOWDMX
                info.Suffixes.Add(".DMXConfig.xml")

            Case eEntryType.DMXCue
                info.Path = MUSICSHOWDMXCUES
                info.Suffixes.Add(".ShowCue.xml")

            Case eEntryType.DMXSDCue
                info.Path = MUSICSHOWDMXSDCUES
                info.Suffixes.Add(".ShowCue.xml")

            Case eEntryType.Helios
                info.Path = MUSICSHOWHELIOS
                info.Suffixes.Add(".Helios.xml")

            Case eEntryType.HeliosConfig
                info.Path = MUSICSHOWHELIOS
                info.Suffixes.Add(".HeliosConfig.xml")

            ' ILDASingle and ILDAMulti share the ".ild" suffix and differ only by folder.
            Case eEntryType.ILDASingle
                info.Path = MUSICSHOWILDASINGLE
                info.Suffixes.Add(".ild")

            Case eEntryType.ILDAMulti
                info.Path = MUSICSHOWILDAMULTI
                info.Suffixes.Add(".ild")

            Case eEntryType.Scene
                info.Path = MUSICSHOWSCENES
                info.Suffixes.Add(".Scene.xml")

            Case eEntryType.SceneList
                info.Path = MUSICSHOWSCENELISTS
                info.Suffixes.Add(".SceneList.xml")

            Case eEntryType.SetList
                info.Path = MUSICSHOWSETLISTS
                info.Suffixes.Add(".SetList.xml")

            Case eEntryType.ShowConfig
                info.Path = MUSICSHOW
                info.Suffixes.Add(".ShowConfig.xml")

            Case eEntryType.SlideShow
                info.Path = MUSICSHOWSLIDESHOWS
                info.Suffixes.Add(".SlideShow.xml")

            Case eEntryType.Song
                info.Path = MUSICSHOWSONGS
                info.Suffixes.Add(".Song.xml")

            Case eEntryType.SwitchConfig
                info.Path = MUSICSHOWSWITCH
                info.Suffixes.Add(".SwitchConfig.xml")

            Case eEntryType.DMXSDValidated
                info.Path = MUSICSHOWDMXSDVALIDATED
                info.Suffixes.Add(".ild")

            Case eEntryType.DMXSDPending
                info.Path = MUSICSHOWDMXSDPENDING
                info.Suffixes.Add(".ild")

            ' DMXSDPRG and DMXSDCard both scan the SD card folder with its subfolders, split by
            ' suffix.
            Case eEntryType.DMXSDPRG
                info.Path = MUSICSHOWDMXSDSDCARD
                info.Suffixes.Add(".prg")

            Case eEntryType.DMXSDCard
                info.Path = MUSICSHOWDMXSDSDCARD
                info.Suffixes.Add(".ild")

            Case eEntryType.DMXSDConfig
                info.Path = MUSICSHOWDMXSD
                info.Suffixes.Add(".DMXSDConfig.xml")

        End Select

        Return info

    End Function

    ''' <summary>
    ''' Entries handed out before this call are no longer in the index, so changes made to them are
    ''' not seen by later lookups.
    ''' </summary>
    Private Sub Initialize()

        _groups.Clear()
        BuildGroups()

    End Sub


    ''' <summary>
    ''' Adds six virtual devices with no file, keyed by their names and skipped when that key is
    ''' already taken. Only the camera gets channels, numbered 1 to 4.
    ''' </summary>
    Private Sub LoadDefaultDevices()

        Dim group As ShowEntries = _groups(eEntryType.Device)

        Dim devslide As New Device With {.EntityName = MUSICSHOWDEVICESLIDE, .DeviceType = Device.eDeviceType.slide}
        group.AddEntry(New ShowEntry(eEntryType.Device, devslide))

        Dim devaudio As New Device With {.EntityName = MUSICSHOWDEVICEAUDIO, .DeviceType = Device.eDeviceType.audio}
        group.AddEntry(New ShowEntry(eEntryType.Device, devaudio))

        Dim devstill As New Device With {.EntityName = MUSICSHOWDEVICESTILL, .DeviceType = Device.eDeviceType.still}
        group.AddEntry(New ShowEntry(eEntryType.Device, devstill))

        Dim devwmp As New Device With {.EntityName = MUSICSHOWDEVICEWMP, .DeviceType = Device.eDeviceType.wmp}
        group.AddEntry(New ShowEntry(eEntryType.Device, devwmp))

        Dim devcamera As New Device With {.EntityName = MUSICSHOWDEVICECAMERA, .DeviceType = Device.eDeviceType.camera}
        devcamera.Channels.AddChannel(New Device.clsChannels.clsChannel With {.ChannelNumber = 1, .ChannelFunction = "Camera1"})
        devcamera.Channels.AddChannel(New Device.clsChannels.clsChannel With {.ChannelNumber = 2, .ChannelFunction = "Camera2"})
        devcamera.Channels.AddChannel(New Device.clsChannels.clsChannel With {.ChannelNumber = 3, .ChannelFunction = "Camera3"})
        devcamera.Channels.AddChannel(New Device.clsChannels.clsChannel With {.ChannelNumber = 4, .ChannelFunction = "Camera4"})
        group.AddEntry(New ShowEntry(eEntryType.Device, devcamera))

        Dim devhelios As New Device With {.EntityName = MUSICSHOWDEVICEHELIOS, .DeviceType = Device.eDeviceType.helios}
        group.AddEntry(New ShowEntry(eEntryType.Device, devhelios))

    End Sub

    Public Sub Migrate()
        Return
    End Sub

    ''' <summary>
    ''' filter is a device name: for cue types it selects one device's cues, and for any other type
    ''' a non-empty filter keeps only entries whose DeviceName matches it. The caption uses the
    ''' type's enum name, for example "Select Song".
    ''' </summary>
    Private Function PromptEntry(type As eEntryType, Optional filter As String = "", Optional owner As Form = Nothing, Optional clone As Boolean = False) As ShowEntry
        Dim group = GetGroup(type, filter)
        If group Is Nothing Then Return Nothing
        Dim entry = group.PromptForEntry($"Select {type}", $"Choose {type}:", owner)
        If entry IsNot Nothing AndAlso clone Then
            Return entry.Clone()
        End If
        Return entry
    End Function

    ''' <summary>
    ''' Each message goes into the validation stack with the origin "Validate", and the whole stack
    ''' is sent with the Messages event.
    ''' </summary>
    Private Sub Raise_Msgs(msg As String, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        Dim content As New lorvitroMessages.lorvitroMessage.MessageContent(msg, "", lorvitroMessages.lorvitroMessage.eMessageFormat.mfNone)
        Dim route As New lorvitroMessages.lorvitroMessage.MessageRoute(lorvitroMessages.lorvitroMessage.eMessageType.Log, severity)
        Dim origin As New lorvitroMessages.lorvitroMessage.MessageOrigin(Me.GetType.Name, "Validate")
        Dim stack As lorvitroMessages = Me.ValidationMessages("Validation")
        stack.Store(content, route, origin, "Raise_Msgs")
        RaiseEvent Messages(stack)
    End Sub

    Public Sub Rebuild()

        Initialize()

    End Sub

    ''' <summary>
    ''' Replaces the group with a fresh scan from disk. Entry objects handed out earlier are no
    ''' longer in the index, along with any unsaved changes in them. The Device group gets the
    ''' built-in devices back, as BuildGroups adds them.
    ''' </summary>
    Public Sub RefreshGroup(type As eEntryType)
        _groups(type) = New ShowEntries(type)
        BuildType(type)
        ' Only the Device group gets its built-in devices back; the other groups come from disk
        ' alone.
        If type = eEntryType.Device Then LoadDefaultDevices()
    End Sub

    ''' <summary>
    ''' For every type in Current, not Me, it runs the shallow level of Validate on each entry and
    ''' commits every entry that did not end in a Failed state, which rewrites that file and backs
    ''' up the old copy. Progress and failures are reported through the Messages event.
    ''' </summary>
    Public Sub Synchronize()

        For Each type In Current.SupportedTypes

            If type = eEntryType.InValid Then Continue For

            Raise_Msgs($"Synchronizing {type} group")

            Dim group As ShowEntries = Current(type)
            If group Is Nothing Then Continue For

            ' A copy is walked, since Commit rewrites the group's index.
            For Each entry In group.Values.ToList()

                Raise_Msgs($"Checking entry: {entry.EntityName}")

                ' A NotApplicable entry (a virtual device, or a type without an object) is
                ' skipped, and the rest of its group is still visited.
                If entry.EntryState = ShowEntry.eEntryState.NotApplicable Then Continue For

                Raise_Msgs($"Synchronizing {entry.EntityName} ({entry.File})")

                entry.Validate(eValidateType.Shallow)

                ' An entry whose state has no "Failed" in its name is committed; Commit reports
                ' its own outcome only in lorvitroMessages.
                If entry.EntryState.ToString.Contains("Failed") Then
                    Raise_Msgs($"FAILED: {entry.EntityName} - {entry.EntryState}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                    RaiseEvent Messages(entry.ValidationInfo)
                Else
                    Raise_Msgs($"SUCCESS: {entry.EntityName}")
                    Commit(entry)
                End If

            Next

            Raise_Msgs($"Finished synchronizing {type} group.")
        Next

        Raise_Msgs("Finished synchronizing all groups.")

    End Sub

    ''' <summary>
    ''' Runs over Current like Synchronize, then writes a CSV inventory of the whole index to the
    ''' Reports folder, named with a yyMMdd_HHmmss timestamp. The path is returned whether or not
    ''' the export succeeded; the outcome is only in lorvitroMessages.
    ''' </summary>
    Public Function Validate(Optional validationtype As eValidateType = eValidateType.Shallow) As String
        For Each type In Current.SupportedTypes

            If type = eEntryType.InValid Then Continue For

            Raise_Msgs($"Validating {type} group (Sample Mode)...")

            Dim group As ShowEntries = Current(type)
            If group Is Nothing Then Continue For

            For Each entry In group.Values

                Raise_Msgs($"Checking entry: {entry.EntityName}")

                ' Exit For leaves the rest of the group unvisited once a NotApplicable entry is
                ' met, whereas Synchronize goes on with the next entry; in the Audio group every
                ' entry is NotApplicable, so checking stops at the first one.
                If entry.EntryState = ShowEntry.eEntryState.NotApplicable Then Exit For

                Raise_Msgs($"Validating: {entry.EntityName} ({entry.File})")

                ' The result is ignored because it is InvalidRequest for levels below Deep;
                ' EntryState is read instead.
                entry.Validate(validationtype)

                If entry.EntryState.ToString.Contains("Failed") Then
                    Raise_Msgs($"FAILED: {entry.EntityName} - {entry.EntryState}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                    RaiseEvent Messages(entry.ValidationInfo)
                Else
                    Raise_Msgs($"SUCCESS: {entry.EntityName}")
                End If

            Next

            Raise_Msgs($"Finished validating {type} group.")

        Next

        ' Two reports written within the same second get the same name, and the later one
        ' overwrites the earlier.
        Dim timestamp As String = DateTime.Now.ToString("yyMMdd_HHmmss")
        Dim reportPath As String = IO.Path.Combine(MUSICSHOWSUPPORTREPORTS, $"repository_{timestamp}.csv")
        WriteInventoryToCSV(reportPath)
        Raise_Msgs($"repository inventory written to {reportPath}")
        Return reportPath

    End Function

    ''' <summary>
    ''' Rows follow enum declaration order, then each group's enumeration order. An existing file is
    ''' overwritten. A missing folder or any write error is caught and reported only through
    ''' lorvitroMessages.
    ''' </summary>
    Public Sub WriteInventoryToCSV(filePath As String)
        Try
            ' Types are read in enum order so rows group by type in the same order as Status.
            Using writer As New IO.StreamWriter(filePath)

                ' Write header
                writer.WriteLine(ShowEntry.CSVHeader)

                ' Write each entry row
                For Each type In [Enum].GetValues(GetType(eEntryType))
                    If _groups.ContainsKey(type) Then
                        Dim group As ShowEntries = _groups(type)
                        For Each entry In group.Values
                            writer.WriteLine(entry.CSVRow())
                        Next
                    End If
                Next

            End Using

            Me.lorvitroMessages.Store($"Inventory exported successfully to: {filePath}", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, "WriteInventoryToCSV")
        Catch ex As Exception
            Me.lorvitroMessages.Store($"Inventory export failed: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError, "WriteInventoryToCSV")
        End Try
    End Sub


    ''' <summary>
    ''' Copies the file into the type's folder under its own name, clears the attributes of an
    ''' existing target before overwriting it, and rescans the target group. The file's suffix is
    ''' not checked, so a name without the type's suffix is copied but will not appear in the group.
    ''' </summary>
    Public Function CopyFileToGroup(sourcePath As String, targetType As eEntryType, ByRef statusMessage As String, Optional overwrite As Boolean = False) As Boolean
        If String.IsNullOrWhiteSpace(sourcePath) OrElse Not IO.File.Exists(sourcePath) Then
            statusMessage = "Source file does not exist."
            Return False
        End If

        Dim entryInfo = GetEntryInfo(targetType)
        If entryInfo Is Nothing OrElse String.IsNullOrWhiteSpace(entryInfo.Path) OrElse Not IO.Directory.Exists(entryInfo.Path) Then
            statusMessage = $"Target directory for '{targetType}' does not exist."
            Return False
        End If

        Dim filename As String = IO.Path.GetFileName(sourcePath)
        Dim targetPath As String = IO.Path.Combine(entryInfo.Path, filename)

        If IO.File.Exists(targetPath) Then
            If Not overwrite Then
                statusMessage = $"Skipped: '{filename}' already exists in {targetType}."
                Return False
            Else
                ' Allow overwrite but reset permissions first
                IO.File.SetAttributes(targetPath, IO.FileAttributes.Normal)
            End If
        End If

        Try
            IO.File.Copy(sourcePath, targetPath, overwrite)
            RefreshGroup(targetType)
            statusMessage = $"Copied '{filename}' to {targetType}."
            Return True
        Catch ex As Exception
            statusMessage = $"Error copying '{filename}' to {targetType}: {ex.Message}"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves the entry's file into the target type's folder under the same name and rescans both
    ''' the origin and target groups. For example, a DMXSDPending ".ild" file moved to
    ''' DMXSDValidated is listed there because both types use ".ild". The passed entry is left
    ''' holding its old path.
    ''' </summary>
    Public Function MoveEntryToGroup(entry As ShowEntry, targetType As eEntryType, ByRef statusMessage As String, Optional overwrite As Boolean = False) As Boolean
        If entry Is Nothing OrElse entry.IsVirtual() OrElse String.IsNullOrWhiteSpace(entry.FullPath) OrElse Not IO.File.Exists(entry.FullPath) Then
            statusMessage = "Source entry does not exist on disk."
            Return False
        End If

        Dim entryInfo = GetEntryInfo(targetType)
        If entryInfo Is Nothing OrElse String.IsNullOrWhiteSpace(entryInfo.Path) OrElse Not IO.Directory.Exists(entryInfo.Path) Then
            statusMessage = $"Target directory for '{targetType}' does not exist."
            Return False
        End If

        Dim filename As String = entry.File
        Dim oldPath As String = entry.FullPath
        Dim newPath As String = IO.Path.Combine(entryInfo.Path, filename)

        If IO.File.Exists(newPath) Then
            If Not overwrite Then
                statusMessage = $"Cannot move '{filename}': already exists in {targetType}."
                Return False
            Else
                IO.File.SetAttributes(newPath, IO.FileAttributes.Normal)
                ' File.Move throws when the destination exists, so the target is deleted first
                ' when overwrite is allowed.
                IO.File.Delete(newPath)
            End If
        End If

        Try
            ' Clearing the source's attributes first lets a read-only file be moved.
            IO.File.SetAttributes(oldPath, IO.FileAttributes.Normal)
            IO.File.Move(oldPath, newPath)
            Dim origin As eEntryType = entry.EntryType
            RefreshGroup(origin)
            If targetType <> origin Then
                RefreshGroup(targetType)
            End If

            statusMessage = $"Moved '{filename}' to {targetType}."
            Return True
        Catch ex As Exception
            statusMessage = $"Error moving '{filename}' to {targetType}: {ex.Message}"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the entry's file from disk and rescans its group; the passed entry object is left
    ''' with a path that no longer exists.
    ''' </summary>
    Public Function DeleteEntry(entry As ShowEntry, ByRef statusMessage As String) As Boolean
        If entry Is Nothing OrElse entry.IsVirtual() OrElse String.IsNullOrWhiteSpace(entry.FullPath) OrElse Not IO.File.Exists(entry.FullPath) Then
            statusMessage = "Selected entry does not exist on disk."
            Return False
        End If

        Dim type = entry.EntryType
        Dim filename = entry.File

        Try
            IO.File.SetAttributes(entry.FullPath, IO.FileAttributes.Normal)
            IO.File.Delete(entry.FullPath)
            RefreshGroup(type)
            statusMessage = $"Deleted '{filename}' from {type}."
            Return True
        Catch ex As Exception
            statusMessage = $"Error deleting '{filename}': {ex.Message}"
            Return False
        End Try
    End Function


    ''' <summary>
    ''' With refresh, the default, the group is rebuilt from disk on every call, with all
    ''' RefreshGroup effects. Names
    ''' sort ignoring case unless a comparer is given.
    ''' </summary>
    Public Function GetEntityNames(type As eEntryType,
                                  Optional refresh As Boolean = True,
                                  Optional comparer As IComparer(Of String) = Nothing) As List(Of String)
        If refresh Then RefreshGroup(type)

        Dim group = Me(type, "")
        If group Is Nothing Then Return New List(Of String)()

        Dim names = group.Values.Select(Function(e) e.EntityName).ToList()
        ' Duplicate names are kept, one for each entry, and the sort uses the given comparer if
        ' there is one.
        names.Sort(If(comparer, StringComparer.OrdinalIgnoreCase))
        Return names
    End Function

#End Region

End Class
