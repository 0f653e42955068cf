' Models a controllable device as an XML-serialisable entity with a start address, a type and a
' set of numbered channels, each holding a value and optional described value ranges. Device
' derives its capability flags from DeviceType and maps absolute channel numbers onto its own
' channels through DeviceAddress. The nested clsChannels keeps channels in a dictionary keyed by
' channel number, which the XML serializer fills and reads through the sorted ChannelsArray
' property. Status and Validate collect messages from each level into the message collections
' inherited from lorvitroXMLBase, and Create fills the channel set of a freshly constructed
' device.
Imports System.Xml
Imports System.Xml.Serialization

<XmlRoot("Device")>
Public Class Device
    Inherits lorvitroXMLBase

    ''' <summary>
    ''' Starts with an empty channel set so Channels is not Nothing after parameterless
    ''' construction, which is also the constructor the XML serializer uses.
    ''' </summary>
    Public Sub New()
        Channels = New clsChannels
    End Sub
    Sub New(ByVal devicename As String, ByVal channels As clsChannels)
        ' Runs the default constructor first, then replaces its empty channel set with the one
        ' passed in.
        Me.New()
        Me.EntityName = devicename
        Me.Channels = channels
    End Sub

    Public Const XMLHEADER As String = "Device"
    Public Const XMLSUFFIX As String = ".Device.xml"

    ''' <summary>
    ''' The Order values fix the element order in the XML as DeviceAddress, DeviceType, EntityName,
    ''' Channels, whatever the declaration order here.
    ''' </summary>
    <Serialization.XmlElement("Channels", Order:=4)>
    Public Property Channels As clsChannels
    <Serialization.XmlElement("DeviceAddress", Order:=1)>
    Public Property DeviceAddress As Integer
    <Serialization.XmlElement("DeviceType", Order:=2)>
    Public Property DeviceType As eDeviceType
    <Serialization.XmlElement("EntityName", Order:=3)>
    Public Property EntityName As String

    <Serialization.XmlIgnore()>
    Public ReadOnly Property DMXEligible As Boolean
        Get
            ' dmxsd counts as DMX as well, so every device that is DMXSDEligible is also
            ' DMXEligible.
            Return _DeviceType = eDeviceType.dmx OrElse _DeviceType = eDeviceType.dmxsd
        End Get
    End Property
    <Serialization.XmlIgnore()>
    Public ReadOnly Property DMXSDEligible As Boolean
        Get
            Return _DeviceType = eDeviceType.dmxsd
        End Get
    End Property
    <Serialization.XmlIgnore()>
    Default Public ReadOnly Property InRange(ByVal channel As Integer) As Boolean
        Get
            ' Converts an absolute channel number into the device's own 1-based numbering before
            ' the lookup: with DeviceAddress 10, channel 12 becomes 12 - 10 + 1 = 3, so this is
            ' True only if the device has a channel numbered 3.
            Return (Me.Channels.ContainsChannel(channel - Me.DeviceAddress + 1))
        End Get
    End Property
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            ' Writes a header line and one titled line per property, then chains the base status
            ' and the channel status after them, in that order.
            Dim result = Me.StatusMessages(MyBase.GetType.Name)
            With result
                .StoreSep(String.Format("{0} {1}", MyBase.GetType.Name, Me.EntityName), "Status")
                .StoreTitled("entityname", Me.EntityName, "Status")
                .StoreTitled("deviceaddress", Me.DeviceAddress.ToString, "Status")
                .StoreTitled("devicetype", Me.DeviceType.ToString, "Status")
                .StoreTitled("dmxeligible", Me.DMXEligible.ToString, "Status")
                .StoreTitled("dmxsdeligible", Me.DMXSDEligible.ToString, "Status")
                .StoreTitled("channelcount", Me.Channels.ChannelCount.ToString, "Status")
                .Chain(MyBase.Status, "Status")
                .Chain(_Channels.Status, "Status")
            End With
            Return result
        End Get
    End Property

    <Serialization.XmlIgnore>
    Public ReadOnly Property SupportsAddress As Boolean
        Get
            ' Only DMX-capable types use a start address.
            Return DMXEligible
        End Get
    End Property
    <Serialization.XmlIgnore>
    Public ReadOnly Property SupportsChannels As Boolean
        Get
            ' Types outside this list, such as helios or wmp, report no channel support, so
            ' Validate does not require them to have channels.
            Return DeviceType = eDeviceType.camera OrElse
            DMXEligible OrElse
            DeviceType = eDeviceType.usbrelay4 OrElse
            DeviceType = eDeviceType.usbrelay8
        End Get
    End Property
    <Serialization.XmlIgnore>
    Public ReadOnly Property SupportsSDCard As Boolean
        Get
            Return DMXSDEligible
        End Get
    End Property
    Public Function ShouldSerializeSDSupport() As Boolean
        Return SupportsSDCard
    End Function

    <Serialization.XmlIgnore()>
    Public ReadOnly Property [Stop] As Byte()
        Get
            ' One byte per channel, all zero, which gives a frame that sets every channel to zero;
            ' with no channels the upper bound is -1 and the array is empty.
            Dim result(Me.Channels.ChannelCount - 1) As Byte
            For ctr As Integer = 0 To result.Length - 1
                result(ctr) = 0
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Shallow fails only when the type supports channels but has none; Deep always passes, and any
    ''' other validatetype value leaves the result False. The base class Validate is not consulted
    ''' here.
    ''' </summary>
    Public Overrides Function Validate(ByVal validatetype As eValidateType) As Boolean
        Dim V_messages As lorvitroMessages = ValidationMessages(MyBase.GetType.Name)
        Dim v_Validate As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                v_Validate = True
                If SupportsChannels AndAlso Me.Channels.ChannelCount < 1 Then
                    v_Validate = False
                    V_messages.StoreTitled("channelcount", "0", "Validate")
                End If
            Case eValidateType.Deep
                v_Validate = True
        End Select

        ' On failure the object's messages are cleared first, so they hold only this run's
        ' findings rather than an accumulation.
        If Not v_Validate Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Chain(V_messages, "Validate")
        End If
        Return v_Validate
    End Function

    ''' <summary>
    ''' Sets the identity fields, then adds channels numbered 1 to length; a length of zero or less
    ''' adds none.
    ''' </summary>
    Public Sub Create(ByVal entityname As String, ByVal length As Integer, ByVal devicetype As eDeviceType, ByVal deviceaddress As Integer)
        Me.EntityName = entityname
        Me.DeviceType = devicetype
        Me.DeviceAddress = deviceaddress
        Dim chan As clsChannels.clsChannel
        For ctr As Integer = 1 To length
            ' Uses the (Integer, String) constructor, so each new channel gets the default off/on
            ' ranges and a placeholder function text.
            chan = New clsChannels.clsChannel(ctr, String.Format("function for channel {0}", ctr))
            ' AddChannel skips numbers that already exist, so channels already in the set are kept
            ' and not overwritten.
            Me.Channels.AddChannel(chan)
        Next
    End Sub

    <XmlRoot("Channels")>
    Public Class clsChannels
        Inherits lorvitroXMLBase

        ''' <summary>
        ''' SetChannel enforces channel numbers 1 to MAX_CHANNELS and values MIN_CHANNELVALUE to
        ''' MAX_CHANNELVALUE; Status checks the same bounds.
        ''' </summary>
        Public Const MAX_CHANNELS As Integer = 512
        Public Const MAX_DEVICECHANNELS As Integer = 16    'fixtures are assumed to be at most 16 channels long.
        Public Const MAX_CHANNELVALUE As Integer = 255
        Public Const MIN_CHANNELVALUE As Integer = 0

        Public Const XMLHEADER = "Channels"
        Sub New()
            _channelDict = New Dictionary(Of Integer, clsChannel)
        End Sub

        Sub New(ByVal channels As String)
            Me.New()
            ' A null or empty string gives an empty channel set.
            If String.IsNullOrEmpty(channels) Then
                Return
            End If
            ' Position decides the channel number: "0,255,10" gives channels 1, 2 and 3 with those
            ' values. An entry that is not numeric makes CInt throw.
            Dim values As String() = Split(channels, ",")
            For ctr As Integer = 0 To values.Length - 1
                AddChannel(New clsChannel(ctr + 1, CInt(values(ctr))))
            Next
        End Sub

        Sub New(ByVal channelcount As Integer)
            Me.New()
            ' Creates channels 1 to channelcount, each with value 0; zero or a negative count
            ' creates none.
            For ctr As Integer = 1 To channelcount
                AddChannel(New clsChannel(ctr, 0))
            Next
        End Sub

        <Serialization.XmlElement("Channel", Order:=1)>
        Public Property ChannelsArray As clsChannel()
            Get
                If Me._channelDict Is Nothing Then
                    Return Array.Empty(Of clsChannel)
                End If
                ' Sorting by ChannelNumber makes the serialized order independent of the
                ' dictionary's insertion order.
                Dim result = (From c As clsChannel In Me._channelDict.Values Order By c.ChannelNumber).ToArray

                Return result
            End Get
            Set(value As clsChannel())
                ' Replaces the whole set on assignment, which is how deserialization fills the
                ' dictionary; Nothing leaves it empty.
                _channelDict.Clear()
                If value Is Nothing Then
                    Return
                End If
                For Each chan As clsChannel In value
                    ' When the array holds duplicate channel numbers, the first occurrence wins
                    ' and later ones are dropped.
                    If Not _channelDict.ContainsKey(chan.ChannelNumber) Then
                        _channelDict.Add(chan.ChannelNumber, chan)
                    End If
                Next
            End Set
        End Property

        Private _channelDict As New Dictionary(Of Integer, clsChannel)
        <Serialization.XmlIgnore>
        Public ReadOnly Property ByteArray As Byte()
            Get
                ' Channel n goes to index n - 1, but only numbers 1 to Count are read: with
                ' channels 1, 2 and 5, Count is 3, so channel 5 is left out and index 2 stays 0.
                Dim result(_channelDict.Count - 1) As Byte
                For ctr As Integer = 1 To _channelDict.Count
                    If _channelDict.ContainsKey(ctr) Then
                        result(ctr - 1) = _channelDict(ctr).Value
                    End If
                Next
                Return result
            End Get
        End Property
        <Serialization.XmlIgnore>
        Default Public ReadOnly Property Channel(ByVal index As Integer) As clsChannel
            Get
                ' Returns Nothing rather than throwing when the channel number is not present.
                Return If(_channelDict.ContainsKey(index), _channelDict(index), Nothing)
            End Get
        End Property
        <Serialization.XmlIgnore>
        Public ReadOnly Property ChannelCount As Integer
            Get
                Return _channelDict.Count
            End Get
        End Property
        <Serialization.XmlIgnore()>
        Public ReadOnly Property CommandString As String
            Get
                Dim result As String = ""
                ' Same numbering rule as ByteArray, but missing numbers are skipped rather than
                ' zero-filled: channels 1, 2 and 3 with values 0, 255 and 10 give "0,255,10", and
                ' TrimEnd removes the final comma.
                For ctr As Integer = 1 To _channelDict.Count
                    If _channelDict.ContainsKey(ctr) Then
                        result += _channelDict(ctr).Value.ToString & ","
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
        <Serialization.XmlIgnore>
        Public ReadOnly Property Count As Integer
            Get
                Return If(_channelDict Is Nothing, 0, _channelDict.Count)
            End Get
        End Property
        Public ReadOnly Property Status As lorvitroMessages
            Get
                Dim result = Me.StatusMessages("Status")
                Dim v_buffer(MAX_CHANNELS - 1) As Byte
                result.Source = XMLHEADER
                result.StoreSep(XMLHEADER, "Status")
                ' Keys are sorted so the per-channel lines appear in channel-number order.
                Dim keys = _channelDict.Keys.ToList
                keys.Sort()
                For Each ctr As Integer In keys
                    result.Chain(Me._channelDict(ctr).Status, "Status")
                    ' Channels outside 1 to MAX_CHANNELS or with out-of-range values are still
                    ' reported above; only this buffer copy is skipped for them.
                    If ctr >= 1 AndAlso ctr <= MAX_CHANNELS AndAlso Me._channelDict(ctr).Value >= MIN_CHANNELVALUE AndAlso Me._channelDict(ctr).Value <= MAX_CHANNELVALUE Then
                        v_buffer(ctr - 1) = Me._channelDict(ctr).Value
                    End If
                Next
                Return result
            End Get
        End Property

        Public Sub AddChannel(ByVal channel As clsChannel)
            ' Never replaces an existing channel; use SetChannel or SetChannelValue to overwrite
            ' one.
            If _channelDict.ContainsKey(channel.ChannelNumber) Then
                Return
            End If
            _channelDict.Add(channel.ChannelNumber, channel)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of clsChannel)
            ' Enumerates in dictionary order, not sorted by channel number as ChannelsArray is.
            Return _channelDict.Values.GetEnumerator
        End Function

        Public Sub SetChannel(ByVal channel As clsChannel)
            ' Rejects out-of-range numbers or values without any message; a valid channel replaces
            ' any existing entry with the same number.
            If channel.ChannelNumber <= 0 OrElse channel.ChannelNumber > MAX_CHANNELS Then
                Return
            End If
            If channel.Value < MIN_CHANNELVALUE OrElse channel.Value > MAX_CHANNELVALUE Then
                Return
            End If
            If Not Me._channelDict.ContainsKey(channel.ChannelNumber) Then
                Me._channelDict.Add(channel.ChannelNumber, channel)
            Else
                Me._channelDict(channel.ChannelNumber) = channel
            End If
        End Sub
        Public Sub SetChannelValue(ByVal channelnumber As Integer, ByVal channelvalue As Integer)
            ' Unlike SetChannel, this applies no range checks, and it creates the channel when
            ' missing.
            If Me._channelDict.ContainsKey(channelnumber) Then
                Me._channelDict(channelnumber).Value = channelvalue
            Else
                Dim newchan As New clsChannel(channelnumber, channelvalue)
                Me._channelDict.Add(newchan.ChannelNumber, newchan)
            End If
        End Sub

        Public Sub SetChannelValues(ByVal bytes As Byte())
            For ctr As Integer = 0 To bytes.Length - 1
                ' Array position i sets channel i + 1; channels beyond the array's length keep
                ' their current values.
                SetChannelValue(ctr + 1, bytes(ctr))
            Next
        End Sub

        Public Sub SetChannelValues(ByVal commaseperatedvalues As String)
            ' Blank input changes nothing; otherwise values are applied by position from channel
            ' 1, and CInt throws on a non-numeric entry.
            If String.IsNullOrWhiteSpace(commaseperatedvalues) Then
                Return
            End If
            Dim strings = commaseperatedvalues.Split(","c)

            For ctr As Integer = 0 To strings.Length - 1
                SetChannelValue(ctr + 1, CInt(strings(ctr)))
            Next
        End Sub

        Public Function Validate(ByVal validatetype As eValidateType) As Boolean
            ' Always passes; the channel set has no rules of its own here.
            Return True
        End Function

        <XmlRoot("Channel")>
        Public Class clsChannel
            Inherits lorvitroXMLBase

            Sub New()
                ' Every constructor runs this one first, so Ranges is never Nothing after
                ' construction and Value starts at 0.
                Me.Ranges = New ComponentModel.BindingList(Of ChannelRange)
                Me.Value = 0
            End Sub
            Sub New(channel As Integer)
                Me.New()
                MyClass.ChannelNumber = channel
            End Sub
            ''' <summary>
            ''' Adds two default ranges splitting the value span into off (0 to 127) and on (128 to
            ''' 255).
            ''' </summary>
            Sub New(channel As Integer, channelfunction As String)
                Me.New()
                Me.ChannelNumber = channel
                Me.ChannelFunction = channelfunction
                Dim range As New ChannelRange With {
                    .Start = 0,
                    .[End] = 127,
                    .Description = "off"
                }
                Me.Ranges.Add(range)
                range = New ChannelRange With {
                    .Start = 128,
                    .[End] = clsChannels.MAX_CHANNELVALUE,
                    .Description = "on"
                }
                Me.Ranges.Add(range)
            End Sub
            ''' <summary>
            ''' Chosen over the String overload when the second argument is an Integer, as in the
            ''' clsChannels constructors; no ranges are added.
            ''' </summary>
            Sub New(channel As Integer, value As Integer)
                Me.New()
                MyClass.ChannelNumber = channel
                MyClass.Value = value
            End Sub

            Public Const XMLHEADER As String = "Channel"
            <Serialization.XmlElement("ChannelFunction", Order:=1)>
            Public Property ChannelFunction As String
            <Serialization.XmlElement("ChannelNumber", Order:=2)>
            Public Property ChannelNumber As Integer
            <Serialization.XmlArray("RangeDescriptions", Order:=3), Serialization.XmlArrayItem("RangeDescription")>
            Public Property Ranges As ComponentModel.BindingList(Of ChannelRange)
            <Serialization.XmlElement("Value", Order:=4)>
            Public Property Value As Integer
            <Serialization.XmlIgnore>
            Public ReadOnly Property ChannelRangeDescriptions As String
                Get
                    ' An empty or missing range list gives an empty string.
                    If (_Ranges Is Nothing OrElse _Ranges.Count = 0) Then
                        Return ""
                    End If
                    Dim result As New System.Text.StringBuilder()
                    For Each desc As ChannelRange In _Ranges
                        result.AppendLine(desc.RangeString)
                    Next
                    ' TrimEnd removes the line break left after the last range.
                    Return result.ToString.TrimEnd
                End Get
            End Property
            <Serialization.XmlIgnore>
            Public ReadOnly Property Status As lorvitroMessages
                Get
                    Dim result = Me.StatusMessages(MyBase.GetType.Name)
                    Dim v_func As String = ""
                    Dim v_ranges As String = ""
                    ' The Descriptions flag is reported only when a channel function is set, so
                    ' ranges on a channel without a function do not show.
                    If MyClass.ChannelFunction IsNot Nothing Then
                        v_func = " Function:" & MyClass.ChannelFunction
                        If Not String.IsNullOrEmpty(MyClass.ChannelRangeDescriptions) Then
                            v_ranges = " Descriptions:YES"
                        End If
                    End If
                    result.Store("Channel:" & MyClass.ChannelNumber.ToString & " Value:" & MyClass.Value.ToString & v_func & v_ranges, "Status")
                    Return result
                End Get
            End Property

            Public Class ChannelRange
                Inherits lorvitroXMLBase
                Public Sub New()
                    Me.Description = ""
                End Sub
                Public Const xmlheader As String = "RangeDescription"
                <Serialization.XmlElement("Start")>
                Public Property Start As Integer
                <Serialization.XmlElement("End")>
                Public Property [End] As Integer
                <Serialization.XmlElement("Description")>
                Public Property Description As String
                <Serialization.XmlIgnore>
                Public ReadOnly Property RangeString As String
                    Get
                        ' Pads start and end to three characters: Start 0, End 127, Description
                        ' "off" gives "  0-127 : off".
                        Return String.Format("{0,3}-{1,3} : {2}", Me.Start, Me.End, Me.Description)
                    End Get
                End Property
            End Class

            Public Enum eChannelStatus
                Empty = 0
                Normal = 1
                InError = 2
            End Enum
        End Class

    End Class

    Public Enum eDeviceType
        unsupported
        dmx
        dmxsd
        usbrelay4
        usbrelay8
        helios
        camera
        still
        wmp
        scene
        chord
        audio
        slide
        opendmx
    End Enum
End Class
