' Models a camera cue that names a camera and places its picture with a clsLayout. It converts
' between the object and commands such as Show|cameraName,x,y,w,h,drift,zorder. The string
' constructor parses that text and hands the six numbers to clsLayout. CommandString writes the
' same shape back through Layout.CommandString. DisplayScene shortens the camera name for
' DisplayString, and Validate joins the base device check with the layout's own range checks.
Imports System.Xml.Serialization

<XmlRoot("CameraCue")>
Public Class CameraCue
    Inherits ShowCue
    Implements ShowCues.ILayOut

    'Actions
    'CameraDevice|Hide
    'CameraDevice|Show,camera name,x%,y%,w%,h%,drift,zorder
    'CameraDevice|Stop

    Public Const XMLHEADER As String = "CameraCue"

    <XmlElement("CameraName", Order:=1)> Public Property CameraName As String
    <XmlElement("Layout", Order:=2)> Public Property Layout As clsLayout Implements ShowCues.ILayOut.Layout

    Public Sub New()
        MyBase.New()
        CameraName = "undefined"
        Layout = New clsLayout
        DeviceName = "Camera"
    End Sub

    ''' <summary>
    ''' The name and layout are read only when there are at least seven comma fields: the name plus
    ''' six numbers. With fewer, CameraName stays "undefined" and the default layout is kept. Fields
    ''' beyond the seventh are ignored.
    ''' </summary>
    Public Sub New(istr As String)
        Me.New()
        If String.IsNullOrEmpty(istr) Then
            Action = eCueAction.None
            Exit Sub
        End If

        If Not istr.Contains("|"c) Then
            If Not [Enum].TryParse(istr, True, Action) Then
                Action = eCueAction.None
            End If
        Else
            Dim parts() As String = Split(istr, "|")
            If Not [Enum].TryParse(parts(0), True, Action) Then
                Action = eCueAction.None
            End If
            If parts.Length > 1 Then
                If parts(1).Contains(",") Then
                    Dim subparts As String() = Split(parts(1), ",")
                    If subparts.Length >= 7 Then
                        Me.CameraName = subparts(0)
                        Me.Layout = New clsLayout(subparts, 1)
                    End If
                End If
            End If
        End If

    End Sub

    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim str As String = String.Empty
            ' Actions not listed, such as Play, fall through and give an empty string. With
            ' CameraName "Stage" and the default layout, Show gives "Show|Stage,1,1,100,100,0,1",
            ' which the string constructor parses back to the same values.
            Select Case Action
                Case eCueAction.None
                    Return String.Empty
                Case eCueAction.Hide, eCueAction.Stop
                    Return Action.ToString
                Case eCueAction.Show, eCueAction.Ready
                    Return Action.ToString & "|" & CameraName & "," & Layout.CommandString
            End Select
            Return str
        End Get
    End Property

    Public ReadOnly Property DisplayScene As String
        Get
            ' A name of four or more characters keeps its first three characters and its last one,
            ' so "Camera2" becomes "Cam2". Shorter names are used whole.
            DisplayScene = If(CameraName.Length >= 4, CameraName.Substring(0, 3) & CameraName.Substring(CameraName.Length - 1, 1), CameraName)
        End Get
    End Property


    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim scene As String = DisplayScene
            Select Case Action
                Case eCueAction.Ready
                    ' Ready and Show are told apart by the prefix, for example "R-Cam2" and
                    ' "S-Cam2". Hide and Stop show fixed text that does not include the camera.
                    Return "R-" & scene
                Case eCueAction.Show
                    Return "S-" & scene
                Case eCueAction.Hide
                    Return "H-Cam"
                Case eCueAction.Stop
                    Return "P-Cam"
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    <XmlIgnore()>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs As lorvitroMessages = MyBase.Status
            ' CameraName is listed even when empty, and the layout's own status lines follow it.
            msgs.StoreTitled("CameraName", CameraName)
            msgs.Store(Layout.Status)
            Return msgs
        End Get
    End Property

    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim msgs As lorvitroMessages = ValidationMessages(Me.GetType.Name)

        Dim valid As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                valid = True
                If Not MyBase.Validate(eValidateType.Shallow) Then
                    valid = False
                    msgs.Store(lorvitroMessages)
                End If
                ' Both checks run even when the first one fails, so base and layout messages are
                ' reported together.
                If Not Layout.Validate(eValidateType.Shallow) Then
                    valid = False
                    msgs.Store(Layout.lorvitroMessages)
                End If

            Case eValidateType.Deep
                ' Deep validation checks neither the device nor the layout.
                valid = True

        End Select
        If Not valid Then
            lorvitroMessages.Clear()
            lorvitroMessages.Store(msgs)
        End If
        Return valid
    End Function


End Class
