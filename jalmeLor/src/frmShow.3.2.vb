' Drives a live show from this form. It loads single scenes, scene lists, set lists and songs, and
' sends each entry's device cues to whichever av, dmx, helios and switch clients exist. It also
' logs the messages and responses that the sheet and switch clients raise. Shared fields tie the
' handlers together: _active picks what the keyboard keys act on, _sceneindex and _setindex hold
' list positions, and _listdelaytype holds the set-list action that is waiting to run. On load the
' form shows a splash. On close it saves its settings and tears down every client.
Imports syviFen
Imports ixdevio

Partial Public Class frmShow
    Inherits System.Windows.Forms.Form

#Region "Controls"

#End Region

#Region "Fields"

    ''' <summary>
    ''' Used in this file only for its filepart helper, which builds the file label for a single
    ''' loaded scene.
    ''' </summary>
    Private _djslData As clsMusicShow

    ' Scenes manager

    ' Set manager
    ' A SetList is a list of clsSong that make up a set of songs to play during a performance.

#End Region

#Region "Properties"

    ' our clients

    Public Sub logit(ByVal stack As djslStack, Optional ByVal severity As djslMessage.eSeverity = djslMessage.eSeverity.diag)

        ' A null stack is ignored. Otherwise each message is logged on its own, with its own
        ' severity, rather than as one combined entry.
        If stack Is Nothing Then Return

        For Each message In stack.Messages
            Me.logit(message, False)
        Next
    End Sub

    Friend Sub sheet_init(Optional ByVal clientname As String = "", Optional ByVal diagmode As djslComm.eDiagMode = djslComm.eDiagMode.none)

        ' Unlike switch_init, the client name is passed through unchanged and the client is always
        ' created.
        Me.sheet = New djslClient_Sheet(Me, clientname, diagmode, False, True)
    End Sub

    Private Sub sheet_message_handler(message As djslMessage) Handles sheet.Message

        ' Client messages already carry their own severity, so they go straight to the log.
        logit(message, False)
    End Sub

    ' Typed message handler for sheet (preferred)
    Private Sub sheet_message_response(msg As djslComm.rsMessage, senderName As String) Handles sheet.comm_message_response

        ' Typed counterpart of sheet_Response_handler: the rsMessage arrives already deserialized,
        ' so only its text is logged, at diag level.
        logit("message " & msg.Message, djslMessage.eSeverity.diag, False)
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.")>
    Private Sub sheet_Response_handler(packet As djslIPC.Packet) Handles sheet.Response

        ' Only packets tagged rsMessage are understood. Their AppXML payload is deserialized
        ' before the text is logged.
        If True = packet.XCheck("rsMessage") Then
            Dim msg As djslComm.rsMessage = djslXML.DeserializeFromString(Of djslComm.rsMessage)(packet.AppXML)
            logit("message " & msg.Message, djslMessage.eSeverity.diag, False)
            Return
        End If

        ' Any other packet is logged as a warning, prefixed with the sending partner's name, so
        ' unexpected traffic stays visible.
        logit(packet.SourcePartner.Name & " " & "unsupported response received:" & packet.DisplayString, djslMessage.eSeverity.warning, False)
    End Sub

    Private Sub sheet_Term()
        If sheet IsNot Nothing Then
            Try
                ' Teardown errors are logged and swallowed, so a failing sheet client cannot stop
                ' Form_Closing from terminating the remaining clients.
                sheet.Term()
            Catch ex As Exception
                logit(New djslMessage(String.Format("Error during Sheet teardown: {0}", ex.Message), djslMessage.eSeverity.err), False)
            End Try
        End If
    End Sub

    Public Sub switch_init(Optional ByVal clientname As String = "", Optional ByVal diagmode As djslComm.eDiagMode = djslComm.eDiagMode.none)

        ' The switch client is only created when the loaded device files support it. Otherwise
        ' switch stays Nothing and every switch path in this form is skipped.
        If SupportSwitch(showcontrol.showsupport.DeviceFiles) Then
            If String.IsNullOrEmpty(clientname) Then
                ' The client name always starts with the assembly name. For example, passing
                ' "stage" gives the assembly name followed by "_stage".
                clientname = My.Application.Info.AssemblyName
            Else
                clientname = My.Application.Info.AssemblyName & "_" & clientname
            End If

            Me.switch = New djslClient_Switch(Me, clientname, diagmode, False, True)
        Else
            logit("Switch not supported by devices, Switch client not initialized", djslMessage.eSeverity.warning, False)
        End If
    End Sub

    Private Sub switch_message_handler(message As djslMessage) Handles [switch].Message

        ' Same routing as sheet_message_handler, applied to the switch client.
        logit(message, False)
    End Sub

    ' Typed message handler for switch (preferred)
    Private Sub switch_message_response(msg As djslComm.rsMessage, senderName As String) Handles [switch].comm_message_response

        ' Typed switch response: only the message text is logged, at diag level.
        logit("message " & msg.Message, djslMessage.eSeverity.diag, False)
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.")>
    Private Sub switch_Response_handler(packet As djslIPC.Packet) Handles [switch].Response

        ' Same rsMessage check and AppXML deserialization as the sheet's raw response handler.
        If True = packet.XCheck("rsMessage") Then
            Dim msg As djslComm.rsMessage = djslXML.DeserializeFromString(Of djslComm.rsMessage)(packet.AppXML)
            logit("message " & msg.Message, djslMessage.eSeverity.diag, False)
            Return
        End If

        logit(packet.SourcePartner.Name & " " & "unsupported response received:" & packet.DisplayString, djslMessage.eSeverity.warning, False)
    End Sub

    Private Sub switch_Term()
        If switch IsNot Nothing Then
            Try
                ' As with the sheet, any exception is logged at error level and teardown carries
                ' on.
                switch.Term()
            Catch ex As Exception
                logit(New djslMessage(String.Format("Error during Switch teardown: {0}", ex.Message), djslMessage.eSeverity.err), False)
            End Try
        End If
    End Sub

#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "UI - event handlers"

    Private Sub btnOff_Click(sender As Object, e As EventArgs) Handles ButtonOff.Click

        dmx.Request_Command_AppOff(False)
    End Sub

    Private Sub btnsceneload_Click(sender As Object, e As EventArgs) Handles btnsceneload.Click

        ' Empty arguments leave the choice of scene to clsShowSupport. Nothing changes unless the
        ' returned scene reports IsLoaded.
        _scene = clsShowSupport.Current.GetScene("", Nothing)
        If _scene.IsLoaded Then
            lblscenefile.Text = "file:" & _djslData.filepart(_scene.XMLFile, True)
            ' A single scene's cues are its entry at 0 (its start), the one Scene_Manage sends.
            _sceneindex = 0
            _ScenesEntry = _scene.Scenes.ScenesEntry(_sceneindex)
            _active = eActive.eScene
            Scene_Manage()
        End If
    End Sub

    Private Sub btnScenesLoad_Click(sender As Object, e As EventArgs) Handles btnscenesload.Click

        ' Scene lists are navigated from position 1. SceneList_Manage disables Prev at 1 and Next
        ' at Count, so the index stays within 1..Count.
        _SceneList = clsShowSupport.Current.GetSceneList("", Nothing)
        If _SceneList.IsLoaded Then
            _active = eActive.eScenes
            sceneslabel.Text = "file:" & _SceneList.XMLFile
            UcSceneList1.LoadSceneList(_SceneList.Scenes)

            _sceneindex = 1
            SceneList_Manage()
        End If
    End Sub

    Private Sub btnScenesNext_Click(sender As Object, e As EventArgs) Handles btnscenesnext.Click

        ' No bounds check is done here. Moving past the end relies on SceneList_Manage having
        ' disabled this button at the last scene.
        _sceneindex += 1
        SceneList_Manage()
    End Sub

    Private Sub btnScenesPrev_Click(sender As Object, e As EventArgs) Handles btnscenesprev.Click

        _sceneindex -= 1
        SceneList_Manage()
    End Sub

    Private Sub btnsetload_Click(sender As Object, e As EventArgs) Handles btnsetload.Click

        ' Set lists use zero-based positions. Loading starts at entry 0 with dtPlay, so the first
        ' song may start playing straight away.
        _SetList = clsShowSupport.Current.GetSetList("", Nothing)
        If _SetList.IsLoaded Then
            _active = eActive.eSet
            songslabel.Text = _SetList.XMLFile
            UcSet1.LoadSet(_SetList)

            _setindex = 0
            SetList_Manage(eListDelayType.dtPlay)
        End If
    End Sub

    Private Sub btnsetnext_Click(sender As Object, e As EventArgs) Handles btnsetnext.Click

        ' Keeps _setindex within 0..Count-1. For example, with 3 entries the index stops at 2.
        ' PageDown reuses this handler and gets the same guard.
        If _setindex < _SetList.SetListEntries.Count - 1 Then
            _setindex += 1
            logit("btnsetnext songindex:" & _setindex.ToString, djslMessage.eSeverity.warning, False)
            SetList_Manage(eListDelayType.dtPlay)
        End If
    End Sub

    Private Sub btnsetprev_Click(sender As Object, e As EventArgs) Handles btnsetprev.Click

        ' Stops at entry 0. PageUp also goes through this check.
        If _setindex > 0 Then
            _setindex -= 1
            logit("btnsetprev songindex:" & _setindex.ToString, djslMessage.eSeverity.warning, False)
            SetList_Manage(eListDelayType.dtPlay)
        End If
    End Sub

    Private Sub btnsongload_click(sender As Object, e As EventArgs) Handles btnsongload.Click

        ' Marking the song as active makes Tab, Escape, PageUp and PageDown act on songs.
        _active = eActive.eSong
        Song_Manage(eSongCommand.scLoad, "")
    End Sub

    Private Sub btnsongPlay_Click(sender As Object, e As EventArgs) Handles btnsongPlay.Click

        Song_Manage(eSongCommand.scPlay, "")
    End Sub

    Private Sub btnsongRestart_Click(sender As Object, e As EventArgs) Handles btnsongRestart.Click

        Song_Manage(eSongCommand.scRestart, "")
    End Sub

    Private Sub btnsongResume_Click(sender As Object, e As EventArgs) Handles btnsongResume.Click

        Song_Manage(eSongCommand.scResume, "")
    End Sub

    Private Sub btnsongStop_Click(sender As Object, e As EventArgs) Handles btnsongStop.Click

        Song_Manage(eSongCommand.scStop, "")
    End Sub

    Private Sub Buttonconfigload_Click(sender As Object, e As EventArgs) Handles Buttonconfigload.Click

        ' An empty path lets clsShowConfig pick the file itself. If loading fails, the method
        ' returns before the scene buttons are rebuilt, so the existing buttons stay as they were.
        showconfig = New clsShowConfig(String.Empty)
        If Not showconfig.IsLoaded Then
            logit("device control/presets not loaded", djslMessage.eSeverity.warning, False)
            Return
        End If
        logit(showconfig.Status, djslMessage.eSeverity.diag)

        showconfig.Initialize_Buttons(gbscenes)

    End Sub

    Private Sub ButtonV_Click(sender As Object, e As EventArgs) Handles _
        Buttonlogv.Click, Buttonheliosv.Click, Buttondmxv.Click, Buttonchordv.Click,
        Buttonsheetv.Click, Buttoncountdownv.Click, Buttonswitchv.Click, Buttonavv.Click

        ' All eight verbose buttons share this handler. The sender is matched by reference, and a
        ' client that was never created is skipped.
        Dim button As Button = TryCast(sender, Button)
        If button Is Nothing Then Return

        ' Select Case True runs the first case whose test is True, which here means the first
        ' reference equality that matches.
        Select Case True
            Case button Is Buttonlogv
                If logger IsNot Nothing Then logger.SetVerboseButtonState(button, True)

            Case button Is Buttonavv
                If av IsNot Nothing Then av.SetVerboseButtonState(button, True)

            Case button Is Buttoncountdownv
                If countdown IsNot Nothing Then countdown.SetVerboseButtonState(button, True)

            Case button Is Buttondmxv
                If dmx IsNot Nothing Then dmx.SetVerboseButtonState(button, True)

            Case button Is Buttonheliosv
                If helios IsNot Nothing Then helios.SetVerboseButtonState(button, True)

            Case button Is Buttonsheetv
                If sheet IsNot Nothing Then sheet.SetVerboseButtonState(button, True)

            Case button Is Buttonchordv
                If chord IsNot Nothing Then chord.SetVerboseButtonState(button, True)

            Case button Is Buttonswitchv
                If switch IsNot Nothing Then switch.SetVerboseButtonState(button, True)

        End Select

    End Sub

#End Region

#Region "Devicecue manager"

    ''' <summary>
    ''' The whole cue collection goes to a client only when it holds at least one cue type that
    ''' client handles. It is not filtered per client.
    ''' </summary>
    Private Sub DeviceCues_Manage(ByVal devicecues As clsShowCues)

        If av IsNot Nothing Then
            ' The av client covers audio, camera, slide, still and WMP cues.
            If _
                devicecues.DevicecueExists(Of clsAudioCue) OrElse
                devicecues.DevicecueExists(Of clsCameraCue) OrElse
                devicecues.DevicecueExists(Of clsSlideCue) OrElse
                devicecues.DevicecueExists(Of clsStillCue) OrElse
                devicecues.DevicecueExists(Of clsWMPCue) Then
                av.Request_DeviceCues(devicecues, False)
            End If
        End If

        If dmx IsNot Nothing Then
            If devicecues.DevicecueExists(Of clsDMXCue) OrElse devicecues.DevicecueExists(Of clsDMXSDCue) Then dmx.Request_DeviceCues(devicecues, False)
        End If

        If helios IsNot Nothing Then
            If devicecues.DevicecueExists(Of clsHeliosCue) Then helios.Request_DeviceCues(devicecues, False)
        End If

        If [switch] IsNot Nothing Then
            ' The switch client covers both 4- and 8-channel USB relay cues. When the switch was
            ' never initialized, relay cues are dropped here.
            If devicecues.DevicecueExists(Of clsUSBRelay4Cue) OrElse devicecues.DevicecueExists(Of clsUSBRelay8Cue) Then [switch].Request_DeviceCues(devicecues, False)
        End If
    End Sub

#End Region

#Region "FORM - event handlers"

    ' Form - Events - Closing
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        logit("closing", djslMessage.eSeverity.diag, False)

        logit("saving settings", djslMessage.eSeverity.diag, False)
        ' The form's location and the current control file path are saved so that Form_Load and
        ' Form_Settings can restore them next time.
        My.Settings.FormPoint = MyBase.Location

        If showconfig IsNot Nothing Then
            My.Settings.ControlFile = showconfig.XMLFile
        End If
        My.Settings.Save()

        ' Every client is torn down even if one fails, because each Term wrapper catches its own
        ' errors. logger_Term comes last, after the teardowns that may log errors.
        av_Term()
        chord_Term()
        countdown_Term()
        dmx_term()
        helios_term()
        sheet_Term()
        switch_Term()
        logger_Term()
    End Sub

    ' Form - Events - Load
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load


        ' start form in proper location
        If My.Settings.FormPoint.IsEmpty Then
            ' When no position has been saved yet, WinEnviron works out a location from the form's
            ' size.
            Dim env As New WinEnviron
            Me.Location = env.FormLocation(My.Settings.FormPoint, Me.Size)
        Else
            Me.Location = My.Settings.FormPoint
        End If
        ' The designed size is kept before the client area is shrunk to the splash size below.
        _savedFormSize = Me.Size
        Me.MinimumSize = Size.Empty
        Me.MaximumSize = Size.Empty
        Me.TopMost = True

        ' start the splash

        Dim sLicense As String
        sLicense = My.Settings.LicenseCode
        ' The splash shows a fallback text when no license code is stored.
        If sLicense = String.Empty Then sLicense = "unlicensed version"

        With UcSplash1
            .Dock = DockStyle.None
            ' The form is sized to fit the splash exactly, with the splash at the origin, so only
            ' the splash shows during start-up.
            MyBase.ClientSize = .Size
            .Location = New System.Drawing.Point(0, 0)
            .Visible = True
            .BringToFront()
            .Init(sLicense, "Version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build)
        End With

        Me.ResumeLayout(True)
        Me.Refresh()

    End Sub

    ' supporting form load
    Private Sub Form_Settings()

        If My.Settings.ControlFile <> "" AndAlso IO.File.Exists(My.Settings.ControlFile) Then
            showconfig = New clsShowConfig(My.Settings.ControlFile)
        Else
            logit("no master control file in settings, loading " & clsMusicShow.MUSICSHOWMASTER, djslMessage.eSeverity.diag, False)
            showconfig = New clsShowConfig(clsMusicShow.MUSICSHOWMASTER)
        End If
        showconfig.Initialize_Buttons(gbscenes)
        logit("settings complete", djslMessage.eSeverity.diag, False)
    End Sub

    Private Sub gbverbose_VisibleChanged(sender As Object, e As EventArgs) Handles gbverbose.VisibleChanged

        If gbverbose.Visible Then
            If logger IsNot Nothing Then logger.SetVerboseButtonState(Buttonlogv, False)

            If av IsNot Nothing Then av.SetVerboseButtonState(Buttonavv, False)
            If switch IsNot Nothing Then switch.SetVerboseButtonState(Buttonswitchv, False)
            If countdown IsNot Nothing Then countdown.SetVerboseButtonState(Buttoncountdownv, False)
            If sheet IsNot Nothing Then sheet.SetVerboseButtonState(Buttonsheetv, False)
            If chord IsNot Nothing Then chord.SetVerboseButtonState(Buttonchordv, False)

            If dmx IsNot Nothing Then dmx.SetVerboseButtonState(Buttondmxv, False)
            If helios IsNot Nothing Then helios.SetVerboseButtonState(Buttonheliosv, False)
        End If

    End Sub

    ' form initializion and teardown
    Private Sub InitializeMessage(ByVal message As String, Optional ByVal percentincr As Integer = -1, Optional ByVal logtoo As Boolean = True)

        ' The Static value persists across calls, so progress adds up over the whole start-up. For
        ' example, increments of 40, 40 and 40 give 40, 80 and then 100, because the total is
        ' capped at 100.
        Static iPercent As Integer = 0

        Me.Text = message
        ' A zero or negative increment, including the default of -1, redraws the current
        ' percentage without moving it.
        If percentincr > 0 Then
            iPercent += percentincr
            If iPercent > 100 Then
                iPercent = 100
            End If
        End If
        If logtoo Then logit(message & String.Format("{0} complete", iPercent), djslMessage.eSeverity.diag, False)
        UcSplash1.UpdateSplash(iPercent)
        Me.Refresh()
    End Sub

#End Region

#Region "Keyboard manager"

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean

        ' When a scene list is active, PageDown and PageUp are bounded here directly, using the
        ' same 1..Count range as SceneList_Manage.
        If _active = eActive.eScenes Then
            If keyData = Keys.Tab Or keyData = Keys.Escape Then
                Song_Manage(eSongCommand.scClick, "")
                ' Returning True marks the key as handled, so Tab and Escape trigger a song click
                ' instead of moving focus or reaching the form.
                Return True
            End If

            If keyData = Keys.PageDown Then
                If _sceneindex < _SceneList.Scenes.Count Then
                    _sceneindex += 1
                    SceneList_Manage()
                End If
                Return True
            End If

            If keyData = Keys.PageUp Then
                If _sceneindex > 1 Then
                    _sceneindex -= 1
                    SceneList_Manage()
                End If
                Return True
            End If
        End If

        ' For songs and sets, paging goes through the set button handlers, which apply the
        ' set-list bounds themselves.
        If _active = eActive.eSong Or _active = eActive.eSet Then
            If keyData = Keys.Tab Or keyData = Keys.Escape Then
                Song_Manage(eSongCommand.scClick, "")
                Return True
            End If

            If keyData = Keys.PageDown Then
                btnsetnext_Click(New Object, New System.EventArgs)
                Return True
            End If

            If keyData = Keys.PageUp Then
                btnsetprev_Click(New Object, New System.EventArgs)
                Return True
            End If
        End If

        ' Any other key, or any key when nothing list-based is active, gets the normal form
        ' handling.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

#End Region

#Region "USER CONTROL - scene list manager"

    ' A SceneList (see class SceneList) is a collection of scenes. A scene is an entity.
    ' The SceneList is loaded into the UC_SceneList Flex control.
    Private Sub SceneList_Manage()

        logit("manage_scenelist sceneindex:" & _sceneindex.ToString, djslMessage.eSeverity.warning, False)
        ' The entry is read before the buttons are updated. Scene_Manage then sends this entry's
        ' cues.
        _ScenesEntry = _SceneList.Scenes.ScenesEntry(_sceneindex)

        ' configure buttons based on contents of a SceneList
        If _sceneindex = 1 Then
            btnscenesprev.Enabled = False
        Else
            btnscenesprev.Enabled = True
        End If

        ' For example, with 4 scenes, Next stays enabled at positions 1 to 3 and is disabled at 4.
        If _sceneindex < _SceneList.Scenes.Count Then
            btnscenesnext.Enabled = True
        Else
            btnscenesnext.Enabled = False
        End If

        Scene_Manage()
    End Sub

    Private Sub Scene_Manage()

        If _active = eActive.eScenes Then
            If _sceneindex = -2 Then
                btnsetprev.Enabled = False
            Else
                btnsetprev.Enabled = True
            End If

            If _setindex < 32768D Then
                btnsetnext.Enabled = True
            Else
                btnsetnext.Enabled = False
            End If
        End If

        ' The list control is highlighted with the same index used for ScenesEntry, and then the
        ' entry's device cues are dispatched.
        UcSceneList1.SelectScene(_sceneindex)
        DeviceCues_Manage(_ScenesEntry.DeviceCues)
    End Sub

    Private Sub Service_rsMedia(ByVal rsmedia As djslComm.rsMedia)

        With rsmedia

            ' The screen rectangle described by Snap is copied into a new bitmap of the same size,
            ' starting at Snap.point.
            If .Snap.size.Width > 0 AndAlso .Snap.size.Height <> 0 Then
                Dim bm As New Bitmap(.Snap.size.Width, .Snap.size.Height)
                Using g As Graphics = Graphics.FromImage(bm)
                    g.CopyFromScreen(.Snap.point, New Point(0, 0), .Snap.size)
                End Using
                Dim oldImage As Image = PictureBox.Image
                PictureBox.Image = bm
                ' The old image is disposed only after the new one is assigned, so the PictureBox
                ' never holds a disposed image.
                If oldImage IsNot Nothing Then oldImage.Dispose()
            End If

            Dim sPos As String = Nothing
            Dim sDuration As String = Nothing
            ' ShowTime fills the string arguments by reference, giving a position/duration text
            ' such as the state followed by pos/duration.
            clsMusicShow.ShowTime(.WMPPos, sPos)
            clsMusicShow.ShowTime(.WMPDuration, sDuration)

            Labelstate.Text = .WMPPlayState.ToString & " " & sPos & "/" & sDuration
        End With

    End Sub

#End Region

#Region "Set manager"

    Private Sub SetList_Delay()

        logit("manage_delay type:" & _listdelaytype.ToString, djslMessage.eSeverity.warning, False)

        ' The pending action is cleared before it runs. This way it fires only once, and a later
        ' call finds dtNone unless something sets a new action.
        If _listdelaytype = eListDelayType.dtPlay Then
            _listdelaytype = eListDelayType.dtNone
            Song_Manage(eSongCommand.scPlay, "")
        End If

        If _listdelaytype = eListDelayType.dtNext Then
            _listdelaytype = eListDelayType.dtNone
            ' Advancing reuses the Next button handler, so the end-of-list guard applies and
            ' SetList_Manage(dtPlay) loads the next song.
            btnsetnext_Click(New Object, New System.EventArgs)
        End If
    End Sub

#Region "setlist player"

    Private Sub SetList_Manage(ByVal [action] As eListDelayType)

        logit("manage_setlist songindex:" & _setindex.ToString & " action:" & [action].ToString, djslMessage.eSeverity.warning, False)

        ' The entry is read before any branch. Both the dtNext and dtPlay paths use its delay and
        ' command settings.
        Dim m As clsSetList.clsSetListEntry = _SetList.SetListEntries.Item(_setindex)
        If [action] = eListDelayType.dtNext AndAlso _setindex < _SetList.SetListEntries.Count Then

            ' get ready for next event after this one ends
            _listdelaytype = eListDelayType.dtNext

            If m.NextCommand = clsSetList.clsSetListEntry.eSetListAction.slaPlay Then
                With Timer_SetList_Delay
                    ' NextDelay is in seconds. For example, 5 gives a 5000 ms timer, and the
                    ' countdown client is sent 5.
                    .Interval = m.NextDelay * 1000
                    .Enabled = True
                    _elapsedtarget = m.NextDelay
                    countdown.Request_Command_AppCountDown(CInt(_elapsedtarget), False)
                    Timer_Elapsed.Enabled = True
                End With
            Else
                ' When the entry's next command is not slaPlay, the advance happens at once
                ' instead of waiting on the timer.
                SetList_Delay()
            End If
            Return
        End If

        logit("manage_setlist song:" & m.Song.XMLFile, djslMessage.eSeverity.warning, False)
        If _setindex = 0 Then
            btnsetprev.Enabled = False
        Else
            btnsetprev.Enabled = True
        End If
        If _setindex < _SetList.SetListEntries.Count - 1 Then
            btnsetnext.Enabled = True
        Else
            btnsetnext.Enabled = False
        End If

        ' The set control uses one-based rows, so entry 0 is row 1.
        UcSet1.SelectSong(_setindex + 1)

        ' The song is always loaded before any play decision, so a delayed or immediate play acts
        ' on this entry's song.
        Song_Manage(eSongCommand.scLoad, m.Song.XMLFile)

        If [action] = eListDelayType.dtPlay AndAlso m.PlayCommand = clsSetList.clsSetListEntry.eSetListAction.slaPlay Then

            ' get ready for next event after this one ends
            _listdelaytype = eListDelayType.dtPlay

            ' A PlayDelay of zero or less plays the song at once through SetList_Delay. Otherwise
            ' the play waits on the timer and the countdown.
            If m.PlayDelay > 0 Then
                Timer_SetList_Delay.Interval = m.PlayDelay * 1000
                Timer_SetList_Delay.Enabled = True
                _elapsedtarget = m.PlayDelay
                countdown.Request_Command_AppCountDown(CInt(_elapsedtarget), False)
                Timer_Elapsed.Enabled = True
            Else
                SetList_Delay()
            End If
        End If

    End Sub

#End Region

#End Region

End Class
