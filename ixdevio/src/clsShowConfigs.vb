' Provides a generic base for configuration documents that carry a name and a scene list, plus
' three subclasses (AV, DMX and Helios) that differ in folder, file suffix, support-file path and
' commit target. The base constructor calls Defaults, so each subclass seeds eight placeholder
' scenes during construction. Because this runs before the subclass's own field initializers,
' Defaults can safely use only constants and base members such as SceneList. ChildStatus builds a
' status report and calls the Status_Child hook for subclass fields. Initialize_Buttons copies
' scene names onto WinForms buttons, and subclasses commit themselves into the matching collection
' of clsShowSupport.Current.
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports ixdevio.clsScenes

''' <summary>
''' T is the concrete subclass itself, so OnAfterLoad receives that exact type. The New constraint
''' requires T to have a public parameterless constructor.
''' </summary>
Public MustInherit Class clsConfigBase(Of T As {clsConfigBase(Of T), New})
    Inherits lorvitroBase
    ''' <summary>
    ''' Subclasses declare their own XMLHEADER and XMLSuffix, which VB treats as the same names
    ''' regardless of case. These shadow the empty values inside those classes, so each XmlRoot
    ''' attribute picks up the subclass's header.
    ''' </summary>
    Public Const XMLHeader As String = ""
    Public Const XMLSuffix As String = ""
    <XmlElement("Name", order:=1)>
    Public Property Name() As String = ""
    <XmlElement("SceneList", order:=2)>
    Public Property SceneList() As New clsSceneList
    Protected MustOverride ReadOnly Property TargetFolder() As String
    Protected MustOverride ReadOnly Property TargetSuffix() As String
    Protected MustOverride Sub Defaults()
    Protected MustOverride Function GetSupportFile(showsupport As clsShowSupport) As String
    Sub New()
        MyBase.New()
        ' This calls the subclass override while the subclass's fields are still unset; for
        ' example, clsAVConfig._TargetFolder is still Nothing at this point.
        Defaults()
    End Sub
    ''' <summary>
    ''' Order of the report: type-name separator, Name, TargetFolder, TargetSuffix, any subclass
    ''' extras from Status_Child, then the scene list's own status.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus() As lorvitroStack
        Get
            Dim stack As New lorvitroStack
            With stack
                .PushSep(Me.GetType.Name)
                .PushStatus(NameOf(Name), Name)
                .PushStatus(NameOf(TargetFolder), TargetFolder)
                .PushStatus(NameOf(TargetSuffix), TargetSuffix)
                Status_Child(stack)
                .Push(SceneList.Status)
            End With
            Return stack
        End Get
    End Property
    ''' <summary>
    ''' Checks only the scene list. clsDMXConfig calls this first and then adds its own checks.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef stack As lorvitroStack)
        If Not SceneList.IsValid Then
            stack.PushSep(Me.GetType.Name)
            stack.Push(SceneList.Stack)
        End If
    End Sub

#Region "buttons"
    ''' <summary>
    ''' Visits only the container's direct children, so buttons inside nested panels are not
    ''' reached. Only buttons whose name starts with "Buttonscene" (case ignored) and whose Tag
    ''' parses as an integer are changed; all others are left as they are.
    ''' </summary>
    Public Sub Initialize_Buttons(container As Control)
        If container Is Nothing Then Return
        ' Loop through all controls in the container
        For Each ctrl As Control In container.Controls
            If TypeOf ctrl Is Button Then
                Dim btn As Windows.Forms.Button = CType(ctrl, Button)
                If btn.Name.StartsWith("Buttonscene", StringComparison.OrdinalIgnoreCase) Then
                    ' Extract the target value from the Tag property
                    Dim targetValue As Integer
                    ' A Tag of "3" looks up scene key 3.
                    If btn.Tag IsNot Nothing AndAlso Integer.TryParse(btn.Tag.ToString(), targetValue) Then
                        ' Check if the Scenes dictionary contains the target key
                        If SceneList IsNot Nothing AndAlso SceneList.Scenes IsNot Nothing AndAlso SceneList.Scenes.ScenesEntries.ContainsKey(targetValue) Then

                            Dim entry As clsScenes.clsScenesEntry = SceneList.Scenes.ScenesEntries(targetValue)
                            ' Display the Name of the value associated with the target key
                            btn.Text = entry.Name
                            ' A matching scene enables the button and shows the scene's name.
                            btn.Enabled = True
                        Else
                            ' Handle the case when the key is not found
                            btn.Text = "unavailable" ' Placeholder text
                            ' With no matching scene, the button is disabled and shows
                            ' "unavailable".
                            btn.Enabled = False
                        End If
                    End If
                End If
            End If
        Next ctrl
    End Sub
#End Region

    ''' <summary>
    ''' The default does nothing; a subclass overrides it to act on a freshly loaded instance of its
    ''' own type.
    ''' </summary>
    Protected Overridable Sub OnAfterLoad(loadedObject As T)
        ' Default empty implementation
    End Sub
    ''' <summary>
    ''' Called by ChildStatus between TargetSuffix and the scene list, so subclass fields appear in
    ''' that position.
    ''' </summary>
    Protected Overridable Sub Status_Child(stack As lorvitroStack)

    End Sub
    ''' <summary>
    ''' The base does nothing; each subclass commits itself to its collection only when
    ''' clsShowSupport.Current is set.
    ''' </summary>
    Protected Overridable Sub CommitToSupportFiles()

    End Sub

End Class

<XmlRoot(XMLHEADER)>
Public Class clsAVConfig
    Inherits clsConfigBase(Of clsAVConfig)
    ''' <summary>
    ''' Number of placeholder scenes created by Defaults.
    ''' </summary>
    Public Const Entries As Integer = 8
    Public Const XMLHEADER As String = "AVConfig"
    Public Const XMLSuffix As String = "." & XMLHEADER & ".xml"
    ''' <summary>
    ''' Assigned only after the base constructor has run, so Defaults cannot depend on it.
    ''' </summary>
    Private _TargetFolder As String = clsMusicShow.MUSICSHOWAV
    Private _TargetSuffix As String = XMLSuffix
    Sub New()
        MyBase.New()
    End Sub
    Protected Overrides ReadOnly Property TargetFolder() As String
        Get
            Return _TargetFolder
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetSuffix() As String
        Get
            Return _TargetSuffix
        End Get
    End Property
    ''' <summary>
    ''' Creates entries named "entry 1 not set" through "entry 8 not set", with Elapsed set to 1
    ''' through 8, and passes each one to Scene_Update.
    ''' </summary>
    Protected Overrides Sub Defaults()
        Dim entry As clsScenesEntry
        For index = 1 To Entries
            entry = New clsScenesEntry With {.Name = $"entry {index.ToString} not set", .Elapsed = index}
            SceneList.Scenes.Scene_Update(entry)
        Next
    End Sub
    ''' <summary>
    ''' Returns an empty string when no support object is given.
    ''' </summary>
    Protected Overrides Function GetSupportFile(showsupport As clsShowSupport) As String
        If showsupport IsNot Nothing Then
            Return showsupport.AVConfigFile.FullPath
        Else
            Return String.Empty
        End If
    End Function
    Protected Overrides Sub CommitToSupportFiles()
        If clsShowSupport.Current IsNot Nothing Then
            clsShowSupport.Current.AVConfigFiles.Commit(Of clsAVConfig)(Me)
        End If
    End Sub
    <Obsolete("Instantiating clsAVConfig with a file path is obsolete. Use clsSupportFiles.Current.AVConfigFiles.GetLoadedObject(...) instead.")>
    Public Sub New(ifile As String)
        ' Runs the parameterless constructor first, so the default scenes exist before ReadXML is
        ' called.
        Me.New
        ReadXML(ifile)
    End Sub
End Class

<XmlRoot(XMLHEADER)>
Public Class clsDMXConfig
    Inherits clsConfigBase(Of clsDMXConfig)
    Public Const Entries As Integer = 8
    Public Const XMLHEADER As String = "DMXConfig"
    Public Const XMLSuffix As String = "." & XMLHEADER & ".xml"
    ''' <summary>
    ''' Orders from 100 upward place these elements after the base's Name (1) and SceneList (2).
    ''' </summary>
    <XmlElement("SDDeviceName", order:=100)> Public Property SDDeviceName() As String = ""
    <XmlElement("OpenDMX", order:=101)> Public Property OpenDMX() As String = ""
    <XmlElement("Universe", order:=102)> Public Property Universe() As Integer = 0
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The device and OpenDMX names are checked only when they are not empty, but Universe is
    ''' always checked. Universe 0, for example, must exist as the key "0" in EnttecUniverses. None
    ''' of these checks run when there is no current support object.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
        MyBase.OnValidate(validatestack)
        Dim stack As New lorvitroStack
        Dim sf As clsShowSupport = clsShowSupport.Current
        If sf IsNot Nothing Then
            If Not String.IsNullOrEmpty(SDDeviceName) Then
                If Not modHelpers.ContainsDevice(sf.DeviceFiles, SDDeviceName) Then
                    stack.PushStatus(NameOf(SDDeviceName), $"{SDDeviceName} not found in device list")
                End If
            End If
            If Not String.IsNullOrEmpty(OpenDMX) Then
                If Not sf.OpenDMX.ContainsKey(OpenDMX) Then
                    stack.PushStatus(NameOf(OpenDMX), $"{OpenDMX} not found in support files")
                End If
            End If
            If Not sf.EnttecUniverses.ContainsKey(Universe.ToString) Then
                stack.PushStatus(NameOf(Universe), $"{Universe.ToString} is not a valid DMX universe")
            End If
        End If

        ' The DMXConfig header is added only when one of these checks failed; the base's
        ' scene-list messages were already pushed separately.
        If stack.AddCount > 0 Then
            validatestack.PushSep(XMLHEADER)
            validatestack.Push(stack)
        End If
    End Sub

    Private _TargetFolder As String = clsMusicShow.MUSICSHOWDMX
    Private _TargetSuffix As String = XMLSuffix
    Protected Overrides ReadOnly Property TargetFolder() As String
        Get
            Return _TargetFolder
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetSuffix() As String
        Get
            Return _TargetSuffix
        End Get
    End Property
    Protected Overrides Sub Defaults()
        Dim entry As clsScenes.clsScenesEntry
        For index = 1 To Entries
            entry = New clsScenes.clsScenesEntry With {.Name = $"entry {index.ToString} not set", .Elapsed = index}
            SceneList.Scenes.Scene_Update(entry)
        Next
    End Sub

    Protected Overrides Function GetSupportFile(showsupport As clsShowSupport) As String
        If showsupport IsNot Nothing Then
            Return showsupport.DMXConfigFile.FullPath
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Adds OpenDMX, SDDeviceName and Universe to the report, just before the scene list.
    ''' </summary>
    Protected Overrides Sub Status_Child(stack As lorvitroStack)
        With stack
            .PushStatus(NameOf(OpenDMX), OpenDMX)
            .PushStatus(NameOf(SDDeviceName), SDDeviceName)
            .PushStatus(NameOf(Universe), Universe.ToString)
        End With
    End Sub

    Protected Overrides Sub CommitToSupportFiles()
        If clsShowSupport.Current IsNot Nothing Then
            clsShowSupport.Current.DMXConfigFiles.Commit(Of clsDMXConfig)(Me)
        End If
    End Sub
    <Obsolete("Instantiating clsDMXConfig with a file path is obsolete. Use clsSupportFiles.Current.DMXConfigFiles.GetLoadedObject(...) instead.")>
    Public Sub New(ifile As String)
        Me.New
        ReadXML(ifile)
    End Sub
End Class
<XmlRoot(XMLHEADER)>
Public Class clsHeliosConfig
    Inherits clsConfigBase(Of clsHeliosConfig)
    Public Const Entries As Integer = 8
    Public Const XMLHEADER As String = "HeliosConfig"
    Public Const XMLSuffix As String = "." & XMLHEADER & ".xml"
    Private _TargetFolder As String = clsMusicShow.MUSICSHOWHELIOS
    Private _TargetSuffix As String = XMLSuffix
    Sub New()
        MyBase.New()
    End Sub
    Protected Overrides ReadOnly Property TargetFolder() As String
        Get
            Return _TargetFolder
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetSuffix() As String
        Get
            Return _TargetSuffix
        End Get
    End Property
    ''' <summary>
    ''' Seeds the same eight placeholders as the other two configs.
    ''' </summary>
    Protected Overrides Sub Defaults()
        Dim entry As clsScenesEntry
        For index = 1 To Entries
            entry = New clsScenesEntry With {.Name = $"entry {index.ToString} not set", .Elapsed = index}
            SceneList.Scenes.Scene_Update(entry)
        Next
    End Sub
    Protected Overrides Function GetSupportFile(showsupport As clsShowSupport) As String
        If showsupport IsNot Nothing Then
            Return showsupport.HeliosConfigFile.FullPath
        Else
            Return String.Empty
        End If
    End Function
    Protected Overrides Sub CommitToSupportFiles()
        If clsShowSupport.Current IsNot Nothing Then
            clsShowSupport.Current.HeliosConfigFiles.Commit(Of clsHeliosConfig)(Me)
        End If
    End Sub
    ''' <summary>
    ''' As with the other configs, defaults are created before ReadXML is called.
    ''' </summary>
    <Obsolete("Instantiating clsHeliosConfig with a file path is obsolete. Use clsSupportFiles.Current.HeliosConfigFiles.GetLoadedObject(...) instead.")>
    Public Sub New(ifile As String)
        Me.New
        ReadXML(ifile)
    End Sub
End Class
