''' <summary>
''' Keeps a set of camera descriptions keyed by name plus index, writes them to XML as a flat list
''' of Camera elements, and tracks which cameras are tied to an assignment tag. A camera counts as
''' assigned whenever its Assignment text is non-empty. Assign, UnAssign, Update and
''' MakeAllAvailable all work by changing that one field on cameras already in the dictionary, and
''' the available and unavailable views and the count are recomputed from it on each read. The Add
''' overloads, AddCamera, AddCameras and the CamerasArray setter all keep the first camera seen for
''' a given Key and drop later ones. Enumerating the object yields the dictionary's camera values,
''' and ChildStatus gathers an optional error header plus each camera's status.
''' </summary>
<System.Xml.Serialization.XmlRoot("Cameras")> Public Class clsCameras
    Inherits lorvitroBase
    Implements System.Collections.Generic.IEnumerable(Of clsCamera)


    Public Event Message(message As lorvitroMessage)
    Public Const xmlheader As String = "Cameras"

    <System.Xml.Serialization.XmlIgnore>
    Public Cameras As Dictionary(Of String, clsCamera)

    <System.Xml.Serialization.XmlElement("Camera", Order:=1)>
    Public Property CamerasArray() As clsCamera()
        Get
            ' Cameras is a public field and may be set to Nothing from outside; in that case the
            ' getter returns an empty array instead of failing.
            If Cameras Is Nothing Then
                Return {}
            Else
                Return Cameras.Values.ToArray
            End If
        End Get
        Set(value As clsCamera())
            ' XmlSerializer hands the whole deserialized array to this setter, so the dictionary
            ' is rebuilt from scratch. This relies on Cameras being non-null, which the
            ' constructor guarantees. When the incoming array holds duplicate keys, the first
            ' occurrence is kept.
            Cameras.Clear()
            If value IsNot Nothing Then
                For Each c As clsCamera In value
                    If Not Cameras.ContainsKey(c.Key) Then
                        Cameras.Add(c.Key, c)
                    End If
                Next
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore>
    Public ErrorMessage As String = ""

    <System.Xml.Serialization.XmlIgnore>
    Public InError As Boolean = False

    Public Sub New()
        Cameras = New Dictionary(Of String, clsCamera)
    End Sub

    <System.Xml.Serialization.XmlIgnore>
    Public ReadOnly Property AllAvailable As Dictionary(Of String, clsCamera)
        Get
            ' A new dictionary is built on every read, so callers can add to or remove from it
            ' without touching Cameras, although the camera objects themselves are shared.
            Dim result As New Dictionary(Of String, clsCamera)
            For Each _camera In Cameras
                If Not _camera.Value.Assigned Then
                    result.Add(_camera.Key, _camera.Value)
                End If
            Next
            Return result
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnore>
    Public ReadOnly Property AllUnavailable As Dictionary(Of String, clsCamera)
        Get
            Dim result As New Dictionary(Of String, clsCamera)
            For Each _camera In Cameras
                If _camera.Value.Assigned Then
                    result.Add(_camera.Key, _camera.Value)
                End If
            Next
            Return result
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnore>
    Public ReadOnly Property AvailableCount As Integer
        Get
            ' Uses the same test as AllAvailable but counts matches without building a dictionary.
            Dim result = 0
            For Each _camera In Cameras
                If Not _camera.Value.Assigned Then
                    result += 1
                End If
            Next
            Return result
        End Get
    End Property

    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim result As New lorvitroStack()


            ' The error lines appear only while InError is set; the camera header and per-camera
            ' status are always pushed.
            If InError Then
                result.Push("InError: " + InError.ToString, lorvitroMessage.eSeverity.msInfo)
                result.Push("ErrorMessage: " + ErrorMessage, lorvitroMessage.eSeverity.msInfo)
            End If
            result.Push("< < cameras > >")
            For Each _cam In Cameras
                result.Push(_cam.Value.Status)
            Next
            Return result
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnore>
    Default Public ReadOnly Property ByAssignment(ByVal assignment As String) As clsCamera
        Get
            ' Returns the first camera whose Assignment equals the argument. On a miss it returns
            ' a new blank camera (Index -1, empty Name, unassigned) rather than Nothing, so a null
            ' check cannot detect a miss. Passing an empty string matches the first unassigned
            ' camera.
            For Each C In Cameras
                If assignment = C.Value.Assignment Then
                    Return C.Value
                End If
            Next
            Return New clsCamera()
        End Get
    End Property

    Public Sub Add(obj As Object)
        ' Anything other than a clsCamera, including Nothing, is ignored.
        If TypeOf (obj) Is clsCamera Then
            Me.Add(CType(obj, clsCamera))
        End If
    End Sub
    Public Sub Add(camera As clsCamera)
        If camera IsNot Nothing Then
            AddCamera(camera)
        End If
    End Sub
    Public Sub AddCamera(camera As clsCamera)
        ' There is no null check here, so the caller must pass a real camera; Add(camera) does
        ' that check. A camera whose Key is already present is skipped without notice. For
        ' example, a second "USB Cam" at index 0 (Key "USB Cam0") leaves the first one in place.
        If Not Cameras.ContainsKey(camera.Key) Then
            Cameras.Add(camera.Key, camera)
        End If
    End Sub
    Public Sub AddCameras(cameras As List(Of clsCamera))
        For Each cam In cameras
            AddCamera(cam)
        Next
    End Sub
    Public Sub Assign(cmbval As String, assignment As String)
        ' Compares against the display text built by cmbval, such as "USB Cam (0)". Only the first
        ' match is tagged, and an unmatched value changes nothing.
        For Each m In Cameras
            If m.Value.cmbval = cmbval Then
                m.Value.Assign(assignment)
                Return
            End If
        Next
    End Sub
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of clsCamera) Implements System.Collections.Generic.IEnumerable(Of clsCamera).GetEnumerator
        Return Cameras.Values.GetEnumerator
    End Function

    Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

    Public Sub MakeAllAvailable()
        For Each m In Cameras
            m.Value.Reset()
        Next
    End Sub
    Public Sub Reset(index As Integer)

    End Sub

    Public Sub UnAssign(assignment As String)
        ' Only the first camera carrying this tag is freed; any others with the same tag stay
        ' assigned.
        For Each _camera In Cameras
            If _camera.Value.Assignment = assignment Then
                _camera.Value.Reset()
                Return
            End If
        Next
    End Sub
    Public Sub Update(camera As clsCamera)
        ' An incoming camera with no assignment is ignored. Otherwise every stored camera with the
        ' same Index and Name takes the new tag. Because Key is Name followed by Index, this
        ' normally reaches the single stored entry for that key.
        If camera.Assigned Then
            For Each c In Cameras
                If c.Value.Index = camera.Index AndAlso c.Value.Name = camera.Name Then
                    c.Value.Assignment = camera.Assignment
                End If
            Next
        End If
    End Sub

    <System.Xml.Serialization.XmlType("Camera")>
    Public Class clsCamera
        Inherits lorvitroBase


        <System.Xml.Serialization.XmlElement("Assignment", Order:=1)>
        Public Assignment As String = ""

        <System.Xml.Serialization.XmlElement("CameraType", Order:=2)>
        Public CameraType As eCameraType = eCameraType.Unknown

        <System.Xml.Serialization.XmlElement("DevicePath", Order:=3)>
        Public DevicePath As String = ""

        ''' <summary>
        ''' Index -1 is what a camera keeps when it is built by the parameterless constructor, which
        ''' XML deserialization also uses, and no index is supplied.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("Index", Order:=4)>
        Public Index As Integer = -1

        <System.Xml.Serialization.XmlElement("Name", Order:=5)>
        Public Name As String = ""

        <System.Xml.Serialization.XmlElement("PNPClass", Order:=6)>
        Public PNPClass As String = "unknown"

        Public Event Message(message As lorvitroMessage)

        Public Sub New()
        End Sub

        Public Sub New(deviceid As Integer, devicename As String, cameratype As eCameraType)
            Index = deviceid
            Name = devicename
            Me.CameraType = cameratype
        End Sub
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property Assigned As Boolean
            Get
                ' The empty string is the only marker for a free camera; Reset puts it back.
                Return Assignment <> ""
            End Get
        End Property
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property cmbval As String
            Get
                ' For example, Name "USB Cam" with Index 0 gives "USB Cam (0)", the text Assign
                ' matches against.
                Return Name + " (" + Index.ToString + ")"
            End Get
        End Property
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property Key As String
            Get
                ' Name and Index are joined with no separator, so "USB Cam" with Index 0 becomes
                ' "USB Cam0". This is the dictionary key used to reject duplicates.
                Return Name + Index.ToString
            End Get
        End Property
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property Setting As String
            Get
                ' For example, "USB Cam", 0 and tag "front" give "USB Cam,0,front"; an unassigned
                ' camera ends with a trailing comma.
                Return Name + "," + Index.ToString + "," + Assignment
            End Get
        End Property

        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim result As New lorvitroStack With {
                    .Source = "clsCamera"
                }
                result.Push("Name: " & Me.Name, lorvitroMessage.eSeverity.msInfo)
                result.Push("Index: " + Me.Index.ToString, lorvitroMessage.eSeverity.msInfo)
                result.Push("Key: " + Me.Key, lorvitroMessage.eSeverity.msInfo)
                result.Push("Type: " + Me.CameraType.ToString, lorvitroMessage.eSeverity.msInfo)
                result.Push("Assigned: " + Me.Assigned.ToString, lorvitroMessage.eSeverity.msInfo)
                If Me.Assigned Then
                    result.Push("Assignment: " + Me.Assignment, lorvitroMessage.eSeverity.msInfo)
                End If
                ' PNPClass is reported only for WMI cameras and DevicePath only for AForge ones;
                ' the other types show neither.
                If Me.CameraType = eCameraType.WMI Then
                    result.Push("PNPClass:" + Me.PNPClass, lorvitroMessage.eSeverity.msInfo)
                End If
                If Me.CameraType = eCameraType.AForge Then
                    result.Push("DevicePath:" + Me.DevicePath, lorvitroMessage.eSeverity.msInfo)
                End If
                Return result
            End Get
        End Property

        Public Sub Assign(tag As String)
            Me.Assignment = tag
        End Sub
        Public Sub Reset()
            Me.Assignment = ""
        End Sub
    End Class
    Public Enum eCameraType
        Unknown = 0
        WMI = 1
        DirectShow = 2
        OpenCV = 3
        AForge = 4
    End Enum
End Class
