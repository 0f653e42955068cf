' Defines a scene that is serialized to XML as a "Scene" element holding a Name followed by a
' nested clsScenes collection. The constructor tags that collection as scene-owned. ChildStatus
' reports the name, the file once loaded, and the collection's status. OnValidate gathers the
' collection's problems into a local stack and adds them to the caller's stack only when there are
' any.
Option Explicit On
Option Compare Binary
Option Infer Off
Option Strict On

Imports System.Xml.Serialization

<XmlType("Scene")>
Partial Public Class clsScene
  Inherits lorvitroBase

  Public Const XMLHEADER As String = "Scene"
  Public Const XMLSUFFIX As String = ".Scene.xml"

  <XmlElement("Name", Order:=1)>
  Public Property Name As String

  <XmlElement("Scenes", Order:=2)>
  Public Property Scenes As clsScenes

  Public Sub New()
    ' Building the collection here lets Create call Scene_Update without a null check.
    Scenes = New clsScenes With {.Origin = clsScenes.eOrigin.Scene}
    Name = String.Empty
  End Sub

  Public Overrides ReadOnly Property ChildStatus As lorvitroStack
    Get
      Dim stack As New lorvitroStack
      stack.PushStatus("title", Name, 21)
      ' The XML file path is reported only after the object has been loaded.
      If IsLoaded Then stack.PushStatus("xmlfile", XMLFile, 21)
      If Scenes IsNot Nothing Then stack.Push(Scenes.Status, lorvitroMessage.eSeverity.msInfo)
      Return stack
    End Get
  End Property

  Public Sub Create()
    Scenes.Scene_Update(New clsScenes.clsScenesEntry With {.Elapsed = -3})
  End Sub

  Protected Overrides Sub OnValidate(ByRef validatestack As lorvitroStack)
    Dim stack As New lorvitroStack
    If Scenes IsNot Nothing Then
      If Scenes.IsValid = False Then
        stack.Push(Scenes.Stack, lorvitroMessage.eSeverity.msInfo)
      End If
    Else
      stack.Push("Scenes is nothing", lorvitroMessage.eSeverity.msError)
    End If

    ' A valid scene adds nothing, not even the separator, to validatestack.
    If stack.AddCount > 0 Then
      validatestack.PushSep($"{XMLHEADER} name:{Name}", lorvitroStack.eSepType.maj)
      validatestack.Push(stack, lorvitroMessage.eSeverity.msInfo)
    End If

  End Sub

End Class
