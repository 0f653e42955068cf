' Stores the cues for one cue set in up to twelve numbered slots, in a dictionary keyed by slot
' that XML serialization reads and writes as a flat array of typed cue elements. Lookups by slot
' use the key. Lookups by device name scan the cues in ascending slot order, so the lowest
' matching slot wins. Devicecue_Update places unassigned cues in the lowest free slot, and
' Slot_Delete closes the gap that a removal leaves. Shared factory methods build either an empty
' cue or a randomly filled cue for a device; random cues get their slot from a scenes object,
' which records each new claim there. Validation and status reports go through the inherited
' message stack.
Imports System.Xml.Serialization

<XmlRoot("DeviceCues")>
Public Class clsDeviceCues
    Inherits djslBase

    ''' <summary>
    ''' Declares the placement members a positioned output cue carries: location, size, stacking
    ''' order and drift.
    ''' </summary>
    Interface IOutputCue
        Property Drift As Integer
        Property Point As Point
        Property Size As Size
        Property ZOrder As Integer
    End Interface

    Public Const SEPCHAR As Char = "|"c

    ''' <summary>
    ''' Keyed by slot number. Because the dictionary is sorted, values enumerate in ascending slot
    ''' order, which orders the serialized array and decides which cue a name search finds first.
    ''' </summary>
    Private _deviceCues As SortedDictionary(Of Integer, clsDeviceCue)

    ''' <summary>
    ''' Slots run from 1 to MAXCUES. The value 0 means unassigned, and the slot helpers also return
    ''' it for "none found".
    ''' </summary>
    Public Const MAXCUES As Integer = 12

    ''' <summary>
    ''' A single shared generator serves every random pick, so all values come from one sequence
    ''' instead of from separate instances.
    ''' </summary>
    Private Shared _rnd As New Random()

    ''' <summary>
    ''' The dictionary must exist before deserialization calls the DeviceCues setter, because that
    ''' setter calls Clear without checking for Nothing.
    ''' </summary>
    Sub New()
        _deviceCues = New SortedDictionary(Of Integer, clsDeviceCue)()
        _deviceCues = New SortedDictionary(Of Integer, clsDeviceCue)()
    End Sub

    <XmlIgnore>
    Default Public ReadOnly Property ContainsDevice(devicename As String) As Boolean
        Get
            ' True when a cue in any slot names this device.
            Return _deviceCues.Values.Any(Function(c) c.DeviceName = devicename)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property ContainsDeviceType(devtype As clsDeviceControl.clsDevices.clsDevice.eDeviceType, devicecontrol As clsDeviceControl) As Boolean
        Get
            ' Devices(name) acts as an existence test here. AndAlso skips the Device(name) lookup
            ' for cues whose device is no longer defined, so those cues count as no match.
            Return _deviceCues.Values.Any(Function(c) devicecontrol.Devices(c.DeviceName) AndAlso devicecontrol.Devices.Device(c.DeviceName).DeviceType = devtype)
        End Get
    End Property

    Public _
        ReadOnly Property DevicecueByDeviceName(devicename As String) As clsDeviceCue
        Get
            ' Returns the cue in the lowest slot that names the device, or Nothing when no cue
            ' does.
            Return _deviceCues.Values.FirstOrDefault(Function(c) c.DeviceName = devicename)
        End Get
    End Property

    Public ReadOnly Property DevicecueBySlot(slot As Integer) As clsDeviceCue
        Get
            ' Checking first avoids the exception the indexer throws for a missing key, so an
            ' empty slot yields Nothing.
            If _deviceCues.ContainsKey(slot) Then
                Return _deviceCues(slot)
            End If

            Return Nothing
        End Get
    End Property

    <XmlElement("AudioCue", GetType(clsAudioCue)),
     XmlElement("CameraCue", GetType(clsCameraCue)),
     XmlElement("ChordCue", GetType(clsChordCue)),
     XmlElement("DMXCue", GetType(clsDMXCue)),
     XmlElement("DMXSDCue", GetType(clsDMXSDCue)),
     XmlElement("DMXSettingCue", GetType(clsDMXSettingCue)),
     XmlElement("HeliosCue", GetType(clsHeliosCue)),
     XmlElement("SceneCue", GetType(clsSceneCue)),
     XmlElement("SlotCue", GetType(clsSlotCue)),
     XmlElement("StillCue", GetType(clsStillCue)),
     XmlElement("SlideCue", GetType(clsSlideCue)),
     XmlElement("USBRelay4Cue", GetType(clsUSBRelay4Cue)),
     XmlElement("USBRelay8Cue", GetType(clsUSBRelay8Cue)),
     XmlElement("WMPCue", GetType(clsWMPCue))
    >
    Public Property DeviceCues As clsDeviceCue()
        Get
            ' Returns an empty array rather than Nothing, so callers and the serializer can loop
            ' over it without a check.
            If _deviceCues Is Nothing Then Return Array.Empty(Of clsDeviceCue)()

            ' The result is a new array in slot order. Resizing it does not change the dictionary,
            ' but its elements are the stored cue objects themselves.
            Return _deviceCues.Values.ToArray()
        End Get
        Set

            ' The setter replaces the whole content. Each cue is keyed by its own Slot, so with
            ' duplicate Slot values the later cue wins. Nothing entries are skipped, and a cue
            ' with Slot 0 is kept under key 0 rather than given a free slot.
            _deviceCues.Clear()
            If Value IsNot Nothing Then
                For Each dc In Value
                    If dc IsNot Nothing Then
                        Me._deviceCues(dc.Slot) = dc
                    End If
                Next
            End If
        End Set
    End Property

    <XmlIgnore>
    Public ReadOnly Property Empty As Boolean
        Get
            Return _deviceCues.Count = 0
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsValid(devicecontrol As clsDeviceControl) As Boolean
        Get
            ' FlushStack runs before any push, so the AddCount test at the end reflects only
            ' messages from this check.
            FlushStack()
            If Me._deviceCues Is Nothing Then
                Push("DeviceCues dictionary is null.", djslMessage.eSeverity.msWarn)
                Return False
            End If

            For Each dc In _deviceCues.Values
                ' A cue whose device is undefined gets a warning and is not validated further.
                ' Otherwise the cue validates itself, and its own messages are copied in at info
                ' severity.
                If Not devicecontrol.Devices(dc.DeviceName) Then
                    Push("Device '" & dc.DeviceName & "' is not defined in DeviceControl.", djslMessage.eSeverity.msWarn)
                ElseIf Not dc.IsValid(devicecontrol) Then
                    Stack.Push(dc.Stack, djslMessage.eSeverity.msInfo)
                End If
            Next
            ' Any added message makes the result False, whatever its severity. For example, three
            ' cues with one undefined device add one warning, so the result is False.
            Return Stack.AddCount = 0

        End Get
    End Property

    Public ReadOnly Property SlotExists(slot As Integer) As Boolean
        Get
            Return _deviceCues.ContainsKey(slot)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property Status As djslStack
        Get
            ' A new stack is built on every call, so reading Status never changes the instance's
            ' own message stack.
            Dim statusStack As New djslStack()
            statusStack.Source = "DeviceCues"

            statusStack.PushSep("DeviceCues", djslStack.eSepType.maj)

            If _deviceCues.Count = 0 Then
                ' An empty set reports one status line. Otherwise each cue contributes its own
                ' status, in slot order.
                statusStack.PushStatus("empty", "True", 21)
            Else
                For Each s In _deviceCues.Values
                    statusStack.Push(s.Status, djslMessage.eSeverity.msInfo)
                Next
            End If
            Return statusStack
        End Get
    End Property

    ''' <summary>
    ''' Maps a device type to an empty cue of the matching class, with only the device name and slot
    ''' set. Types without a case return Nothing, so callers must check. clsDMXSettingCue and
    ''' clsSlotCue are never produced here.
    ''' </summary>
    Public Shared Function DevicecueCreate(device As clsDeviceControl.clsDevices.clsDevice, slot As Integer) As clsDeviceCue

        Select Case device.DeviceType
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.audio
                Return New clsAudioCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.camera
                Return New clsCameraCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.chord
                Return New clsChordCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.dmx
                Return New clsDMXCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.dmxsd
                Return New clsDMXSDCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.helios
                Return New clsHeliosCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.scene
                Return New clsSceneCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.slide
                Return New clsSlideCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.still
                Return New clsStillCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.wmp
                Return New clsWMPCue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.usbio4
                Return New clsUSBRelay4Cue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.usbio8
                Return New clsUSBRelay8Cue() With {.DeviceName = device.DeviceName, .Slot = slot}
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function DevicecueExists(Of T As clsDeviceCue)() As Boolean
        ' OfType also matches subclasses of T, so asking for a base cue type is true for any
        ' derived cue.
        Return _deviceCues.Values.OfType(Of T)().Any()
    End Function

    Public Function DevicecueOfByDeviceName(Of T As clsDeviceCue)(deviceName As String) As T
        For Each deviceCue In _deviceCues.Values
            ' Returns the first cue in slot order that has both the name and a type assignable to
            ' T. Otherwise the result is Nothing.
            If deviceCue.DeviceName = deviceName AndAlso TypeOf deviceCue Is T Then
                Return DirectCast(deviceCue, T)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the selector to each cue in slot order. A selector can skip a cue by returning
    ''' Nothing, because such results are dropped.
    ''' </summary>
    Public Function DevicecuesOf(Of T)(selector As Func(Of clsDeviceCue, T)) As T()
        Dim results As New List(Of T)()

        For Each deviceCue In _deviceCues.Values
            Dim selected As T = selector(deviceCue)
            If selected IsNot Nothing Then
                results.Add(selected)
            End If
        Next

        Return results.ToArray()
    End Function

    ''' <summary>
    ''' Builds a new cue set for up to count distinct devices, each chosen at random.
    ''' </summary>
    Public Shared Function Devicecues_Random(count As Integer, dc As clsDeviceControl, scenes As clsScenes) As clsDeviceCues
        Dim res As New clsDeviceCues()

        Dim devices As New List(Of clsDeviceControl.clsDevices.clsDevice)()
        For Each device As clsDeviceControl.clsDevices.clsDevice In dc.Devices
            devices.Add(device)
        Next

        ' The count is clamped to the number of devices: with 5 devices and count 8, all 5 are
        ' used, in random order. A count of zero or less returns an empty set.
        If count > devices.Count Then count = devices.Count
        If count <= 0 Then Return res

        ' Sorting by fresh GUIDs shuffles the list, and Take then keeps the first count devices,
        ' so no device is picked twice.
        Dim rndDevices As List(Of clsDeviceControl.clsDevices.clsDevice) = devices.OrderBy(Function(x) Guid.NewGuid()).Take(count).ToList()

        For Each device As clsDeviceControl.clsDevices.clsDevice In rndDevices
            ' The result can be Nothing, when the device type has no random case or no slot is
            ' free. Such devices are left out.
            Dim randomCue As clsDeviceCue = Devicecue_Random(dc, device, scenes)
            If randomCue IsNot Nothing Then
                ' The cue already carries its slot from Devicecue_Random, so Update stores it
                ' there and overwrites any cue in that slot.
                res.Devicecue_Update(randomCue)
            End If
        Next

        Return res
    End Function

    ''' <summary>
    ''' Builds one cue for the device, with a random action and fitting random parameters, then
    ''' claims a slot for it. Types without a case, including slide, return Nothing and claim no
    ''' slot.
    ''' </summary>
    Public Shared Function Devicecue_Random(dc As clsDeviceControl, device As clsDeviceControl.clsDevices.clsDevice, scenes As clsScenes) As clsDeviceCue
        Dim res As clsDeviceCue = Nothing

        Select Case device.DeviceType
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.audio
                Dim ac As New clsAudioCue
                ac.Action = GetRandomEnumExcludingNone(Of clsAudioCue.eAudioAction)()
                ' Action is tested as flags: a file and a volume are set only when the action
                ' includes the Play or Loop bit. The volume runs from 50 to 100, because the upper
                ' bound of Next is exclusive.
                If (ac.Action And (clsAudioCue.eAudioAction.Play Or clsAudioCue.eAudioAction.Loop)) <> 0 Then
                    ac.File = dc.SupportFiles.PickRandom(dc.SupportFiles.AudioFiles)
                    ac.Volume = _rnd.Next(50, 101)
                End If
                res = ac

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.camera
                Dim cc As New clsCameraCue
                cc.Action = GetRandomEnumExcludingNone(Of clsCameraCue.eCameraAction)()
                ' Only Show and Ready get a camera name and geometry. Next(1, 5) gives a suffix
                ' from 1 to 4.
                If (cc.Action = clsCameraCue.eCameraAction.Show OrElse cc.Action = clsCameraCue.eCameraAction.Ready) Then
                    cc.CameraName = "Camera_" & _rnd.Next(1, 5).ToString
                    ' Location is 0 to 99 on each axis, size is 100 to 499, and drift and z-order
                    ' are 0 to 9.
                    cc.Point = New Point(_rnd.Next(0, 100), _rnd.Next(0, 100))
                    cc.Size = New Size(_rnd.Next(100, 500), _rnd.Next(100, 500))
                    cc.Drift = _rnd.Next(0, 10)
                    cc.ZOrder = _rnd.Next(0, 10)
                End If
                res = cc

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.chord
                ' A chord cue is always Show, with one of the 13 listed chord names and a note
                ' text built from that name.
                Dim crd As New clsChordCue With {.Action = clsChordCue.eChordAction.show}
                Dim chords As String() = New String() {"A", "Am", "B", "Bm", "C", "D", "Dm", "E", "Em", "F", "G", "G7", "Cmaj7"}
                crd.Chord = chords(_rnd.Next(chords.Length))
                crd.Notes = "Notes for " & crd.Chord
                res = crd

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.dmx
                ' An even choice between a cue with raw channel values and a cue that points to a
                ' settings file.
                If _rnd.Next(0, 2) = 0 Then
                    'Generate a DMX string cue
                    Dim dmxStr As New clsDMXCue With {.Action = clsDMXCue.eDMXAction.Show}

                    Dim values As New List(Of String)()
                    ' Makes one value from 0 to 255 per channel, joined by commas. Three channels
                    ' could give "12,255,0", and zero channels give an empty string.
                    For i As Integer = 1 To device.Channels.ChannelCount
                        values.Add(_rnd.Next(0, 256).ToString())
                    Next

                    dmxStr.DMXString = String.Join(",", values)
                    res = dmxStr
                Else
                    ' Generate a DMXSetting cue by selecting a random .json file
                    Dim setting As New clsDMXSettingCue() With {.Action = clsDMXSettingCue.eDMXSettingAction.Display}

                    Dim prefix As String = device.DeviceName & "."
                    ' The device name plus a dot is passed to PickRandom as a prefix for the
                    ' settings file names.
                    Dim selectedFile As String = dc.SupportFiles.PickRandom(dc.SupportFiles.DMXSettingsFiles(), prefix)

                    If Not String.IsNullOrEmpty(selectedFile) Then
                        ' Substring drops as many leading characters as the prefix has. For device
                        ' Dimmer1, a pick of Dimmer1.warm.json stores warm.json.
                        setting.File = selectedFile.Substring(prefix.Length)
                    Else
                        ' No file found, default to Stop action
                        setting.Action = clsDMXSettingCue.eDMXSettingAction.Stop
                    End If

                    res = setting
                End If

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.dmxsd
                ' Three equal cases: raw channel values, a settings file, or an SD file cue.
                Select Case _rnd.Next(0, 3)
                    Case 0
                        ' Generate a DMX string cue
                        Dim dmxStr As New clsDMXCue With {.Action = clsDMXCue.eDMXAction.Show}

                        Dim values As New List(Of String)()
                        For i As Integer = 1 To device.Channels.ChannelCount
                            values.Add(_rnd.Next(0, 256).ToString())
                        Next

                        dmxStr.DMXString = String.Join(",", values)
                        res = dmxStr
                    Case 1
                        ' Generate a DMXSetting cue by selecting a random .json file
                        Dim setting As New clsDMXSettingCue() With {.Action = clsDMXSettingCue.eDMXSettingAction.Display}

                        Dim prefix As String = device.DeviceName & "."
                        Dim selectedFile As String = dc.SupportFiles.PickRandom(dc.SupportFiles.DMXSettingsFiles(), prefix)

                        If Not String.IsNullOrEmpty(selectedFile) Then
                            setting.File = selectedFile.Substring(prefix.Length)
                        Else
                            ' No file found, default to Stop action
                            setting.Action = clsDMXSettingCue.eDMXSettingAction.Stop
                        End If

                        res = setting
                    Case Else
                        Dim dmxsd As New clsDMXSDCue With {.Action = clsDMXSDCue.eDMXSDAction.Display}
                        dmxsd.ILDAFile = dc.SupportFiles.PickRandom(dc.SupportFiles.SDFiles)
                        ' When no SD file is picked, one of two fixed file names is chosen at even
                        ' odds, so the cue always has a file.
                        If String.IsNullOrEmpty(dmxsd.ILDAFile) Then
                            Select Case _rnd.Next(0, 2)
                                Case 0
                                    dmxsd.ILDAFile = "logo.smart.ild"
                                Case Else
                                    dmxsd.ILDAFile = "default.ild"
                            End Select
                        End If
                        res = dmxsd
                End Select
            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.helios

                Dim hc As New clsHeliosCue With {.Action = GetRandomEnumExcludingNone(Of clsHeliosCue.eHeliosAction)}
                ' A config file is picked only for Show. Other actions leave it unset.
                If hc.Action = clsHeliosCue.eHeliosAction.Show Then
                    hc.ConfigFile = dc.SupportFiles.PickRandom(dc.SupportFiles.HeliosFiles)
                End If
                res = hc

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.scene
                ' A scene cue is always Show, with a randomly picked scene file.
                res = New clsSceneCue With {.Action = clsSceneCue.eSceneAction.Show, .File = dc.SupportFiles.PickRandom(dc.SupportFiles.SceneFiles)}

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.still
                Dim sc As New clsStillCue()
                sc.Action = GetRandomEnumExcludingNone(Of clsStillCue.eStillAction)()
                ' Only Show gets a file and geometry: location 0 to 49, size 200 to 799, z-order 0
                ' to 4.
                If sc.Action = clsStillCue.eStillAction.Show Then
                    sc.File = dc.SupportFiles.PickRandom(dc.SupportFiles.StillFiles)
                    sc.Point = New Point(_rnd.Next(0, 50), _rnd.Next(0, 50))
                    sc.Size = New Size(_rnd.Next(200, 800), _rnd.Next(200, 800))
                    sc.ZOrder = _rnd.Next(0, 5)
                End If
                res = sc

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.wmp
                Dim wc As New clsWMPCue()
                wc.Action = GetRandomEnumExcludingNone(Of clsWMPCue.eWMPAction)()
                ' Load, Play or Loop, tested as flags, gets a file, a volume from 50 to 100, and a
                ' full 1920 by 1080 frame at the origin.
                If (wc.Action And (clsWMPCue.eWMPAction.Load Or clsWMPCue.eWMPAction.Play Or clsWMPCue.eWMPAction.Loop)) <> 0 Then
                    wc.File = dc.SupportFiles.PickRandom(dc.SupportFiles.WMPFiles)
                    wc.Volume = _rnd.Next(50, 101)
                    wc.Point = New Point(0, 0)
                    wc.Size = New Size(1920, 1080)
                End If
                res = wc

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.usbio4
                ' Next(2) returns 0 or 1, so each switch is on with probability one half.
                res = New clsUSBRelay4Cue With {.Action = clsUSBRelay4Cue.eUSB4Action.Show,
                                                .SW1 = _rnd.Next(2) = 1,
                                                .SW2 = _rnd.Next(2) = 1,
                                                .SW3 = _rnd.Next(2) = 1,
                                                .SW4 = _rnd.Next(2) = 1}

            Case clsDeviceControl.clsDevices.clsDevice.eDeviceType.usbio8
                res = New clsUSBRelay8Cue With {.Action = clsUSBRelay8Cue.eUSB8Action.Show,
                                                .SW1 = _rnd.Next(2) = 1,
                                                .SW2 = _rnd.Next(2) = 1,
                                                .SW3 = _rnd.Next(2) = 1,
                                                .SW4 = _rnd.Next(2) = 1,
                                                .SW5 = _rnd.Next(2) = 1,
                                                .SW6 = _rnd.Next(2) = 1,
                                                .SW7 = _rnd.Next(2) = 1,
                                                .SW8 = _rnd.Next(2) = 1
                                                }
        End Select

        If res IsNot Nothing Then
            ' The slot is taken only for a built cue. With no slot left, no cue is built for
            ' this device.
            Dim slot As Integer = SlotRandom(scenes, device.DeviceName)
            ' A zero slot means no slot is free in the scenes, so the built cue is dropped.
            If slot = 0 Then Return Nothing
            ' None of the branches above sets the name or slot, so both are filled in here for
            ' whichever cue was built.
            res.DeviceName = device.DeviceName
            res.Slot = slot
        End If
        Return res
    End Function

    Public Sub Devicecue_Remove(devicecue As clsDeviceCue)
        ' Nothing is ignored.
        If devicecue Is Nothing Then Return

        ' Fast path: remove the cue at its own slot when that slot still holds the same device.
        ' Otherwise the loop below finds the device by name, which also covers a stale Slot value.
        If _deviceCues.ContainsKey(devicecue.Slot) Then
            If _deviceCues(devicecue.Slot).DeviceName = devicecue.DeviceName Then
                _deviceCues.Remove(devicecue.Slot)
                Return
            End If
        End If

        Dim slotKey As Integer = -1
        ' Only the lowest slot naming the device is removed. The key is recorded and removed after
        ' the loop, because changing the dictionary while enumerating it throws.
        For Each kvp As KeyValuePair(Of Integer, clsDeviceCue) In _deviceCues
            If kvp.Value.DeviceName = devicecue.DeviceName Then
                slotKey = kvp.Key
                Exit For
            End If
        Next

        If slotKey <> -1 Then
            _deviceCues.Remove(slotKey)
        End If
    End Sub

    Public Sub Devicecue_RemoveByDevicename(devicename As String)
        Dim slotKey As Integer = -1
        ' Removes only the lowest slot for this name, even if other slots name the same device. As
        ' above, removal waits until the loop ends.
        For Each kvp As KeyValuePair(Of Integer, clsDeviceCue) In _deviceCues
            If kvp.Value.DeviceName = devicename Then
                slotKey = kvp.Key
                Exit For
            End If
        Next

        If slotKey <> -1 Then
            _deviceCues.Remove(slotKey)
        End If
    End Sub

    ''' <summary>
    ''' A Slot of 0 means unassigned, and the cue is given the lowest free slot by changing the
    ''' passed object. An occupied slot is overwritten whatever device held it. When all twelve
    ''' slots are taken, SlotNextAvail returns 0 and the cue is not stored.
    ''' </summary>
    Public Sub Devicecue_Update(devicecue As clsDeviceCue)
        If devicecue IsNot Nothing Then
            ' This changes the caller's object. With slots 1, 2 and 4 taken, a cue with Slot 0
            ' becomes Slot 3.
            If devicecue.Slot = 0 Then devicecue.Slot = SlotNextAvail()
            If devicecue.Slot = 0 Then Exit Sub
            ' Both branches end with the cue stored under its slot, replacing whatever was there.
            If _deviceCues.ContainsKey(devicecue.Slot) Then
                _deviceCues(devicecue.Slot) = devicecue
            Else
                _deviceCues.Add(devicecue.Slot, devicecue)
            End If
        End If
    End Sub

    Public Function DeviceNameBySlot(slot As Integer) As String
        ' An empty slot gives an empty string, not Nothing.
        Dim res As String = String.Empty

        Dim dc As clsDeviceCue = Me.DevicecueBySlot(slot)

        If dc IsNot Nothing Then
            res = dc.DeviceName
        End If

        Return res
    End Function

    Public Function GetEnumerator() As IEnumerator
        ' Yields the cues in ascending slot order through the non-generic enumerator, so items
        ' arrive as Object.
        Return _deviceCues.Values.GetEnumerator()
    End Function

    Private Shared Function GetRandomEnum(Of T)() As T
        ' Picks uniformly among the declared values, including any member named None.
        Dim values As Array = System.Enum.GetValues(GetType(T))
        Return CType(values.GetValue(_rnd.[Next](values.Length)), T)
    End Function

    Private Shared Function GetRandomEnumExcludingNone(Of T)() As T
        ' Members are excluded by name, ignoring case, so only a member literally named None is
        ' skipped. Only declared members are returned, never combined flag values.
        Dim enumValues As IEnumerable(Of T) = [Enum].GetValues(GetType(T)).Cast(Of T)()
        Dim validValues As T() =
        enumValues.Where(Function(e) e.ToString().ToLower() <> "none").ToArray()

        ' When every member is named None, the first declared value is returned instead.
        If validValues.Length = 0 Then
            Return CType([Enum].GetValues(GetType(T)).GetValue(0), T)
        End If

        ' Example: for members None, Play, Stop and Loop, each of the last three has probability
        ' one third.
        Return validValues(_rnd.Next(validValues.Length))
    End Function

    Public Function SlotByDeviceName(deviceName As String) As Integer
        ' Returns the lowest slot holding the device, or 0 when none does, which matches the
        ' unassigned meaning of 0.
        For Each kvp As KeyValuePair(Of Integer, clsDeviceCue) In _deviceCues
            If kvp.Value.DeviceName = deviceName Then
                Return kvp.Key
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Finds a slot for the device using the scenes' slot map, claiming and recording a new slot
    ''' when needed. Returns 0 when all twelve slots are in use.
    ''' </summary>
    Private Shared Function SlotRandom(scenes As clsScenes, deviceName As String) As Integer

        For i As Integer = 1 To MAXCUES
            ' This loop runs before the free-slot search, so a device that already has a slot in
            ' the scenes keeps it.
            If scenes.DeviceNamebySlot(i) = deviceName Then
                Return i
            End If
        Next

        Dim slot As Integer = 0
        For i As Integer = 1 To MAXCUES
            ' Otherwise the lowest slot with no device name is taken. For example, with slots 1 to
            ' 3 held by other devices, the device gets slot 4.
            If String.IsNullOrEmpty(scenes.DeviceNamebySlot(i)) Then
                slot = i
                Exit For
            End If
        Next

        If slot > 0 Then
            Dim sc As New clsSlotCue() With {.DeviceName = deviceName, .Slot = slot}
            ' The claim is stored as a slot cue in the scenes entry keyed -3.0, overwriting
            ' whatever cue that entry held in the slot.
            scenes.ScenesEntries(-3.0).DeviceCues.Devicecue_Update(sc)
        End If

        Return slot
    End Function

    ''' <summary>
    ''' Removes a slot and moves every higher cue down by one. With cues at 1, 3 and 5, deleting 3
    ''' leaves 1 and 4. Deleting the empty slot 2 instead leaves 1, 2 and 4.
    ''' </summary>
    Public Sub Slot_Delete(targetSlot As Integer)
        If _deviceCues.ContainsKey(targetSlot) Then
            _deviceCues.Remove(targetSlot)
        End If

        Dim entries As New List(Of clsDeviceCue)()
        Dim keys As New List(Of Integer)()

        ' Affected cues are collected first, because changing the dictionary while enumerating it
        ' throws.
        For Each kvp As KeyValuePair(Of Integer, clsDeviceCue) In _deviceCues
            If kvp.Key > targetSlot Then
                keys.Add(kvp.Key)
                entries.Add(kvp.Value)
            End If
        Next

        For Each key As Integer In keys
            _deviceCues.Remove(key)
        Next

        ' Every key above the target has been removed, and the target is free, so each new key
        ' Slot - 1 is unused and Add cannot collide. Each cue's own Slot changes to match its new
        ' key.
        For Each entry As clsDeviceCue In entries
            entry.Slot -= 1
            _deviceCues.Add(entry.Slot, entry)
        Next

    End Sub

    ''' <summary>
    ''' Returns the lowest slot from 1 to MAXCUES with no cue, or 0 when all are taken. Key 0 is
    ''' never checked.
    ''' </summary>
    Public Function SlotNextAvail() As Integer
        For slot As Integer = 1 To MAXCUES
            If Not _deviceCues.ContainsKey(slot) Then
                Return slot
            End If
        Next
        Return 0
    End Function

End Class
