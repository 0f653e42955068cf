''' <summary>
''' Connects a djslComm client to its own fixed server name over a pipe without waiting for the
''' server, adding no request types; both Initialize overloads supply that name to the inherited
''' overloads.
''' </summary>
Public Class djslComm_Switch
    Inherits djslComm

    Private Const SERVER_NAME As String = "elneTor"

    Public Sub New(diagmode As eDiagMode, Optional realtimelogging As Boolean = False, Optional raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub
    Public Overloads Sub Initialize(ihandle As IntPtr, client_name As String)
        Initialize(ihandle, client_name, SERVER_NAME, False, djslIPC.eIPCType.ptPipe, Nothing)
    End Sub
    Public Overloads Sub Initialize()
        Initialize(SERVER_NAME)
    End Sub

End Class
