''' <summary>
''' Pipe client fixed to solnoVik; it adds no request types or helpers, only connection setup
''' and status.
''' </summary>
Public Class lorvitroComm_Helios
    Inherits lorvitroComm

    ''' <summary>
    ''' The only server name this class uses; both Initialize overloads pass it to the base class.
    ''' </summary>
    Const SERVER_NAME As String = "solnoVik"

    Sub New(ByVal diagmode As eDiagMode, Optional realtimelogging As Boolean = False)
        MyBase.New(diagmode, realtimelogging)
    End Sub

    Public Overloads Sub Initialize()
        MyBase.Initialize(SERVER_NAME)
    End Sub

    ''' <summary>
    ''' The full overload also passes the window handle, client name, False, the pipe IPC type and
    ''' Nothing.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal ihandle As IntPtr, ByVal client_name As String)
        MyBase.Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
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
