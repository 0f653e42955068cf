' Runs the show form's controls: button clicks, keyboard shortcuts and several WinForms timers all
' feed two small state machines, Song_Manage for the loaded song and SetList_Manage for moving
' through a set list. _sceneindex serves as the song clock in seconds. It is -2 after Load, 0 at
' the start, and it grows on every Timer_Song tick until it reaches the song's length. Each scene
' change goes through Scene_Manage, which sends that scene's cues to the device handlers. At the
' end of a song a post cue fires, and in set mode SetList_Manage then moves to the next entry.
' That cycle depends on shared fields (_active, _sceneindex, _setindex, _listdelaytype,
' _ScenesEntry) being set before the methods that read them.
Imports ixdevio
Imports ixdevio.lorvitroComm
Imports ixdevio.lorvitroMessages.lorvitroMessage
Imports lorvitroUC

Partial Public Class frmShow

    ''' <summary>
    ''' Timer_Elapsed_Tick resynchronises the countdown once the elapsed time is at least this far
    ''' from the last sync. For example, with the last sync at 0, it sends one at 10.0 and the next
    ''' at 20.0.
    ''' </summary>
    Private Const SYNC_INTERVAL_SECONDS As Decimal = 10D

#Region "Local Resources"

#Region "Buttons"

    ''' <summary>
    ''' Steps back one set-list position, and never below 1. ProcessCmdKey also calls this for
    ''' PageUp, passing a dummy sender. Passing dtPlay means SetList_Manage reloads the entry and
    ''' auto-plays it if its play command is timed.
    ''' </summary>
    Private Sub btnsetprev_Click(sender As Object, e As EventArgs) Handles btnsetprev.Click

        ' With no set list loaded, both the button and the PageUp key do nothing.
        If _SetList Is Nothing Then Exit Sub
        If _setindex > 1 Then
            _setindex -= 1
            logit("btnsetprev songindex:" & _setindex.ToString, eSeverity.msInfo, False)
            SetList_Manage(eListDelayType.dtPlay)
        End If

    End Sub
    ''' <summary>
    ''' Setting _active first matters, because Song_Manage ignores commands unless the form is in
    ''' song or set mode. No entry name is passed, so Load prompts the user for a song.
    ''' </summary>
    Private Sub btnsongload_click(sender As Object, e As EventArgs) Handles btnsongload.Click
        _active = eActive.eSong
        Song_Manage(eSongCommand.scLoad)
    End Sub

    ''' <summary>
    ''' The Play, Restart, Resume and Stop handlers only forward to Song_Manage, which also switches
    ''' button visibility so only the valid next actions are shown.
    ''' </summary>
    Private Sub btnsongPlay_Click(sender As Object, e As EventArgs) Handles btnsongPlay.Click
        Song_Manage(eSongCommand.scPlay)
    End Sub

    Private Sub btnsongRestart_Click(sender As Object, e As EventArgs) Handles btnsongRestart.Click
        Song_Manage(eSongCommand.scRestart)
    End Sub

    Private Sub btnsongResume_Click(sender As Object, e As EventArgs) Handles btnsongResume.Click
        Song_Manage(eSongCommand.scResume)
    End Sub

    Private Sub btnsongStop_Click(sender As Object, e As EventArgs) Handles btnsongStop.Click
        Song_Manage(eSongCommand.scStop)
    End Sub

    ''' <summary>
    ''' The prompt's result replaces showconfig even when it is Nothing. In that case the scene
    ''' buttons are not rebuilt, and Form_Closing stores no config name.
    ''' </summary>
    Private Sub Buttonconfigload_Click(sender As Object, e As EventArgs) Handles Buttonconfigload.Click
        showconfig = ShowRepository.Current.PromptShowConfig(Me)
        If showconfig Is Nothing Then
            logit("device control/presets not loaded", eSeverity.msInfo, False)
            Exit Sub
        End If
        logit(showconfig.Status, eSeverity.msInfo)
        ' Hands the gbscenes group to the new config to set up its scene buttons, as Form_Settings
        ' does at startup.
        showconfig.Initialize_Buttons(gbscenes)
    End Sub

    ''' <summary>
    ''' One handler serves all eight verbose buttons. It passes True, whereas
    ''' gbverbose_VisibleChanged passes False to the same SetVerbose routines.
    ''' </summary>
    Private Sub ButtonV_Click(sender As Object, e As EventArgs) Handles Buttonlogv.Click, Buttonheliosv.Click, Buttondmxv.Click, Buttonchordv.Click, Buttonsheetv.Click, Buttoncountdownv.Click, Buttonswitchv.Click, Buttonavv.Click

        Dim btn As Button
        btn = TryCast(sender, Button)
        If btn IsNot Nothing Then
            ' Select Case True runs the first Case whose expression is True, so the sender is
            ' matched by reference against each button field.
            Select Case True
                Case btn Is Buttonlogv
                    logger_SetVerbose(btn, True)
                Case btn Is Buttonavv
                    av_SetVerbose(btn, True)
                Case btn Is Buttoncountdownv
                    countdown_SetVerbose(btn, True)
                Case btn Is Buttondmxv
                    dmx_SetVerbose(btn, True)
                Case btn Is Buttonheliosv
                    helios_SetVerbose(btn, True)
                Case btn Is Buttonsheetv
                    sheet_SetVerbose(btn, True)
                Case btn Is Buttonchordv
                    chord_SetVerbose(btn, True)
                Case btn Is Buttonswitchv
                    switch_SetVerbose(btn, True)
            End Select
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only the av, dmx, helios and switch handlers receive scene cues. Countdown, sheet and chord
    ''' are driven directly by Song_Manage instead.
    ''' </summary>
    Private Sub DeviceCues_Manage(cues As ShowCues)

        av_Request_DeviceCues(cues)
        dmx_Request_DeviceCues(cues)
        helios_Request_DeviceCues(cues)
        switch_Request_DeviceCues(cues)

    End Sub
    ''' <summary>
    ''' Settings are saved before any subsystem is shut down, and logger_Term runs after every other
    ''' subsystem's Term call.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        logit("closing", eSeverity.msInfo, False)
        logit("saving settings", eSeverity.msInfo, False)
        My.MySettings.Default.FormPoint = Location
        ' With no config loaded, the previously saved config name is left as it is.
        If showconfig IsNot Nothing Then
            My.MySettings.Default.ShowConfig = showconfig.EntityName
        End If
        My.MySettings.Default.Save()

        av_Term()
        chord_Term()
        countdown_Term()
        dmx_term()
        helios_term()
        sheet_Term()
        switch_Term()
        logger_Term()


    End Sub
    ''' <summary>
    ''' Prepares the startup window: it restores the saved position and shrinks the form to the
    ''' splash control's size.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim env As WinEnviron

        ' Point.IsEmpty is True when X and Y are both 0, which is treated as "no saved position",
        ' so the default placement is kept.
        If Not My.MySettings.Default.FormPoint.IsEmpty Then
            env = New WinEnviron()
            Location = env.FormLocation(My.MySettings.Default.FormPoint, Size)
        End If

        ' The designer size is kept in _savedFormSize before the form is resized to the splash.
        ' Clearing the size limits lets ClientSize take the splash size.
        _savedFormSize = Me.Size
        MinimumSize = Nothing
        MaximumSize = Nothing
        TopMost = True

        With UcSplash1
            .Dock = DockStyle.None
            ' The client area is made exactly the splash control's size, and the splash is pinned
            ' at 0,0, so it fills the window.
            ClientSize = .Size
            .Location = New Point(0, 0)
            .Visible = True
            .BringToFront()
            .Init("Version " + My.Application.Info.Version.Major.ToString + "." + My.Application.Info.Version.Minor.ToString + "." + My.Application.Info.Version.Build.ToString, "Build " + My.Resources.BuildData)
        End With

        btntest.Visible = clsMusicShow.Product.IsDevMode

        ApplyTheme(Me)

        If clsMusicShow.Product.Current.Warning Then
            Buttonsupport.BackColor = Color.Coral
        End If

        ' ResumeLayout(True) performs any pending layout at once, and Refresh repaints immediately
        ' so the splash appears without waiting for the message loop.
        ResumeLayout(True)
        Refresh()

    End Sub
    ''' <summary>
    ''' Picks the show config. It uses the saved name only if that name is non-empty and the
    ''' repository still has it; otherwise it falls back to ShowRepository.MUSICSHOWCONFIG. A config
    ''' that still fails to load gives only a warning.
    ''' </summary>
    Private Sub Form_Settings()

        If My.MySettings.Default.ShowConfig <> "" AndAlso ShowRepository.Current.ExistsShowConfigEntry(My.MySettings.Default.ShowConfig) Then
            showconfig = ShowRepository.Current.GetShowConfig(My.MySettings.Default.ShowConfig)
        Else
            logit("no showconfig file in settings, loading " & ShowRepository.MUSICSHOWCONFIG, eSeverity.msInfo, False)
            showconfig = ShowRepository.Current.GetShowConfig(ShowRepository.MUSICSHOWCONFIG)
        End If
        If showconfig Is Nothing Then
            logit("device control/presets not loaded", eSeverity.msWarn, False)
        Else
            showconfig.Initialize_Buttons(gbscenes)
        End If

        logit("settings complete", eSeverity.msInfo, False)

    End Sub
    ''' <summary>
    ''' Whenever the verbose group becomes visible, all eight verbose buttons are refreshed with
    ''' False. Hiding the group changes nothing.
    ''' </summary>
    Private Sub gbverbose_VisibleChanged(sender As Object, e As EventArgs) Handles gbverbose.VisibleChanged

        If gbverbose.Visible Then
            logger_SetVerbose(Buttonlogv, False)
            av_SetVerbose(Buttonavv, False)
            switch_SetVerbose(Buttonswitchv, False)
            countdown_SetVerbose(Buttoncountdownv, False)
            sheet_SetVerbose(Buttonsheetv, False)
            chord_SetVerbose(Buttonchordv, False)
            dmx_SetVerbose(Buttondmxv, False)
            helios_SetVerbose(Buttonheliosv, False)
        End If

    End Sub
    ''' <summary>
    ''' Writes a startup step to the title bar and the splash progress bar.
    ''' </summary>
    Private Sub InitializeMessage(message As String, Optional percentincr As Integer = -1, Optional logtoo As Boolean = True)

        ' A Static local keeps its value between calls, so the percentage accumulates. For
        ' example, increments of 30, 40 and 50 give 30, 70 and then 100, because 120 is clamped to
        ' 100.
        Static percent As Integer = 0

        Text = message
        ' The default of -1, or 0, leaves the percentage unchanged, so a call can update the text
        ' alone.
        If percentincr > 0 Then
            percent += percentincr
            If percent > 100 Then
                percent = 100
            End If
        End If
        If logtoo Then
            ' The percentage is appended straight after the message text, followed by "complete".
            logit(message & String.Format("{0} complete", percent), eSeverity.msInfo, False)
        End If
        UcSplash1.UpdateSplash(percent)
        Refresh()


    End Sub
    ''' <summary>
    ''' Returning True consumes the key, so the focused control never sees it. Any other key, or any
    ''' key in another mode, goes on to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean

        If _active = eActive.eScenes Then
            If keyData = Keys.Tab Or keyData = Keys.Escape Then
                Song_Manage(eSongCommand.scClick)
                Return True
            ElseIf keyData = Keys.PageDown Then
                ' In scenes mode, PageDown and PageUp only act when the matching button is
                ' enabled, which keeps the scene position inside the list.
                If btnscenesnext.Enabled Then btnScenesNext_Click(Nothing, EventArgs.Empty)
                Return True
            ElseIf keyData = Keys.PageUp Then
                If btnscenesprev.Enabled Then btnScenesPrev_Click(Nothing, EventArgs.Empty)
                Return True
            End If
        End If
        If _active = eActive.eSong Or _active = eActive.eSet Then
            If keyData = Keys.Tab Or keyData = Keys.Escape Then
                Song_Manage(eSongCommand.scClick)
                Return True
            ElseIf keyData = Keys.PageDown Then
                ' In song and set mode, PageDown and PageUp step through the set list instead of
                ' the scenes.
                btnsetnext_Click(New Object, New EventArgs)
                Return True
            ElseIf keyData = Keys.PageUp Then
                btnsetprev_Click(New Object, New EventArgs)
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    ''' <summary>
    ''' Runs after UcSceneList1 reports a chosen scene position. It fetches that entry and enables
    ''' the prev and next buttons to match. For example, with Length 5 and index 5, prev is enabled
    ''' and next is disabled.
    ''' </summary>
    Private Sub SceneList_Manage()

        logit("manage_scenelist sceneindex:" & _sceneindex.ToString, eSeverity.msInfo, False)
        _ScenesEntry = _SceneList.Scenes.Entry(_sceneindex)
        If _sceneindex = 1 Then
            btnscenesprev.Enabled = False
        Else
            btnscenesprev.Enabled = True
        End If
        If _sceneindex < _SceneList.Scenes.Length Then
            btnscenesnext.Enabled = True
        Else
            btnscenesnext.Enabled = False
        End If
        Scene_Manage()


    End Sub
    ''' <summary>
    ''' Callers must assign _ScenesEntry before calling this. The list control is highlighted at
    ''' _sceneindex, and the entry's cues go to the devices.
    ''' </summary>
    Private Sub Scene_Manage()

        UcSceneList1.SelectScene(CType(_sceneindex, Double))
        DeviceCues_Manage(_ScenesEntry.ShowCues)

    End Sub
    ''' <summary>
    ''' Shows a media status report. It captures the screen rectangle given by Snap into a new
    ''' bitmap in PictureBox, and it writes the play state and position/duration text.
    ''' </summary>
    Private Sub Service_rsMedia(media As rsMedia)

        Dim previmage As Drawing.Image
        Dim bmp As Drawing.Bitmap
        Dim elapsed As String
        Dim duration As String

        If media IsNot Nothing Then
            With media

                ' A zero width or height skips the capture, but the state label is still updated.
                If .Snap.size.Width > 0 AndAlso .Snap.size.Height > 0 Then
                    bmp = New Bitmap(.Snap.size.Width, .Snap.size.Height)
                    Using gr As Graphics = Graphics.FromImage(bmp)
                        gr.CopyFromScreen(.Snap.point, New Point(0, 0), .Snap.size)
                    End Using
                    ' The old image is disposed only after the new one is assigned, so PictureBox
                    ' never holds a disposed image.
                    previmage = PictureBox.Image
                    PictureBox.Image = bmp
                    If previmage IsNot Nothing Then
                        previmage.Dispose()
                    End If
                End If

                elapsed = String.Empty
                duration = String.Empty

                ' ShowTime writes the formatted time into its second argument, which is why both
                ' strings are initialised first.
                clsMusicShow.ShowTime(CDec(.WMPPos), elapsed)
                clsMusicShow.ShowTime(CDec(.WMPDuration), duration)

                Labelstate.Text = .WMPPlayState.ToString & " " & elapsed & "/" & duration

            End With
        End If

    End Sub
    ''' <summary>
    ''' Carries out the pending action held in _listdelaytype. The field is cleared before acting,
    ''' so the second If cannot also run in the same call, and a re-entry does not repeat the
    ''' action.
    ''' </summary>
    Private Sub SetList_Delay()

        logit("manage_delay type:" & _listdelaytype.ToString, eSeverity.msInfo, False)

        If _listdelaytype = eListDelayType.dtPlay Then
            _listdelaytype = eListDelayType.dtNone
            Song_Manage(eSongCommand.scPlay)
        End If
        If _listdelaytype = eListDelayType.dtNext Then
            _listdelaytype = eListDelayType.dtNone
            btnsetnext_Click(New Object, New EventArgs)
        End If

    End Sub
    ''' <summary>
    ''' With dtNext and entries remaining, this records a pending move and performs it after
    ''' NextDelay seconds if the entry is timed, or at once otherwise. Any other call loads the
    ''' entry at _setindex. With dtPlay and a timed play command, it then starts the song after
    ''' PlayDelay seconds, or at once when the delay is 0.
    ''' </summary>
    Private Sub SetList_Manage(action As frmShow.eListDelayType)

        Dim entry As SetList.SetListEntry

        logit("manage_setlist songindex:" & _setindex.ToString & " action:" & action.ToString, eSeverity.msInfo, False)

        entry = _SetList.SetListEntries(_setindex)
        ' On the last entry a dtNext falls through to the Else branch. That reloads the same
        ' entry, and because the action is not dtPlay, the song does not play.
        If action = eListDelayType.dtNext AndAlso _setindex < _SetList.SetListEntries.Count Then
            _listdelaytype = eListDelayType.dtNext
            If entry.NextCommand = SetList.SetListEntry.eSetListAction.Timed Then
                With Timer_SetList_Delay
                    ' The delay is given in seconds and the timer takes milliseconds. For example,
                    ' 1.5 becomes an Interval of 1500.
                    .Interval = CInt(entry.NextDelay * 1000)
                    .Enabled = True
                    ' Start_Elapsed runs before the countdown request, which is then given
                    ' _elapsedtarget.
                    Start_Elapsed(entry.NextDelay)
                    countdown_Request_Command_AppCountDown(_elapsedtarget)
                End With
            Else
                SetList_Delay()
            End If
        Else

            logit("manage_setlist song:" & entry.Song.XMLFile, eSeverity.msInfo, False)

            If _setindex = 1 Then
                btnsetprev.Enabled = False
            Else
                btnsetprev.Enabled = True
            End If
            If _setindex < _SetList.SetListEntries.Count Then
                btnsetnext.Enabled = True
            Else
                btnsetnext.Enabled = False
            End If

            UcSet1.SelectSong(_setindex)
            ' Loading disables Timer_SetList_Delay, so the play-delay timer has to be started
            ' after this call, never before it.
            Song_Manage(eSongCommand.scLoad, entry.SongFile)

            If action = eListDelayType.dtPlay AndAlso entry.PlayCommand = SetList.SetListEntry.eSetListAction.Timed Then
                _listdelaytype = eListDelayType.dtPlay
                ' For example, a PlayDelay of 2.5 gives a 2500 ms wait, during which the countdown
                ' counts down. A PlayDelay of 0 plays the song immediately through SetList_Delay.
                If entry.PlayDelay > 0 Then
                    With Timer_SetList_Delay
                        .Interval = CInt(entry.PlayDelay * 1000)
                        .Enabled = True
                        Start_Elapsed(entry.PlayDelay)
                        countdown_Request_Command_AppCountDown(_elapsedtarget)
                    End With
                Else
                    SetList_Delay()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Drives the song through its states. The button visibility set by each branch reflects the
    ''' current state. Commands without a matching Case, and any command outside song or set mode,
    ''' are ignored.
    ''' </summary>
    Private Sub Song_Manage(command As eSongCommand, Optional ientry As String = "")

        Dim sheetsong As String
        Dim elapsed As String
        Dim target As String
        Dim pause As Double

        elapsed = ""
        target = ""

        If _active = eActive.eSong OrElse _active = eActive.eSet Then
            Select Case command
                Case eSongCommand.scLoad
                    sheetsong = ""
                    Timer_SetList_Delay.Enabled = False
                    Timer_Song.Enabled = False
                    ' The song timers are stopped before the new song is chosen, so an earlier
                    ' song's pending delay or tick cannot act on it.
                    Stop_Elapsed(True)
                    countdown_Request_Command_AppReset()

                    Dim picked As Song
                    If String.IsNullOrEmpty(ientry) Then
                        picked = ShowRepository.Current.PromptSong(Nothing, False)
                    Else
                        picked = ShowRepository.Current.GetSong(ientry, False)
                    End If
                    ' A cancelled prompt or unknown name returns here, with the timers already
                    ' stopped and the previous _Song kept.
                    If picked Is Nothing Then Exit Sub
                    _Song = picked

                    logit(_Song.Status, eSeverity.msInfo)
                    songlabel.Text = "file: " & _Song.EntityName
                    songlength.Text = "length: " & _Song.Length.ToString("000.00")
                    ' The label's target is the start delay when the song has one, otherwise its
                    ' length. For example, a DelayStart of 5 shows a target of 5.
                    If _Song.Scenes.DelayStart > 0 Then
                        _elapsedtarget = _Song.Scenes.DelayStart
                    Else
                        _elapsedtarget = CDec(_Song.Length)
                    End If

                    clsMusicShow.ShowTime(_elapsedcurrent, elapsed)
                    clsMusicShow.ShowTime(_elapsedtarget, target)

                    LabelElapsed.Text = elapsed & "/" & target
                    UcSceneList1.LoadSong(_Song)
                    btnscenesnext.Enabled = False
                    btnscenesprev.Enabled = False

                    _scenes = _Song.Scenes
                    ' -2 marks the song as loaded but not started, and Play checks for this value.
                    ' The entry at -2 is applied at once through Scene_Manage.
                    _sceneindex = -2
                    _ScenesEntry = _scenes.Entry(_sceneindex)
                    Scene_Manage()

                    ' The sheet and chord loads fill sheetsong, which is then shown in songinfo.
                    sheet_Song_Load(_Song, sheetsong)
                    chord_Song_Load(_Song, sheetsong)

                    songinfo.Text = sheetsong
                    btnsongPlay.Visible = True
                    btnsongStop.Visible = False
                    btnsongRestart.Visible = False
                    btnsongResume.Visible = False
                Case eSongCommand.scPlay

                    ' Once the start-delay timer has fired, _sceneindex is already 0, so this
                    ' second pass skips the delay and plays at once. A song that has reached its
                    ' end starts again from its top, as after a Load; Play inside its post pause
                    ' drops the ended run's post cue, and Play inside a set list's
                    ' pending move drops that move.
                    Timer_Song_PostDelay.Enabled = False
                    Timer_SetList_Delay.Enabled = False
                    _listdelaytype = eListDelayType.dtNone
                    ' A fresh or restarted song (-2) takes the start-delay path, and so does an
                    ' ended one. For example, with Length 180, a clock at 180.1 restarts. A
                    ' position between 0 and the length continues from where it is.
                    If _sceneindex = -2 OrElse (_sceneindex > 0 AndAlso CDbl(_sceneindex) >= _Song.Length) Then
                        If _scenes.DelayStart > 0 Then
                            With Timer_Song_StartDelay
                                ' The start delay in seconds becomes milliseconds. Exit Sub hands
                                ' the actual start to Timer_Song_StartDelay_Tick.
                                .Interval = CInt(_scenes.DelayStart * 1000)
                                .Enabled = True
                                Start_Elapsed(_scenes.DelayStart)
                                countdown_Request_Command_AppCountDown(_elapsedtarget)
                            End With
                            Exit Sub
                        Else
                            _sceneindex = 0
                        End If
                    End If

                    _ScenesEntry = _Song.Scenes.Entry(_sceneindex)
                    Scene_Manage()

                    btnsongStop.Visible = True
                    btnsongPlay.Visible = False
                    btnsongRestart.Visible = False
                    btnsongResume.Visible = False
                    ' The elapsed display counts up toward the song length, in step with the
                    ' countdown's count-up mode.
                    Start_Elapsed(CDec(_Song.Length))
                    countdown_Request_Command_AppCountUp()
                    Timer_Song.Enabled = True

                    sheet_Song_Play(_Song)
                    chord_Song_Play(_Song)

                Case eSongCommand.scRestart
                    btnsongStop.Visible = True
                    btnsongRestart.Visible = False
                    btnsongResume.Visible = False
                    ' Restart puts the clock back at -2 while Timer_Song keeps running, so two
                    ' seconds of ticks pass before the clock reaches 0.
                    _sceneindex = -2
                    Start_Elapsed(CDec(_Song.Length))
                    countdown_Request_Command_AppCountUp()
                    Timer_Song.Enabled = True
                    ' Sheet and chord go back to their top and scroll again when the song reaches 0.
                    sheet_Song_Load(_Song, sheetsong)
                    chord_Song_Load(_Song, sheetsong)

                Case eSongCommand.scResume
                    btnsongStop.Visible = True
                    btnsongRestart.Visible = False
                    btnsongResume.Visible = False
                    Timer_Song.Enabled = True
                    Resume_Elapsed()
                    countdown_Request_Command_AppResume()
                    sheet_Request_Sheet(lorvitroComm_Sheet.eSheetAction.a_Resume)
                    chord_Request_Chord(lorvitroComm_Chord.eChordAction.a_Resume)
                Case eSongCommand.scStop
                    btnsongRestart.Visible = True
                    btnsongResume.Visible = True
                    btnsongStop.Visible = False
                    Timer_Song.Enabled = False
                    Stop_Elapsed(False)
                    countdown_Request_Command_AppStop()
                    sheet_Song_Stop()
                    chord_Request_Chord(lorvitroComm_Chord.eChordAction.a_Stop, Nothing)

                Case eSongCommand.scHide

                Case eSongCommand.scTick
                    clsMusicShow.ShowTime(_elapsedcurrent, elapsed)
                    clsMusicShow.ShowTime(_elapsedtarget, target)
                    With LabelElapsed
                        If .Text <> elapsed & "/" & target Then
                            .Text = elapsed & "/" & target
                        End If
                    End With
                    ' Each tick adds Interval/1000 seconds. For example, a 100 ms interval adds
                    ' 0.1, so ten ticks make one second.
                    _sceneindex = CDec(CDbl(_sceneindex) + 1 / (1000 / Timer_Song.Interval))
                    ' A scene fires only on a tick where the clock equals a position for which
                    ' Scene_Exists is true.
                    If _Song.Scenes.Scene_Exists(_sceneindex) Then
                        _ScenesEntry = _Song.Scenes.Entry(_sceneindex)
                        Scene_Manage()
                    End If
                    ' The clock lands exactly on 0 only when it counts up from -2 after Restart.
                    ' Play from the start sets 0 itself and starts sheet and chord directly, and
                    ' its first tick already gives a value above 0.
                    If _sceneindex = 0 Then
                        sheet_Song_Play(_Song)
                        chord_Song_Play(_Song)
                    End If
                    ' At the end of the song the countdown is reset, the tick stops, the SCENEEND
                    ' cue fires and Play is shown again.
                    If CDbl(_sceneindex) >= _Song.Length Then
                        countdown_Request_Command_AppReset()
                        Timer_Song.Enabled = False
                        Stop_Elapsed(False)
                        _ScenesEntry = _Song.Scenes.Entry(Scenes.ScenesEntry.SCENEEND)
                        Scene_Manage()
                        btnsongPlay.Visible = True
                        btnsongStop.Visible = False
                        btnsongRestart.Visible = False
                        btnsongResume.Visible = False
                        ' The SCENEENDDELAY entry's Value is the pause in seconds before the post
                        ' cue. For example, 3 gives a 3000 ms wait, and 0 runs Song_PostDelay at
                        ' once.
                        pause = _scenes.Entry(Scenes.ScenesEntry.SCENEENDDELAY).Value
                        If pause > 0 Then
                            With Timer_Song_PostDelay
                                .Interval = CInt(pause * 1000)
                                .Enabled = True
                            End With
                            Exit Sub
                        Else
                            Song_PostDelay()
                            Exit Sub
                        End If
                    End If

            End Select

        End If

    End Sub
    ''' <summary>
    ''' Applies the post cue. In set mode it then asks SetList_Manage to advance, which may itself
    ''' wait for a timed NextDelay.
    ''' </summary>
    Private Sub Song_PostDelay()

        _sceneindex = Scenes.ScenesEntry.SCENEPOST
        _ScenesEntry = _Song.Scenes.Entry(_sceneindex)
        Scene_Manage()

        If _active = eActive.eSet Then
            SetList_Manage(eListDelayType.dtNext)
        End If


    End Sub

    ''' <summary>
    ''' Builds one status report and logs it twice. The first log holds the form section only, and
    ''' the second, because the same msg is reused, repeats that section followed by the product,
    ''' application, subsystem and environment status.
    ''' </summary>
    Private Sub Status()

        Dim msg As lorvitroMessages

        msg = New lorvitroMessages(Name, eMessageType.General)
        msg.StoreBox("Status", "Status")
        msg.StoreTitled("version", My.Application.Info.Version.ToString, "Status")
        ' Carriage returns and line feeds are removed so the build text fits on one line.
        msg.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), "Status")

        msg.StoreTitled("form", "position(" & Location.ToString & ") current size(" & Size.ToString & ")", "Status")
        logit(msg, eSeverity.msInfo)

        msg.Chain(clsMusicShow.Product.Current.Status, "Status")
        msg.StoreTitled("form", "position(" & Location.ToString & ") current size(" & Size.ToString & ")", "Status")

        With New clsMusicShow

            msg.Chain(.Status, "Status")
            av_AppendStatus(msg)
            countdown_AppendStatus(msg)
            dmx_AppendStatus(msg)
            logger_AppendStatus(msg)
            chord_AppendStatus(msg)
            helios_AppendStatus(msg)
            sheet_AppendStatus(msg)
            switch_AppendStatus(msg)
            msg.Chain(New WinEnviron().Status, "Status")
            logit(msg, eSeverity.msInfo)
        End With

    End Sub

    Private Sub Timer_Elapsed_Tick(sender As Object, e As EventArgs) Handles Timer_Elapsed.Tick

        Dim elapsed As String
        Dim target As String
        Dim show_et As String

        ' Elapsed time is the anchor plus the stopwatch's seconds, so a resumed count continues
        ' from its anchor.
        _elapsedcurrent = _elapsedAnchor + CType(_elapsedWatch.Elapsed.TotalSeconds, Decimal)

        elapsed = ""
        target = ""

        clsMusicShow.ShowTime(_elapsedcurrent, elapsed)
        clsMusicShow.ShowTime(_elapsedtarget, target)

        show_et = elapsed & "/" & target
        With LabelElapsed
            ' The label is assigned only when the text changes, which avoids a repaint on every
            ' tick.
            If .Text <> show_et Then
                .Text = show_et
            End If
        End With

        ' Not (x < 10) means x is 10 or more. Abs also catches a backward jump, for example from a
        ' last sync at 50 to a current value of 0.2.
        If Not (Math.Abs(CType((_elapsedcurrent - _lastSyncElapsed), Decimal)) < SYNC_INTERVAL_SECONDS) Then
            _lastSyncElapsed = _elapsedcurrent
            countdown_Request_Command_Synchronize(_elapsedcurrent)
        End If

    End Sub

    Private Sub Timer_SetList_Delay_tick(sender As Object, e As EventArgs) Handles Timer_SetList_Delay.Tick

        ' A WinForms Timer repeats until disabled, so disabling it first makes each delay fire
        ' only once.
        Timer_SetList_Delay.Enabled = False
        SetList_Delay()

    End Sub
    Private Sub Timer_Song_PostDelay_Tick(sender As Object, e As EventArgs) Handles Timer_Song_PostDelay.Tick

        Timer_Song_PostDelay.Enabled = False
        Song_PostDelay()

    End Sub
    ''' <summary>
    ''' Clears the elapsed display and sets the clock to 0, so Play's not-started test fails and the
    ''' song starts without a second delay.
    ''' </summary>
    Private Sub Timer_Song_StartDelay_Tick(sender As Object, e As EventArgs) Handles Timer_Song_StartDelay.Tick

        Timer_Song_StartDelay.Enabled = False
        Stop_Elapsed(True)
        _sceneindex = 0
        Song_Manage(eSongCommand.scPlay)

    End Sub
    Private Sub Timer_Song_Tick(sender As Object, e As EventArgs) Handles Timer_Song.Tick

        Song_Manage(eSongCommand.scTick)


    End Sub

    ''' <summary>
    ''' The chosen scene's position becomes the clock. While the song is ticking, it continues from
    ''' that point.
    ''' </summary>
    Private Sub UcSceneList1_SceneChange(elapsed As Double) Handles UcSceneList1.SceneChange

        logit("UcScenelist event elapsed(" & elapsed.ToString & ")", eSeverity.msInfo, False)
        _sceneindex = CDec(elapsed)
        SceneList_Manage()

    End Sub
    Private Sub UcSet1_SongChange(index As Integer) Handles UcSet1.SongChange

        logit("ucSongChange:" & index.ToString, eSeverity.msInfo, False)
        ' The control gives the zero-based row; set positions are 1-based.
        _setindex = index + 1
        ' dtPlay makes a timed entry start by itself after it loads.
        SetList_Manage(eListDelayType.dtPlay)

    End Sub
#End Region

#Region "Global Resources"

    Private Sub ButtonEnd_Click(sender As Object, e As EventArgs) Handles ButtonEnd.Click

        ' Close raises FormClosing, which saves settings and terminates every subsystem.
        Close()

    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click

        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.MusicShow)

    End Sub

    Private Sub Buttonsupport_Click(sender As Object, e As EventArgs) Handles Buttonsupport.Click

        ' The support dialog is modal with this form as owner, and Using disposes it once
        ' ShowDialog returns.
        Using frm As New frmSupport()
            frm.ShowDialog(Me)
        End Using

    End Sub

    Private Sub btnupdates_Click(sender As Object, e As EventArgs) Handles btnupdates.Click

        Check_Updates_Manage()

    End Sub

#End Region

    Partial Private Class clsStressTester

        Private _parent As frmShow
        Private WithEvents _timer As New Timer()
        Private _rnd As New Random()
        Private _tickCount As Integer = 0
        Private _cameraState As eCamState = eCamState.Off
        Private _activeCamera As String = String.Empty
        Private _wmpState As eMediaState = eMediaState.Stopped
        Private _wmpFile As String = String.Empty
        Private _stillActive As Boolean = False
        Private _slideActive As Boolean = False
        Private _audioActive As Boolean = False
        Private _heliosActive As Boolean = False

        ''' <summary>
        ''' Keeps the owning form. As a nested class, it can reach frmShow's private members through
        ''' _parent.
        ''' </summary>
        Public Sub New(parent As frmShow)
            _parent = parent
        End Sub

        ''' <summary>
        ''' IsRunning is True exactly while _timer is enabled.
        ''' </summary>
        Public ReadOnly Property IsRunning As Boolean
            Get
                Return _timer.Enabled
            End Get
        End Property

    End Class

End Class
