''' <summary>
''' Client for the "solnoVik" server. It only sets up the connection and has no request
''' helpers.
''' </summary>
Public Class lorvitroComm_Helios
    Inherits lorvitroComm
    Private Const SERVER_NAME As String = "solnoVik"

    ''' <summary>
    ''' Public by default, like the other clients' constructors.
    ''' </summary>
    Sub New(ByVal diagmode As eDiagMode, Optional ByVal realtimelogging As Boolean = False, Optional ByVal raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub

    Public Overloads Sub Initialize()
        Initialize(SERVER_NAME)
    End Sub

    Public Overloads Sub Initialize(ihandle As IntPtr, ByVal client_name As String)
        Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
    End Sub

End Class
