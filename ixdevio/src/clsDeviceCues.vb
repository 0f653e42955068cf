' Defines two cue types that are each built from a command string of the form "Action" or
' "Action|File" and turned back into one. Each also yields a short display text and a status
' stack, and is checked by IsValid, which clears the cue's message stack and then pushes any
' warnings. The DMX setting cue also supplies a device's channel bytes. It looks up a saved
' setting named from the device name, the file and ".DeviceSetting.xml", and falls back to a
' zeroed array when no such setting exists. The scene cue has a fixed device name and only
' requires that a file is named.
Imports System.Xml.Serialization
Imports ixdevio.lorvitroCue
Imports ixdevio.lorvitroStack

Public Class clsDMXSettingCue
    Inherits clsDeviceCue

    Public Enum eDMXSettingAction

        None = 0000
        [Stop] = 0001
        Display = 0002

    End Enum

    <XmlElement("Action", Order:=1)>
    Public Property Action As eDMXSettingAction
    <XmlElement("File", Order:=2)>
    Public Property File As String

    Public Const XMLHEADER As String = "DMXSettingCue"

    Public Sub New()
        Action = eDMXSettingAction.None
        File = ""
    End Sub

    ''' <summary>
    ''' Parsing ignores case, so "display|Warm" gives Display with File "Warm". An unknown action
    ''' becomes None, but in the piped form File is still taken. Text after a second "|" is dropped,
    ''' and empty input keeps the defaults from New().
    ''' </summary>
    Public Sub New(istr As String)
        Me.New

        If String.IsNullOrEmpty(istr) Then
            Action = eDMXSettingAction.None
            Exit Sub
        End If

        If Not istr.Contains("|"c) Then
            If Not [Enum].TryParse(istr, True, Action) Then
                Action = eDMXSettingAction.None
                Exit Sub
            End If
        Else
            Dim args = Split(istr, "|")
            If Not [Enum].TryParse(args(0), True, Action) Then
                Action = eDMXSettingAction.None
            End If

            If args.Length > 1 Then
                File = args(1)
            End If
        End If

    End Sub

    Public Overrides ReadOnly Property ActionBase As [Enum]
        Get
            Return Action
        End Get
    End Property

    ''' <summary>
    ''' This is the inverse of New(istr): Stop gives "Stop", Display gives "Display|File", and None
    ''' gives an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim tstr As String = String.Empty

            Select Case Action
                Case eDMXSettingAction.Stop
                    tstr = "Stop"
                Case eDMXSettingAction.Display
                    tstr = Action.ToString & "|" & File
            End Select

            Return tstr
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim tstr As String = String.Empty

            Select Case Action
                Case eDMXSettingAction.Stop
                    tstr = "Stop "
                Case eDMXSettingAction.Display
                    ' A File of "Stage.Warm.Blue" is split on dots and only the second part,
                    ' "Warm", is shown. A name without a dot is shown whole.
                    If File.Contains(".") Then
                        tstr = Split(File, ".")(1)
                    Else
                        tstr = File
                    End If
            End Select

            Return tstr
        End Get
    End Property

    Public Overrides ReadOnly Property Status As lorvitroStack
        Get
            Dim tstack As New lorvitroStack
            tstack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            tstack.PushStatus("action", Action.ToString, 21)
            tstack.PushStatus("file", File, 21)
            Return tstack
        End Get
    End Property

    Public Overrides Function GetDmxBytes(dc As clsDeviceControl,
                                      device As clsDeviceControl.clsDevices.clsDevice) As Byte()
        ' For device "Dev1" and File "Warm", this looks up "Dev1.Warm.DeviceSetting.xml" without
        ' changing its case.
        Dim setfile = device.DeviceName & "." & File & ".DeviceSetting.xml"
        Dim ar() As Byte

        If dc.DeviceSettings.DeviceSettingExists(setfile) Then
            ar = dc.DeviceSettings(setfile).Settings.ByteArray
        Else
            ' When the setting is missing, the result has one zero byte per channel, so a
            ' 12-channel device gets 12 zero bytes.
            ReDim ar(device.Channels.ChannelCount - 1)
        End If

        Return ar
    End Function

    Public Overrides Function IsValid(devicecontrol As clsDeviceControl) As Boolean
        ' Clearing first means the stack holds only this check's outcome. Each failed check pushes
        ' one warning and returns False.
        FlushStack()

        If String.IsNullOrEmpty(File) Then
            Push("SettingFile is empty", lorvitroMessage.eSeverity.msWarn)
            Return False
        End If

        ' The name is built from the cue's own DeviceName and upper-cased before the lookup.
        Dim settingfile = (DeviceName & "." & File & ".DeviceSetting.xml").ToUpper
        If Not devicecontrol.DeviceSettings.DeviceSettingExists(settingfile) Then
            Push("Setting file not found: " & File, lorvitroMessage.eSeverity.msWarn)
            Return False
        End If

        Return True
    End Function

End Class

Public Class clsSceneCue
    Inherits clsDeviceCue

    <Flags()>
    Public Enum eSceneAction

        None = 0000
        Show = 0002

    End Enum

    <XmlElement("Action", Order:=1)>
    Public Property Action As eSceneAction
    <XmlElement("File", Order:=2)>
    Public Property File As String

    Public Const XMLHEADER As String = "SceneCue"

    Public Sub New()
        Action = eSceneAction.None
        File = ""
        ' Scene cues carry the fixed device name "Scene" instead of a real device name.
        DeviceName = "Scene"
    End Sub

    Public Sub New(istr As String)
        Me.New

        If String.IsNullOrEmpty(istr) Then
            Action = eSceneAction.None
            Exit Sub
        End If

        If Not istr.Contains("|"c) Then
            If Not [Enum].TryParse(istr, True, Action) Then
                Action = eSceneAction.None
                Exit Sub
            End If
        Else
            Dim args = Split(istr, "|")
            If Not [Enum].TryParse(args(0), True, Action) Then
                Action = eSceneAction.None
            End If

            If args.Length > 1 Then
                File = args(1)
            End If
        End If

    End Sub

    Public Overrides ReadOnly Property ActionBase As [Enum]
        Get
            Return Action
        End Get
    End Property

    ''' <summary>
    ''' Unlike the DMX cue, any action other than Show gives its enum name, so None gives "None",
    ''' which New(istr) parses back to None.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim tstr As String = String.Empty

            Select Case Action

                Case eSceneAction.Show
                    tstr = Action.ToString & "|" & File

                Case Else
                    tstr = Action.ToString

            End Select

            Return tstr
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim tstr As String = String.Empty

            Select Case Action

                ' Only Show has display text, which is the file name unchanged. Any other action
                ' shows an empty string.
                Case eSceneAction.Show
                    tstr = File

            End Select

            Return tstr
        End Get
    End Property

    Public Overrides ReadOnly Property Status As lorvitroStack
        Get
            Dim tstack As New lorvitroStack
            tstack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            tstack.PushStatus("action", Action.ToString, 21)
            tstack.PushStatus("file", File, 21)
            ' The scene status also reports the device name and slot, which the DMX cue's status
            ' leaves out.
            tstack.PushStatus("devicename", DeviceName, 21)
            tstack.PushStatus("slot", Slot.ToString, 21)
            Return tstack
        End Get
    End Property

    Public Overrides Function IsValid(devicecontrol As clsDeviceControl) As Boolean
        FlushStack()

        ' A scene cue is valid whenever a file is named. No setting lookup is made, so the
        ' devicecontrol argument is not used.
        If String.IsNullOrEmpty(File) Then
            Push("SceneName is empty", lorvitroMessage.eSeverity.msWarn)
            Return False
        End If

        Return True
    End Function

End Class
