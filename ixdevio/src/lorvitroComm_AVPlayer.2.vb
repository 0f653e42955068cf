' Connects to a fixed named-pipe server and exchanges camera settings with it as XML. Outgoing
' settings are wrapped in an rqCameras object and handed to the base SendRequest. Incoming packets
' that the base class leaves unhandled reach OnUnhandledRequest, which deserializes rqCameras
' payloads and raises comm_cameras_request with the sender's name. Anything else, including
' packets with no XML, goes back to the base class. XML errors collected during that call are
' reported afterwards as messages.
Imports System.Xml.Serialization

''' <summary>
''' Client for the "zenbeMex" server; sends camera settings as XML and raises
''' comm_cameras_request for incoming ones.
''' </summary>
Public Class lorvitroComm_AVPlayer
    Inherits lorvitroComm
    Private Const SERVER_NAME As String = "zenbeMex"

    Public Sub New(ByVal diagmode As eDiagMode, Optional ByVal realtimelogging As Boolean = False, Optional ByVal raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub

    Public Overloads Sub Initialize(ihandle As IntPtr, ByVal client_name As String)
        Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
    End Sub

    Public Overloads Sub Initialize()
        Initialize(SERVER_NAME)
    End Sub

    Enum eAppReqType
        rqCameraControl = 101
    End Enum

    Public Event comm_cameras_request(cameras As rqCameras, senderName As String)

    ''' <summary>
    ''' Wraps the settings and the response flag in an rqCameras, then sends it through the other
    ''' overload.
    ''' </summary>
    Public Sub Request_Cameras(cameras As clsCameras, Optional ByVal respreq As Boolean = False)
        Dim cameraReq As New rqCameras With {
            .Cameras = cameras,
            .RespReq = respreq
        }
        Request_Cameras(cameraReq)
    End Sub

    Public Sub Request_Cameras(ByVal rqcameras As rqCameras)
        SendRequest(rqcameras)
    End Sub

    Protected Overrides Sub OnUnhandledRequest(packet As lorvitroIPC.Packet)
        If String.IsNullOrWhiteSpace(packet.AppXML) Then
            MyBase.OnUnhandledRequest(packet)
            Return
        End If

        ' A new lorvitroXML for each packet, so errors from earlier packets are not reported
        ' again.
        Dim dx As New lorvitroXML
        ' Select Case True runs the first Case whose expression is True, so the packet is checked
        ' against request names in order and goes to the base class if none match.
        Select Case True
            Case packet.Request("rqCameras")
                Dim cameraReq = dx.Deserialize(Of rqCameras)(packet.AppXML)
                If cameraReq IsNot Nothing Then
                    RaiseEvent comm_cameras_request(cameraReq, packet.SourcePartner.Name)
                Else
                    Raise_Message(New lorvitroMessage($"Error: Failed to deserialize rqChord packet from '{packet.SourcePartner.Name}'.", lorvitroMessage.eSeverity.msError))
                End If

            Case Else
                MyBase.OnUnhandledRequest(packet)
        End Select

        ' This check runs after the Select, so parser errors are reported even when the event was
        ' already raised or an error message was already sent above.
        If dx.ContainsErrors Then
            Raise_Message(New lorvitroMessage("Warning: Communication packet request deserialization failed inside lorvitroComm_Chord child.", lorvitroMessage.eSeverity.msError))
            For Each msg In dx.Stack(False)
                Raise_Message(New lorvitroMessage($"Inner XML Error: {msg.Message(lorvitroMessage.eMessageFormat.mfMessage)}", lorvitroMessage.eSeverity.msError))
            Next
        End If
    End Sub

    <XmlRoot(rqCameras.XMLHEADER)>
    Public Class rqCameras
        Inherits lorvitroBase

        Public Const XMLHEADER As String = "rqCameras"

        ''' <summary>
        ''' Order fixes Cameras before RespReq in the serialized XML.
        ''' </summary>
        <XmlElement("Cameras", Order:=1)>
        Public Property Cameras As clsCameras

        <XmlElement("RespReq", Order:=2)>
        Property RespReq As Boolean = False

        <XmlIgnore()>
        Private _reqtype As eAppReqType = eAppReqType.rqCameraControl

        <XmlIgnore>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim stk As New lorvitroStack With {
                    .Source = XMLHEADER
                }
                With stk
                    .PushSep(XMLHEADER, lorvitroStack.eSepType.maj)
                    If Cameras IsNot Nothing Then .Push(Cameras.Status, lorvitroMessage.eSeverity.msInfo)
                End With
                Return stk
            End Get
        End Property

        ''' <summary>
        ''' Cameras starts non-null, so a packet that lacks the Cameras element still deserializes
        ''' to an empty collection rather than Nothing.
        ''' </summary>
        Public Sub New()
            Cameras = New clsCameras
        End Sub

    End Class

End Class
