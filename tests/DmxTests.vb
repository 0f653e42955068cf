Imports System.Reflection
Imports ixdevio
Imports welroRix
Imports Xunit

''' <summary>
''' The DMX server's form, driven through its own handlers (as its comm events and buttons call
''' them), with its repositories and ENTTEC interface on the ftd2xx stand-in, whose record shows
''' what went out on the line.
''' </summary>
Public Class DmxTests
    Implements IDisposable

    ''' <summary>
    ''' Six hex characters of a new GUID follow "dmxt_", so each test instance names its own device
    ''' and configs. The pending-file test filters on this prefix to ignore files that other tests
    ''' left.
    ''' </summary>
    Friend ReadOnly name As String = "dmxt_" & Guid.NewGuid().ToString("N").Substring(0, 6)
    ''' <summary>
    ''' Every file this instance creates, kept in creation order and deleted in Dispose. The order
    ''' matters: files(0) is the device entry and files(1) is the config named after it, which
    ''' DMXResetReloadsTheConfigForThePresets edits on disk.
    ''' </summary>
    Private ReadOnly files As New List(Of String)
    ''' <summary>
    ''' A repository of its own, put into the form's private showrepo field so that the form works
    ''' on the repository holding the entries committed here.
    ''' </summary>
    Private ReadOnly repo As New ShowRepository()
    Private ReadOnly form As frmdmx
    ''' <summary>
    ''' Shared by all instances. Sent reads frames from it, and Dispose deletes it so that a later
    ''' test never reads an earlier test's last frame.
    ''' </summary>
    Private Shared ReadOnly Record As String = IO.Path.Combine(IO.Path.GetTempPath(), "ftd2xx-frames.txt")

    Public Sub New()
        Me.New(True)
    End Sub

    ' Without the form: the show data only, with the default DMX config a started welroRix falls back to.
    Friend Sub New(withform As Boolean)
        ' Only the in-process tests need the form. DmxIpcTests passes False because there welroRix
        ' runs as its own process and needs only the show data on disk.
        If withform Then form = New frmdmx()
        Try
            ' The device sits at DMX address 40, which is why the checks read Sent(40, ...).
            AddDevice(name, Device.eDeviceType.dmx, 40)
            ' Scene slot 1 of this config is "warm" with a cue of 10,20,30, the values
            ' Buttonscene1 is expected to send.
            AddConfig(name, "warm", "Play|10,20,30")
            ' The shared music-show config is added only when absent, so an existing one is never
            ' replaced. Its cue also targets this instance's device, because AddConfig always
            ' gives the cue the device name in name.
            If Not repo.ExistsDMXConfigEntry(ShowRepository.MUSICSHOWDMXCONFIG) Then AddConfig(ShowRepository.MUSICSHOWDMXCONFIG, "warm", "Play|10,20,30")
            ' The SD config is content the program reads (and has no save for): written here when absent.
            Dim sdconfig = ShowRepository.MUSICSHOWDMXSD & DMXRepository.clsDMXSD.clsDMXSDConfig.FILENAME & DMXRepository.clsDMXSD.clsDMXSDConfig.XMLSUFFIX
            ' A file goes into files only when it is written here, so an SD config that existed
            ' beforehand is left in place by Dispose.
            If Not IO.File.Exists(sdconfig) Then
                IO.Directory.CreateDirectory(ShowRepository.MUSICSHOWDMXSD)
                ' Call is needed to invoke a method directly on a New expression. With ModeChannel
                ' 1 and ModeValue 200, a dmxsd device at address 60 gets 200 on channel 60, as
                ' IldaSendsTheSDEntryToTheLaser checks.
                Call New DMXRepository.clsDMXSD.clsDMXSDConfig With {.EntityName = DMXRepository.clsDMXSD.clsDMXSDConfig.FILENAME,
                    .ChannelCount = 4, .ModeChannel = 1, .ModeValue = 200, .FolderChannel = 2, .FileChannel = 3}.SaveToXmlFile(sdconfig)
                files.Add(sdconfig)
                ' Rebuild makes the repository pick up the file written outside it.
                repo.Rebuild()
            End If
            ' Without the form, setup ends here: the settings and the reflection below need a form
            ' instance.
            If Not withform Then Return
            ' This is set before Form_Settings and enttec_Init are invoked, so the form starts
            ' with this instance's config.
            welroRix.My.MySettings.Default.DMXConfig = name
            ' Reflection replaces the form's private repository with repo, so the form sees the
            ' device and configs committed above.
            GetType(frmdmx).GetField("showrepo", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, repo)
            ' Settings are applied before the ENTTEC interface is initialised.
            ' InterfaceLabelsShowTheOpenDevice then reads what enttec_Init left in the labels.
            Invoke("Form_Settings")
            Invoke("enttec_Init")
        Catch
            ' A throwing constructor leaves no object for xUnit to dispose. Dispose therefore runs
            ' here to remove the form and the files already written, and the exception is
            ' rethrown.
            Dispose()
            Throw
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then
            ' The interface is terminated before the form that owns it is disposed.
            Invoke("enttec_Term")
            form.Dispose()
        End If
        For Each f In files
            IO.File.Delete(f)
        Next
        ' File.Delete does nothing when the record is absent, so a test that sent no frame still
        ' cleans up.
        IO.File.Delete(Record)
    End Sub

    Private Sub AddDevice(devicename As String, type As Device.eDeviceType, address As Integer)
        Dim entry = repo.NewDeviceEntry()
        entry.GetTypedObject(Of Device)().Create(devicename, 3, type, address)
        Commit(entry)
    End Sub

    Private Sub AddConfig(configname As String, scenename As String, cue As String)
        Dim entry = repo.NewDMXConfigEntry()
        Dim config = entry.GetTypedObject(Of DMXConfig)()
        config.EntityName = configname
        config.DMX = New DMXRepository.clsDMX
        config.SceneList.Scenes.ScenesEntries(1).EntityName = scenename
        ' The cue's device is always this instance's device, whatever configname is, so every
        ' config added here drives the device at address 40.
        config.SceneList.Scenes.ScenesEntries(1).ShowCues.Devicecue_Update(New DMXCue(cue, name))
        Commit(entry)
    End Sub

    Private Sub Commit(entry As ShowRepository.ShowEntry)
        ' The path is recorded only after a successful commit, because a failed Assert throws
        ' first.
        Assert.True(repo.Commit(entry))
        files.Add(entry.FullPath)
    End Sub

    Private Function Invoke(method As String, ParamArray args() As Object) As Object
        ' Public and private instance methods are looked up by name. A name that does not exist
        ' gives Nothing, and the Invoke below then fails with a NullReferenceException.
        Dim m = GetType(frmdmx).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
        ' Parameters not supplied receive Type.Missing, which reflection replaces with their
        ' defaults, so a handler with an optional last parameter can be called with fewer
        ' arguments. Passing more arguments than parameters makes Repeat's count negative, and it
        ' throws.
        Return m.Invoke(form, args.Concat(Enumerable.Repeat(Type.Missing, m.GetParameters.Length - args.Length)).ToArray())
    End Function

    Private Sub Click(button As Control, handler As String)
        ' The button is passed as the sender, as a Click event would pass it.
        Invoke(handler, button, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The channel values of the last whole frame the device received, from the given address on.
    ''' </summary>
    Friend Shared Function Sent(address As Integer, count As Integer, Optional wait As Integer = 600) As String
        ' The sleep comes before the read, giving frames from the call just made time to reach the
        ' record. Callers that poll pass 0.
        Threading.Thread.Sleep(wait)
        If Not IO.File.Exists(Record) Then Return ""
        ' Only a line that splits into exactly 512 comma-separated fields counts. A line still
        ' being written, or a shorter one, is skipped, and the last whole frame wins.
        Dim frame = IO.File.ReadAllLines(Record).LastOrDefault(Function(l) l.Split(","c).Length = 512)
        If frame Is Nothing Then Return ""
        ' Values start after "ch=". For address 40 and count 3, Skip(39).Take(3) gives channels 40
        ' to 42.
        Return String.Join(",", frame.Substring(frame.IndexOf("ch=") + 3).Split(","c).Skip(address - 1).Take(count))
    End Function

    ''' <summary>
    ''' Runs action while a timer answers the modal windows it opens, one step per window.
    ''' </summary>
    Private Shared Sub WithPrompts(action As Action, ParamArray steps() As Func(Of Form, Boolean))
        ' done indexes the next step. A step that returns False is offered the top form again on
        ' the next tick.
        Dim done = 0
        Using timer As New Timer With {.Interval = 150}
            AddHandler timer.Tick, Sub()
                                       ' The form opened last is the one answered. The Timer ticks
                                       ' on the UI thread because the modal dialog opened by
                                       ' action keeps pumping messages.
                                       Dim top = Application.OpenForms.Cast(Of Form).LastOrDefault()
                                       ' Steps are answered strictly in order, and each is used at
                                       ' most once.
                                       If done < steps.Length AndAlso top IsNot Nothing AndAlso steps(done)(top) Then done += 1
                                   End Sub
            timer.Start()
            action()
        End Using
        ' Fails when a window that a step waited for never opened or never matched.
        Assert.Equal(steps.Length, done)
    End Sub

    Private Shared Function Pick(item As String) As Func(Of Form, Boolean)
        Return Function(f)
                   ' Only the form's direct controls are searched, not controls nested in
                   ' containers.
                   Dim list = f.Controls.OfType(Of ListBox).FirstOrDefault()
                   ' Returning False leaves the step waiting, for instance until the list dialog
                   ' becomes the top form.
                   If list Is Nothing OrElse Not list.Items.Contains(item) Then Return False
                   list.SelectedItem = item
                   f.DialogResult = DialogResult.OK
                   Return True
               End Function
    End Function

    <Fact>
    Public Sub InterfaceLabelsShowTheOpenDevice()
        Assert.Equal("Open/Connected", form.LabelStatus.Text)
        Assert.Equal("EN055123", form.LabelSerialNumber.Text)
        Assert.Equal("Open DMX USB", form.LabelDescripton.Text)
    End Sub

    <Fact>
    Public Sub SceneAndDeviceCueRequestsSetTheirChannels()
        Dim scene As New Scenes.ScenesEntry
        scene.ShowCues.Devicecue_Update(New DMXCue("Play|1,2,3", name))
        ' The scene's cue of 1,2,3 lands on channels 40 to 42.
        Invoke("comm_scene_request", New lorvitroComm.rqScene With {.Scene = scene}, "jalmeLor")
        Assert.Equal("1,2,3", Sent(40, 3))

        Dim cues As New ShowCues
        cues.Devicecue_Update(New DMXCue("Play|250,251", name))
        Invoke("comm_devicecues_request", New lorvitroComm.rqDeviceCues With {.DeviceCues = cues}, "jalmeLor")
        ' Only two values are given, and the third channel drops from the earlier 3 to 0, so the
        ' earlier value on that channel is not kept.
        Assert.Equal("250,251,0", Sent(40, 3))
    End Sub

    <Fact>
    Public Sub UserOffClearsTheOutput()
        ' Scene button 1 plays "warm" from this instance's config.
        Click(form.Buttonscene1, "Buttonscene_Click")
        Assert.Equal("10,20,30", Sent(40, 3))
        Invoke("comm_command_request", New lorvitroComm.rqCommand(lorvitroComm.eStdCommand.cUser, "OFF"), "jalmeLor")
        Assert.Equal("0,0,0", Sent(40, 3))
    End Sub

    <Fact>
    Public Sub DMXResetReloadsTheConfigForThePresets()
        ' files(1) is this instance's config XML. Its cue is rewritten on disk from 10,20,30 to
        ' 7,8,9 behind the repository, so only the reset command can bring the new values in.
        IO.File.WriteAllText(files(1), IO.File.ReadAllText(files(1)).Replace("10,20,30", "7,8,9"))
        Invoke("comm_command_request", New lorvitroComm.rqCommand(lorvitroComm.eStdCommand.cResetDMXRepository), "jalmeLor")
        Click(form.Buttonscene1, "Buttonscene_Click")
        Assert.Equal("7,8,9", Sent(40, 3))
    End Sub

    <Fact>
    Public Sub LoadChoosesAConfigAndRelabelsThePresets()
        ' A second config, named name & "b", whose scene slot 1 is "cold" with 5,5,5.
        AddConfig(name & "b", "cold", "Play|5,5,5")
        ' The list dialog opened by the load button is answered by choosing the new config.
        WithPrompts(Sub() Click(form.Buttonconfigload, "Buttonconfigload_Click"), Pick(name & "b"))
        Assert.Equal("cold", form.Buttonscene1.Text)
        Click(form.Buttonscene1, "Buttonscene_Click")
        Assert.Equal("5,5,5", Sent(40, 3))
    End Sub

    <Fact>
    Public Sub IldaSendsTheSDEntryToTheLaser()
        AddDevice(name & "l", Device.eDeviceType.dmxsd, 60)
        ' Backslashes become slashes so the path also works where the slash is the separator.
        Dim ild = IO.Path.Combine(ShowRepository.MUSICSHOWDMXSDSDCARD.Replace("\", "/"), name & ".ild")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(ild))
        IO.File.WriteAllBytes(ild, New Byte(31) {})
        files.Add(ild)
        ' Rebuild picks up the new device and file, and Load_DMXRepository then reloads the form's
        ' DMX data.
        repo.Rebuild()
        Invoke("Load_DMXRepository")
        Dim sd = repo.GetDMXSDConfig(DMXRepository.clsDMXSD.clsDMXSDConfig.FILENAME)
        ' Two list prompts are answered in order: the first with name, the second with the laser
        ' device, name & "l".
        WithPrompts(Sub() Click(form.ButtonILDA, "Buttonilda_Click"), Pick(name), Pick(name & "l"))
        ' The laser sits at address 60, so its mode channel is at 59 + ModeChannel. With the SD
        ' config written in the constructor, that is channel 60 carrying 200.
        Assert.Equal(sd.ModeValue.ToString, Sent(59 + sd.ModeChannel, 1))
    End Sub

    <Fact>
    Public Sub BoardEditGoesOut()
        Dim edit = Function(f As Form)
                       ' The board's private label array is read by reflection. The step waits
                       ' until the array and its 41st entry exist.
                       Dim labels = TryCast(f.GetType.GetField("_channelLabels", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), Label())
                       If labels Is Nothing OrElse labels(40) Is Nothing Then Return False
                       ' labels(40) is channel 41, which is why 77 appears second in Sent(40, 2).
                       ' The click goes through BeginInvoke so that the prompt it opens starts
                       ' after this tick returns True and done moves to the answering step. Called
                       ' directly, the modal loop would start inside the tick while the same step
                       ' was still current.
                       f.BeginInvoke(Sub() f.GetType.GetMethod("ChannelLabel_MouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {labels(40), New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)}))
                       Return True
                   End Function
        Dim answer = Function(f As Form)
                         ' The prompt's first NumericUpDown takes 77.
                         Dim box = f.Controls.OfType(Of NumericUpDown).FirstOrDefault()
                         If box Is Nothing Then Return False
                         box.Value = 77
                         f.DialogResult = DialogResult.OK
                         Return True
                     End Function
        Dim close = Function(f As Form)
                        ' Waits until the board is the top form again, which happens after the
                        ' value prompt has closed.
                        If TypeOf f IsNot cyvoVan.frmDMXBoard Then Return False
                        f.Close()
                        Return True
                    End Function
        ' The first step acts only on the board itself, never on another form that happens to be
        ' on top.
        WithPrompts(Sub() Click(form.btnboard, "btnboard_Click"), Function(f) TypeOf f Is cyvoVan.frmDMXBoard AndAlso edit(f), answer, close)
        Assert.Equal("0,77", Sent(40, 2))
    End Sub

    <Fact>
    Public Sub ReadyAndControlModeCommandsSetTheWindow()
        ' cReady clears the caption and gives the window a dialog border. cControlMode restores
        ' the title and a single border.
        Invoke("comm_command_request", New lorvitroComm.rqCommand(lorvitroComm.eStdCommand.cReady), "jalmeLor")
        Assert.Equal("", form.Text)
        Assert.Equal(FormBorderStyle.FixedDialog, form.FormBorderStyle)
        Invoke("comm_command_request", New lorvitroComm.rqCommand(lorvitroComm.eStdCommand.cControlMode), "jalmeLor")
        Assert.Equal("welroRix", form.Text)
        Assert.Equal(FormBorderStyle.FixedSingle, form.FormBorderStyle)
    End Sub

    <Fact>
    Public Sub PendingSDFilesAreListedByTheirNumbers()
        ' The names are made out of order and with mixed case.
        For Each n In {"F10", "f2", "F1"}
            files.Add(ShowRepository.MUSICSHOWDMXSDPENDING & name & n & ".ild")
            IO.File.WriteAllText(files.Last(), "")
        Next
        ' The expected order is F1, f2, F10: numeric and case-blind, whereas an ordinal sort would
        ' give F1, F10, f2. The StartsWith filter drops pending files that belong to other tests.
        Assert.Equal({name & "F1", name & "f2", name & "F10"}, DMXRepository.Current.dmxsd.GetPendingFileNames().Where(Function(f) f.StartsWith(name)))
    End Sub

End Class

''' <summary>
''' welroRix started from bin by a real DMX client over the real IPC, as the main program starts it.
''' </summary>
Public Class DmxIpcTests

    <Fact>
    Public Sub ClientStartsWelroRixWhichSendsTheSceneAndClearsWhenTheClientLeaves()
        ' Show data only, with no form. owner is the window handed to the client.
        Using data As New DmxTests(False), owner As New Form
            ' A plain context, so the pipe workers report on pool threads: Mono's WindowsFormsSynchronizationContext
            ' posts through one control made on the first thread that used it, which may be another test's.
            Threading.SynchronizationContext.SetSynchronizationContext(New Threading.SynchronizationContext())
            Try
                Dim client As New lorvitroClient_DMX(owner, "dmxtest")
                ' Cues go once welroRix has opened the device, the last step of its start.
                Assert.True(LogTests.WaitFor(Function() DmxTests.Sent(40, 3, 0) <> "", 40))
                Dim scene As New Scenes.ScenesEntry
                scene.ShowCues.Devicecue_Update(New DMXCue("Play|11,22,33", data.name))
                client.Request_Scene(scene)
                ' On failure, the message shows the last frame seen.
                Assert.True(LogTests.WaitFor(Function() DmxTests.Sent(40, 3, 0) = "11,22,33", 10), DmxTests.Sent(40, 3, 0))
                Dim responses As New Concurrent.ConcurrentQueue(Of String)
                ' A concurrent queue is used because responses arrive on pool threads under the
                ' plain context set above.
                AddHandler client.comm_message_response, Sub(rs, sender) responses.Enqueue(rs.Message)
                client.Request_Command_Status(True)
                client.Request_Command_Ready(True)
                client.Request_Command_ResetDMXRepository(True)
                Assert.True(LogTests.WaitFor(Function() responses.Count >= 3, 20), String.Join("|", responses))
                ' The answers are sorted before comparing, because the three need not arrive in
                ' the order they were asked.
                Assert.Equal({"request command cReady received", "request command cResetDMXRepository received", "request command cStatus received"}, responses.OrderBy(Function(r) r))
                ' Ending the client must bring channels 40 to 42 back to 0.
                client.Term()
                Assert.True(LogTests.WaitFor(Function() DmxTests.Sent(40, 3, 0) = "0,0,0", 10))
            Finally
                ' Both processes are killed even when an assertion fails, so neither outlives the
                ' test.
                LogTests.Kill("welroRix.exe")
                LogTests.Kill("renneFen.exe")
            End Try
        End Using
    End Sub

End Class
