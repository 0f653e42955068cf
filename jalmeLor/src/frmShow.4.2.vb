' Drives song playback for the show form as a set of timer-driven state changes. Song_Manage
' handles each command. Load stops the timers, resets the labels and parks the scene position at
' -2. Play either starts a one-shot start-delay timer or begins ticking. Each Timer_Song tick
' advances the position, fires any scene stored there and ends the song once the position reaches
' its length. The end runs a chain of fixed scene entries and, through Song_PostDelay, hands
' control to the set list when a set is active. The remaining handlers log status, validate
' content and open the help, support and update dialogs.
Imports ixdevio
Imports ixdevio.lorvitroMessage
Imports lorvitroUC

Partial Public Class frmShow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Commands are ignored unless a song or a set is active. The scene position _sceneindex is
    ''' kept in the same units as _Song.Length, so it serves both as the key for looking up scenes
    ''' and as the end-of-song test.
    ''' </summary>
    Private Sub Song_Manage(ByVal command As eSongCommand, Optional ByVal ientry As String = "")
        If Not _active = eActive.eSong AndAlso Not _active = eActive.eSet Then
            Return
        End If
        Select Case command
            Case eSongCommand.scLoad

                Dim hint As String = ""

                'for now stop timers, clear delay and disable next and previous buttons
                Timer_SetList_Delay.Enabled = False
                Timer_Elapsed.Enabled = False
                _elapsedcurrent = Nothing
                Timer_Song.Enabled = False
                countdown.Request_Command_AppReset(False)
                ' If the song does not load, the method returns with the timers already stopped
                ' and the earlier labels left in place.
                _Song = clsShowSupport.Current.GetSong(ientry, Nothing)

                If Not _Song.IsLoaded Then
                    Return
                End If

                logit(_Song.Status, eSeverity.sWarning)
                songlabel.Text = $"file: {_Song.XMLFile}"
                songlength.Text = $"length: {_Song.Length.ToString("000.00")}"

                'set elapsed
                If _Song.Scenes.DelayStart > 0 Then
                    ' With a start delay, the elapsed display first counts toward the delay;
                    ' scPlay later resets the target to the full song length.
                    _elapsedtarget = _Song.Scenes.DelayStart
                Else
                    _elapsedtarget = _Song.Length
                End If
                Dim currentstr As String = Nothing
                Dim targetstr As String = Nothing
                clsMusicShow.ShowTime(_elapsedcurrent, currentstr)
                clsMusicShow.ShowTime(_elapsedtarget, targetstr)
                LabelElapsed.Text = $"{currentstr}/{targetstr}"
                UcSceneList1.LoadSong(_Song)
                btnscenesnext.Enabled = False
                btnscenesprev.Enabled = False
                _scenes = _Song.Scenes
                ' -2 marks a loaded song that has not started yet. scPlay tests for it to decide
                ' whether the start delay still has to run, and the entry stored at -2 is applied
                ' right away.
                _sceneindex = -2
                _ScenesEntry = _scenes.ScenesEntry(_sceneindex)
                Scene_Manage()

                'load sheet if needed
                If _Song.Sheet <> "" Then
                    hint = "sheet(y)"
                    ' Loading or clearing the sheet here matches the check in scPlay, which sends
                    ' the sheet a play request only when the song has one.
                    sheet.Request_Sheet(_Song, lorvitroComm_Sheet.eSheetAction.saLoad)
                Else
                    hint = "sheet(n)"
                    sheet.Request_Sheet(lorvitroComm_Sheet.eSheetAction.saClear)
                End If

                songinfo.Text = hint
                btnsongPlay.Visible = True
                btnsongStop.Visible = False
                btnsongRestart.Visible = False
                btnsongResume.Visible = False

            Case eSongCommand.scPlay

                'check for proper sceneindex, correct for pre-delay condition
                If _sceneindex = -2 Then
                    ' With DelayStart of 3, for example, the one-shot timer gets 3000 ms and the
                    ' method returns. Its tick sets the position to 0 and calls scPlay again,
                    ' which then skips this block.
                    If _scenes.DelayStart > 0 Then
                        With Timer_Song_StartDelay
                            .Interval = _scenes.DelayStart * 1000
                            .Enabled = True
                        End With
                        _elapsedtarget = _scenes.DelayStart
                        countdown.Request_Command_AppCountDown(_elapsedtarget, False)
                        Timer_Elapsed.Enabled = True
                        Return
                    Else
                        _sceneindex = 0
                    End If
                End If

                _ScenesEntry = _Song.Scenes.ScenesEntry(_sceneindex)
                Scene_Manage()
                btnsongStop.Visible = True
                btnsongPlay.Visible = False
                btnsongRestart.Visible = False
                btnsongResume.Visible = False

                _elapsedcurrent = Nothing
                ' From here on, the elapsed display tracks the whole song rather than the start
                ' delay.
                _elapsedtarget = _Song.Length

                Dim currentstr As String = Nothing
                Dim targetstr As String = Nothing
                clsMusicShow.ShowTime(_elapsedcurrent, currentstr)
                clsMusicShow.ShowTime(_elapsedtarget, targetstr)
                LabelElapsed.Text = $"{currentstr}/{targetstr}"
                Timer_Elapsed.Enabled = True
                Timer_Song.Enabled = True
                If _Song.Sheet <> "" Then
                    sheet.Request_Sheet(New lorvitroComm_Sheet.rqSheet(lorvitroComm_Sheet.eSheetAction.saPlay))
                End If

            Case eSongCommand.scRestart
                btnsongStop.Visible = True
                btnsongRestart.Visible = False
                btnsongResume.Visible = False
                _sceneindex = -2
                ' Restart rewinds to -2 without the start-delay timer, so ticks walk the position
                ' up through the negative range. With a step of 0.25 it reaches 0 after eight
                ' ticks, where the count-up starts.
                _elapsedcurrent = Nothing
                Timer_Elapsed.Enabled = True
                Timer_Song.Enabled = True

            Case eSongCommand.scResume
                btnsongStop.Visible = True
                btnsongRestart.Visible = False
                btnsongResume.Visible = False
                Timer_Elapsed.Enabled = True
                Timer_Song.Enabled = True

            Case eSongCommand.scStop
                btnsongRestart.Visible = True
                btnsongResume.Visible = True
                btnsongStop.Visible = False
                ' Stopping halts the song timer and Timer_Elapsed, so the elapsed label holds its
                ' position.
                Timer_Elapsed.Enabled = False
                Timer_Song.Enabled = False
                ' Besides the timers, stopping halts the countdown and the sheet and clears the
                ' chord display.
                countdown.Request_Command_AppStop(False)
                sheet.Request_Sheet(lorvitroComm_Sheet.eSheetAction.saStop)
                chord.Request_Chord(lorvitroComm_Chord.eChordAction.caClear, False)

            Case eSongCommand.scHide

            Case eSongCommand.scTick
                Dim currentstr As String = Nothing
                Dim targetstr As String = Nothing
                clsMusicShow.ShowTime(_elapsedcurrent, currentstr)
                clsMusicShow.ShowTime(_elapsedtarget, targetstr)
                LabelElapsed.Text = $"{currentstr}/{targetstr}"

                'see if scene needs executing
                If _sceneindex = 0 Then countdown.Request_Command_AppCountUp(False)
                ' The step equals the timer interval in seconds: an interval of 250 ms gives 1 /
                ' (1000 / 250) = 0.25. The count-up check above runs before this step, so it fires
                ' on the tick that leaves position 0.
                _sceneindex = _sceneindex + 1 / (1000 / Timer_Song.Interval)
                If _Song.Scenes.Scene_Exists(_sceneindex) Then
                    _ScenesEntry = _Song.Scenes.ScenesEntry(_sceneindex)
                    Scene_Manage()
                End If

                'see if tick is at end of song
                If _sceneindex >= _Song.Length Then
                    countdown.Request_Command_AppReset(False)
                    Timer_Song.Enabled = False
                    Timer_Elapsed.Enabled = False
                    ' Entry 32766 is applied as soon as the end is reached. Entry 32767's Value
                    ' gives the post-song delay in seconds, and a value of 0 or less moves
                    ' straight on to Song_PostDelay.
                    _ScenesEntry = _Song.Scenes.ScenesEntry(32766)
                    Scene_Manage()

                    'show play button
                    btnsongPlay.Visible = True
                    btnsongStop.Visible = False
                    btnsongRestart.Visible = False
                    btnsongResume.Visible = False

                    'check for delay for end
                    Dim delay As Double = _scenes.ScenesEntry(32767).Value
                    If delay > 0 Then
                        ' A Value of 2.5 becomes a 2500 ms one-shot timer whose tick calls
                        ' Song_PostDelay.
                        Timer_Song_PostDelay.Interval = delay * 1000
                        Timer_Song_PostDelay.Enabled = True
                    Else
                        Song_PostDelay()
                    End If

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Applies the entry at 32768 after any post-song delay, then, only in set mode, asks the set
    ''' list to move to the next song.
    ''' </summary>
    Private Sub Song_PostDelay()
        _sceneindex = 32768
        _ScenesEntry = _Song.Scenes.ScenesEntry(_sceneindex)
        Scene_Manage()
        If _active = eActive.eSet Then
            SetList_Manage(eListDelayType.dtNext)
        End If
    End Sub

    ''' <summary>
    ''' Gathers one status block per part of the app into a lorvitroStack and logs it in a single
    ''' call. Each optional component that is present adds its own Status and an absent one is
    ''' recorded as not active, while the logger is added only when present.
    ''' </summary>
    Private Sub Status()
        logger.Request_FlowerBox(My.Application.Info.AssemblyName, "--Status--", eSeverity.sInformation, False)
        Dim hint As New lorvitroStack

        'record app
        hint.PushStatus("version", My.Application.Info.Version.ToString, 21)
        ' Line breaks are stripped from the build resource so the value stays on one status line.
        hint.PushStatus("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), 21)
        hint.PushStatus("execution", AppContext.BaseDirectory, 21)
        hint.Push(New clsMusicShow.Product(clsMusicShow.Product.eProduct.app, My.Application, My.Settings.LicenseCode, "").Status, eSeverity.sInformation)

        'record information about the form
        hint.PushStatus("form", $"position({Location.ToString}) current size({Size.ToString})", 21)

        'record music show status
        hint.Push(New clsMusicShow().Status, eSeverity.sInformation)

        'add av
        If av IsNot Nothing Then hint.Push(av.Status, eSeverity.sInformation)
        If Not av IsNot Nothing Then hint.PushStatus("av", "not active", 21)

        'add chord 
        If chord IsNot Nothing Then hint.Push(chord.Status, eSeverity.sInformation)
        If Not chord IsNot Nothing Then hint.PushStatus("chord", "not active", 21)

        'add countdown
        If countdown IsNot Nothing Then hint.Push(countdown.Status, eSeverity.sInformation)
        If Not countdown IsNot Nothing Then hint.PushStatus("countdown", "not active", 21)

        'add dmx
        If dmx IsNot Nothing Then hint.Push(dmx.Status, eSeverity.sInformation)
        If Not dmx IsNot Nothing Then hint.PushStatus("dmx", "not active", 21)

        'add logger - considered error if down
        If logger IsNot Nothing Then hint.Push(logger.Status, eSeverity.sInformation)

        'add sheet 
        If sheet IsNot Nothing Then hint.Push(sheet.Status, eSeverity.sInformation)
        If Not sheet IsNot Nothing Then hint.PushStatus("sheet", "not active", 21)

        'add switch
        If switch IsNot Nothing Then hint.Push(switch.Status, eSeverity.sInformation)
        If Not switch IsNot Nothing Then hint.PushStatus("switch", "not active", 21)

        'add windows info
        hint.Push(New WinEnviron().Status(False), eSeverity.sInformation)

        logit(hint, eSeverity.sInformation)
    End Sub

    Private Sub Timer_Elapsed_Tick(sender As Object, e As EventArgs) Handles Timer_Elapsed.Tick
        ' Adds a quarter per tick, separately from Timer_Song's position step. scStop and the end
        ' of the song disable both timers together.
        _elapsedcurrent += 0.25

        Dim currentstr As String = Nothing
        Dim targetstr As String = Nothing
        clsMusicShow.ShowTime(_elapsedcurrent, currentstr)
        clsMusicShow.ShowTime(_elapsedtarget, targetstr)
        LabelElapsed.Text = currentstr + "/" + targetstr

    End Sub

    Private Sub Timer_SetList_Delay_tick(sender As Object, e As EventArgs) Handles Timer_SetList_Delay.Tick
        ' Disabled first so the timer acts as a one-shot delay.
        Timer_SetList_Delay.Enabled = False
        SetList_Delay()

    End Sub

    Private Sub Timer_Song_PostDelay_Tick(sender As Object, e As EventArgs) Handles Timer_Song_PostDelay.Tick
        ' Disabled first so the post-song delay fires only once.
        Timer_Song_PostDelay.Enabled = False
        Song_PostDelay()

    End Sub

    Private Sub Timer_Song_StartDelay_Tick(sender As Object, e As EventArgs) Handles Timer_Song_StartDelay.Tick
        ' Stops the pre-delay display and sets the position to Nothing, which for a numeric field
        ' is 0, so the re-entered scPlay no longer sees -2 and starts the song.
        Timer_Song_StartDelay.Enabled = False
        Timer_Elapsed.Enabled = False
        _sceneindex = Nothing
        Song_Manage(eSongCommand.scPlay, "")

    End Sub

    Private Sub Timer_Song_Tick(sender As Object, e As EventArgs) Handles Timer_Song.Tick
        Song_Manage(eSongCommand.scTick, "")

    End Sub

    Private Sub UcSceneList1_SceneChange(elapsed As Double) Handles UcSceneList1.SceneChange
        logit($"UcScenelist event elapsed({elapsed.ToString})", eSeverity.sWarning, False)
        ' Moving the position to the chosen scene's time means the next Timer_Song tick continues
        ' from there.
        _sceneindex = elapsed
        SceneList_Manage()
    End Sub

    Private Sub UcSet1_SongChange(index As Integer)
        logit("ucSongChange:" & index.ToString, eSeverity.sInformation, False)
        ' Stores the chosen set position before SetList_Manage reads it.
        _setindex = index
        SetList_Manage(eListDelayType.dtPlay)

    End Sub

    Private Sub Validate()
        logit("validating content", eSeverity.sInformation, False)

        ' On failure the validation stack is logged in formatted form and the success message is
        ' skipped.
        If Not showcontrol.IsValid Then
            logit("content validation failed", eSeverity.sError, False)
            logit(showcontrol.Stack.ToFormattedStack(eMessageFormat.mfFormatted), eSeverity.sError)
            Return
        End If

        logit("content validated successfully", eSeverity.sInformation, False)

    End Sub

    Private Sub ButtonEnd_Click_1(sender As Object, e As EventArgs) Handles ButtonEnd.Click
        Me.Close()

    End Sub

    Private Sub Buttonhelp_Click_1(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp("MusicShow", "")

    End Sub

    Private Sub Buttonsupport_Click(sender As Object, e As EventArgs) Handles Buttonsupport.Click
        ' Using disposes the modal support form once it closes.
        Using frm As New frmSupport
            frm.ShowDialog(Me)

        End Using

    End Sub

    Private Sub btnupdates_Click(sender As Object, e As EventArgs) Handles btnupdates.Click

        Check_Updates_Manage()

    End Sub

    Private WriteOnly Property download_progress() As Integer
        Set(progress As Integer)
            ' Refresh repaints the form at once, so the percentage in the title appears while the
            ' download runs.
            Me.Text = $"MusicShow - Downloading software update: {progress}%"
            Refresh()

        End Set
    End Property

    Private Async Sub ButtonScene_Click(sender As Object, e As EventArgs) Handles Buttonscene1.Click, Buttonscene2.Click, Buttonscene3.Click, Buttonscene4.Click, Buttonscene5.Click, Buttonscene6.Click, Buttonscene7.Click, Buttonscene8.Click

        logit("scene clicked:" & sender.tag.ToString, eSeverity.sInformation, False)

        'get the scene
        Dim scene = showconfig.SceneList.Scenes.ScenesEntries(CInt(sender.tag))
        logit(scene.Status, eSeverity.sInformation)
        DeviceCues_Manage(scene.DeviceCues)

    End Sub

    Public Async Sub Check_Updates_Manage()

        ' PointToScreen of (0, Height) is the button's lower-left corner in screen coordinates, so
        ' the update form opens just below the button.
        Using frm As New frmUpdates(btnupdates.PointToScreen(New Point(0, btnupdates.Height)))
            ' Nothing happens unless the dialog returns OK. A content update is awaited, while the
            ' other choice runs Velo_Manage.
            If frm.ShowDialog(Me) = DialogResult.OK Then
                Select Case frm.SelectedUpdateType
                    Case frmUpdates.eUpdateType.Content
                        Await New clsContentManager().Content_ManageAsync(Me, True)

                    Case frmUpdates.eUpdateType.Velopack
                        Velo_Manage()

                End Select

            End If

        End Using

    End Sub

    Private Async Sub frmShow_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Initialization waits for Shown, so it runs after the form is first displayed.
        Await Initialize()

    End Sub

End Class
