''' <summary>
''' Client for the pipe server named "valreBex"; it adds no request handling of its own.
''' </summary>
Public Class lorvitroComm_AV
    Inherits lorvitroComm
    Private Const SERVER_NAME As String = "valreBex"

    Public Sub New(ByVal diagmode As eDiagMode, Optional ByVal realtimelogging As Boolean = False, Optional ByVal raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub

    Public Overloads Sub Initialize(ihandle As IntPtr, ByVal client_name As String)
        ' Hands the caller's handle and client name to the base overload. It also passes this
        ' class's fixed server name and pipe transport, so callers never supply a server name
        ' themselves.
        Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
    End Sub

    Public Overloads Sub Initialize()
        Initialize(SERVER_NAME)
    End Sub


    Enum eAppReqType
        rqMediaControl = 100
        rqCameraControl = 101
    End Enum

    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rval As New lorvitroStack
            ' The base status is nested as a single info-level entry in a fresh stack rather than
            ' being returned directly.
            rval.Push(MyBase.ChildStatus, lorvitroMessage.eSeverity.msInfo)
            Return rval
        End Get
    End Property

End Class
