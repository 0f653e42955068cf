' Holds a show's configuration as an XML object with root ShowConfig, built on the generic config
' base. This class supplies the base with its folder, its file suffix and its default scenes.
' Validation runs the base checks first and then checks that a Helios device is present. Locating
' and committing files both go through the current show support object, and both do nothing when
' none is loaded.
Imports System.IO
Imports System.Xml.Serialization

<XmlRoot("ShowConfig")>
Partial Public Class clsShowConfig
    Inherits clsConfigBase(Of clsShowConfig)

    Public Const Entries As Integer = 8

    Public Const XMLHEADER As String = "ShowConfig"
    Public Const XMLSuffix As String = ".ShowConfig.xml"

    <XmlElement("HeliosSupport", Order:=100)>
    Public Property HeliosSupport As Boolean = True

    Private _TargetFolder As String
    Private _TargetSuffix As String

    Public Sub New()
        _TargetFolder = clsMusicShow.MUSICSHOW
        _TargetSuffix = XMLSuffix
    End Sub

    Protected Overrides ReadOnly Property TargetFolder As String
        Get
            Return _TargetFolder
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetSuffix As String
        Get
            Return _TargetSuffix
        End Get
    End Property

    Protected Overrides Sub Defaults()
        Dim scene As clsScenes.clsScenesEntry

        For ix As Integer = 1 To Entries
            ' Seeds Entries placeholder scenes. Entry 3, for example, gets the name "entry 3 not
            ' set" and Elapsed 3, so each default scene differs in both fields.
            scene = New clsScenes.clsScenesEntry() With {
                .Name = "entry " & ix.ToString & " not set",
                .Elapsed = ix
                }
            SceneList.Scenes.Scene_Update(scene)
        Next
    End Sub

    Protected Overrides Function GetSupportFile(showsupport As clsShowSupport) As String
        ' Returns an empty string when no show support is loaded, which stands for no known file.
        Return If(showsupport IsNot Nothing, showsupport.ShowConfigFile.FullPath, String.Empty)
    End Function

    Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
        MyBase.OnValidate(validatestack)
        ' Messages collect on a private stack first. The caller's stack gets the ShowConfig
        ' separator and the entries only when at least one check added something.
        Dim msgstack As New lorvitroStack
        Dim support As clsShowSupport = clsShowSupport.Current
        If HeliosSupport AndAlso support IsNot Nothing Then
            If Not ContainsDevice(support.DeviceFiles, "Helios") Then msgstack.PushStatus(NameOf(HeliosSupport), "Helios support is enabled, but Helios device is not found in device list", 21)
        End If
        If msgstack.AddCount > 0 Then
            validatestack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
            validatestack.Push(msgstack, lorvitroMessage.eSeverity.msInfo)
        End If
    End Sub

    Protected Overrides Sub CommitToSupportFiles()
        If clsShowSupport.Current IsNot Nothing Then clsShowSupport.Current.ShowConfigFiles.Commit(Me)
    End Sub

    <Obsolete("Instantiating clsShowConfig with a file path is obsolete. Use clsSupportFiles.Current.ShowConfigFiles.GetLoadedObject(...) instead.")>
    Public Sub New(ifile As String)
        ' Chaining to the parameterless constructor sets the folder and suffix before the file is
        ' read.
        Me.New()
        Me.ReadXML(ifile)
    End Sub

End Class
