''' <summary>
''' Client for the "welroRix" server; its only request is switching the lights off.
''' </summary>
Public Class lorvitroComm_DMX
    Inherits lorvitroComm
    Private Const SERVER_NAME As String = "welroRix"

    Public Sub New(ByVal diagmode As eDiagMode, Optional ByVal realtimelogging As Boolean = False, Optional ByVal raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub

    Public Overloads Sub Initialize(ihandle As IntPtr, ByVal client_name As String)
        ' Supplies the fixed server name and pipe transport to the base overload alongside the
        ' caller's handle and name.
        Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
    End Sub

    Public Overloads Sub Initialize()
        Initialize(SERVER_NAME)
    End Sub

    Public Sub Request_Command_AppOff(Optional ByVal respreq As Boolean = False)
        ' The command text is the literal "OFF"; eAppCommand.cOff below is not used to build it,
        ' so changing one does not change the other.
        Request_Command_User("OFF", respreq)
    End Sub

    Enum eAppReqType
        rqCommand = 100
    End Enum

    Enum eAppCommand
        cOff = 0
    End Enum

End Class
