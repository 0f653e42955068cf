Option Strict On
Imports System.Xml.Serialization

<XmlRoot("DeviceCues")>
Public Class clsShowCues
	Inherits djslBase

	Public Interface ILayOut
		Property Layout As clsLayout
	End Interface

	''' <summary>
	''' SEPCHAR separates fields in text built from cues.
	''' </summary>
	Public Const SEPCHAR As Char = "|"c
	''' <summary>
	''' Slot numbers run from 1 to this value.
	''' </summary>
	Public Const MAXCUES As Integer = 12

	Public Const XMLHEADER As String = "DeviceCues"
	Private _deviceCues As New SortedDictionary(Of Integer, clsDeviceCue)
	''' <summary>
	''' A single Random is shared by all random-generation calls.
	''' </summary>
	Private Shared ReadOnly _rnd As New Random()

	''' <summary>
	''' Default constructor. Initializes a new <see cref="clsShowCues"/> object.
	''' </summary>
	Public Sub New()

		_deviceCues = New SortedDictionary(Of Integer, clsDeviceCue)

	End Sub

	Protected Overrides Sub OnValidate(ByRef validatestack As djslStack)

		' Only invalid cues add a separator and their own messages.
		For Each cue As clsDeviceCue In Me
			If Not cue.IsValid Then
				validatestack.PushSep($"Cue: {cue.Title}", djslStack.eSepType.maj)
				validatestack.Push(cue.Stack, djslMessage.eSeverity.msInfo)
			End If
		Next

	End Sub

	''' <summary>
	''' Checks if a device with the specified device name exists in the cue collection.
	''' </summary>
	''' <param name="devicename">The name of the device to check for.</param>
	<XmlIgnore>
	Public ReadOnly Property ContainsDevice(devicename As String) As Boolean
		Get
			Return _deviceCues.Values.Any(Function(c) c.DeviceName = devicename)
		End Get
	End Property

	Public ReadOnly Property ContainsDeviceType(devtype As clsShowControl.clsDevice.eDeviceType, showcontrol As clsShowControl) As Boolean
		Get
			' A cue whose device name has no device file is not counted, so Device is only looked
			' up for names that exist.
			Return _deviceCues.Values.Any(Function(c) ModHelpers.ContainsDevice(showcontrol.showsupport.DeviceFiles, c.DeviceName) AndAlso ModHelpers.Device(showcontrol.showsupport.DeviceFiles, c.DeviceName).DeviceType = devtype)
		End Get
	End Property

	Public ReadOnly Property DevicecueByDeviceName(devicename As String) As clsDeviceCue
		Get
			' This returns the first match in slot order, or Nothing when there is no match.
			Return _deviceCues.Values.FirstOrDefault(Function(c) c.DeviceName = devicename)
		End Get
	End Property

	Public ReadOnly Property DevicecueBySlot(slot As Integer) As clsDeviceCue
		Get
			If _deviceCues.ContainsKey(slot) Then
				Return _deviceCues(slot)
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' Each element name maps one cue subclass for XmlSerializer. A new cue subclass needs its own
	''' entry here, or serialising a collection that holds it fails.
	''' </summary>
	<XmlElement("AudioCue", GetType(clsAudioCue)), XmlElement("CameraCue", GetType(clsCameraCue)), XmlElement("ChordCue", GetType(clsChordCue)), XmlElement("DMXCue", GetType(clsDMXCue)), XmlElement("DMXSDCue", GetType(clsDMXSDCue)), XmlElement("HeliosCue", GetType(clsHeliosCue)), XmlElement("SlotCue", GetType(clsSlotCue)), XmlElement("StillCue", GetType(clsStillCue)), XmlElement("SlideCue", GetType(clsSlideCue)), XmlElement("USBRelay4Cue", GetType(clsUSBRelay4Cue)), XmlElement("USBRelay8Cue", GetType(clsUSBRelay8Cue)), XmlElement("WMPCue", GetType(clsWMPCue))>
	Public Property DeviceCues() As clsDeviceCue()
		Get
			' A new array is returned in ascending slot order, so callers cannot change the
			' collection through it.
			Return If(_deviceCues Is Nothing, Array.Empty(Of clsDeviceCue)(), _deviceCues.Values.ToArray())
		End Get

		Set

			' Clear the existing collection before adding new cues
			_deviceCues.Clear()

			' Iterate through the provided value array and add each cue to the collection
			If Value IsNot Nothing Then
				For Each cue As clsDeviceCue In Value
					If cue IsNot Nothing Then
						' A duplicate slot keeps the last cue instead of throwing, and null
						' entries are skipped.
						_deviceCues(cue.Slot) = cue
					End If
				Next
			End If

		End Set

	End Property

	<XmlIgnore>
	Public ReadOnly Property Empty() As Boolean
		Get
			Return _deviceCues.Count = 0
		End Get
	End Property

	Public ReadOnly Property SlotExists(slot As Integer) As Boolean
		Get
			Return _deviceCues.ContainsKey(slot)
		End Get
	End Property

	<XmlIgnore>
	Public Overrides ReadOnly Property ChildStatus As djslStack
		Get
			Dim status As New djslStack With {
				.Source = XMLHEADER
			}
			status.PushSep(XMLHEADER, djslStack.eSepType.maj)

			If _deviceCues.Count = 0 Then
				status.PushStatus("empty", "True", 21)
			Else
				For Each datacue In _deviceCues.Values
					status.Push(datacue.Status, djslMessage.eSeverity.msInfo)
				Next
			End If

			Return status
		End Get
	End Property

	''' <summary>
	''' Creates a new device cue based on the provided device and slot information.
	''' </summary>
	''' <param name="device">The <see cref="clsShowControl.clsDevice"/> for which the device cue is to be created.</param>
	''' <param name="slot">The slot number associated with the device cue.</param>
	Public Shared Function DevicecueCreate(device As clsShowControl.clsDevice, slot As Integer) As clsDeviceCue
		Select Case device.DeviceType
			Case clsShowControl.clsDevice.eDeviceType.audio
				Return New clsAudioCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.camera
				Return New clsCameraCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.chord
				Return New clsChordCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.dmx
				Return New clsDMXCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.dmxsd
				Return New clsDMXSDCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.helios
				Return New clsHeliosCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.slide
				Return New clsSlideCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.still
				Return New clsStillCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.wmp
				Return New clsWMPCue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.usbio4
				Return New clsUSBRelay4Cue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case clsShowControl.clsDevice.eDeviceType.usbio8
				Return New clsUSBRelay8Cue With {.DeviceName = device.DeviceName, .Slot = slot}
			Case Else
				' Any device type without a cue class returns Nothing, so callers must check the
				' result.
				Return Nothing
		End Select
	End Function

	''' <summary>Checks if at least one device cue of the specified type exists in the cue collection.</summary>
	Public Function DevicecueExists(Of T As clsDeviceCue)() As Boolean
		Return _deviceCues.Values.OfType(Of T)().Any()
	End Function

	''' <summary>
	''' Retrieves the first device cue of the specified type and device name from the cue collection.
	''' </summary>
	''' <param name="deviceName">The name of the device for which the cue is to be retrieved.</param>
	Public Function DevicecueOfByDeviceName(Of T As clsDeviceCue)(deviceName As String) As T
		For Each cue In _deviceCues.Values
			' The type is checked before the cast, so a cue of another type with the same device
			' name is passed over instead of throwing.
			If cue.DeviceName = deviceName AndAlso TypeOf cue Is T Then
				Return CType(cue, T)
			End If
		Next

		Return Nothing
	End Function

	''' <summary>
	''' Retrieves an array of device cues from the cue collection using the provided selector function.
	''' </summary>
	''' <param name="selector">A function that selects and returns the desired device cues.</param>
	Public Function DevicecuesOf(Of T)(selector As Func(Of clsDeviceCue, T)) As T()
		Dim foundCues As New List(Of T)()

		For Each cue In _deviceCues.Values
			Dim selectedCue As T = selector(cue)

			' A selector result of Nothing is dropped, so the selector can also act as a filter.
			If selectedCue IsNot Nothing Then
				foundCues.Add(selectedCue)
			End If
		Next

		Return foundCues.ToArray()
	End Function


	''' <summary>
	''' Generates a specified number of random devicecues for a given show control configuration and set of scenes.
	''' </summary>
	''' <param name="count">The number of random devicecues to create.</param>
	''' <param name="dc">The <see cref="clsShowControl"/> object representing the show control configuration.</param>
	''' <param name="scenes">The <see cref="clsScenes"/> object representing the scenes used in the show.</param>
	Public Shared Function Devicecues_Random(count As Integer, dc As clsShowControl, scenes As clsScenes) As clsShowCues

		' Create a DeviceCues object to store the random DeviceCues.
		Dim newcues As New clsShowCues()

		' Obtain a list of all available device files.
		Dim devlist As New List(Of clsShowControl.clsDevice)()
		For Each devfile In dc.showsupport.DeviceFiles
			devlist.Add(devfile.Device)
		Next

		' Limit the count to the number of available devices.
		If count > devlist.Count Then count = devlist.Count

		' Generate random devicecues.
		If count <= 0 Then
			Return newcues
		Else

			' Generate and add random DeviceCues to the collection.
			Dim shuffledDevices = devlist.OrderBy(Function(x) Guid.NewGuid()).Take(count).ToList()
			For Each device In shuffledDevices
				Dim randcue = Devicecue_Random(dc, device, scenes)

				If randcue IsNot Nothing Then
					newcues.Devicecue_Update(randcue)
				End If
			Next

			Return newcues
		End If

	End Function

	''' <summary>
	''' Creates a random device cue based on the provided device and scenes information.
	''' </summary>
	''' <param name="dc">The <see cref="clsShowControl"/> object representing the show control configuration.</param>
	''' <param name="device">The <see cref="clsShowControl.clsDevice"/> for which the device cue is to be created.</param>
	''' <param name="scenes">The <see cref="clsScenes"/> object representing the scenes used in the show.</param>
	Public Shared Function Devicecue_Random(dc As clsShowControl, device As clsShowControl.clsDevice, scenes As clsScenes) As clsDeviceCue


		Dim newcue As clsDeviceCue = Nothing

		' The slot is retrieved only once a cue is built, so a device type with no case below
		' takes no slot.
		Dim slotnumber As Integer = 0

			Select Case device.DeviceType
				Case clsShowControl.clsDevice.eDeviceType.audio

					Dim audiocue As New clsAudioCue()
					audiocue.Action = GetRandomEnumExcludingNone(Of clsDeviceCue.eCueAction)()

					' Action is tested bitwise, so any action sharing a bit with Play or Show gets
					' a file and a volume of 50 to 100. The upper bound of Next is exclusive.
					If (audiocue.Action And (clsDeviceCue.eCueAction.Play Or clsDeviceCue.eCueAction.Show)) <> 0 Then
						audiocue.File = dc.showsupport.PickRandom(dc.showsupport.AudioFiles, "")
						audiocue.Volume = _rnd.Next(50, 101)
					End If

					newcue = audiocue

				Case clsShowControl.clsDevice.eDeviceType.camera

					Dim cameracue As New clsCameraCue()

					cameracue.Action = GetRandomEnumExcludingNone(Of clsDeviceCue.eCueAction)()

					If cameracue.Action = clsDeviceCue.eCueAction.Show OrElse cameracue.Action = clsDeviceCue.eCueAction.Ready Then
						' This gives Camera_1 to Camera_4.
						cameracue.CameraName = "Camera_" + _rnd.Next(1, 5).ToString()
						cameracue.Layout.Point = New Drawing.Point(_rnd.Next(0, 100), _rnd.Next(0, 100))
						cameracue.Layout.Size = New Drawing.Size(_rnd.Next(100, 500), _rnd.Next(100, 500))
						cameracue.Layout.Drift = _rnd.Next(0, 10)
						cameracue.Layout.ZOrder = _rnd.Next(0, 10)
					End If

					newcue = cameracue

				Case clsShowControl.clsDevice.eDeviceType.chord

					Dim chordcue As New clsChordCue()
					chordcue.Action = clsDeviceCue.eCueAction.Show

					Dim chords() As String = {"A", "Am", "B", "Bm", "C", "D", "Dm", "E", "Em", "F", "G", "G7", "Cmaj7"}
					chordcue.Chord = chords(_rnd.Next(chords.Length))
					chordcue.Notes = "Notes for " + chordcue.Chord

					newcue = chordcue

				Case clsShowControl.clsDevice.eDeviceType.dmx

					Dim channelvalues As New List(Of String)()
					' There is one value from 0 to 255 per channel, comma separated, for example
					' "12,255,0" for three channels. A ChannelCount of 0 gives an empty string.
					For i = 1 To device.Channels.ChannelCount
						channelvalues.Add(_rnd.Next(0, 256).ToString())
					Next

					newcue = New clsDMXCue() With {.Action = clsDeviceCue.eCueAction.Show, .DMXString = String.Join(",", channelvalues)}

				Case clsShowControl.clsDevice.eDeviceType.dmxsd

					' About nine times in ten a dmxsd device gets a plain clsDMXCue, otherwise a
					' clsDMXSDCue.
					If _rnd.Next(0, 10) < 9 Then
						Dim channelvalues As New List(Of String)()
						For i = 1 To device.Channels.ChannelCount
							channelvalues.Add(_rnd.Next(0, 256).ToString())
						Next

						newcue = New clsDMXCue() With {.Action = clsDeviceCue.eCueAction.Show, .DMXString = String.Join(",", channelvalues)}
					Else

						Dim dmxsdcue As New clsDMXSDCue()
						dmxsdcue.Action = clsDeviceCue.eCueAction.Show
						dmxsdcue.ILDAFile = dc.showsupport.PickRandom(dc.showsupport.SDILDAs, "")
						' The fallback name is used when PickRandom returns an empty string.
						If String.IsNullOrEmpty(dmxsdcue.ILDAFile) Then dmxsdcue.ILDAFile = "default.ild"

						newcue = dmxsdcue
					End If

				Case clsShowControl.clsDevice.eDeviceType.helios

					Dim heliscue As New clsHeliosCue()
					heliscue.Action = GetRandomEnumExcludingNone(Of clsDeviceCue.eCueAction)()

					If heliscue.Action = clsDeviceCue.eCueAction.Show Then
						heliscue.ConfigFile = dc.showsupport.PickRandom(dc.showsupport.HeliosFiles, "")
					End If

					newcue = heliscue

				Case clsShowControl.clsDevice.eDeviceType.still

					Dim stillcue As New clsStillCue()

					stillcue.Action = GetRandomEnumExcludingNone(Of clsDeviceCue.eCueAction)()

					If stillcue.Action = clsDeviceCue.eCueAction.Show Then
						stillcue.File = dc.showsupport.PickRandom(dc.showsupport.StillFiles, "")
						stillcue.Layout.Point = New Drawing.Point(_rnd.Next(0, 50), _rnd.Next(0, 50))
						stillcue.Layout.Size = New Drawing.Size(_rnd.Next(200, 800), _rnd.Next(200, 800))
						stillcue.Layout.ZOrder = _rnd.Next(0, 5)
					End If

					newcue = stillcue

				Case clsShowControl.clsDevice.eDeviceType.wmp

					Dim wmpcue As New clsWMPCue()
					wmpcue.Action = GetRandomEnumExcludingNone(Of clsDeviceCue.eCueAction)()

					' WMP cues also accept Play_idle, and they always get a full 1920x1080 layout
					' at the origin.
					If (wmpcue.Action And (clsDeviceCue.eCueAction.Play Or clsDeviceCue.eCueAction.Show Or clsDeviceCue.eCueAction.Play_idle)) <> 0 Then
						wmpcue.File = dc.showsupport.PickRandom(dc.showsupport.WMPFiles, "")
						wmpcue.Volume = _rnd.Next(50, 101)
						wmpcue.Layout.Point = New Drawing.Point(0, 0)
						wmpcue.Layout.Size = New Drawing.Size(1920, 1080)
					End If

					newcue = wmpcue

				Case clsShowControl.clsDevice.eDeviceType.usbio4

					newcue = New clsUSBRelay4Cue() With {
						.Action = clsDeviceCue.eCueAction.Show,
						.SW1 = _rnd.Next(2) = 1,
						.SW2 = _rnd.Next(2) = 1,
						.SW3 = _rnd.Next(2) = 1,
						.SW4 = _rnd.Next(2) = 1
					}

				Case clsShowControl.clsDevice.eDeviceType.usbio8

					newcue = New clsUSBRelay8Cue() With {
						.Action = clsDeviceCue.eCueAction.Show,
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

			' Device types with no case above leave newcue as Nothing, so the method returns
			' Nothing.
			If newcue IsNot Nothing Then
				' Retrieve the slot number for the device. 0 means no slot was free, so no cue is
				' created.
				slotnumber = SlotRandom(scenes, device.DeviceName)
				If slotnumber = 0 Then Return Nothing
				newcue.DeviceName = device.DeviceName
				newcue.Slot = slotnumber
			End If

		Return newcue

	End Function


	''' <summary>
	''' Removes a devicecue from the cue collection by matching the devicecue object.
	''' </summary>
	''' <param name="devicecue">The <see cref="clsDeviceCue"/> object to be removed.</param>
	Public Sub Devicecue_Remove(devicecue As clsDeviceCue)
		If devicecue IsNot Nothing Then
			' The cue is removed by its slot only when that slot still holds the same device name.
			' Otherwise the first cue with that device name is removed.
			If _deviceCues.ContainsKey(devicecue.Slot) AndAlso _deviceCues(devicecue.Slot).DeviceName = devicecue.DeviceName Then
				_deviceCues.Remove(devicecue.Slot)
			Else
				' -1 marks that no matching cue was found.
				Dim targetSlot = -1

				For Each kvp In _deviceCues
					If kvp.Value.DeviceName = devicecue.DeviceName Then
						targetSlot = kvp.Key
						Exit For
					End If
				Next

				If targetSlot <> -1 Then _deviceCues.Remove(targetSlot)
			End If
		End If
	End Sub

	''' <summary>
	''' Removes a device cue from the collection by matching the device name.
	''' </summary>
	''' <param name="devicename">The name of the device whose cue is to be removed.</param>
	Public Sub Devicecue_RemoveByDevicename(devicename As String)
		Dim targetSlot = -1

		For Each kvp In _deviceCues
			If kvp.Value.DeviceName = devicename Then
				targetSlot = kvp.Key
				Exit For
			End If
		Next

		If targetSlot <> -1 Then _deviceCues.Remove(targetSlot)
	End Sub


	''' <summary>
	''' Updates or adds a device cue to the collection based on its slot number.
	''' </summary>
	''' <param name="devicecue">The <see cref="clsDeviceCue"/> object to be updated or added.</param>
	Public Sub Devicecue_Update(devicecue As clsDeviceCue)
		If devicecue IsNot Nothing Then

			' If the devicecue doesn't have a slot assigned then assign the next available.
			If devicecue.Slot = 0 Then devicecue.Slot = SlotNextAvail()

			' 0 means every slot is taken, so the cue is not stored.
			If devicecue.Slot = 0 Then Exit Sub

			' Any cue already in the slot is replaced, whatever its device name.
			If _deviceCues.ContainsKey(devicecue.Slot) Then
				_deviceCues(devicecue.Slot) = devicecue
			Else
				_deviceCues.Add(devicecue.Slot, devicecue)
			End If
		End If
	End Sub

	''' <summary>
	''' Retrieves the device name associated with the specified slot number.
	''' </summary>
	''' <param name="slot">The slot number for which the device name is to be retrieved.</param>
	Public Function DeviceNameBySlot(slot As Integer) As String
		' An empty string, not Nothing, is returned for an unused slot.
		Dim devicename As String = String.Empty
		Dim datacue = DevicecueBySlot(slot)
		If datacue IsNot Nothing Then
			devicename = datacue.DeviceName
		End If

		Return devicename
	End Function

	''' <summary>
	''' For Each Me in OnValidate uses this enumerator, which yields cues in ascending slot order.
	''' </summary>
	Public Function GetEnumerator() As IEnumerator
		Return _deviceCues.Values.GetEnumerator()
	End Function

	Private Shared Function GetRandomEnum(Of T)() As T
		Dim values As Array = System.Enum.GetValues(GetType(T))
		Return CType(values.GetValue(_rnd.Next(values.Length)), T)
	End Function

	Private Shared Function GetRandomEnumExcludingNone(Of T)() As T
		' The name "none" is matched case-insensitively. If every value is named none, the first
		' declared value is returned.
		Dim values = System.Enum.GetValues(GetType(T)).Cast(Of T)().Where(Function(e) e.ToString().ToLower() <> "none").ToArray()

		If values.Length = 0 Then
			Return CType(System.Enum.GetValues(GetType(T)).GetValue(0), T)
		Else
			Return values(_rnd.Next(values.Length))
		End If
	End Function

	''' <summary>
	''' Retrieves the slot number associated with the specified device name.
	''' </summary>
	''' <param name="deviceName">The name of the device for which the slot number is to be retrieved.</param>
	''' <returns>The slot number associated with the device name, or 0 if not found.</returns>
	Public Function SlotByDeviceName(deviceName As String) As Integer
		For Each kvp In _deviceCues
			If kvp.Value.DeviceName = deviceName Then Return kvp.Key
		Next

		' Slots start at 1, so 0 means the device has no cue.
		Return 0
	End Function

	''' <summary>
	''' Returns the next unused slot number or zero if at the end of the slot numbers
	''' </summary>
	Public Function SlotNextAvail() As Integer
		' Slots are numbered 1 to MAXCUES, and 0 means all are taken.
		For i = 1 To MAXCUES
			If Not _deviceCues.ContainsKey(i) Then Return i
		Next i

		Return 0
	End Function

	''' <summary>
	''' Returns the slot of the specified device within the given scenes configuration, or assigns it the first free slot.
	''' </summary>
	''' <param name="scenes">The <see cref="clsScenes"/> object representing the scenes configuration.</param>
	''' <param name="deviceName">The name of the device for which the slot number is to be found.</param>
	''' <returns>The slot number, or 0 if no slot is free.</returns>
	Private Shared Function SlotRandom(scenes As clsScenes, deviceName As String) As Integer
		' A slot the scenes already give this device is reused. Otherwise the lowest slot with no
		' device name is taken, not a random one.
		For i = 1 To MAXCUES
			If scenes.DeviceNamebySlot(i) = deviceName Then
				Return i
			End If
		Next

		Dim randSlot As Integer = 0
		For i = 1 To MAXCUES
			If String.IsNullOrEmpty(scenes.DeviceNamebySlot(i)) Then
				randSlot = i
				Exit For
			End If
		Next

		If randSlot > 0 Then
			Dim slotCue As New clsSlotCue() With {.DeviceName = deviceName, .Slot = randSlot}
			' This call changes the scenes passed in. It records the device in the entry keyed -3
			' as a clsSlotCue holding the chosen slot.
			scenes.ScenesEntries(-3).DeviceCues.Devicecue_Update(slotCue)
		End If

		Return randSlot
	End Function

	''' <summary>
	''' Deletes a slot from the device cues and shifts the remaining slots down.
	''' </summary>
	''' <param name="targetSlot">The slot number to delete.</param>
	Public Sub Slot_Delete(targetSlot As Integer)
		' The target is removed first, then every higher slot moves down by one so the numbering
		' stays contiguous. Example: with slots 1, 2, 3, 5, deleting 2 leaves 1, 2, 4, where the
		' old 3 becomes 2 and the old 5 becomes 4. If the target slot is empty, the higher slots
		' still shift down.
		If _deviceCues.ContainsKey(targetSlot) Then
			_deviceCues.Remove(targetSlot)
		End If

		Dim updatedCues As New List(Of clsDeviceCue)()
		Dim keysToRemove As New List(Of Integer)()

		' A SortedDictionary cannot change while it is being enumerated, so the affected keys are
		' collected first. All of them are removed before any is re-added, so a shifted cue never
		' collides with a key that is still present.
		For Each kvp In _deviceCues
			If kvp.Key > targetSlot Then
				keysToRemove.Add(kvp.Key)
				updatedCues.Add(kvp.Value)
			End If
		Next

		For Each key In keysToRemove
			_deviceCues.Remove(key)
		Next

		For Each cue In updatedCues
			' The cue's own Slot is changed as well as its key, so the two stay equal.
			cue.Slot -= 1
			_deviceCues.Add(cue.Slot, cue)
		Next
	End Sub

End Class
