' Keeps a set of camera descriptions keyed by name plus index, and tracks which camera is given to
' which named role. CamerasArray exposes the Cameras dictionary as an XML-marked array and
' rebuilds the dictionary when it is set. All other members work on the dictionary directly. A
' camera counts as assigned whenever its Assignment text is non-empty, so assigning, unassigning,
' resetting and updating all come down to setting or clearing that one field. Lookups by
' assignment or display value scan the dictionary in order and act on the first match.
Imports System.Xml.Serialization

<XmlRoot("Cameras")>
Public Class clsCameras
    Inherits lorvitroBase
    Implements IEnumerable(Of clsCameras.clsCamera)

    Public Event Message(message As lorvitroMessages.lorvitroMessage)

    Public Sub New()
        Me.Cameras = New Dictionary(Of String, clsCamera)
        Me.ErrorMessage = ""
        Me.InError = False
    End Sub
    Public Const xmlheader As String = "Cameras"
    <XmlElement("Camera", Order:=1)>
    Public Property CamerasArray() As clsCamera()
        Get
            ' Cameras is a public field that outside code can set to Nothing, so the getter falls
            ' back to an empty array instead of failing on Values.
            If Me.Cameras Is Nothing Then Return {}
            Return Me.Cameras.Values.ToArray
        End Get
        Set(value As clsCamera())
            ' Setting the array replaces the whole set rather than merging, and a later camera
            ' whose Key repeats an earlier one is dropped.
            Me.Cameras.Clear()
            If value IsNot Nothing Then
                For Each camera In value
                    If Not Me.Cameras.ContainsKey(camera.Key) Then
                        Me.Cameras.Add(camera.Key, camera)
                    End If
                Next
            End If
        End Set
    End Property
    <XmlIgnore>
    Public Cameras As Dictionary(Of String, clsCamera)
    <XmlIgnore>
    Public ReadOnly Property AllAvailable As Dictionary(Of String, clsCamera)
        Get
            ' The returned dictionary is new on each call, but it holds the same camera objects,
            ' so changing one through it changes the collection too.
            Dim day As New Dictionary(Of String, clsCamera)
            For Each kvp In Me.Cameras
                If Not kvp.Value.Assigned Then
                    day.Add(kvp.Key, kvp.Value)
                End If
            Next

            Return day
        End Get

    End Property
    <XmlIgnore>
    Public ReadOnly Property AllUnavailable As Dictionary(Of String, clsCamera)
        Get
            Dim day As New Dictionary(Of String, clsCamera)
            For Each kvp In Me.Cameras
                If kvp.Value.Assigned Then
                    day.Add(kvp.Key, kvp.Value)
                End If
            Next

            Return day
        End Get

    End Property
    <XmlIgnore>
    Public ReadOnly Property AvailableCount As Integer
        Get
            Dim i As Integer = 0
            For Each camera In Me.Cameras.Values
                If Not camera.Assigned Then
                    i += 1
                End If
            Next camera
            Return i
        End Get
    End Property
    <XmlIgnore>
    Default Public ReadOnly Property ByAssignment(assignment As String) As clsCamera
        Get
            For Each kvp In Me.Cameras
                ' An empty assignment argument matches the first unassigned camera, because
                ' unassigned cameras hold "" as well.
                If assignment = kvp.Value.Assignment Then
                    Return kvp.Value
                End If
            Next
            ' With no match, a blank camera is returned instead of Nothing: it has Assigned False,
            ' Index -1 and Key "-1". Callers must check for this themselves.
            Return New clsCamera
        End Get
    End Property

    <XmlIgnore>
    Public ErrorMessage As String
    <XmlIgnore>
    Public InError As Boolean

    Public Shadows ReadOnly Property Status As lorvitroMessages
        Get
            Dim ret As lorvitroMessages = StatusMessages("Status")
            If Me.InError Then

                ret.Store("InError: " & Me.InError.ToString, "Status")
                ret.Store("ErrorMessage: " & Me.ErrorMessage, "Status")

            End If
            ' The marker line separates the collection's own status lines from the per-camera
            ' lines chained after it.
            ret.Store("< < cameras > >", "Status")

            For Each kvp In Me.Cameras
                ret.Chain(kvp.Value.Status, "Status")
            Next

            Return ret
        End Get
    End Property
    Public Sub Add(camera As clsCamera)
        If Not camera Is Nothing Then
            AddCamera(camera)
        End If
    End Sub
    ''' <summary>
    ''' A value that is not a clsCamera is ignored without error.
    ''' </summary>
    Public Sub Add(obj As Object)
        If TypeOf obj Is clsCamera Then
            Add(CType(obj, clsCamera))
        End If
    End Sub
    Public Sub AddCamera(camera As clsCamera)

        ' Duplicates by Key are skipped, so the first camera added wins. For example, Name "Cam"
        ' with Index 1 gives Key "Cam1".
        If Not Me.Cameras.ContainsKey(camera.Key) Then
            Me.Cameras.Add(camera.Key, camera)
        End If

    End Sub
    Public Sub AddCameras(cameras As List(Of clsCamera))
        For Each camera In cameras
            Me.AddCamera(camera)
        Next

    End Sub
    Public Sub Assign(cmbval As String, assignment As String)
        For Each kvp In Me.Cameras
            ' The display value has the form "Cam (1)" for Name "Cam" and Index 1. Only the first
            ' matching camera is assigned.
            If kvp.Value.cmbval = cmbval Then
                kvp.Value.Assign(assignment)
                Return
            End If
        Next

    End Sub
    Public Function GetEnumerator() As IEnumerator(Of clsCamera) Implements IEnumerable(Of clsCamera).GetEnumerator
        Return Me.Cameras.Values.GetEnumerator
    End Function
    Private Function GetIEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function
    Public Sub MakeAllAvailable()
        For Each kvp In Me.Cameras
            kvp.Value.Reset()
        Next

    End Sub
    Public Sub Reset(index As Integer)

    End Sub
    Public Sub UnAssign(assignment As String)
        For Each kvp In Me.Cameras
            ' Only the first camera holding this assignment is cleared. Any others with the same
            ' assignment keep it.
            If kvp.Value.Assignment = assignment Then
                kvp.Value.Reset()
                Return
            End If
        Next
    End Sub
    Public Sub Update(camera As clsCamera)
        ' An incoming camera with no assignment changes nothing, so Update never clears an
        ' assignment. Every stored camera with the same Index and Name takes the new value.
        If camera.Assigned Then
            For Each kvp In Me.Cameras
                If kvp.Value.Index = camera.Index AndAlso kvp.Value.Name = camera.Name Then
                    kvp.Value.Assignment = camera.Assignment
                End If
            Next
        End If
    End Sub

    <XmlRoot("Camera")>
    Public Class clsCamera
        Inherits lorvitroBase

        Public Sub New()
        End Sub
        ''' <summary>
        ''' The other fields keep their declared defaults: empty Assignment and DevicePath, and
        ''' PNPClass "unknown".
        ''' </summary>
        Public Sub New(deviceid As Integer, devicename As String, cameratype As eCameraType)
            Me.Index = deviceid
            Me.Name = devicename
            Me.CameraType = cameratype
        End Sub

        <XmlElement("Assignment", Order:=1)>
        Public Assignment As String = ""
        <XmlIgnore>
        Public ReadOnly Property Assigned As Boolean
            Get
                ' Assignment is the only state behind Assigned, so Assign and Reset are the sole
                ' switches between available and unavailable.
                Return Me.Assignment <> ""
            End Get
        End Property
        <XmlElement("CameraType", Order:=2)>
        Public CameraType As eCameraType = eCameraType.Unknown
        <XmlIgnore>
        Public ReadOnly Property cmbval As String
            Get
                Return Me.Name & " (" & Me.Index.ToString & ")"
            End Get
        End Property
        <XmlElement("DevicePath", Order:=3)>
        Public DevicePath As String = ""
        <XmlElement("Index", Order:=4)>
        Public Index As Integer = -1

        <XmlIgnore>
        Public ReadOnly Property Key As String
            Get
                ' Name and Index are joined without a separator. This string is the key used by
                ' the collection's dictionary.
                Return Me.Name & Me.Index.ToString
            End Get
        End Property
        <XmlElement("Name", Order:=5)>
        Public Name As String = ""
        <XmlIgnore>
        Public ReadOnly Property Setting As String
            Get
                ' Gives "Cam,1,front" for an assigned camera and "Cam,1," for an unassigned one.
                Return Me.Name & "," & Me.Index.ToString & "," & Me.Assignment
            End Get
        End Property
        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get
                Dim ret As lorvitroMessages = StatusMessages("Status")
                ret.Source = "clsCamera"

                ret.Store("Name: " & Me.Name, "Status")
                ret.Store("Index: " & Me.Index.ToString, "Status")
                ret.Store("Key: " & Me.Key, "Status")
                ret.Store("Type: " & Me.CameraType.ToString, "Status")
                ret.Store("Assigned: " & Me.Assigned.ToString, "Status")
                If Me.Assigned Then
                    ret.Store("Assignment: " & Me.Assignment, "Status")
                End If
                ' PNPClass appears only for WMI cameras and DevicePath only for AForge cameras.
                ' Other types show just the common lines.
                If Me.CameraType = eCameraType.WMI Then
                    ret.Store("PNPClass:" & Me.PNPClass, "Status")
                End If
                If Me.CameraType = eCameraType.AForge Then
                    ret.Store("DevicePath:" & Me.DevicePath, "Status")
                End If

                Return ret
            End Get
        End Property
        <XmlElement("PNPClass", Order:=6)>
        Public PNPClass As String = "unknown"
        Public Event Message(message As lorvitroMessages.lorvitroMessage)

        Public Sub Assign(tag As String)
            ' This overwrites any previous assignment without checking whether another camera
            ' already holds the tag. An empty tag leaves the camera unassigned.
            Me.Assignment = tag

        End Sub

        Public Sub Reset()
            Me.Assignment = ""
        End Sub

    End Class
    Public Enum eCameraType
        ''' <summary>
        ''' Unknown is the default for a camera built without a type.
        ''' </summary>
        Unknown = 0
        WMI = 1
        DirectShow = 2
        OpenCV = 3
        AForge = 4
    End Enum

End Class
