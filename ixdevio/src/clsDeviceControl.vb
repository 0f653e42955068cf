' Models a show's controllable devices and the files around them. clsDeviceControl builds four
' parts in order: a catalog of support files scanned from the show folders, the device list
' (built-in devices plus device XML files), per-device channel setting files found through that
' catalog, and an index of the files staged for a laser SD card. Channel values flow from device
' cues, device settings or SD entries into the shared 512-byte DMXBuffer, each placed at its
' device's start address. clsDMXSD stages source files into numbered folders with a program file
' per folder and copies them to a removable card. Many properties ask the user to pick from a list
' instead of failing.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Windows.Forms


''' <summary>
''' Gets its message Stack, Push, FlushStack and ContainsErrors from lorvitroBase, which every
''' nested container class here also inherits; child errors are copied into this object's stack
''' rather than thrown.
''' </summary>
Public Class clsDeviceControl
    Inherits lorvitroBase

#Region "class declarations"

    ''' <summary>
    ''' Holds the channels of one device or board, keyed by channel number so each number appears
    ''' once; XML sees them only through ChannelsArray.
    ''' </summary>
    <XmlRoot("Channels")>
    Public Class clsChannels
        ''' <summary>
        ''' 512 matches one DMX universe; SetChannel rejects numbers above it and Status only images
        ''' channels up to it.
        ''' </summary>
        Public Const MAX_CHANNELS As Integer = 512
        ''' <summary>
        ''' Only SetChannel enforces the 0 to 255 range; AddChannel, SetChannelValue and the
        ''' constructors accept any integer.
        ''' </summary>
        Public Const MAX_CHANNELVALUE As Integer = 255
        Public Const MIN_CHANNELVALUE As Integer = 0
        Public Const XMLHEADER As String = "Channels"

        ''' <summary>
        ''' One channel: its number, current level, and optional display data (function name, range
        ''' text, tooltip, highlight color) used by the board view.
        ''' </summary>
        <XmlType("Channel")>
        Public Class clsChannel
            ''' <summary>
            ''' Not stored; ChannelStatus derives it from Value, where -2 and -1 are reserved as
            ''' sentinels outside the normal 0-255 range.
            ''' </summary>
            Public Enum eChannelStatus
                Empty
                Normal
                InError
            End Enum

            Public Const XMLHEADER As String = "Channel"


            ''' <summary>
            ''' Every other constructor chains here, so a new channel is untagged, has the Window
            ''' background color, value 0, channel number 0 and no function or descriptions.
            ''' </summary>
            Public Sub New()
                Me.IsColorTagged = False
                Me.TooltipText = Nothing
                Me.Value = 0
                Me.HighlightColor = Drawing.SystemColors.Window
            End Sub

            Public Sub New(channel As Integer)
                Me.New()
                Me.ChannelNumber = channel
            End Sub

            ''' <summary>
            ''' The function name is upper-cased here but not when set through the property, so the
            ''' two paths can store different cases; a Nothing function makes ToUpper throw
            ''' NullReferenceException.
            ''' </summary>
            Public Sub New(channel As Integer,
           channelfunction As String,
           rangedescriptions As String)
                Me.New()
                Me.ChannelNumber = channel
                Me.ChannelFunction = channelfunction.ToUpper
                Me.ChannelRangeDescriptions = rangedescriptions
            End Sub

            ''' <summary>
            ''' Passing a highlight is what marks the channel as color tagged; for example New
            ''' clsChannel(5, 128) gives channel 5 at level 128, untagged, with the Window color.
            ''' </summary>
            Public Sub New(
            channel As Integer,
            value As Integer,
            Optional highlight As Color? = Nothing,
               Optional ByVal tip As String = Nothing
           )
                Me.New
                ChannelNumber = channel
                Me.Value = value
                If highlight.HasValue Then
                    HighlightColor = highlight.Value
                    IsColorTagged = True
                Else
                    HighlightColor = SystemColors.Window
                    IsColorTagged = False
                End If
                TooltipText = tip
            End Sub

            ''' <summary>
            ''' Excluded from XML because it is computed each time from Value.
            ''' </summary>
            <XmlIgnore>
            Public ReadOnly Property ChannelStatus As eChannelStatus
                Get
                    Dim result As eChannelStatus
                    ' Value -2 gives InError, -1 gives Empty, and every other value, including 0
                    ' to 255 and anything out of range, gives Normal.
                    Select Case Me.Value
                        Case -2
                            result = eChannelStatus.InError
                        Case -1
                            result = eChannelStatus.Empty
                        Case Else
                            result = eChannelStatus.Normal
                    End Select
                    Return result
                End Get
            End Property

            ''' <summary>
            ''' The Order numbers fix element order in the written XML; reordering them changes the
            ''' layout existing files were written with.
            ''' </summary>
            <XmlElement("ChannelFunction", Order:=1)>
            Public Property ChannelFunction As String

            <XmlElement("ChannelNumber", Order:=2)>
            Public Property ChannelNumber As Integer

            <XmlElement("ChannelRangeDescriptions", Order:=3)>
            Public Property ChannelRangeDescriptions As String

            ''' <summary>
            ''' The Color itself is skipped by the serializer; HighlightColorAsHtml below carries it
            ''' as text in both directions.
            ''' </summary>
            <XmlIgnore>
            Public Property HighlightColor As Color
            <XmlElement("HighlightColor", Order:=4)>
            Public Property HighlightColorAsHtml As String
                Get
                    ' ColorTranslator writes either a color name or an #RRGGBB form, and FromHtml
                    ' reads both back.
                    Return ColorTranslator.ToHtml(HighlightColor)
                End Get
                Set(value As String)
                    ' An empty or unparseable value leaves the color as Color.Empty, not the
                    ' Window default; IsColorTagged is its own element, so the tag flag is not
                    ' changed by this setter.
                    If Not String.IsNullOrEmpty(value) Then
                        Try
                            ' FromHtml throws on text it cannot read; the error is only written to
                            ' the console so one bad color does not stop the whole file from
                            ' loading.
                            HighlightColor = ColorTranslator.FromHtml(value)
                        Catch ex As Exception
                            Console.WriteLine($"Warning: Could not parse HighlightColorHtml '{value}'. Using default. {ex.Message}")
                            HighlightColor = Color.Empty
                        End Try
                    Else
                        HighlightColor = Color.Empty
                    End If
                End Set
            End Property

            <XmlElement("IsColorTagged", Order:=5)>
            Public Property IsColorTagged As Boolean

            <XmlElement("TooltipText", Order:=6)>
            Public Property TooltipText As String

            <XmlElement("Value", Order:=7)>
            Public Property Value As Integer

            ''' <summary>
            ''' Returns a one-line stack describing this channel; clsChannels.Status calls it
            ''' through the default indexer with a tab as the argument.
            ''' </summary>
            <XmlIgnore>
            Default Public ReadOnly Property status(ByVal [offset] As String) As lorvitroStack
                Get
                    Dim mystack As New lorvitroStack
                    Dim colorstatus As String = ""
                    Dim tipstatus As String = ""
                    Dim function_status As String = ""
                    Dim descriptions_status As String = ""
                    ' Compared by ARGB value, so a Window color read back from XML counts as
                    ' untagged even though it is a different Color instance with a different name.
                    If Me.HighlightColor.ToArgb <> Drawing.SystemColors.Window.ToArgb Then
                        colorstatus = " Color:" & Me.HighlightColor.ToString
                    End If
                    If Me.TooltipText IsNot Nothing Then
                        tipstatus = " Tip:" & Me.TooltipText
                    End If
                    If Me.ChannelFunction IsNot Nothing Then
                        function_status = " Function:" & Me.ChannelFunction
                        ' Range descriptions are only reported when a function is set, and then
                        ' only as YES, not their text.
                        If Me.ChannelRangeDescriptions IsNot Nothing Then
                            descriptions_status = " Descriptions:YES"
                        End If
                    End If
                    ' Example: channel 3 at level 128 with tip "dimmer" and no function gives
                    ' "Channel:3 Value:128 Tip:dimmer".
                    mystack.push("Channel:" & Me.ChannelNumber.ToString &
                              " Value:" & Me.Value.ToString & colorstatus & tipstatus & function_status & descriptions_status)
                    Return mystack
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Keyed by ChannelNumber; AddChannel and the ChannelsArray setter keep the first channel
        ''' for a number, while SetChannel replaces it.
        ''' </summary>
        Private _channelDict As New Dictionary(Of Integer, clsChannel)

        Public Sub New()
            Me._channelDict = New Dictionary(Of Integer, clsChannel)
        End Sub

        ' Constructor overload (Assumes comma-separated string for initialization)
        Public Sub New(channels As String)
            Me.New() ' Call the parameterless constructor
            ' Process the comma-separated values
            If Not String.IsNullOrEmpty(channels) Then
                ' Position i in the list becomes channel i+1, so "10,0,255" gives channels 1, 2
                ' and 3 at those levels; CInt throws on an empty or non-numeric piece such as the
                ' middle of "1,,2".
                Dim channelArray = Split(channels, ",")
                For i = 0 To channelArray.Length - 1
                    Me.AddChannel(New clsChannel(i + 1, CInt(channelArray(i))))
                Next
            End If
        End Sub

        ' Property to serialize _channels into comma-separated values
        <XmlElement("Channel", Order:=1)>  ' This will map the array to individual <Channel> elements in XML
        Public Property ChannelsArray As clsChannel()
            Get
                ' Return empty array if dictionary is null, otherwise order values by ChannelNumber
                If Me._channelDict Is Nothing Then Return {} ' Return empty array if null
                ' Order by ChannelNumber for serialization
                Return Me._channelDict.Values.OrderBy(Function(c) c.ChannelNumber).ToArray()
            End Get
            Set(value As clsChannel())
                ' Clear existing and add
                Me._channelDict.Clear()
                ' The getter hands the serializer channels sorted by number; this setter rebuilds
                ' the dictionary from the array read from XML, dropping any later duplicate of a
                ' channel number.
                If value IsNot Nothing Then
                    For Each c As clsChannel In value
                        ' Add only if the channel number is not already present.
                        If Not Me._channelDict.ContainsKey(c.ChannelNumber) Then
                            Me._channelDict.Add(c.ChannelNumber, c)
                        End If
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Index i-1 holds channel i's value; CByte throws OverflowException for any value outside
        ''' 0 to 255, including the -1 and -2 sentinels.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property ByteArray() As Byte()
            Get
                Dim bytes(Me._channelDict.Count - 1) As Byte
                For i = 1 To Me._channelDict.Count
                    If Me._channelDict.ContainsKey(i) Then
                        bytes(i - 1) = CByte(Me._channelDict(i).Value)
                    End If
                Next
                Return bytes
            End Get
        End Property

        ''' <summary>
        ''' Default indexer, so device.Channels(3) reads channel 3; a missing number yields Nothing,
        ''' which callers such as DMXBuffer_Dump guard with ?. and clsDMXBoard guards with InRange.
        ''' </summary>
        <XmlIgnore>
        Default Public ReadOnly Property [Channel](index As Integer) As clsChannel
            Get
                '   if channel is not present, return nothing
                If Not Me._channelDict.ContainsKey(index) Then
                    Return Nothing
                End If
                Return Me._channelDict(index)
            End Get
        End Property

        ''' <summary>
        ''' Same result as Count, but without the Nothing check on the dictionary.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property ChannelCount() As Integer
            Get
                Return Me._channelDict.Count
            End Get
        End Property

        ''' <summary>
        ''' Produces the same comma form the string constructor and SetChannelValues(String) read,
        ''' e.g. channels 1 to 3 at 10, 0, 255 give "10,0,255".
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property CommandString As String
            Get
                Dim s As String = ""
                For i = 1 To Me._channelDict.Count
                    If Me._channelDict.ContainsKey(i) Then
                        s = s & Me._channelDict(i).Value.ToString & ","
                    End If
                Next
                ' return string trimming trailing comma
                Return s.TrimEnd(","c)
            End Get
        End Property

        ''' <summary>
        ''' clsDevice.InRange uses this to decide whether a relative channel really exists, which is
        ''' stricter than the address-plus-count span used by DeviceByChannel.
        ''' </summary>
        Public ReadOnly Property ContainsChannel(index As Integer) As Boolean
            Get
                Return Me._channelDict.ContainsKey(index)
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property Count() As Integer
            Get
                If Me._channelDict Is Nothing Then
                    Return 0
                End If
                Return Me._channelDict.Count
            End Get
        End Property

        ''' <summary>
        ''' Lists channels in ascending number order and fills a 512-byte image on the side for the
        ''' optional hex dump.
        ''' </summary>
        Public ReadOnly Property Status(Optional ByVal dump As Boolean = False) As lorvitroStack
            Get
                Dim mystack As New lorvitroStack
                Dim bytes(MAX_CHANNELS - 1) As Byte
                mystack.source = clsChannels.XMLHEADER

                mystack.pushsep(clsChannels.XMLHEADER)
                '      push the channel numbers into a list so we can sort
                Dim keys As List(Of Integer) = Me._channelDict.Keys.ToList
                keys.Sort()
                For Each channel As Integer In keys
                    mystack.push(Me._channelDict(channel)("" & vbTab))
                    ' Channels above 512 still get a status line but have no slot in the dump
                    ' image.
                    If channel <= MAX_CHANNELS Then
                        bytes(channel - 1) = CByte(Me._channelDict(channel).Value)
                    End If
                Next
                ' 010824 optionally dump
                If dump Then mystack.hexdump(bytes)
                Return mystack
            End Get
        End Property

        ''' <summary>
        ''' Silently ignores a second channel with the same number and applies no range check.
        ''' </summary>
        Public Sub AddChannel(channel As clsChannel)
            If Not Me._channelDict.ContainsKey(channel.ChannelNumber) Then
                Me._channelDict.Add(channel.ChannelNumber, channel)
            End If
        End Sub

        ''' <summary>
        ''' Lets For Each walk the channels directly; the order is the dictionary's, not sorted by
        ''' number.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of clsChannel)
            Return Me._channelDict.Values.GetEnumerator
        End Function

        Public Sub SetChannel(channel As clsChannel)
            ' Out-of-range numbers or values are dropped without any message; a valid channel
            ' replaces the stored object for that number.
            If channel.ChannelNumber > 0 AndAlso
                channel.ChannelNumber <= MAX_CHANNELS AndAlso
                channel.Value >= MIN_CHANNELVALUE AndAlso
                channel.Value <= MAX_CHANNELVALUE Then
                If Not Me._channelDict.ContainsKey(channel.ChannelNumber) Then
                    Me._channelDict.Add(channel.ChannelNumber, channel)
                Else
                    Me._channelDict(channel.ChannelNumber) = channel
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the level in place if the channel exists, otherwise adds a bare, untagged
        ''' channel, so it also builds a collection from nothing; no range checks are made.
        ''' </summary>
        Public Sub SetChannelValue(channelnumber As Integer, channelvalue As Integer)
            If Me._channelDict.ContainsKey(channelnumber) Then
                Me._channelDict(channelnumber).Value = channelvalue
            Else
                '   010824 create a new channel object with just value for use by SetChannelValues(name,type,values) 
                Dim newchannel As New clsDeviceControl.clsChannels.clsChannel(channelnumber, channelvalue, Nothing)
                Me._channelDict.Add(newchannel.ChannelNumber, newchannel)
            End If
        End Sub

        ''' <summary>
        ''' Byte i goes to channel i+1, so a 512-byte buffer fills channels 1 to 512.
        ''' </summary>
        Public Sub SetChannelValues(bytes() As Byte)
            For i = 0 To bytes.Length - 1
                Me.SetChannelValue(i + 1, bytes(i))
            Next
        End Sub

        '   010724 for import of commandstring
        Public Sub SetChannelValues(commaseperatedvalues As String)
            ' Empty or blank text leaves the channels as they are; otherwise piece i sets channel
            ' i+1, and a non-numeric piece makes CInt throw after earlier pieces were already
            ' applied.
            If String.IsNullOrWhiteSpace(commaseperatedvalues) Then Exit Sub
            Dim parts = commaseperatedvalues.Split(","c)
            For i = 0 To parts.Length - 1
                Me.SetChannelValue(i + 1, CInt(parts(i)))
            Next
        End Sub
    End Class

    '   base class for device information DMX, Usbio, Camera, Still, Wmp
    Public Class clsDevices
        Inherits lorvitroBase

        ''' <summary>
        ''' Owns every device known to the show, keyed by DeviceName, and answers lookups by name,
        ''' type or DMX channel, prompting the user where a choice is needed.
        ''' </summary>
        Public Const XMLHEADER As String = "Devices"


        ''' <summary>
        ''' One device: its type, DMX start address, name and channel definitions, read from and
        ''' written to a per-device XML file.
        ''' </summary>
        <XmlRoot("Device")>
        Public Class clsDevice
            Inherits lorvitroBase

            ''' <summary>
            ''' The serializer writes these members by name, so renaming one breaks existing device
            ''' files; unsupported (0) is also the type of the blank device lookups return when
            ''' nothing matches.
            ''' </summary>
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

            Public Const XMLHEADER As String = "Device"
            ''' <summary>
            ''' WriteXML and the file resolver use this suffix, so device files are named
            ''' "DeviceName.Device.xml".
            ''' </summary>
            Public Const XMLSUFFIX As String = ".Device.xml"
            '   special entry for the small window list
            Private _displayname As String

            ''' <summary>
            ''' The blank device returned by failed lookups is built here: unsupported type, address
            ''' 0, no channels, not loaded.
            ''' </summary>
            Public Sub New()
                Me.IsLoaded = False
                Me.XMLFile = ""
                Me.Channels = New clsChannels
            End Sub

            Public Sub New(devicename As String, channels As clsChannels)
                Me.New
                Me.DeviceName = devicename
                Me.Channels = channels
            End Sub


            ''' <summary>
            ''' The resolver gets the given name, the device suffix, the devices folder, the XML
            ''' header and a callback that can open a device-file picker; reading happens only when
            ''' the resolved path exists.
            ''' </summary>
            Public Sub New(
       ByVal ifile As String
   )
                Me.New
                '   if no path, look in default root
                Dim _file As String
                _file = lorvitroXML.ResolveFilePath(
           ifile,
           XMLSUFFIX,
           clsMusicShow.MUSICSHOWDEVICES,
           XMLHEADER,
           Function() New clsSupportFiles().DeviceFile(False)?.FullPath
       )

                ' When no file is read, IsLoaded keeps the False set by the default constructor,
                ' and clsDevices.LoadFiles reports that device as failed.
                If Not String.IsNullOrEmpty(_file) AndAlso File.Exists(_file) Then
                    ReadXML(_file)
                End If
            End Sub

            ''' <summary>
            ''' Element order in the file is address, type, name, channels, which differs from the
            ''' order these properties are declared in.
            ''' </summary>
            <XmlElement("Channels", Order:=4)>
            Public Property Channels As clsChannels

            <XmlElement("DeviceAddress", Order:=1)>
            Public Property DeviceAddress As Integer

            <XmlElement("DeviceName", Order:=3)>
            Public Property DeviceName As String

            <XmlElement("DeviceType", Order:=2)>
            Public Property DeviceType As eDeviceType

            ''' <summary>
            ''' Both plain DMX and DMX SD devices occupy DMX channels; only these take part in
            ''' channel-conflict checks and buffer updates.
            ''' </summary>
            <XmlIgnore>
            Public ReadOnly Property DMXEligible As Boolean
                Get
                    Dim eligible = False
                    If Me.DeviceType = eDeviceType.dmx OrElse
                Me.DeviceType = eDeviceType.dmxsd Then
                        eligible = True
                    End If
                    Return eligible
                End Get
            End Property

            <XmlIgnore>
            Public ReadOnly Property DMXSDEligible As Boolean
                Get
                    Return Me.DeviceType = eDeviceType.dmxsd
                End Get
            End Property

            ''' <summary>
            ''' Converts an absolute DMX channel into this device's relative channel and checks that
            ''' it is defined; with DeviceAddress 10, channel 12 maps to relative channel 3.
            ''' </summary>
            <XmlIgnore>
            Default Public ReadOnly Property InRange(channel As Integer) As Boolean
                Get
                    Return Me.Channels.ContainsChannel(channel - Me.DeviceAddress + 1)
                End Get
            End Property

            <XmlIgnore>
            Public Property IsLoaded As Boolean

            <XmlIgnore>
            Public Property XMLFile As String

            ''' <summary>
            ''' A zero level for each of the device's channels, one byte per defined channel.
            ''' </summary>
            <XmlIgnore>
            Public ReadOnly Property [Stop] As Byte()
                Get
                    Dim temp As Byte() = New Byte(Me.Channels.ChannelCount - 1) {}
                    For i = 0 To temp.Length - 1
                        temp(i) = 0
                    Next
                    Return temp
                End Get
            End Property

            ''' <summary>
            ''' Reports this device's fields followed by the full channel listing.
            ''' </summary>
            Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
                statusStack.pushsep(Me.DeviceName)
                statusStack.pushstatus("isloaded", Me.IsLoaded.ToString)
                statusStack.pushstatus("devicename", Me.DeviceName)
                statusStack.pushstatus("deviceaddress", Me.DeviceAddress.ToString)
                statusStack.pushstatus("xmlfile", Me.XMLFile)
                statusStack.pushstatus("devicetype", Me.DeviceType.ToString)
                statusStack.pushstatus("dmxeligible", Me.DMXEligible.ToString)
                statusStack.pushstatus("dmxsdeligible", Me.DMXSDEligible.ToString)
                statusStack.pushstatus("channelcount", Me.Channels.ChannelCount.ToString)
                statusStack.push(Me.Channels.Status)
            End Sub


            ''' <summary>
            ''' The replacement channels carry only numbers and values, so the function names, range
            ''' descriptions, tips and colors of the current channels are gone afterwards.
            ''' </summary>
            Public Sub Import_DeviceSetting(devicesetting As clsDeviceSettings.clsDeviceSetting)
                Me.Channels = devicesetting.Settings.Channels
            End Sub

            Public Sub WriteXML()
                ' The file name comes from DeviceName, so renaming a device and writing it creates
                ' a new file beside the old one.
                Dim _file As String = clsMusicShow.MUSICSHOWDEVICES & Me.DeviceName & clsDevice.XMLSUFFIX
                MyBase.WriteXML(_file)
            End Sub

        End Class

        ''' <summary>
        ''' Keyed by DeviceName with the default case-sensitive comparer; built-in devices and
        ''' loaded files share this one dictionary.
        ''' </summary>
        Private devicedict As New Dictionary(Of String, clsDevice)


        ''' <summary>
        ''' Remembers the DMX SD device once chosen so DMXSDDevice asks the user at most once per
        ''' successful choice.
        ''' </summary>
        Private _sddevice As clsDevice

        ''' <summary>
        ''' Defaults load before files, so a device file using a built-in name such as "Audio" is
        ''' reported as a duplicate and not loaded.
        ''' </summary>
        Public Sub New()
            Me.devicedict = New Dictionary(Of String, clsDevice)
            Me.LoadDefaults()
            Me.LoadFiles()
        End Sub


        Default Public ReadOnly Property ContainsDevice _
   (
   name As String
   ) As Boolean
            Get
                ' Default indexer, so Devices(name) is a True/False existence test;
                ' clsDeviceControl.IsValid uses it that way.
                Return Me.devicedict.ContainsKey(name)
            End Get
        End Property


        ' returns true if clsDevicestuff contains supports MusicShow extension type(s)
        Public ReadOnly Property ContainsDeviceType _
(
deviceType As clsDevice.eDeviceType
) As Boolean
            Get
                ' Stops at the first device of the requested type; SupportsAny calls this once per
                ' type.
                Dim result = False
                For Each item In Me.devicedict
                    If item.Value.DeviceType = deviceType Then
                        result = True
                        Exit For
                    End If
                Next
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Returns a new blank device rather than Nothing for an unknown name, so callers can read
        ''' DMXEligible or DeviceType without a Nothing check.
        ''' </summary>
        Public ReadOnly Property [Device](
       Name As String
   ) As clsDevice
            Get
                If Me.devicedict.ContainsKey(Name) Then
                    Return Me.devicedict(Name)
                Else
                    Return New clsDevice
                End If
            End Get
        End Property

        Public ReadOnly Property Device _
(
omit As List(Of String),
Optional includeTypes As List(Of clsDevice.eDeviceType) = Nothing
) As clsDevice
            Get
                ' Offers every device whose name is not in omit and whose type is in includeTypes
                ' (or any type when that list is Nothing); omit itself must not be Nothing, and an
                ' empty answer returns a blank device.
                Dim result As New clsDevice
                Dim temp As New List(Of String)
                For Each _device In Me.devicedict
                    If omit.Contains(_device.Value.DeviceName) Then Continue For
                    If includeTypes Is Nothing OrElse includeTypes.Contains(_device.Value.DeviceType) Then
                        temp.Add(_device.Value.DeviceName)
                    End If
                Next
                Dim selection = PromptForSelection(temp, "Select Device", "Available Devices:", Nothing)
                If selection <> "" Then
                    For Each _device In Me.devicedict
                        If filepart(_device.Value.DeviceName, False) = selection Then
                            result = _device.Value
                            Exit For
                        End If
                    Next

                End If
                Return result
            End Get
        End Property


        ''' <summary>
        ''' Finds which DMX device covers an absolute channel using its address and channel count,
        ''' e.g. address 10 with 6 channels covers 10 to 15; the first match in dictionary order
        ''' wins, and a blank device comes back when none covers it.
        ''' </summary>
        Public ReadOnly Property DeviceByChannel(channel As Integer) As clsDevice
            Get
                For Each pair In Me.devicedict
                    If pair.Value.DeviceType = clsDevice.eDeviceType.dmx OrElse
                pair.Value.DeviceType = clsDevice.eDeviceType.dmxsd Then
                        ' The channel is within the range if it is greater than or equal to the startAddress and less than the endAddress (inclusive).
                        If channel >= pair.Value.DeviceAddress AndAlso
                            channel <= pair.Value.DeviceAddress + (pair.Value.Channels.ChannelCount - 1) Then
                            Return pair.Value  ' Found the Device of the channel in range
                        End If
                    End If
                Next
                Return New clsDevice
            End Get
        End Property

        Public ReadOnly Property DeviceCount() As Integer
            Get
                Return Me.devicedict.Count
            End Get
        End Property

        '  basiclly an opendmx or still
        Public ReadOnly Property DMXDevice(
       name As String
   ) As clsDevice
            Get
                ' An empty name prompts among DMX-eligible devices; otherwise the first eligible
                ' device whose name starts with the given text is taken, so "Par" can match
                ' "Par64".
                Dim result As New clsDevice
                If String.IsNullOrEmpty(name) Then
                    Dim temp As New List(Of String)
                    For Each _pair In Me.devicedict
                        If _pair.Value.DMXEligible Then
                            temp.Add(filepart(_pair.Value.DeviceName, False))
                        End If
                    Next
                    Dim devname = PromptForSelection(temp, "Select Device", "Available Devices:", Nothing)
                    If devname <> "" Then
                        For Each _device In Me.devicedict
                            If _device.Value.DMXEligible AndAlso filepart(_device.Value.DeviceName, False) = devname Then
                                result = _device.Value
                                Exit For
                            End If
                        Next
                    End If
                Else
                    For Each _device In Me.devicedict
                        If _device.Value.DMXEligible AndAlso _device.Value.DeviceName.StartsWith(name) Then
                            result = _device.Value
                            Exit For
                        End If
                    Next
                End If
                Return result
            End Get
        End Property

        Public ReadOnly Property DMXSDDevice As clsDevice
            Get
                ' A cached choice is returned at once; while it stays Nothing, every call scans
                ' and may prompt again.
                If Me._sddevice IsNot Nothing Then Return Me._sddevice
                '   create a list of device(s) , allow for none
                Dim temp As New List(Of String)
                For Each _device In Me.devicedict
                    If _device.Value.DeviceType = clsDevice.eDeviceType.dmxsd Then
                        temp.Add(filepart(_device.Value.DeviceName, False))
                    End If
                Next
                ' With exactly one SD device it is taken without asking; with none or several the
                ' user chooses, and an empty answer leaves the cache Nothing.
                If temp.Count = 1 Then
                    Me._sddevice = Me.devicedict(temp(0))
                Else
                    Dim devname = PromptForSelection(temp, "Select Device", "Available Devices:", Nothing)
                    If devname <> "" Then
                        For Each _device In Me.devicedict
                            If _device.Value.DeviceType = clsDevice.eDeviceType.dmxsd AndAlso filepart(_device.Value.DeviceName, False) = devname Then
                                Me._sddevice = _device.Value
                                Exit For
                            End If
                        Next
                    End If
                End If
                Return Me._sddevice
            End Get
        End Property

        ''' <summary>
        ''' Checks that each file-backed device's file name contains its device name and that no DMX
        ''' channel is claimed by two devices; findings gather in a local stack and go into this
        ''' object's Stack only if there are any.
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                Dim result As Boolean = True
                Dim mystack As New lorvitroStack
                Me.FlushStack()
                For Each pair In Me.devicedict
                    ' Built-in devices have an empty XMLFile and are skipped by this name check.
                    If pair.Value.XMLFile <> "" AndAlso pair.Value.XMLFile.Contains(pair.Value.DeviceName) = False Then
                        mystack.PushStatus("Device File Mismatch", "Device name " & pair.Value.DeviceName & " does not match file name " & filepart(pair.Value.XMLFile, False))
                    End If
                Next

                '   robing entries 2 device cant use same dmx channel
                Dim temp As New List(Of String)
                ' Walks absolute channels 1 to 512 and asks every DMX device whether it defines
                ' that channel; with device A at address 1 with 4 channels and device B at address
                ' 3, channels 3 and 4 are each reported with both devices listed.
                Dim dindex = 1  '   entry work loop
                '   iterate through device dict
                Do
                    temp.Clear()
                    For Each _device In Me.devicedict
                        If _device.Value.DMXEligible AndAlso
                            _device.Value.InRange(dindex) Then
                            temp.Add("device:" & _device.Value.DeviceName & "Addr:" & _device.Value.DeviceAddress.ToString)
                        End If
                    Next
                    If temp.Count > 1 Then
                        mystack.PushStatus("Channel Conflict", "DMX Channel " & dindex.ToString & " used by devices")
                        For Each x In temp
                            mystack.push("    " & x)
                        Next
                    End If
                    dindex += 1
                Loop Until dindex > clsChannels.MAX_CHANNELS

                ' The outcome depends only on whether any message was gathered above; the old
                ' stack was flushed at the start so earlier runs do not count.
                If mystack(False).Count > 0 Then
                    Stack.push(mystack)
                    result = False
                Else
                    result = True
                End If
                Return result
            End Get
        End Property

        Public ReadOnly Property SupportAV As Boolean
            Get
                ' Each Support flag is True when at least one device of the listed types exists,
                ' built-in devices included.
                Return SupportsAny(clsDevice.eDeviceType.camera, clsDevice.eDeviceType.still, clsDevice.eDeviceType.wmp, clsDevice.eDeviceType.audio)
            End Get
        End Property

        Public ReadOnly Property SupportChord As Boolean
            Get
                Return SupportsAny(clsDevice.eDeviceType.chord)
            End Get
        End Property

        Public ReadOnly Property SupportDMX As Boolean
            Get
                Return SupportsAny(clsDevice.eDeviceType.dmx, clsDevice.eDeviceType.dmxsd)
            End Get
        End Property

        Public ReadOnly Property SupportHelios As Boolean
            Get
                Return SupportsAny(clsDevice.eDeviceType.helios)
            End Get
        End Property

        Public ReadOnly Property SupportSwitch As Boolean
            Get
                Return SupportsAny(clsDevice.eDeviceType.usbio4, clsDevice.eDeviceType.usbio8)
            End Get
        End Property

        ''' <summary>
        ''' Offers devices whose name equals the port name ignoring case, listed by their XML file
        ''' name; matching back uses that same file-name form, and an empty answer gives a blank
        ''' device.
        ''' </summary>
        Public ReadOnly Property USBDevice(
       _port As WinEnviron.Ports.Port
   ) As clsDevice
            Get
                Dim result As New clsDevice
                Dim temp As New List(Of String)
                For Each _device In Me.devicedict
                    If _device.Value.DeviceName.ToUpper = _port.Name.ToUpper Then
                        temp.Add(filepart(_device.Value.XMLFile, False))
                    End If
                Next
                Dim DeviceName = PromptForSelection(temp, "Select USB Device", "Available Devices:", Nothing)
                If DeviceName <> "" Then
                    For Each _device In Me.devicedict
                        If filepart(_device.Value.XMLFile, False) = DeviceName Then
                            result = _device.Value
                            Exit For
                        End If
                    Next

                End If
                Return result
            End Get
        End Property

        '   Devices benefeicial to pass port ,not clsDevice
        Public ReadOnly Property USBPort() As WinEnviron.Ports.Port
            Get
                '   typical Ftdi will come as image level, but gui supplied "ftdi id string" will include enumerator
                Dim result As New WinEnviron.Ports.Port
                ' Enumerates HID ports through WinEnviron.Ports and keeps only those whose name
                ' matches a device name ignoring case.
                Dim ports As New WinEnviron.Ports(WinEnviron.Ports.PortType.ptHID, "*")
                Dim found As Boolean
                '   make a list of support ports
                Dim temp As New List(Of String)
                For Each _port In ports.go
                    found = False
                    For Each pair In Me.devicedict
                        If pair.Value.DeviceName.ToUpper = _port.Name.ToUpper Then
                            found = True
                            Exit For
                        End If
                    Next
                    If found Then temp.Add(_port.Name)
                Next
                Dim selection = PromptForSelection(temp, "Select USBRelay Device", "Available Devices:", Nothing)
                If selection <> "" Then
                    ' The port list is enumerated a second time and the choice matched by exact
                    ' name.
                    For Each _port In ports.go
                        If _port.Name = selection Then
                            result = _port
                            Exit For
                        End If
                    Next
                Else
                    ' A cancelled or empty choice returns a placeholder port named "NotFound" with
                    ' path "Unknown" instead of Nothing, so callers must test the name.
                    result.Name = "NotFound"
                    result.Path = "Unknown"
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' A blank line separates each device's status block.
        ''' </summary>
        Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
            Dim first = True
            statusStack.push("< < < < Devices > > > >")
            For Each pair In Me.devicedict
                If first = False Then statusStack.push("")
                first = False
                statusStack.push(pair.Value.Status)
            Next
        End Sub


        ''' <summary>
        ''' Non-generic, so For Each over clsDevices yields Object and callers cast to clsDevice.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return CType(Me.devicedict.Values.GetEnumerator, IEnumerator)
        End Function

        ''' <summary>
        ''' Built-in devices exist in every show and have no XML file; file-based devices are added
        ''' after them.
        ''' </summary>
        Private Sub LoadDefaults()
            Dim _device As clsDevice
            Dim channel As clsChannels.clsChannel

            '   slide, used by imagecue
            _device = New clsDevice With {.DeviceName = "Slide", .DeviceType = clsDevice.eDeviceType.slide}
            Me.devicedict.Add(_device.DeviceName, _device)

            '   audio, used by audiocue
            _device = New clsDevice With {.DeviceName = "Audio", .DeviceType = clsDevice.eDeviceType.audio}
            Me.devicedict.Add(_device.DeviceName, _device)

            '   still, used by stillcue
            _device = New clsDevice With {.DeviceName = "Still", .DeviceType = clsDevice.eDeviceType.still}
            Me.devicedict.Add(_device.DeviceName, _device)

            '   wmp, used by audiocue
            _device = New clsDevice With {.DeviceName = "WMP", .DeviceType = clsDevice.eDeviceType.wmp}
            Me.devicedict.Add(_device.DeviceName, _device)


            '   010824 camera, used by audiocue
            _device = New clsDevice With {.DeviceName = "Camera", .DeviceType = clsDevice.eDeviceType.camera}
            ' Set through an initializer, so the function names keep their mixed case and each
            ' camera channel starts at level 0.
            channel = New clsChannels.clsChannel With {.ChannelNumber = 1, .ChannelFunction = "Camera1"}
            _device.Channels.AddChannel(channel)
            channel = New clsChannels.clsChannel With {.ChannelNumber = 2, .ChannelFunction = "Camera2"}
            _device.Channels.AddChannel(channel)
            channel = New clsChannels.clsChannel With {.ChannelNumber = 3, .ChannelFunction = "Camera3"}
            _device.Channels.AddChannel(channel)
            channel = New clsChannels.clsChannel With {.ChannelNumber = 4, .ChannelFunction = "Camera4"}
            _device.Channels.AddChannel(channel)
            Me.devicedict.Add(_device.DeviceName, _device)


        End Sub

        Private Sub LoadFiles()
            Dim _device As clsDevice

            ' Every .xml file in the devices folder is tried as a device, not only "*.Device.xml";
            ' Directory.GetFiles throws if the folder is missing.
            For Each _file In Directory.GetFiles(clsMusicShow.MUSICSHOWDEVICES).
       Where(Function(f) f.EndsWith(".xml", StringComparison.OrdinalIgnoreCase)).ToArray()
                _device = New clsDevice(_file)
                ' Only a loaded, error-free device with a new name is kept; the branches below
                ' report each other case, checked in this order.
                If _device.IsLoaded AndAlso Not _device.ContainsErrors AndAlso Not Me.devicedict.ContainsKey(_device.DeviceName) Then
                    Me.devicedict.Add(_device.DeviceName, _device)
                ElseIf _device.ContainsErrors Then
                    '   This block handles when _device.ContainsErrors is True.
                    Me.Push(_device.Stack, lorvitroMessage.eSeverity.msError)
                ElseIf Not _device.IsLoaded Then
                    '   This block handles when _device.IsLoaded is False.
                    Me.Push(
String.Format("Failed to load device from file '{0}'.", _file),
lorvitroMessage.eSeverity.msError
)
                ElseIf Me.devicedict.ContainsKey(_device.DeviceName) Then
                    '   This block handles when a duplicate device name is found.
                    Me.Push(
String.Format("Duplicate device name '{0}' found in file '{1}'. Device not loaded.", _device.DeviceName, _file),
lorvitroMessage.eSeverity.msError
)
                End If
            Next
        End Sub

        ''' <summary>
        ''' True as soon as any listed type is present; called with no types it returns False.
        ''' </summary>
        Private Function SupportsAny _
(
ParamArray types() As clsDevice.eDeviceType
) As Boolean
            For Each _type In types
                If Me.ContainsDeviceType(_type) Then Return True
            Next
            Return False
        End Function

    End Class


    Public Class clsDeviceSettings
        Inherits lorvitroBase

        ''' <summary>
        ''' Holds named snapshots of channel levels for devices, one per file, keyed by the
        ''' upper-cased file name.
        ''' </summary>
        Public Const XMLHEADER As String = "DeviceSettings"

        ''' <summary>
        ''' One saved set of levels for one device, stored as DeviceName.Title.DeviceSetting.xml.
        ''' </summary>
        <XmlRoot("DeviceSetting")>
        Public Class clsDeviceSetting
            Inherits lorvitroBase

            ''' <summary>
            ''' The channel/level pairs of a setting, keyed by channel so each channel has one
            ''' level.
            ''' </summary>
            <XmlRoot("Settings")>
            Public Class clsSettings
                Public Const XMLHEADER As String = "Settings"


                ''' <summary>
                ''' A single channel number with its level; unlike clsChannel it carries no display
                ''' data.
                ''' </summary>
                <XmlType("Setting")>
                Public Class clsSetting

                    Public Const XMLHEADER As String = "Setting"


                    Public Sub New()
                        Me.Value = 0
                    End Sub

                    Public Sub New(channel As Integer, value As Integer)
                        Me.New()
                        Me.Channel = channel
                        Me.Value = value
                    End Sub

                    <XmlElement("Channel", Order:=1)>
                    Public Property Channel As Integer

                    <XmlElement("Value", Order:=2)>
                    Public Property Value As Integer

                    ''' <summary>
                    ''' One line per setting, used by clsSettings.Status through the default
                    ''' indexer.
                    ''' </summary>
                    <XmlIgnore>
                    Default Public ReadOnly Property status(ByVal [offset] As String) As lorvitroStack
                        Get
                            Dim mystack As New lorvitroStack
                            mystack.push("Channel:" & Me.Channel.ToString &
                              " Value:" & Me.Value.ToString)
                            Return mystack
                        End Get
                    End Property
                End Class

                ''' <summary>
                ''' Keyed by channel; AddSetting overwrites an existing channel while the
                ''' ChannelsArray setter keeps the first one it sees.
                ''' </summary>
                Private _SettingDict As New Dictionary(Of Integer, clsSetting)

                Public Sub New()
                    Me._SettingDict = New Dictionary(Of Integer, clsSetting)
                End Sub

                Public Sub New(settings As String)
                    Me.New()
                    If Not String.IsNullOrEmpty(settings) Then
                        ' Same comma format as clsChannels: piece i becomes channel i+1, and CInt
                        ' throws on empty or non-numeric pieces.
                        Dim settingsArray = Split(settings, ",")
                        For i = 0 To settingsArray.Length - 1
                            Me.AddSetting(New clsSetting(i + 1, CInt(settingsArray(i))))
                        Next
                    End If
                End Sub

                ''' <summary>
                ''' Written as repeated Channel elements sorted by channel; the setter rebuilds the
                ''' dictionary from the array read from XML.
                ''' </summary>
                <XmlElement("Channel", Order:=1)>  ' This will map the array to individual <Channel> elements in XML
                Public Property ChannelsArray As clsSetting()  ' This property will represent _SettingDict as an array for serialization
                    Get
                        ' Return empty array if dictionary is null, otherwise order values by ChannelNumber
                        If Me._SettingDict Is Nothing Then Return {}
                        Return Me._SettingDict.Values.OrderBy(Function(s) s.Channel).ToArray()
                    End Get
                    Set(value As clsSetting())
                        ' Clear existing and add
                        Me._SettingDict.Clear()
                        If value IsNot Nothing Then
                            For Each setting As clsSetting In value
                                If Not Me._SettingDict.ContainsKey(setting.Channel) Then
                                    Me._SettingDict.Add(setting.Channel, setting)
                                End If
                            Next
                        End If
                    End Set
                End Property

                <XmlIgnore>
                Public ReadOnly Property ByteArray() As Byte()
                    Get
                        ' Index i-1 holds channel i's level; CByte throws for levels outside 0 to
                        ' 255.
                        Dim bytes(Me._SettingDict.Count - 1) As Byte
                        For i = 1 To Me._SettingDict.Count
                            If Me._SettingDict.ContainsKey(i) Then
                                bytes(i - 1) = CByte(Me._SettingDict(i).Value)
                            End If
                        Next
                        Return bytes
                    End Get
                End Property

                <XmlIgnore>
                Public ReadOnly Property Channels() As clsChannels
                    Get
                        ' Builds a fresh clsChannels with number and value only, which is what
                        ' clsDevice.Import_DeviceSetting installs on the device.
                        Dim result As New clsChannels
                        Dim setting As clsChannels.clsChannel
                        For Each _setting In Me._SettingDict.Values
                            setting = New clsChannels.clsChannel
                            setting.ChannelNumber = _setting.Channel
                            setting.Value = _setting.Value
                            result.AddChannel(setting)
                        Next
                        Return result
                    End Get
                End Property

                <XmlIgnore>
                Public ReadOnly Property CommandString() As String
                    Get
                        Dim s As String = ""
                        ' Produces the comma form the string constructor reads, e.g. levels 10, 0,
                        ' 255 on channels 1 to 3 give "10,0,255".
                        For i = 1 To Me._SettingDict.Count
                            If Me._SettingDict.ContainsKey(i) Then
                                '   010824 node pad numbers
                                s = s & Me._SettingDict(i).Value.ToString & ","
                            End If
                        Next
                        ' return string trimming trailing comma
                        Return s.TrimEnd(","c)
                    End Get
                End Property

                <XmlIgnore>
                Default Public ReadOnly Property ContainsSetting(index As Integer) As Boolean
                    Get
                        ' Default indexer, so settings(3) tells whether channel 3 has a stored
                        ' level.
                        Return Me._SettingDict.ContainsKey(index)
                    End Get
                End Property

                <XmlIgnore>
                Public ReadOnly Property Count() As Integer
                    Get
                        If Me._SettingDict Is Nothing Then
                            Return 0
                        End If
                        Return Me._SettingDict.Count
                    End Get
                End Property

                Public ReadOnly Property Setting(index As Integer) As clsSetting
                    Get
                        ' Returns Nothing for an unknown channel, so callers must check before
                        ' using the result.
                        If Me._SettingDict.ContainsKey(index) Then
                            Return Me._SettingDict(index)
                        Else
                            Return Nothing
                        End If
                    End Get
                End Property

                <XmlIgnore>
                Public ReadOnly Property SettingCount() As Integer
                    Get
                        Return Me._SettingDict.Count
                    End Get
                End Property


                Public ReadOnly Property Status(Optional ByVal dump As Boolean = False) As lorvitroStack
                    Get
                        Dim mystack As New lorvitroStack
                        ' Same layout as clsChannels.Status: sorted lines plus a 512-byte image
                        ' for the optional hex dump, skipping channels above 512.
                        Dim bytes(clsChannels.MAX_CHANNELS - 1) As Byte
                        mystack.source = clsSettings.XMLHEADER

                        mystack.pushsep(clsSettings.XMLHEADER)
                        '      push the channel numbers into a list so we can sort
                        Dim keys As List(Of Integer) = Me._SettingDict.Keys.ToList
                        keys.Sort()
                        For Each channel In keys
                            mystack.push(Me._SettingDict(channel)("" & vbTab))
                            If channel <= clsChannels.MAX_CHANNELS Then
                                bytes(channel - 1) = CByte(Me._SettingDict(channel).Value)
                            End If
                        Next
                        ' 010824 optionally dump
                        If dump Then mystack.hexdump(bytes)
                        Return mystack
                    End Get
                End Property

                Public Sub AddChannels(channels As clsChannels)
                    Dim setting As clsSetting
                    ' Copies each channel's current level into a setting, replacing any stored
                    ' level for the same channel.
                    For Each channel In channels
                        setting = New clsSetting
                        setting.Channel = channel.ChannelNumber
                        setting.Value = channel.Value
                        Me.AddSetting(setting)
                    Next
                End Sub

                Public Sub AddSetting(channel As Integer, value As Integer)
                    Me.AddSetting(New clsSetting(channel, value))
                End Sub

                ''' <summary>
                ''' Replaces an existing entry for the channel instead of ignoring it.
                ''' </summary>
                Public Sub AddSetting(setting As clsSetting)
                    If Me._SettingDict.ContainsKey(setting.Channel) Then
                        Me._SettingDict(setting.Channel) = setting
                    Else
                        Me._SettingDict.Add(setting.Channel, setting)
                    End If
                End Sub

                Public Function GetEnumerator() As IEnumerator(Of clsSetting)
                    Return Me._SettingDict.Values.GetEnumerator
                End Function
            End Class

            Public Const XMLHEADER As String = "DeviceSetting"
            Public Const XMLSUFFIX As String = ".DeviceSetting.xml"
            Private Const MAX_SETTINGS As Integer = 16
            Private _devicename As String
            Private _title As String

            ''' <summary>
            ''' _title starts as Nothing; VB treats Nothing as equal to String.Empty, so the Title
            ''' getter derives a title until one is assigned.
            ''' </summary>
            Public Sub New()
                Me.IsLoaded = False
                Me.XMLFile = ""
                Me.Settings = New clsSettings
                Me._devicename = ""
            End Sub

            Public Sub New(Optional ByVal ifile As String = "")
                Me.New
                '   if no path, look in default root
                Dim _file As String
                ' Resolved like device files but in the settings folder, with a callback that can
                ' open the settings picker; a path that does not exist leaves the setting empty
                ' and not loaded.
                _file = lorvitroXML.ResolveFilePath(
           ifile,
           XMLSUFFIX,
           clsMusicShow.MUSICSHOWDMXSETTINGS,
           XMLHEADER,
           Function() New clsSupportFiles().DMXSettingsFile(Nothing, False)?.FullPath
       )

                If Not String.IsNullOrEmpty(_file) AndAlso File.Exists(_file) Then
                    ReadXML(_file)
                End If
            End Sub

            <XmlElement("DeviceName", Order:=2)>
            Public Property DeviceName As String
                Get
                    ' With no stored device name the Title is used instead, so a setting always
                    ' reports some name.
                    If Me._devicename = "" Then Return Me.Title Else Return Me._devicename
                End Get
                Set(value As String)
                    Me._devicename = value
                End Set
            End Property

            <XmlElement("Settings", Order:=1)>
            Public Property Settings As clsSettings

            <XmlElement("Title", Order:=3)>
            Public Property Title As String
                Get
                    ' When no title is stored it is taken from the second dot-separated piece of
                    ' filepart(XMLFile); if that yields "Par64.Warm.DeviceSetting" the title is
                    ' "Warm", and a name without dots gives an empty title.
                    If Me._title = String.Empty Then
                        Dim temp As String() = Split(filepart(Me.XMLFile, False), ".")
                        If temp.Length > 1 Then Return temp(1) Else Return String.Empty
                    Else
                        Return Me._title
                    End If
                End Get
                Set(value As String)
                    Me._title = value
                End Set
            End Property

            <XmlIgnore>
            Public Property IsLoaded As Boolean

            <XmlIgnore>
            Public ReadOnly Property IsValid() As Boolean
                Get
                    '   validates file matches namename
                    Dim _file = Path.GetFileName(XMLFile)
                    ' The mismatch is recorded as a warning only; the property returns True in
                    ' every case.
                    If Not _file.StartsWith(DeviceName) OrElse Not _file.EndsWith(XMLSUFFIX) Then
                        Me.FlushStack()
                        Me.Push(String.Format("DeviceSetting Mismatch: File {0} from {1} doesn't match {2}.*.{3}",
           _file, XMLFile, DeviceName, XMLSUFFIX), lorvitroMessage.eSeverity.msWarn)
                    End If
                    Return True
                End Get
            End Property

            <XmlIgnore>
            Public ReadOnly Property Key() As String
                Get
                    ' The bare file name; clsDeviceSettings upper-cases the same value for its
                    ' dictionary key.
                    Return Path.GetFileName(Me.XMLFile)
                End Get
            End Property

            <XmlIgnore>
            Public Property XMLFile As String

            Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
                statusStack.pushsep(XMLHEADER)
                statusStack.pushstatus("title", Me.Title)
                statusStack.pushstatus("Devicename", Me.DeviceName)
                statusStack.pushstatus("xmlfile", Me.XMLFile)
                statusStack.push(Me.Settings.Status)
            End Sub

            ''' <summary>
            ''' Returns the trimmed text of the first tag with that name, or an empty string;
            ''' Singleline lets the content span line breaks and the lazy match stops at the first
            ''' closing tag, so "&lt;Title&gt; Warm &lt;/Title&gt;" gives "Warm".
            ''' </summary>
            Private Shared Function GetTagValue(ByVal source As String, ByVal tagName As String) As String
                Dim contentRegex As String = $"<{tagName}>(.*?)</{tagName}>"
                Dim match As Match = Regex.Match(source, contentRegex, RegexOptions.Singleline)
                If Not match.Success Then Return ""
                Return match.Groups(1).Value.Trim
            End Function

            ''' <summary>
            ''' Reads a file as plain text and rebuilds a setting from DeviceName, Title and Channel
            ''' blocks holding ChannelNumber and Value tags, the layout clsChannel writes; a missing
            ''' file gives Nothing.
            ''' </summary>
            Public Shared Function MigrateOldXml(ByVal filePath As String) As clsDeviceSetting
                If Not File.Exists(filePath) Then Return Nothing
                Dim xmldoc As String = File.ReadAllText(filePath)
                Dim chapter As New clsDeviceSetting
                '   Grab general information
                chapter.DeviceName = GetTagValue(xmldoc, "DeviceName")
                chapter.Title = GetTagValue(xmldoc, "Title")

                '   Process each channel block within <ChannelsArray>
                Dim channelsPattern As String = "<Channel>(.*?)</Channel>"
                ' Each Channel block is read separately so its ChannelNumber and Value are paired
                ' correctly.
                Dim channelMatches As MatchCollection = Regex.Matches(xmldoc, channelsPattern, RegexOptions.Singleline)
                For Each channelMatch As Match In channelMatches
                    ' Extract inner XML of a channel
                    Dim channelXml As String = channelMatch.Groups(1).Value
                    ' Get the ChannelNumber and Value from the inner XML
                    Dim channelNumber As String = GetTagValue(channelXml, "ChannelNumber")
                    Dim channelValue As String = GetTagValue(channelXml, "Value")
                    ' Proceed if both values are numeric
                    If IsNumeric(channelNumber) AndAlso IsNumeric(channelValue) Then
                        ' Blocks with a non-numeric number or level are skipped, and a repeated
                        ' channel overwrites the earlier one through AddSetting.
                        chapter.Settings.AddSetting(CInt(channelNumber), CInt(channelValue))
                    End If
                Next
                Return chapter
            End Function

            Public Sub WriteXML()
                ' With DeviceName "Par64" and Title "Warm" the file is
                ' Par64.Warm.DeviceSetting.xml in the settings folder, the same shape the Title
                ' getter and the keyed lookups read back.
                Dim _file As String = clsMusicShow.MUSICSHOWDMXSETTINGS & Me.DeviceName & "." & Me.Title & clsDeviceSetting.XMLSUFFIX
                MyBase.WriteXML(_file)
            End Sub

        End Class

        ''' <summary>
        ''' Created with a case-insensitive comparer in LoadSettings; lookups still upper-case their
        ''' keys, which that comparer makes harmless.
        ''' </summary>
        Public DeviceSettings As Dictionary(Of String, clsDeviceSetting)


        Public Sub New(devicecontrol As clsDeviceControl)
            ' LoadSettings reads devicecontrol.SupportFiles, so the caller must have created its
            ' support-file catalog first.
            LoadSettings(devicecontrol)
        End Sub


        Default Public ReadOnly Property DeviceSetting _
   (
   device As clsDevices.clsDevice,
   file As String
   ) As clsDeviceSetting
            Get
                ' Builds the file name "DeviceName.file.DeviceSetting.xml", e.g. device "Par64"
                ' and file "Warm" give "PAR64.WARM.DEVICESETTING.XML".
                Dim key = (device.DeviceName & "." & file & ".DeviceSetting.xml").ToUpper
                Return Me.DeviceSetting(key)
            End Get
        End Property

        Default Public ReadOnly Property DeviceSetting _
   (
   ifile As String
   ) As clsDeviceSetting
            Get
                ' Returns Nothing for an unknown file, so callers must check the result.
                If Me.DeviceSettingExists(ifile) Then
                    Return Me.DeviceSettings(ifile.ToUpper)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property DeviceSettingExists(
       device As clsDevices.clsDevice,
       file As String
   ) As Boolean
            Get
                Return Me.DeviceSettingExists(device.DeviceName, file)
            End Get
        End Property

        Public ReadOnly Property DeviceSettingExists(
       devicename As String,
       file As String
   ) As Boolean
            Get
                ' Same key shape as the DeviceSetting indexer, so an existence check here matches
                ' what that indexer would find.
                Dim key = devicename & "." & file & ".DeviceSetting.xml"
                Return Me.DeviceSettings.ContainsKey(key.ToUpper)
            End Get
        End Property

        Public ReadOnly Property DeviceSettingExists(
       ifile As String
   ) As Boolean
            Get
                Return Me.DeviceSettings.ContainsKey(ifile.ToUpper)
            End Get
        End Property

        Public ReadOnly Property IsValid() As Boolean
            Get
                Dim result As Boolean = True
                ' Old messages are flushed first so the result reflects only this pass.
                FlushStack()
                '   make sure all devicesetting pass
                For Each pair In Me.DeviceSettings
                    If pair.Value.IsValid = False Then
                        Stack.push(pair.Value.Stack)
                        result = False
                    End If
                Next
                Return result
            End Get
        End Property

        Public ReadOnly Property SettingFile(devicename As String) As String
            Get
                Dim result = String.Empty
                '   create a list of device(s) , allow for none
                Dim temp As New List(Of String)
                ' Matches DeviceName exactly and case-sensitively, and offers titles rather than
                ' file names; an empty answer returns an empty string.
                For Each _devicesetting In Me.DeviceSettings
                    If _devicesetting.Value.DeviceName = devicename Then
                        temp.Add(_devicesetting.Value.Title)
                    End If
                Next
                Dim Title = PromptForSelection(temp, "Select Device Setting", "Available Settings:", Nothing)
                If Title <> "" Then result = Title
                Return result
            End Get
        End Property

        Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
            Dim first = True
            statusStack.pushbox(clsDeviceSettings.XMLHEADER)
            ' An empty collection gets a warning line instead of an empty box.
            If Me.DeviceSettings.Count > 0 Then
                For Each pair In Me.DeviceSettings
                    If first = False Then statusStack.push("")
                    first = False
                    statusStack.push(pair.Value.Status)
                Next
            Else
                statusStack.push("No DeviceSettings loaded.", lorvitroMessage.eSeverity.msWarn)
            End If
        End Sub

        ''' <summary>
        ''' Synchronizes the DeviceSettings file list with the master list of device setting files.
        ''' </summary>
        Public Sub LoadSettings(devicecontrol As clsDeviceControl)
            ' Every call starts a new dictionary, so reloading drops settings whose files have
            ' disappeared.
            Me.DeviceSettings = New Dictionary(Of String, clsDeviceSetting)(StringComparer.OrdinalIgnoreCase)

            ' Without the support-file catalog nothing can be listed, so the collection stays
            ' empty with one error message.
            If devicecontrol Is Nothing OrElse devicecontrol.SupportFiles Is Nothing Then
                Me.Push(
"DeviceControl supportfiles reference is null. Cannot load settings.",
lorvitroMessage.eSeverity.msError
)
                Return
            End If

            ' Passing True rescans the settings folder so this load sees the files currently on
            ' disk.
            For Each supportFile In devicecontrol.SupportFiles.DMXSettingsFiles(True)
                ' Only the bare file name is passed; the clsDeviceSetting constructor resolves it
                ' against the settings folder.
                Dim setting As New clsDeviceSetting(supportFile.Value.File)

                If Not String.IsNullOrEmpty(setting.XMLFile) Then
                    ' The key is the upper-cased file name of the file actually read, so two
                    ' catalog entries resolving to the same file keep only the first.
                    Dim key As String = Path.GetFileName(setting.XMLFile).ToUpper
                    If Not Me.DeviceSettings.ContainsKey(key) Then
                        Me.DeviceSettings.Add(key, setting)
                    Else
                        Me.Push(
String.Format("Duplicate DeviceSetting file ignored: '{0}'", setting.XMLFile),
lorvitroMessage.eSeverity.msWarn
)
                    End If
                Else
                    Me.Push(
String.Format("Failed to map empty DeviceSetting path for file: '{0}'", supportFile.Value.File),
lorvitroMessage.eSeverity.msWarn
)
                End If
            Next
        End Sub

    End Class

    ''' <summary>
    ''' A full 512-channel view of the DMX universe, used for display and for producing a raw
    ''' buffer.
    ''' </summary>
    <XmlRoot("DMXBoard")>
    Public Class clsDMXBoard
        Inherits lorvitroBase

        Public Const XMLHEADER As String = "DMXBoard"
        Public Const XMLSUFFIX As String = ".DMXBoard.xml"

        ''' <summary>
        ''' Starts with an empty channel set; the other constructors fill it from devices or from a
        ''' file.
        ''' </summary>
        Public Sub New()
            Me.IsLoaded = False
            Me.XMLFile = ""
            Me.Channels = New clsChannels
        End Sub

        '   create DMXboard from deviceControl
        Public Sub New(
       _devcontrol As clsDeviceControl
   )
            Me.New()
            Me.Channels = New clsChannels
            Dim _device As clsDeviceControl.clsDevices.clsDevice
            Dim dmxchannels As clsChannels.clsChannel
            Dim devicechannel As Integer
            ' Every DMX channel 1 to 512 gets an entry, whether or not a device claims it, so the
            ' board always has 512 channels.
            For index = 1 To 512
                dmxchannels = New clsChannels.clsChannel(index)
                _device = _devcontrol.Devices.DeviceByChannel(index)
                ' DeviceByChannel tests only address and count, so InRange also checks that the
                ' relative channel is defined before it is read.
                If _device.DMXEligible AndAlso _device.InRange(index) Then
                    ' With DeviceAddress 10, absolute channel 12 is device channel 3; its tooltip
                    ' becomes the device name with "(3)", a line break, then that channel's own
                    ' tip.
                    devicechannel = 1 + (index - _device.DeviceAddress)
                    With dmxchannels
                        .TooltipText = _device.DeviceName & "(" & devicechannel.ToString & ")" & vbCrLf & _device.Channels(devicechannel).TooltipText
                        .ChannelFunction = _device.Channels(devicechannel).ChannelFunction
                        .ChannelRangeDescriptions = _device.Channels(devicechannel).ChannelRangeDescriptions
                    End With
                End If
                Me.Channels.AddChannel(dmxchannels)
            Next
        End Sub

        '   create DMXboard from supportfile
        Public Sub New(
     Optional ByVal ifile As String = ""
     )
            Me.New
            '   if no path, look in default root
            Dim _file As String
            ' Resolved in the DMX folder with a callback that can open the board picker; nothing
            ' is read if no existing file results.
            _file = lorvitroXML.ResolveFilePath(
           ifile,
           XMLSUFFIX,
           clsMusicShow.MUSICSHOWDMX,
           XMLHEADER,
           Function() New clsSupportFiles().BoardFile(False)?.FullPath
       )
            If Not String.IsNullOrEmpty(_file) AndAlso File.Exists(_file) Then
                ReadXML(_file)
            End If
        End Sub

        <XmlElement("Channels", Order:=1)>
        Public Property Channels As clsChannels

        <XmlElement("Name", Order:=2)>
        Public Property Name As String

        <XmlIgnore>
        Public ReadOnly Property Buffer As Byte()
            Get
                ' Channel n goes to index n-1; a channel numbered outside 1 to 512 is out of the
                ' array's range, and a level outside 0 to 255 makes CByte throw.
                Dim _byte(511) As Byte
                If Me.Channels IsNot Nothing Then
                    For Each channel In Me.Channels
                        _byte(channel.ChannelNumber - 1) = CByte(channel.Value)
                    Next
                End If
                Return _byte
            End Get
        End Property

        <XmlIgnore>
        Public Property IsLoaded As Boolean

        <XmlIgnore>
        Public Property XMLFile As String

        Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
            statusStack.pushsep("DMXBoard Status")
            If Me.Channels IsNot Nothing Then
                statusStack.push(Me.Channels.Status)
            End If
        End Sub

        Public Sub WriteXML()
            ' The file name is built from Name in the DMX folder.
            Dim _file As String = clsMusicShow.MUSICSHOWDMX & Me.Name & "." & clsDMXBoard.XMLHEADER & clsDMXBoard.XMLSUFFIX
            MyBase.WriteXML(_file)
        End Sub
    End Class

    ''' <summary>
    ''' Prepares laser SD cards: source files are copied into numbered FLDRnnn folders in a local
    ''' staging folder, each with a program file listing per-file speeds, then the staging folders
    ''' are copied to a removable drive and the drive is ejected.
    ''' </summary>
    Public Class clsDMXSD
        Inherits lorvitroBase

        '   010824 new now we have additional buildtype , basiclly from 
        Public Enum eBuildType
            ''' <summary>
            ''' Validated builds allow up to 256 files packed 32 per folder; pending builds allow up
            ''' to 32 files with one file per folder.
            ''' </summary>
            btFromValidated
            btFromPending
        End Enum

        ''' <summary>
        ''' These limits feed Build_SD's file-count check and folder packing, and Load_Entries'
        ''' channel arithmetic.
        ''' </summary>
        Private Const MAXVALIDATE As Integer = 32
        Private Const MAXFILESPERSD As Integer = 256
        Private Const MAXFILESPERFOLDER As Integer = 32
        Public Const CH1INIT As Integer = 50
        ''' <summary>
        ''' Folder names are FLDR plus a three-digit index; cleanup refuses to delete folders
        ''' without this prefix.
        ''' </summary>
        Public Const FOLDERPREFIX As String = "FLDR"
        ''' <summary>
        ''' Program file names are "zzz" plus the folder index plus ".prg", in both WritePRGFile and
        ''' Load_Entries.
        ''' </summary>
        Public Const PRGPREFIX As String = "zzz"
        Public Const PRGSUFFIX As String = "prg"

#Region "DMXSD Settings file describing play behavior assiciates with ILDA file"

        ''' <summary>
        ''' Indexes the .ild files currently in the staging folder and works out for each the three
        ''' channel levels that select it, plus its speeds and frame count.
        ''' </summary>
        Public Class clsDMXSDINFO
            Inherits lorvitroBase

            ''' <summary>
            ''' One staged laser file with its speeds, frame count and the three channel levels that
            ''' select it.
            ''' </summary>
            Public Class clsDMXSDEntry
                Public Channels As clsChannels
                Public FrameCount As Integer
                Public FrameRate As Decimal
                Public FullName As String
                Public ScanRate As Integer

                Public Sub New(
           fullname As String,
           channels As String,
           scanrate As Integer,
           framerate As Decimal,
           framecount As Integer
       )
                    Me.FullName = fullname
                    ' The three-number string becomes channels 1, 2 and 3 through clsChannels'
                    ' comma constructor.
                    Me.Channels = New clsChannels(channels)
                    Me.ScanRate = scanrate
                    Me.FrameRate = framerate
                    Me.FrameCount = framecount
                End Sub

                Public ReadOnly Property DeviceSetting() As clsDeviceSettings.clsDeviceSetting
                    Get
                        ' A setting that carries only the file's base name as its device name; it
                        ' has no channel levels.
                        Return New clsDeviceSettings.clsDeviceSetting With {.DeviceName = Me.FileWOExt}
                    End Get
                End Property

                Public ReadOnly Property FileWOExt() As String
                    Get
                        Return Path.GetFileNameWithoutExtension(Me.FullName)
                    End Get
                End Property

                Public ReadOnly Property [key]() As String
                    Get
                        ' Upper-cased base name, so lookups through SDEntry and SDEntryExists
                        ' ignore case and extension.
                        Return Path.GetFileNameWithoutExtension(Me.FullName).ToUpper
                    End Get
                End Property

                Public ReadOnly Property Status() As lorvitroStack
                    Get
                        Dim mystack As New lorvitroStack
                        With mystack
                            .push("clsDMXSDInfo key(" & Me.key & ") full(" & Me.FullName & ") scan(" & Me.ScanRate.ToString & ") framerate(" & Me.FrameRate.ToString & ") framecount(" & Me.FrameCount.ToString & ")")
                            .push(Me.Channels.Status)
                        End With
                        Return mystack
                    End Get
                End Property
            End Class

            Public ReadOnly Property FileList() As List(Of String)
                Get
                    ' Returns upper-case base names, not paths; clsSupportFiles.SDFiles stores
                    ' these as the FullPath of its entries.
                    Return Me.sdentries.Keys.ToList
                End Get
            End Property

            Private sdentries As Dictionary(Of String, clsDMXSDEntry)

            ''' <summary>
            ''' Scanning happens at construction, so the staging folder must exist or
            ''' Directory.GetDirectories throws.
            ''' </summary>
            Public Sub New()
                Me.sdentries = New Dictionary(Of String, clsDMXSDEntry)
                Me.Load_Entries()
            End Sub

            Default Public ReadOnly Property SDEntry _
       (
       ifile As String
   ) As clsDMXSDEntry
                Get
                    ' Throws KeyNotFoundException for an unknown name; check with SDEntryExists
                    ' first.
                    Return Me.sdentries(ifile.ToUpper)
                End Get
            End Property

            Public ReadOnly Property SDEntryExists _
         (
         ifile As String
     ) As Boolean
                Get
                    ' An empty name is answered False without touching the dictionary.
                    If ifile = String.Empty Then
                        Return False
                    Else
                        Return Me.sdentries.ContainsKey(ifile.ToUpper)
                    End If
                End Get
            End Property

            Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
                statusStack.pushsep("clsDMXSDInfo")
                For Each pair In sdentries
                    statusStack.push(pair.Value.Status)
                Next
            End Sub

            Private Sub Load_Entries()
                Dim sdentry As clsDMXSDEntry
                Dim Settings As Dictionary(Of String, String)
                Dim scanrate As Integer
                Dim fpsrate As Decimal
                Dim ilda_framecount As Integer        '   SD only supports a single header
                Dim ilda_channelstart As Integer
                Dim folder_channelstart As Integer
                Dim sd_channelstart As Integer = CH1INIT
                Dim ildafolders As New Dictionary(Of Integer, String)      '   each folder is created with X ildafiles (max 16)

                ' Folders are numbered 1, 2, 3 in the order GetDirectories returns them, and those
                ' numbers drive both the program file name and the channel arithmetic.
                Dim index = 0

                '   sdcard contains folders indexed into # of ILDA files, we will itereate and scan the folder setting for each ilda file
                For Each _folder In Directory.GetDirectories(clsMusicShow.MUSICSHOWDMXSDSDCARD)
                    index += 1
                    ildafolders.Add(index, _folder)
                Next

                For Each ilda In ildafolders
                    Settings = New Dictionary(Of String, String)
                    '   do we have a ILDA PRG File ?
                    Dim prgfile As String = ilda.Value & "\" & clsDMXSD.PRGPREFIX & String.Format((ilda.Key - 1).ToString, "000") & "." & clsDMXSD.PRGSUFFIX
                    If File.Exists(prgfile) Then
                        For Each record In File.ReadLines(prgfile)
                            ' Each program line has the form "name.ext,scan,frame"; only the name
                            ' before the first dot is kept as the key.
                            Dim fields = Split(record, ",")
                            Dim parts = Split(fields(0), ".")
                            '   we ignore framein and frameout, everything is 1 -> 0 ( -> 255 for 8 bits ) 
                            If fields.Length >= 3 Then
                                ' A name repeated within one program file makes Dictionary.Add
                                ' throw ArgumentException.
                                Settings.Add(parts(0), fields(1) & " " & fields(2))
                            End If
                        Next
                    End If


                    ' The 256 slots are split evenly among folders; with 4 folders, folder 3
                    ' starts at 2 × 64 = 128.
                    folder_channelstart = (ilda.Key - 1) * (MAXFILESPERSD \ ildafolders.Count)
                    Dim ilda_files = Me.GetFiles(ilda.Value, False)

                    For Each ildafile In ilda_files
                        '   adjust dmx channel start
                        If ilda_files.Count > 1 Then
                            ' Files share the 256 slots likewise; with 5 files, file 3 gets 2 ×
                            ' (256 \ 4) = 128. The index counts every file in the folder,
                            ' including the program file, because non-.ild files are skipped only
                            ' after this step.
                            ilda_channelstart = (ildafile.Key - 1) * (MAXFILESPERSD \ (ilda_files.Count - 1))
                        Else
                            ' A folder holding one file puts it at 256.
                            ilda_channelstart = MAXFILESPERSD
                        End If
                        '   we are only interested in the ild's
                        If Not ildafile.Value.ToUpper.EndsWith(".ild".ToUpper) Then Continue For
                        Dim f As String = filepart(ildafile.Value, True)
                        ' The ILDA reader is disposed right after reading the frame count, so the
                        ' file is not held open.
                        Using _ildfile As New clsILDA(ildafile.Value)
                            ilda_framecount = _ildfile.FrameCount
                        End Using

                        '   has this ILDA BEEN found AND scanned
                        If Settings.ContainsKey(f) Then
                            Dim s = Split(Settings(f))
                            '   scancount, frameinterval
                            scanrate = CInt(s(0))
                            '   note fpsrate may be a single or double and we always want a double
                            fpsrate = CDec(s(1))
                        Else
                            ' -1 marks a file that has no program record.
                            scanrate = -1 : fpsrate = -1
                        End If

                        ' The channel string is always the fixed starting value, then the folder
                        ' start, then the file start; for example "50,128,128".
                        sdentry = New clsDMXSDEntry(ildafile.Value, (sd_channelstart.ToString & "," & folder_channelstart.ToString & "," & ilda_channelstart.ToString), scanrate, fpsrate, ilda_framecount)

                        ' Files with the same base name in different folders keep only the first
                        ' one found.
                        If Not Me.sdentries.ContainsKey(sdentry.key) Then
                            Me.sdentries.Add(sdentry.key, sdentry)
                        End If
                    Next
                Next
            End Sub

            Private Function GetFiles(ByVal source As String, ByVal Optional explorerorder As Boolean = False) As Dictionary(Of Integer, String)
                Dim result As New Dictionary(Of Integer, String)
                Dim index = 0
                Dim directory As New DirectoryInfo(source)
                Dim files As FileInfo()

                '   get files in order displayed by explorer
                If explorerorder Then
                    ' Explorer order sorts by name with numeric awareness and also searches
                    ' subfolders; the default lists only the top folder in the file system's
                    ' order.
                    files = directory.EnumerateFiles("*.*", SearchOption.AllDirectories) _
               .OrderBy(Function(fi) fi.Name, New LogicalStringComparer()) _
               .ToArray()
                Else
                    files = directory.GetFiles("*.*")
                End If

                For Each fileInfo In files
                    index += 1
                    ' Keys run 1, 2, 3 in listing order, which callers use as positions.
                    result.Add(index, fileInfo.FullName)   '   fileInfo.FullName
                Next

                Return result
            End Function

            Public Sub Refresh()
                ' Rescans from scratch so entries for removed files disappear.
                Me.sdentries.Clear()
                Me.Load_Entries()
            End Sub

            Public Function SelectILDA() As clsDMXSDEntry
                ' Returns Nothing when the user picks nothing.
                Dim result As clsDMXSDEntry = Nothing
                Dim temp As New List(Of String)
                For Each pair In Me.sdentries
                    If Not pair.Key.StartsWith(PRGPREFIX) Then
                        temp.Add(pair.Key)
                    End If
                Next
                Dim selection = PromptForSelection(temp, "Select SDCard ILDA File", "Available ILDA:", Nothing)
                If selection <> "" Then
                    result = Me.SDEntry(selection)
                End If
                Return result
            End Function
        End Class

        ''' <summary>
        ''' A table of scan and frame speeds by file name, with "*" as the default row, used to
        ''' write the program records during a build.
        ''' </summary>
        <XmlRoot("DMXSDConfig")>
        Public Class clsDMXSDConfig
            Inherits lorvitroBase

            Public Const XMLHEADER As String = "DMXSDConfig"
            Public Const XMLSUFFIX As String = ".DMXSDConfig.xml"

            <XmlType("DMXSDConfigEntry")>
            Public Class clsDMXSDConfigEntry

                Public Const XMLHEADER As String = "DMXSDConfigEntry"


                Public Sub New()
                End Sub

                ''' <summary>
                ''' The named arguments in DefaultEntry call this overload.
                ''' </summary>
                Public Sub New(
           name As String,
           scan As Integer,
           frame As Decimal
       )
                    Me.Name = name
                    Me.ScanSpeed = scan
                    Me.FrameSpeed = frame
                End Sub


                Public Sub New(
           record As String
       )
                    ' Reads a program line such as "laser1.ild,20,12.5" as name "laser1", scan 20,
                    ' frame 12.5; a line with fewer than three fields leaves every field at its
                    ' default.
                    Dim s = Split(record, ",")
                    If s.Length >= 3 Then
                        Dim fields = Split(s(0), ".")
                        Me.Name = fields(0)
                        Me.ScanSpeed = CInt(s(1))
                        Me.FrameSpeed = CDec(s(2))
                    End If
                End Sub

                <XmlIgnore>
                Public ReadOnly Property PRGRecord As String
                    Get
                        ' The reverse of the record constructor, but with the bare name, e.g.
                        ' "laser1,20,12.5"; this is the line Build_SD writes into each program
                        ' file.
                        Return Me.Name & "," & Me.ScanSpeed.ToString & "," & Me.FrameSpeed.ToString
                    End Get
                End Property

                <XmlElement("FrameSpeed", Order:=1)>
                Public Property FrameSpeed As Decimal

                <XmlElement("Name", Order:=2)>
                Public Property Name As String

                <XmlElement("ScanSpeed", Order:=3)>
                Public Property ScanSpeed As Integer

                <XmlIgnore>
                Public ReadOnly Property Status() As lorvitroStack
                    Get
                        Dim mystack As New lorvitroStack
                        Dim myline As String

                        myline = "name:" & Me.Name &
                            " scanspeed:" & Me.ScanSpeed.ToString &
                            " framespeed:" & Me.FrameSpeed.ToString

                        mystack.push(myline)
                        Return mystack
                    End Get
                End Property
            End Class

            <XmlElement("DMXSDConfigEntry", Order:=1)>
            Public Property ConfigEntriesArray() As clsDMXSDConfigEntry()
                Get
                    ' The serializer reads this array; its order follows the dictionary's.
                    If Me.Lookup Is Nothing Then Return {}
                    Return Me.Lookup.Values.ToArray()
                End Get
                Set(ByVal value As clsDMXSDConfigEntry())
                    ' Rebuilds the table from the array read from XML, keeping the first entry for
                    ' each name.
                    Me.Lookup.Clear()

                    '   010624 added null value breaks
                    If value IsNot Nothing Then
                        For Each entry As clsDMXSDConfigEntry In value
                            If Not Me.Lookup.ContainsKey(entry.Name) Then
                                Me.Lookup.Add(entry.Name, entry)
                            End If
                        Next
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Created in the constructor, so the ConfigEntriesArray setter can clear it while the
            ''' file is read.
            ''' </summary>
            <XmlIgnore>
            Public Lookup As Dictionary(Of String, clsDMXSDConfigEntry)

            <XmlIgnore>
            Public ReadOnly Property DefaultEntry() As clsDMXSDConfigEntry
                Get
                    '   update to use lookup
                    If Me.Lookup.ContainsKey("*") Then
                        ' A stored "*" row supplies the speeds for files without their own row;
                        ' without one the speeds are zero.
                        Return Me.Lookup("*")
                    Else
                        Return New clsDMXSDConfigEntry("*", scan:=0, frame:=0)
                    End If
                End Get
            End Property

            <XmlElement("Name", Order:=2)>
            Public Property Name As String

            Public Sub New()
                Me.Lookup = New Dictionary(Of String, clsDMXSDConfigEntry)
                Me.IsLoaded = False
                Me.XMLFile = ""
                Me.IsLoaded = False
            End Sub

            '   default supportfile is "sd", unless ifile provided
            Public Sub New(
       ifile As String
   )
                Me.New
                '   if no path, look in default root
                Dim _file As String
                ' An empty name falls back to the default SD config path; the resolver also gets a
                ' callback that can open the SD-file picker.
                _file = lorvitroXML.ResolveFilePath(
           If(ifile = "", clsMusicShow.MUSICSHOWDMXSDCONFIG, ifile),
           XMLSUFFIX,
           "",
           XMLHEADER,
           Function() New clsSupportFiles().SDFile(False)?.FullPath
       )
                If Not String.IsNullOrEmpty(_file) AndAlso File.Exists(_file) Then
                    ReadXML(_file)
                End If
            End Sub

            '   provide a single file
            <XmlIgnore>
            Default Public ReadOnly Property Entry _
       (
       ifile As String
   ) As clsDMXSDConfigEntry
                Get
                    ' A file without its own row gets a new entry named after it with the default
                    ' speeds, so every copied file gets a program record.
                    If Not Me.EntryExists(ifile) Then
                        Dim result = New clsDMXSDConfigEntry(ifile, Me.DefaultEntry.ScanSpeed, Me.DefaultEntry.FrameSpeed)
                        result.Name = ifile
                        Return result
                    End If
                    Return Me.Lookup(ifile.ToUpper)
                End Get
            End Property

            Public ReadOnly Property EntryExists(ifile As String) As Boolean
                Get
                    Return Me.Lookup.ContainsKey(ifile.ToUpper)
                End Get
            End Property

            <XmlIgnore>
            Public Property IsLoaded As Boolean

            <XmlIgnore>
            Public Property XMLFile As String

            Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
                statusStack.pushsep(clsDMXSDConfig.XMLHEADER)
                statusStack.pushstatus("Name", Me.Name)
                statusStack.pushstatus("xmlfile", Me.XMLFile)
                For Each _entry In Me.Lookup
                    statusStack.push(_entry.Value.Status)
                Next
            End Sub


            '   010924
            Public Sub WriteXML()
                ' The file is written in the DMX SD folder under Name.
                Dim _file As String = clsMusicShow.MUSICSHOWDMXSD & Me.Name & "." & clsDMXSDConfig.XMLHEADER & ".xml"
                MyBase.WriteXML(_file)
            End Sub
        End Class

#End Region

#Region "Events"

        ''' <summary>
        ''' Reports build progress as text such as "37% complete FLDR001".
        ''' </summary>
        Public Delegate Sub ProgressEventHandler(ByVal value As String)
        Public Event Progress As ProgressEventHandler

#End Region

        Public Sub New(device As clsDevices.clsDevice)
            _device = device
        End Sub

        Private _device As clsDevices.clsDevice
        Private _progress As Integer

        '   allow the extern caller to get a list of files that we wilk use for the build
        Public ReadOnly Property Device() As clsDevices.clsDevice
            Get
                Return _device
            End Get
        End Property

        ''' <summary>
        ''' Set by SelectSD and kept afterwards, so later builds on the same object reuse the chosen
        ''' drive without asking.
        ''' </summary>
        Private _sdletter As String = ""

        Public ReadOnly Property SDLetter() As String
            Get
                Return _sdletter
            End Get
        End Property

        Private _sdlabel As String = ""
        Private _selectedmxsd As String


#Region "Methods"
        Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
            statusStack.pushsep("clsDMXSD")
            If _sdletter <> "" Then
                statusStack.push("sd:" & _sdletter & " " & _sdlabel)
            End If
            ' The config is read from disk each time the status is built.
            Dim config As New clsDMXSDConfig(String.Empty)
            statusStack.push(config.Status)
        End Sub

        ' base pathes
        '   vstudio>musicshow>dmxsd>validated
        '                            pending
        '                            sdcard
        '                            release
        '                            linked_ilda
        '                            xml\config


        Private Sub Build_Progress _
       (
       progressincr As Integer,
       message As String,
       Optional reset As Boolean = False
   )
            ' Progress is cumulative and capped at 100; after a reset, increments of 5 and 1
            ' report 5% then 6%.
            If reset Then _progress = 0
            _progress += progressincr
            If _progress > 100 Then _progress = 100
            Dim e = _progress.ToString & "% complete " & message
            RaiseEvent Progress(e)
        End Sub

        '   010924 build sd from either validated(production), pending(incremental to validated files)
        Public Sub Build_SD(buildtype As eBuildType)
            ' Each build type maps to a source folder, a total file limit and a per-folder limit.
            If buildtype = eBuildType.btFromValidated Then Build_SD(clsMusicShow.MUSICSHOWDMXSDVALIDATED, MAXFILESPERSD, MAXVALIDATE)
            If buildtype = eBuildType.btFromPending Then Build_SD(clsMusicShow.MUSICSHOWDMXSDPENDING, MAXVALIDATE, 1)
        End Sub

        ''' <summary>
        ''' Flow: warn on duplicates, check the file count, wipe staging, copy files into folders
        ''' with program records, then copy staging to the card.
        ''' </summary>
        Private Sub Build_SD(source As String, Optional filespersd As Integer = MAXFILESPERSD, Optional filesperfolder As Integer = MAXFILESPERFOLDER)
            Dim cPFDL = New clsMusicShow
            '   create a dictionary of folders to be created and files to be copied into them from pendingvalidated 
            Dim prgcontents As New List(Of String)
            Dim prgfolder = ""
            Dim srcfile, prgfile As String
            Dim fileindex = 0
            Dim folderindex = 0

            '   make sure there are no duplicate values in source folder
            Dim duplicates As Boolean
            ' WinEnviron.DuplicateFileList examines the source folder; only messages mentioning
            ' the source are shown, at most 10.
            Dim result = WinEnviron.DuplicateFileList(duplicates, New List(Of String) From {source})
            If duplicates Then
                Dim _index = 0
                Dim message = String.Concat("Duplicate files found in build source ", source, vbCrLf)
                For Each _message In result(False)
                    If _message.Message(lorvitroMessage.eMessageFormat.mfMessage).Contains(source) Then
                        _index += 1
                        If _index > 10 Then
                            message &= "....." & vbCrLf
                            Exit For
                        End If
                        message &= _message.Message(lorvitroMessage.eMessageFormat.mfMessage) & vbCrLf
                    End If
                Next
                message &= "proceed with caution"
                ' Cancelling here stops before any file is touched.
                If MsgBox(message, MsgBoxStyle.OkCancel, "MusicShow") = MsgBoxResult.Cancel Then
                    Exit Sub
                End If
            End If

            '   get validate file
            Dim validatedfiles = Me.GetFiles(source)
            ' Too many files aborts before staging is wiped, so the last staged build survives.
            If validatedfiles.Count > filespersd Then
                MsgBox(
                    validatedfiles.Count.ToString & " files in " & source & vbCrLf &
                    "greater than recommended " & filespersd.ToString & vbCrLf &
                    "remove some of the files and try again",
                    MsgBoxStyle.ApplicationModal, "MusicShow")
                Exit Sub
            End If

            '   parse all ilda config files, optionally one for entire folder
            Dim config As New clsDMXSDConfig(String.Empty)

            '   create iterate through validatedfiles build string collections for prgfiles
            Me.Build_Progress(5, "getfiles", True)
            ' An empty source exits after the progress reset and before the staging folder is
            ' cleaned.
            If validatedfiles.Count = 0 Then Exit Sub
            '  create a directory path
            Me.cleanup(clsMusicShow.MUSICSHOWDMXSDSDCARD)
            ' Staging is emptied so the folders left after the loop come only from this build.
            Me.Build_Progress(1, "cleanup " & clsMusicShow.MUSICSHOWDMXSDSDCARD)
            For Each _file In validatedfiles
                If prgfolder = "" Then
                    ' The first folder is created on the first file, named FLDR000 under staging.
                    prgfolder = String.Concat(clsMusicShow.MUSICSHOWDMXSDSDCARD, clsDMXSD.FOLDERPREFIX, folderindex.ToString("000"))
                    System.IO.Directory.CreateDirectory(prgfolder)
                End If

                '   do we create a new foldername?
                fileindex += 1
                ' With 32 files per folder and 70 files, files 1 to 32 go to FLDR000; at file 33,
                ' zzz0.prg is written there and FLDR001 is opened, then FLDR002 holds files 65 to
                ' 70.
                If fileindex > filesperfolder Then
                    '   create the prg file
                    Me.WritePRGFile(folderindex, prgfolder, prgcontents)
                    ' The file that triggered the switch is the first one of the new folder.
                    fileindex = 1

                    '   set folder index
                    folderindex += 1
                    '   create a new foldername if more files to process
                    If _file.Key < validatedfiles.Count + 1 Then
                        prgfolder = String.Concat(clsMusicShow.MUSICSHOWDMXSDSDCARD, clsDMXSD.FOLDERPREFIX, folderindex.ToString("000"))
                        System.IO.Directory.CreateDirectory(prgfolder)
                    End If

                End If

                '   010924  the file could be replaced by a template xmlfile a storyboardtemplate
                srcfile = _file.Value
                ' Only the file name is kept; it becomes both the copied name and the key for the
                ' speed lookup.
                prgfile = cPFDL.filepart(srcfile, False)
                ' File.Copy does not overwrite and throws IOException if the target already
                ' exists.
                System.IO.File.Copy(srcfile, String.Concat(prgfolder, "\", prgfile))
                '       prepend the files to the prgfiles list
                prgcontents.Add(config.Entry(prgfile).PRGRecord)
                ' Each copied file adds 2 points, capped by Build_Progress at 100.
                Me.Build_Progress(2, prgfolder)
            Next

            '   flush last prg, synch the sdcard
            Me.WritePRGFile(folderindex, prgfolder, prgcontents)
            ' The last folder's program file is written just before the copy, so every folder has
            ' its program file when the card is written.
            Me.CopySD()
            Me.Build_Progress(10, "copy to sd")


            Me.Build_Progress(100, "build indexes")
            '   owner is responsinle for reviewing the index (rename as needed > NOTE > DO NOT CHANGE NOTE EXT


        End Sub

        ' THIS removes ALL files and directories , use extreme caution. THIS CAN SCREW YOU UP
        Private Sub cleanup(path As String)
            ' A missing folder is created so the scan below never fails on it.
            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If
            ' Only subfolders are examined and removed; files directly in the given folder are
            ' left alone.
            For Each dir In Directory.GetDirectories(path)
                '   for greybeards safty recall that microsoft PRIOR to E Universe/Win10 system volumen Information is a system folder we create in sdcard folders on an empty SD Volume
                '   if first file in a a folder doesn't start with this it can't be a folder we created
                If Not dir.Contains("\" & clsDMXSD.FOLDERPREFIX) AndAlso
            Not dir.ToUpper.Contains("SYSTEM VOLUME INFORMATION") Then
                    ' A folder that is neither an FLDR folder nor the system volume folder stops
                    ' the whole cleanup; folders handled before it stay deleted.
                    MsgBox("Possible incorrect target (folder " & dir & ") notify support", MsgBoxStyle.ApplicationModal, "lorvitroMusicShow")
                    Exit Sub
                End If
                '   If foldercontains a non zzz.* file, or does not contain ends with .ild out of the box we likely have the wrong folder
                For Each f In Directory.GetFiles(dir)
                    ' Any file other than .ild or program files inside a folder also stops the
                    ' cleanup at that point.
                    If Not f.ToUpper.EndsWith(".ILD") AndAlso
                Not f.EndsWith("." & clsDMXSD.PRGSUFFIX) AndAlso
                Not dir.ToUpper.Contains("SYSTEM VOLUME INFORMATION") Then
                        MsgBox("Possible incorrect target (file " & f & "), notify support", MsgBoxStyle.ApplicationModal, "lorvitroMusicShow")
                        Exit Sub
                    End If
                    ' Files are cleared of attributes and deleted one by one before the folder
                    ' itself is removed.
                    Me.Delete(f)
                Next
                Directory.Delete(dir, True)
            Next
        End Sub

        Private Sub CopySD()
            Dim cPFDL As New clsMusicShow
            Build_Progress(1, "determining sd addresss")
            ' The drive is asked for only when none was chosen earlier.
            If _sdletter = "" Then Me.SelectSD()
            ' 010924 no need to format
            If _sdlabel <> "(RGBLASER)" Then
                ' SelectSD stores the label together with its parentheses, so the required label
                ' is compared as "(RGBLASER)".
                MsgBox("SD target must be labeled RGBLASER, correct To proceed", MsgBoxStyle.ApplicationModal, "lorvitroMusicShow")
                Exit Sub
            End If

            '   now synch the sd folder , first delete any prior entries, for ease in insure no extra files on sd
            cleanup(_sdletter)
            ' The card is cleaned with the same guarded cleanup used for staging, so only FLDR
            ' folders and their files are removed.
            Build_Progress(1, "cleanup sd")
            '   make sure there are no other files in _sdletter besides 'FLDR....'

            '   now copy the new files to sd card
            Dim fpath As String
            ' Each staging folder is recreated on the card and its files copied in flat.
            For Each dir In Directory.GetDirectories(clsMusicShow.MUSICSHOWDMXSDSDCARD)
                fpath = _sdletter & cPFDL.folderpart(dir, 0)
                Directory.CreateDirectory(fpath)
                Me.Build_Progress(2, "sd " & fpath)
                For Each f In Directory.GetFiles(dir)
                    System.IO.File.Copy(f, fpath & "\" & cPFDL.filepart(f, False))
                Next
            Next
            '   eject drive
            EjectUsbDrive(Me._sdletter)
            ' The user is told the card may be removed only after the eject call returns.
            Me.Remove()
        End Sub


        Private Sub Delete(ByVal file As String)
            ' Clearing attributes first lets File.Delete remove read-only files, which otherwise
            ' throw UnauthorizedAccessException.
            IO.File.SetAttributes(file, FileAttributes.Normal)
            IO.File.Delete(file)
        End Sub


        '   010924 optionally sort behavior by explorer
        Private Function GetFiles(ByVal source As String, ByVal Optional explorerorder As Boolean = False) As Dictionary(Of Integer, String)
            ' Same listing as clsDMXSDINFO.GetFiles: keys 1, 2, 3 in listing order, with
            ' Explorer-style sorting only when asked.
            Dim result As New Dictionary(Of Integer, String)
            Dim index = 0
            Dim directory As New DirectoryInfo(source)
            Dim files As FileInfo()

            '   get files in order displayed by explorer
            If explorerorder Then
                files = directory.EnumerateFiles("*.*", SearchOption.AllDirectories) _
           .OrderBy(Function(fi) fi.Name, New LogicalStringComparer()) _
           .ToArray()
            Else
                files = directory.GetFiles("*.*")
            End If

            For Each fileInfo In files
                index += 1
                result.Add(index, fileInfo.FullName)   '   fileInfo.FullName
            Next

            Return result
        End Function


        ''' <summary>
        ''' Compares strings the way Windows Explorer sorts names, so "file2" comes before "file10".
        ''' </summary>
        Public Class LogicalStringComparer
            Implements IComparer, IComparer(Of String)

            ''' <summary>
            ''' StrCmpLogicalW from the Windows shell library does the numeric-aware comparison.
            ''' </summary>
            <Runtime.InteropServices.DllImport("shlwapi.dll", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
            Private Shared Function StrCmpLogicalW(ByVal x As String, ByVal y As String) As Integer
            End Function

            ''' <summary>
            ''' The non-generic overload converts both sides with CStr and uses the same comparison.
            ''' </summary>
            Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Return Compare(CStr(x), CStr(y))
            End Function

            Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
                Return StrCmpLogicalW(x, y)
            End Function

        End Class

        Private Sub Remove()
            MsgBox("it Is now ok To remove USB/SD card", MsgBoxStyle.ApplicationModal, "jalmeLor")
        End Sub

        Private Sub SelectSD()
            _sdletter = ""
            _sdlabel = ""
            Dim temp As New List(Of String)
            Dim selection As String
            ' Only removable drives that are ready appear, shown as name and label, e.g. "E:\
            ' (RGBLASER)".
            For Each drive In DriveInfo.GetDrives()
                If drive.IsReady AndAlso drive.DriveType = DriveType.Removable Then
                    temp.Add(drive.Name & " (" & drive.VolumeLabel & ")")
                End If
            Next
            ' An empty answer leaves both letter and label empty, so CopySD's label check then
            ' stops the copy.
            selection = PromptForSelection(temp, "Select ILDA SD", "Available SD:", Nothing)
            If selection <> "" Then
                '   expecting track_name (label)
                Dim f = Split(selection, " ")
                ' The choice is split on spaces, so "E:\ (RGBLASER)" gives letter "E:\" and label
                ' "(RGBLASER)"; a label with a space keeps only its first word.
                If f.Length > 0 Then _sdletter = f(0)
                If f.Length > 1 Then _sdlabel = f(1)
            End If
        End Sub

        Private Sub WritePRGFile(foldind As Integer, path As String, ByRef contents As List(Of String))
            ' An empty list writes no file, so a folder without copied files gets no program file.
            If contents.Count < 1 Then Exit Sub
            ' output the contents to StreamWriter
            Using writer As New StreamWriter(String.Concat(path, "\", clsDMXSD.PRGPREFIX, String.Format(foldind.ToString, "000"), ".", clsDMXSD.PRGSUFFIX))
                ' The StreamWriter replaces any existing file of the same name; for folder index 2
                ' the name is "zzz2.prg".
                For Each line In contents
                    writer.WriteLine(line)
                Next
            End Using
            '   clear the contents
            contents.Clear()
        End Sub


#End Region

    End Class

    ''' <summary>
    ''' Catalogs the show's files by kind; each plural property scans its folder once into a
    ''' dictionary keyed by file name, and each singular property prompts the user and returns the
    ''' chosen entry.
    ''' </summary>
    Public Class clsSupportFiles
        Inherits lorvitroBase

        ''' <summary>
        ''' Each cache stays Nothing until first use; passing rebuild True, or setting it to
        ''' Nothing, forces a new folder scan.
        ''' </summary>
        Private _audiofiles As Dictionary(Of String, clsSupportFile)
        Private _avmasterfiles As Dictionary(Of String, clsSupportFile)
        Private _boardfiles As Dictionary(Of String, clsSupportFile)
        Private _deviceFiles As Dictionary(Of String, clsSupportFile)
        Private _dmxmasterfiles As Dictionary(Of String, clsSupportFile)
        Private _enttecuniverses As Dictionary(Of String, clsSupportFile)
        Private _heliosFiles As Dictionary(Of String, clsSupportFile)
        Private _heliosmasterfiles As Dictionary(Of String, clsSupportFile)
        Private _ildafiles As Dictionary(Of String, clsSupportFile)
        Private _opendmxs As Dictionary(Of String, clsSupportFile)
        ''' <summary>
        ''' One Random per catalog, shared by every PickRandom call.
        ''' </summary>
        Private _rnd As New Random()
        Private _sceneFiles As Dictionary(Of String, clsSupportFile)
        Private _scenelistfiles As Dictionary(Of String, clsSupportFile)
        Private _sdfiles As Dictionary(Of String, clsSupportFile)
        Private _setlistfiles As Dictionary(Of String, clsSupportFile)
        Private _settingsfiles As Dictionary(Of String, clsSupportFile)
        Private _showmasterfiles As Dictionary(Of String, clsSupportFile)
        Private _slidefiles As Dictionary(Of String, clsSupportFile)
        Private _songfiles As Dictionary(Of String, clsSupportFile)
        Private _stillFiles As Dictionary(Of String, clsSupportFile)
        Private _switchmasterfiles As Dictionary(Of String, clsSupportFile)
        Private _wmpFiles As Dictionary(Of String, clsSupportFile)

        ''' <summary>
        ''' A path plus the text shown in pickers; File, the bare name, is the key in every catalog
        ''' dictionary.
        ''' </summary>
        Public Class clsSupportFile
            Public Sub New(fullpath As String, Optional display As String = "")
                _FullPath = fullpath
                _display = display
            End Sub

            Private _display As String
            Public ReadOnly Property Display() As String
                Get
                    ' Without an explicit display text the picker shows the file name without
                    ' extension.
                    If _display = "" Then
                        Return Path.GetFileNameWithoutExtension(FullPath)
                    Else
                        Return _display
                    End If
                End Get
            End Property

            Public ReadOnly Property File() As String
                Get
                    Return IO.Path.GetFileName(FullPath)
                End Get
            End Property

            Private _FullPath As String
            Public ReadOnly Property FullPath() As String
                Get
                    Return _FullPath
                End Get
            End Property

            Public ReadOnly Property Status() As lorvitroStack
                Get
                    Dim mystack As New lorvitroStack
                    mystack.push("file(" & File & ") fullpath(" & FullPath & ") display(" & Display & ")")
                    Return mystack
                End Get
            End Property

        End Class

        Public ReadOnly Property AudioFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _audiofiles = Nothing
                ' An empty answer is looked up as an empty key, and Dictionary throws
                ' KeyNotFoundException for a missing key; BoardFile, DeviceFile, DMXSettingsFile,
                ' SDFile and HeliosFile check for that first.
                Dim result As String = Me.PromptForFile(AudioFiles, "Select Audio File", "Available Audio Files:")
                Return AudioFiles()(result)
            End Get
        End Property

        Public ReadOnly Property AudioFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _audiofiles Is Nothing OrElse rebuild Then
                    _audiofiles = New Dictionary(Of String, clsSupportFile)
                    Dim newfile As clsSupportFile
                    ' Matches the audio-cue extensions in the AV folder; GetMediaFiles compares
                    ' lower-cased extensions.
                    For Each _file In Me.GetMediaFiles(clsMusicShow.MUSICSHOWAV, clsAudioCue.Extensions)
                        newfile = New clsSupportFile(_file, Path.GetFileNameWithoutExtension(_file))
                        _audiofiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _audiofiles
            End Get
        End Property

        Public ReadOnly Property AVMasterFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _avmasterfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.AVMasterFiles, "Select AV Master File", "Available AV Master Files:")
                Return AVMasterFiles()(result)
            End Get
        End Property

        Public ReadOnly Property AVMasterFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _avmasterfiles Is Nothing OrElse rebuild Then
                    _avmasterfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    For Each _file In Me.GetFiles(clsMusicShow.MUSICSHOWAV, "*.AVConfig.xml")
                        ' The display is the part before the first dot, so "Stage.AVConfig.xml"
                        ' shows as "Stage".
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        _avmasterfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return Me._avmasterfiles
            End Get
        End Property

        '   need his so we can display name sans extns
        Public ReadOnly Property BoardFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _boardfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.BoardFiles, "Select DMXBoard File", "Available DMXBoard Files:")
                ' Returns Nothing when nothing was chosen.
                If result = String.Empty Then Return Nothing
                Return Me.BoardFiles()(result)
            End Get
        End Property

        Public ReadOnly Property BoardFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _boardfiles Is Nothing OrElse rebuild Then
                    _boardfiles = New Dictionary(Of String, clsSupportFile)
                    Dim newfile As clsSupportFile
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWDMX, "*.DMXBoard.xml")
                        ' An empty display falls back to the name without extension, e.g.
                        ' "Main.DMXBoard".
                        newfile = New clsSupportFile(_file, "")
                        _boardfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _boardfiles
            End Get
        End Property

        Public ReadOnly Property DeviceFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                Dim result As String
                Dim file As clsSupportFile = Nothing
                '   synchronize list to filesystem
                If rebuild Then _deviceFiles = Nothing
                result = Me.PromptForFile(Me.DeviceFiles, "Select Device File", "Available Device Files:")
                ' Returns Nothing when nothing was chosen, which the device file resolver callback
                ' passes on.
                If result <> String.Empty Then file = Me.DeviceFiles()(result)
                Return file
            End Get
        End Property

        Public ReadOnly Property DeviceFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If Me._deviceFiles Is Nothing OrElse rebuild Then
                    _deviceFiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    For Each _file In Me.GetFiles(clsMusicShow.MUSICSHOWDEVICES, "*.Device.xml")
                        ' "Par64.Device.xml" is shown as "Par64".
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        _deviceFiles.Add(newfile.File, newfile)
                    Next
                End If
                Return Me._deviceFiles
            End Get
        End Property

        Public ReadOnly Property DMXMasterFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _dmxmasterfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.DMXMasterFiles, "Select DMX Master File", "Available DMX Master Files:")
                Return Me.DMXMasterFiles()(result)
            End Get
        End Property

        Public ReadOnly Property DMXMasterFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _dmxmasterfiles Is Nothing OrElse rebuild Then
                    _dmxmasterfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWDMX, "*.DMXConfig.xml")
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        _dmxmasterfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _dmxmasterfiles
            End Get
        End Property

        Public ReadOnly Property DMXSettingsFile(Optional device As clsDeviceControl.clsSupportFiles.clsSupportFile = Nothing, Optional ByVal rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _settingsfiles = Nothing
                Dim options As Dictionary(Of String, clsSupportFile)
                Dim selection As String
                ' With a device entry, only files whose name starts with its display text are
                ' offered, so "Par64" keeps "Par64.Warm.DeviceSetting.xml" and also any name
                ' beginning "Par64".
                If device IsNot Nothing Then
                    options = New Dictionary(Of String, clsSupportFile)
                    For Each _file In DMXSettingsFiles
                        If _file.Value.File.StartsWith(device.Display) Then
                            options.Add(_file.Key, _file.Value)
                        End If
                    Next
                Else
                    options = DMXSettingsFiles
                End If
                selection = Me.PromptForFile(options, "Select DMX Settings File", "Available DMX Settings Files:")
                If selection = String.Empty Then Return Nothing
                ' The chosen key is looked up in the full list, which holds every key of the
                ' filtered list.
                Return Me.DMXSettingsFiles()(selection)
            End Get
        End Property

        Public ReadOnly Property DMXSettingsFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _settingsfiles Is Nothing OrElse rebuild Then
                    _settingsfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWDMXSETTINGS, "*.DeviceSetting.xml")
                        s = Split(Path.GetFileName(_file), ".")
                        ' The display is the second dot piece, the setting title, so
                        ' "Par64.Warm.DeviceSetting.xml" shows as "Warm"; titles repeated across
                        ' devices look identical in the picker.
                        newfile = New clsSupportFile(_file, s(1))
                        _settingsfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _settingsfiles
            End Get
        End Property

        Public ReadOnly Property ENTTECUniverse(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _enttecuniverses = Nothing
                Dim result As String = Me.PromptForFile(Me.Enttecuniverses, "Select ENTTEC universe support", "Available ENTTEC Universes:")
                Return Me.Enttecuniverses()(result)
            End Get
        End Property

        Public ReadOnly Property Enttecuniverses(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If Me._enttecuniverses Is Nothing OrElse rebuild Then
                    _enttecuniverses = New Dictionary(Of String, clsSupportFile)
                    '   fake as im not sure what universes will be 
                    Dim template = New clsSupportFile(CStr(0), CStr(0))
                    _enttecuniverses.Add(template.File, template)
                End If
                Return Me._enttecuniverses
            End Get
        End Property

        Public ReadOnly Property HeliosFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                Dim result As clsSupportFile
                If rebuild Then _heliosFiles = Nothing
                Dim selection = Me.PromptForFile(Me.HeliosFiles, "Select Helios File", "Available Helios Files:")
                ' An empty or unknown answer yields an entry with an empty path rather than
                ' Nothing or an exception.
                If Me.HeliosFiles.ContainsKey(selection) Then
                    result = Me.HeliosFiles()(selection)
                Else
                    result = New clsSupportFile(String.Empty, "")
                End If
                Return result
            End Get
        End Property

        Public ReadOnly Property HeliosFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _heliosFiles Is Nothing OrElse rebuild Then
                    _heliosFiles = New Dictionary(Of String, clsSupportFile)
                    Dim hconfig As clsILDA.Config
                    Dim newfile As clsSupportFile
                    Dim files = Me.GetFiles(clsMusicShow.MUSICSHOWHELIOS, "*.Config.xml")
                    For Each _file In files
                        ' Each config file is read to find its laser file, whose base name becomes
                        ' the display text.
                        hconfig = New clsILDA.Config(_file)
                        newfile = New clsSupportFile(_file, Path.GetFileNameWithoutExtension(hconfig.ILDA))
                        _heliosFiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _heliosFiles
            End Get
        End Property

        Public ReadOnly Property HeliosMasterFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _heliosmasterfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.HeliosMasterFiles, "Select Helios Master File", "Available Helios Master Files:")
                Return Me.HeliosMasterFiles()(result)
            End Get
        End Property

        Public ReadOnly Property HeliosMasterFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _heliosmasterfiles Is Nothing OrElse rebuild Then
                    _heliosmasterfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWHELIOS, "*.HeliosConfig.xml")
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        _heliosmasterfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _heliosmasterfiles
            End Get
        End Property

        Public ReadOnly Property IldaFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _ildafiles = Nothing
                Dim result As String = Me.PromptForFile(Me.IldaFiles, "Select ILDA File", "Available ILDA Files:")
                Return Me.IldaFiles()(result)
            End Get
        End Property

        Public ReadOnly Property IldaFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _ildafiles Is Nothing OrElse rebuild Then
                    ' Two folders feed one dictionary, so a file name present in both makes
                    ' Dictionary.Add throw ArgumentException.
                    _ildafiles = New Dictionary(Of String, clsSupportFile)
                    Dim newfile As clsSupportFile
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWILDASINGLE, "*.ild")
                        newfile = New clsSupportFile(_file, Path.GetFileNameWithoutExtension(_file))
                        _ildafiles.Add(newfile.File, newfile)
                    Next
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWILDAMULTI, "*.ild")
                        newfile = New clsSupportFile(_file, Path.GetFileNameWithoutExtension(_file))
                        _ildafiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _ildafiles
            End Get
        End Property

        Public ReadOnly Property OpenDMX(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _opendmxs Is Nothing OrElse rebuild Then
                    _opendmxs = New Dictionary(Of String, clsSupportFile)
                    ' A single built-in entry rather than a folder scan.
                    Dim newfile As New clsSupportFile("Enttec", "enttec")
                    _opendmxs.Add(newfile.File, newfile)
                End If
                Return _opendmxs
            End Get
        End Property

        Public ReadOnly Property OpenDMXEntry(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _opendmxs = Nothing
                Dim result As String = Me.PromptForFile(Me.OpenDMX, "Select OpenDMX support", "Available OpenDMX:")
                Return Me.OpenDMX()(result)
            End Get
        End Property

        Public ReadOnly Property SceneFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _sceneFiles = Nothing
                Dim result As String = Me.PromptForFile(Me.SceneFiles, "Select Scene File", "Available Scene Files:")
                Return Me.SceneFiles()(result)
            End Get
        End Property

        Public ReadOnly Property SceneFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _sceneFiles Is Nothing OrElse rebuild Then
                    _sceneFiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    '   get list of actualfiles.
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWSCENES, "*.Scene.xml")
                        ' "Finale.Scene.xml" is shown as "Finale".
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        _sceneFiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _sceneFiles
            End Get
        End Property

        Public ReadOnly Property SceneListFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _scenelistfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.SceneListFiles, "Select SceneList File", "Available SceneList Files:")
                Return Me.SceneListFiles()(result)
            End Get
        End Property

        Public ReadOnly Property SceneListFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _scenelistfiles Is Nothing OrElse rebuild Then
                    _scenelistfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    '   get list of actualfiles.
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWSCENELISTS, "*.SceneList.xml")
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        _scenelistfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _scenelistfiles
            End Get
        End Property

        Public ReadOnly Property SDFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _sdfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.SDFiles, "Select SD Card ILDA File", "Available SD Card ILDA Files:")
                If result = String.Empty Then Return Nothing
                Return Me.SDFiles()(result)
            End Get
        End Property

        Public ReadOnly Property SDFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                Dim newfile As clsSupportFile
                Dim sdconfig As clsDMXSD.clsDMXSDINFO
                If _sdfiles Is Nothing OrElse rebuild Then
                    _sdfiles = New Dictionary(Of String, clsSupportFile)
                    ' Built from clsDMXSDINFO, which rescans the staging folder; its keys are
                    ' upper-case base names, so an entry for staged "show.ild" has path and file
                    ' both "SHOW".
                    sdconfig = New clsDMXSD.clsDMXSDINFO
                    For Each _file In sdconfig.FileList
                        newfile = New clsSupportFile(_file, "")
                        _sdfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _sdfiles
            End Get
        End Property

        Public ReadOnly Property SetlistFile(
       Optional rebuild As Boolean = False
   ) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _setlistfiles = Nothing
                Dim result As String = Me.PromptForFile(
               Me.SetlistFiles, "Select SetList File", "Available SetList Files:"
           )
                Return Me.SetlistFiles()(result)
            End Get
        End Property

        Public ReadOnly Property SetlistFiles(
       Optional rebuild As Boolean = False
   ) As Dictionary(Of String, clsSupportFile)
            Get
                If Me._setlistfiles Is Nothing OrElse rebuild Then
                    Me._setlistfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    For Each _file In Me.GetFiles(
                   clsMusicShow.MUSICSHOWSETLISTS, "*.SetList.xml"
               )
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(
                       _file, s(0)
                   )
                        Me._setlistfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return Me._setlistfiles
            End Get
        End Property

        Public ReadOnly Property ShowMasterFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _showmasterfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.ShowMasterFiles, "Select Show Master File", "Available Show Master Files:")
                Return Me.ShowMasterFiles()(result)
            End Get
        End Property

        Public ReadOnly Property ShowMasterFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If Me._showmasterfiles Is Nothing OrElse rebuild Then
                    Me._showmasterfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    ' Show master files sit in the show root folder rather than a subfolder.
                    For Each _file In Me.GetFiles(clsMusicShow.MUSICSHOW, "*.ShowConfig.xml")
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        Me._showmasterfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return Me._showmasterfiles
            End Get
        End Property

        Public ReadOnly Property SlideFile(
       Optional rebuild As Boolean = False
   ) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then Me._slidefiles = Nothing
                Dim result As String = Me.PromptForFile(
               Me.SlideFiles, "Select SlideShow File", "Available SlideShow Files:"
           )
                Return Me.SlideFiles()(result)
            End Get
        End Property

        Public ReadOnly Property SlideFiles(
       Optional rebuild As Boolean = False
   ) As Dictionary(Of String, clsSupportFile)
            Get
                If Me._slidefiles Is Nothing OrElse rebuild Then
                    Me._slidefiles = New Dictionary(Of String, clsSupportFile)
                    Dim newfile As clsSupportFile
                    '   actual slide is buried in
                    For Each _file In Me.GetFiles(clsMusicShow.MUSICSHOWSLIDESHOWS, "*.SlideShow.xml")
                        ' No display is given, so the picker shows the name without its final
                        ' extension, e.g. "Tour.SlideShow".
                        newfile = New clsSupportFile(
                       _file, ""
                   )
                        Me._slidefiles.Add(newfile.File, newfile)
                    Next
                End If
                Return Me._slidefiles
            End Get
        End Property

        Public ReadOnly Property SongFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _songfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.SongFiles, "Select Song File", "Available Song Files:")
                Return Me.SongFiles()(result)
            End Get
        End Property

        Public ReadOnly Property SongFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _songfiles Is Nothing OrElse rebuild Then
                    _songfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    For Each _file In GetFiles(clsMusicShow.MUSICSHOWSONGS, "*.Song.xml")
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        _songfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _songfiles
            End Get
        End Property

        Public ReadOnly Property StillFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _stillFiles = Nothing
                Dim result As String = Me.PromptForFile(Me.StillFiles, "Select Still File", "Available Still Files:")
                Return Me.StillFiles()(result)
            End Get
        End Property

        Public ReadOnly Property StillFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _stillFiles Is Nothing OrElse rebuild Then
                    _stillFiles = New Dictionary(Of String, clsSupportFile)
                    Dim Newfile As clsSupportFile
                    '   get list of actualfiles. note stills are stored in maudio extension
                    For Each _file In GetMediaFiles(clsMusicShow.MUSICSHOWAV, clsStillCue.Extensions)
                        Newfile = New clsSupportFile(_file, Path.GetFileNameWithoutExtension(_file))
                        Me._stillFiles.Add(Newfile.File, Newfile)
                    Next
                End If
                Return Me._stillFiles
            End Get
        End Property

        Public ReadOnly Property SwitchMasterFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _switchmasterfiles = Nothing
                Dim result As String = Me.PromptForFile(Me.SwitchMasterFiles, "Select Switch Master File", "Available Switch Master Files:")
                Return Me.SwitchMasterFiles()(result)
            End Get
        End Property

        Public ReadOnly Property SwitchMasterFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _switchmasterfiles Is Nothing OrElse rebuild Then
                    _switchmasterfiles = New Dictionary(Of String, clsSupportFile)
                    Dim s As String()
                    Dim newfile As clsSupportFile
                    For Each _file In Me.GetFiles(clsMusicShow.MUSICSHOWSWITCH, "*.SwitchConfig.xml")
                        s = Split(Path.GetFileName(_file), ".")
                        newfile = New clsSupportFile(_file, s(0))
                        _switchmasterfiles.Add(newfile.File, newfile)
                    Next
                End If
                Return Me._switchmasterfiles
            End Get
        End Property


        Public ReadOnly Property WMPFile(Optional rebuild As Boolean = False) As clsSupportFile
            Get
                '   synchronize list to filesystem
                If rebuild Then _wmpFiles = Nothing
                Dim result As String = Me.PromptForFile(Me.WMPFiles, "Select AV File", "Available AV Files:")
                Return Me.WMPFiles()(result)
            End Get
        End Property

        Public ReadOnly Property WMPFiles(Optional rebuild As Boolean = False) As Dictionary(Of String, clsSupportFile)
            Get
                If _wmpFiles Is Nothing OrElse rebuild Then
                    _wmpFiles = New Dictionary(Of String, clsSupportFile)
                    Dim newfile As clsSupportFile
                    For Each _file In Me.GetMediaFiles(clsMusicShow.MUSICSHOWAV, clsWMPCue.Extensions)
                        newfile = New clsSupportFile(_file, Path.GetFileNameWithoutExtension(_file))
                        Me._wmpFiles.Add(newfile.File, newfile)
                    Next
                End If
                Return _wmpFiles
            End Get
        End Property

        Protected Overrides Sub BuildStatus(statusStack As lorvitroStack)
            ' Reading each list property here also triggers its folder scan if it has not run yet.
            statusStack.pushsep("Support Files")
            statusStack.push(Me.FileList_Status("Audio Files", Me.AudioFiles))
            statusStack.push(Me.FileList_Status("Device Files", Me.DeviceFiles))
            statusStack.push(Me.FileList_Status("Helios Files", Me.HeliosFiles))
            statusStack.push(Me.FileList_Status("Scene Files", Me.SceneFiles))
            statusStack.push(Me.FileList_Status("SceneList Files", Me.SceneListFiles))
            statusStack.push(Me.FileList_Status("SD Card Files", Me.SDFiles))
            statusStack.push(Me.FileList_Status("SetList Files", Me.SetlistFiles))
            statusStack.push(Me.FileList_Status("Settings Files", Me.DMXSettingsFiles))
            statusStack.push(Me.FileList_Status("Song Files", Me.SongFiles))
            statusStack.push(Me.FileList_Status("Still Files", Me.StillFiles))
            statusStack.push(Me.FileList_Status("WMP/AV Files", Me.WMPFiles))
            statusStack.push(Me.FileList_Status("Show Master Files", Me.ShowMasterFiles))
            statusStack.push(Me.FileList_Status("AV Master Files", Me.AVMasterFiles))
            statusStack.push(Me.FileList_Status("DMX Master Files", Me.DMXMasterFiles))
            statusStack.push(Me.FileList_Status("Helios Master Files", Me.HeliosMasterFiles))
        End Sub

        Private Function FileList_Status _
       (
       title As String,
       list As Dictionary(Of String, clsSupportFile)
   ) As lorvitroStack
            Dim mystack As New lorvitroStack
            mystack.pushsep(title)
            ' A missing or empty list gives a single "no files found" line under its title.
            If list Is Nothing OrElse list.Count = 0 Then
                mystack.push("no files found")
            Else
                For Each _file In list
                    mystack.push(_file.Value.Status)
                Next
            End If
            Return mystack
        End Function

        Private Function GetFiles _
       (
       ByVal path As String,
       pattern As String
   ) As List(Of String)
            ' A pattern without a leading "*" gets one, so "Song.xml" becomes "*Song.xml".
            If Left(pattern, 1) <> "*" Then
                pattern = "*" & pattern
            End If

            Dim results As New List(Of String)
            ' A missing folder gives an empty list instead of the exception Directory.GetFiles
            ' would throw.
            If Directory.Exists(path) Then
                For Each _file In Directory.GetFiles(path, pattern)
                    results.Add(_file)
                Next
            End If
            Return results
        End Function

        Private Function GetMediaFiles _
       (
       ByVal path As String,
       extensions As String()
   ) As List(Of String)
            Dim results As New List(Of String)
            If Directory.Exists(path) Then
                For Each _file In Directory.GetFiles(path)
                    ' The extension is lower-cased and includes its dot, so the extensions array
                    ' must hold values like ".mp3".
                    If extensions.Contains(IO.Path.GetExtension(_file).ToLower) Then
                        results.Add(_file)
                    End If
                Next
            End If
            Return results
        End Function

        Public Function PickRandom _
       (
       list As Dictionary(Of String, clsSupportFile),
       Optional prefix As String = ""
   ) As String
            '   prefix supportfiles with prefix followed by"."
            Dim selection As New List(Of String)
            ' With a prefix, only files named "prefix." followed by more text are kept, ignoring
            ' case; "Intro" keeps "Intro.Song.xml" but not "Intro2.Song.xml". Full paths are
            ' returned.
            For Each _file In list
                If prefix = String.Empty Then
                    selection.Add(_file.Value.FullPath)
                Else
                    If _file.Value.File.StartsWith(prefix & ".", StringComparison.OrdinalIgnoreCase) Then
                        selection.Add(_file.Value.FullPath)
                    End If
                End If
            Next
            Return PickRandom(selection)
        End Function

        Private Function PickRandom(list As List(Of String)) As String
            ' An empty list gives an empty string; otherwise Random.Next returns an index from 0
            ' to Count-1.
            If list Is Nothing OrElse list.Count = 0 Then
                Return String.Empty
            End If
            Return list(_rnd.Next(list.Count))
        End Function


        Private Function PromptForFile _
       (
       ByVal itemdict As Dictionary(Of String, clsSupportFile),
       ByVal caption As String,
       Optional ByVal promptLabel As String = "Select an item:",
       Optional ByVal owner As Form = Nothing
   ) As String
            Dim result As String = String.Empty, available As New List(Of String)
            ' An empty dictionary returns at once without showing a picker.
            If itemdict.Count = 0 Then
                Return result
            End If
            Dim selection As String
            For Each _file In itemdict
                available.Add(_file.Value.Display)
            Next
            selection = PromptForSelection(available, caption, promptLabel, owner)
            '   get the fullpath key
            For Each _file In itemdict
                If _file.Value.Display = selection Then
                    result = _file.Key
                End If
            Next
            Return result
        End Function

    End Class

#End Region

#Region "Class declarations"

    ''' <summary>
    ''' Built in the constructor; device lookups, validation and DMX updates all go through it.
    ''' </summary>
    Public WithEvents Devices As clsDevices

    Public DeviceSettings As clsDeviceSettings

    ''' <summary>
    ''' The array reference is fixed but its bytes change; index 0 is DMX channel 1 and all 512
    ''' channels of one universe fit.
    ''' </summary>
    Public ReadOnly DMXBuffer(511) As Byte

    ''' <summary>
    ''' Built last, scanning the staging folder; UpdateDMXBuffer(clsDMXSDEntry) takes entries from
    ''' it.
    ''' </summary>
    Public DMXSDInfo As clsDMXSD.clsDMXSDINFO

    '   provides access the properties of the devices and available files that the devices will (or already) reference
    Public SupportFiles As clsSupportFiles

#End Region

    ''' <summary>
    ''' Order matters: clsDeviceSettings reads SupportFiles while being built, so the catalog must
    ''' exist first; errors from each part are copied into this stack and construction continues.
    ''' </summary>
    Public Sub New()

        ' how do we determine all filesystems relevent to build environment?
        Me.SupportFiles = New clsSupportFiles
        If Me.SupportFiles.ContainsErrors Then Me.Stack.push(Me.SupportFiles.Stack)

        ' answers the question, all devices!
        Me.Devices = New clsDevices
        If Me.Devices.ContainsErrors Then Me.Stack.push(Me.Devices.Stack)

        Me.DeviceSettings = New clsDeviceSettings(Me)
        If Me.DeviceSettings.ContainsErrors Then Me.Stack.push(Me.DeviceSettings.Stack)

        Me.DMXSDInfo = New clsDMXSD.clsDMXSDINFO
        If Me.DMXSDInfo.ContainsErrors Then Me.Stack.push(Me.DMXSDInfo.Stack)

        '   010824 we cannot activate siplay windows during init (but we can during startup)

    End Sub

    '   develop a dump function that uses devicedict to report on devicebuffer
    Public ReadOnly Property DMXBuffer_Dump _
       (
       Optional includeunassigned As Boolean = False
   ) As lorvitroStack

        Get
            ' Walks all 512 buffer slots, joins consecutive slots of the same owner into one
            ' "$"-separated string, and prints each run as a header line plus indented channel
            ' lines.
            Dim mystack As New lorvitroStack
            Dim devicechannel As Integer
            Dim _device As clsDeviceControl.clsDevices.clsDevice
            Dim basestring = ""
            Dim fieldstring As String = ""

            mystack.pushsep("DMXBuffer Dump")

            For index = 0 To Me.DMXBuffer.Length - 1
                _device = Me.Devices.DeviceByChannel(index + 1)
                ' The blank device DeviceByChannel returns for an unclaimed slot has type
                ' unsupported (0), which marks it UNASSIGNED.
                If _device.DeviceType = 0 Then
                    fieldstring = "UNASSIGNED"
                Else
                    fieldstring = _device.DeviceName & " address(" & _device.DeviceAddress.ToString & ") channels(" & _device.Channels.ChannelCount.ToString & ")"
                End If
                If basestring <> "" Then
                    ' A change of owner ends the current run; a run of unassigned slots is printed
                    ' only when includeunassigned is set.
                    If Not basestring.StartsWith(fieldstring) Then
                        '   if the last field contains unassigned , we dont show
                        If Not basestring.StartsWith("UNASSIGNED") OrElse includeunassigned Then
                            Me.DMXCommand_Formatter(basestring, mystack, "$")
                        End If
                        basestring = ""
                    End If
                End If

                Dim pushstring As String
                If _device.DeviceType = 0 Then
                    pushstring = "abschannel(" &
                    String.Format(index.ToString, "00") &
                    ") value(" & String.Format(Me.DMXBuffer(index).ToString, "000") &
                   ")"
                Else
                    ' Slot 11 is DMX channel 12, so with DeviceAddress 10 it is device channel 3;
                    ' ?. covers device channels that are not defined.
                    devicechannel = 1 + (index + 1 - _device.DeviceAddress)
                    pushstring = "channel(" &
                String.Format(devicechannel.ToString, "00") &
                ") value(" & String.Format(Me.DMXBuffer(index).ToString, "000") &
                ") function(" & _device.Channels(devicechannel)?.ChannelFunction &
                ")"
                End If

                ' A new run starts with its owner header, e.g. "Par address(1) channels(3)",
                ' followed by one entry per slot.
                If basestring = "" Then
                    basestring = fieldstring & "$" & pushstring
                Else
                    basestring = basestring & "$" & pushstring
                End If
            Next

            ' The last run is flushed here because the loop only prints a run when the next one
            ' starts.
            If Not basestring = "" Then
                If Not basestring.StartsWith("UNASSIGNED") OrElse includeunassigned Then
                    Me.DMXCommand_Formatter(basestring, mystack, "$")
                End If
            End If

            Return mystack
        End Get
    End Property

#Region "Methods"

    Public ReadOnly Property IsValid As Boolean
        Get
            ' Flushes old messages first so the result covers only this check.
            Me.FlushStack()
            Dim mystack As New lorvitroStack
            If Not Me.Devices.IsValid Then mystack.push(Me.Devices.Stack)
            If Not Me.DeviceSettings.IsValid Then mystack.push(Me.DeviceSettings.Stack)
            '   confirm each devicesetting reference a known device and contains expected channel count
            For Each deviceset In Me.DeviceSettings.DeviceSettings
                Dim _deviceset = deviceset.Value
                ' Devices(name) is the True/False existence indexer, not a device lookup.
                If Not Me.Devices(_deviceset.DeviceName) Then
                    mystack.push(New lorvitroMessage("devicesetting " & _deviceset.DeviceName &
                                 " references unknown device " & _deviceset.DeviceName, lorvitroMessage.eSeverity.msWarn))
                Else
                    Dim _device = Me.Devices.Device(_deviceset.DeviceName)
                    ' Example: a device with 6 channels and a setting holding 4 levels gives a
                    ' warning, since applying the setting would leave two channels unset.
                    If _deviceset.Settings.Count <> _device.Channels.Count Then
                        mystack.push(New lorvitroMessage("devicesetting " & _deviceset.XMLFile &
                                 " channel count " & _deviceset.Settings.Count.ToString &
                                     " does not match device " & _device.DeviceName &
                                                " channel count " & _device.Channels.Count.ToString,
                                                 lorvitroMessage.eSeverity.msWarn))
                    End If
                End If
            Next

            ' Any warning or error collected here makes the whole check False and is copied into
            ' this object's Stack.
            If mystack(False).Count = 0 Then
                Return True
            Else
                Me.Stack.push(mystack)
                Return False
            End If

        End Get
    End Property

    ''' <summary>
    ''' Builds its status directly instead of through BuildStatus, adding a warning line for any
    ''' part that is Nothing.
    ''' </summary>
    <XmlIgnore>
    Public Overrides ReadOnly Property Status() As lorvitroStack
        Get
            Dim mystack As New lorvitroStack

            With mystack
                .source = "clsDeviceControl"
                .pushbox("devicecontrol")

                '   device info
                If Me.Devices IsNot Nothing Then
                    .push(Me.Devices.Status)
                Else
                    .push(New lorvitroMessage("Devices is Nothing", lorvitroMessage.eSeverity.msWarn))
                End If

                '   devicesetting info
                If Me.DeviceSettings IsNot Nothing Then
                    .push(Me.DeviceSettings.Status)
                Else
                    .push(New lorvitroMessage("DeviceSettings is Nothing", lorvitroMessage.eSeverity.msWarn))
                End If

                '   sd card info
                If Me.DMXSDInfo IsNot Nothing Then
                    .push(Me.DMXSDInfo.Status)
                Else
                    .push(New lorvitroMessage("DMXSDInfo is Nothing", lorvitroMessage.eSeverity.msWarn))
                End If

                '   file info
                If Me.SupportFiles IsNot Nothing Then
                    .push(Me.SupportFiles.Status)
                Else
                    .push(New lorvitroMessage("SupportFiles is Nothing", lorvitroMessage.eSeverity.msWarn))
                End If
            End With
            Return mystack
        End Get
    End Property


    Private Sub DMXCommand_Formatter _
   (
   commandinfo As String,
   ByRef stack As lorvitroStack,
   linesep As String
)
        ' The first piece is printed as is and every following piece is indented four spaces, so a
        ' run reads as a header with its channels beneath.
        Dim lines As String() = Split(commandinfo, linesep)
        Dim currentline As String = ""
        For i = 0 To lines.GetUpperBound(0)
            stack.push(currentline & lines(i))
            currentline = "    "
        Next
    End Sub

    Public Function DMXDevice_Channels _
   (
   device As clsDevices.clsDevice,
   devicecue As clsDeviceCue
) As Byte()
        ' The cue produces the bytes itself, given this device control and the target device.
        Return devicecue.GetDmxBytes(Me, device)
    End Function


    ''' <summary>
    ''' Example: a 6-channel device at DMX address 510 gives saddr 509, and only 3 bytes fit; a
    ''' negative saddr, such as from a device at address 0, makes Array.Copy throw.
    ''' </summary>
    Public Sub UpdateDMXBuffer(channels() As Byte, saddr As Integer)
        ' saddr is 0-based, one less than the DMX address. Channels that would run past the
        ' 512-byte buffer are not copied.
        Array.Copy(channels, 0, Me.DMXBuffer, saddr, Math.Min(channels.Length, Me.DMXBuffer.Length - saddr))
    End Sub

    Public Sub UpdateDMXBuffer(devicecues As clsDeviceCues)
        For Each _cue As clsDeviceCue In devicecues
            Dim _device As clsDeviceControl.clsDevices.clsDevice = Me.Devices.Device(_cue.DeviceName)
            ' Cues naming unknown devices get a blank device, which is not DMX eligible, so they
            ' are skipped.
            If _device.DMXEligible Then
                Dim channels = Me.DMXDevice_Channels(_device, _cue)
                ' DMX addresses start at 1 and buffer indexes at 0, hence the minus one.
                Me.UpdateDMXBuffer(channels, _device.DeviceAddress - 1)
            End If
        Next
    End Sub

    Public Sub UpdateDMXBuffer(dmxsdinfo As clsDMXSD.clsDMXSDINFO.clsDMXSDEntry)
        '   update the dmxbufferwith contents of the play command
        Dim _device As clsDeviceControl.clsDevices.clsDevice = Me.Devices.DMXSDDevice
        ' Nothing here means no SD device was chosen; DMXSDDevice may have just asked the user.
        If _device Is Nothing Then Exit Sub
        ' The entry's three selection levels are written starting at the SD device's address, e.g.
        ' "50,128,64" fills that channel and the next two.
        Me.UpdateDMXBuffer(dmxsdinfo.Channels.ByteArray,
                     _device.DeviceAddress - 1)
    End Sub
#End Region

End Class
