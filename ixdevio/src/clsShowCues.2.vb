' Defines the XML-serializable cues for DMX, DMX SD, Helios, slide, slot, still and four-relay USB
' devices, each deriving from clsDeviceCue. Every type except the slot cue can be built from a
' pipe-delimited string whose first field is the action, and its CommandString writes fields back
' in the order that constructor reads them. DisplayString gives a short label. ChildStatus builds
' a status stack with its own section first and the base class status nested after it. OnValidate
' pushes messages onto a supplied stack, and lookups in the support lists of
' clsShowSupport.Current run only when a show is loaded.
Imports System.IO
Imports System.Xml.Serialization

#Region "DMX Cue"
''' <summary>
''' A DMX cue names a cue file and a DMX string. The XmlElement Order values put CueFile before
''' DMXString, and clsDMXSDCue adds a third element at Order 3.
''' </summary>
<XmlRoot("DMXCue")>
Public Class clsDMXCue
    Inherits clsDeviceCue
#Region "XML Components"
    Public Const XMLHEADER = "DMXCue"
    ''' <summary>
    ''' The (eve) name of the cue file (if Show)
    ''' </summary>
    Private _CueFile As String
    <XmlElement("CueFile", Order:=1)> Property CueFile As String
        Get
            Return _CueFile
        End Get
        Set(value As String)
            _CueFile = value
        End Set
    End Property
    Private _DMXString As String
    <XmlElement("DMXString", Order:=2)>
    Public Overrides Property DMXString As String
        Get
            Return _DMXString
        End Get
        Set(value As String)
            _DMXString = value
        End Set
    End Property
    Public Sub New()
        MyBase.New
        CueFile = ""
    End Sub
    ''' <summary>
    ''' Tries three sources in turn and stops at the first that applies: a pipe command string, a
    ''' path to an existing XML file, or the name of a DMX cue already loaded in the current show.
    ''' If none applies, the cue keeps the defaults from the parameterless constructor.
    ''' </summary>
    Public Sub New(istr As String, cueDeviceName As String)
        Me.New()
        If String.IsNullOrEmpty(istr) Then
            Exit Sub
        End If
        ' Example: "Show|intro|ch1" gives Action Show, CueFile "intro" and DMXString "ch1".
        ' Missing trailing fields leave those properties untouched. DeviceName is taken from the
        ' argument only on this path.
        If istr.Contains("|"c) Then
            DeviceName = cueDeviceName
            Dim i = Split(istr, "|"c)
            ' Parsing ignores case, so "show" is accepted. Any text that fails to parse becomes
            ' eCueAction.None.
            If Not [Enum].TryParse(i(0), True, Action) Then
                Action = eCueAction.None
            End If
            If i.Length > 1 Then
                CueFile = i(1)
            End If
            If i.Length > 2 Then
                DMXString = i(2)
            End If
            Exit Sub
        End If
        If File.Exists(istr) Then
            ReadXML(istr)
            Exit Sub
        End If
        ' Copies six properties from the loaded cue into this new instance rather than keeping a
        ' reference to it. When no show is current or the name is not found, nothing is copied.
        If clsShowSupport.Current IsNot Nothing Then
            ' if current is set then we can clone one from the current show
            Dim r = clsShowSupport.Current.DMXCueFiles.GetLoadedObject(Of clsDMXCue)(istr, False, Nothing)
            If r IsNot Nothing Then
                CueFile = r.CueFile
                DMXString = r.DMXString
                Action = r.Action
                DeviceName = r.DeviceName
                Title = r.Title
                XMLFile = r.XMLFile
            End If
        End If
    End Sub
#Region "overrides for non-actionable content"
    ''' <summary>
    ''' These three hooks are overridden by clsDMXSDCue, which supplies its own directory, header
    ''' and fallback entity.
    ''' </summary>
    Protected Overridable Function GetDefaultDirectory() As String
        Return clsMusicShow.MUSICSHOWDMXCUES
    End Function

    ''' <summary>
    ''' OnValidate builds its messages through this hook, so errors raised here for a clsDMXSDCue
    ''' carry the "DMXSDCue" header.
    ''' </summary>
    Protected Overridable Function GetXmlHeader() As String
        Return XMLHEADER
    End Function

    ''' <summary>
    ''' Looks up the show's DMX cue entity for the given device. With no show loaded it returns an
    ''' InValid entity with an empty name, never Nothing.
    ''' </summary>
    Protected Overridable Function GetFallbackFile(cueDeviceName As String) As clsShowSupport.clsShowEntity
        If clsShowSupport.Current IsNot Nothing Then
            Return clsShowSupport.Current.DMXCueFile(cueDeviceName)
        Else
            Return New clsShowSupport.clsShowEntity(String.Empty, clsShowSupport.eEntityType.InValid)
        End If
    End Function

    ''' <summary>
    ''' Pushes this cue's section with its two fields, then nests the clsDeviceCue status at info
    ''' severity.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rVal As New lorvitroStack
            rVal.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            rVal.PushStatus("cuefile", CueFile, 21)
            rVal.PushStatus("dmxstring", DMXString, 21)
            rVal.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return rVal
        End Get
    End Property

    ''' <summary>
    ''' All three fields are always written, so the result has three pipe fields even when they are
    ''' empty, e.g. "Show|intro|ch1". That matches indexes 0 to 2 read by the string constructor.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Return Action.ToString & "|" & CueFile & "|" & DMXString
        End Get
    End Property

    ''' <summary>
    ''' Only a Show cue gets a label, e.g. "intro/ch1". Every other action yields an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rVal As String = String.Empty
            If Action = eCueAction.Show Then
                rVal = CueFile & "/" & DMXString
            End If
            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' prepares the cue for use by the player, put all instructions (ie files to load) on the stack
    ''' </summary>
    ''' <param name="stack"></param>
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        ' All checks are skipped when no show is current. The cue file is checked only for a Show
        ' action with a non-empty name.
        If clsShowSupport.Current IsNot Nothing Then
            '' must be careful not to force loading of files that are not constantly used by the show (if they exist)
            If Action = eCueAction.Show Then
                If CueFile <> String.Empty Then
                    If Not clsShowSupport.Current.DMXCueFiles.ContainsKey(CueFile) Then
                        stack.Push($"{GetXmlHeader} CueFile not found in support files: " & CueFile, lorvitroMessage.eSeverity.msError)
                    End If
                End If
            End If
            ' The device name is checked whatever the action, but only when it is set.
            If Not String.IsNullOrEmpty(DeviceName) Then
                If Not clsShowSupport.Current.DeviceFiles.ContainsKey(DeviceName) Then
                    stack.Push($"{GetXmlHeader} DeviceName not found in device list: " & DeviceName, lorvitroMessage.eSeverity.msError)
                End If
            End If
        End If
    End Sub
#End Region
#End Region
End Class
#End Region

#Region "clsDMXSDCue"
''' <summary>
''' cue specific to DMX SD device
''' </summary>
<XmlRoot("DMXSDCue")>
Public Class clsDMXSDCue
    Inherits clsDMXCue
    ''' <summary>
    ''' Shadows the base constant, so members of this class that use XMLHEADER directly get
    ''' "DMXSDCue".
    ''' </summary>
    Public Const XMLHEADER = "DMXSDCue"

    Private _ILDAFile As String
    ''' <summary>
    ''' Name of the ILDA, CXA or Parser file containing what we need to draw
    ''' </summary>
    ''' <returns></returns>
    <XmlElement("ILDAFile", Order:=3)>
    Public Property ILDAFile As String
        Get
            Return _ILDAFile
        End Get
        Set(value As String)
            _ILDAFile = value
        End Set
    End Property
    Public Sub New()
        MyBase.New
        ILDAFile = ""
    End Sub
    ''' <summary>
    ''' The base constructor does all of its parsing, file reading or cloning first. This
    ''' constructor then reads the fourth pipe field as the ILDA file, e.g.
    ''' "Show|intro|ch1|logo.ild" gives ILDAFile "logo.ild".
    ''' </summary>
    Public Sub New(istr As String, cueDeviceName As String)
        MyBase.New(istr, cueDeviceName)
        ILDAFile = ""
        If String.IsNullOrEmpty(istr) Then
            Exit Sub
        End If
        If istr.Contains("|"c) Then
            Dim i = Split(istr, "|"c)
            If i.Length > 3 Then
                ILDAFile = i(3)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Directs the shared hooks to the DMX SD directory and cue list instead of the plain DMX ones.
    ''' </summary>
    Protected Overrides Function GetDefaultDirectory() As String
        Return clsMusicShow.MUSICSHOWDMXSDCUES
    End Function

    Protected Overrides Function GetXmlHeader() As String
        Return XMLHEADER
    End Function

    Protected Overrides Function GetFallbackFile(cueDeviceName As String) As clsShowSupport.clsShowEntity
        If clsShowSupport.Current IsNot Nothing Then
            Return clsShowSupport.Current.DMXSDCueFile(cueDeviceName)
        Else
            Return New clsShowSupport.clsShowEntity(String.Empty, clsShowSupport.eEntityType.InValid)
        End If
    End Function

    ''' <summary>
    ''' MyBase here is clsDMXCue, so its DMXCue section, with cue file and DMX string, is nested
    ''' after this section's own fields, followed in turn by the clsDeviceCue status.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rVal As New lorvitroStack
            rVal.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            rVal.PushStatus("cuefile", CueFile, 21)
            rVal.PushStatus("dmxstring", DMXString, 21)
            rVal.PushStatus("ildafile", ILDAFile, 21)
            rVal.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return rVal
        End Get
    End Property

    ''' <summary>
    ''' the normalized format that we will save to the XML file
    ''' </summary>
    ''' <returns></returns>
    Public Overrides ReadOnly Property CommandString As String
        Get
            ' Appends a fourth field to the three from clsDMXCue, e.g. "Show|intro|ch1|logo.ild",
            ' which lines up with index 3 in the string constructor.
            Return MyBase.CommandString & "|" & ILDAFile
        End Get
    End Property

    ''' <summary>
    ''' Unlike the base, a Show label is the ILDA file alone. Stop gives "Stop " with a trailing
    ''' space, and other actions give an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rVal As String = String.Empty
            Select Case Action
                Case eCueAction.Show
                    rVal = ILDAFile
                Case eCueAction.Stop
                    rVal = "Stop "
            End Select
            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' prepares the cue for use by the player, put all instructions (ie files to load) on the stack
    ''' </summary>
    ''' <param name="stack"></param>
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        ' Runs the cue file and device checks first, so their messages come before the ILDA check
        ' on the stack.
        MyBase.OnValidate(stack)
        If clsShowSupport.Current IsNot Nothing Then
            If Action = eCueAction.Show Then
                If ILDAFile <> String.Empty Then
                    ' The ILDA file counts as found if it is in either the ILDA file list or the
                    ' SD ILDA list. An error is pushed only when both lack it.
                    If Not clsShowSupport.Current.IldaFiles.ContainsKey(ILDAFile) AndAlso Not clsShowSupport.Current.SDILDAs.ContainsKey(ILDAFile) Then
                        stack.Push($"{XMLHEADER} ILDAFile not found in support files: " & ILDAFile, lorvitroMessage.eSeverity.msError)
                    End If
                End If
            End If
        End If
    End Sub
End Class
#End Region

#Region "Helios Cue"
''' <summary>
''' A Helios cue carries only a configuration file name. Its device name is fixed in the
''' constructor.
''' </summary>
<XmlRoot("HeliosCue")>
Public Class clsHeliosCue
    Inherits clsDeviceCue
#Region "XML Components"
    Public Const XMLHEADER = "HeliosCue"
    ''' <summary>
    ''' The name of the Helios configuration file we are interested in.
    ''' </summary>
    Private _ConfigFile As String
    <XmlElement("ConfigFile", Order:=1)> Public Property ConfigFile As String
        Get
            Return _ConfigFile
        End Get
        Set(value As String)
            _ConfigFile = value
        End Set
    End Property

    ''' <summary>
    ''' DeviceName is fixed to "Helios" for every cue built through this constructor, including the
    ''' string constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New
        ConfigFile = "" 'Set default value for the config file that will be converted to a file value
        DeviceName = "Helios"
    End Sub
    ''' <summary>
    ''' A string without a pipe is treated as the action alone, e.g. "Stop". With a pipe, the second
    ''' field becomes ConfigFile, e.g. "Show|stage". An empty string yields None.
    ''' </summary>
    Public Sub New(istr As String)
        Me.New
        If String.IsNullOrEmpty(istr) Then
            Action = eCueAction.None
            Exit Sub
        End If
        If istr.Contains("|"c) Then
            Dim i = Split(istr, "|"c)
            If Not [Enum].TryParse(i(0), True, Action) Then
                Action = eCueAction.None
            End If
            If i.Length > 1 Then
                ConfigFile = i(1)
            End If
        Else
            If Not [Enum].TryParse(istr, True, Action) Then
                Action = eCueAction.None
            End If
        End If
    End Sub
#Region "overrides for non-actionable content"
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rVal As New lorvitroStack
            rVal.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            rVal.PushStatus("configfile", ConfigFile, 21)
            rVal.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' Show writes "Show|&lt;config&gt;". Stop, Parser, Test and Gradient write only the action
    ''' name. Any other action, including None, yields an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim rVal As String = String.Empty
            Select Case Action
                Case eCueAction.Show
                    rVal = Action.ToString & "|" & ConfigFile
                Case eCueAction.Stop, eCueAction.Parser, eCueAction.Test, eCueAction.Gradient
                    rVal = Action.ToString
            End Select

            Return rVal
        End Get
    End Property

    ''' <summary>
    ''' Show shows the config file name. Every other action, None included, shows its enum name.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rVal = String.Empty
            Select Case Action
                Case eCueAction.Show
                    rVal = ConfigFile
                Case Else
                    rVal = Action.ToString
            End Select

            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' Findings here are pushed at info severity, not as errors. An empty config file exits before
    ''' the support-file lookup, and actions other than Show are not checked at all.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        If Action = eCueAction.Show Then
            If String.IsNullOrEmpty(ConfigFile) Then
                stack.Push($"{XMLHEADER} Config file is empty", lorvitroMessage.eSeverity.msInfo)
                Exit Sub
            End If
            If clsShowSupport.Current IsNot Nothing Then
                If Not clsShowSupport.Current.HeliosFiles.ContainsKey(ConfigFile) Then
                    stack.Push($"{XMLHEADER} Config file not found in support files: " & ConfigFile, lorvitroMessage.eSeverity.msInfo)
                End If
            End If
        End If
    End Sub
#End Region
#End Region
End Class
#End Region

#Region "Slide Cue"
''' <summary>
''' A slide cue holds a slideshow file and a clsLayout. The layout is exposed through the ILayOut
''' interface and serialized after the file.
''' </summary>
<XmlRoot("SlideCue")>
Public Class clsSlideCue
    Inherits clsDeviceCue
    Implements clsShowCues.ILayOut

#Region "XML Components"
    Public Const XMLHEADER = "SlideCue"
    ''' <summary>
    ''' The slideshow file, must exist in development folder
    ''' </summary>
    ''' <remarks></remarks>
    Private _File As String
    <XmlElement("File", Order:=1)> Public Property File As String
        Get
            Return _File
        End Get
        Set(value As String)
            _File = value
        End Set
    End Property
    Private _Layout As clsLayout
    <XmlElement("Layout", Order:=2)> Public Property Layout As clsLayout Implements clsShowCues.ILayOut.Layout
        Get
            Return _Layout
        End Get
        Set(value As clsLayout)
            _Layout = value
        End Set
    End Property
    Public Sub New()
        MyBase.New
        File = "" 'Set default value for the slide file
        ' Starts with a fresh layout, so Layout is never Nothing after construction unless it is
        ' assigned later.
        Layout = New clsLayout
        DeviceName = "Slide"
    End Sub
    ''' <summary>
    ''' Accepts a bare action such as "Stop", or "Action|file,&lt;layout fields&gt;". An empty
    ''' string yields None.
    ''' </summary>
    Public Sub New(istr As String)
        Me.New
        If String.IsNullOrEmpty(istr) Then
            Action = eCueAction.None
            Exit Sub
        End If
        If istr.Contains("|"c) Then
            Dim i = Split(istr, "|"c)
            If Not [Enum].TryParse(i(0), True, Action) Then
                Action = eCueAction.None
            End If
            If i.Length > 1 Then
                ' The second field must contain a comma and split into at least seven parts: part
                ' 0 is the file and clsLayout reads the rest starting at index 1. With fewer
                ' parts, File stays empty and the default layout is kept.
                If i(1).Contains(",") Then
                    Dim j = Split(i(1), ",")
                    If j.Length >= 7 Then
                        File = j(0)
                        Layout = New clsLayout(j, 1)
                    End If
                End If
            End If
        Else
            If Not [Enum].TryParse(istr, True, Action) Then
                Action = eCueAction.None
            End If
        End If
    End Sub
#Region "Overrides for non-Actionable content"
    ''' <summary>
    ''' Adds the layout's own status between the file entry and the base status.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rVal As New lorvitroStack
            rVal.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            rVal.PushStatus("File", File, 21)
            rVal.Push(Layout.Status, lorvitroMessage.eSeverity.msInfo)
            rVal.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' Unlike the still cue, the file and layout are always written whatever the action, with the
    ''' file first in the comma list, as j(0) in the constructor expects.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Return Action.ToString & "|" & File & "," & Layout.CommandString
        End Get
    End Property

    ''' <summary>
    ''' Play and Loop show "Action:file", e.g. "Loop:intro". Stop shows "Stop". Anything else shows
    ''' nothing.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rVal = String.Empty
            Select Case Action
                Case eCueAction.Play, eCueAction.Loop
                    rVal = Action.ToString & ":" & File
                Case eCueAction.Stop
                    rVal = "Stop"
                Case Else
                    rVal = String.Empty
            End Select
            Return rVal
        End Get
    End Property

    ''' <summary>
    ''' The file is required only for Play and Loop. A missing entry in the show's slideshow list is
    ''' an error.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        If Action = eCueAction.Play OrElse Action = eCueAction.Loop Then
            If String.IsNullOrEmpty(File) Then
                stack.Push($"{XMLHEADER} Slide file is empty", lorvitroMessage.eSeverity.msError)
            Else
                If clsShowSupport.Current IsNot Nothing Then
                    If Not clsShowSupport.Current.SlideShowFiles.ContainsKey(File) Then
                        stack.Push($"{XMLHEADER} Slide file not found in support files: " & File, lorvitroMessage.eSeverity.msError)
                    End If
                End If
            End If
        End If
        ' The layout is checked for every action. When it is invalid, the error is followed by the
        ' layout's own message stack for detail.
        If Layout IsNot Nothing Then
            If Not Layout.IsValid Then
                stack.Push($"{XMLHEADER} Layout is invalid", lorvitroMessage.eSeverity.msError)
                stack.Push(Layout.Stack, lorvitroMessage.eSeverity.msInfo)
            End If
        End If
    End Sub
#End Region
#End Region
End Class

#End Region

#Region "Slot Cue"
''' <summary>
''' A slot cue has no fields of its own. It relies on the DeviceName and Slot inherited from
''' clsDeviceCue and has no string constructor.
''' </summary>
<XmlRoot("SlotCue")>
Public Class clsSlotCue
    Inherits clsDeviceCue

#Region "XML Components"
    Public Const XMLHEADER = "SlotCue"
#End Region
#Region "non-actionable content"
    Public Sub New()
        MyBase.New
    End Sub
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rVal As New lorvitroStack
            rVal.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            ' Shows the device and slot as one entry, e.g. "Lamp @ 3".
            rVal.PushStatus("definition", DeviceName & " @ " & Slot.ToString, 21)
            rVal.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return rVal
        End Get
    End Property

    ''' <summary>
    ''' No command or display text is produced for this cue type.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Checks the device with modHelpers.ContainsDevice rather than a key lookup, and only when a
    ''' show is current.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        If clsShowSupport.Current IsNot Nothing Then
            If Not modHelpers.ContainsDevice(clsShowSupport.Current.DeviceFiles, DeviceName) Then
                stack.Push($"{XMLHEADER} Device {DeviceName} is not defined", lorvitroMessage.eSeverity.msError)
            End If
        End If
    End Sub
#End Region
End Class
#End Region
#Region "stillcue"
''' <summary>
''' This cue references a still file and a layout.
''' </summary>
<XmlRoot("StillCue")>
Public Class clsStillCue
    Inherits clsDeviceCue
    Implements clsShowCues.ILayOut
#Region "XML Components"
    ''' <summary>
    ''' A still cue pairs an image file with a clsLayout, in the same layout as the slide cue.
    ''' </summary>
    Public Const XMLHEADER = "StillCue"
    ''' <summary>
    ''' The still file, must exist in development folder
    ''' </summary>
    ''' <remarks></remarks>
    Private _File As String
    <XmlElement("File", Order:=1)> Public Property File As String
        Get
            Return _File
        End Get
        Set(value As String)
            _File = value
        End Set
    End Property
    Private _Layout As clsLayout
    <XmlElement("Layout", Order:=2)> Public Property Layout As clsLayout Implements clsShowCues.ILayOut.Layout
        Get
            Return _Layout
        End Get
        Set(value As clsLayout)
            _Layout = value
        End Set
    End Property

    Public Sub New()
        MyBase.New
        File = "" 'Set default value for the still file
        Layout = New clsLayout
        DeviceName = "Still"
    End Sub
    ''' <summary>
    ''' Parses exactly like the slide cue: a bare action, or "Action|file,&lt;layout fields&gt;"
    ''' with at least seven comma parts.
    ''' </summary>
    Public Sub New(istr As String)
        Me.New
        If String.IsNullOrEmpty(istr) Then
            Action = eCueAction.None
            Exit Sub
        End If
        If istr.Contains("|"c) Then
            Dim i = Split(istr, "|"c)
            If Not [Enum].TryParse(i(0), True, Action) Then
                Action = eCueAction.None
            End If
            If i.Length > 1 Then
                If i(1).Contains(",") Then
                    Dim j = Split(i(1), ",")
                    If j.Length >= 7 Then
                        File = j(0)
                        Layout = New clsLayout(j, 1)
                    End If
                End If
            End If
        Else
            If Not [Enum].TryParse(istr, True, Action) Then
                Action = eCueAction.None
            End If
        End If
    End Sub

#End Region
#Region "non-Actionable content"

    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rVal As New lorvitroStack
            rVal.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            rVal.PushStatus("file", File, 21)
            rVal.Push(Layout.Status, lorvitroMessage.eSeverity.msInfo)
            rVal.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return rVal
        End Get
    End Property

    ''' <summary>
    ''' Only Show carries the file and layout, e.g. "Show|logo.png,&lt;layout&gt;". Other actions
    ''' write the action name alone.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim rVal As String = String.Empty
            If Action = eCueAction.Show Then
                rVal = Action.ToString & "|" & File & "," & Layout.CommandString
            Else
                rVal = Action.ToString
            End If
            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' Show shows the file name, and other actions show their enum name.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rVal As String = String.Empty
            If Action = eCueAction.Show Then
                rVal = File
            Else
                rVal = Action.ToString
            End If
            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' The file extensions accepted for still images.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Extensions As String()
        Get
            ' A new array is built on each call, so a caller that changes it does not affect later
            ' callers.
            Return New String() {".jpg", ".png", ".bmp"}
        End Get
    End Property
    ''' <summary>
    ''' The file is required only for Show and is checked against the show's still file list. The
    ''' layout check runs for every action.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        If Action = eCueAction.Show Then
            If String.IsNullOrEmpty(File) Then
                stack.Push($"{XMLHEADER} File is empty", lorvitroMessage.eSeverity.msError)
            Else
                If clsShowSupport.Current IsNot Nothing Then
                    If Not clsShowSupport.Current.StillFiles.ContainsKey(File) Then
                        stack.Push($"{XMLHEADER} File not found in support files: " & File, lorvitroMessage.eSeverity.msError)
                    End If
                End If
            End If
        End If
        If Layout IsNot Nothing Then
            If Not Layout.IsValid Then
                stack.Push($"{XMLHEADER} Layout is invalid", lorvitroMessage.eSeverity.msError)
                stack.Push(Layout.Stack, lorvitroMessage.eSeverity.msInfo)
            End If
        End If
    End Sub
#End Region
End Class
#End Region

#Region "USBRelay4Cue"
''' <summary>
''' Holds four on/off relay switches, kept as booleans in code and written to XML as integers.
''' </summary>
<XmlRoot("USBRelay4Cue")>
Public Class clsUSBRelay4Cue
    Inherits clsDeviceCue
    Public Const XMLHEADER = "USBRelay4Cue"
    Public Const DEVICE = "USBRelay4"
#Region "private"
    ''' <summary>
    ''' These backing fields are reached only through SW1 to SW4. The XML surrogates and the command
    ''' parser both go through those properties.
    ''' </summary>
    Private _SW1 As Boolean
    Private _SW2 As Boolean
    Private _SW3 As Boolean
    Private _SW4 As Boolean
#End Region
    ''' <summary>
    ''' XML stores each switch as 1 or 0. On reading, any nonzero value means on.
    ''' </summary>
    <XmlElement("SW1", Order:=1)> Public Property SW1_Surrogate As Integer
        Get
            Return If(SW1, 1, 0)
        End Get
        Set(value As Integer)
            SW1 = value <> 0
        End Set
    End Property
    <XmlElement("SW2", Order:=2)> Public Property SW2_Surrogate As Integer
        Get
            Return If(SW2, 1, 0)
        End Get
        Set(value As Integer)
            SW2 = value <> 0
        End Set
    End Property
    <XmlElement("SW3", Order:=3)> Public Property SW3_Surrogate As Integer
        Get
            Return If(SW3, 1, 0)
        End Get
        Set(value As Integer)
            SW3 = value <> 0
        End Set
    End Property
    <XmlElement("SW4", Order:=4)> Public Property SW4_Surrogate As Integer
        Get
            Return If(SW4, 1, 0)
        End Get
        Set(value As Integer)
            SW4 = value <> 0
        End Set
    End Property
    Public Sub New()
        MyBase.New
    End Sub
    ''' <summary>
    ''' Example: "Show|1,0,1,1" turns on SW1, SW3 and SW4. The switch part must contain a comma, so
    ''' "Show|1" leaves every switch off.
    ''' </summary>
    Public Sub New(istr As String)
        Me.New
        If String.IsNullOrEmpty(istr) Then
            Action = eCueAction.None
            Exit Sub
        End If
        If istr.Contains("|"c) Then
            Dim i = Split(istr, "|"c)
            If Not [Enum].TryParse(i(0), True, Action) Then
                Action = eCueAction.None
            End If
            If i.Length > 1 Then
                If i(1).Contains(",") Then
                    Dim j = Split(i(1), ",")
                    ' A switch is on only when its text is exactly "1". " 1" or "true" count as
                    ' off.
                    If j.Length >= 1 Then
                        SW1 = (j(0) = "1")
                    End If
                    If j.Length >= 2 Then
                        SW2 = (j(1) = "1")
                    End If
                    If j.Length >= 3 Then
                        SW3 = (j(2) = "1")
                    End If
                    If j.Length >= 4 Then
                        SW4 = (j(3) = "1")
                    End If
                End If
            End If
        Else
            If Not [Enum].TryParse(istr, True, Action) Then
                Action = eCueAction.None
            End If
        End If
    End Sub
#Region "non-actionable content"
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rVal As New lorvitroStack
            rVal.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            ' The status entry reuses CommandString, so it is empty unless the action is Show.
            rVal.PushStatus("switches", CommandString, 21)
            rVal.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return rVal
        End Get
    End Property

    ''' <summary>
    ''' Only Show produces output, e.g. "Show|1,0,1,1". Convert.ToInt32 maps True to 1 and False to
    ''' 0.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim rVal As String = String.Empty
            If Action = eCueAction.Show Then
                rVal = Action.ToString & "|" & Convert.ToInt32(SW1).ToString & "," & Convert.ToInt32(SW2).ToString & "," & Convert.ToInt32(SW3).ToString & "," & Convert.ToInt32(SW4).ToString
            End If
            Return rVal
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim rVal As String = String.Empty
            If Action = eCueAction.Show Then
                rVal = Convert.ToInt32(SW1).ToString & "," & Convert.ToInt32(SW2).ToString & "," & Convert.ToInt32(SW3).ToString & "," & Convert.ToInt32(SW4).ToString
            End If
            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' Packs the switches into bits, with SW1 as 1, SW2 as 2, SW3 as 4 and SW4 as 8. For example
    ''' SW1, SW3 and SW4 on gives 1+4+8 = 13, and the result ranges from 0 to 15.
    ''' </summary>
    Public ReadOnly Property IntVal As Integer
        Get
            Dim rval As Integer = 0
            If SW1 Then
                rval += 1
            End If
            If SW2 Then
                rval += 2
            End If
            If SW3 Then
                rval += 4
            End If
            If SW4 Then
                rval += 8
            End If
            Return rval
        End Get
    End Property
    ''' <summary>
    ''' Excluded from XML because the integer surrogates above carry these values.
    ''' </summary>
    <XmlIgnore()>
    Public Property SW1 As Boolean
        Get
            Return _SW1
        End Get
        Set(value As Boolean)
            _SW1 = value
        End Set
    End Property
    <XmlIgnore()>
    Public Property SW2 As Boolean
        Get
            Return _SW2
        End Get
        Set(value As Boolean)
            _SW2 = value
        End Set
    End Property
    <XmlIgnore()>
    Public Property SW3 As Boolean
        Get
            Return _SW3
        End Get
        Set(value As Boolean)
            _SW3 = value
        End Set
    End Property
    <XmlIgnore()>
    Public Property SW4 As Boolean
        Get
            Return _SW4
        End Get
        Set(value As Boolean)
            _SW4 = value
        End Set
    End Property

    ''' <summary>
    ''' The switch range is checked only for a Show cue.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        If Action = eCueAction.Show Then
            If IntVal < 0 OrElse IntVal > 15 Then
                stack.Push($"{XMLHEADER} Invalid switch settings", lorvitroMessage.eSeverity.msError)
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' The index is 1-based to match the switch names. Any index outside 1 to 4 returns False
    ''' rather than throwing.
    ''' </summary>
    Public Function Switch(index As Integer) As Boolean
        Select Case index
            Case 1
                Return SW1
            Case 2
                Return SW2
            Case 3
                Return SW3
            Case 4
                Return SW4
            Case Else
                Return False
        End Select

    End Function
End Class
#End Region
