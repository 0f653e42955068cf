' Configuration for the switch part of a show, stored under the switch show folder with the
' .SwitchConfig.xml suffix. Unlike the other configurations, it seeds four placeholder scenes, and
' its Status reports that count. It declares no constructor; the implicit parameterless one still
' runs the ConfigBase constructor, which calls InitializeNew.
Imports System.Windows.Forms
Imports System.Xml.Serialization

<XmlRoot("SwitchConfig")>
Public Class SwitchConfig
    Inherits ixdevio.ConfigBase(Of SwitchConfig)
    Public Const Entries = 4
    Public Const XMLHEADER = "SwitchConfig"
    Public Const XMLSuffix = ".SwitchConfig.xml"

    <XmlIgnore>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs = MyBase.Status()
            msgs.StoreTitled("Entries", Entries.ToString, "Status")
            Return msgs
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetFolder As String = ShowRepository.MUSICSHOWSWITCH
    Protected Overrides ReadOnly Property TargetSuffix As String = XMLSuffix
    Protected Overrides Sub InitializeNew()
        ' Creates "entry 1 not set" to "entry 4 not set", with Elapsed 1 to 4.
        For i = 1 To Entries
            Dim elem = New Scenes.ScenesEntry With {.EntityName = $"entry {i.ToString} not set", .Elapsed = i}
            Me.SceneList.Scenes.Scene_Update(elem)
        Next
    End Sub
    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim messages = Me.lorvitroMessages.ValidationMessages(Me.GetType.Name, "Validate")
        Dim Valid As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                Valid = MyBase.Validate(eValidateType.Shallow)
                If Valid = False Then
                    messages.StoreSep("Shallow Validation Failed", "Validate")
                    messages.Store(Me.lorvitroMessages)
                End If
            Case eValidateType.Deep
                Valid = MyBase.Validate(eValidateType.Deep)
                If Valid = False Then
                    messages.StoreSep("Deep Validation Failed", "Validate")
                    messages.Store(Me.lorvitroMessages)
                End If
        End Select
        ' Failure text from the base was gathered under a heading before this point, so the Clear
        ' and refill keep it.
        If Valid = False Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Store(messages)
        End If
        Return Valid
    End Function


End Class
