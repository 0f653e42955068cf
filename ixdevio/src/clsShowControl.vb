' Keeps a 512-byte DMX universe and fills it from show cues. Each cue is resolved to a device
' description and turned into a comma-separated list of channel values, taken from an inline
' string, a referenced cue file or an ILDA entry of the current SD configuration. That list is
' padded or cut to the device's channel count and copied into the buffer at the device's start
' address. Nested classes describe devices and their numbered channels as XML, and clsDMXSD stages
' ILDA copies and .prg listings in numbered folders, copies them to a removable drive labelled
' with the device name, then commits the configuration. Cue dictionaries are built on first use
' and cached until a rebuild is asked for, and DMXSDConfig must be set through Build_DMXSDConfig
' before ILDA or ILDADEFAULT cues can resolve.
Imports System.IO
Imports System.Xml.Serialization
Public Class clsShowControl
    Inherits lorvitroBase
    ''' <summary>
    ''' Cue device name that UpdateDMXBuffer redirects to the device named by
    ''' DMXSDConfig.SDDeviceName instead of looking it up directly.
    ''' </summary>
    Public Const ILDADEFAULT = "ILDADEFAULT"
    Public Const XMLHEADER As String = "showcontrol"
    ''' <summary>
    ''' DMX channel n lives at index n-1, so absolute channels 1 to 512 map to indexes 0 to 511;
    ''' ReadOnly fixes only the array reference, and UpdateDMXBuffer overwrites its contents in
    ''' place.
    ''' </summary>
    Public ReadOnly DMXBuffer(511) As Byte
    ''' <summary>
    ''' Assigned in this class only by Build_DMXSDConfig; while it is Nothing, DMXCue_String yields
    ''' zeros for ILDA cues and UpdateDMXBuffer cannot resolve ILDADEFAULT cues.
    ''' </summary>
    Public DMXSDConfig As clsDMXSD.clsDMXSDConfig
    Public showsupport As clsShowSupport
    ''' <summary>
    ''' Problems found while showsupport loads are copied as info messages onto this object's own
    ''' stack, which onvalidate later reports when that stack holds errors.
    ''' </summary>
    Public Sub New()
        showsupport = New clsShowSupport
        If Not showsupport.IsValid Then
            Push(showsupport.Stack, lorvitroMessage.eSeverity.msInfo)
        End If
    End Sub
    ''' <summary>
    ''' Nests the show-support status under a "showcontrol" box, or a warning line when showsupport
    ''' was never created.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim status As New lorvitroStack
            With status
                .Source = "clsDeviceControl"
                .PushBox(XMLHEADER)
                If showsupport IsNot Nothing Then
                    .Push(showsupport.Status, lorvitroMessage.eSeverity.msInfo)
                Else
                    .Push(New lorvitroMessage("showsupport is Nothing", lorvitroMessage.eSeverity.msWarn))
                End If
            End With
            Return status
        End Get
    End Property
    ''' <summary>
    ''' Walks all 512 slots and groups runs of consecutive slots owned by the same device into one
    ''' "$"-joined text block, flushed through DMXCommand_Formatter when the owner changes. For a
    ''' device at address 10 with 3 channels, slots 9 to 11 produce the header "name address(10)
    ''' channels(3)" followed by indented lines channel(01) to channel(03). Runs of unassigned slots
    ''' are only emitted when includeunassigned is True.
    ''' </summary>
    Public ReadOnly Property DMXBuffer_Dump(Optional includeunassigned As Boolean = False) As lorvitroStack
        Get
            Dim stack As New lorvitroStack
            Dim devaddr As Integer
            Dim dev As clsShowControl.clsDevice
            ' Holds the group being built, its header first and then "$"-separated value lines; an
            ' empty string means no group is open yet.
            Dim lastdevicename As String = ""
            Dim devicename As String = ""
            With stack
                .PushSep("DMXBuffer Dump", lorvitroStack.eSepType.maj)
                Dim strout As String
                For idx As Integer = 0 To DMXBuffer.Length - 1
                    ' The lookup takes the 1-based DMX channel, hence idx + 1.
                    dev = DeviceByChannel(showsupport.DeviceFiles, idx + 1)
                    If dev.DeviceType = clsDevice.eDeviceType.unsupported Then
                        devicename = "UNASSIGNED"
                    Else
                        devicename = dev.DeviceName & " address(" & dev.DeviceAddress.ToString & ") channels(" & dev.Channels.ChannelCount.ToString & ")"
                    End If
                    'First channel we hit in a new device, complete the previous device cue
                    If lastdevicename <> "" AndAlso Not lastdevicename.StartsWith(devicename) Then
                        If Not lastdevicename.StartsWith("UNASSIGNED") OrElse includeunassigned Then
                            DMXCommand_Formatter(lastdevicename, stack, "$")
                        End If
                        lastdevicename = ""
                    End If
                    'For dev type of unsupportd, this will yield simple DMXBuffer_Dump
                    If dev.DeviceType = clsDevice.eDeviceType.unsupported Then
                        devaddr = 0
                        strout = "abschannel(" & idx.ToString("00") & ") value(" & DMXBuffer(idx).ToString("000") & ")"
                    Else
                        ' Converts the absolute channel to a device-relative one starting at 1:
                        ' idx 11 for a device at address 10 gives 1 + (12 - 10) = 3.
                        devaddr = 1 + (idx + 1 - dev.DeviceAddress)
                        ' The null-conditional leaves the function text empty when the device
                        ' defines no channel with that relative number.
                        strout = "channel(" & devaddr.ToString("00") & ") value(" & DMXBuffer(idx).ToString("000") & ") function(" & dev.Channels.Channel(devaddr)?.ChannelFunction & ")"
                    End If
                    If lastdevicename = "" Then
                        lastdevicename = devicename & "$" & strout
                    Else
                        lastdevicename = lastdevicename & "$" & strout
                    End If
                Next
                ' The last group is never followed by a different owner inside the loop, so it is
                ' flushed here.
                If lastdevicename <> "" Then
                    If Not lastdevicename.StartsWith("UNASSIGNED") OrElse includeunassigned Then
                        DMXCommand_Formatter(lastdevicename, stack, "$")
                    End If
                End If
            End With
            Return stack
        End Get
    End Property
    Private _DMXCues As Dictionary(Of String, clsDMXCue)
    ''' <summary>
    ''' Built from showsupport.DMXCueFiles on first read and then cached; pass rebuild to reload
    ''' after cue files change. Keys are DeviceName &amp; "_" &amp; Title, and two files producing
    ''' the same key make Dictionary.Add throw ArgumentException.
    ''' </summary>
    Public ReadOnly Property DMXCues(Optional ByVal rebuild As Boolean = False) As Dictionary(Of String, clsDMXCue)
        Get
            Dim cue As clsDMXCue
            If _DMXCues Is Nothing OrElse rebuild Then
                _DMXCues = New Dictionary(Of String, clsDMXCue)
                For Each showfile As clsShowSupport.clsShowEntity In showsupport.DMXCueFiles
                    cue = New clsDMXCue(showfile.FullPath, showfile.DeviceName)
                    _DMXCues.Add(cue.DeviceName & "_" & cue.Title, cue)
                Next
            End If
            Return _DMXCues
        End Get
    End Property
    Private _DMXSDCues As Dictionary(Of String, clsDMXSDCue)
    ''' <summary>
    ''' Same caching and key scheme as DMXCues, but over the SD cue files; a duplicate
    ''' DeviceName_Title key throws on Add.
    ''' </summary>
    Public ReadOnly Property DMXSDCues(Optional ByVal rebuild As Boolean = False) As Dictionary(Of String, clsDMXSDCue)
        Get
            Dim cue As clsDMXSDCue
            If _DMXSDCues Is Nothing OrElse rebuild Then
                _DMXSDCues = New Dictionary(Of String, clsDMXSDCue)
                For Each showfile As clsShowSupport.clsShowEntity In showsupport.DMXSDCueFiles
                    cue = New clsDMXSDCue(showfile.FullPath, showfile.DeviceName)
                    _DMXSDCues.Add(cue.DeviceName & "_" & cue.Title, cue)
                Next
            End If
            Return _DMXSDCues
        End Get
    End Property
    ''' <summary>
    ''' Sets DMXSDConfig only when the named device exists, is of type dmxsd, and a config file is
    ''' registered under the same name. In every other case the previous DMXSDConfig, possibly
    ''' Nothing, is left in place.
    ''' </summary>
    Public Sub Build_DMXSDConfig(sddevicename As String)
        If ContainsDevice(showsupport.DeviceFiles, sddevicename) Then
            If Device(showsupport.DeviceFiles, sddevicename).DMXSDEligible Then
                If showsupport.DMXSDConfigFiles.ContainsKey(sddevicename) Then
                    DMXSDConfig = clsShowSupport.Current.GetDMXSDConfig(sddevicename, Nothing)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Pushes the first segment unindented, which is the device header produced by DMXBuffer_Dump,
    ''' and every later segment indented by four spaces.
    ''' </summary>
    Private Sub DMXCommand_Formatter(ByVal commandinfo As String, ByRef stack As lorvitroStack, ByVal linesep As String)
        Dim lines() As String = Split(commandinfo, linesep)
        Dim pretext As String = ""
        For idx As Integer = 0 To lines.GetUpperBound(0)
            stack.Push(pretext & lines(idx), lorvitroMessage.eSeverity.msInfo)
            pretext = "    "
        Next
    End Sub
    ''' <summary>
    ''' The array is sized to device.Channels.Count, matching the value count DMXCue_String pads or
    ''' cuts to. Every value has passed the 0 to 255 check or is a padding "0", so CByte receives
    ''' only values that fit a byte.
    ''' </summary>
    Public Function DMXCue_Bytes(ByVal device As clsShowControl.clsDevice, ByVal devicecue As clsDeviceCue) As Byte()
        Dim result() As Byte = Nothing
        ReDim result(device.Channels.Count - 1)
        Dim vals() As String = Split(DMXCue_String(device, devicecue), ",")
        For idx As Integer = 0 To vals.Length - 1
            result(idx) = CByte(vals(idx))
        Next
        Return result
    End Function
    ''' <summary>
    ''' Resolves a cue to exactly one value per device channel. An ILDA name wins over a cue-file
    ''' reference, which wins over the cue's inline DMXString. The chosen string is discarded if any
    ''' value is non-numeric or outside 0 to 255, and is then padded with "0" or cut to the channel
    ''' count. For example, "255,128," on a 4-channel device gives "255,128,0,0", and "1,2,3" on a
    ''' 2-channel device gives "1,2".
    ''' </summary>
    Private Function DMXCue_String(ByVal device As clsShowControl.clsDevice, ByVal devicecue As clsDeviceCue) As String
        Dim ilda As String = String.Empty
        Dim cuefile As String = String.Empty
        Dim commandkeystring As String = String.Empty
        Dim results As String = String.Empty
        Dim values() As String
        Dim dmxsddevicecue As clsDMXSDCue = TryCast(devicecue, clsDMXSDCue)
        If dmxsddevicecue IsNot Nothing Then
            With dmxsddevicecue
                ilda = .ILDAFile
                cuefile = .CueFile
                ' The SD cue's own DMX string is read through its clsDMXCue base and is only used
                ' when neither an ILDA name nor a cue file is set.
                commandkeystring = CType(dmxsddevicecue, clsDMXCue).DMXString
            End With
        Else
            Dim dmxdevicecue As clsDMXCue = TryCast(devicecue, clsDMXCue)
            If dmxdevicecue IsNot Nothing Then
                With dmxdevicecue
                    cuefile = .CueFile
                    commandkeystring = .DMXString
                End With
            End If
        End If
        ' Select Case True runs the first case whose condition holds. An ILDA name that cannot be
        ' resolved therefore leaves results empty, which becomes all zeros, and the cue file and
        ' inline string are not tried.
        Select Case True
            Case ilda <> String.Empty
                ' The config is only trusted when its Title equals this device's name; Build_SD
                ' sets Title to the device name before committing.
                If DMXSDConfig IsNot Nothing AndAlso DMXSDConfig.Title = device.DeviceName Then 'need to know the sdcard in the file
                    If DMXSDConfig.ILDAExists(ilda) Then
                        results = DMXSDConfig.ILDA(ilda).DMXCue.DMXString
                    End If
                End If
            Case cuefile <> String.Empty
                ' A cue that names another cue file is looked up in DMXCues under
                ' DeviceName_CueFile and resolved recursively, and its already padded result is
                ' used here.
                If Me.DMXCues.ContainsKey(device.DeviceName & "_" & cuefile) Then
                    devicecue = Me.DMXCues()(device.DeviceName & "_" & cuefile)
                    results = DMXCue_String(device, devicecue)
                End If
            Case Else
                results = commandkeystring
        End Select
        If results <> String.Empty Then
            ' Trailing commas are trimmed first so that "1,2," does not yield an empty,
            ' non-numeric last element that would void the whole string.
            values = Split(results.TrimEnd(","c), ",")
            For value As Integer = 0 To values.Length - 1
                ' OrElse short-circuits, so CInt only runs on strings IsNumeric accepted; a single
                ' bad value empties results and the device receives all zeros.
                If Not IsNumeric(values(value)) OrElse CInt(values(value)) < 0 OrElse CInt(values(value)) > 255 Then
                    results = String.Empty
                    Exit For
                End If
            Next
        End If
        results = results.TrimEnd(","c)
        If String.IsNullOrEmpty(results) Then
            ' An empty array makes every channel fall through to the "0" padding branch below.
            ReDim values(-1)
        Else
            values = Split(results, ",")
        End If
        results = String.Empty
        For idx As Integer = 0 To device.Channels.Count - 1
            If idx < values.Length Then
                results &= values(idx)
            Else
                results &= "0"
            End If
            ' Commas go between values only, so the result never ends with a comma.
            If idx < device.Channels.Count - 1 Then results &= ","
        Next
        Return results
    End Function
    ''' <summary>
    ''' Errors already on this object's stack take precedence; showsupport's own validation is only
    ''' consulted when there are none. A section is added to validatestack only if something was
    ''' collected.
    ''' </summary>
    Protected Overrides Sub onvalidate(ByRef validatestack As lorvitroStack)
        Dim _stack As New lorvitroStack
        If Stack.ContainsErrors Then
            _stack.Push(Stack, lorvitroMessage.eSeverity.msInfo)
        Else
            If Not showsupport.IsValid Then
                _stack.Push(showsupport.Stack, lorvitroMessage.eSeverity.msInfo)
            End If
        End If
        If _stack.AddCount > 0 Then
            validatestack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            validatestack.Push(_stack, lorvitroMessage.eSeverity.msInfo)
        End If
    End Sub
    Private Sub UpdateDMXBuffer(ByVal channels() As Byte, ByVal saddr As Integer)
        ' saddr is zero-based. Channels that would run past the 512-byte buffer, as for a
        ' 10-channel device at address 505, are not copied.
        Array.Copy(channels, 0, DMXBuffer, saddr, Math.Min(channels.Length, DMXBuffer.Length - saddr))
    End Sub
    ''' <summary>
    ''' Each cue's device is resolved by name, with ILDADEFAULT mapped to the SD device of
    ''' DMXSDConfig, and devices of other than dmx or dmxsd type are skipped. The padded bytes land
    ''' at DeviceAddress - 1, so a device at address 1 writes from index 0. The buffer is never
    ''' cleared, so channels no cue touches keep earlier values, and a later cue overwrites an
    ''' earlier one where addresses overlap.
    ''' </summary>
    Public Sub UpdateDMXBuffer(devicecues As clsShowCues)
        Dim dev As clsShowControl.clsDevice
        For Each devicecue As clsDeviceCue In devicecues
            If devicecue.DeviceName = ILDADEFAULT Then
                dev = Device(showsupport.DeviceFiles, DMXSDConfig.SDDeviceName)
            Else
                dev = Device(showsupport.DeviceFiles, devicecue.DeviceName)
            End If
            If dev.DMXEligible Then
                Dim channels() As Byte = DMXCue_Bytes(dev, devicecue)
                UpdateDMXBuffer(channels, dev.DeviceAddress - 1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Stores channels in a dictionary keyed by channel number and exposes them to XML as an array
    ''' sorted by that number.
    ''' </summary>
    <XmlRoot("Channels")>
    Public Class clsChannels
        Inherits lorvitroBase
        Public Const MAX_CHANNELS As Integer = 512
        Public Const MAX_CHANNELVALUE As Integer = 255
        Public Const MIN_CHANNELVALUE As Integer = 0
        Public Const XMLHEADER As String = "Channels"
        Private _channelDict As New Dictionary(Of Integer, clsChannel)
        <XmlElement("Channel", Order:=1)>
        Public Property ChannelsArray() As clsChannel()
            Get
                If _channelDict Is Nothing Then
                    Return Array.Empty(Of clsChannel)()
                Else
                    ' Sorting by number keeps the XML element order stable whatever order channels
                    ' were added in.
                    Return _channelDict.Values.OrderBy(Function(c) c.ChannelNumber).ToArray()
                End If
            End Get
            Set(value As clsChannel())
                ' Deserialization refills the dictionary through this setter; when two elements
                ' share a channel number only the first is kept.
                _channelDict.Clear()
                If value IsNot Nothing Then
                    For Each channel As clsChannel In value
                        If Not _channelDict.ContainsKey(channel.ChannelNumber) Then
                            _channelDict.Add(channel.ChannelNumber, channel)
                        End If
                    Next
                End If
            End Set
        End Property
        Public Sub New()
            MyBase.New()
            _channelDict = New Dictionary(Of Integer, clsChannel)
        End Sub
        ''' <summary>
        ''' Values are numbered from channel 1 in the order given, with no range check; a
        ''' non-numeric piece makes CInt throw.
        ''' </summary>
        Public Sub New(ByVal channels As String)
            Me.New()
            If Not String.IsNullOrEmpty(channels) Then
                Dim values() As String = Split(channels, ",")
                For idx As Integer = 0 To values.Length - 1
                    AddChannel(New clsChannel(idx + 1, CInt(values(idx))))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Creates channels 1 to channelcount, all with value 0; a count of 0 or less leaves the
        ''' collection empty.
        ''' </summary>
        Public Sub New(ByVal channelcount As Integer)
            Me.New()
            For idx As Integer = 1 To channelcount
                AddChannel(New clsChannel(idx, 0))
            Next
        End Sub
        <XmlIgnore> Public ReadOnly Property ByteArray As Byte()
            Get
                ' The array is Count long and only keys 1 to Count are copied. With channels {1,
                ' 2, 5} the result has 3 bytes, channel 5 is skipped and the third byte stays 0; a
                ' value above 255 makes CByte throw.
                Dim bytes(_channelDict.Count - 1) As Byte
                For idx As Integer = 1 To _channelDict.Count
                    If _channelDict.ContainsKey(idx) Then
                        bytes(idx - 1) = CByte(_channelDict(idx).Value)
                    End If
                Next
                Return bytes
            End Get
        End Property
        <XmlIgnore> Public ReadOnly Property Channel(ByVal index As Integer) As clsChannel
            Get
                If _channelDict.ContainsKey(index) Then
                    Return _channelDict(index)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        <XmlIgnore> Public ReadOnly Property ChannelCount As Integer
            Get
                Return _channelDict.Count
            End Get
        End Property
        ''' <summary>
        ''' Lists each channel's status in ascending channel order.
        ''' </summary>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim stack As New lorvitroStack
                Dim buffer(MAX_CHANNELS - 1) As Byte
                stack.Source = XMLHEADER
                stack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                Dim keys As List(Of Integer) = _channelDict.Keys.ToList()
                keys.Sort()
                For Each key As Integer In keys
                    stack.Push(_channelDict(key).Status, lorvitroMessage.eSeverity.msInfo)
                    If key >= 1 AndAlso key <= MAX_CHANNELS AndAlso _channelDict(key).Value >= MIN_CHANNELVALUE AndAlso _channelDict(key).Value <= MAX_CHANNELVALUE Then
                        buffer(key - 1) = CByte(_channelDict(key).Value)
                    End If
                Next
                Return stack
            End Get
        End Property
        ''' <summary>
        ''' Walks keys 1 to Count like ByteArray, so with channels {1, 2, 5} only the first two
        ''' values appear, as "v1,v2". Build_SD stores this string as the SD cue's DMX string.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property CommandString As String
            Get
                Dim result As String = ""
                For idx As Integer = 1 To _channelDict.Count
                    If _channelDict.ContainsKey(idx) Then
                        result = result & _channelDict(idx).Value.ToString & ","
                    End If
                Next
                Return result.TrimEnd(","c)
            End Get
        End Property
        Public ReadOnly Property ContainsChannel(ByVal index As Integer) As Boolean
            Get
                Return _channelDict.ContainsKey(index)
            End Get
        End Property
        <XmlIgnore> Public ReadOnly Property Count As Integer
            Get
                If _channelDict Is Nothing Then
                    Return 0
                Else
                    Return _channelDict.Count
                End If
            End Get
        End Property
        ''' <summary>
        ''' Keeps the existing channel when the number is already present and performs no range
        ''' check; SetChannel is the replacing, range-checked variant.
        ''' </summary>
        Public Sub AddChannel(ByVal channel As clsChannel)
            If Not _channelDict.ContainsKey(channel.ChannelNumber) Then
                _channelDict.Add(channel.ChannelNumber, channel)
            End If
        End Sub
        ''' <summary>
        ''' Lets For Each walk the channels in dictionary order, which is not sorted by number the
        ''' way ChannelsArray is.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of clsChannel)
            Return _channelDict.Values.GetEnumerator()
        End Function
        ''' <summary>
        ''' Collects the validation messages of every invalid channel under a "Channels" separator;
        ''' nothing is added when all channels are valid.
        ''' </summary>
        Protected Overrides Sub onvalidate(ByRef validatestack As lorvitroStack)
            Dim _stack As New lorvitroStack
            For Each entry As KeyValuePair(Of Integer, clsChannel) In _channelDict
                If Not entry.Value.IsValid Then
                    _stack.Push(entry.Value.Stack, lorvitroMessage.eSeverity.msInfo)
                End If
            Next
            If _stack.AddCount > 0 Then
                validatestack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                validatestack.Push(_stack, lorvitroMessage.eSeverity.msInfo)
            End If
        End Sub
        ''' <summary>
        ''' Inserts or replaces the channel only when its number is 1 to 512 and its value 0 to 255;
        ''' anything outside those ranges is dropped without any message.
        ''' </summary>
        Public Sub SetChannel(ByVal channel As clsChannel)
            If channel.ChannelNumber > 0 AndAlso channel.ChannelNumber <= MAX_CHANNELS AndAlso channel.Value >= 0 AndAlso channel.Value <= MAX_CHANNELVALUE Then
                If Not _channelDict.ContainsKey(channel.ChannelNumber) Then
                    _channelDict.Add(channel.ChannelNumber, channel)
                Else
                    _channelDict(channel.ChannelNumber) = channel
                End If
            End If
        End Sub
        ''' <summary>
        ''' Updates the value of an existing channel or adds a new one, with no range check, so
        ''' validation must catch out-of-range values later. Build_SD relies on this method to set
        ''' the mode, folder and file channels.
        ''' </summary>
        Public Sub SetChannelValue(ByVal channelnumber As Integer, ByVal channelvalue As Integer)
            If _channelDict.ContainsKey(channelnumber) Then
                _channelDict(channelnumber).Value = channelvalue
            Else
                Dim newchannel As New clsChannel(channelnumber, channelvalue)
                _channelDict.Add(newchannel.ChannelNumber, newchannel)
            End If
        End Sub
        ''' <summary>
        ''' Byte index 0 becomes channel 1, index 1 becomes channel 2, and so on.
        ''' </summary>
        Public Sub SetChannelValues(ByVal bytes() As Byte)
            For idx As Integer = 0 To bytes.Length - 1
                SetChannelValue(idx + 1, bytes(idx))
            Next
        End Sub
        ''' <summary>
        ''' Blank or whitespace input changes nothing; otherwise pieces are numbered from channel 1,
        ''' and an empty or non-numeric piece makes CInt throw.
        ''' </summary>
        Public Sub SetChannelValues(ByVal commaseperatedvalues As String)
            If Not String.IsNullOrWhiteSpace(commaseperatedvalues) Then
                Dim values() As String = commaseperatedvalues.Split(","c)
                For idx As Integer = 0 To values.Length - 1
                    SetChannelValue(idx + 1, CInt(values(idx)))
                Next
            End If
        End Sub
        ''' <summary>
        ''' One DMX channel as stored in a device XML file: its number, value and an optional
        ''' function name with range descriptions.
        ''' </summary>
        <XmlType("Channel")>
        Public Class clsChannel
            Inherits lorvitroBase
            Public Const XMLHEADER As String = "Channel"
            <XmlElement("ChannelFunction", Order:=1)> Public Property ChannelFunction As String
            <XmlElement("ChannelNumber", Order:=2)> Public Property ChannelNumber As Integer
            <XmlElement("ChannelRangeDescriptions", Order:=3)> Public Property ChannelRangeDescriptions As String
            <XmlElement("Value", Order:=4)> Public Property Value As Integer
            Public Sub New()
                MyBase.New()
                Value = 0
            End Sub
            Public Sub New(ByVal channel As Integer)
                Me.New()
                ChannelNumber = channel
            End Sub
            ''' <summary>
            ''' The function name is stored upper-cased, so channelfunction must not be Nothing.
            ''' </summary>
            Public Sub New(ByVal channel As Integer, ByVal channelfunction As String, ByVal rangedescriptions As String)
                Me.New()
                ChannelNumber = channel
                Me.ChannelFunction = channelfunction.ToUpper
                ChannelRangeDescriptions = rangedescriptions
            End Sub
            Public Sub New(ByVal channel As Integer, ByVal value As Integer)
                Me.New()
                ChannelNumber = channel
                Me.Value = value
            End Sub
            ''' <summary>
            ''' "Descriptions:YES" is only reported when a function name is also present.
            ''' </summary>
            <XmlIgnore> Public Overrides ReadOnly Property ChildStatus As lorvitroStack
                Get
                    Dim stack As New lorvitroStack
                    Dim functiontext As String = ""
                    Dim descriptiontext As String = ""
                    If ChannelFunction IsNot Nothing Then
                        functiontext = " Function:" & ChannelFunction
                        If ChannelRangeDescriptions IsNot Nothing Then
                            descriptiontext = " Descriptions:YES"
                        End If
                    End If
                    stack.Push("Channel:" & ChannelNumber.ToString & " Value:" & Value.ToString & functiontext & descriptiontext, lorvitroMessage.eSeverity.msInfo)
                    Return stack
                End Get
            End Property
            ''' <summary>
            ''' Checks the number against 1 to 512 and the value against 0 to 255, and reports both
            ''' failures under a separator naming the channel.
            ''' </summary>
            Protected Overrides Sub onvalidate(ByRef validatestack As lorvitroStack)
                Dim _stack As New lorvitroStack
                If ChannelNumber < 1 OrElse ChannelNumber > MAX_CHANNELS Then
                    _stack.PushStatus("ChannelNumber", "Channel number must be between 1 and " & MAX_CHANNELS.ToString)
                End If
                If Value < MIN_CHANNELVALUE OrElse Value > MAX_CHANNELVALUE Then
                    _stack.PushStatus("Value", "Channel value must be between " & MIN_CHANNELVALUE.ToString & " and " & MAX_CHANNELVALUE.ToString)
                End If
                If _stack.AddCount > 0 Then
                    validatestack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                    validatestack.PushSep("Channel " & ChannelNumber.ToString, lorvitroStack.eSepType.maj)
                    validatestack.Push(_stack, lorvitroMessage.eSeverity.msInfo)
                End If
            End Sub
            Public Enum eChannelStatus
                Empty = 0
                Normal = 1
                InError = 2
            End Enum
        End Class
    End Class
    ''' <summary>
    ''' A show device read from a ".Device.xml" file; its type decides whether it takes a DMX
    ''' address, carries channels or has SD card support.
    ''' </summary>
    <XmlRoot("Device")>
    Public Class clsDevice
        Inherits lorvitroBase
        Public Const XMLHEADER As String = "Device"
        Public Const XMLSUFFIX As String = ".Device.xml"
        ''' <summary>
        ''' The Order values fix the XML element sequence as address, type, name, SD support and
        ''' channels, independent of declaration order.
        ''' </summary>
        <XmlElement("Channels", Order:=5)> Public Property Channels As clsChannels
        <XmlElement("DeviceAddress", Order:=1)> Public Property DeviceAddress As Integer
        <XmlElement("DeviceName", Order:=3)> Public Property DeviceName As String
        <XmlElement("DeviceType", Order:=2)> Public Property DeviceType As eDeviceType
        <XmlElement("SDSupport", Order:=4)> Public Property SDSupport As clsSDSupport
        Public Sub New()
            MyBase.New()
            SDSupport = Nothing
            Channels = New clsChannels()
        End Sub
        Public Sub New(ByVal devicename As String, ByVal channels As clsChannels)
            Me.New()
            Me.DeviceName = devicename
            Me.Channels = channels
        End Sub
        ''' <summary>
        ''' Only DMX, camera and USB I/O devices carry channels; Channels is validated only for
        ''' these types.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property SupportsChannels As Boolean
            Get
                Return DeviceType = eDeviceType.camera OrElse DMXEligible OrElse DeviceType = eDeviceType.usbio4 OrElse DeviceType = eDeviceType.usbio8
            End Get
        End Property
        <XmlIgnore> Public ReadOnly Property SupportsAddress As Boolean
            Get
                Return DMXEligible
            End Get
        End Property
        <XmlIgnore> Public ReadOnly Property DMXEligible As Boolean
            Get
                Return DeviceType = eDeviceType.dmx OrElse DeviceType = eDeviceType.dmxsd
            End Get
        End Property
        <XmlIgnore> Public ReadOnly Property DMXSDEligible As Boolean
            Get
                Return DeviceType = eDeviceType.dmxsd
            End Get
        End Property
        ''' <summary>
        ''' Converts an absolute DMX channel to a device-relative one: a device at address 10 tests
        ''' channel 12 as relative channel 3.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property InRange(ByVal channel As Integer) As Boolean
            Get
                Return Channels.ContainsChannel(channel - DeviceAddress + 1)
            End Get
        End Property
        <XmlIgnore> Public ReadOnly Property SupportsSDCard As Boolean
            Get
                Return DMXSDEligible AndAlso SDSupport IsNot Nothing
            End Get
        End Property
        ''' <summary>
        ''' Returns one zero byte per channel, a payload that sets every channel of the device to 0.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property [Stop] As Byte()
            Get
                Dim bytes(Channels.ChannelCount - 1) As Byte
                For idx As Integer = 0 To bytes.Length - 1
                    bytes(idx) = 0
                Next
                Return bytes
            End Get
        End Property
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim stack As New lorvitroStack
                With stack
                    .PushSep(If(String.IsNullOrEmpty(DeviceName), XMLHEADER, DeviceName), lorvitroStack.eSepType.maj)
                    .PushStatus("isloaded", IsLoaded.ToString)
                    .PushStatus("devicename", DeviceName)
                    .PushStatus("deviceaddress", DeviceAddress.ToString)
                    .PushStatus("xmlfile", XMLFile)
                    .PushStatus("devicetype", DeviceType.ToString)
                    .PushStatus("dmxeligible", DMXEligible.ToString)
                    .PushStatus("dmxsdeligible", DMXSDEligible.ToString)
                    .PushStatus("channelcount", Channels.ChannelCount.ToString)
                    If DMXSDEligible Then
                        If SDSupport IsNot Nothing Then
                            .Push(SDSupport.Status, lorvitroMessage.eSeverity.msInfo)
                        Else
                            .PushStatus("SDSupport", "Missing")
                        End If
                    End If
                    .Push(Channels.Status, lorvitroMessage.eSeverity.msInfo)
                End With
                Return stack
            End Get
        End Property
        ''' <summary>
        ''' The address range 1 to 512 is enforced only for DMX-type devices, and channels only for
        ''' types that support them.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
            Dim _stack As New lorvitroStack
            If String.IsNullOrEmpty(DeviceName) Then
                _stack.PushStatus("DeviceName", "Device name cannot be empty.")
            End If
            If SupportsAddress Then
                If DeviceAddress < 1 OrElse DeviceAddress > clsChannels.MAX_CHANNELS Then
                    _stack.PushStatus("DeviceAddress", "Device address must be between 1 and " & clsChannels.MAX_CHANNELS.ToString)
                End If
            End If
            If SupportsChannels AndAlso Not Channels.IsValid Then
                _stack.Push(Channels.Stack, lorvitroMessage.eSeverity.msInfo)
            End If
            If _stack.AddCount > 0 Then
                validatestack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                validatestack.Push(_stack, lorvitroMessage.eSeverity.msInfo)
            End If
        End Sub
        ''' <summary>
        ''' Follows the XmlSerializer ShouldSerialize naming convention, so the SDSupport element is
        ''' written only for dmxsd devices that actually have it.
        ''' </summary>
        Public Function ShouldSerializeSDSupport() As Boolean
            Return SupportsSDCard
        End Function
        ''' <summary>
        ''' Tells which device channels select SD card mode, folder and file. The defaults, channel
        ''' 1 at value 50 with folder on channel 2 and file on channel 3, put channel 1 inside the
        ''' 40 to 65 SD card mode band noted at CH1INIT.
        ''' </summary>
        <XmlType("SDSupport")>
        Public Class clsSDSupport
            Inherits lorvitroBase
            Public Const XMLHEADER As String = "SDSupport"
            <XmlElement("FileChannel", Order:=4)> Public Property FileChannel As Integer
            <XmlElement("FolderChannel", Order:=3)> Public Property FolderChannel As Integer
            <XmlElement("ModeChannel", Order:=1)> Public Property ModeChannel As Integer
            <XmlElement("ModeValue", Order:=2)> Public Property ModeValue As Integer
            Public Sub New()
                MyBase.New()
                FileChannel = 3
                FolderChannel = 2
                ModeChannel = 1
                ModeValue = 50
            End Sub
            Public Overrides ReadOnly Property ChildStatus As lorvitroStack
                Get
                    Dim stack As New lorvitroStack
                    stack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                    With stack
                        .PushStatus("ModeChannel", ModeChannel.ToString)
                        .PushStatus("ModeValue", ModeValue.ToString)
                        .PushStatus("FolderChannel", FolderChannel.ToString)
                        .PushStatus("FileChannel", FileChannel.ToString)
                    End With
                    Return stack
                End Get
            End Property
        End Class
        Public Enum eDeviceType
            unsupported = 0
            dmx = 1
            dmxsd = 2
            usbio4 = 3
            usbio8 = 4
            helios = 5
            camera = 6
            still = 7
            wmp = 8
            scene = 9
            chord = 10
            audio = 11
            slide = 12
        End Enum
    End Class
    ''' <summary>
    ''' Builds SD card content for a dmxsd device and finds the removable drive it should be written
    ''' to.
    ''' </summary>
    Public Class clsDMXSD
        Inherits lorvitroBase
        ''' <summary>
        ''' Ready rejects configs with more entries than this, and Build_SD spreads folder values
        ''' over this range.
        ''' </summary>
        Public Const MAXFILESPERSD As Integer = 256 ' 2 ^ 8
        Private Const MAXFILESPERFOLDER As Integer = 1
        Public Const CH1INIT As Integer = 50
        '40 to 65 inclusively is SDCARD mode
        '66 to 95 inclusively is Circle Mode
        '96 to 120 inclusively is Blink Mode
        '121 to 140 inclusively is Read Mode
        '141 to 160 inclusively is Write Mode
        '161 to 180 inclusively is Delete Mode
        '181 to 200 inclusively is Copy Mode
        Public Const FOLDERPREFIX As String = "FLDR"
        ''' <summary>
        ''' Names the .prg listing files, which are zzz followed by the folder index; SelectILDA
        ''' hides lookup keys that start with this prefix.
        ''' </summary>
        Public Const PRGPREFIX As String = "zzz"
        Public Const PRGSUFFIX As String = "prg"
        Private _selectedmxsd As String
        Public Sub New(ByVal device As clsShowControl.clsDevice)
            MyBase.New()
            _device = device
        End Sub
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim stack As New lorvitroStack
                With stack
                    .PushSep(NameOf(clsDMXSD), lorvitroStack.eSepType.maj)
                    If _sdletter <> "" Then
                        .Push("sd:" & _sdletter & " " & _sdlabel, lorvitroMessage.eSeverity.msInfo)
                    End If
                    ' The reported config comes from clsShowSupport.Current with an empty name,
                    ' not from this instance's device.
                    Dim sdconfig As clsDMXSD.clsDMXSDConfig = clsShowSupport.Current.GetDMXSDConfig("", Nothing)
                    .Push(sdconfig.Status, lorvitroMessage.eSeverity.msInfo)
                End With
                Return stack
            End Get
        End Property
        Private _device As clsShowControl.clsDevice
        Public ReadOnly Property Device() As clsShowControl.clsDevice
            Get
                Return _device
            End Get
        End Property
        ''' <summary>
        ''' Reports cumulative progress from 0 to 100 together with a step message during a build or
        ''' a drive scan.
        ''' </summary>
        Public Event Progress(ByVal percent As Integer, message As String)
        Private _progress As Integer
        ''' <summary>
        ''' Progress accumulates across calls and is clamped at 100; reset starts again from 0.
        ''' Build_SD begins with 5 + 5 + 1 = 11 before its first entry.
        ''' </summary>
        Private Sub Build_Progress(ByVal progressincr As Integer, ByVal message As String, Optional reset As Boolean = False)
            If reset Then
                _progress = 0
            End If
            _progress += progressincr
            If _progress > 100 Then
                _progress = 100
            End If
            RaiseEvent Progress(_progress, message)
        End Sub
        ''' <summary>
        ''' Stages one folder per config entry under the music-show SD staging path. Each folder
        ''' receives a copy of the entry's ILDA file and a .prg listing, and the entry's DMX cue is
        ''' set to the mode, folder and file channel values that select it. The staged tree is then
        ''' copied to the SD card, and the config is committed only if a card was found.
        ''' </summary>
        Public Sub Build_SD(ByVal config As clsDMXSD.clsDMXSDConfig)
            Dim prglines As New List(Of String)
            Dim prgfolder As String = ""
            Build_Progress(5, "preparing channels", True)
            Dim ilda As String
            ' Starts from all-zero channels for the device and sets the SD mode value once; only
            ' the folder and file values change per entry.
            Dim DMXbuffer As New clsChannels(Device.Channels.Count)
            DMXbuffer.SetChannelValue(Device.SDSupport.ModeChannel, Device.SDSupport.ModeValue)
            Build_Progress(5, "preparing config files")
            ' Clears earlier FLDR folders from the staging area; cleanup stops at the first folder
            ' or file that does not look like build output.
            cleanup(clsMusicShow.MUSICSHOWDMXSDSDCARD)
            Build_Progress(1, "cleanup " & clsMusicShow.MUSICSHOWDMXSDSDCARD)
            Dim entrycount As Integer = config.Lookup.Count
            ' Dividing by one makes this equal to the entry count, so each entry gets its own
            ' folder.
            Dim maxfoldersneeded As Integer = Math.Ceiling(entrycount / 1)
            Dim entriesleft As Integer = entrycount
            Dim folderindex As Integer = 0
            Dim fileingolderindex As Integer = 0
            Dim folderin1024 As Integer
            Dim filein1024 As Integer
            For Each entry As clsDMXSD.clsDMXSDConfig.clsDMXSDConfigEntry In config.Lookup.Values
                ' A new folder is opened for the first entry and whenever the current folder
                ' already holds one file, and the previous folder's .prg is written before moving
                ' on.
                If String.IsNullOrEmpty(prgfolder) OrElse fileingolderindex >= 1 Then
                    If prgfolder <> "" Then
                        WritePRGFile(folderindex, prgfolder, prglines)
                        folderindex += 1
                    End If
                    fileingolderindex = 0
                    ' The folder name is appended directly to the staging path, giving FLDR000,
                    ' FLDR001 and so on, so that path must end with a separator for these to be
                    ' subfolders.
                    prgfolder = clsMusicShow.MUSICSHOWDMXSDSDCARD & FOLDERPREFIX & folderindex.ToString("000")
                    System.IO.Directory.CreateDirectory(prgfolder)
                    ' Spreads folders evenly over 0 to 255. With 4 entries the step is 256 \ 4 =
                    ' 64, giving folder values 0, 64, 128 and 192; with 0 entries Math.Max avoids
                    ' a division by zero. With more than 256 entries the step becomes 0, which
                    ' Ready rules out.
                    folderin1024 = folderindex * (MAXFILESPERSD \ Math.Max(1, maxfoldersneeded))
                End If
                fileingolderindex += 1
                ' Math.Min(1, ...) is at most 1, so the branch below never runs and the file value
                ' is 0 for every entry.
                Dim remaingfilesinfolder As Integer = Math.Min(1, entriesleft)
                If remaingfilesinfolder > 1 Then
                    filein1024 = (fileingolderindex - 1) * (MAXFILESPERSD \ (remaingfilesinfolder - 1))
                Else
                    filein1024 = 0
                End If
                ilda = entry.DisplayName
                ' DisplayName has no extension, so ".ild" is appended and the staged copy is named
                ' after the entry's display name.
                If Not ilda.EndsWith(".ild", StringComparison.OrdinalIgnoreCase) Then ilda &= ".ild"
                ' A missing source file is skipped without an error, but the entry is still listed
                ' in the .prg and its cue is still set.
                If Not String.IsNullOrEmpty(entry.SourceFile) AndAlso File.Exists(entry.SourceFile) Then
                    File.Copy(entry.SourceFile, prgfolder & "\" & ilda, True)
                End If
                DMXbuffer.SetChannelValue(Device.SDSupport.FolderChannel, folderin1024)
                DMXbuffer.SetChannelValue(Device.SDSupport.FileChannel, filein1024)
                If entry.DMXCue IsNot Nothing Then
                    entry.DMXCue.Action = clsDeviceCue.eCueAction.Show
                    entry.DMXCue.DeviceName = Device.DeviceName
                    ' The cue's DMX string is the full device channel list, for example "50,64,0"
                    ' for a 3-channel device in the second of four folders.
                    entry.DMXCue.DMXString = DMXbuffer.CommandString
                End If
                ' Each record has the form "name.ild,scan,frame", for example "intro.ild,30,30".
                prglines.Add(entry.PRGRecord)
                entriesleft -= 1
                Build_Progress(2, prgfolder)
            Next
            'if any left
            If prgfolder <> "" AndAlso prglines.Count > 0 Then
                WritePRGFile(folderindex, prgfolder, prglines)
            End If
            CopySD()
            ' When no SD card was located, the config is neither retitled nor committed, and the
            ' staging folders stay in place.
            If _sdletter = "" Then Exit Sub
            Build_Progress(10, "copy to sd")
            config.Title = Device.DeviceName
            clsShowSupport.Current.DMXSDConfigFiles.Commit(config)
            ' The increment is clamped, so this reports exactly 100.
            Build_Progress(100, "build indexes")
        End Sub
        ''' <summary>
        ''' Deletes FLDR subfolders and their .ild and .prg files below path. Before deleting, each
        ''' subfolder must contain "\FLDR" in its path, or be the System Volume Information folder,
        ''' and each file must be an .ild or .prg. At the first mismatch a message is shown and the
        ''' method returns, with earlier folders already deleted. Files directly in path are never
        ''' touched.
        ''' </summary>
        Private Sub cleanup(ByVal path As String)
            If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
            For Each subdir As String In Directory.GetDirectories(path)
                If Not subdir.Contains("\" & FOLDERPREFIX) AndAlso Not subdir.ToUpper.Contains("SYSTEM VOLUME INFORMATION") Then
                    MsgBox("Possible incorrect target (folder " & subdir & ") notify support", MsgBoxStyle.OkOnly, "lorvitroMusicShow")
                    Exit Sub
                End If
                For Each file As String In Directory.GetFiles(subdir)
                    ' The .ILD test ignores case, while the .prg test matches lower case only.
                    If Not file.ToUpper.EndsWith(".ILD") AndAlso Not file.EndsWith(".prg") AndAlso Not subdir.ToUpper.Contains("SYSTEM VOLUME INFORMATION") Then
                        MsgBox("Possible incorrect target (file " & file & "), notify support", MsgBoxStyle.OkOnly, "lorvitroMusicShow")
                        Exit Sub
                    End If
                    Delete(file)
                Next
                System.IO.Directory.Delete(subdir, True)
            Next
        End Sub
        ''' <summary>
        ''' Locates the SD card unless one was already found, clears its FLDR folders, and recreates
        ''' each staged folder on the card with all of its files. It then ejects the drive and tells
        ''' the user the card can be removed. When no card with the right label is found it shows a
        ''' message and returns without copying.
        ''' </summary>
        Private Sub CopySD()
            Dim md As New clsMusicShow()
            Dim subdir As String
            Build_Progress(1, "determining sd address")
            If _sdletter = "" Then
                If Not SDAvail(True) Then
                    MsgBox("SD target must be labeled " & _device.DeviceName & ", correct to proceed.", MsgBoxStyle.OkOnly, "lorvitroMusicShow")
                    Exit Sub
                End If
            End If
            cleanup(_sdletter)
            Build_Progress(1, "cleanup sd")
            For Each path As String In Directory.GetDirectories(clsMusicShow.MUSICSHOWDMXSDSDCARD)
                subdir = _sdletter & md.folderpart(path, 0)
                Directory.CreateDirectory(subdir)
                Build_Progress(2, "sd " & subdir)
                For Each file As String In Directory.GetFiles(path)
                    ' The two-argument File.Copy does not overwrite, so this depends on cleanup
                    ' having removed the old files from the card.
                    System.IO.File.Copy(file, subdir & "\" & md.filepart(file, False))
                Next
            Next
            EjectUsbDrive(_sdletter)
            Remove()
        End Sub
        ''' <summary>
        ''' Clearing the attributes first allows read-only files to be deleted.
        ''' </summary>
        Private Sub Delete(ByVal file As String)
            System.IO.File.SetAttributes(file, IO.FileAttributes.Normal)
            System.IO.File.Delete(file)
        End Sub
        Private Sub Remove()
            MsgBox("it Is now ok To remove USB/SD card", MsgBoxStyle.OkOnly, "jalmeLor")
        End Sub

        Private _sdlabel As String = "" ' initial label it should have
        Private _sdletter As String = ""
        Public ReadOnly Property SDLabel As String
            Get
                Return _sdlabel
            End Get
        End Property
        Public ReadOnly Property SDLetter As String
            Get
                Return _sdletter
            End Get
        End Property

        ''' <summary>
        ''' Considers only removable, ready drives whose volume label equals the device name,
        ''' ignoring case, and skips drives that throw while being queried. One match is chosen
        ''' directly; several matches, with prompting allowed, are offered for the user to pick
        ''' from. No match or a cancelled prompt returns False with the letter and label left empty.
        ''' </summary>
        Public Function SDAvail(Optional allowPrompt As Boolean = True) As Boolean
            Dim targetLabel As String = _device.DeviceName ' your exact label
            Dim candidates As New List(Of IO.DriveInfo)
            _sdletter = ""
            _sdlabel = ""

            Build_Progress(0, "Scanning PC for SD card...", True)

            Dim drives() As IO.DriveInfo = IO.DriveInfo.GetDrives()
            ' Each drive adds an equal share of progress; 3 drives add 100 \ 3 = 33 each.
            Dim progressPerDrive As Integer = If(drives.Length > 0, 100 \ drives.Length, 10)

            For Each drive In drives
                Build_Progress(progressPerDrive, $"Checking drive {drive.Name}...")
                Try
                    If drive.DriveType = IO.DriveType.Removable AndAlso
                   drive.IsReady AndAlso
                   drive.VolumeLabel.Equals(targetLabel, StringComparison.OrdinalIgnoreCase) Then
                        candidates.Add(drive)
                    End If
                Catch ex As Exception
                    ' Ignore any exceptions caused by inaccessible or unavailable drives
                    ' This ensures the method doesn't crash due to drives that can't be checked
                End Try
            Next
            If candidates.Count = 1 Then
                _sdletter = candidates(0).Name
                _sdlabel = candidates(0).VolumeLabel
                Build_Progress(100, $"Found '{targetLabel}' on {_sdletter}")
                Return True
            ElseIf candidates.Count > 1 AndAlso allowPrompt Then
                Dim displayItems As New List(Of String)
                For Each c In candidates
                    displayItems.Add($"{c.Name} ({c.VolumeLabel})")
                Next
                Dim selection As String = PromptForSelection(
                displayItems,
                "Select Target SD Card",
                $"Multiple '{targetLabel}' SD Cards Found:",
                Nothing)
                If Not String.IsNullOrEmpty(selection) Then
                    ' Display items look like "E:\ (LABEL)", so the first space-separated token is
                    ' the drive root, such as "E:\".
                    Dim parts As String() = selection.Split(" "c)
                    If parts.Length > 0 Then
                        _sdletter = parts(0)
                        ' The label is set to the target name rather than read back from the
                        ' chosen drive; the two can differ only in letter case.
                        _sdlabel = targetLabel
                        Build_Progress(100, $"Selected '{_sdlabel}' on {_sdletter}")
                        Return True
                    End If
                End If
            End If
            Build_Progress(100, $"No SD card labeled '{targetLabel}' found.")
            Return False
        End Function
        ''' <summary>
        ''' Writes the collected records to zzzNNN.prg inside the given folder, for example
        ''' zzz003.prg for folder 3, then empties the shared list so the next folder starts fresh.
        ''' An empty list writes no file.
        ''' </summary>
        Private Sub WritePRGFile(ByVal foldindex As Integer, ByVal path As String, ByRef prgcontents As List(Of String))
            If prgcontents.Count > 0 Then
                Dim prgfile As String = PRGPREFIX & foldindex.ToString("000") & ".prg"
                Using sw As New StreamWriter(path & "\" & prgfile)
                    For Each content As String In prgcontents
                        sw.WriteLine(content)
                    Next
                End Using
                prgcontents.Clear()
            End If
        End Sub
        ''' <summary>
        ''' Lists the ILDA files of one SD card. Entries are held in a dictionary keyed by display
        ''' name, ignoring case, and exposed to XML as an array.
        ''' </summary>
        <XmlRoot("DMXSDConfig")>
        Public Class clsDMXSDConfig
            Inherits lorvitroBase
            Public Const XMLHEADER As String = "DMXSDConfig"
            Public Const XMLSUFFIX As String = ".DMXSDConfig.xml"
            <XmlElement("Title", Order:=1)> Public Property Title As String
            <XmlIgnore> Public Lookup As New Dictionary(Of String, clsDMXSDConfigEntry)(StringComparer.OrdinalIgnoreCase)
            <XmlElement("DMXSDConfigEntry", Order:=2)>
            Public Property ConfigEntriesArray() As clsDMXSDConfigEntry()
                Get
                    If Lookup Is Nothing Then Return Array.Empty(Of clsDMXSDConfigEntry)()
                    Return Lookup.Values.ToArray()
                End Get
                Set(value As clsDMXSDConfigEntry())
                    ' While loading, entries with an empty display name or a display name already
                    ' present are dropped, so the first one wins.
                    Lookup.Clear()
                    If value IsNot Nothing Then
                        For Each entry In value
                            Dim key = entry.DisplayName
                            If Not String.IsNullOrEmpty(key) AndAlso Not Lookup.ContainsKey(key) Then
                                Lookup.Add(key, entry)
                            End If
                        Next
                    End If
                End Set
            End Property
            Public Sub New()
                MyBase.New()
                ' Stays False until Load_EntriesFromFolder finds its source folder.
                IsLoaded = False
            End Sub
            Public Overrides ReadOnly Property ChildStatus As lorvitroStack
                Get
                    Dim stack As New lorvitroStack
                    With stack
                        .PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                        .PushStatus("Name", Title)
                        .PushStatus(NameOf(SDDeviceName), SDDeviceName)
                        .PushStatus("xmlfile", XMLFile)
                        For Each entry In Lookup
                            .Push(entry.Value.Status, lorvitroMessage.eSeverity.msInfo)
                        Next
                    End With
                    Return stack
                End Get
            End Property
            ''' <summary>
            ''' Returns Nothing when no entry has this display name.
            ''' </summary>
            <XmlIgnore> Public ReadOnly Property ILDA(ByVal ifile As String) As clsDMXSDConfigEntry
                Get
                    If Lookup.ContainsKey(ifile) Then
                        Return Lookup(ifile)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property
            Public ReadOnly Property ILDAExists(ByVal ifile As String) As Boolean
                Get
                    ' The guard avoids calling ContainsKey with Nothing, which throws
                    ' ArgumentNullException on a Dictionary.
                    If String.IsNullOrWhiteSpace(ifile) Then Return False
                    Return Lookup.ContainsKey(ifile)
                End Get
            End Property
            <XmlIgnore> Public ReadOnly Property ILDAList As List(Of String)
                Get
                    Return Lookup.Keys.ToList()
                End Get
            End Property
            ''' <summary>
            ''' Not written to XML, so after loading from a file it stays empty until set again;
            ''' ILDADEFAULT cues resolve their device through it.
            ''' </summary>
            <XmlIgnore> Public Property SDDeviceName As String = String.Empty

            ''' <summary>
            ''' Rebuilds the configuration from the given source folder and SD device name.
            ''' Replaces any existing entries.
            ''' </summary>
            ''' <param name="sourceFolder">Path to the folder containing ILDA (.ild) files.</param>
            ''' <param name="sddevicename">The name of the SD device associated with this config.</param>
            Public Sub BuildSDSource(ByVal sourceFolder As String, ByVal sddevicename As String)
                ' Clearing first means entries from an earlier source are discarded even if the
                ' new folder does not exist.
                SDDeviceName = sddevicename
                Lookup.Clear()
                Load_EntriesFromFolder(sourceFolder)
            End Sub
            ''' <summary>
            ''' Searches the folder and all its subfolders for .ild files and creates one entry per
            ''' file, with scan and frame speed 30 and a Show cue for the SD device. The frame count
            ''' comes from the file when clsILDA can read it, and is 1 otherwise. Files sharing a
            ''' base name in different subfolders collapse to the first one found. A missing folder
            ''' leaves Lookup empty and IsLoaded unchanged.
            ''' </summary>
            Private Sub Load_EntriesFromFolder(ByVal sourceFolder As String)
                If Directory.Exists(sourceFolder) Then

                    Dim d As New DirectoryInfo(sourceFolder)

                    For Each fi As FileInfo In d.GetFiles("*.ild", SearchOption.AllDirectories)


                        ' Default values
                        Dim frameCount As Integer = 1
                        Dim currentEntry As clsDMXSDConfigEntry

                        ' Try to get frame count using clsILDA
                        Try
                            Using ilda As New clsILDA(fi.FullName)
                                frameCount = ilda.FrameCount
                            End Using
                        Catch
                            frameCount = 1
                        End Try

                        currentEntry = New clsDMXSDConfigEntry With {
                                    .SourceFile = fi.FullName,
                                    .ScanSpeed = 30,
                                    .FrameSpeed = 30,
                                    .FrameCount = frameCount,
                                    .DMXCue = New clsDMXCue With {
                                        .Action = clsDeviceCue.eCueAction.Show,
                                        .DeviceName = SDDeviceName
                                    }
                                }

                        If Not Lookup.ContainsKey(currentEntry.DisplayName) Then
                            Lookup.Add(currentEntry.DisplayName, currentEntry)
                        End If

                    Next
                    IsLoaded = True
                End If
            End Sub

            ''' <summary>
            ''' Determines whether the current configuration is valid for building SD card data.
            ''' </summary>
            ''' <param name="errorMessage">Populates with a summary of issues if validation fails.</param>
            ''' <returns>True if configuration is valid and ready for SD build; otherwise False.</returns>
            Public Function Ready(ByRef errorMessage As String) As Boolean
                Dim errors As New List(Of String)

                ' Check basic state
                If Lookup Is Nothing OrElse Lookup.Count = 0 Then
                    errors.Add("• No ILDA entries available to build.")
                End If

                ' Validate count
                If Lookup IsNot Nothing AndAlso Lookup.Count > clsDMXSD.MAXFILESPERSD Then
                    errors.Add($"• Entry count ({Lookup.Count}) exceeds maximum supported ({clsDMXSD.MAXFILESPERSD}).")
                End If

                ' Validate file existence and integrity
                If Lookup IsNot Nothing AndAlso Lookup.Count > 0 Then
                    For Each entry In Lookup.Values
                        If String.IsNullOrWhiteSpace(entry.SourceFile) OrElse Not IO.File.Exists(entry.SourceFile) Then
                            errors.Add($"• File missing: '{entry.DisplayName}'")
                            ' A missing file is not opened, so it is reported once rather than
                            ' also as unreadable.
                            Continue For
                        End If

                        ' Try loading the ILDA file and check if it's valid
                        Try
                            Using ilda As New clsILDA(entry.SourceFile)
                                If Not ilda.IsValid Then
                                    errors.Add($"• Corrupt/Invalid ILDA format: '{entry.DisplayName}'")
                                End If
                            End Using
                        Catch ex As Exception
                            errors.Add($"• Unreadable ILDA file '{entry.DisplayName}': {ex.Message}")
                        End Try
                    Next
                End If

                ' Build result
                If errors.Count > 0 Then
                    errorMessage = "Configuration validation failed with the following issues:" & vbCrLf & vbCrLf & String.Join(vbCrLf, errors)
                    Return False
                Else
                    errorMessage = String.Empty
                    Return True
                End If
            End Function

            ''' <summary>
            ''' Displays a GUI selection dialog to choose one of the available ILDA filenames.
            ''' </summary>
            ''' <returns>The selected ILDA filename, or Nothing if canceled.</returns>
            Public Function SelectILDA() As clsDMXSDConfigEntry
                Dim result As clsDMXSDConfigEntry = Nothing
                Dim displayEntries As New List(Of String)

                For Each kvp In Lookup
                    If Not kvp.Key.StartsWith(PRGPREFIX, StringComparison.OrdinalIgnoreCase) Then
                        displayEntries.Add(kvp.Key)
                    End If
                Next
                Dim selectedKey = PromptForSelection(displayEntries, "Select SDCard ILDA File", "Available ILDA:", Nothing)
                If Not String.IsNullOrEmpty(selectedKey) Then
                    result = ILDA(selectedKey)
                End If
                Return result
            End Function
            ''' <summary>
            ''' One ILDA file on the card: its source path, playback speeds, frame count and the DMX
            ''' cue that selects it.
            ''' </summary>
            <XmlType("DMXSDConfigEntry")>
            Public Class clsDMXSDConfigEntry
                Inherits lorvitroBase
                Public Const XMLHEADER As String = "DMXSDConfigEntry"
                Public Sub New()
                    MyBase.New
                    DMXCue = New clsDMXCue()
                    FrameCount = 1
                    SourceFile = String.Empty
                End Sub
                Public Overrides ReadOnly Property ChildStatus As lorvitroStack
                    Get
                        Dim stack As New lorvitroStack
                        With stack
                            .PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                            .PushStatus("sourcefile", SourceFile)
                            .PushStatus("displayname", DisplayName)
                            .PushStatus("scan", ScanSpeed.ToString)
                            .PushStatus("framerate", FrameSpeed.ToString)
                            .PushStatus("framecount", FrameCount.ToString)
                            If DMXCue IsNot Nothing Then
                                .Push(DMXCue.Status, lorvitroMessage.eSeverity.msInfo)
                            End If
                        End With
                        Return stack
                    End Get
                End Property
                <XmlElement("DMXCue", Order:=5)> Public Property DMXCue As clsDMXCue
                <XmlElement("FrameCount", Order:=4)> Public Property FrameCount As Integer
                <XmlElement("FrameSpeed", Order:=2)> Public Property FrameSpeed As Decimal
                <XmlElement("ScanSpeed", Order:=3)> Public Property ScanSpeed As Integer
                <XmlElement("SourceFile", Order:=1)> Public Property SourceFile As String
                ''' <summary>
                ''' "C:\shows\intro.ild" gives "intro", which is also the entry's key in Lookup;
                ''' ILDAName below gives "intro.ild".
                ''' </summary>
                <XmlIgnore> Public ReadOnly Property DisplayName() As String
                    Get
                        If Not String.IsNullOrEmpty(SourceFile) Then
                            Return Path.GetFileNameWithoutExtension(SourceFile)
                        Else
                            Return String.Empty
                        End If
                    End Get
                End Property
                <XmlIgnore> Public ReadOnly Property ILDAName As String
                    Get
                        If Not String.IsNullOrEmpty(SourceFile) Then
                            Return Path.GetFileName(SourceFile)
                        Else
                            Return String.Empty
                        End If
                    End Get
                End Property
                ''' <summary>
                ''' Joins the file name and both speeds with commas to form one .prg line, for
                ''' example "intro.ild,30,30".
                ''' </summary>
                <XmlIgnore> Public ReadOnly Property PRGRecord As String
                    Get
                        Return ILDAName & "," & ScanSpeed.ToString & "," & FrameSpeed.ToString
                    End Get
                End Property
            End Class
        End Class
        ''' <summary>
        ''' Orders strings with the Windows shell's logical comparison, in which embedded numbers
        ''' compare by value, so "file2" sorts before "file10".
        ''' </summary>
        Public Class LogicalStringComparer
            Implements IComparer, IComparer(Of String)
            <System.Runtime.InteropServices.DllImport("shlwapi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
            Private Shared Function StrCmpLogicalW(ByVal x As String, ByVal y As String) As Integer
            End Function
            ''' <summary>
            ''' The non-generic overload converts both arguments with CStr and defers to the string
            ''' overload.
            ''' </summary>
            Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Return Compare(CStr(x), CStr(y))
            End Function
            Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
                Return StrCmpLogicalW(x, y)
            End Function
        End Class
        ''' <summary>
        ''' Swaps an SD card between the PC and the laser through an external switching tool, and
        ''' replaces the card's SHOW.ILD in between.
        ''' </summary>
        Public Class LaserMuxController
            Private Const MuxCliPath As String = "C:\Tools\sdwire.exe"
            ' Adjust if needed
            Private Const LaserDriveLetter As String = "E:\"
            ' Replace with actual letter

            Public Sub UploadIldaFilesToLaser(ildFilePath As String)
                Try
                    Console.WriteLine("Switching SD Card to PC...")
                    RunMuxCommand("switch host")

                    If Not WaitForDrive(LaserDriveLetter, timeoutSeconds:=10) Then
                        Throw New Exception("Timed out waiting for SD card drive to mount.")
                    End If

                    Console.WriteLine("Writing ILDA file...")
                    Dim destination As String = Path.Combine(LaserDriveLetter, "SHOW.ILD")
                    File.Copy(ildFilePath, destination, True)

                    Console.WriteLine("Flushing and ejecting drive...")
                    EjectDrive(LaserDriveLetter)
                    System.Threading.Thread.Sleep(1000) ' Give time for Windows to release the drive

                    Console.WriteLine("Switching SD Card to Laser...")
                    RunMuxCommand("switch dut")

                    Console.WriteLine("Success! Laser can now play the new ILDA file.")

                Catch ex As Exception
                    ' Hands the card back to the laser even after a partial failure; the bare
                    ' Throw keeps the original exception and its stack trace.
                    Try
                        RunMuxCommand("switch dut")
                    Catch
                    End Try
                    Throw
                End Try
            End Sub

            Private Sub EjectDrive(driveLetter As String)
                ' Reduces "E:\" to "E" so the PowerShell command can append the colon itself.
                Dim driveName As String = driveLetter.Replace("\", "").Replace(":", "")
                Dim psCommand As String = $"(New-Object -comObject Shell.Application).Namespace(17).ParseName('{driveName}:').InvokeVerb('Eject')" ' PowerShell eject logic
                Dim psi As New ProcessStartInfo("powershell", "-Command " & psCommand) With {.CreateNoWindow = True, .UseShellExecute = False}
                Using proc = Process.Start(psi)
                    proc.WaitForExit()
                End Using
            End Sub

            ''' <summary>
            ''' Runs the switching tool with the given arguments and blocks until it exits.
            ''' </summary>
            Private Sub RunMuxCommand(ByVal arguments As String)
                Dim psi As New ProcessStartInfo()
                psi.FileName = MuxCliPath
                psi.Arguments = arguments
                psi.UseShellExecute = False
                psi.CreateNoWindow = True
                psi.RedirectStandardOutput = True

                Using proc = Process.Start(psi)
                    proc.WaitForExit()
                End Using
            End Sub

            ''' <summary>
            ''' Polls the drive list every 500 ms until a ready drive with this exact name appears
            ''' or the timeout passes. DriveInfo.Name has the form "E:\", so the argument must
            ''' include the trailing backslash.
            ''' </summary>
            Private Function WaitForDrive(ByVal driveLetter As String, ByVal timeoutSeconds As Integer) As Boolean
                Dim sw As New Stopwatch
                sw.Start()

                While sw.Elapsed.TotalSeconds < timeoutSeconds
                    For Each drive As DriveInfo In DriveInfo.GetDrives()
                        If drive.Name.Equals(driveLetter, StringComparison.OrdinalIgnoreCase) AndAlso drive.IsReady Then
                            Return True
                        End If
                    Next
                    Threading.Thread.Sleep(500)
                End While

                Return False
            End Function

        End Class
        Public Enum eBuildType
            btFromValidated 'from all previously validated dmxsdconfigs (default)
            btFromPending 'from any pending dmxsdconfig
        End Enum
    End Class
End Class
