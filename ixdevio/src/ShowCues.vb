''' <summary>
''' Keeps one show's cues in a sorted dictionary keyed by slot number, where slots 1 to MAXCUES are
''' assignable and 0 means unassigned. Lookups by device name scan the values in ascending slot
''' order, so the lowest matching slot wins. The DeviceCues array property is the XML serializer's
''' view of the dictionary: reading flattens it in slot order, and writing rebuilds it from each
''' cue's Slot. Devicecue_Update fills in a free slot, and Slot_Delete renumbers later cues down by
''' one. Status and Validate walk the cues in slot order and gather their messages into this
''' object's message store.
''' </summary>
<Xml.Serialization.XmlRoot("ShowCues")>
Public Class ShowCues
    Inherits lorvitroXMLBase
    Public Const SEPCHAR As Char = "|"c
    ''' <summary>
    ''' Upper bound of the slot range 1..MAXCUES searched by SlotNextAvail and SlotRandom.
    ''' </summary>
    Public Const MAXCUES As Integer = 12
    Public Const XMLHEADER = "ShowCues"

    ''' <summary>
    ''' Shared, so every call to the random-enum helpers draws from one generator.
    ''' </summary>
    Private Shared ReadOnly _rnd As New Random()
    ''' <summary>
    ''' The SortedDictionary keeps keys ascending, which gives every Values loop, and the DeviceCues
    ''' array, slot order.
    ''' </summary>
    Private _deviceCues As New SortedDictionary(Of Integer, ShowCue)

    Public Sub New()
        _deviceCues = New SortedDictionary(Of Integer, ShowCue)
    End Sub
    ''' <summary>
    ''' Default property, so showCues("name") tests whether any stored cue has that device name.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Default Public ReadOnly Property ContainsDevice(devicename As String) As Boolean
        Get
            Return (_deviceCues.Values.Any(Function(c) c.DeviceName = devicename))
        End Get
    End Property
    Public ReadOnly Property ContainsDeviceType(devtype As Device.eDeviceType, showrepository As ShowRepository) As Boolean
        Get

        End Get
    End Property
    Public ReadOnly Property DevicecueByDeviceName(devicename As String) As ShowCue
        Get
            ' Because values come in slot order, a name held by several cues yields the one in the
            ' lowest slot; Nothing if none matches.
            Return (From c As ShowCue In _deviceCues.Values Where c.DeviceName = devicename).FirstOrDefault
        End Get
    End Property
    Public ReadOnly Property DevicecueBySlot(slot As Integer) As ShowCue
        Get
            If _deviceCues.ContainsKey(slot) Then
                Return (_deviceCues(slot))
            Else
                Return (Nothing)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each XmlElement name maps one concrete cue class, so the serializer writes and reads the
    ''' right subtype for each array element.
    ''' </summary>
    <Xml.Serialization.XmlElement("AudioCue", GetType(AudioCue)), Xml.Serialization.XmlElement("CameraCue", GetType(CameraCue)), Xml.Serialization.XmlElement("ChordCue", GetType(ChordCue)), Xml.Serialization.XmlElement("DMXCue", GetType(DMXCue)), Xml.Serialization.XmlElement("DMXSDCue", GetType(DMXSDCue)), Xml.Serialization.XmlElement("HeliosCue", GetType(HeliosCue)), Xml.Serialization.XmlElement("SlotCue", GetType(SlotCue)), Xml.Serialization.XmlElement("StillCue", GetType(StillCue)), Xml.Serialization.XmlElement("SlideCue", GetType(SlideCue)), Xml.Serialization.XmlElement("USBRelay4Cue", GetType(USBRelay4Cue)), Xml.Serialization.XmlElement("USBRelay8Cue", GetType(USBRelay8Cue)), Xml.Serialization.XmlElement("WMPCue", GetType(WMPCue))>
    Public Property DeviceCues As ShowCue()
        Get
            If IsNothing(_deviceCues) Then
                Return ({})
            Else
                Return (_deviceCues.Values.ToArray)
            End If
        End Get
        Set(value As ShowCue())
            ' The setter replaces the whole collection. Null elements are skipped, and a later cue
            ' with the same Slot overwrites an earlier one. Unlike Devicecue_Update, there is no
            ' slot check here, so a cue with Slot 0 is kept under key 0.
            _deviceCues.Clear()
            If Not IsNothing(value) Then
                For Each _dc In value
                    If Not IsNothing(_dc) Then
                        _deviceCues(_dc.Slot) = _dc
                    End If
                Next
            End If
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property Empty As Boolean
        Get
            Return (_deviceCues.Count = 0)
        End Get
    End Property
    Public ReadOnly Property SlotExists(slot As Integer) As Boolean
        Get
            Return (_deviceCues.ContainsKey(slot))
        End Get
    End Property
    Public Shared Function DevicecueCreate(device As Device, slot As Integer) As ShowCue
        ' Maps each known device type to its cue class, stamped with the device's name and the
        ' given slot; an unmatched type returns Nothing.
        Select Case device.DeviceType
            Case Device.eDeviceType.audio : Return (New AudioCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.camera : Return (New CameraCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.chord : Return (New ChordCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.dmx : Return (New DMXCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.dmxsd : Return (New DMXSDCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.helios : Return (New HeliosCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.slide : Return (New SlideCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.still : Return (New StillCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.wmp : Return (New WMPCue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.usbrelay4 : Return (New USBRelay4Cue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Device.eDeviceType.usbrelay8 : Return (New USBRelay8Cue() With {.DeviceName = device.EntityName, .Slot = slot})
            Case Else : Return (Nothing)
        End Select
    End Function

    Public Function DevicecueExists(Of T As ShowCue)() As Boolean
        Return (_deviceCues.Values.OfType(Of T).Any)
    End Function
    Public Function DevicecueOfByDeviceName(Of T As ShowCue)(deviceName As String) As T
        For Each _deviceCue In _deviceCues.Values
            ' Both name and runtime type must match, so a cue with the right name but a different
            ' subtype is passed over.
            If (_deviceCue.DeviceName = deviceName) AndAlso TypeOf _deviceCue Is T Then
                Return (_deviceCue)
            End If
        Next
        Return (Nothing)
    End Function
    ''' <summary>
    ''' Projects every cue through the selector in slot order and drops results that are Nothing.
    ''' </summary>
    Public Function DevicecuesOf(Of T)(selector As Func(Of ShowCue, T)) As T()
        Dim _result As New List(Of T)
        For Each cue In _deviceCues.Values
            Dim value = selector(cue)
            If Not value Is Nothing Then
                _result.Add(value)
            End If
        Next
        Return _result.ToArray()
    End Function
    Public Sub Devicecue_Remove(devicecue As ShowCue)
        If devicecue IsNot Nothing Then
            ' First tries the cue's own slot, but only if the cue stored there has the same device
            ' name. Otherwise it removes the lowest slot holding that name. At most one entry is
            ' removed either way.
            If _deviceCues.ContainsKey(devicecue.Slot) AndAlso _deviceCues(devicecue.Slot).DeviceName = devicecue.DeviceName Then
                _deviceCues.Remove(devicecue.Slot)
            Else
                Dim _slot As Integer = -1
                For Each _entry In _deviceCues
                    If _entry.Value.DeviceName = devicecue.DeviceName Then
                        _slot = _entry.Key
                        Exit For
                    End If
                Next
                If _slot <> -1 Then
                    _deviceCues.Remove(_slot)
                End If
            End If
        End If
    End Sub
    Public Sub Devicecue_RemoveByDevicename(devicename As String)
        Dim _slot As Integer = -1
        ' The search stops at the first match, so only the lowest-slot cue for this name is
        ' removed.
        For Each _entry In _deviceCues
            If _entry.Value.DeviceName = devicename Then
                _slot = _entry.Key
                Exit For
            End If
        Next
        If _slot <> -1 Then
            _deviceCues.Remove(_slot)
        End If
    End Sub
    Public Sub Devicecue_Update(devicecue As ShowCue)
        If devicecue IsNot Nothing Then
            ' Slot 0 means unassigned. SlotNextAvail returns 0 when all twelve slots are
            ' taken, and then the cue is not stored.
            If devicecue.Slot = 0 Then
                devicecue.Slot = SlotNextAvail()
            End If
            ' Still 0 here means SlotNextAvail found every slot from 1 to MAXCUES filled.
            If devicecue.Slot = 0 Then Exit Sub
            ' An existing slot is overwritten, so updating a cue with a known slot replaces
            ' whatever cue was there.
            If _deviceCues.ContainsKey(devicecue.Slot) Then
                _deviceCues(devicecue.Slot) = devicecue
            Else
                _deviceCues.Add(devicecue.Slot, devicecue)
            End If
        End If
    End Sub
    Public Function DeviceNameBySlot(slot As Integer) As String
        ' An empty string, not Nothing, signals an empty slot.
        Dim _name As String = String.Empty
        Dim _devicecue = DevicecueBySlot(slot)
        If Not IsNothing(_devicecue) Then
            _name = _devicecue.DeviceName
        End If
        Return (_name)
    End Function
    Public Function GetEnumerator() As IEnumerator
        Return (_deviceCues.Values.GetEnumerator)
    End Function
    Private Shared Function GetRandomEnum(Of T)() As T
        Dim Arr As Array = [Enum].GetValues(GetType(T))
        Return CType(Arr.GetValue(_rnd.Next(Arr.Length)), T)
    End Function
    Private Shared Function GetRandomEnumExcludingNone(Of T)() As T
        ' Enum members are compared by lower-cased name, so any member spelled "None" in any case
        ' is excluded. If nothing remains, the first declared value is returned instead.
        Dim _vals As T() = [Enum].GetValues(GetType(T)).Cast(Of T).Where(Function(devtype) devtype.ToString.ToLower <> "none").ToArray
        If _vals.Length = 0 Then
            Return ([Enum].GetValues(GetType(T)).GetValue(0))
        End If
        Return (_vals(_rnd.Next(_vals.Length)))
    End Function
    Public Function SlotByDeviceName(deviceName As String) As Integer
        For Each _entry In _deviceCues
            If _entry.Value.DeviceName = deviceName Then
                Return (_entry.Key)
            End If
        Next
        ' Returns 0 for a missing name, matching the unassigned-slot convention.
        Return (0)
    End Function

    Public Function SlotNextAvail() As Integer
        ' Returns the lowest free slot. For example, with 1, 2 and 4 taken it returns 3; with all
        ' twelve taken it returns 0.
        For _slot As Integer = 1 To MAXCUES
            If Not _deviceCues.ContainsKey(_slot) Then
                Return (_slot)
            End If
        Next
        Return (0)
    End Function
    Private Shared Function SlotRandom(scenes As Scenes, deviceName As String) As Integer
        ' A slot already showing this device name in the scenes is reused as is.
        For _slot As Integer = 1 To MAXCUES
            If scenes.DeviceNamebySlot(_slot) = deviceName Then
                Return (_slot)
            End If
        Next

        Dim _availslot As Integer = 0
        ' Otherwise it takes the first slot with an empty name and records a SlotCue there through
        ' Devicecue_Update on the entry at key -3. It returns 0, with nothing recorded, when no
        ' slot is free.
        For _slot As Integer = 1 To MAXCUES
            If String.IsNullOrEmpty(scenes.DeviceNamebySlot(_slot)) Then
                _availslot = _slot
                Exit For
            End If
        Next

        If _availslot > 0 Then
            Dim _cue As New SlotCue With {.DeviceName = deviceName, .Slot = _availslot}
            scenes.ScenesEntries(-3).ShowCues.Devicecue_Update(_cue)
        End If
        Return (_availslot)
    End Function
    Public Sub Slot_Delete(targetSlot As Integer)
        ' Higher slots shift down even when targetSlot itself holds no cue.
        If _deviceCues.ContainsKey(targetSlot) Then
            _deviceCues.Remove(targetSlot)
        End If
        Dim _toremoveCues As New List(Of ShowCue)
        Dim _toremoveSlots As New List(Of Integer)
        ' Cues are collected first, because a SortedDictionary cannot be changed while it is being
        ' enumerated.
        For Each _pair In _deviceCues
            If _pair.Key > targetSlot Then
                _toremoveSlots.Add(_pair.Key)
                _toremoveCues.Add(_pair.Value)
            End If
        Next
        ' All shifted keys are removed before any are re-added. Re-adding one by one would
        ' otherwise collide: cue 4 moving to 3 while 3 is still present would make Add throw.
        For Each _slot In _toremoveSlots
            _deviceCues.Remove(_slot)
        Next
        For Each _removecue In _toremoveCues
            With _removecue
                ' Example: with slots 1, 2, 3 and 5, deleting 2 leaves 1, 2 (formerly 3) and 4
                ' (formerly 5). Gaps above the deleted slot are kept, just shifted down.
                .Slot -= 1
                _deviceCues.Add(_removecue.Slot, _removecue)
            End With
        Next
    End Sub
    <Xml.Serialization.XmlIgnore()> Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim _status As lorvitroMessages = StatusMessages(Me.GetType.Name)
            ' An empty collection reports a single titled "None" line. Otherwise a separator comes
            ' first, then the base status, then each cue's status in slot order.
            If _deviceCues.Count = 0 Then
                _status.StoreTitled(XMLHEADER, "None", "Status")
            Else
                _status.StoreSep($"{Me.GetType.Name}", "Status")
                _status.Store(MyBase.Status)

                For Each _cue In _deviceCues.Values
                    _status.Store(_cue.Status)
                Next
            End If
            Return (_status)
        End Get
    End Property
    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim _msgs As lorvitroMessages = ValidationMessages(Me.GetType.Name)
        Dim _valid As Boolean = False
        ' Any validate type other than Shallow or Deep leaves _valid False.
        Select Case validatetype
            Case eValidateType.Shallow
                _valid = True
                ' Shallow validation treats an empty collection as a failure; Deep validation
                ' passes when there are no cues.
                If _deviceCues.Count = 0 Then
                    _valid = False
                    _msgs.Store("no device cues, failed shallow validation", "Validate")
                Else
                    For Each _dc In _deviceCues.Values
                        If Not _dc.Validate(validatetype) Then
                            _valid = False
                            _msgs.Store($"cue {_dc.DeviceName} failed shallow validation", "Validate")
                            _msgs.Store(_dc.lorvitroMessages)
                        End If
                    Next
                End If

            Case eValidateType.Deep
                _valid = True
                For Each _dc In _deviceCues.Values
                    If Not _dc.Validate(validatetype) Then
                        _valid = False
                        _msgs.Store($"cue {_dc.DeviceName} failed deep validation", "Validate")
                        _msgs.Store(_dc.lorvitroMessages)
                    End If
                Next
        End Select
        ' Existing messages are replaced only on failure; a successful validation leaves them
        ' untouched.
        If Not _valid Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Store(_msgs)
        End If
        Return (_valid)
    End Function
    ''' <summary>
    ''' Nested contract for types exposing a read/write clsLayout.
    ''' </summary>
    Public Interface ILayOut
        Property Layout As clsLayout
    End Interface
End Class
