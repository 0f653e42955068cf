''' <summary>
''' Pipe client fixed to the welroRix server.
''' </summary>
Public Class lorvitroComm_DMX
    Inherits lorvitroComm

    ''' <summary>
    ''' Every Initialize overload passes this name, so callers cannot point the client at another
    ''' server.
    ''' </summary>
    Const SERVER_NAME As String = "welroRix"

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
    End Enum

    ''' <summary>
    ''' Only cOff is defined, and Request_Command_AppOff sends the literal text "OFF" rather than
    ''' this value.
    ''' </summary>
    Public Enum eAppCommand As Integer

        cOff = 0

    End Enum

    ''' <summary>
    ''' Sends the text command through the base Request_Command_User; respreq asks for a response.
    ''' </summary>
    Public Sub Request_Command_AppOff(Optional respreq As Boolean = False)
        Request_Command_User("OFF", respreq)
    End Sub

    ''' <summary>
    ''' Builds a header with the class name and server name, then chains the base status.
    ''' </summary>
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
