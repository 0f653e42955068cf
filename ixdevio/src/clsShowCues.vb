' Defines show cues that are stored as XML and also passed around as compact command strings such
' as "Action|field,field". clsLayout carries a position, size, drift and z-order as six comma
' fields. clsDeviceCue is the abstract base that holds the action, slot, title and device name.
' Each subclass constructor parses a command string, and its CommandString property rebuilds one
' in the same shape. Status reports are built as lorvitroStack chains in which each subclass
' pushes its own fields and then the base's, and OnValidate pushes any errors or warnings onto a
' caller's stack.
Imports System.Drawing
Imports System.Xml.Serialization

''' <summary>
''' The XmlRoot name and the XmlElement Order values fix element names and their order in the
''' serialized XML, so they must stay stable for existing layout files to load.
''' </summary>
<XmlRoot("Layout")>
Public Class clsLayout
    Inherits lorvitroBase
    Public Const XMLHEADER = "Layout"
    Public Const XMLSUFFIX = ".Layout.xml"

    <XmlElement("Point", Order:=1)>
    Public Property Point As Point

    <XmlElement("Size", Order:=2)>
    Public Property Size As Size

    <XmlElement("Drift", Order:=3)>
    Public Property Drift As Integer

    <XmlElement("ZOrder", Order:=4)>
    Public Property ZOrder As Integer

    ''' <summary>
    ''' A new layout defaults to 100x100 at the origin, so an unconfigured layout passes the size
    ''' check in OnValidate.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Point = New Point(0, 0)
        Me.Size = New Size(100, 100)
        Me.Drift = 0
        Me.ZOrder = 0
    End Sub

    Public Sub New(point As Point, size As Size, drift As Integer, zOrder As Integer)
        Me.New()
        Me.Point = point
        Me.Size = size
        Me.Drift = drift
        Me.ZOrder = zOrder
    End Sub
    ''' <summary>
    ''' Layout Constructor
    ''' </summary>
    ''' <param name="parts">Command string split into array of strings ( Point.X,Point.Y,Size.Width,Size.Height,Drift,ZOrder )</param>
    ''' <param name="startIndex">first element of layout (Point.X)</param>
    Public Sub New(parts As String(), startIndex As Integer)
        ' Defaults are applied first, so any field the parser skips keeps a usable value.
        Me.New()
        ' Six fields are needed from startIndex onward, or the defaults stand. For example, seven
        ' parts read from index 1 pass because 7 >= 1 + 6. CInt raises an exception for text that
        ' is not numeric, and nothing here catches it.
        If parts IsNot Nothing AndAlso parts.Length >= startIndex + 6 Then
            Me.Point = New Point(CInt(parts(startIndex)), CInt(parts(startIndex + 1)))
            Me.Size = New Size(CInt(parts(startIndex + 2)), CInt(parts(startIndex + 3)))
            Me.Drift = CInt(parts(startIndex + 4))
            Me.ZOrder = CInt(parts(startIndex + 5))
        End If
    End Sub

    ''' <summary>
    ''' Fields are written in the order the parts constructor reads them, so splitting this output
    ''' on commas and passing index 0 rebuilds the same layout. Point(10,20), Size(640,480), drift 0
    ''' and z-order 1 give "10,20,640,480,0,1".
    ''' </summary>
    Public Function CommandString() As String
        Return Point.X.ToString() & "," &
               Point.Y.ToString() & "," &
               Size.Width.ToString() & "," &
               Size.Height.ToString() & "," &
               Drift.ToString() & "," &
               ZOrder.ToString()
    End Function

    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rStack As New lorvitroStack()
            ' The major separator heads this block, so the layout's values stay grouped when this
            ' stack is nested inside a cue's status.
            rStack.PushSep(Me.XMLHEADER, lorvitroStack.eSepType.maj)
            rStack.PushStatus("point", Me.Point.ToString)
            rStack.PushStatus("size", Me.Size.ToString)
            rStack.PushStatus("drift", Me.Drift.ToString)
            rStack.PushStatus("zorder", Me.ZOrder.ToString)
            Return rStack
        End Get
    End Property

    Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
        ' Messages are collected locally first, so the Layout header is added to the caller's
        ' stack only when at least one problem was found.
        Dim lstack As New lorvitroStack()
        If Me.Size.Width <= 0 OrElse Me.Size.Height <= 0 Then
            lstack.Push($"Invalid layout size ({Me.Size.Width}x{Me.Size.Height}). Width and Height must be greater than 0.")
        End If
        If Me.Point.X < 0 OrElse Me.Point.Y < 0 Then
            ' A negative position is pushed as a warning only, while a bad size or a negative
            ' z-order is pushed without an explicit severity.
            lstack.Push($"Layout position ({Me.Point.X}, {Me.Point.Y}) has negative coordinates.", lorvitroMessage.eSeverity.msWarn)
        End If
        If Me.ZOrder < 0 Then
            lstack.Push($"ZOrder ({Me.ZOrder}) cannot be negative.")
        End If
        If lstack.AddCount > 0 Then
            validatestack.PushSep(Me.XMLHEADER, lorvitroStack.eSepType.maj)
            validatestack.Push(lstack)
        End If
    End Sub
End Class

<XmlRoot("AudioCue")>
Public Class clsAudioCue
    Inherits clsDeviceCue
    Public Const XMLHEADER = "AudioCue"

    <XmlElement("File", Order:=1)>
    Public Property File As String

    <XmlElement("Volume", Order:=2)>
    Public Property Volume As Integer

    Public Sub New()
        MyBase.New()
        Me.File = ""
        Me.Volume = 100 'percent
        Me.DeviceName = "Audio"
    End Sub

    ''' <summary>
    ''' Parsing rules: an empty string gives None. Text without "|" is taken as an action name,
    ''' matched case-insensitively. Otherwise the first segment is the action and the second is
    ''' "file,volume". "Play|intro.mp3,80" gives Play, File "intro.mp3" and Volume 80.
    ''' </summary>
    Public Sub New(istr As String)
        Me.New()
        If String.IsNullOrEmpty(istr) Then
            Me.Action = eCueAction.None
            Exit Sub
        End If
        If Not istr.Contains("|"c) Then
            If [Enum].TryParse(istr, True, Me.Action) = False Then
                Me.Action = eCueAction.None
                Exit Sub
            End If
        Else
            Dim lstrs = Split(istr, "|")
            ' An unrecognised action becomes None, but the file and volume are still read from the
            ' second segment.
            If [Enum].TryParse(lstrs(0), True, Me.Action) = False Then
                Me.Action = eCueAction.None
            End If
            ' With no comma in the second segment, File and Volume keep their defaults of "" and
            ' 100.
            If lstrs.Length > 1 AndAlso lstrs(1).Contains(",") Then
                Dim limages = Split(lstrs(1), ",")
                If limages.Length >= 2 Then
                    Me.File = limages(0)
                    Me.Volume = CInt(limages(1))
                End If
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rstack As New lorvitroStack()
            rstack.PushSep(Me.XMLHEADER, lorvitroStack.eSepType.maj)
            rstack.PushStatus("file", Me.File)
            rstack.PushStatus("volume", Me.Volume.ToString)
            rstack.Push(MyBase.ChildStatus)
            Return rstack
        End Get
    End Property

    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim rStr As String = String.Empty
            ' Only Play and Loop carry the file and volume, which matches the two-segment form the
            ' constructor expects. Every other action is sent as its bare name.
            If Me.Action = eCueAction.Loop OrElse Me.Action = eCueAction.Play Then
                rStr = Me.Action.ToString() & "|" & Me.File & "," & Me.Volume.ToString()
            Else
                rStr = Me.Action.ToString()
            End If
            Return rStr
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rstr As String = String.Empty
            Select Case Me.Action
                Case eCueAction.Play, eCueAction.Loop
                    ' Play and Loop cues show the file's name without its folder or extension, so
                    ' "C:\music\intro.mp3" appears as "intro".
                    rstr = System.IO.Path.GetFileNameWithoutExtension(Me.File)
                Case Else
                    rstr = Me.Action.ToString()
            End Select
            Return rstr
        End Get
    End Property

    Shared ReadOnly Property Extensions As String()
        Get
            Return {".mp3", ".wav", ".wma"}
        End Get
    End Property

    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        ' A file is checked only when one is set and a current support set exists. It must match
        ' an AudioFiles key exactly, and a miss is pushed as a warning, not an error.
        If Not String.IsNullOrEmpty(Me.File) Then
            If clsShowSupport.Current IsNot Nothing Then
                If Not clsShowSupport.Current.AudioFiles.ContainsKey(Me.File) Then
                    stack.Push($"{XMLHEADER} File Not found in support files: " & Me.File, lorvitroMessage.eSeverity.msWarn)
                End If
            End If
        End If
    End Sub
End Class

''' <summary>
''' The XmlInclude list lets XmlSerializer write and read the listed subclasses wherever the
''' abstract base type is declared. A new cue subclass must be added here to serialize that way.
''' </summary>
<XmlInclude(GetType(clsCameraCue)), XmlInclude(GetType(clsChordCue)), XmlInclude(GetType(clsDMXCue)), XmlInclude(GetType(clsDMXSDCue)), XmlInclude(GetType(clsHeliosCue)), XmlInclude(GetType(clsAudioCue)), XmlInclude(GetType(clsSlotCue)), XmlInclude(GetType(clsStillCue)), XmlInclude(GetType(clsSlideCue)), XmlInclude(GetType(clsUSBRelay4Cue)), XmlInclude(GetType(clsUSBRelay8Cue)), XmlInclude(GetType(clsWMPCue))>
Public MustInherit Class clsDeviceCue
    Inherits lorvitroBase
    Public Const XMLHEADER = "DeviceCue"
    Public Const XMLSUFFIX = ".DeviceCue.xml"

    ''' <summary>
    ''' Each member is a distinct power of two, and a cue's action is parsed from its name in
    ''' command strings.
    ''' </summary>
    Public Enum eCueAction As Integer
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

    ''' <summary>
    ''' The Order values put Slot, DeviceName, Title and Action in that order in the XML, which
    ''' differs from the order they are declared here.
    ''' </summary>
    <XmlElement("Action", Order:=4)>
    Public Property Action As eCueAction

    <XmlElement("DeviceName", Order:=2)>
    Public Property DeviceName As String

    <XmlElement("Slot", Order:=1)>
    Public Property Slot As Integer

    <XmlElement("Title", Order:=3)>
    Public Property Title As String

    ''' <summary>
    ''' DeviceName is not set here, and each subclass constructor shown assigns its own device name.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.Action = eCueAction.None
        Me.Slot = 0
        Me.Title = ""
    End Sub
    <XmlIgnore>
    Public Overridable Property DMXString As String
        Get
            Return String.Empty
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' This accessor and the ones below it build a new, separate cue of the named type each time
    ''' they are read, by passing this cue's CommandString to that type's parser. Edits to the
    ''' returned object do not flow back. An empty command string yields a default cue with action
    ''' None.
    ''' </summary>
    <XmlIgnore>
    Public ReadOnly Property AudioCue As clsAudioCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsAudioCue() With {.Action = eCueAction.None}
            Else
                Return New clsAudioCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property CameraCue As clsCameraCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsCameraCue() With {.Action = eCueAction.None}
            Else
                Return New clsCameraCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property ChordCue As clsChordCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsChordCue() With {.Action = eCueAction.None}
            Else
                Return New clsChordCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property DMXCue As clsDMXCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsDMXCue() With {.Action = eCueAction.None}
            Else
                Return New clsDMXCue(CommandString, "")
            End If
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property DMXSDCue As clsDMXSDCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsDMXSDCue() With {.Action = eCueAction.None}
            Else
                Return New clsDMXSDCue(CommandString, "")
            End If
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property HeliosCue As clsHeliosCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsHeliosCue() With {.Action = eCueAction.None}
            Else
                Return New clsHeliosCue(CommandString)
            End If
        End Get
    End Property
    <XmlIgnore>
    Public ReadOnly Property StillCue As clsStillCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsStillCue() With {.Action = eCueAction.None}
            Else
                Return New clsStillCue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property USBRelay4Cue As clsUSBRelay4Cue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsUSBRelay4Cue() With {.Action = eCueAction.None}
            Else
                Return New clsUSBRelay4Cue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property USBRelay8Cue As clsUSBRelay8Cue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsUSBRelay8Cue() With {.Action = eCueAction.None}
            Else
                Return New clsUSBRelay8Cue(CommandString)
            End If
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property WMPCue As clsWMPCue
        Get
            If String.IsNullOrEmpty(CommandString) Then
                Return New clsWMPCue() With {.Action = eCueAction.None}
            Else
                Return New clsWMPCue(CommandString)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each subclass decides its own command string format, and its string-taking constructor must
    ''' read back what this property writes.
    ''' </summary>
    Public MustOverride ReadOnly Property CommandString As String
    Public MustOverride ReadOnly Property DisplayString As String

    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rstack As New lorvitroStack
            ' This info line is pushed before the base fields, so subclass statuses that push
            ' their own fields first and then call this end with a "-DeviceCue-" block.
            rstack.Push("-DeviceCue-", lorvitroMessage.eSeverity.msInfo)
            rstack.PushStatus("title", Me.Title)
            rstack.PushStatus("devicename", Me.DeviceName)
            rstack.PushStatus("slot", Me.Slot.ToString)
            rstack.PushStatus("action", Me.Action.ToString)
            ' The xmlfile line appears only when XMLFile is not empty.
            If Me.XMLFile <> "" Then
                rstack.PushStatus("xmlfile", Me.XMLFile)
            End If
            Return rstack
        End Get
    End Property

End Class

<XmlRoot("CameraCue")>
Public Class clsCameraCue
    Inherits clsDeviceCue
    Implements clsShowCues.ILayOut

    Public Const XMLHEADER = "CameraCue"

    <XmlElement("CameraName", Order:=1)>
    Public Property CameraName As String

    <XmlElement("Layout", Order:=2)>
    Public Property Layout As clsLayout Implements clsShowCues.ILayOut.Layout

    ''' <summary>
    ''' CameraName starts as "undefined", which is the value OnValidate flags for Show and Ready
    ''' cues.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.CameraName = "undefined"
        Me.Layout = New clsLayout()
        Me.DeviceName = "Camera"
    End Sub
    ''' <summary>
    ''' Camera Cue constructor
    ''' </summary>
    ''' <param name="istr">Command string</param>
    ''' <remarks>Format of the command string
    ''' Action|CameraName,Layout.commandstring</remarks>
    Public Sub New(istr As String)
        ' The second segment must hold at least seven comma fields: the camera name and then six
        ' layout fields read from index 1. "Show|Cam1,0,0,1920,1080,0,2" gives camera "Cam1" at
        ' (0,0), 1920x1080, drift 0 and z-order 2. With fewer fields, the name and the default
        ' layout are kept.
        Me.New()
        If String.IsNullOrEmpty(istr) Then
            Me.Action = eCueAction.None
            Exit Sub
        End If
        If Not istr.Contains("|"c) Then
            If [Enum].TryParse(istr, True, Me.Action) = False Then
                Me.Action = eCueAction.None
                Exit Sub
            End If
        Else
            Dim lstrs = Split(istr, "|")
            If [Enum].TryParse(lstrs(0), True, Me.Action) = False Then
                Me.Action = eCueAction.None
            End If
            If lstrs.Length > 1 AndAlso lstrs(1).Contains(",") Then
                Dim limages = Split(lstrs(1), ",")
                If limages.Length >= 7 Then
                    Me.CameraName = limages(0)
                    Me.Layout = New clsLayout(limages, 1)
                End If
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rstack As New lorvitroStack()
            rstack.PushSep(Me.XMLHEADER, lorvitroStack.eSepType.maj)
            rstack.PushStatus("cameraname", Me.CameraName)
            ' This reads Layout without a null check, unlike OnValidate, so Layout must be set
            ' before the status is requested.
            rstack.Push(Me.Layout.Status)
            rstack.Push(MyBase.ChildStatus)
            Return rstack
        End Get
    End Property

    ''' <summary>
    ''' None and any action not listed here give an empty string, and the CameraCue accessor turns
    ''' an empty string into a cue with action None. Hide and Stop carry only the action. Show and
    ''' Ready append the camera name and layout in the form the constructor parses.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim rstr As String = String.Empty
            Select Case Me.Action
                Case eCueAction.None
                    rstr = String.Empty
                Case eCueAction.Hide, eCueAction.Stop
                    rstr = Me.Action.ToString
                Case eCueAction.Show, eCueAction.Ready
                    Return Me.Action.ToString() & "|" & Me.CameraName & "," & Me.Layout.CommandString()
            End Select
            Return rstr
        End Get
    End Property

    Public ReadOnly Property DisplayScene As String
        Get
            ' Long names are shortened to their first three characters plus the last one, so
            ' "Camera2" becomes "Cam2". Names shorter than four characters are shown whole.
            If Me.CameraName.Length >= 4 Then
                Return Me.CameraName.Substring(0, 3) & Me.CameraName.Substring(Me.CameraName.Length - 1, 1)
            Else
                Return Me.CameraName
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rstr As String = String.Empty
            Dim camScene = Me.DisplayScene
            ' Ready and Show are labelled with the shortened scene name. Hide and Stop use a fixed
            ' "Cam" label, with "P-" marking Stop.
            Select Case Me.Action
                Case eCueAction.Ready
                    rstr = "R-" & camScene
                Case eCueAction.Show
                    rstr = "S-" & camScene
                Case eCueAction.Hide
                    rstr = "H-" & "Cam"
                Case eCueAction.Stop
                    rstr = "P-" & "Cam"
                Case Else
                    rstr = String.Empty
            End Select
            Return rstr
        End Get
    End Property

    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        If Me.Action = eCueAction.Show OrElse Me.Action = eCueAction.Ready Then
            ' The camera-name check applies only to the actions that put a camera name into the
            ' command string.
            If Me.CameraName = "undefined" Then stack.Push($"{XMLHEADER} CameraName Is undefined")
        End If
        ' When the layout is invalid, a summary line is pushed and then the layout's own message
        ' stack.
        If Me.Layout IsNot Nothing Then
            If Me.Layout.IsValid = False Then
                stack.Push($"{XMLHEADER} Layout is invalid")
                stack.Push(Me.Layout.Stack)
            End If
        End If
    End Sub
End Class

<XmlRoot("ChordCue")>
Public Class clsChordCue
    Inherits clsDeviceCue
    Public Const XMLHEADER = "ChordCue"

    <XmlElement("Chord", Order:=1)>
    Public Property Chord As String

    <XmlElement("Notes", Order:=2)>
    Public Property Notes As String

    Public Sub New()
        MyBase.New()
        Me.Chord = ""
        Me.Notes = ""
        Me.DeviceName = "Chord"
    End Sub

    ''' <summary>
    ''' Parsing follows the same rules as the audio cue: an empty string gives None, a bare action
    ''' name is accepted, and otherwise the second segment "chord,notes" needs at least two comma
    ''' fields. "Show|Cmaj,C E G" gives Chord "Cmaj" and Notes "C E G".
    ''' </summary>
    Public Sub New(istr As String)
        Me.New()
        If String.IsNullOrEmpty(istr) Then
            Me.Action = eCueAction.None
            Exit Sub
        End If
        If Not istr.Contains("|"c) Then
            If [Enum].TryParse(istr, True, Me.Action) = False Then
                Me.Action = eCueAction.None
                Exit Sub
            End If
        Else
            Dim lstrs = Split(istr, "|")
            If [Enum].TryParse(lstrs(0), True, Me.Action) = False Then
                Me.Action = eCueAction.None
            End If
            If lstrs.Length > 1 AndAlso lstrs(1).Contains(",") Then
                Dim limages = Split(lstrs(1), ",")
                If limages.Length >= 2 Then
                    Me.Chord = limages(0)
                    Me.Notes = limages(1)
                End If
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rStack As New lorvitroStack()
            rStack.PushSep(Me.XMLHEADER, lorvitroStack.eSepType.maj)
            rStack.PushStatus("chord", Me.Chord)
            rStack.PushStatus("notes", Me.Notes)
            rStack.Push(MyBase.ChildStatus)
            Return rStack
        End Get
    End Property

    Public Overrides ReadOnly Property CommandString As String
        Get
            ' Chord and notes are written whatever the action, so a default cue gives "None|,".
            ' Reading that back splits "," into two empty fields and restores empty Chord and
            ' Notes.
            Return Me.Action.ToString() & "|" & Me.Chord & "," & Me.Notes
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rstr As String = String.Empty
            ' Only Show cues produce display text in the form "chord:notes". Every other action
            ' shows an empty string.
            Select Case Me.Action
                Case eCueAction.Show
                    rstr = Me.Chord & ":" & Me.Notes
                Case Else
            End Select
            Return rstr
        End Get
    End Property

    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        ' The warning is raised only when both fields are empty; a cue with just one of them set
        ' passes.
        If String.IsNullOrEmpty(Me.Chord) AndAlso String.IsNullOrEmpty(Me.Notes) Then
            stack.Push($"{XMLHEADER} Chord and Notes are empty", lorvitroMessage.eSeverity.msWarn)
        End If
    End Sub
End Class
