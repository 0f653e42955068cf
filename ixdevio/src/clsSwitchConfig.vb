' Holds a switch configuration as an XML object with root SwitchConfig, on the same generic config
' base as the show configuration. It has its own folder and suffix and four default scenes, and
' adds no validation of its own. Locating and committing files go through the current show support
' object and do nothing when none is loaded.
Imports System.IO
Imports System.Xml.Serialization

<XmlRoot("SwitchConfig")>
Partial Public Class clsSwitchConfig
    Inherits clsConfigBase(Of clsSwitchConfig)

    Public Const Entries As Integer = 4

    Public Const XMLHEADER As String = "SwitchConfig"
    Public Const XMLSuffix As String = ".SwitchConfig.xml"

    Private _TargetFolder As String
    Private _TargetSuffix As String

    Public Sub New()
        _TargetFolder = clsMusicShow.MUSICSHOWSWITCH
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
            ' Creates Entries (4) placeholder scenes named "entry N not set" with Elapsed N, so
            ' entry 2, for example, gets Elapsed 2.
            scene = New clsScenes.clsScenesEntry() With {
               .Name = "entry " & ix.ToString & " not set",
               .Elapsed = ix}
            SceneList.Scenes.Scene_Update(scene)
        Next
    End Sub

    Protected Overrides Function GetSupportFile(showsupport As clsShowSupport) As String
        Return If(showsupport IsNot Nothing, showsupport.SwitchConfigFile.FullPath, String.Empty)
    End Function

    Protected Overrides Sub CommitToSupportFiles()
        If clsShowSupport.Current IsNot Nothing Then clsShowSupport.Current.SwitchConfigFiles.Commit(Me)
    End Sub

    <Obsolete("Instantiating clsSwitchConfig with a file path is obsolete. Use clsSupportFiles.Current.SwitchConfigFiles.GetLoadedObject(...) instead.")>
    Public Sub New(ifile As String)
        ' Runs the parameterless constructor first so the folder and suffix are set before the
        ' file is read.
        Me.New()
        Me.ReadXML(ifile)
    End Sub

End Class
