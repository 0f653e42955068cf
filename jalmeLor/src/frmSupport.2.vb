' Provides a support panel that either opens modal editor dialogs directly or forwards support
' requests to the form that owns it. Editor buttons create a frmdevice, frmSetList or frmScene,
' configure the scene editor with an edit type, show it modally and dispose it once it closes.
' Control, status, repos, ready, exit and validate buttons all go through Launch. Launch combines
' the clicked button's Tag with the kind of click to pick one eSupportType and passes it to the
' owner's Support_Manage. The window position is saved to settings when the form closes and
' restored on the next load.
Imports ixdevio
Imports MSI = jalmeLor.frmShow

Public Class frmSupport


    ''' <summary>
    ''' The device and set-list buttons open their own dialog forms modally; Using disposes each
    ''' form once ShowDialog returns.
    ''' </summary>
    Private Sub Buttondevice_Click(sender As Object, e As EventArgs) Handles Buttondevice.Click
        Using Dev As New frmdevice
            Dev.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonsetlist_Click(sender As Object, e As EventArgs) Handles Buttonsetlist.Click
        Using SL As New frmSetList
            SL.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' All the scene-style buttons share frmScene, and the edit type passed to SetupEditor before
    ''' ShowDialog decides what kind of item the editor works on, here AV titles.
    ''' </summary>
    Private Sub Buttonav_Click(sender As Object, e As EventArgs) Handles Buttonav.Click
        Using Av As New frmScene
            Av.SetupEditor(ixdevio.modHelpers.eEditType.etAVTitle, "")
            Av.ShowDialog()
        End Using
    End Sub

    Private Sub Buttondmx_Click(sender As Object, e As EventArgs) Handles Buttondmx.Click
        Using dmx As New frmScene
            dmx.SetupEditor(ixdevio.modHelpers.eEditType.etDMXTitle, "")
            dmx.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonhelios_Click(sender As Object, e As EventArgs) Handles Buttonhelios.Click
        Using hl As New frmScene
            hl.SetupEditor(ixdevio.modHelpers.eEditType.etHeliosTitle, "")
            hl.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonscenelist_Click(sender As Object, e As EventArgs) Handles Buttonscenelist.Click
        Using sl As New frmScene
            sl.SetupEditor(ixdevio.modHelpers.eEditType.etSceneTitle, "")
            sl.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' This button opens the shared editor in chord-title mode, while Buttonscenelist uses
    ''' scene-title mode.
    ''' </summary>
    Private Sub Buttonscene_Click(sender As Object, e As EventArgs) Handles Buttonscene.Click
        Using sc As New frmScene
            sc.SetupEditor(ixdevio.modHelpers.eEditType.etChordTitle, "")
            sc.ShowDialog()
        End Using
    End Sub


    Private Sub Buttonshow_Click(sender As Object, e As EventArgs) Handles Buttonshow.Click
        Using sts As New frmScene
            sts.SetupEditor(ixdevio.modHelpers.eEditType.etShowTitle, "")
            sts.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonsong_Click(sender As Object, e As EventArgs) Handles Buttonsong.Click
        Using s As New frmScene
            s.SetupEditor(ixdevio.modHelpers.eEditType.etSongTitle, "")
            s.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonswitch_Click(sender As Object, e As EventArgs) Handles Buttonswitch.Click
        Using sw As New frmScene
            sw.SetupEditor(ixdevio.modHelpers.eEditType.etSwitchTitle, "")
            sw.ShowDialog()
        End Using
    End Sub

    Private Sub Btnvalidate_Click(sender As Object, e As EventArgs) Handles BtnValidate.Click
        ' Validate goes through Launch as well, but its branch there ignores the click kind, so
        ' the ctValidate argument does not affect the result.
        Launch(CType(sender, Button), eClickType.ctValidate)
    End Sub

    ''' <summary>
    ''' These are the click kinds that Launch pairs with a button Tag; the handlers in this form
    ''' pass ctControl, ctStatus, ctRepos, ctReady, ctExit and ctValidate.
    ''' </summary>
    Private Enum eClickType
        ctControl
        ctStatus
        ctRepos
        ctReady
        ctContent
        ctManage
        ctValidate
        ctVelo
        ctExit
    End Enum
    ''' <summary>
    ''' One handler serves every control button; the sender's Tag, not the handler, tells Launch
    ''' which subsystem was clicked.
    ''' </summary>
    Private Sub Control_Click(sender As Object, e As EventArgs) Handles _
        Buttonavcontrol.Click,
        Buttonchordcontrol.Click,
        Buttoncountdowncontrol.Click,
        Buttondmxcontrol.Click,
        Buttonhelioscontrol.Click,
        Buttonlogcontrol.Click,
        Buttonshowcontrol.Click,
        Buttonsheetcontrol.Click,
        Buttonswitchcontrol.Click

        Launch(CType(sender, Button), eClickType.ctControl)

    End Sub

    ''' <summary>
    ''' Exit clicks map to the ste-prefixed types; Launch has no exit case for the log or show tags,
    ''' so such a click leaves stype at stNone.
    ''' </summary>
    Private Sub Exit_Click(sender As Object, e As EventArgs) Handles _
        Buttonavexit.Click,
        Buttonchordexit.Click,
        Buttoncountdownexit.Click,
        Buttondmxexit.Click,
        Buttonheliosexit.Click,
        Buttonsheetexit.Click,
        Buttonswitchexit.Click

        Launch(CType(sender, Button), eClickType.ctExit)

    End Sub

    ''' <summary>
    ''' The current screen position is stored here so that Load can put the window back in the same
    ''' place next time.
    ''' </summary>
    Private Sub frmSupport_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        My.Settings.SupportPoint = Me.Location
    End Sub

    Private Sub frmSupport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim mwe As New WinEnviron
        ' Point.IsEmpty is true when both coordinates are zero, which covers the unsaved default;
        ' a form closed exactly at (0,0) is treated the same way and keeps its default start
        ' position.
        If Not My.Settings.SupportPoint.IsEmpty Then
            ' The saved point is passed, together with the current size, through
            ' WinEnviron.FormLocation, and that result becomes the location instead of the raw
            ' saved point.
            Me.Location = mwe.FormLocation(My.Settings.SupportPoint, Me.Size)
        End If
    End Sub
    ''' <summary>
    ''' Turns a button and a click kind into one eSupportType with nested Select Case: the outer
    ''' level matches the Tag naming the subsystem and the inner level matches the click kind. Any
    ''' pair that is not listed leaves stype at stNone. For example, a button tagged "dmx" routed
    ''' through Status_Click gives stsDMX, and the same tag through Exit_Click gives steDMX.
    ''' </summary>
    Private Sub Launch(button As Button, clicktype As eClickType)

        Dim stype As MSI.eSupportType = MSI.eSupportType.stNone

        ' Tag is an Object, so each Case compares it against a string literal; a tag that matches
        ' none of them leaves stype at stNone.
        Select Case button.Tag
            Case "validate"
                stype = MSI.eSupportType.stValidate
            ' The log branch has no exit case, so only control, status, repos and ready clicks on
            ' a log-tagged button pick a type.
            Case "log"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcLog
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsLog
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpLog
                    Case eClickType.ctReady
                        stype = MSI.eSupportType.strLog
                End Select
            Case "av"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcAV
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsAV
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpAV
                    Case eClickType.ctReady
                        stype = MSI.eSupportType.strAV
                    Case eClickType.ctExit
                        stype = MSI.eSupportType.steAV
                End Select
            Case "countdown"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcCountDown
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsCountDown
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpCountDown
                    Case eClickType.ctReady
                        stype = MSI.eSupportType.strCountDown
                    Case eClickType.ctExit
                        stype = MSI.eSupportType.steCountDown
                End Select
            Case "switch"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcSwitch
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsSwitch
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpSwitch
                    Case eClickType.ctReady
                        stype = MSI.eSupportType.strSwitch
                    Case eClickType.ctExit
                        stype = MSI.eSupportType.steSwitch
                End Select
            Case "show"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcShow
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsShow
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpShow
                    Case eClickType.ctReady
                        ' For show, Ready closes this support window instead of choosing a type,
                        ' and the rest of Launch then runs with stype still at stNone.
                        Me.Close()
                End Select
            Case "sheet"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcSheet
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsSheet
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpSheet
                    Case eClickType.ctReady
                        stype = MSI.eSupportType.strSheet
                    Case eClickType.ctExit
                        stype = MSI.eSupportType.steSheet
                End Select
            Case "chord"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcChord
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsChord
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpChord
                    Case eClickType.ctReady
                        stype = MSI.eSupportType.strChord
                    Case eClickType.ctExit
                        stype = MSI.eSupportType.steChord
                End Select
            Case "dmx"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcDMX
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsDMX
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpDMX
                    Case eClickType.ctReady
                        stype = MSI.eSupportType.strDMX
                    Case eClickType.ctExit
                        stype = MSI.eSupportType.steDMX
                End Select
            Case "helios"
                Select Case clicktype
                    Case eClickType.ctControl
                        stype = MSI.eSupportType.stcHelios
                    Case eClickType.ctStatus
                        stype = MSI.eSupportType.stsHelios
                    Case eClickType.ctRepos
                        stype = MSI.eSupportType.stpHelios
                    Case eClickType.ctReady
                        stype = MSI.eSupportType.strHelios
                    Case eClickType.ctExit
                        stype = MSI.eSupportType.steHelios
                End Select
        End Select

        ' The enum is converted to Boolean here, so Support_Manage runs only when stype's
        ' underlying value is nonzero. TryCast yields Nothing when the owner is not a frmShow, so
        ' this form must be shown with a frmShow owner for the call to reach it.
        If stype Then TryCast(Me.Owner, MSI).Support_Manage(stype)

    End Sub
    ''' <summary>
    ''' Ready clicks map to the str-prefixed types, except for the show tag, where Launch closes
    ''' this form instead.
    ''' </summary>
    Private Sub Ready_click(sender As Object, e As EventArgs) Handles _
        Buttonavready.Click,
        Buttonchordready.Click,
        Buttoncountdownready.Click,
        Buttondmxready.Click,
        Buttonheliosready.Click,
        Buttonlogready.Click,
        Buttonshowready.Click,
        Buttonsheetready.Click,
        Buttonswitchready.Click
        Launch(CType(sender, Button), eClickType.ctReady)
    End Sub


    ''' <summary>
    ''' Repos clicks map to the stp-prefixed support type of the tagged subsystem.
    ''' </summary>
    Private Sub Repos_Click(sender As Object, e As EventArgs) Handles _
        Buttonavrepos.Click,
        Buttonchordrepos.Click,
        Buttoncountdownrepos.Click,
        Buttondmxrepos.Click,
        Buttonheliosrepos.Click,
        Buttonlogrepos.Click,
        Buttonsheetrepos.Click,
        Buttonswitchrepos.Click,
        Buttonshowrepos.Click,
        Buttonshowrepos.Click
        Launch(CType(sender, Button), eClickType.ctRepos)
    End Sub

    ''' <summary>
    ''' Status clicks map to the sts-prefixed support type of the tagged subsystem.
    ''' </summary>
    Private Sub Status_Click(sender As Object, e As EventArgs) Handles _
        ButtonLogStatus.Click,
        Buttonavstatus.Click,
        Buttonchordstatus.Click,
        Buttoncountdownstatus.Click,
        Buttondmxstatus.Click,
        Buttonheliosstatus.Click,
        Buttonshowstatus.Click,
        Buttonsheetstatus.Click,
        Buttonswitchstatus.Click
        Launch(CType(sender, Button), eClickType.ctStatus)
    End Sub

    Private Sub ButtonHelp_Click_1(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        ' Help is delegated to the shared clsMusicShow helper with the "Support" topic.
        clsMusicShow.ShowHelp("Support", "")
    End Sub

    Private Sub ButtonLicense_Click_1(sender As Object, e As EventArgs) Handles ButtonLicense.Click
        ' The license dialog is modal and is disposed by Using once it closes.
        Using f As New frmLicense
            f.ShowDialog()
        End Using
    End Sub

    Private Sub ButtonEnd_Click_1(sender As Object, e As EventArgs) Handles ButtonEnd.Click
        ' Close still raises the Closing event, so the position is saved the same way as when the
        ' window's own close box is used.
        Me.Close()
    End Sub

End Class
