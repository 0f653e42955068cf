' Runs the main show form's startup and routes its support commands to the helper clients.
' Initialize starts the logger first, then checks content and device control, then starts each
' client (av, countdown, sheet, chord, switch, dmx and, if enabled, helios) in a fixed order,
' keeping each in a name-keyed dictionary. InitializeCheckAsync polls that dictionary until no
' client is still initializing or time runs out, and Initialize then asks the user about each
' client that is not running. Support_Manage maps a support type onto a reposition, status,
' control-mode, ready or terminate request on the matching client field, which these methods share
' with the rest of the form.
Option Compare Text
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text.Json
Imports lorvitroUC.lorvitroUCHelper
Imports ixdevio
Imports diag = System.Diagnostics
Imports io = System.IO
Imports VB = Microsoft.VisualBasic
Imports m = System.Windows.Forms
Partial Public Class frmShow
    Inherits Form

#Region "Initialize and close"

    ''' <summary>
    ''' Any failure in a required step (logger, content, device control) closes the form and ends
    ''' here. A failing client only asks the user, who may choose to carry on without it.
    ''' </summary>
    Public Async Function Initialize() As Task

        ' Collects each started client under a display name so the wait loop and the failure
        ' prompt can cover all of them in one pass; helios is added only when it is enabled.
        Dim servers As New Dictionary(Of String, lorvitroComm)

        InitializeMessage("Establishing logging", -1, False)
        logger_init()
        ' The logger must be running before any other step, because every later step reports
        ' through logit.
        If logger.State <> lorvitroIPC.eState.eRunning Then
            MessageBox.Show(Me, "Logger failed to initialize, cannot continue", "Initialization Error")
            Me.Close()
            Exit Function
        Else
            servers.Add("logger", logger)
        End If
        InitializeMessage("logger initialized", 5)


        'check the filesystem for music
        InitializeMessage("verifying samples")
        Dim content As New clsContentManager
        ' A False result from the content check ends startup by closing the form; the steps after
        ' it never run.
        If Await content.Content_ManageAsync(Me) = False Then
            Me.Close()
            Exit Function
        End If
        InitializeMessage("samples verified", 5)

        InitializeMessage("establishing device control")
        showcontrol = New clsShowControl
        ' Device-control errors are copied onto a fresh stack at notice level, then logged as one
        ' critical entry before the form closes.
        If showcontrol.ContainsErrors Then
            stack = New lorvitroStack
            stack.Push(showcontrol.Stack, lorvitroMessage.eSeverity.eNotice)
            logit(stack, lorvitroMessage.eSeverity.eCritical)

            MessageBox.Show(Me, "devices failed to initialize, cannot continue", "Initialization Error")
            Me.Close()
            Exit Function
        End If
        InitializeMessage("device control initialized", 10)

        InitializeMessage("initialize settings")
        Form_Settings()
        InitializeMessage("settings initialized", 3)

        InitializeMessage("av inititialization")
        av_init()
        ' The client is added even if av_init left it Nothing; both the wait loop and the failure
        ' prompt treat Nothing entries separately.
        servers.Add("av", av)
        InitializeMessage("av initialized", 5)

        InitializeMessage("countdown init")
        countdown_init()
        servers.Add("countdown", countdown)
        InitializeMessage("countdown initialized", 2)

        InitializeMessage("sheet init")
        sheet_init()
        servers.Add("sheet", sheet)
        InitializeMessage("sheet initialized", 2)

        InitializeMessage("chord init")
        chord_init()
        servers.Add("chord", chord)
        InitializeMessage("chord initialized", 2)

        InitializeMessage("switch init")
        switch_init()
        servers.Add("switch", switch)
        InitializeMessage("switch initialized", 5)

        InitializeMessage("dmx init")
        dmx_init()
        servers.Add("dmx", dmx)
        InitializeMessage("dmx initialized", 15)

        ' When HeliosSupport is off, helios is neither started nor tracked, so it never counts in
        ' the startup checks.
        If showconfig.HeliosSupport = True Then
            InitializeMessage("helios init")
            helios_init()
            servers.Add("helios", helios)
            InitializeMessage("helios initialized", 15)
        End If

        InitializeMessage("instantiate data")
        _lorvitroData = New clsMusicShow
        InitializeMessage("data instantiated", 5)

        InitializeMessage("loading buttons")
        'must be called after music import
        Song_Manage(eSongCommand.scHide)
        InitializeMessage("buttons loaded", 1)

        InitializeMessage("checking app initialization")

        ' Gives clients that are still starting up to 10 seconds to leave the initializing state
        ' before they are judged.
        Await InitializeCheckAsync(servers, 10)

        ' Each entry that is Nothing or not running, including one still initializing after the
        ' timeout, gets its own prompt. OK moves on to the next client; Cancel closes the form.
        For Each server In servers
            If server.Value Is Nothing OrElse server.Value.State <> lorvitroIPC.eState.eRunning Then
                Dim answer As DialogResult = MessageBox.Show(Me, server.Key & " failed to initialize, continue or cancel?", "Initialization Error", MessageBoxButtons.OKCancel)

                If answer = DialogResult.Cancel Then
                    Me.Close()
                    Exit Function
                End If
            End If
        Next

        InitializeMessage("ready for use", 100)

        'remove splash control
        UcSplash1.Visible = False
        ' Taken out of the Controls collection before Dispose so the form no longer holds the
        ' disposed splash.
        Me.Controls.Remove(UcSplash1)
        UcSplash1.Dispose()

        Me.Text = "Music Show"
        ' Setting the size, MaximumSize and MinimumSize to the same saved value fixes the form at
        ' that size so the user cannot resize it.
        Me.Size = _savedFormSize
        Me.MaximumSize = _savedFormSize
        Me.MinimumSize = _savedFormSize
        Me.TopMost = False

        Me.BringToFront()
        Me.Activate()

        ' Registration is offered only until HasRegistered is saved as True.
        If My.Settings.HasRegistered Then Exit Function
        'Registration
        Dim license As New clsMusicShow.Product(clsMusicShow.Product.eProduct.eMusicShow, My.Application, My.Settings.LicenseCode)

        ' Ask for email address
        Dim email As String = InputBox(
        "Welcome to MusicShow!" & vbCrLf & vbCrLf &
        "Please register your email to receive free tutorials, DMX fixture profiles, and software updates:",
        "Registration")

        ' An empty reply, which InputBox also returns on Cancel, marks the user as registered so
        ' the prompt never comes back. Only a failed online attempt leaves the flag False and asks
        ' again on the next start.
        If String.IsNullOrEmpty(email) Then

            My.Settings.HasRegistered = True
            My.Settings.Save()
            Exit Function

        End If

        ' The product object, built with the stored license code, sends the email. A False result
        ' means the registration did not go through.
        Dim result As Boolean = Await license.RegisterEmailOnlineAsync(email)

        If result Then
            MessageBox.Show("Registration successful!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            My.Settings.HasRegistered = True
            My.Settings.Save()
        Else
            MessageBox.Show("Could not connect to registration server. We will try again next time.", "Offline", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' The license object's own stack holds the failure details, which are logged as an
            ' error.
            logit(license.Stack, lorvitroMessage.eSeverity.eError)
        End If

    End Function

    ''' <summary>
    ''' Checks the clients about every 250 ms until none reports eInitializing or more than maxwait
    ''' seconds have passed. Example: with maxwait 10 and a client stuck initializing, the loop runs
    ''' roughly 40 times before the time check stops it. Entries that are Nothing are never counted
    ''' as initializing.
    ''' </summary>
    Private Async Function InitializeCheckAsync(servers As Dictionary(Of String, lorvitroComm), Optional maxwait As Integer = 10) As Task

        Dim init As Boolean
        Dim wait As Date
        Dim iteration As Integer

        logit("initialization check started, maxwait:" & maxwait.ToString & " seconds")

        ' Logs each client's state once before polling; Nothing entries are logged as errors.
        logit("Server List")
        For Each server In servers
            If server.Value Is Nothing Then
                logit("checking " & server.Key & " state: null", lorvitroMessage.eSeverity.eError)
            Else
                logit("checking " & server.Key & " state:" & server.Value.State.ToString)
            End If
        Next

        iteration = 0

        init = False

        wait = Now

        Do

            iteration += 1

            ' Reset on every pass so the loop condition reflects only the states seen in this
            ' pass.
            init = False
            For Each server In servers
                If server.Value IsNot Nothing Then
                    If server.Value.State = lorvitroIPC.eState.eInitializing Then
                        ' Logged at error level on every pass, so a slow client shows up in the
                        ' log once per 250 ms.
                        logit("found " & server.Key & " " & server.Value.State.ToString, lorvitroMessage.eSeverity.eError)
                        init = True
                    End If
                End If
            Next

            ' The delay runs even when nothing is initializing, so each call takes at least 250
            ' ms.
            Await Task.Delay(250)

        Loop While init AndAlso Now.Subtract(wait).TotalSeconds <= maxwait

        ' An outstanding value of True means the loop stopped on the timeout with at least one
        ' client still initializing.
        logit("initialization check ended at " & Now.ToString("HH:mm:ss") & " outstanding:" & init.ToString & " iter:" & iteration.ToString)

    End Function

#End Region
#Region "support functionality"
    ''' <summary>
    ''' Support types are grouped by prefix: stp repositions, sts reports status, stc turns on
    ''' control mode, str sends ready, ste terminates. Types not listed do nothing.
    ''' </summary>
    Public Async Sub Support_Manage(supporttype As eSupportType)

        Select Case supporttype
            '------------------------------------
            Case eSupportType.stValidate
                ' Form.Validate runs validation for the control that is losing focus.
                Validate()
            '------------------------------------
            Case eSupportType.stpChord
                chord.Request_Command_Reposition()
            Case eSupportType.stpAV
                av.Request_Command_Reposition()
            Case eSupportType.stpCountDown
                countdown.Request_Command_Reposition()
            Case eSupportType.stpLog
                logger.Request_Command_Reposition()
            Case eSupportType.stpSwitch
                switch.Request_Command_Reposition()
            Case eSupportType.stpSheet
                sheet.Request_Command_Reposition()
            Case eSupportType.stpShow
                ' The show form moves itself to the top-left corner of the primary screen's
                ' working area instead of sending a request to a client.
                Me.Top = SystemInformation.WorkingArea.Top
                Me.Left = SystemInformation.WorkingArea.Left
            Case eSupportType.stpDMX
                dmx.Request_Command_Reposition()
            Case eSupportType.stpHelios
                helios.Request_Command_Reposition()

            '------------------------------------
            Case eSupportType.stsChord
                ' Each status case writes a header box into the log, then the client's Status
                ' text, then asks the client to report its own status. Non-logger clients are
                ' checked for Nothing first.
                logger.Request_FlowerBox(My.Application.Info.AssemblyName, "-- Chord Client Status --")
                If chord IsNot Nothing Then
                    logit(chord.Status, lorvitroMessage.eSeverity.eNotice)
                    chord.Request_Command_Status()
                Else
                    logit("Chord Client not active", lorvitroMessage.eSeverity.eError)
                End If
            Case eSupportType.stsAV
                logger.Request_FlowerBox(My.Application.Info.AssemblyName, "-- AV Client Status --")
                If av IsNot Nothing Then
                    logit(av.Status, lorvitroMessage.eSeverity.eNotice)
                    av.Request_Command_Status()
                Else
                    logit("AV Client not active", lorvitroMessage.eSeverity.eError)
                End If
            Case eSupportType.stsCountDown
                logger.Request_FlowerBox(My.Application.Info.AssemblyName, "-- CountDown Client Status --")
                If countdown IsNot Nothing Then
                    logit(countdown.Status, lorvitroMessage.eSeverity.eNotice)
                    countdown.Request_Command_Status()
                Else
                    logit("Count Client not active", lorvitroMessage.eSeverity.eError)
                End If
            ' No Nothing check is made for the logger, since Initialize stops if the logger is not
            ' running.
            Case eSupportType.stsLog
                logger.Request_FlowerBox(My.Application.Info.AssemblyName, "--  Log Client Status --")
                logit(logger.Status, lorvitroMessage.eSeverity.eNotice)
                logger.Request_Command_Status()
            Case eSupportType.stsSwitch
                logger.Request_FlowerBox(My.Application.Info.AssemblyName, "-- Switch Client Status --")
                If switch IsNot Nothing Then
                    logit(switch.Status, lorvitroMessage.eSeverity.eNotice)
                    switch.Request_Command_Status()
                Else
                    logit("Switch Client not active", lorvitroMessage.eSeverity.eError)
                End If
            Case eSupportType.stsSheet
                logger.Request_FlowerBox(My.Application.Info.AssemblyName, "-- Sheet Client Status --")
                If sheet IsNot Nothing Then
                    logit(sheet.Status, lorvitroMessage.eSeverity.eNotice)
                    sheet.Request_Command_Status()
                Else
                    logit("Sheet Client not active", lorvitroMessage.eSeverity.eError)
                End If
            Case eSupportType.stsShow
                ' Status reports on the show form itself rather than on a client.
                Status()
            Case eSupportType.stsDMX
                logger.Request_FlowerBox(My.Application.Info.AssemblyName, "-- DMX Client Status --")
                If dmx IsNot Nothing Then
                    logit(dmx.Status, lorvitroMessage.eSeverity.eNotice)
                    dmx.Request_Command_Status()
                Else
                    logit("DMX Client is not active", lorvitroMessage.eSeverity.eError)
                End If
            Case eSupportType.stsHelios
                logger.Request_FlowerBox(My.Application.Info.AssemblyName, "-- Helios Client Status --")
                If helios IsNot Nothing Then
                    logit(helios.Status, lorvitroMessage.eSeverity.eNotice)
                    helios.Request_Command_Status()
                Else
                    logit("Helios Client is not active", lorvitroMessage.eSeverity.eError)
                End If
            '------------------------------------
            Case eSupportType.stcLog
                ' Control-mode requests go straight to each client; for the show form the
                ' equivalent is revealing the verbose group box.
                logger.Request_Command_ControlMode()
            Case eSupportType.stcChord
                chord.Request_Command_ControlMode()
            Case eSupportType.stcAV
                av.Request_Command_ControlMode()
            Case eSupportType.stcCountDown
                countdown.Request_Command_ControlMode()
            Case eSupportType.stcSwitch
                switch.Request_Command_ControlMode()
            Case eSupportType.stcSheet
                sheet.Request_Command_ControlMode()
            Case eSupportType.stcDMX
                dmx.Request_Command_ControlMode()
            Case eSupportType.stcHelios
                helios.Request_Command_ControlMode()
            Case eSupportType.stcShow
                ' Makes the verbose controls visible and logs that control mode is on.
                Me.gbverbose.Visible = True
                logit("control mode enabled")
            '------------------------------------
            Case eSupportType.strChord
                ' Ready requests are forwarded unchanged to the named client.
                chord.Request_Command_Ready()
            Case eSupportType.strSwitch
                switch.Request_Command_Ready()
            Case eSupportType.strLog
                logger.Request_Command_Ready()
            Case eSupportType.strCountDown
                countdown.Request_Command_Ready()
            Case eSupportType.strAV
                av.Request_Command_Ready()
            Case eSupportType.strSheet
                sheet.Request_Command_Ready()
            Case eSupportType.strDMX
                dmx.Request_Command_Ready()
            Case eSupportType.strHelios
                helios.Request_Command_Ready()
            '------------------------------------
            Case eSupportType.steChord
                ' Termination goes through each client's _Term routine. There is no terminate case
                ' for the logger or the show form.
                chord_Term()
            Case eSupportType.steSwitch
                switch_Term()
            Case eSupportType.steCountDown
                countdown_Term()
            Case eSupportType.steAV
                av_Term()
            Case eSupportType.steSheet
                sheet_Term()
            Case eSupportType.steDMX
                dmx_Term()
            Case eSupportType.steHelios
                helios_Term()

        End Select
    End Sub

#End Region

End Class
