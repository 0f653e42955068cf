Imports System.IO
Imports ixdevio
Imports Xunit

''' <summary>
''' The switch server elneTor on its relay board stand-in (a USBRelay4 keeping its states in the
''' file HIDRELAY_STATE), with a usbrelay4 device and a switch config of two presets in the show data.
''' </summary>
<Collection("renneFen")>
Public Class SwitchTests
    Implements IDisposable

    Private ReadOnly _name As String = "switchtest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Each test gets a new instance, so the device and config entries and the state file are named
    ''' uniquely for that test and cannot collide with leftovers from other runs.
    ''' </summary>
    Private ReadOnly _state As String = Path.Combine(Path.GetTempPath(), _name & ".state")
    ''' <summary>
    ''' Collects every path this test creates so that Dispose can delete them, including entries
    ''' added later by AddDevice.
    ''' </summary>
    Private ReadOnly _files As New List(Of String)

    ''' <summary>
    ''' The environment variables are reset here for every test, so a test that changes
    ''' HIDRELAY_BOARD affects only itself, provided it runs no other panel afterwards.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("HIDRELAY_BOARD", "USBRelay4")
        Environment.SetEnvironmentVariable("HIDRELAY_STATE", _state)
        Dim repo As New ShowRepository()
        Dim devEntry = repo.NewDeviceEntry()
        With devEntry.GetTypedObject(Of Device)()
            .EntityName = _name
            .DeviceType = Device.eDeviceType.usbrelay4
            .Channels.AddChannel(New Device.clsChannels.clsChannel(1, "lamp"))
        End With
        Dim cfgEntry = repo.NewSwitchConfigEntry()
        Dim cfg = cfgEntry.GetTypedObject(Of SwitchConfig)()
        cfg.EntityName = _name
        ' Each tuple is a scene key, the preset name shown on its button, and the cue text. The
        ' three cues are 8-channel cues, even though the device is a usbrelay4.
        For Each p In {(1, "lamps", "Show|1,0,1,0"), (2, "fans", "Show|0,1,1,0"), (3, "first four", "Show|1,1,1,1,0,0,0,0")}
            Dim scene = cfg.SceneList.Scenes.ScenesEntries(p.Item1)
            scene.EntityName = p.Item2
            scene.ShowCues.DeviceCues = {New USBRelay8Cue(p.Item3) With {.Slot = 1}}
        Next
        ' Scene 4 gets no name and a 4-channel cue. Its values 0,0,1,1 turn on relays 3 and 4, so
        ' the board value is 4 + 8 = 12.
        cfg.SceneList.Scenes.ScenesEntries(4).ShowCues.DeviceCues = {New USBRelay4Cue("Show|0,0,1,1") With {.Slot = 1}}
        ' AndAlso skips committing the config when the device commit fails, so the assertion fails
        ' before anything else runs.
        Assert.True(repo.Commit(devEntry) AndAlso repo.Commit(cfgEntry))
        ' The state file is listed even if the board never writes it, so Dispose can attempt its
        ' deletion either way.
        _files.AddRange({devEntry.FullPath, cfgEntry.FullPath, _state})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after each test and removes that test's show entries and state file.
        _files.ForEach(Sub(f) File.Delete(f))
    End Sub

    ''' <summary>Puts one more device of the kind in the show data, for this test only.</summary>
    Private Sub AddDevice(suffix As String, kind As Device.eDeviceType)
        Dim repo As New ShowRepository()
        Dim devEntry = repo.NewDeviceEntry()
        With devEntry.GetTypedObject(Of Device)()
            .EntityName = _name & suffix
            .DeviceType = kind
        End With
        Assert.True(repo.Commit(devEntry))
        ' The extra device's file is recorded so that Dispose removes it along with the rest.
        _files.Add(devEntry.FullPath)
    End Sub

    ''' <summary>The board's relay states as the stand-in keeps them.</summary>
    Private Function Board() As Integer
        ' A file being rewritten reads as -1.
        Dim line = If(File.Exists(_state), File.ReadAllLines(_state).FirstOrDefault(Function(l) l.StartsWith("state=")), "state=0")
        ' A missing file counts as "state=0". A file with no "state=" line leaves line as Nothing,
        ' which fails TryParse and returns -1.
        Dim value As Integer
        ' Substring(6) skips the "state=" prefix, so a line reading "state=5" returns 5.
        Return If(Integer.TryParse(line?.Substring(6), value), value, -1)
    End Function

    Private Shared Function Ctl(Of T As Control)(form As Form, name As String) As T
        ' Find searches nested containers as well. Single throws when the name matches no control
        ' or more than one, so a renamed control fails the test instead of being skipped.
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Runs the job on the panel, shown and connected to the board, then closes it.</summary>
    Private Shared Sub WithPanel(job As Action(Of Form))
        ' Installs a Windows Forms synchronization context on the test thread before the form is
        ' created.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim form As New elneTor.frmelneTor()
        Try
            form.Show()
            ' The job runs only after lblstate shows "open/connected", so every job starts with
            ' the board already connected.
            Assert.True(LogTests.WaitFor(Function() Ctl(Of Label)(form, "lblstate").Text = "open/connected", 15))
            job(form)
        Finally
            ' Closing the form and killing renneFen.exe in Finally means a failed assertion does
            ' not leave the process running for the next test.
            form.Close()
            LogTests.Kill("renneFen.exe")
        End Try
    End Sub

    <Fact>
    Public Sub ClientCuesSceneCommandsAndExitDriveTheServer()
        ' Same synchronization context as in WithPanel, needed here because the client is owned by
        ' a plain form rather than the panel.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Using parent As New Form
            Dim client As New lorvitroClient_Switch(parent)
            Try
                Dim cues As New ShowCues With {.DeviceCues = {New USBRelay4Cue("Show|1,0,1,0") With {.Slot = 1}}}
                ' The server polls for its board after it starts; cues sent before are ignored.
                Assert.True(LogTests.WaitFor(Function()
                                     ' Each outer attempt sends the cues again. Relays 1 and 3 are
                                     ' on for 1,0,1,0, so the board reads 1 + 4 = 5.
                                     client.Request_DeviceCues(cues)
                                     Return LogTests.WaitFor(Function() Board() = 5, 1)
                                 End Function, 30))
                ' An 8-channel cue sent to the 4-relay board still sets it: 0,1,1,0 gives 2 + 4 =
                ' 6.
                Dim scene As New Scenes.ScenesEntry With {.ShowCues = New ShowCues With {.DeviceCues = {New USBRelay8Cue("Show|0,1,1,0") With {.Slot = 1}}}}
                client.Request_Scene(scene)
                Assert.True(LogTests.WaitFor(Function() Board() = 6, 15))
                Dim responses As New List(Of String)
                ' The handler is attached only after the cue and scene steps, so the list holds
                ' only the replies to the five commands that follow.
                AddHandler client.comm_message_response, Sub(rs, sender) responses.Add(rs.Message)
                client.Request_Command_Status(True)
                client.Request_Command_Ready(True)
                client.Request_Command_Minimize(True)
                client.Request_Command_ControlMode(True)
                client.Request_Command_Reposition(True)
                ' The message text joins the replies received so far, so a timeout shows what did
                ' arrive.
                Assert.True(LogTests.WaitFor(Function() responses.Count >= 5, 15), String.Join("|", responses))
                ' The third space-separated word of each reply is the command name. The names are
                ' sorted because the replies may arrive in any order.
                Assert.Equal({"cControlMode", "cMinimize", "cReady", "cReposition", "cStatus"}, responses.Select(Function(r) r.Split(" "c)(2)).OrderBy(Function(c) c))
                client.Request_Command_Exit()
                ' After Exit, the board is expected back at 0.
                Assert.True(LogTests.WaitFor(Function() Board() = 0, 15))
            Finally
                client.Term()
                ' Both processes are killed even on failure, so later tests start without a server
                ' left over from this one.
                LogTests.Kill("elneTor.exe")
                LogTests.Kill("renneFen.exe")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RelayButtonTogglesARelayAndShowsTheReadBack()
        WithPanel(Sub(form)
                      Ctl(Of Button)(form, "R2").PerformClick()
                      ' R2 is the second relay, which gives a board value of 2. The label and the
                      ' button color reflect the value read back from the board.
                      Assert.Equal(2, Board())
                      Assert.Equal("2", Ctl(Of Label)(form, "lblValue").Text)
                      Assert.Equal(Color.LimeGreen, Ctl(Of Button)(form, "R2").BackColor)
                      Ctl(Of Button)(form, "R2").PerformClick()
                      ' A second click on the same button turns the relay off again.
                      Assert.Equal(0, Board())
                  End Sub)
    End Sub

    <Fact>
    Public Sub DeviceResetsTheBoardAndPollsItAgain()
        WithPanel(Sub(form)
                      Ctl(Of Button)(form, "R1").PerformClick()
                      ' lblstate is cleared so that the wait below can only succeed on a fresh
                      ' "open/connected" after the device restart.
                      Ctl(Of Label)(form, "lblstate").Text = ""
                      Ctl(Of Button)(form, "ButtonDevice").PerformClick()
                      Assert.Equal(0, Board())
                      Assert.True(LogTests.WaitFor(Function() Ctl(Of Label)(form, "lblstate").Text = "open/connected", 15))
                      ' Channel 1 of the device was named "lamp" in the constructor, and R1 shows
                      ' that name once the panel reconnects.
                      Assert.Equal("lamp", Ctl(Of Button)(form, "R1").Text)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ConnectTakesAFreshRelayThatDeviceStartsWithoutReset()
        WithPanel(Sub(form)
                      Ctl(Of Button)(form, "R3").PerformClick()
                      Ctl(Of Button)(form, "btnConnect").PerformClick()
                      ' Cleared so the wait below sees the status set by the device restart rather
                      ' than the earlier one.
                      Ctl(Of Label)(form, "lblstate").Text = ""
                      Ctl(Of Button)(form, "ButtonDevice").PerformClick()
                      Assert.True(LogTests.WaitFor(Function() Ctl(Of Label)(form, "lblstate").Text = "open/connected", 15))
                      ' The relay set before Connect survives the device restart, so the board
                      ' still reads 4 for R3.
                      Assert.Equal(4, Board())
                      Assert.Equal(Color.LimeGreen, Ctl(Of Button)(form, "R3").BackColor)
                  End Sub)
    End Sub

    <Fact>
    Public Sub LoadThenPresetSwitchesTheBoard()
        ' A second device of the board's type is in the show data too.
        AddDevice("b", Device.eDeviceType.usbrelay4)
        ' Two usbrelay4 devices now exist in the show data, and the preset must still reach the
        ' board.
        WithPanel(Sub(form)
                      Ctl(Of Button)(form, "Buttonconfigload").PerformClick()
                      ' The button text comes from the scene name stored in the config, so a
                      ' loaded config shows "fans" on button 2.
                      Assert.Equal("fans", Ctl(Of Button)(form, "Buttonscene2").Text)
                      Ctl(Of Button)(form, "Buttonscene2").PerformClick()
                      Assert.Equal(6, Board())
                      ' A 4-channel cue switches the board as an 8-channel one does.
                      Ctl(Of Button)(form, "Buttonscene4").PerformClick()
                      ' 0,0,1,1 gives 4 + 8 = 12, replacing the earlier 6 rather than adding to
                      ' it.
                      Assert.Equal(12, Board())
                  End Sub)
    End Sub

    <Fact>
    Public Sub PresetOfTheFirstFourRelaysLeavesTheOtherFourOffOnAnEightRelayBoard()
        ' The environment is process-wide, so Finally restores USBRelay4 for the rest of this
        ' test's cleanup.
        Environment.SetEnvironmentVariable("HIDRELAY_BOARD", "USBRelay8")
        AddDevice("8", Device.eDeviceType.usbrelay8)
        Try
            WithPanel(Sub(form)
                          Ctl(Of Button)(form, "Buttonconfigload").PerformClick()
                          Ctl(Of Button)(form, "Buttonscene3").PerformClick()
                          ' 1,1,1,1,0,0,0,0 gives 1 + 2 + 4 + 8 = 15, with the upper four relays
                          ' off.
                          Assert.Equal(15, Board())
                      End Sub)
        Finally
            Environment.SetEnvironmentVariable("HIDRELAY_BOARD", "USBRelay4")
        End Try
    End Sub

    <Fact>
    Public Sub DisplayOnlyShowsAPresetWithoutSwitching()
        WithPanel(Sub(form)
                      Ctl(Of Button)(form, "Buttonconfigload").PerformClick()
                      ' In display mode, a preset updates only the panel.
                      Ctl(Of RadioButton)(form, "btnDisplay").Checked = True
                      Ctl(Of Button)(form, "Buttonscene1").PerformClick()
                      ' The board stays at 0, while the panel shows 5 and lights R3 from the
                      ' 1,0,1,0 preset.
                      Assert.Equal(0, Board())
                      Assert.Equal("5", Ctl(Of Label)(form, "lblValue").Text)
                      Assert.Equal(Color.LimeGreen, Ctl(Of Button)(form, "R3").BackColor)
                  End Sub)
    End Sub

    <Fact>
    Public Sub WithoutABoardThePanelShowsNoDevice()
        ' With no board, the panel is used without waiting for a connection.
        Environment.SetEnvironmentVariable("HIDRELAY_BOARD", "none")
        Dim form As New elneTor.frmelneTor()
        Try
            form.Show()
            ' A relay click with no board is ignored; the panel stays.
            Ctl(Of Button)(form, "R1").PerformClick()
            ' The name label and the pink status show that no device was found.
            Assert.Equal("unknown/unknown", Ctl(Of Label)(form, "LblName").Text)
            Assert.Equal(Color.LightPink, Ctl(Of Label)(form, "lblstate").BackColor)
        Finally
            form.Close()
            LogTests.Kill("renneFen.exe")
        End Try
    End Sub

    <Fact>
    Public Sub MinimizeAndReadyButtons()
        WithPanel(Sub(form)
                      Ctl(Of Button)(form, "Buttonm").PerformClick()
                      ' Buttonm minimizes the window. ButtonH then switches to ready mode, which
                      ' clears the title, fixes the border and hides the exit button.
                      Assert.Equal(FormWindowState.Minimized, form.WindowState)
                      Ctl(Of Button)(form, "ButtonH").PerformClick()
                      Assert.Equal("", form.Text)
                      Assert.Equal(FormBorderStyle.FixedDialog, form.FormBorderStyle)
                      Assert.False(Ctl(Of Button)(form, "Buttone").Visible)
                  End Sub)
    End Sub

End Class
