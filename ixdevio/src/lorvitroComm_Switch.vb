''' <summary>
''' Pipe client for the server named by SERVER_NAME that adds no requests or events of its own, only
''' fixed-server Initialize overloads and a Status.
''' </summary>
Public Class lorvitroComm_Switch
  Inherits lorvitroComm

#Region "Client Pipe"
  Private Const SERVER_NAME As String = "elneTor"
  Public Sub New(diagmode As eDiagMode, Optional realtimelogging As Boolean = False)
    MyBase.New(diagmode, realtimelogging)
  End Sub
  Public Overloads Sub Initialize(ihandle As IntPtr, client_name As String)
    ' Never waits for the server, because the fourth argument is fixed to False.
    MyBase.Initialize(ihandle, client_name, SERVER_NAME, False, lorvitroIPC.eIPCType.ptPipe, Nothing)
  End Sub
  Public Overloads Sub Initialize()
    Initialize(SERVER_NAME)
  End Sub
#End Region

  Public Shadows ReadOnly Property Status As lorvitroMessages
    Get
      Dim msgs = StatusMessages()
      msgs.Source = Me.GetType.Name
      msgs.StoreSep(Me.GetType.Name)
      msgs.StoreTitled("Server_Name", SERVER_NAME)
      msgs.Chain(MyBase.Status)
      Return msgs
    End Get
  End Property
End Class
