''' <summary>
''' Client for the "syraLor" server; the timer is driven by plain text user commands.
''' </summary>
Public Class lorvitroComm_CountDown
    Inherits lorvitroComm
    ''' <summary>
    ''' Every command is a prefix ending in this separator. Only COUNTDOWN carries a value after it,
    ''' so the others are sent with nothing following the colon.
    ''' </summary>
    Public Const APP_COMMAND_SEP As String = ":"
    Public Const APP_COMMAND_COUNTDOWN As String = "COUNTDOWN:"
    Public Const APP_COMMAND_COUNTUP As String = "COUNTUP:"
    Public Const APP_COMMAND_STOP As String = "STOP:"
    Public Const APP_COMMAND_RESET As String = "RESET:"
    Public Const APP_COMMAND_RESUME As String = "RESUME:"
    Private Const SERVER_NAME As String = "syraLor"
    Public Sub New(ByVal diagmode As eDiagMode, Optional ByVal realtimelogging As Boolean = False, Optional ByVal raiseTypedEvents As Boolean = False)
        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
    End Sub

    Public Overloads Sub Initialize(ihandle As IntPtr, ByVal client_name As String)
        Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
    End Sub

    ''' <summary>
    ''' Initializes client / server connection
    ''' </summary>
    Public Overloads Sub Initialize()
        ' Uses the base overload that takes only a server name, passing this class's fixed name.
        Initialize(SERVER_NAME)
    End Sub

    Public Sub Request_Command_AppCountDown(value As Integer, Optional ByVal respreq As Boolean = False)
        ' The count is appended straight after the prefix, so a value of 30 is sent as
        ' "COUNTDOWN:30" and a negative value keeps its sign, as in "COUNTDOWN:-5".
        Request_Command_User(APP_COMMAND_COUNTDOWN + value.ToString, respreq)
    End Sub

    Public Sub Request_Command_AppCountUp(Optional ByVal respreq As Boolean = False)
        ' Every helper here goes through the base Request_Command_User as plain text and passes
        ' respreq through unchanged.
        Request_Command_User(APP_COMMAND_COUNTUP, respreq)
    End Sub

    Public Sub Request_Command_AppStop(Optional ByVal respreq As Boolean = False)
        Request_Command_User(APP_COMMAND_STOP, respreq)
    End Sub

    Public Sub Request_Command_AppReset(Optional ByVal respreq As Boolean = False)
        Request_Command_User(APP_COMMAND_RESET, respreq)
    End Sub

    Public Sub Request_Command_AppResume(Optional ByVal respreq As Boolean = False)
        Request_Command_User(APP_COMMAND_RESUME, respreq)
    End Sub

    Enum eAppReqType
        rqCommand = 100
        rqTimer = 101
    End Enum

End Class
