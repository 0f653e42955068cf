' Describes a named, ordered list of scenes for XML persistence, with a Length value and a Scenes
' collection tagged with the SceneList origin. Create fills the collection with a setup entry and
' numbered entries. Complete copies the collection's length into Length. Status reports the
' fields, the base state and the collection. Validate depends only on the collection's checks and
' keeps their messages when they fail.
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Logging

<XmlRoot("SceneList")>
Public Class SceneList

    Inherits lorvitroXMLBase

    Public Const XMLHEADER As String = "SceneList"
    Public Const XMLSUFFIX As String = ".SceneList.xml"

    <XmlElement("Length", Order:=1)>
    Public Property Length As Double

    <XmlElement("EntityName", Order:=2)>
    Public Property EntityName As String

    <XmlElement("Scenes", Order:=3)>
    Public Property Scenes As Scenes

    Public Sub New()
        Me.Scenes = New Scenes With {.Origin = Scenes.eOrigin.SceneList}
        Me.EntityName = String.Empty
    End Sub

    ''' <summary>
    ''' Length changes only when this runs; Create and Validate leave it as it was.
    ''' </summary>
    Private Sub Complete()
        Me.Length = Me.Scenes.Length
    End Sub

    ''' <summary>
    ''' With the default length of 6 this adds entries at Elapsed -3, 1, 2, 3, 4, 5, 6, seven calls
    ''' in all. A length of zero or less adds only -3. Unlike Scene.Create, no entry is added at 0.
    ''' </summary>
    Public Sub Create(entityname As String, Optional length As Integer = 6)
        Me.EntityName = entityname
        Me.Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = -3})
        For i As Integer = 1 To length Step +1
            Me.Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = i})
        Next
    End Sub

    <XmlIgnore>
    Public Overrides ReadOnly Property Status() As lorvitroMessages
        Get
            Dim nResult As lorvitroMessages = New lorvitroMessages(Me.GetType.Name)
            nResult.StoreSep($"{Me.GetType.Name} {Me.EntityName}", "Status")
            nResult.StoreTitled("EntityName", Me.EntityName, "Status")
            nResult.StoreTitled("XMLHeader", XMLHEADER, "Status")
            nResult.StoreTitled("Length", Me.Length.ToString, "Status")
            nResult.Chain(MyBase.Status, "Status")
            ' The collection's report is always added here, with no empty check as in
            ' Scene.Status.
            nResult.Store(Me.Scenes.Status)
            Return nResult
        End Get

    End Property

    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim issues As lorvitroMessages = New lorvitroMessages(Me.GetType.Name)
        Dim nResult As Boolean = False

        ' MyBase.Validate is not called, so only the collection's result decides the outcome; any
        ' other value returns False.
        Select Case validatetype
            Case eValidateType.Shallow
                nResult = Me.Scenes.Validate(eValidateType.Shallow)
                If Not nResult Then
                    issues.Store("SceneList validation failed on shallow check.", "Validate")
                    issues.Chain(Me.Scenes.lorvitroMessages, "Validate")
                End If


            Case eValidateType.Deep
                nResult = Me.Scenes.Validate(eValidateType.Deep)
                If Not nResult Then
                    issues.Store("SceneList validation failed on deep check.", "Validate")
                    issues.Chain(Me.Scenes.lorvitroMessages, "Validate")
                End If

        End Select

        ' Failure replaces this object's messages with a summary line followed by the collection's
        ' messages.
        If Not nResult Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Chain(issues, "Validate")
        End If
        Return nResult

    End Function

End Class
