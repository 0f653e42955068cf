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
    ''' Kills every process running the given program from bin, and waits until it is gone (a
    ''' dying server would still be found by the next client); True when one was running.
    ''' </summary>
    Friend Shared Function Kill(exe As String) As Boolean
        Dim found As Boolean = False
        For Each p In Process.GetProcesses()
            Try
                If IO.File.ReadAllText($"/proc/{p.Id}/cmdline").Contains(IO.Path.Combine(Bin, exe)) Then p.Kill() : p.WaitForExit() : found = True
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
                ' Each once; back-to-back responses may arrive in another order than sent.
                Assert.Equal({"request command cControlMode received", "request command cMinimize received", "request command cReady received", "request command cReposition received", "request command cStatus received", "rqconfig received"}, responses.OrderBy(Function(r) r, StringComparer.Ordinal))

                client.Term()
                Assert.True(WaitFor(Function() Not Kill("renneFen.exe"), 10))
            Finally
                Kill("renneFen.exe")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A busy client: after a burst of its messages, a command it sends is still taken in and answered.
    ''' </summary>
    <Fact>
    Public Sub CommandAfterABurstOfClientMessagesIsAnswered()
        Dim responses As New List(Of String)
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Using form As New Form
            Try
                Dim config As New lorvitroComm_Log.rqConfig("logtest", lorvitroComm_Log.eLogDest.lForm, ShowRepository.MUSICSHOWSUPPORTREPORTS, lorvitroComm_Log.eSaveType.Never, False, True)
                Dim client As New lorvitroClient_Log(form, "logburst", customConfig:=config)
                AddHandler client.comm_message_response, Sub(rs, sender) responses.Add(rs.Message)
                Assert.True(WaitFor(Function() responses.Count >= 1, 20))
                For i = 1 To 300
                    client.Logit("burst " & i)
                Next
                client.Request_Command_Ready(True)
                Assert.True(WaitFor(Function() responses.Contains("request command cReady received"), 60), String.Join("|", responses))
                client.Term()
            Finally
                Kill("renneFen.exe")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ClientMessagesAreSavedOnExitAsTheClientsConfigSays()
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim logs As String = clsMusicShow.MUSICSHOWLOGS.Replace("\", "/")
        IO.Directory.CreateDirectory(logs)
        Dim text As String = "logtest " & Guid.NewGuid().ToString("N")
        Dim saved As Func(Of String) = Function() IO.Directory.GetFiles(logs, "log_*.csv").FirstOrDefault(Function(f) IO.File.ReadAllText(f).Contains(text))
        Using form As New Form
            Try
                ' renneFen starts with Prompt_If_Error; the client's Force_If_Any is merged in.
                Dim config As New lorvitroComm_Log.rqConfig("logtest", lorvitroComm_Log.eLogDest.lForm, ShowRepository.MUSICSHOWSUPPORTREPORTS, lorvitroComm_Log.eSaveType.Force_If_Any)
                Dim client As New lorvitroClient_Log(form, "logsave", customConfig:=config)
                client.Logit(text, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                client.Request_Command_Exit()
                Assert.True(WaitFor(Function() saved() IsNot Nothing, 20))
                Assert.Contains($"ixdevio_logsave,,{NameOf(ClientMessagesAreSavedOnExitAsTheClientsConfigSays)},,mtNA,msWarn,{text}", IO.File.ReadAllText(saved()))
            Finally
                Kill("renneFen.exe")
                If saved() IsNot Nothing Then IO.File.Delete(saved())
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub WindowFiltersBySourceAndSeverityPausesOpensDetailClearsAndSaves()
        Dim logs As String = clsMusicShow.MUSICSHOWLOGS.Replace("\", "/")
        IO.Directory.CreateDirectory(logs)
        Dim before As String() = IO.Directory.GetFiles(logs)
        Dim dialogs As New List(Of Form)
        Using form As New renneFen.frmrenneFen(), answer As New Timer With {.Interval = 200, .Enabled = True}
            ' Every dialog the window opens is noted and closed, as a person would.
            AddHandler answer.Tick, Sub()
                                        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                            dialogs.Add(dialog)
                                            dialog.Close()
                                        Next
                                    End Sub
            form.Show()
            Dim lines As Func(Of Integer) = Function() form.applog.Lines.Count(Function(l) l <> "")
            Assert.True(WaitFor(Function() lines() > 0, 5))
            ' A message with a line break takes one line, so each line still maps to its message.
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            GetType(renneFen.frmrenneFen).GetMethod("Logit", flags).Invoke(form, {"two" & vbLf & "lines", lorvitroMessage.eSeverity.msInfo, False, "", "", ""})
            Assert.True(WaitFor(Function() form.applog.Text.Contains("two"), 5))
            Assert.Equal(lines(), DirectCast(GetType(renneFen.frmrenneFen).GetField("_lineIndexToMessageMap", flags).GetValue(form), ICollection).Count)
            ' A message picked in the log is let go when the filter changes, as its place was in the old list.
            Dim picked As Func(Of Integer) = Function() CInt(GetType(renneFen.frmrenneFen).GetField("_selectionStartMsgIndex", flags).GetValue(form))
            For Each press In {"OnMouseDown", "OnMouseUp"}
                GetType(Control).GetMethod(press, flags).Invoke(form.applog, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            Next
            Assert.True(picked() >= 0)
            ' Its own lines come from application renneFen, source frmrenneFen.
            form.TextBoxFilter.Text = "rmrenne*"
            Assert.Equal(-1, picked())
            Assert.Equal(0, lines())
            form.TextBoxFilter.Text = "rmrenne"
            Assert.True(lines() > 0)
            form.TextBoxFilter.Text = ""
            form.ButtonIfilt.PerformClick()
            Assert.Equal(0, lines())
            form.ButtonIfilt.PerformClick()
            Assert.True(lines() > 0)

            form.ButtonPause.PerformClick()
            Dim paused As String = form.applog.Text
            form.Buttons.PerformClick()
            Assert.Equal(paused, form.applog.Text)
            form.ButtonPause.PerformClick()
            Assert.NotEqual(paused, form.applog.Text)

            GetType(Control).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.applog, {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
            Assert.IsType(Of renneFen.frmLogDetail)(dialogs.Single())

            form.btnSave.PerformClick()
            Dim csv As String = IO.Directory.GetFiles(logs).Except(before).Single()
            Try
                Assert.Contains($": {Process.GetCurrentProcess().Id}", IO.File.ReadAllText(csv))
            Finally
                IO.File.Delete(csv)
            End Try

            form.Buttonclear.PerformClick()
            Assert.Equal(0, lines())
            form.Close()
        End Using
    End Sub

End Class
