' Runs a randomized stress test of the show's device cues, plus the form's scene-button,
' update-dialog and startup handlers. Start resets the tracked device state and starts a timer.
' Each tick rolls a separate chance for each device, gathers every chosen cue into one ShowCues
' batch, and passes it once to the parent form's DeviceCues_Manage. The per-device state fields
' carry over between ticks, so each new cue follows on from the last one sent. Stop halts the
' timer and then sends a batch that stops, hides or zeroes every device and turns DMX off.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports cyvoVan
Imports lorvitroUC
Imports ixdevio
Imports ixdevio.clsLayouts
Imports ixdevio.DevConfig
Imports ixdevio.lorvitroMessages
Imports ixdevio.lorvitroMessages.lorvitroMessage
Imports Microsoft.VisualBasic.Devices
Imports Velopack
Imports Velopack.Sources

Partial Public Class frmShow
    Inherits Form

    Partial Private Class clsStressTester

        ' State tracking variables to ensure we don't make logical impossibilities

        Public Sub Start(Optional intervalSeconds As Double = 4.0)
            ' Every tracking field is reset, so a restart assumes all devices are off, whatever
            ' cues the previous run left active.
            _tickCount = 0
            _cameraState = eCamState.Off
            _activeCamera = String.Empty
            _wmpState = eMediaState.Stopped
            _stillActive = False
            _slideActive = False
            _audioActive = False
            _heliosActive = False

            ' The interval is given in milliseconds, so the default of 4.0 seconds gives 4000 and
            ' 0.5 gives 500.
            _timer.Interval = CInt(intervalSeconds * 1000)
            _timer.Start()
            _parent.logit($"[STRESS TEST] Engine Started. Tick interval: {intervalSeconds:0.0}s", eSeverity.msInfo, False)
        End Sub

        ''' <summary>
        ''' The timer is stopped before the blackout so that no later tick can start devices again
        ''' after cleanup. State fields are left as they are, since Start resets them.
        ''' </summary>
        Public Sub [Stop]()
            _timer.Stop()
            _parent.logit("[STRESS TEST] Engine Stopped. Sending Stage Blackout...", eSeverity.msInfo, False)
            SendMasterBlackout()
        End Sub

        ''' <summary>
        ''' Each device block rolls its own chance, so a tick can fire any mix of devices, including
        ''' none.
        ''' </summary>
        Private Sub _timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
            _tickCount += 1

            ' Cues go into a single batch that is dispatched once at the end of the tick. Every
            ' cue added is paired with a cueLogs entry, so cueLogs also shows whether the batch
            ' holds anything.
            Dim cues As New ShowCues()
            Dim cueLogs As New List(Of String)()

            ' 1. PHYSICAL CONTROL - Camera (High Concurrency Test)
            If _rnd.Next(100) < 65 Then
                ' The camera follows the cycle Off to Ready, then Ready to Live or back to Off,
                ' then Live to Off, with one step per tick that passes the 65% roll.
                Select Case _cameraState
                    Case eCamState.Off
                        ' A camera is chosen only when leaving Off, and the Show and abort cues
                        ' from Ready reuse it.
                        _activeCamera = If(_rnd.Next(2) = 0, "Camera1", "Camera2")
                        cues.Devicecue_Update(New CameraCue With {
                            .DeviceName = "Camera",
                            .CameraName = _activeCamera,
                            .Action = ShowCue.eCueAction.Ready,
                            .Layout = RandomLayout()
                        })
                        _cameraState = eCamState.Ready
                        cueLogs.Add($"Cam:Ready({_activeCamera})")

                    Case eCamState.Ready
                        ' From Ready, 80% of rolls go live and 20% abort straight back to Off.
                        If _rnd.Next(100) < 80 Then
                            ' Ready -> Show
                            cues.Devicecue_Update(New CameraCue With {
                                .DeviceName = "Camera",
                                .CameraName = _activeCamera,
                                .Action = ShowCue.eCueAction.Show,
                                .Layout = RandomLayout()
                            })
                            _cameraState = eCamState.Live
                            cueLogs.Add($"Cam:Show({_activeCamera})")
                        Else
                            ' Ready -> Stop/Reset
                            cues.Devicecue_Update(New CameraCue With {
                                .DeviceName = "Camera",
                                .CameraName = _activeCamera,
                                .Action = ShowCue.eCueAction.Stop
                            })
                            _cameraState = eCamState.Off
                            _activeCamera = String.Empty
                            cueLogs.Add("Cam:AbortToStop")
                        End If

                    Case eCamState.Live
                        ' Live -> Stop, possibly on the other camera
                        Dim switchAngle = _rnd.Next(2) = 0
                        ' Half the time the closing cue names "Camera0" rather than the camera
                        ' that went live, and it picks Hide or Stop at random. The state returns
                        ' to Off either way, so the next Ready chooses a camera afresh.
                        Dim cueToFire = If(switchAngle, "Camera0", _activeCamera)
                        cues.Devicecue_Update(New CameraCue With {
                            .DeviceName = "Camera",
                            .CameraName = cueToFire,
                            .Action = If(_rnd.Next(2) = 0, ShowCue.eCueAction.Hide, ShowCue.eCueAction.Stop)
                        })
                        _cameraState = eCamState.Off
                        _activeCamera = String.Empty
                        cueLogs.Add("Cam:Off")
                End Select
            End If

            ' 2. PHYSICAL CONTROL - Windows Media Player
            If _rnd.Next(100) < 55 Then
                ' WMP follows Stopped, Playing and Paused states. Leaving Stopped needs a WMPVideo
                ' entry in the repository. With none, the state stays Stopped and nothing is
                ' queued or logged.
                Select Case _wmpState
                    Case eMediaState.Stopped
                        Dim vid = GetRandomEntry(ShowRepository.eEntryType.WMPVideo)
                        If vid IsNot Nothing Then
                            _wmpFile = vid.EntityName
                            ' Volume is either 0 or 100, picked at random for each play cue.
                            cues.Devicecue_Update(New WMPCue With {
                                .DeviceName = "WMP",
                                .File = _wmpFile,
                                .Action = ShowCue.eCueAction.Play,
                                .Volume = If(_rnd.Next(2) = 0, 0, 100),
                                .Layout = RandomLayout()
                            })
                            _wmpState = eMediaState.Playing
                            cueLogs.Add($"WMP:Play({_wmpFile})")
                        End If
                    Case eMediaState.Playing
                        ' While playing, 40% of rolls pause and 60% stop. Pause, Resume and Stop
                        ' cues carry no file name.
                        If _rnd.Next(100) < 40 Then
                            ' Play -> Pause
                            cues.Devicecue_Update(New WMPCue With {
                                .DeviceName = "WMP",
                                .Action = ShowCue.eCueAction.Pause
                            })
                            _wmpState = eMediaState.Paused
                            cueLogs.Add("WMP:Pause")
                        Else
                            ' Play -> Stop
                            cues.Devicecue_Update(New WMPCue With {
                                .DeviceName = "WMP",
                                .Action = ShowCue.eCueAction.Stop
                            })
                            _wmpState = eMediaState.Stopped
                            _wmpFile = String.Empty
                            cueLogs.Add("WMP:Stop")
                        End If
                    ' While paused, 60% of rolls resume and 40% stop, which clears the remembered
                    ' file.
                    Case eMediaState.Paused
                        ' Paused -> Resume or Stop
                        If _rnd.Next(100) < 60 Then
                            cues.Devicecue_Update(New WMPCue With {
                                .DeviceName = "WMP",
                                .Action = ShowCue.eCueAction.Resume
                            })
                            _wmpState = eMediaState.Playing
                            cueLogs.Add("WMP:Resume")
                        Else
                            cues.Devicecue_Update(New WMPCue With {
                                .DeviceName = "WMP",
                                .Action = ShowCue.eCueAction.Stop
                            })
                            _wmpState = eMediaState.Stopped
                            _wmpFile = String.Empty
                            cueLogs.Add("WMP:Stop")
                        End If
                End Select
            End If

            ' 3. STANDARD SINGLE-ENTITY MEDIA (Still, Slide, Audio)
            ' Still Image
            If _rnd.Next(100) < 45 Then
                ' The still image toggles on each passing 45% roll. Showing needs a StillImage
                ' entry, while hiding needs nothing and always succeeds.
                If Not _stillActive Then
                    Dim still = GetRandomEntry(ShowRepository.eEntryType.StillImage)
                    If still IsNot Nothing Then
                        cues.Devicecue_Update(New StillCue With {.DeviceName = "Still", .File = still.EntityName, .Action = ShowCue.eCueAction.Show, .Layout = RandomLayout()})
                        _stillActive = True
                        cueLogs.Add($"Still:Show({still.EntityName})")
                    End If
                Else
                    cues.Devicecue_Update(New StillCue With {.DeviceName = "Still", .Action = ShowCue.eCueAction.Hide})
                    _stillActive = False
                    cueLogs.Add("Still:Hide")
                End If
            End If

            ' Slide Show
            If _rnd.Next(100) < 35 Then
                ' The slide show toggles the same way on a 35% roll, and starting needs a
                ' SlideShow entry.
                If Not _slideActive Then
                    Dim sld = GetRandomEntry(ShowRepository.eEntryType.SlideShow)
                    If sld IsNot Nothing Then
                        cues.Devicecue_Update(New SlideCue With {.DeviceName = "Slide", .File = sld.EntityName, .Action = ShowCue.eCueAction.Play, .Layout = RandomLayout()})
                        _slideActive = True
                        cueLogs.Add($"Slide:Play({sld.EntityName})")
                    End If
                Else
                    cues.Devicecue_Update(New SlideCue With {.DeviceName = "Slide", .Action = ShowCue.eCueAction.Stop})
                    _slideActive = False
                    cueLogs.Add("Slide:Stop")
                End If
            End If

            ' Audio
            If _rnd.Next(100) < 30 Then
                ' Audio toggles on a 30% roll and always plays at a fixed volume of 80, with no
                ' layout.
                If Not _audioActive Then
                    Dim mus = GetRandomEntry(ShowRepository.eEntryType.Audio)
                    If mus IsNot Nothing Then
                        cues.Devicecue_Update(New AudioCue With {.DeviceName = "Audio", .File = mus.EntityName, .Action = ShowCue.eCueAction.Play, .Volume = 80})
                        _audioActive = True
                        cueLogs.Add($"Audio:Play({mus.EntityName})")
                    End If
                Else
                    cues.Devicecue_Update(New AudioCue With {.DeviceName = "Audio", .Action = ShowCue.eCueAction.Stop})
                    _audioActive = False
                    cueLogs.Add("Audio:Stop")
                End If
            End If

            ' Helios (Hardware Light Show)
            If _rnd.Next(100) < 40 Then
                ' Helios toggles on a 40% roll. The repository entry name goes into ConfigFile
                ' rather than File.
                If Not _heliosActive Then
                    Dim hel = GetRandomEntry(ShowRepository.eEntryType.Helios)
                    If hel IsNot Nothing Then
                        cues.Devicecue_Update(New HeliosCue With {.DeviceName = "Helios", .ConfigFile = hel.EntityName, .Action = ShowCue.eCueAction.Show})
                        _heliosActive = True
                        cueLogs.Add($"Helios:Show({hel.EntityName})")
                    End If
                Else
                    cues.Devicecue_Update(New HeliosCue With {.DeviceName = "Helios", .Action = ShowCue.eCueAction.Stop})
                    _heliosActive = False
                    cueLogs.Add("Helios:Stop")
                End If
            End If

            ' 4. MULTI-ENTITY / LOW CONCURRENCY HARDWARE (usbrelay4, DMX Interfaces)
            ' usbrelay4 (Test the multi-entity cue merging loop!)
            If _rnd.Next(100) < 60 Then
                ' The relay cue has no tracked state. Each of the four switches is set on its own
                ' to the string "0" or "1", so a tick can send any of the 16 combinations.
                cues.Devicecue_Update(New usbrelay4Cue With {
                    .DeviceName = "usbrelay4",
                    .Action = ShowCue.eCueAction.Show,
                    .SW1 = _rnd.Next(2).ToString(),
                    .SW2 = _rnd.Next(2).ToString(),
                    .SW3 = _rnd.Next(2).ToString(),
                    .SW4 = _rnd.Next(2).ToString()
                })
                cueLogs.Add("Relays:Flip")
            End If

            ' DMX Interfaces (Test Scene & Raw payload loading)
            If _rnd.Next(100) < 60 Then
                ' The DMX target is drawn from the repository devices marked DMXEligible. With
                ' none, the DMX block adds nothing.
                Dim dmxDevices = ShowRepository.Current.GetAllDevices().Where(Function(d) d.DMXEligible).ToList()
                If dmxDevices.Any() Then
                    Dim dmxDevice = dmxDevices(_rnd.Next(dmxDevices.Count))

                    ' Look for DMX Scenes in our Show Repository
                    Dim dmxGroup = ShowRepository.Current.GetGroup(ShowRepository.eEntryType.DMXCue, dmxDevice.EntityName)
                    ' A stored scene is used only when the chosen device has a non-empty DMXCue
                    ' group and a coin flip passes. Otherwise the raw branch runs.
                    If dmxGroup IsNot Nothing AndAlso dmxGroup.Values.Any() AndAlso _rnd.Next(2) = 0 Then
                        ' Execute an actual DMX Scene asset
                        Dim scenes = dmxGroup.Values.ToList()
                        Dim targetScene = scenes(_rnd.Next(scenes.Count))
                        cues.Devicecue_Update(New DMXCue With {
                            .DeviceName = dmxDevice.EntityName,
                            .CueFile = targetScene.EntityName,
                            .Action = ShowCue.eCueAction.Show
                        })
                        cueLogs.Add($"DMX:Cue({dmxDevice.EntityName}.{targetScene.EntityName})")
                    Else
                        ' Direct fallback pulse of raw payloads (useful if repository is empty)
                        Dim isBlackout = (_rnd.Next(3) = 0)
                        ' One roll in three sends "black", the rest send "dim", and the log shows
                        ' them as Blackout or Active.
                        cues.Devicecue_Update(New DMXCue With {
                            .DeviceName = dmxDevice.EntityName,
                            .CueFile = If(isBlackout, "black", "dim"),
                            .Action = ShowCue.eCueAction.Show
                        })
                        cueLogs.Add($"DMX:Raw({dmxDevice.EntityName}:{If(isBlackout, "Blackout", "Active")})")
                    End If
                End If
            End If

            ' =========================================================
            ' EXECUTE CUES AND LOG STATUS
            ' =========================================================
            If cueLogs.Any() Then
                ' The log line is written before dispatch, so the tick number and cue summary
                ' appear even if handling the batch fails.
                _parent.logit($"[STRESS TEST #{_tickCount}] {String.Join(" | ", cueLogs)}", eSeverity.msInfo, False)
                _parent.DeviceCues_Manage(cues)
            Else
                _parent.logit($"[STRESS TEST #{_tickCount}] Empty Tick (Rest)", eSeverity.msInfo, False)
            End If
        End Sub

        ''' <summary>
        ''' The blackout ignores the tracked state and covers every device type the tester drives,
        ''' so devices it started are stopped even after a restart. The camera stop is aimed at
        ''' "Camera0". DMX is not part of the batch and is turned off by a separate call after the
        ''' batch is sent.
        ''' </summary>
        Private Sub SendMasterBlackout()
            ' Executes a complete cleanup command sequence to ensure your show state and devices are left clean
            Dim blackouts As New ShowCues()
            blackouts.Devicecue_Update(New CameraCue With {.DeviceName = "Camera", .CameraName = "Camera0", .Action = ShowCue.eCueAction.Stop})
            blackouts.Devicecue_Update(New WMPCue With {.DeviceName = "WMP", .Action = ShowCue.eCueAction.Stop})
            blackouts.Devicecue_Update(New StillCue With {.DeviceName = "Still", .Action = ShowCue.eCueAction.Hide})
            blackouts.Devicecue_Update(New SlideCue With {.DeviceName = "Slide", .Action = ShowCue.eCueAction.Stop})
            blackouts.Devicecue_Update(New AudioCue With {.DeviceName = "Audio", .Action = ShowCue.eCueAction.Stop})
            blackouts.Devicecue_Update(New HeliosCue With {.DeviceName = "Helios", .Action = ShowCue.eCueAction.Stop})
            blackouts.Devicecue_Update(New usbrelay4Cue With {
                .DeviceName = "usbrelay4",
                .Action = ShowCue.eCueAction.Show,
                .SW1 = "0",
                .SW2 = "0",
                .SW3 = "0",
                .SW4 = "0"
            })

            _parent.DeviceCues_Manage(blackouts)
            _parent.dmx_Request_Command_AppOff()
        End Sub

        ' =========================================================
        ' HELPER GENERATORS
        ' =========================================================
        Private Function RandomLayout() As clsLayout
            ' 70% of calls return a new clsLayout with no values set. The other 30% get random
            ' placement.
            Dim l As New clsLayout()
            ' 30% chance to have a specific random layout assigned
            If _rnd.Next(100) >= 70 Then
                ' Random.Next excludes its upper bound. The point is therefore 1 to 30 on each
                ' axis, the size is 40 to 79 each way, drift is 0 or 10 to 59, and ZOrder is 1 to
                ' 10.
                l.Point = New Point(_rnd.Next(1, 31), _rnd.Next(1, 31))
                l.Size = New Size(40 + _rnd.Next(40), 40 + _rnd.Next(40))
                l.Drift = If(_rnd.Next(2) = 0, 0, _rnd.Next(10, 60))

                ' Enable ZOrder priority testing
                l.ZOrder = _rnd.Next(1, 11)
            End If
            Return l
        End Function

        ''' <summary>
        ''' Returns Nothing when the type has no group or the group is empty. Every caller then
        ''' skips its cue and leaves its state unchanged.
        ''' </summary>
        Private Function GetRandomEntry(type As ShowRepository.eEntryType) As ShowRepository.ShowEntry
            Dim group = ShowRepository.Current.GetGroup(type)
            If group Is Nothing OrElse Not group.Values.Any() Then Return Nothing
            Dim items = group.Values.ToList()
            Return items(_rnd.Next(items.Count))
        End Function

        ''' <summary>
        ''' Tracks the camera lifecycle between ticks. Live is reached only from Ready.
        ''' </summary>
        Private Enum eCamState
            Off
            Ready
            Live
        End Enum

        ''' <summary>
        ''' Tracks WMP between ticks. Paused is reached only from Playing.
        ''' </summary>
        Private Enum eMediaState
            Stopped
            Playing
            Paused
        End Enum
    End Class

    Private Async Sub ButtonScene_Click(sender As Object, e As EventArgs) Handles Buttonscene8.Click, Buttonscene7.Click, Buttonscene6.Click, Buttonscene5.Click, Buttonscene4.Click, Buttonscene3.Click, Buttonscene2.Click, Buttonscene1.Click
        'handle scene button click
        Me.logit("scene clicked:" & sender.tag.ToString, eSeverity.msInfo, False)
        ' When no show configuration is loaded, the click is only logged.
        If showconfig IsNot Nothing Then
            ' The button's Tag is accessed late-bound, since sender is an Object. Its value is
            ' converted to an integer and used as the index of the scene entry, so each button's
            ' Tag must hold an index that is valid for ScenesEntries.
            Dim FoundScene As Scenes.ScenesEntry = showconfig.SceneList.Scenes.ScenesEntries.Item(CInt(sender.tag))
            logit(FoundScene.Status, eSeverity.msInfo)
            ' The scene's stored cues go through the same DeviceCues_Manage path as the
            ' stress-test batches.
            Me.DeviceCues_Manage(FoundScene.ShowCues)
        End If
    End Sub

    Public Async Sub Check_Updates_Manage()

        ' The point (0, button height) in the button's own coordinates is the button's bottom-left
        ' corner. Converting it to screen coordinates places the dialog just below the updates
        ' button.
        Dim formLocation As New Point(0, btnupdates.Height)

        Using frm As New frmUpdates(btnupdates.PointToScreen(formLocation))
            ' Only an OK result acts on the choice. Any other way of closing the dialog does
            ' nothing, and Using disposes the dialog in every case.
            If frm.ShowDialog(Me) = DialogResult.OK Then
                Select Case frm.SelectedUpdateType
                    Case frmUpdates.eUpdateType.Content
                        Dim f As New clsContentManager()
                        ' A content update is awaited with this form and True, so the handler
                        ' resumes only after it finishes.
                        Await f.Content_ManageAsync(Me, True)
                    Case frmUpdates.eUpdateType.Velopack
                        Velo_Manage()
                End Select
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Initialize runs after the form is first displayed rather than during construction or Load.
    ''' </summary>
    Private Async Sub frmShow_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Await Me.Initialize()
    End Sub
End Class
