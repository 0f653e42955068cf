Imports ixdevio
Imports Xunit

''' <summary>
''' The log server renneFen: started from bin by a real lorvitroClient_Log over the real IPC, and
''' its window driven in process.
''' </summary>
<Collection("renneFen")>
Public Class LogTests

    Friend Shared ReadOnly Bin As String = IO.Path.GetDirectoryName(GetType(lorvitroIPC).Assembly.Location)

    ''' <summary>
    ''' Kills every process running the given program from bin; True when one was running.
    ''' </summary>
    Friend Shared Function Kill(exe As String) As Boolean
        Dim found As Boolean = False
        For Each p In Process.GetProcesses()
            Try
                If IO.File.ReadAllText($"/proc/{p.Id}/cmdline").Contains(IO.Path.Combine(Bin, exe)) Then p.Kill() : found = True
            Catch
            End Try
        Next
        Return found
    End Function

    ''' <summary>
    ''' Pumps the test's message loop until the condition holds or the seconds run out.
    ''' </summary>
    Friend Shared Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim watch = Stopwatch.StartNew()
        While Not condition() AndAlso watch.Elapsed.TotalSeconds < seconds
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return condition()
    End Function

    <Fact>
    Public Sub ClientStartsRenneFenWhichAnswersConfigAndCommandsThenClosesWithoutClients()
        Dim responses As New List(Of String)
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Using form As New Form
            Try
                Dim config As New lorvitroComm_Log.rqConfig("logtest", lorvitroComm_Log.eLogDest.lForm, ShowRepository.MUSICSHOWSUPPORTREPORTS, lorvitroComm_Log.eSaveType.Never, False, True)
                Dim client As New lorvitroClient_Log(form, "logtest", customConfig:=config)
                AddHandler client.comm_message_response, Sub(rs, sender) responses.Add(rs.Message)
                client.Request_Command_Status(True)
                client.Request_Command_Ready(True)
                client.Request_Command_Minimize(True)
                client.Request_Command_ControlMode(True)
                client.Request_Command_Reposition(True)
                Assert.True(WaitFor(Function() responses.Count >= 6, 20), String.Join("|", responses))
                Assert.Equal({"rqconfig received", "request command cStatus received", "request command cReady received", "request command cMinimize received", "request command cControlMode received", "request command cReposition received"}, responses)

                client.Term()
                Assert.True(WaitFor(Function() Not Kill("renneFen.exe"), 10))
            Finally
                Kill("renneFen.exe")
            End Try
        End Using
    End Sub

End Class
