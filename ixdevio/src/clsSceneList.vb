' Defines a scene list serialized as the XML root "SceneList", with elements in the order Length,
' Name, Scenes. The constructor tags its clsScenes collection as list-owned. Create seeds that
' collection with entries. OnValidate reports collection problems to the caller's stack under a
' separator, only when any exist.
Imports System.Xml.Serialization

<XmlRoot("SceneList")>
Public Class clsSceneList : Inherits lorvitroBase


  Public Const XMLHEADER As String = "SceneList"
  Public Const XMLSUFFIX As String = ".SceneList.xml"

  Public Sub New()
    Scenes = New clsScenes With {.Origin = clsScenes.eOrigin.SceneList}
    Name = String.Empty
  End Sub

  Public Overrides ReadOnly Property ChildStatus As lorvitroStack
    Get
      Dim stack As New lorvitroStack

      If Scenes IsNot Nothing Then stack.Push(Scenes.Status, lorvitroMessage.eSeverity.msInfo)
      Return stack
    End Get
  End Property

  Private Sub Complete()
    ' Copies the collection's length into the serialized Length property so the two agree.
    Length = Scenes.Length
  End Sub

  ''' <summary>
  ''' With the default of 6, Scene_Update receives seven entries: Elapsed -3, then 1 through 6. A
  ''' length of 0 or less leaves only the -3 entry, because the loop does not run.
  ''' </summary>
  Public Sub Create(Optional length As Integer = 6)
    Scenes.Scene_Update(New clsScenes.clsScenesEntry With {.Elapsed = -3})
    For x1 As Integer = 1 To length
      Scenes.Scene_Update(New clsScenes.clsScenesEntry With {.Elapsed = x1})
    Next
  End Sub

  <XmlElement("Length", Order:=1)> Public Property Length As Double


  <XmlElement("Name", Order:=2)> Public Property Name As String


  <XmlElement("Scenes", Order:=3)> Public Property Scenes As clsScenes


  Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
    Dim stack As New lorvitroStack
    If Scenes IsNot Nothing Then
      If Scenes.IsValid = False Then stack.Push(Scenes.Stack, lorvitroMessage.eSeverity.msInfo)
    Else
      stack.Push("Scenes is nothing", lorvitroMessage.eSeverity.msError)
    End If
    If stack.AddCount > 0 Then
      ' Unlike clsScene, the separator carries only the header, not the name.
      validatestack.PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
      validatestack.Push(stack, lorvitroMessage.eSeverity.msInfo)
    End If
  End Sub

End Class
