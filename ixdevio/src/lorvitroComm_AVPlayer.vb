' Connects over a pipe to one fixed server name and carries camera-control requests in both
' directions. Outgoing, Request_Cameras wraps a clsCameras collection and a response flag in an
' rqCameras XML object and passes it to SendRequest. Incoming, NonStandardRequest decodes the
' packet's AppXML as rqCameras. On success it raises comm_cameras_request with the sender's name;
' on failure it logs the XML diagnostics. Any other packet falls through to the base class's
' handling.
Imports System.ComponentModel
Imports System.Xml.Serialization

Public Class lorvitroComm_AVPlayer
    Inherits lorvitroComm

    Const SERVER_NAME As String = "zenbeMex"

    Public Sub New(ByVal diagmode As eDiagMode, Optional realtimelogging As Boolean = False)
        MyBase.New(diagmode, realtimelogging)
    End Sub

    Public Overloads Sub Initialize(ByVal ihandle As IntPtr, ByVal client_name As String)
        MyBase.Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
    End Sub

    Public Overloads Sub Initialize()
        MyBase.Initialize(SERVER_NAME)
    End Sub


    ''' <summary>
    ''' Subscribers receive the deserialized request together with the source partner's name taken
    ''' from the incoming packet.
    ''' </summary>
    Public Delegate Sub comm_cameras_requestEventHandler(ByVal cameras As lorvitroComm_AVPlayer.rqCameras, ByVal senderName As String)
    Public Event comm_cameras_request As comm_cameras_requestEventHandler


    Public Enum eAppReqType As Integer
        'requests from methods... para1 true = resp request
        rqCameraControl = 101
    End Enum

    ''' <summary>
    ''' This overload builds the rqCameras envelope and then calls the object overload, so both
    ''' paths send through the same SendRequest call.
    ''' </summary>
    Overloads Sub Request_Cameras(ByVal cameras As clsCameras, Optional ByVal respreq As Boolean = False)
        Dim rq As New rqCameras
        With rq
            .Cameras = cameras
            .RespReq = respreq
        End With

        Request_Cameras(rq)
    End Sub

    Overloads Sub Request_Cameras(ByVal rqcameras As rqCameras)
        SendRequest(rqcameras)
    End Sub

    Protected Overrides Sub NonStandardRequest(ByVal packet As lorvitroIPC.Packet)
        Dim [true] As Boolean = True
        ' An empty or whitespace-only payload cannot hold an rqCameras request, so it jumps
        ' straight to base handling without trying to deserialize.
        If String.IsNullOrWhiteSpace(packet.AppXML) Then GoTo NonStandard

        ' Only packets whose indexer reports True for the rqCameras name are decoded here;
        ' everything else goes to the base handler at the NonStandard label.
        If [true] = packet("rqCameras") Then
            Dim rq As New rqCameras
            rq.FromXmlString(packet.AppXML)
            ' On failure the event is not raised; instead an error plus the XMLDiag messages
            ' collected during deserialization are chained and raised through Raise_Messages.
            If rq.XMLState = lorvitroXMLBase.eXmlState.DeserializedSuccess Then
                RaiseEvent comm_cameras_request(rq, packet.SourcePartner.Name)
            Else
                Dim msg As lorvitroMessages = LogMessages("NonStandardRequest")
                msg.Store($"Error: Failed to deserialize rqCameras packet from '{packet.SourcePartner.Name}'.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "NonStandardRequest")
                msg.Chain(rq.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "NonStandardRequest")
                Raise_Messages(msg)
            End If
        Else
NonStandard:
            MyBase.NonStandardRequest(packet)
        End If
    End Sub

    <XmlRoot("rqCameras")>
    Public Class rqCameras
        Inherits lorvitroXMLBase


        ''' <summary>
        ''' Declared Shadows, not Overrides, so it applies only when called through an rqCameras
        ''' reference; it accepts every request.
        ''' </summary>
        Public Shadows Function Validate(ByVal validatetype As eValidateType) As Boolean
            Return True
        End Function


        Public Const XMLHEADER As String = "rqCameras"

        <XmlElement("Cameras", Order:=1)>
        Public Property Cameras As clsCameras

        <XmlElement("RespReq", Order:=2)>
        Public Property RespReq As Boolean = False


        ''' <summary>
        ''' XmlIgnore keeps the request type out of the serialized XML.
        ''' </summary>
        <XmlIgnore()>
        Private _reqtype As eAppReqType = eAppReqType.rqCameraControl

        Public Sub New()
            MyBase.New()

            ' Cameras starts non-null, so a fresh request serializes with an empty collection;
            ' Status still checks for Nothing in case it is reassigned.
            Cameras = New clsCameras

        End Sub

        <XmlIgnore()>
        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get
                'set myself up
                Dim m As lorvitroMessages = StatusMessages("Status")
                'some preliminary info
                m.Source = XMLHEADER
                m.StoreSep(XMLHEADER, "Status")

                If Cameras IsNot Nothing Then
                    m.Chain(Cameras.Status, "Status")
                End If

                Return m
            End Get
        End Property


    End Class

End Class
