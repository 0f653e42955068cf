Imports ixdevio
Imports Xunit

''' <summary>
''' The countdown server syraLor, started from bin by a real lorvitroClient_CountDown over the real
''' IPC (it starts renneFen for its own log).
''' </summary>
<Collection("renneFen")>
Public Class CountDownTests

    ''' <summary>
    ''' Each test is its own client: a client's receiver keeps its pipe name for the life of the process.
    ''' </summary>
    Private Shared Function Run(suffix As String, test As Action(Of lorvitroClient_CountDown, List(Of String))) As List(Of String)
        Dim responses As New List(Of String)
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Using form As New Form
            Try
                Dim client As New lorvitroClient_CountDown(form, suffix)
                AddHandler client.comm_message_response, Sub(rs, sender) responses.Add(rs.Message)
                test(client, responses)
            Finally
                LogTests.Kill("syraLor.exe")
                LogTests.Kill("renneFen.exe")
            End Try
        End Using
        Return responses
    End Function

    <Fact>
    Public Sub CountDownReachesZeroAndTellsItsClientsTimerExpired()
        Dim responses = Run("countdown", Sub(client, received)
                                client.Request_Command_AppCountDown(1, True)
                                Assert.True(LogTests.WaitFor(Function() received.Contains("timer expired"), 20))
                            End Sub)
        Assert.Equal({"request command cUser received", "timer expired"}, responses)
    End Sub

    <Fact>
    Public Sub SynchronizeReanchorsTheCountDownToTheClientsElapsedTime()
        Run("synchronize", Sub(client, received)
                client.Request_Command_AppCountDown(100, True)
                Assert.True(LogTests.WaitFor(Function() received.Count = 1, 20))
                client.Request_Command_Synchronize(99.5D)
                Assert.True(LogTests.WaitFor(Function() received.Contains("timer expired"), 5))
            End Sub)
    End Sub

End Class
