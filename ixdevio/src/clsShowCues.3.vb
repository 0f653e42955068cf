' Defines two device cues, each derived from clsDeviceCue. Each cue can be built from a command
' string, written back to one, shown as a short label, reported as a status stack and checked
' during validation. The string form is an action name, optionally followed by '|' and
' comma-separated values; the parsing constructor reads it and CommandString rebuilds it, so both
' must keep the same value order. The media cue holds a file, a volume and a clsLayout, while the
' relay cue holds eight on/off switches. Both are XML-serialized, with the relay switches written
' through integer surrogate properties because the Boolean ones are marked XmlIgnore.
Imports System.Xml.Serialization

#Region "Devices"

<XmlRoot("WMPCue")>
Public Class clsWMPCue
    Inherits clsDeviceCue
    Implements clsShowCues.ILayOut

    <XmlElement("File", Order:=1)> Public Property File As String = ""
    <XmlElement("Volume", Order:=2)> Public Property Volume As Integer = 100
    ''' <summary>
    ''' Starts as a new clsLayout so CommandString and ChildStatus can dereference it straight away;
    ''' deserialization or the parsing constructor may replace it.
    ''' </summary>
    <XmlElement("Layout", Order:=3)> Public Property Layout As clsLayout = New clsLayout Implements clsShowCues.ILayOut.Layout

    Public Const XMLHEADER As String = "WMPCue"
    Public Sub New()
        MyBase.New()
        DeviceName = "WMP"
    End Sub
    Sub New(istr As String)
        ' MyClass.New runs this class's parameterless constructor first, so the defaults (empty
        ' file, volume 100, fresh layout, device name WMP) are in place before parsing overwrites
        ' any of them.
        MyClass.New
        If String.IsNullOrEmpty(istr) Then
            Action = eCueAction.None
        ElseIf Not istr.Contains("|"c) Then
            ' A string with no '|' is taken as a bare action name; an unknown name falls back to
            ' None, matching the null or empty case.
            If Not [Enum].TryParse(istr, True, Action) Then Action = eCueAction.None
        Else
            Dim temp() As String = Split(istr, "|")
            If Not [Enum].TryParse(temp(0), True, Action) Then
                Action = eCueAction.None
            End If
            If temp.Length > 1 AndAlso temp(1).Contains(","c) Then     ' We have data values
                Dim values() As String = Split(temp(1), ",")
                ' Data is applied only when there are at least eight values: file, volume, then
                ' the rest handed to clsLayout from index 2. For example,
                ' "Play|intro.mp4,80,a,b,c,d,e,f" sets Play, intro.mp4 and 80. A data part with no
                ' comma, or fewer values, keeps the defaults.
                If values.Length >= 8 Then
                    File = values(0)
                    Volume = CInt(values(1))
                    Layout = New clsLayout(values, 2)
                End If
            End If
        End If
    End Sub
    '=============================================
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim stmp As New lorvitroStack
            stmp.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            stmp.PushStatus("file", File, 21)
            stmp.PushStatus("volume", Volume.ToString, 21)
            stmp.Push(Layout.Status, lorvitroMessage.eSeverity.msInfo)
            stmp.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return stmp
        End Get
    End Property

    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim retval As String = String.Empty
            ' Only Load, Loop and Play carry file, volume and layout. Other actions are written as
            ' the action name alone, which the constructor parses back through its no-'|' branch.
            If Action = eCueAction.Load OrElse Action = eCueAction.Loop OrElse Action = eCueAction.Play Then
                retval = $"{Action.ToString}|{File},{Volume.ToString},{Layout.CommandString}"
            Else
                retval = Action.ToString
            End If
            Return retval
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim retval As String = String.Empty
            If Action = eCueAction.Load OrElse Action = eCueAction.Loop OrElse Action = eCueAction.Play Then
                ' The label drops the folder and extension, so "C:\clips\intro.mp4" shows as
                ' "intro".
                retval = System.IO.Path.GetFileNameWithoutExtension(File)
            Else
                retval = Action.ToString
            End If
            Return retval
        End Get
    End Property

    Public Shared ReadOnly Property Extensions As String()
        Get
            ' The array literal creates a new array on each call, so a caller changing the result
            ' does not affect later calls.
            Return {".wmv", ".mp4", ".avi"}
        End Get
    End Property
    '=============================================
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        ' The missing-file check runs only when a file is set and a current clsShowSupport exists.
        ' WMPFiles is looked up with the exact File string as the key, and a miss is only a
        ' warning.
        If Not String.IsNullOrEmpty(File) AndAlso clsShowSupport.Current IsNot Nothing AndAlso Not clsShowSupport.Current.WMPFiles.ContainsKey(File) Then
            stack.Push($"{XMLHEADER} File not found in support files: " & File, lorvitroMessage.eSeverity.msWarn)
        End If
        ' An invalid layout is reported as an error, followed by the layout's own stack of
        ' messages at info level.
        If Layout IsNot Nothing AndAlso Not Layout.IsValid Then
            stack.Push($"{XMLHEADER} Layout is invalid", lorvitroMessage.eSeverity.msError)
            stack.Push(Layout.Stack, lorvitroMessage.eSeverity.msInfo)
        End If
    End Sub
End Class


<XmlRoot("USBRelay8Cue")>
Public Class clsUSBRelay8Cue
    Inherits clsDeviceCue

    Public Const XMLHEADER As String = "USBRelay8Cue"
    Public Const DEVICE As String = "USBRelay8"

    ''' <summary>
    ''' Each surrogate writes its switch as 1 or 0. On read, any non-zero value switches it on, so 2
    ''' also reads as on.
    ''' </summary>
    <XmlElement("SW1", Order:=1)>
    Public Property SW1_Surrogate As Integer
        Get
            Return If(SW1, 1, 0)
        End Get
        Set(value As Integer)
            SW1 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW2", Order:=2)>
    Public Property SW2_Surrogate As Integer
        Get
            Return If(SW2, 1, 0)
        End Get
        Set(value As Integer)
            SW2 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW3", Order:=3)>
    Public Property SW3_Surrogate As Integer
        Get
            Return If(SW3, 1, 0)
        End Get
        Set(value As Integer)
            SW3 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW4", Order:=4)>
    Public Property SW4_Surrogate As Integer
        Get
            Return If(SW4, 1, 0)
        End Get
        Set(value As Integer)
            SW4 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW5", Order:=5)>
    Public Property SW5_Surrogate As Integer
        Get
            Return If(SW5, 1, 0)
        End Get
        Set(value As Integer)
            SW5 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW6", Order:=6)>
    Public Property SW6_Surrogate As Integer
        Get
            Return If(SW6, 1, 0)
        End Get
        Set(value As Integer)
            SW6 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW7", Order:=7)>
    Public Property SW7_Surrogate As Integer
        Get
            Return If(SW7, 1, 0)
        End Get
        Set(value As Integer)
            SW7 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW8", Order:=8)>
    Public Property SW8_Surrogate As Integer
        Get
            Return If(SW8, 1, 0)
        End Get
        Set(value As Integer)
            SW8 = (value <> 0)
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Sub New(istr As String)
        MyClass.New
        If String.IsNullOrEmpty(istr) Then
            Action = eCueAction.None
        ElseIf Not istr.Contains("|"c) Then
            If Not [Enum].TryParse(istr, True, Action) Then Action = eCueAction.None
        Else
            Dim temp() As String = Split(istr, "|")
            If Not [Enum].TryParse(temp(0), True, Action) Then
                Action = eCueAction.None
            End If
            If temp.Length > 1 AndAlso temp(1).Contains(","c) Then     ' We have data values
                Dim values() As String = Split(temp(1), ",")
                ' A switch is set only if its position is present, and it is on only for the exact
                ' text "1". "Show|1,0,1" turns on SW1 and SW3 and leaves SW4 to SW8 off. Because
                ' the data part must contain a comma, "Show|1" changes no switch.
                If values.Length >= 1 Then SW1 = (values(0) = "1")
                If values.Length >= 2 Then SW2 = (values(1) = "1")
                If values.Length >= 3 Then SW3 = (values(2) = "1")
                If values.Length >= 4 Then SW4 = (values(3) = "1")
                If values.Length >= 5 Then SW5 = (values(4) = "1")
                If values.Length >= 6 Then SW6 = (values(5) = "1")
                If values.Length >= 7 Then SW7 = (values(6) = "1")
                If values.Length >= 8 Then SW8 = (values(7) = "1")
            End If
        End If

    End Sub
    '=============================================
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim stmp As New lorvitroStack
            stmp.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            ' The status line shows the whole command string including the action name, and it is
            ' empty for any action other than Show.
            stmp.PushStatus("switches", CommandString, 21)
            stmp.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return stmp
        End Get
    End Property

    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim retval As String = String.Empty
            If Action = eCueAction.Show Then
                ' The switches are written SW1 first up to SW8, matching the constructor. Any
                ' other action gives an empty string, not the action name as in the WMP cue.
                retval = $"{Action.ToString}|{Convert.ToInt32(SW1).ToString},{Convert.ToInt32(SW2).ToString},{Convert.ToInt32(SW3).ToString},{Convert.ToInt32(SW4).ToString},{Convert.ToInt32(SW5).ToString},{Convert.ToInt32(SW6).ToString},{Convert.ToInt32(SW7).ToString},{Convert.ToInt32(SW8).ToString}"
            End If
            Return retval
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim retval As String = String.Empty
            If Action = eCueAction.Show Then
                ' Like CommandString but without the action name; SW1 and SW3 on gives
                ' "1,0,1,0,0,0,0,0".
                retval = $"{Convert.ToInt32(SW1).ToString},{Convert.ToInt32(SW2).ToString},{Convert.ToInt32(SW3).ToString},{Convert.ToInt32(SW4).ToString},{Convert.ToInt32(SW5).ToString},{Convert.ToInt32(SW6).ToString},{Convert.ToInt32(SW7).ToString},{Convert.ToInt32(SW8).ToString}"
            End If
            Return retval
        End Get
    End Property

    ''' <summary>
    ''' Packs the switches into one byte-sized value with SW1 as the lowest bit: SW1 and SW3 on
    ''' gives 1 + 4 = 5, and all eight on gives 255.
    ''' </summary>
    Public ReadOnly Property IntVal As Integer
        Get
            Dim retval As Integer = 0
            If SW1 Then retval += 1
            If SW2 Then retval += 2
            If SW3 Then retval += 4
            If SW4 Then retval += 8
            If SW5 Then retval += 16
            If SW6 Then retval += 32
            If SW7 Then retval += 64
            If SW8 Then retval += 128
            Return retval
        End Get
    End Property

    <XmlIgnore> Public Property SW1 As Boolean
    <XmlIgnore> Public Property SW2 As Boolean
    <XmlIgnore> Public Property SW3 As Boolean
    <XmlIgnore> Public Property SW4 As Boolean
    <XmlIgnore> Public Property SW5 As Boolean
    <XmlIgnore> Public Property SW6 As Boolean
    <XmlIgnore> Public Property SW7 As Boolean
    <XmlIgnore> Public Property SW8 As Boolean
    '=============================================
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        If Action = eCueAction.Show Then
            If IntVal < 0 OrElse IntVal > 255 Then stack.Push($"{XMLHEADER} Invalid switch settings", lorvitroMessage.eSeverity.msError)
        End If
    End Sub

    ''' <summary>
    ''' Maps a 1-based index to SW1 through SW8; any index outside 1 to 8, including 0, returns
    ''' False instead of throwing.
    ''' </summary>
    Public Function Switch(index As Integer) As Boolean
        Dim retval As Boolean
        Select Case index
            Case 1 : retval = SW1
            Case 2 : retval = SW2
            Case 3 : retval = SW3
            Case 4 : retval = SW4
            Case 5 : retval = SW5
            Case 6 : retval = SW6
            Case 7 : retval = SW7
            Case 8 : retval = SW8
            Case Else : retval = False
        End Select
        Return retval
    End Function
End Class


#End Region
