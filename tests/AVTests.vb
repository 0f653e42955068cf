Imports System.Reflection
Imports ixdevio
Imports NAudio.Wave
Imports Xunit

''' <summary>
''' The AV player (zenbeMex's frmAVPlayer) created and driven through the handlers its comm layer
''' calls, with media written into the show folder; and the main program's AV client starting the
''' real player process and getting its rsMedia back.
''' </summary>
Public Class AVTests
    Implements IDisposable

    ''' <summary>
    ''' Six hex digits from a fresh GUID, so the files this test writes and the player process it
    ''' starts can be told apart from those of other tests and runs.
    ''' </summary>
    Private ReadOnly tag As String = "avtest_" & Guid.NewGuid().ToString("N").Substring(0, 6)
    ''' <summary>
    ''' Every path handed out by ShowFile is recorded here, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly made As New List(Of String)
    Private player As zenbeMex.frmAVPlayer

    ''' <summary>
    ''' Backslashes become forward slashes before the folder is created and the path is combined, so
    ''' a show folder written with Windows separators also works where "/" is the separator. The
    ''' path is recorded before anything is written, and File.Delete does not throw for a missing
    ''' file, so cleanup still runs if the write fails.
    ''' </summary>
    Private Function ShowFile(folder As String, name As String) As String
        IO.Directory.CreateDirectory(folder.Replace("\"c, "/"c))
        Dim path As String = IO.Path.Combine(folder.Replace("\"c, "/"c), name)
        made.Add(path)
        Return path
    End Function

    ''' <summary>
    ''' Writes a 32x24 PNG filled with one color; since every pixel matches, reading any pixel of
    ''' the shown image tells which still is on screen.
    ''' </summary>
    Private Sub Still(name As String, color As Color)
        Using bmp As New Bitmap(32, 24), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(color)
            bmp.Save(ShowFile(ShowRepository.MUSICSHOWAV, name & ".png"))
        End Using
    End Sub

    ''' <summary>
    ''' The 300 ms pump lets the form's load and first paint run before any cue arrives.
    ''' </summary>
    Private Sub Open()
        player = New zenbeMex.frmAVPlayer()
        player.Show()
        Pump(300)
    End Sub

    ''' <summary>
    ''' Calls the player's private request handler directly, with "tests" as the second argument,
    ''' instead of going through IPC; the 200 ms pump lets any UI work the handler posts finish
    ''' before the caller asserts.
    ''' </summary>
    Private Sub Send(ParamArray cues As ShowCue())
        Dim rq As New lorvitroComm.rqDeviceCues With {.DeviceCues = New ShowCues With {.DeviceCues = cues}}
        Handler("comm_devicecues_request").Invoke(player, {rq, "tests"})
        Pump(200)
    End Sub

    ''' <summary>
    ''' GetMethod returns Nothing when no such private instance method exists, and the Invoke in the
    ''' callers then throws.
    ''' </summary>
    Private Shared Function Handler(name As String) As MethodInfo
        Return GetType(zenbeMex.frmAVPlayer).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    ''' <summary>
    ''' Looks up a direct child control by its Name; a control nested inside another container is
    ''' not found this way.
    ''' </summary>
    Private Function Part(name As String) As Control
        Return player.Controls(name)
    End Function

    ''' <summary>
    ''' Runs the message loop in 10 ms steps until ms have passed or done returns True. Example:
    ''' Pump(1000, Function() output.Visible) returns as soon as the camera output shows, and after
    ''' about 1 s at most.
    ''' </summary>
    Private Shared Sub Pump(ms As Integer, Optional done As Func(Of Boolean) = Nothing)
        Dim clock = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop Until clock.ElapsedMilliseconds >= ms OrElse (done IsNot Nothing AndAlso done())
    End Sub

    ''' <summary>
    ''' The exit test has already disposed the player, so Close is called only if the form is still
    ''' open; the pump lets the close finish before the files it may hold are deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If player IsNot Nothing AndAlso Not player.IsDisposed Then player.Close()
        Pump(200)
        For Each path In made
            IO.File.Delete(path)
        Next
    End Sub

    <Fact>
    Public Sub StillShowsInItsLayoutBoxAndRemoveHidesIt()
        Still(tag, Color.Red)
        Open()
        Send(New StillCue With {.Action = ShowCue.eCueAction.Show, .File = tag, .Layout = New clsLayout(New Point(10, 20), New Size(50, 40), 0, 1)})
        Dim box = Part("imgstill")
        Assert.True(box.Visible)
        ' The layout numbers are read as percentages of the form, so (10, 20) with size (50, 40)
        ' on an 800x600 form gives a box at (80, 120) sized 400x240.
        Assert.Equal(New Rectangle(CInt(player.Width * 0.1), CInt(player.Height * 0.2), CInt(player.Width * 0.5), CInt(player.Height * 0.4)), box.Bounds)
        Send(New StillCue With {.Action = ShowCue.eCueAction.Hide})
        Assert.False(box.Visible)
    End Sub

    <Fact>
    Public Sub SlideShowShowsEachStillForItsDurationLoopsAndStops()
        Still(tag & "a", Color.Red)
        Still(tag & "b", Color.Blue)
        Dim show As New clsSlideShowEngine.SlideShow With {.EntityName = tag}
        show.Slides.Add(New clsSlideShowEngine.SlideShow.clsSlide With {.Still = tag & "a", .Duration = 1})
        show.Slides.Add(New clsSlideShowEngine.SlideShow.clsSlide With {.Still = tag & "b", .Duration = 1})
        ' The slide show is saved under the tag into the slide-show folder so that the cue's File
        ' can name it.
        show.SaveToXmlFile(ShowFile(ShowRepository.MUSICSHOWSLIDESHOWS, tag & clsSlideShowEngine.SlideShow.XMLSUFFIX))
        Open()
        Dim slides = DirectCast(Part("pbSlides"), PictureBox)
        Dim shown As Func(Of Color) = Function() DirectCast(slides.Image, Bitmap).GetPixel(0, 0)
        Send(New SlideCue With {.Action = ShowCue.eCueAction.Loop, .File = tag})
        Assert.True(slides.Visible)
        ' Red first, blue after 1.1 s, red again after 2.1 s: each slide lasts its 1 s and the
        ' show starts over after the last one.
        Assert.Equal(Color.Red.ToArgb, shown().ToArgb)
        Pump(1100)
        Assert.Equal(Color.Blue.ToArgb, shown().ToArgb)
        Pump(1000)
        Assert.Equal(Color.Red.ToArgb, shown().ToArgb)
        Send(New SlideCue With {.Action = ShowCue.eCueAction.Stop})
        Assert.False(slides.Visible)
    End Sub

    ''' <summary>
    ''' The sound output is the WaveOutEvent stand-in, which keeps what it is sent in its record.
    ''' </summary>
    <Fact>
    Public Sub AudioPlaysAtItsVolumeLoopsAndStops()
        ' 8 kHz, 16-bit mono: 4000 samples is half a second of a square wave at ±0.8 with a
        ' 20-sample period.
        Dim format As New WaveFormat(8000, 16, 1)
        Using w As New WaveFileWriter(ShowFile(ShowRepository.MUSICSHOWAV, tag & ".wav"), format)
            For i = 1 To 4000
                w.WriteSample(If(i Mod 20 < 10, 0.8F, -0.8F))
            Next
        End Using
        Dim record As Func(Of Single()) = Function()
                                              ' FileShare.ReadWrite lets the record be read while
                                              ' the output still holds it open for writing.
                                              Using fs As New IO.FileStream(NAudio.Wave.WaveOutEvent.Record, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite), r As New WaveFileReader(fs)
                                                  Dim samples(CInt(r.SampleCount) - 1) As Single
                                                  r.ToSampleProvider().Read(samples, 0, samples.Length)
                                                  Return samples
                                              End Using
                                          End Function
        Open()
        Send(New AudioCue With {.Action = ShowCue.eCueAction.Play, .File = tag, .Volume = 50})
        Pump(300)
        ' Volume 50 halves the 0.8 peak to 0.4; the range allows for 16-bit rounding.
        Assert.InRange(record().Max(), 0.39F, 0.41F)
        Send(New AudioCue With {.Action = ShowCue.eCueAction.Loop, .File = tag, .Volume = 100})
        Pump(1300)
        ' After 1.3 s of a 0.5 s file, more than 4000 samples can only come from playing it again.
        Assert.True(record().Length > 4000, "looping plays the file again")
        Send(New AudioCue With {.Action = ShowCue.eCueAction.Stop})
        Dim stopped As Integer = record().Length
        Pump(400)
        ' The same length 400 ms after Stop shows that nothing more was written.
        Assert.Equal(stopped, record().Length)
    End Sub

    <Fact>
    Public Sub CameraFoundAtStartShowsThenRqCamerasReassignsIt()
        Open()
        Dim output = DirectCast(Part("pbCameraOutput"), PictureBox)
        ' The camera found at start is Camera1, with no request.
        Send(New CameraCue With {.Action = ShowCue.eCueAction.Show, .CameraName = "Camera1"})
        Pump(1000, Function() output.Visible)
        Assert.True(output.Visible)
        Send(New CameraCue With {.Action = ShowCue.eCueAction.Hide, .CameraName = "Camera1"})
        ' A request's list replaces that one: the same camera as Camera2.
        Dim cameras As New clsCameras
        ' The list is built from the cameras found at run time, and the first one is given the
        ' name Camera2, so the request renames the same device.
        cameras.AddCameras(clsAFVideo.AvailableCameras)
        cameras.Assign(cameras.First.cmbval, "Camera2")
        Handler("comm_cameras_request").Invoke(player, {New lorvitroComm_AVPlayer.rqCameras With {.Cameras = cameras}, "tests"})
        Send(New CameraCue With {.Action = ShowCue.eCueAction.Ready, .CameraName = "Camera2"})
        Pump(1000, Function() output.Image IsNot Nothing)
        ' Ready fetches an image but keeps the output hidden until Show.
        Assert.False(output.Visible)
        Assert.NotNull(output.Image)
        Send(New CameraCue With {.Action = ShowCue.eCueAction.Show, .CameraName = "Camera2"})
        Assert.True(output.Visible)
        Send(New CameraCue With {.Action = ShowCue.eCueAction.Hide, .CameraName = "Camera2"})
        Assert.False(output.Visible)
        ' Hide also clears the image, not just the visibility.
        Assert.Null(output.Image)
    End Sub

    <Fact>
    Public Sub MediaPlayerStagesPlaysPausesAndIsRemoved()
        ' An empty file is enough: the checks cover the player's state, not what it plays.
        IO.File.WriteAllBytes(ShowFile(ShowRepository.MUSICSHOWAV, tag & ".wmv"), {})
        Open()
        Dim wmp = DirectCast(Part("WMP"), AxWMPLib.AxWindowsMediaPlayer)
        Send(New WMPCue With {.Action = ShowCue.eCueAction.Load, .File = tag, .Volume = 30})
        Assert.Equal(tag, wmp.currentMedia.name)
        ' Load stages the media without playing it or showing the player.
        Assert.Equal(WMPLib.WMPPlayState.wmppsReady, wmp.playState)
        Assert.False(wmp.Visible)
        Assert.Equal(30, wmp.settings.volume)
        Send(New WMPCue With {.Action = ShowCue.eCueAction.Loop, .File = tag, .Volume = 30})
        Assert.True(wmp.Visible)
        Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, wmp.playState)
        Assert.True(wmp.settings.getMode("loop"))
        Send(New WMPCue With {.Action = ShowCue.eCueAction.Pause, .Volume = 30})
        Assert.Equal(WMPLib.WMPPlayState.wmppsPaused, wmp.playState)
        ' Hide both hides and stops the media player.
        Send(New WMPCue With {.Action = ShowCue.eCueAction.Hide})
        Assert.False(wmp.Visible)
        Assert.Equal(WMPLib.WMPPlayState.wmppsStopped, wmp.playState)
    End Sub

    <Fact>
    Public Sub LayoutPutsThePanelOnTopAndDriftMovesItOneStep()
        Using host As New Form With {.ClientSize = New Size(1000, 1000)}, panel As New Panel, other As New Panel
            host.Controls.Add(other)
            ' The panel is added after the other panel, so it is not at index 0 (the top of the
            ' z-order) until Initialize brings it forward.
            host.Controls.Add(panel)
            Dim manager As New zenbeMex.frmAVPlayer.clsOutputControl(panel)
            ' On a 1000x1000 area, the layout at (45, 45) puts the panel at 450, 450.
            manager.Initialize(New Size(1000, 1000), New clsLayout(New Point(45, 45), New Size(10, 10), 100, 0))
            Assert.Equal(0, host.Controls.GetChildIndex(panel))
            manager.Drift(New Size(1000, 1000), Nothing)
            ' A single Drift step moves the panel 5 px from 450 on each axis; Abs accepts either
            ' direction.
            Assert.Equal(5, Math.Abs(panel.Left - 450))
            Assert.Equal(5, Math.Abs(panel.Top - 450))
        End Using
    End Sub

    <Fact>
    Public Sub FullScreenButtonHidesTheControlsAndCaption()
        Open()
        DirectCast(Part("ButtonF"), Button).PerformClick()
        Pump(200)
        Assert.False(Part("ButtonF").Visible)
        Assert.False(Part("ButtonH").Visible)
        Assert.Equal("", player.Text)
    End Sub

    <Fact>
    Public Sub StandardCommandsReadyControlModeRepositionAndExit()
        Open()
        ' Sends a standard command through the private command handler, as the comm layer would.
        Dim command = Sub(c As lorvitroComm.eStdCommand) Handler("comm_command_request").Invoke(player, {New lorvitroComm.rqCommand(c), "tests"})
        command(lorvitroComm.eStdCommand.cStatus)
        command(lorvitroComm.eStdCommand.cReady)
        ' After Ready the control buttons are hidden; ControlMode shows them again.
        Assert.False(Part("Buttone").Visible)
        command(lorvitroComm.eStdCommand.cControlMode)
        Assert.True(Part("Buttone").Visible)
        player.Location = New Point(200, 150)
        command(lorvitroComm.eStdCommand.cReposition)
        ' Reposition moves the form to the top-left of the working area, wherever it was.
        Assert.Equal(SystemInformation.WorkingArea.Location, player.Location)
        command(lorvitroComm.eStdCommand.cExit)
        Pump(200)
        ' Exit disposes the form, which is why Dispose checks IsDisposed.
        Assert.True(player.IsDisposed)
    End Sub

    <Fact>
    Public Sub PlayerSupportDialogReturnsTheChosenCommand()
        Using dialog As New valreBex.frmPlayerSupport
            dialog.Show()
            ' At its designed 22 px: under Mono a button any lower draws no text.
            Assert.Equal(22, dialog.Controls("btnreposition").Height)
            DirectCast(dialog.Controls("btnreposition"), Button).PerformClick()
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
            Assert.Equal(valreBex.frmPlayerSupport.ePlayerCommand.Reposition, dialog.SelectedCommand)
        End Using
    End Sub

    ''' <summary>
    ''' Two processes over the real IPC: the client the main program uses starts zenbeMex.exe, its
    ''' media status comes back, and a still cue is answered with the still's status.
    ''' </summary>
    <Fact>
    Public Sub MainProgramsAVClientStartsThePlayerAndGetsItsMediaStatus()
        Still(tag, Color.Green)
        ' A concurrent queue, since a response may be raised on another thread while the test
        ' thread reads it.
        Dim replies As New Concurrent.ConcurrentQueue(Of lorvitroComm.rsMedia)
        Using parent As New Form
            ' Building the client starts the real player process; the tag passed here is what the
            ' cleanup below looks for in command lines.
            Dim av As New lorvitroClient_AV(parent, tag)
            AddHandler av.comm_media_response, Sub(m, s) replies.Enqueue(m)
            Try
                ' Up to 20 s for the new process to start and send its first media status.
                Pump(20000, Function() replies.Any())
                Assert.NotEmpty(replies)
                av.Request_DeviceCues(New ShowCues With {.DeviceCues = {New StillCue With {.Action = ShowCue.eCueAction.Show, .File = tag}}})
                ' The test takes a status whose WMPPlayState is Paused as the player's answer to
                ' the still cue.
                Pump(5000, Function() replies.Any(Function(m) m.WMPPlayState = lorvitroComm.eMediaState.Paused))
                Assert.Contains(replies, Function(m) m.WMPPlayState = lorvitroComm.eMediaState.Paused)
                av.Request_Command_Exit()
                Pump(3000)
            Finally
                av.Term()
                ' Any process whose command line contains the tag is killed, in case Exit and Term
                ' left the player running; processes whose command line cannot be read are skipped
                ' by the empty Catch.
                For Each p In Process.GetProcesses()
                    Try
                        If IO.File.ReadAllText($"/proc/{p.Id}/cmdline").Contains(tag) Then p.Kill()
                    Catch
                    End Try
                Next
            End Try
        End Using
    End Sub

End Class
