' Describes one scene entity for XML persistence: a name plus a Scenes collection tagged with the
' Scene origin. The constructor seeds both members, and Create adds the starting entries. Status
' assembles a readable report from this object, the base class and the collection. Validate checks
' the base class and the collection, and on failure leaves only the collected issues in this
' object's messages.
Imports System.Xml.Serialization

<XmlRoot("Scene")>
Public Class Scene
    Inherits lorvitroXMLBase
    Public Const XMLHEADER As String = "Scene"
    Public Const XMLSUFFIX As String = ".Scene.xml"

    <XmlElement("EntityName", Order:=1)>
    Public Property EntityName As String

    <XmlElement("Scenes", Order:=2)>
    Public Property Scenes As Scenes

    Public Sub New()
        ' Because XmlSerializer runs this constructor before filling properties, a missing Scenes
        ' element still leaves a non-null collection, which Validate dereferences without a check.
        Me.Scenes = New Scenes With {.Origin = Scenes.eOrigin.Scene}
        Me.EntityName = String.Empty
    End Sub

    <XmlIgnore>
    Public Overrides ReadOnly Property Status() As lorvitroMessages
        Get
            Dim nResult As lorvitroMessages = Me.lorvitroMessages.StatusMessages(Me.GetType.Name, "Status")
            nResult.StoreSep($"{Me.GetType.Name} {Me.EntityName}", "Status")
            nResult.StoreTitled("entityname", Me.EntityName, "Status")
            nResult.Store(MyBase.Status)
            ' A missing or empty collection yields a single "none defined" line instead of
            ' chaining the collection's own report.
            If Me.Scenes Is Nothing OrElse Me.Scenes.Count = 0 Then
                nResult.StoreTitled("scenes", "none defined", "Status")
            Else
                nResult.Chain(Me.Scenes.Status, "Status")
            End If
            Return nResult
        End Get
    End Property

    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim issues As lorvitroMessages = ValidationMessages(Me.GetType.Name)
        Dim nResult As Boolean = False

        ' Both branches run the base and collection checks even when the first fails, so one call
        ' reports both sets of issues; any other value leaves nResult False.
        Select Case validatetype
            Case eValidateType.Shallow
                nResult = True
                If Not MyBase.Validate(eValidateType.Shallow) Then
                    nResult = False
                    ' Copies the messages into issues before they are cleared on failure, so the
                    ' details survive the reset.
                    issues.Store(Me.lorvitroMessages)
                End If
                If Not Me.Scenes.Validate(eValidateType.Shallow) Then
                    nResult = False
                    issues.Store(Me.Scenes.lorvitroMessages)
                End If

            Case eValidateType.Deep
                nResult = True
                If Not MyBase.Validate(eValidateType.Deep) Then
                    nResult = False
                    issues.Store(Me.lorvitroMessages)
                End If
                If Not Me.Scenes.Validate(eValidateType.Deep) Then
                    nResult = False
                    issues.Store(Me.Scenes.lorvitroMessages)
                End If
        End Select
        ' On success the existing messages are left untouched; on failure they are replaced by the
        ' gathered issues.
        If Not nResult Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Store(issues)
        End If
        Return nResult
    End Function

    Public Sub Create()
        ' Adds the entry with Elapsed -3, the same first entry SceneList.Create adds, and the entry at
        ' 0 that the main window's Load sends; existing entries are not cleared first.
        Me.Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = -3})
        Me.Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = 0})
    End Sub

End Class
