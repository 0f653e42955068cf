' Top-level show configuration: the shared name and SceneList plus a HeliosSupport switch, stored
' under the main show folder with the .ShowConfig.xml suffix. Like the device configurations, it
' starts with eight placeholder scenes, lists their count in Status, and wraps base validation
' with a Shallow or Deep heading.
Imports System.Xml.Serialization

<XmlRoot("ShowConfig")>
Public Class ShowConfig
    Inherits ixdevio.ConfigBase(Of ShowConfig)
    Public Const Entries = 8
    Public Const XMLHEADER = "ShowConfig"
    Public Const XMLSuffix = ".ShowConfig.xml"
    Sub New()
    End Sub
#Region "Properties"
    ''' <summary>
    ''' Order 100 keeps this element after the base elements 1 and 2. If the element is missing from
    ''' a file, the initializer's True remains.
    ''' </summary>
    <XmlElement("HeliosSupport", Order:=100)>
    Public Property HeliosSupport As Boolean = True
#End Region
    <XmlIgnore>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs = MyBase.Status()
            msgs.StoreTitled("Entries", Entries.ToString, "Status")
            Return msgs
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetFolder As String = ShowRepository.MUSICSHOW
    Protected Overrides ReadOnly Property TargetSuffix As String = XMLSuffix
    ''' <summary>
    ''' Invoked by the ConfigBase constructor; builds "entry 1 not set" through "entry 8 not set".
    ''' </summary>
    Protected Overrides Sub InitializeNew()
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
        ' Also reached for an unrecognized validatetype, which is reported invalid.
        If Valid = False Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Store(messages)
        End If
        Return Valid
    End Function


End Class
