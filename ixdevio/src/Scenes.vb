' Holds a show's scenes as entries keyed by elapsed time in a sorted dictionary, reads and writes
' them as XML, and reports status and validation results through lorvitroMessages. Fixed negative
' and high keys mark special entries: a slots entry maps each device name to a cue slot, and pre,
' start delay, start, end, end delay and post entries bracket the timed interim entries. XML
' reaches the dictionary only through the ScenesArray property, which loads and lists entries in
' key order. Slot_Manage rebuilds the slots entry from the device names used in the other entries,
' and Slot_Delete renumbers slots across every entry. Validate_Slots then checks that every cue's
' slot and device name agree with the slots entry.
Option Explicit On
Option Infer On
Option Strict On

Imports System.Xml.Serialization
''' <summary>
''' Only Origin and ScenesArray are written to XML; every other public member is computed from the
''' dictionary or marked XmlIgnore.
''' </summary>
<XmlRoot("Scenes")> Public Class Scenes : Inherits lorvitroXMLBase
     Public Const XMLHEADER As String = "Scenes"
     Public Enum eOrigin
          Undefined
          Scene
          SceneList
          Song
     End Enum
     ''' <summary>
     ''' One scene at one point in time; Elapsed is both its dictionary key in Scenes and the value
     ''' that decides whether it is a marker or an interim entry.
     ''' </summary>
     <XmlRoot("ScenesEntry")> Public Class ScenesEntry : Inherits lorvitroXMLBase
          ''' <summary>
          ''' This key sorts first, below every other marker, so the slots entry always leads the
          ''' dictionary and the serialized array.
          ''' </summary>
          Public Const SCENESLOTS As Integer = -3
          Public Const SCENEPRE_STR As String = "PRE"
          Public Const SCENESTARTDELAY_STR As String = "START DELAY"
          Public Const SCENESTART_STR As String = "START"
          Public Const SCENEEND_STR As String = "END"
          Public Const SCENEENDDELAY_STR As String = "END DELAY"
          Public Const SCENEPOST_STR As String = "POST"
          ''' <summary>
          ''' SceneType never returns Unknown or ListEntry; every Elapsed that is not a marker maps
          ''' to Interim.
          ''' </summary>
          Public Enum eSceneType
               Unknown
               ListEntry
               Slots
               Pre
               DelayStart
               Start
               Interim
               [End]
               DelayEnd
               Post
          End Enum
          Public Const XMLHEADER As String = "SceneEntry"
          ''' <summary>
          ''' In key order the markers run slots, pre, start delay, start, then interim times, then
          ''' end, end delay and post, so an interim entry at 12.5 sorts between start at 0 and end
          ''' at 32766.
          ''' </summary>
          Public Const SCENEPRE As Decimal = -2D
          Public Const SCENESTARTDELAY As Decimal = -1D
          Public Const SCENESTART As Decimal = 0D
          Public Const SCENEEND As Decimal = 32766D
          Public Const SCENEENDDELAY As Decimal = 32767D
          Public Const SCENEPOST As Decimal = 32768D

          ''' <summary>
          ''' ShowCues is never Nothing after construction, and Content, Status and DeviceCueDisplay
          ''' read it without a null check.
          ''' </summary>
          Public Sub New()
               ShowCues = New ShowCues
               EntityName = ""
               Notes = ""
          End Sub

          <XmlElement("Elapsed", Order:=2)> Public Property Elapsed As Double
          <XmlElement("EntityName", Order:=1)> Public Property EntityName As String
          <XmlElement("Notes", Order:=3)> Public Property Notes As String
          <XmlElement("ShowCues", Order:=5)> Public Property ShowCues As ShowCues
          ''' <summary>
          ''' For the two delay markers this holds the delay length, which Validate requires to be
          ''' zero or more. ElapsedDisplay formats it for the start delay, end and end delay markers
          ''' instead of formatting Elapsed.
          ''' </summary>
          <XmlElement("Value", Order:=4)> Public Property Value As Double
          ''' <summary>
          ''' False only for an interim entry with no cues; every marker entry counts as content
          ''' even when it has no cues.
          ''' </summary>
          <XmlIgnore()> Public Readonly Property Content As Boolean
               Get
                    If SceneType = eSceneType.Interim Then
                         If Not ShowCues.Empty Then Return True Else Return False
                    Else
                         Return True
                    End If
               End Get
          End Property
          ''' <summary>
          ''' Matches Elapsed exactly against the marker keys. Pre, post, start and slots give fixed
          ''' text, and the delay and end markers show their Value, so an end delay with Value 5
          ''' reads "END DELAY" followed by 5 formatted as a time. Any other Elapsed is shown as its
          ''' own formatted time.
          ''' </summary>
          <XmlIgnore()> Public ReadOnly Property ElapsedDisplay() As String
               Get
                    Dim tmptime As String = String.Empty
                    clsMusicShow.ShowTime(CDec(Elapsed), tmptime)
                    Select Case Elapsed
                         Case SCENESLOTS
                              Return "Slots"
                         Case SCENEPRE
                              Return $"{SCENEPRE_STR}"
                         Case SCENESTARTDELAY
                              clsMusicShow.ShowTime(CDec(Value), tmptime)
                              Return $"{SCENESTARTDELAY_STR} ({tmptime})"
                         Case SCENESTART
                              Return $"{SCENESTART_STR} (0)"
                         Case SCENEEND
                              clsMusicShow.ShowTime(CDec(Value), tmptime)
                              Return $"{SCENEEND_STR} ({tmptime})"
                         Case SCENEENDDELAY
                              clsMusicShow.ShowTime(CDec(Value), tmptime)
                              Return $"{SCENEENDDELAY_STR} ({tmptime})"
                         Case SCENEPOST
                              Return $"{SCENEPOST_STR}"
                         Case Else
                              clsMusicShow.ShowTime(CDec(Elapsed), tmptime)
                              Return $"{tmptime}"
                    End Select
               End Get
          End Property
          ''' <summary>
          ''' Uses the same exact matching as ElapsedDisplay, so an Elapsed of 0.25 is Interim while
          ''' 0 is Start.
          ''' </summary>
          <XmlIgnore()> Public ReadOnly Property SceneType() As eSceneType
               Get
                    Select Case Elapsed
                         Case SCENESLOTS
                              Return eSceneType.Slots
                         Case SCENEPRE
                              Return eSceneType.Pre
                         Case SCENESTARTDELAY
                              Return eSceneType.DelayStart
                         Case SCENESTART
                              Return eSceneType.Start
                         Case SCENEEND
                              Return eSceneType.End
                         Case SCENEENDDELAY
                              Return eSceneType.DelayEnd
                         Case SCENEPOST
                              Return eSceneType.Post
                         Case Else
                              Return eSceneType.Interim
                    End Select
               End Get
          End Property
          ''' <summary>
          ''' Reports the entry header, name, display time and type, then either the cue status or
          ''' the word "empty".
          ''' </summary>
          <XmlIgnore()> Public Overrides ReadOnly Property Status As lorvitroMessages
               Get
                    Dim messages As lorvitroMessages
                    messages = StatusMessages(Me.GetType.Name)
                    messages.StoreSep($"{Me.GetType.Name} {ElapsedDisplay}", "Status")
                    messages.StoreTitled(NameOf(EntityName), EntityName, "Status")
                    messages.StoreTitled(NameOf(ElapsedDisplay), ElapsedDisplay, "Status")
                    messages.StoreTitled(NameOf(SceneType), Me.SceneType.ToString, "Status")
                    If ShowCues.Empty Then
                         messages.StoreTitled(NameOf(ShowCues), "empty", "Status")
                    Else
                         messages.Store(ShowCues.Status)
                    End If

                    Return messages
               End Get
          End Property
          ''' <summary>
          ''' The twelve DeviceCueNDisplay properties cover slots 1 to 12, the same range that
          ''' Scenes.Status walks and the limit Slot_Manage assigns.
          ''' </summary>
          <XmlIgnore> Public ReadOnly Property DeviceCue1Display As String
               Get
                    Return DeviceCueDisplay(1)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue2Display As String
               Get
                    Return DeviceCueDisplay(2)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue3Display As String
               Get
                    Return DeviceCueDisplay(3)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue4Display As String
               Get
                    Return DeviceCueDisplay(4)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue5Display As String
               Get
                    Return DeviceCueDisplay(5)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue6Display As String
               Get
                    Return DeviceCueDisplay(6)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue7Display As String
               Get
                    Return DeviceCueDisplay(7)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue8Display As String
               Get
                    Return DeviceCueDisplay(8)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue9Display As String
               Get
                    Return DeviceCueDisplay(9)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue10Display As String
               Get
                    Return DeviceCueDisplay(10)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue11Display As String
               Get
                    Return DeviceCueDisplay(11)
               End Get
          End Property
          <XmlIgnore> Public ReadOnly Property DeviceCue12Display As String
               Get
                    Return DeviceCueDisplay(12)
               End Get
          End Property
          ''' <summary>
          ''' Returns the display string of the cue in the given slot, or an empty string when no
          ''' cue holds that slot.
          ''' </summary>
          Private Function DeviceCueDisplay(ByVal slot As Integer) As String
               If ShowCues.DeviceCueBySlot(slot) IsNot Nothing Then
                    Return ShowCues.DeviceCueBySlot(slot).DisplayString
               Else
                    Return String.Empty
               End If
          End Function
          ''' <summary>
          ''' Shallow checks the delay value on delay markers and shallow-checks the cues on every
          ''' other entry. Deep skips delay markers and deep-checks the cues of every other entry.
          ''' Any other validate type leaves isValid False, so it fails with no message.
          ''' </summary>
          Public Overrides Function Validate(validatetype As eValidateType) As Boolean
               Dim validationmessages As New lorvitroMessages(Me.GetType.Name)
               Dim isValid As Boolean = False

               Select Case validatetype
                    Case eValidateType.Shallow
                         isValid = True
                         ' Delay markers are judged only on Value, so their cues are not checked
                         ' on this path.
                         If Elapsed = SCENESTARTDELAY OrElse Elapsed = SCENEENDDELAY Then
                              If Value < 0 Then
                                   isValid = False
                                   validationmessages.Store("Scene validation failed on shallow check. Delay value must be greater than or equal to zero.", "Validate")
                              End If
                         Else
                              isValid = ShowCues.Validate(eValidateType.Shallow)
                              If Not isValid Then
                                   validationmessages.Store("Scene validation failed on shallow check.", "Validate")
                                   validationmessages.Chain(ShowCues.lorvitroMessages, "Validate")
                              End If
                         End If
                    Case eValidateType.Deep
                         isValid = True
                         If Not Elapsed = SCENESTARTDELAY And Not Elapsed = SCENEENDDELAY Then
                              isValid = ShowCues.Validate(eValidateType.Deep)
                              If Not isValid Then
                                   validationmessages.Store("Scene validation failed on deep check.", "Validate")
                                   validationmessages.Chain(ShowCues.lorvitroMessages, "Validate")
                              End If
                         End If
               End Select

               ' The entry's own message list is replaced only on failure; a passing entry keeps
               ' whatever messages it already had.
               If Not isValid Then
                    Me.lorvitroMessages.Clear()
                    Me.lorvitroMessages.Chain(validationmessages, "Validate")
               End If

               Return isValid
          End Function
     End Class
     ''' <summary>
     ''' Written before the entries (Order 1). In this class it is only stored and shown by Status.
     ''' </summary>
     <XmlElement("Origin", Order:=1)> Public Property Origin As eOrigin
     ''' <summary>
     ''' Bridges the XML array and the sorted dictionary. The getter lists entries in key order, so
     ''' the slots entry comes first. The setter clears the dictionary before loading, so the result
     ''' holds only the array's entries.
     ''' </summary>
     <XmlElement("SceneEntry", Order:=2)> Public Property ScenesArray As ScenesEntry()
          Get
               If ScenesEntries Is Nothing Then
                    Return Array.Empty(Of ScenesEntry)()
               Else
                    Return ScenesEntries.Values.ToArray()
               End If
          End Get
          Set(value As ScenesEntry())
               ScenesEntries.Clear()
               If value IsNot Nothing Then
                    For Each _scene As ScenesEntry In value
                         ' When two entries share an Elapsed, the first one in the array is kept
                         ' and later ones are dropped without a message.
                         If Not ScenesEntries.ContainsKey(_scene.Elapsed) Then ScenesEntries.Add(_scene.Elapsed, _scene)
                    Next
               End If
          End Set
     End Property
     ''' <summary>
     ''' The dictionary must exist before the ScenesArray setter runs, because that setter clears it
     ''' without a null check.
     ''' </summary>
     Public Sub New()
          ScenesEntries = New SortedDictionary(Of Double, ScenesEntry)
     End Sub
     <XmlIgnore> Public ReadOnly Property Count As Integer
          Get
               Return ScenesEntries.Count
          End Get
     End Property
     ''' <summary>
     ''' DelayEnd and DelayStart read the Value of their marker entry as a Decimal, and give 0 when
     ''' that marker is absent.
     ''' </summary>
     <XmlIgnore> Public ReadOnly Property DelayEnd As Decimal
          Get
               If ScenesEntries.ContainsKey(ScenesEntry.SCENEENDDELAY) Then
                    Return CDec(ScenesEntries(ScenesEntry.SCENEENDDELAY).Value)
               Else
                    Return 0
               End If
          End Get
     End Property
     <XmlIgnore> Public ReadOnly Property DelayStart As Decimal
          Get
               If ScenesEntries.ContainsKey(ScenesEntry.SCENESTARTDELAY) Then
                    Return CDec(ScenesEntries(ScenesEntry.SCENESTARTDELAY).Value)
               Else
                    Return 0
               End If
          End Get
     End Property
     ''' <summary>
     ''' Default lookup by exact time; the Decimal key widens to Double. It gives Nothing rather
     ''' than throwing when no entry sits at that time.
     ''' </summary>
     <XmlIgnore> Default Public ReadOnly Property Entry(ByVal elapsed As Decimal) As ScenesEntry
          Get
               If ScenesEntries.ContainsKey(elapsed) Then
                    Return ScenesEntries.Item(elapsed)
               Else
                    Return Nothing
               End If
          End Get
     End Property
     ''' <summary>
     ''' The largest key, so a show that has a post marker reports 32768 here rather than its last
     ''' interim time. An empty dictionary gives 0.
     ''' </summary>
     <XmlIgnore> Public ReadOnly Property Length As Double
          Get
               If ScenesEntries.Count > 0 Then Return ScenesEntries.Last.Key Else Return 0
          End Get
     End Property
     Private _ScenesEntries As SortedDictionary(Of Double, ScenesEntry)
     ''' <summary>
     ''' Not serialized; the ScenesArray property carries the entries to and from XML.
     ''' </summary>
     <XmlIgnore> Public Property ScenesEntries As SortedDictionary(Of Double, ScenesEntry)
          Get
               Return _ScenesEntries
          End Get
          Set(value As SortedDictionary(Of Double, ScenesEntry))
               _ScenesEntries = value
          End Set
     End Property

     ''' <summary>
     ''' Writes the header fields and base status, then the slot assignments, then each entry's
     ''' status in key order.
     ''' </summary>
     <XmlIgnore> Public Overrides ReadOnly Property Status As lorvitroMessages
          Get
               Dim messages As lorvitroMessages

               messages = StatusMessages(Me.GetType.Name)
               messages.StoreSep(Me.GetType.Name, "Status")

               messages.StoreTitled(NameOf(XMLHeader), XMLHEADER, "Status")
               messages.StoreTitled(NameOf(Origin), Origin.ToString, "Status")
               messages.StoreTitled(NameOf(Count), Count.ToString, "Status")
               messages.StoreTitled(NameOf(Length), Length.ToString, "Status")
               messages.Chain(MyBase.Status, "Status")

               ' DeviceNamebySlot is called only inside this guard, because it indexes the slots
               ' entry directly.
               If ScenesEntries.ContainsKey(ScenesEntry.SCENESLOTS) Then
                    messages.StoreSep("Slots", "Status")
                    For slot As Integer = 1 To 12
                         ' Slots with no device name are left out, so only assigned slots among 1
                         ' to 12 are listed.
                         If DeviceNamebySlot(slot) = String.Empty Then Continue For
                         messages.StoreTitled($"device {slot.ToString()}", DeviceNamebySlot(slot), "Status")
                    Next
               Else
                    messages.StoreTitled("slots", "not instantiated", "Status")
               End If

               If ScenesEntries.Count > 0 Then
                    messages.StoreSep("SceneEntries", "Status")
                    For Each s As KeyValuePair(Of Double, ScenesEntry) In ScenesEntries
                         messages.Chain(s.Value.Status, "Status")
                    Next
               Else
                    messages.StoreTitled("scenes", "no scenes found", "Status")
               End If

               Return messages
          End Get
     End Property
     ''' <summary>
     ''' Look to see if there is a chord cue anywhere in any scene
     ''' </summary>
     Public Function ContainsChord() As Boolean
          ' Uses the ShowCues default lookup by name, which Slot_Manage also uses as a Boolean
          ' test for a device name; the search stops at the first match.
          For Each sceneEntry In ScenesEntries.Values
               If sceneEntry.ShowCues("Chord") = True Then Return True
          Next
          Return False
     End Function
     Public Function DeviceNamebySlot(ByVal slot As Integer) As String
          ' Precondition: the slots entry must exist, because the SortedDictionary indexer throws
          ' KeyNotFoundException on a missing key.
          Return ScenesEntries(ScenesEntry.SCENESLOTS).ShowCues.DeviceNameBySlot(slot)
     End Function
     ''' <summary>
     ''' Yields entries in ascending key order, slots entry first when present.
     ''' </summary>
     Public Function GetEnumerator() As IEnumerator
          Return ScenesEntries.Values.GetEnumerator()
     End Function
     ''' <summary>
     ''' Delete scene at time 
     ''' </summary>
     Public Sub Scene_Delete(ByVal elapsedtime As Double)
          ' Removal is by exact key, so a time that is not already on a quarter should go through
          ' Scene_Exists first to be rounded.
          If ScenesEntries.ContainsKey(elapsedtime) Then
               ScenesEntries.Remove(elapsedtime)
          End If
     End Sub
     ''' <summary>
     ''' Round elapsedtime up to a quarter and return true if a scene exists at that time
     ''' </summary>
     Public Function Scene_Exists(ByRef elapsedtime As Double) As Boolean
          ' ByRef, so the caller's time is replaced by the rounded value whether or not an entry
          ' exists there; callers can then use it as the exact key.
          Dim _interval As Double
          Dim _whole As Double
          Dim _fraction As Double
          Dim _return As Boolean = False
          '''<summary>
          ''' Round the fraction up to the next quarter
          '''</summary>
          ' Floor, not Truncate: a time before the start (-1.75) keeps its quarter instead of
          ' jumping past 0, the start entry.
          _whole = Math.Floor(elapsedtime)
          _fraction = elapsedtime - _whole
          ' A fraction of exactly zero is kept, so whole keys such as the markers -2 or 32768 pass
          ' through unchanged. A fraction above 0.75 goes on to the next whole number, so 3.1 gives
          ' 3.25 and 3.8 gives 4.
          Select Case _fraction
               Case 0
               Case Is <= 0.25
                    _fraction = 0.25
               Case Is <= 0.5
                    _fraction = 0.5
               Case Is <= 0.75
                    _fraction = 0.75
               Case Else
                    _fraction = 1
          End Select
          ' For example, 2.5 keeps its fraction and gives 2.5, while 6.76 moves to 7.
          elapsedtime = _whole + _fraction

          If ScenesEntries.ContainsKey(elapsedtime) Then _return = True

          Return _return
     End Function
     ''' <summary>
     ''' Update a authoring scene if scene exists else create a new scene
     ''' </summary>
     Public Sub Scene_Update(ByVal _scene As ScenesEntry)
          ' Adds or replaces by Elapsed, so an entry with a new time never overwrites one at
          ' another time. Changing Elapsed on an entry already in the dictionary does not move its
          ' key.
          If Not ScenesEntries.ContainsKey(_scene.Elapsed) Then
               ScenesEntries.Add(_scene.Elapsed, _scene)
          Else
               ScenesEntries(_scene.Elapsed) = _scene
          End If

     End Sub
     ''' <summary>
     ''' Remove a slot from the authorized device slot scene and all scenes
     ''' </summary>
     Public Sub Slot_Delete(ByVal slotIndex As Integer)
          Dim _cue As ShowCue

          ' The slots entry is handled first and then every other entry, so the device map and the
          ' cues stay in step for Validate_Slots.
          If ScenesEntries.ContainsKey(ScenesEntry.SCENESLOTS) Then
               With ScenesEntries(ScenesEntry.SCENESLOTS)
                    If Not .ShowCues Is Nothing Then
                         .ShowCues.Slot_Delete(slotIndex)
                         For Each _cue In .ShowCues
                              ' Cues numbered above the removed slot move down one: deleting slot
                              ' 2 from slots 1 to 4 renumbers 3 and 4 as 2 and 3.
                              If _cue.Slot > slotIndex Then _cue.Slot -= 1
                         Next
                    End If
               End With
          End If

          ' The slots entry is skipped here because it was already renumbered above; running it
          ' again would shift its cues twice.
          For Each _scene As ScenesEntry In ScenesEntries.Values
               If _scene.Elapsed <> ScenesEntry.SCENESLOTS Then
                    With _scene
                         If Not .ShowCues Is Nothing Then
                              .ShowCues.Slot_Delete(slotIndex)
                              For Each _cue In .ShowCues
                                   If _cue.Slot > slotIndex Then _cue.Slot -= 1
                              Next
                         End If
                    End With
               End If
          Next
     End Sub
     ''' <summary>
     ''' Rebuild slot cues for published scenes
     ''' </summary>
     Private Sub Slot_Manage()
          ' Rebuilds the slots entry from scratch in two passes. The first pass gives each
          ' distinct device name a slot in order of first use, walking entries by key and cues in
          ' order. The second pass stamps those slots onto every cue. For example, a start entry
          ' with devices A and B and an entry at 4 with B and C gives A slot 1, B slot 2 and C
          ' slot 3.
          Const PLC_MAXDEVICECUES As Int16 = 12
          Dim slotindex As Integer = 0
          Dim _slotcue As SlotCue
          Dim _slotsentry As New ScenesEntry
          ' The old slots entry is removed first so its cues do not count as uses, and so the Add
          ' below does not hit a duplicate key.
          If ScenesEntries.ContainsKey(ScenesEntry.SCENESLOTS) Then ScenesEntries.Remove(ScenesEntry.SCENESLOTS)
          _slotsentry.Elapsed = ScenesEntry.SCENESLOTS
          For Each _scene As ScenesEntry In ScenesEntries.Values
               If _scene.Elapsed <> ScenesEntry.SCENESLOTS Then
                    With _scene
                         For Each _showcue As ShowCue In .ShowCues
                              ' A device already placed in the new slots entry is not counted
                              ' again, so each name uses at most one slot number.
                              If _showcue IsNot Nothing AndAlso Not String.IsNullOrEmpty(_showcue.DeviceName) AndAlso
                                        Not _slotsentry.ShowCues(_showcue.DeviceName) Then
                                   slotindex += 1
                                   ' Only the first twelve distinct devices get a slot. A later
                                   ' device is never added, so each of its later uses still
                                   ' advances slotindex without getting a slot.
                                   If slotindex <= PLC_MAXDEVICECUES Then
                                        _slotcue = New SlotCue
                                        _slotcue.DeviceName = _showcue.DeviceName
                                        _slotcue.Slot = slotindex
                                        _slotsentry.ShowCues.Devicecue_Update(_slotcue)
                                   End If
                              End If
                         Next
                    End With
               End If
          Next
          ' Added only after the first pass, because changing a SortedDictionary while enumerating
          ' it makes the enumeration throw.
          ScenesEntries.Add(_slotsentry.Elapsed, _slotsentry)
          For Each _scene As ScenesEntry In ScenesEntries.Values
               If _scene.Elapsed <> ScenesEntry.SCENESLOTS Then
                    With _scene
                         For Each _showcue As ShowCue In .ShowCues
                              If _showcue IsNot Nothing AndAlso
                                        Not String.IsNullOrEmpty(_showcue.DeviceName) Then
                                   Dim _slot As Integer = _slotsentry.ShowCues.SlotByDeviceName(_showcue.DeviceName)
                                   ' A device with no slot, such as a thirteenth device, keeps
                                   ' whatever Slot its cue already had.
                                   If _slot > 0 Then _showcue.Slot = _slot
                              End If
                         Next
                    End With
               End If
          Next
     End Sub
     ''' <summary>
     ''' Shallow checks every entry and then the slot map; Deep checks every entry but not the slot
     ''' map. Every failing entry adds its own messages rather than stopping the loop.
     ''' </summary>
     Public Overrides Function Validate(validatetype As eValidateType) As Boolean
          Dim validationmessages As New lorvitroMessages(Me.GetType.Name)
          Dim isValid As Boolean = False

          Select Case validatetype
               Case eValidateType.Shallow
                    isValid = True
                    For Each scene In ScenesEntries
                         If Not scene.Value.Validate(eValidateType.Shallow) Then
                              isValid = False
                              validationmessages.Store($"Scene validation failed on shallow check for scene {scene.Key.ToString}.", "Validate")
                              validationmessages.Chain(scene.Value.lorvitroMessages, "Validate")
                         End If
                    Next
                    ' Validate_Slots is called before isValid is read and And does not
                    ' short-circuit, so its messages are gathered even when an entry already
                    ' failed.
                    isValid = Validate_Slots(validationmessages) And isValid
               Case eValidateType.Deep
                    isValid = True
                    For Each scene In ScenesEntries
                         If Not scene.Value.Validate(eValidateType.Deep) Then
                              isValid = False
                              validationmessages.Store($"Scene validation failed on deep check for scene {scene.Key.ToString}.", "Validate")
                              validationmessages.Chain(scene.Value.lorvitroMessages, "Validate")
                         End If
                    Next

          End Select

          If Not isValid Then
               Me.lorvitroMessages.Clear()
               Me.lorvitroMessages.Chain(validationmessages, "Validate")
          End If

          Return isValid
     End Function
     ''' <summary>
     ''' Fails at once when there is no slots entry. Otherwise it maps slot number to device name
     ''' from the slots entry, then requires every cue in every entry to use a mapped slot whose
     ''' name matches its own.
     ''' </summary>
     Private Function Validate_Slots(validationstack As lorvitroMessages) As Boolean
          Dim _isvalid As Boolean = True

          If Not ScenesEntries.ContainsKey(ScenesEntry.SCENESLOTS) Then
               _isvalid = False
               validationstack.Store($"Scene validation failed on slot check. No slots scene found.", "Validate_Slots")
               Return _isvalid
          End If

          Dim slotcuesBySlot As New Dictionary(Of Integer, String)

          '''<summary>
          ''' Put slot assigenment into a dictionary for easy comparison
          '''</summary>
          With ScenesEntries(ScenesEntry.SCENESLOTS).ShowCues
               For Each _slotcue As SlotCue In ScenesEntries(ScenesEntry.SCENESLOTS).ShowCues
                    ' If two slot cues share a number, the first keeps it, so the second then
                    ' fails the name check below.
                    If Not slotcuesBySlot.ContainsKey(_slotcue.Slot) Then slotcuesBySlot.Add(_slotcue.Slot, _slotcue.DeviceName)
               Next
          End With

          ' The slots entry is included in this loop and is checked against its own map.
          For Each sceneEntry In ScenesEntries.Values
               With sceneEntry
                    For Each _showcue As ShowCue In .ShowCues
                         If Not slotcuesBySlot.ContainsKey(_showcue.Slot) Then
                              _isvalid = False
                              validationstack.Store($"Scene validation failed on slot check. Device {_showcue.DeviceName} in scene {.ElapsedDisplay} has an invalid slot number of {_showcue.Slot}.", "Validate_Slots")
                         Else
                              ' For example, with slot 1 mapped to A, a cue for device B on slot 1
                              ' fails and the message names A. A cue on slot 5 with no mapping
                              ' fails on the check above instead.
                              If Not slotcuesBySlot(_showcue.Slot) = _showcue.DeviceName Then
                                   _isvalid = False
                                   validationstack.Store($"Scene validation failed on slot check. Device {_showcue.DeviceName} in scene {.ElapsedDisplay} has" &
                                                         $" a slot number of {_showcue.Slot}, which is assigned to device {slotcuesBySlot(_showcue.Slot)}.", "Validate_Slots")
                              End If
                         End If
                    Next
               End With

          Next

          Return _isvalid
     End Function
End Class
