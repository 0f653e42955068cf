' Base class for every show cue. It holds the slot, device name, entity name and action, and each
' subclass must supply a command string and a display string. The conversion properties turn any
' cue into a fresh object of a named subclass by passing this cue's CommandString to that
' subclass's string constructor. Validate checks that the cue's device exists in the current
' repository. The subclasses shown call it first and add their own checks, so on failure the
' messages from both end up in lorvitroMessages.
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' XmlSerializer can read and write a subclass in place of a declared ShowCue only if it is listed
''' here, so a new cue type must be added.
''' </summary>
<XmlInclude(GetType(CameraCue))>
<XmlInclude(GetType(ChordCue))>
<XmlInclude(GetType(DMXCue))>
<XmlInclude(GetType(DMXSDCue))>
<XmlInclude(GetType(HeliosCue))>
<XmlInclude(GetType(AudioCue))>
<XmlInclude(GetType(SlotCue))>
<XmlInclude(GetType(StillCue))>
<XmlInclude(GetType(SlideCue))>
<XmlInclude(GetType(USBRelay4Cue))>
<XmlInclude(GetType(USBRelay8Cue))>
<XmlInclude(GetType(WMPCue))>
Public MustInherit Class ShowCue
    Inherits lorvitroXMLBase

    ' AudioCue=AudioDevice|Cmd[,file]
    '  Speech|Play,file
    '  Speech|Stop
    '  Speech|Pause
    '  Speech|Resume
    '  Speech|Loop,file
    '  Audio|Show

    'CameraCue=CameraDevice|Cmd[,args]
    '  Camera|Ready,CamScene,x%,y%,w%,h%,drift,zorder
    '  Camera|Show,CamScene,x%,y%,w%,h%,drift,zorder
    '  Camera|Hide

    'ChordCue=ChordCue|Chord,notes
    'DMXCue=CmdDevice|Cmd,DMXCh/DMXValPairs
    '  Cmd: Cmd.ToString
    '      eCueAction.Show = multiple DMXCh/DMXValPairs
    '      eCueAction.Default,eCueAction.Static = DMXCh/DMXValPair
    'Scene=ShowName
    'Helios=HeliosDevice|Cmd[,args]
    '  Helios|Scene,name
    '    Scene -> Send space-separated colors in name.hcmd to list of handles
    '     then Send Cmd.Go,channel.run,1
    ' Outputv1=Device,handle
    ' Outputv2=Device,handle,successCount
    ' Outputv5=Device,handle,successCount,lastPointCount,lastMaxColor,lastMaxRow,lastMaxCol,lastHexColor

    'URLCue=URLDevice,URL
    '      file is of form:
    'device:{deviceName}
    'scene:{sceneName}
    'file {filename}
    'exclude {filename}
    'scale {factor} {x-center} {y-center}

    'OSC=OscDevice|Cmd[,args]
    ' Cmd: Cmd.ToString

    'MIDI=MidiDevice|Cmd[,args]
    ' Cmd: Cmd.ToString

    'USBRelay4Cue=USBRelay4Device|Cmd[,args]
    '   USBRelay4|On,1
    '   USBRelay4|Off,1
    'USBRelay8Cue=USBRelay8Device|Cmd[,args]
    '   USBRelay8|On,1
    '   USBRelay8|Off,1

    'VideoCue=VideoDevice|Cmd[,args]
    '  Video|Ready,file,x%,y%,w%,h%,drift,zorder
    '  Video|Play
    '  Video|Stop
    '  Video|Loop,file
    '  Video|Hide

    'SlideShowCue=SlideShowDevice|Cmd[,args]
    '  SlideShow|Ready,file1,NumPics,SlideshowType,MillisecondInterval,x%,y%,w%,h%,drift,zorder
    '  SlideShow|Loop,file1,NumPics,SlideshowType,MillisecondInterval
    '  SlideShow|Play,file1,NumPics,SlideshowType,MillisecondInterval
    '  SlideShow|Stop
    '  SlideShow|Show
    '  SlideShow|Hide

    'StillCue=StillDevice|Cmd[,args]
    '  Still|Ready,file1,x%,y%,w%,h%,drift,zorder
    '  Still|Show
    '  Still|Hide

    'Gradient=Card/Row/Col/Color,CardName/RowNum/ColNum,Color1-Hex,Color2-Hex

    'WMPCue=WMPDevice|Cmd[,args]
    '   WMP|Load,file

    Public Const XMLHEADER As String = "ShowCue"
    Public Const XMLSUFFIX As String = ".ShowCue.xml"

    ''' <summary>
    ''' Order fixes the XML element sequence as Slot, DeviceName, EntityName, then Action, whatever
    ''' the declaration order. Subclass elements such as File and Volume come after these.
    ''' </summary>
    <XmlElement("Action", Order:=4)> Public Property Action As eCueAction
    <XmlElement("DeviceName", Order:=2)> Public Property DeviceName As String
    <XmlElement("Slot", Order:=1)> Public Property Slot As Integer
    <XmlElement("EntityName", Order:=3)> Public Property EntityName As String

    ''' <summary>
    ''' The values are distinct powers of two from 1 to 8192, with None as 0. The subclass
    ''' constructors match names to these without regard to case and fall back to None when a name
    ''' does not match.
    ''' </summary>
    Public Enum eCueAction
        None = 0
        Hide = 1
        Show = 2
        Play = 4
        [Stop] = 8
        [Loop] = 16
        Ready = 32
        Parser = 64
        Test = 128
        Gradient = 256
        Load = 512
        Pause = 1024
        Rewind = 2048
        [Resume] = 4096
        Restart = 8192
    End Enum

    Public MustOverride ReadOnly Property CommandString As String
    Public MustOverride ReadOnly Property DisplayString As String

    Public Function GetTypedObject(Of T As ShowCue)() As T
        ' Returns Nothing when this cue is not a T, for example when an AudioCue is asked for a
        ' CameraCue.
        Return TryCast(Me, T)
    End Function

    <XmlIgnore()>
    Public ReadOnly Property AudioCue As AudioCue
        Get
            ' Each read builds a new object, and only the command text passes across, so this
            ' cue's Slot and EntityName are not carried over. For example, an AudioCue with
            ' command "Play|a.wav,80" yields a new AudioCue with the same file and volume.
            If String.IsNullOrEmpty(CommandString) Then
                Return New AudioCue With {.Action = eCueAction.None}
            Else
                Return New AudioCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property CameraCue As CameraCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New CameraCue With {.Action = eCueAction.None}
            Else
                Return New CameraCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property ChordCue As ChordCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New ChordCue With {.Action = eCueAction.None}
            Else
                Return New ChordCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property DMXCue As DMXCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New DMXCue With {.Action = eCueAction.None}
            Else
                ' The DMX cue constructors take a second argument, which is passed here as an
                ' empty string.
                Return New DMXCue(CommandString, "")
            End If
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property DMXSDCue As DMXSDCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New DMXSDCue With {.Action = eCueAction.None}
            Else
                Return New DMXSDCue(CommandString, "")
            End If
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property HeliosCue As HeliosCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New HeliosCue With {.Action = eCueAction.None}
            Else
                Return New HeliosCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property StillCue As StillCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New StillCue With {.Action = eCueAction.None}
            Else
                Return New StillCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property USBRelay4Cue As USBRelay4Cue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New USBRelay4Cue With {.Action = eCueAction.None}
            Else
                Return New USBRelay4Cue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property USBRelay8Cue As USBRelay8Cue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New USBRelay8Cue With {.Action = eCueAction.None}
            Else
                Return New USBRelay8Cue(CommandString)
            End If
        End Get
    End Property
    <XmlIgnore()>
    Public ReadOnly Property WMPCue As WMPCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New WMPCue With {.Action = eCueAction.None}
            Else
                Return New WMPCue(CommandString)
            End If
        End Get
    End Property

    ''' <summary>
    ''' DeviceName is not set here; each subclass constructor shown assigns its own.
    ''' </summary>
    Public Sub New()
        Action = eCueAction.None
        Slot = 0
        EntityName = ""
    End Sub

    <XmlIgnore()>
    Public Overridable Property DMXString As String
        Get
            ' The base cue has no DMX data: reads give an empty string, and a value that is set is
            ' discarded unless a subclass overrides the property.
            Return String.Empty
        End Get
        Set(value As String)
        End Set
    End Property

    <XmlIgnore()>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs As lorvitroMessages = StatusMessages(Me.GetType.Name)
            ' "Audio Cue"=Chants - wav - fade out
            '   DeviceName=Audio
            '   Slot=15
            '   Action=Play

            msgs.StoreSep2($"{Me.GetType.Name} {EntityName}")
            ' An empty EntityName is left out, while Action, DeviceName and Slot are always
            ' listed.
            If Not String.IsNullOrEmpty(EntityName) Then msgs.StoreTitled("EntityName", EntityName)
            msgs.StoreTitled("Action", Action.ToString)
            msgs.StoreTitled("DeviceName", DeviceName)
            msgs.StoreTitled("Slot", Slot.ToString)
            Return msgs
        End Get
    End Property


    ''' <summary>
    ''' Splits on commas and drops only trailing fields that are exactly "0". For example,
    ''' "10,255,0,0" becomes "10,255", "0,5,0" becomes "0,5", and "0,0" becomes an empty string.
    ''' Fields such as " 0" or "00" are kept, and so are zeros between other values.
    ''' </summary>
    Friend Function TrimDMXString(dmxString As String) As String
        If String.IsNullOrWhiteSpace(dmxString) Then Return String.Empty

        Dim parts() As String = dmxString.Split(","c)
        Dim newParts As New List(Of String)(parts)

        ' Remove trailing "0" values
        While newParts.Count > 0 AndAlso newParts.Last() = "0"
            newParts.RemoveAt(newParts.Count - 1)
        End While

        ' Reconstruct the DMX string without trailing zeroes
        Return String.Join(",", newParts)
    End Function

    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        ' Shallow: the device named by DeviceName must exist in the repository and pass its own
        ' shallow check. Deep: the device must pass deep validation. On failure lorvitroMessages
        ' is replaced by msgs.
        Dim msgs As lorvitroMessages = ValidationMessages(Me.GetType.Name)

        Dim valid As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                ' A missing repository is reported with the same message as a missing device.
                If ShowRepository.Current Is Nothing OrElse Not ShowRepository.Current.ExistsDeviceEntry(DeviceName) Then
                    msgs.Store($"Device '{DeviceName}' failed shallow validation, does not exist.", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                Else
                    Dim dvc As Device = ShowRepository.Current.GetDevice(DeviceName, False)
                    If Not dvc.Validate(eValidateType.Shallow) Then
                        msgs.Store($"Device '{DeviceName}' failed shallow validation", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                        ' The device's own messages follow the summary line, so the report names
                        ' the device and then gives its reasons.
                        msgs.Store(dvc.lorvitroMessages)
                    Else
                        valid = True
                    End If
                End If

            Case eValidateType.Deep
                Dim dvc As Device = ShowRepository.Current.GetDevice(DeviceName, False)
                If dvc.Validate(eValidateType.Deep) Then
                    valid = True
                Else
                    msgs.Store($"Device '{DeviceName}' failed deep validation", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                    msgs.Store(dvc.lorvitroMessages)
                End If

        End Select
        ' On success lorvitroMessages is left as it was. On failure it holds only this call's
        ' messages, which subclass Validate methods copy before they replace it with their own.
        If Not valid Then
            lorvitroMessages.Clear()
            lorvitroMessages.Store(msgs)
        End If
        Return valid
    End Function


End Class
