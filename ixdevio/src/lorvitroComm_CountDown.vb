''' <summary>
''' Pipe client bound to one fixed server that runs a count timer; its whole job is to turn timer
''' commands into text commands sent through the base Request_Command_User. Each command is a
''' keyword ending in the ":" separator. Only the countdown command appends an argument, the integer
''' value, so 90 becomes "COUNTDOWN:90", while count-up, stop, reset and resume send the bare
''' keyword. Every helper passes the optional response-request flag through unchanged. Both
''' Initialize overloads supply the fixed server name, and the longer one also passes a handle,
''' client name and the pipe IPC type.
''' </summary>
Public Class lorvitroComm_CountDown
    Inherits lorvitroComm

    Const SERVER_NAME As String = "syraLor"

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
        rqCommand = 100
        rqTimer = 101
    End Enum

    Public Const APP_COMMAND_SEP As String = ":"
    Public Const APP_COMMAND_COUNTDOWN As String = "COUNTDOWN:"
    Public Const APP_COMMAND_COUNTUP As String = "COUNTUP:"
    Public Const APP_COMMAND_STOP As String = "STOP:"
    Public Const APP_COMMAND_RESET As String = "RESET:"
    Public Const APP_COMMAND_RESUME As String = "RESUME:"

    Public Sub Request_Command_AppCountDown(ByVal value As Integer, Optional respreq As Boolean = False)
        Request_Command_User(APP_COMMAND_COUNTDOWN & value.ToString, respreq)
    End Sub

    Public Sub Request_Command_AppCountUp(Optional respreq As Boolean = False)
        Request_Command_User(APP_COMMAND_COUNTUP, respreq)
    End Sub

    Public Sub Request_Command_AppStop(Optional respreq As Boolean = False)
        Request_Command_User(APP_COMMAND_STOP, respreq)
    End Sub

    Public Sub Request_Command_AppReset(Optional respreq As Boolean = False)
        Request_Command_User(APP_COMMAND_RESET, respreq)
    End Sub

    Public Sub Request_Command_AppResume(Optional respreq As Boolean = False)
        Request_Command_User(APP_COMMAND_RESUME, respreq)
    End Sub

    Shadows ReadOnly Property Status As lorvitroMessages

        Get
            Dim m As lorvitroMessages = StatusMessages("Status")

            m.Source = Me.GetType.Name
            m.StoreSep(Me.GetType.Name, "Status")
            m.StoreTitled("Server_Name", SERVER_NAME, "Status")

            m.Chain(MyBase.Status, "Status")

            Return m

        End Get

    End Property

End Class
