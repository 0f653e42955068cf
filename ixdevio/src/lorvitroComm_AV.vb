''' <summary>
''' Pipe client fixed to the AV player's server (zenbeMex); callers never supply a server name.
''' </summary>
Public Class lorvitroComm_AV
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

    Public Enum eAppReqType As Integer
        'requests from methods... para1 true = resp request
        rqMediaControl = 100
        rqCameraControl = 101
    End Enum

    Shadows ReadOnly Property Status As lorvitroMessages
        Get
            'set myself up
            Dim m As lorvitroMessages = StatusMessages("Status")

            ' No header or server name is stored here, unlike the sibling clients.
            m.Chain(MyBase.Status, "Status")

            Return m
        End Get
    End Property

End Class
