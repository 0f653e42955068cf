' Keeps a set of scenes in a sorted dictionary keyed by elapsed time, where fixed marker times for
' slots, pre, start delay, start, end, end delay and post sit around ordinary interim times. Each
' entry holds a name, notes, a value and device cues, and its elapsed value alone decides its
' scene type and how it is displayed. Scene_Update inserts or replaces an entry and then rebuilds
' the slots entry, which hands slot numbers to device names and writes them back into every
' scene's cues. XML goes through ScenesArray. IsValid and ChildStatus build djslStack reports
' upward from the entries to the collection.
Imports System.Xml
Imports System.Xml.Serialization

<XmlRoot("Scenes")>
Public Class clsScenes
    Inherits djslBase
#Region "type definitions"
    Public Const XMLHEADER As String = "Scenes"
    <XmlType("ScenesEntry")>
    Public Class clsScenesEntry
        Inherits djslBase
        Public Const XMLHEADER As String = "ScenesEntry"

        ''' <summary>
        ''' Marker elapsed values for the fixed scenes. The negative ones sort before START at 0,
        ''' and END, END DELAY and POST sort after, so the sorted dictionary puts interim scenes
        ''' between START and END. An interim time outside 0 to 32766 would sort outside those
        ''' markers.
        ''' </summary>
        Public Const SCENESLOTS = -3
        Public Const SCENEPRE As Decimal = -2
        Public Const SCENEPRE_STR = "PRE"
        Public Const SCENESTARTDELAY As Decimal = -1
        Public Const SCENESTARTDELAY_STR = "START DELAY"
        Public Const SCENESTART As Decimal = 0
        Public Const SCENESTART_STR = "START"
        Public Const SCENEEND As Decimal = 32766
        Public Const SCENEEND_STR = "END"
        Public Const SCENEENDDELAY As Decimal = 32767
        Public Const SCENEENDDELAY_STR = "END DELAY"
        Public Const SCENEPOST As Decimal = 32768
        Public Const SCENEPOST_STR = "POST"

        Public Enum eSceneType As Integer
            Unknown = 0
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

#Region "children"
        ''' <summary>
        ''' Twelve display-only properties, one per slot from 1 to 12, are excluded from XML and all
        ''' route through DeviceCueDisplay.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue10Display As String
            Get
                Return DeviceCueDisplay(10)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue11Display As String
            Get
                Return DeviceCueDisplay(11)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue12Display As String
            Get
                Return DeviceCueDisplay(12)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue1Display As String
            Get
                Return DeviceCueDisplay(1)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue2Display As String
            Get
                Return DeviceCueDisplay(2)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue3Display As String
            Get
                Return DeviceCueDisplay(3)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue4Display As String
            Get
                Return DeviceCueDisplay(4)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue5Display As String
            Get
                Return DeviceCueDisplay(5)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue6Display As String
            Get
                Return DeviceCueDisplay(6)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue7Display As String
            Get
                Return DeviceCueDisplay(7)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue8Display As String
            Get
                Return DeviceCueDisplay(8)
            End Get
        End Property
        <XmlIgnore()>
        Public ReadOnly Property DeviceCue9Display As String
            Get
                Return DeviceCueDisplay(9)
            End Get
        End Property
        ''' <summary>
        ''' Returns an empty string when the slot has no cue, so an unused slot shows blank rather
        ''' than failing on Nothing.
        ''' </summary>
        Private Function DeviceCueDisplay(slot As Integer) As String
            If DeviceCues.DevicecueBySlot(slot) Is Nothing Then
                Return String.Empty
            Else
                Return DeviceCues.DevicecueBySlot(slot).DisplayString()
            End If

        End Function
#End Region
#Region "xml-nodes"
        <Xml.Serialization.XmlElement("Name", Order:=1)>
        Public Property Name As String
        <Xml.Serialization.XmlElement("Elapsed", Order:=2)>
        Public Property Elapsed As Double
        <Xml.Serialization.XmlElement("Notes", Order:=3)>
        Public Property Notes As String
        <Xml.Serialization.XmlElement("Value", Order:=4)>
        Public Property Value As Double
        ''' <summary>
        ''' Serialized as a nested element. The constructor always creates it, but deserialized XML
        ''' can still leave it Nothing, which is why IsValid and ChildStatus test for Nothing.
        ''' </summary>
        <Xml.Serialization.XmlElement("DeviceCues", Order:=5)>
        Public Property DeviceCues As clsShowCues
#End Region

#Region "constructors"
        ''' <summary>
        ''' Elapsed is left at its default of 0, so a new entry counts as a START scene until
        ''' Elapsed is set.
        ''' </summary>
        Public Sub New()
            DeviceCues = New clsShowCues
            Name = ""
            Notes = ""
        End Sub

#End Region

#Region "properties"
        ''' <summary>
        ''' Only interim scenes can be without content, and only when their device cues are empty.
        ''' Every marker scene, including the slots scene, reports True.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property Content As Boolean
            Get
                If SceneType = eSceneType.Interim Then
                    If Not DeviceCues.Empty Then Return True
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Markers show their label, and delay and end markers add Value, e.g. START DELAY with
        ''' Value 4 gives "START DELAY (4)". START always shows "(0)" whatever its Value. Interim
        ''' times use two decimals, so 12.5 gives "12.50".
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property ElapsedDisplay As String
            Get
                Select Case Elapsed
                    Case SCENESLOTS
                        Return ""
                    Case SCENEPRE
                        Return SCENEPRE_STR
                    Case SCENESTARTDELAY
                        Return SCENESTARTDELAY_STR & " (" & Value.ToString() & ")"
                    Case SCENESTART
                        Return SCENESTART_STR & " (0)"
                    Case SCENEEND
                        Return SCENEEND_STR & " (" & Value.ToString() & ")"
                    Case SCENEENDDELAY
                        Return SCENEENDDELAY_STR & " (" & Value.ToString() & ")"
                    Case SCENEPOST
                        Return SCENEPOST_STR
                    Case Else
                        Return Elapsed.ToString("0.00")
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Reading this property changes state. When problems are found, the entry's Stack is
        ''' flushed and replaced by a report headed by the entry's name and elapsed time, and that
        ''' report is what clsScenes.IsValid later collects from each entry.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property IsValid As Boolean
            Get
                Dim rtnvalue As Boolean = True
                Dim reportstk = New djslStack
                Dim propagatestk = New djslStack
                If SceneType = eSceneType.Unknown Then reportstk.Push("Invalid scene type", djslMessage.eSeverity.msError)
                If DeviceCues IsNot Nothing Then
                    If Not DeviceCues.IsValid Then reportstk.Push(DeviceCues.Stack, djslMessage.eSeverity.msInfo)
                Else
                    reportstk.Push("Invalid/empty device commands", djslMessage.eSeverity.msError)
                End If
                If reportstk.AddCount > 0 Then
                    propagatestk.PushSep("ScenesEntry name:" & Name, djslStack.eSepType.maj)
                    propagatestk.PushSep("scene at elapsed " & Elapsed.ToString("0.00"), djslStack.eSepType.maj)
                    propagatestk.Push(reportstk, djslMessage.eSeverity.msInfo)
                End If
                ' The entry's current Stack is pushed into propagatestk before FlushStack runs, so
                ' messages already on it are part of the report pushed back.
                If ContainsErrors Then propagatestk.Push(Stack, djslMessage.eSeverity.msInfo)
                If propagatestk.AddCount > 0 Then
                    FlushStack()
                    Push(propagatestk, djslMessage.eSeverity.msInfo)
                    rtnvalue = False
                End If
                Return rtnvalue
            End Get
        End Property
        ''' <summary>
        ''' Elapsed is a Double compared for exact equality with the marker constants, so -0.999 or
        ''' 32766.5 is classed as Interim, not as a marker.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property SceneType As eSceneType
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
#End Region
#Region "djsl-base"
        ''' <summary>
        ''' The delay value appears only for the two delay types, and notes appear only when
        ''' non-empty, so ordinary scenes stay short in the status output.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property ChildStatus As djslStack
            Get
                Dim stk As New djslStack
                With stk
                    .Source = XMLHEADER
                    .PushSep(XMLHEADER, djslStack.eSepType.maj)
                    .PushStatus("name", Name)
                    .PushStatus("elapsed", Elapsed.ToString())
                    .PushStatus("type", SceneType.ToString())
                    If SceneType = eSceneType.DelayStart Then .PushStatus("start delay", Value.ToString())
                    If SceneType = eSceneType.DelayEnd Then .PushStatus("end delay", Value.ToString())
                    If Not Notes = "" Then .PushStatus("notes", Notes)
                    If DeviceCues IsNot Nothing Then .Push(DeviceCues.Status, djslMessage.eSeverity.msInfo)
                End With
                Return stk
            End Get
        End Property

#End Region
    End Class
#End Region
#Region "constructors"
    ''' <summary>
    ''' The dictionary is created here, and the ScenesArray setter and other members index it
    ''' without checking for Nothing.
    ''' </summary>
    Public Sub New()
        ScenesEntries = New SortedDictionary(Of Double, clsScenesEntry)
    End Sub
#End Region
#Region "properities"
    ''' <summary>
    ''' The count includes the slots scene and every marker scene, not just interim scenes.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property Count As Integer
        Get
            Return ScenesEntries.Count
        End Get
    End Property
    ''' <summary>
    ''' Returns the Value of the END DELAY scene, or 0 when that scene is absent. DelayStart below
    ''' does the same for START DELAY.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property DelayEnd As Decimal
        Get
            If ScenesEntries.ContainsKey(clsScenesEntry.SCENEENDDELAY) Then
                Return ScenesEntries(clsScenesEntry.SCENEENDDELAY).Value
            Else
                Return 0
            End If
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property DelayStart As Decimal
        Get
            If ScenesEntries.ContainsKey(clsScenesEntry.SCENESTARTDELAY) Then
                Return ScenesEntries(clsScenesEntry.SCENESTARTDELAY).Value
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' A slots scene is always required. A Song origin also requires all six other markers, so a
    ''' Song with only interim scenes reports seven missing-scene errors. Like the entry version,
    ''' reading this flushes and replaces Stack when anything is reported.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property IsValid As Boolean
        Get
            Dim rtnvalue As Boolean = True
            Dim reportstk = New djslStack
            Dim propagatestk = New djslStack
            If Not ScenesEntries.ContainsKey(clsScenesEntry.SCENESLOTS) Then reportstk.Push("Missing Slots scene", djslMessage.eSeverity.msError)
            If Origin = eOrigin.Song Then
                If Not ScenesEntries.ContainsKey(clsScenesEntry.SCENEPRE) Then reportstk.Push("Missing PRE scene", djslMessage.eSeverity.msError)
                If Not ScenesEntries.ContainsKey(clsScenesEntry.SCENESTARTDELAY) Then reportstk.Push("Missing START DELAY scene", djslMessage.eSeverity.msError)
                If Not ScenesEntries.ContainsKey(clsScenesEntry.SCENESTART) Then reportstk.Push("Missing START scene", djslMessage.eSeverity.msError)
                If Not ScenesEntries.ContainsKey(clsScenesEntry.SCENEEND) Then reportstk.Push("Missing END scene", djslMessage.eSeverity.msError)
                If Not ScenesEntries.ContainsKey(clsScenesEntry.SCENEENDDELAY) Then reportstk.Push("Missing END DELAY scene", djslMessage.eSeverity.msError)
                If Not ScenesEntries.ContainsKey(clsScenesEntry.SCENEPOST) Then reportstk.Push("Missing POST scene", djslMessage.eSeverity.msError)
            End If
            ' An empty collection yields both "Missing Slots scene" and "No scenes found". Each
            ' entry's IsValid is called here first, so its Stack holds the fresh report that gets
            ' pushed.
            If ScenesEntries.Count > 0 Then
                For Each entry In ScenesEntries
                    If Not entry.Value.IsValid Then reportstk.Push(entry.Value.Stack, djslMessage.eSeverity.msInfo)
                Next
            Else
                reportstk.Push("No scenes found.", djslMessage.eSeverity.msError)
            End If


            If reportstk.AddCount > 0 Then
                propagatestk.PushSep(XMLHEADER, djslStack.eSepType.maj)
                propagatestk.Push(reportstk, djslMessage.eSeverity.msInfo)
            End If
            If ContainsErrors Then propagatestk.Push(Stack, djslMessage.eSeverity.msInfo)
            If propagatestk.AddCount > 0 Then
                FlushStack()
                Push(propagatestk, djslMessage.eSeverity.msInfo)
                rtnvalue = False
            End If
            Return rtnvalue
        End Get
    End Property
    ''' <summary>
    ''' Only Song adds the extra marker checks in IsValid. The other values require just the slots
    ''' scene.
    ''' </summary>
    Public Enum eOrigin
        Undefined
        Scene
        SceneList
        Song
    End Enum
    <XmlElement("Origin", Order:=1)>
    Public Property Origin As eOrigin

    ''' <summary>
    ''' The getter returns entries in ascending elapsed order, slots first and post last. The setter
    ''' does not call Slot_Manage, so a deserialized slots scene is kept as stored.
    ''' </summary>
    <XmlElement("SceneEntry", Order:=2)>
    Public Property ScenesArray As clsScenesEntry()
        Get
            If ScenesEntries Is Nothing Then
                Return Array.Empty(Of clsScenesEntry)
            Else
                Return ScenesEntries.Values.ToArray
            End If
        End Get
        Set(value As clsScenesEntry())
            ScenesEntries.Clear()
            If value IsNot Nothing Then
                For Each _dcue In value
                    ' When two entries share an elapsed time, the first one kept and later ones
                    ' are dropped silently.
                    If Not ScenesEntries.ContainsKey(_dcue.Elapsed) Then ScenesEntries.Add(_dcue.Elapsed, _dcue)
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' This is the largest key, so with a POST scene present it is 32768. With only interim scenes
    ''' it is the highest interim time, and with no scenes it is 0.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property Length As Double
        Get
            If ScenesEntries.Count > 0 Then
                Return ScenesEntries.Last.Key
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' The Decimal argument is widened to the Double key and must match exactly. A missing time
    ''' returns Nothing rather than throwing.
    ''' </summary>
    <XmlIgnore()>
    Default Public ReadOnly Property ScenesEntry(ByVal elapsed As Decimal) As clsScenesEntry
        Get
            If ScenesEntries.ContainsKey(elapsed) Then
                Return ScenesEntries.Item(elapsed)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Private _ScenesEntries As SortedDictionary(Of Double, clsScenesEntry)
    <XmlIgnore()>
    Public Property ScenesEntries As SortedDictionary(Of Double, clsScenesEntry)
        Get
            Return _ScenesEntries
        End Get
        Set(value As SortedDictionary(Of Double, clsScenesEntry))
            _ScenesEntries = value
        End Set
    End Property
    ''' <summary>
    ''' Device names are listed only when a slots scene exists, because DeviceNamebySlot indexes
    ''' that scene directly. Slots with an empty name are left out.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Overrides ReadOnly Property ChildStatus As djslStack
        Get
            Dim stk As New djslStack
            With stk
                .Source = XMLHEADER
                .PushSep(XMLHEADER, djslStack.eSepType.maj)
                .PushStatus("origin", Origin.ToString)
                .PushStatus("count", ScenesEntries.Count.ToString)
                .PushStatus("length", Length.ToString)
                If ScenesEntries.ContainsKey(clsScenesEntry.SCENESLOTS) Then
                    .PushSep("slots", djslStack.eSepType.maj)
                    For slotIndex = 1 To 12
                        If Not DeviceNamebySlot(slotIndex) = String.Empty Then
                            .PushStatus("device " & slotIndex.ToString, DeviceNamebySlot(slotIndex))
                        End If
                    Next
                Else
                    .PushStatus("slots", "not instantiated")
                End If
                If ScenesEntries.Count > 0 Then
                    .PushSep("scenes", djslStack.eSepType.maj)
                    For Each entry In ScenesEntries
                        .Push(entry.Value.Status, djslMessage.eSeverity.msInfo)
                    Next
                Else
                    .PushStatus("scenes", "no scenes found")
                End If

            End With
            Return stk
        End Get
    End Property
#End Region

#Region "methods"
    ''' <summary>
    ''' Removes the slot from every scene, including the slots scene itself. The slots scene is not
    ''' rebuilt here, only on the next Scene_Update.
    ''' </summary>
    Public Sub Slot_Delete(ByVal slotIndex As Integer)
        For Each _scene In ScenesEntries.Values
            If Not _scene.DeviceCues Is Nothing Then _scene.DeviceCues.Slot_Delete(slotIndex)
        Next

    End Sub
    ''' <summary>
    ''' Precondition: the slots scene must exist, or the SortedDictionary indexer throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public Function DeviceNamebySlot(slot As Integer) As String
        Return ScenesEntries(clsScenesEntry.SCENESLOTS).DeviceCues.DeviceNameBySlot(slot)
    End Function
    ''' <summary>
    ''' Lets For Each run over the scene entries directly, in ascending elapsed order.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return ScenesEntries.Values.GetEnumerator
    End Function
    Private Sub Slot_Manage()

        'The slot scene is a direct inverse of scenes devicecues (i.e. slotcues)
        'It will be reconstructed every time a scene is updated to maintain valid interrelationship between slots and scenes
        'The slot entry in the scenes and the slots collection are therefore different instances of the commands of the slot. 
        If ScenesEntries.ContainsKey(clsScenesEntry.SCENESLOTS) Then ScenesEntries.Remove(clsScenesEntry.SCENESLOTS)
        ' Scenes are walked in key order, PRE, START DELAY, START, interim times, END and so on.
        ' The first device name seen gets slot 1, the next new name slot 2, and so on.
        Dim slotIndex As Integer = 0
        Dim slotScene As New clsScenesEntry With {.Elapsed = clsScenesEntry.SCENESLOTS}
        For Each _scene In ScenesEntries.Values
            If Not _scene.Elapsed = clsScenesEntry.SCENESLOTS Then
                For Each slotCue As clsDeviceCue In _scene.DeviceCues
                    If Not slotCue Is Nothing Then
                        If Not String.IsNullOrEmpty(slotCue.DeviceName) Then
                            If Not slotScene.DeviceCues.Item(slotCue.DeviceName) Then
                                ' The counter advances for every new device name even when no cue
                                ' is added, so only slots 1 to 12 are handed out here. Any later
                                ' device gets no slot in the slots scene.
                                slotIndex += 1
                                If slotIndex <= 12 Then
                                    Dim _slotCue As New clsSlotCue With {.DeviceName = slotCue.DeviceName, .Slot = slotIndex}
                                    slotScene.DeviceCues.Devicecue_Update(_slotCue)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next
        ' The new slots scene is added before the write-back pass, so that pass must skip it by
        ' its elapsed value.
        ScenesEntries.Add(slotScene.Elapsed, slotScene)
        For Each _scene In ScenesEntries.Values
            If Not _scene.Elapsed = clsScenesEntry.SCENESLOTS Then
                For Each slotCue As clsDeviceCue In _scene.DeviceCues
                    If slotCue IsNot Nothing Then
                        If Not String.IsNullOrEmpty(slotCue.DeviceName) Then
                            Dim _slot As Integer = slotScene.DeviceCues.SlotByDeviceName(slotCue.DeviceName)
                            ' Only a positive slot is written back. A device that got no slot
                            ' keeps whatever Slot its cue already had.
                            If _slot > 0 Then slotCue.Slot = _slot
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' The slots scene is not rebuilt, so device names used only by the removed scene keep their
    ''' slots until the next Scene_Update.
    ''' </summary>
    Public Sub Scene_Delete(ByVal elapsedtime As Double)
        If ScenesEntries.ContainsKey(elapsedtime) Then ScenesEntries.Remove(elapsedtime)
    End Sub
    ''' <summary>
    ''' Rounds the fractional part up to the next quarter before looking it up. For example, 12.3
    ''' has fraction 0.3, which falls in the "&lt;= 0.5" case and becomes 12.5, and 12.8 becomes 13.
    ''' A whole number is unchanged.
    ''' </summary>
    Public Function Scene_Exists(ByRef elapsedtime As Double) As Boolean
        Scene_Exists = False
        Dim integerpart As Double = Math.Truncate(elapsedtime)
        Dim decimalpart As Double = elapsedtime - integerpart
        Select Case decimalpart
            Case 0
            Case <= 0.25
                decimalpart = 0.25
            Case <= 0.5
                decimalpart = 0.5
            Case <= 0.75
                decimalpart = 0.75
            Case Else
                decimalpart = 1
        End Select
        ' The caller's variable is overwritten with the snapped time even when no scene exists
        ' there, so it can be used as the key to add one.
        elapsedtime = integerpart + decimalpart
        If ScenesEntries.ContainsKey(elapsedtime) Then Scene_Exists = True
    End Function

    ''' <summary>
    ''' The entry is keyed by its own Elapsed and replaces any scene at the same time. Slot_Manage
    ''' then discards any slots scene, including one passed in here, and rebuilds it from all the
    ''' other scenes.
    ''' </summary>
    Public Sub Scene_Update(ByVal _scene As clsScenesEntry)
        If Not ScenesEntries.ContainsKey(_scene.Elapsed) Then
            ScenesEntries.Add(_scene.Elapsed, _scene)
        Else
            ScenesEntries.Item(_scene.Elapsed) = _scene
        End If
        Slot_Manage()
    End Sub

#End Region
End Class
