' Runs the main form's startup sequence and its support, update and logging hooks. Initialize
' brings up the logger, verifies samples, builds the shared show and DMX repositories, loads
' settings, starts each helper subsystem, and creates the show data. It then waits for helper
' servers to leave the Pending state before it removes the splash and fixes the window size. The
' order is required: nothing can be logged until the logger is Active, and the repository's
' Messages handler is attached only once the repository exists without errors. Support_Manage
' routes one enum to each subsystem's reposition, status, control, ready or terminate call.
' Velo_Manage checks for and installs updates.
Imports System.Diagnostics.Eventing
Imports System.IO.Pipes
Imports System.Text.Json
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports ixdevio
Partial Public Class frmShow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each fatal step closes the form and leaves at once, so later steps never run on a half-built
    ''' form. InitializeMessage calls come in pairs: one with -1 announces a step, and one with a
    ''' positive value follows its completion. The last call passes 100.
    ''' </summary>
    Public Async Function Initialize() As Task
        Me.logger_init("", lorvitroComm.eDiagMode.dmNormal, False)
        ' Both checks must hold, since a logger can be flagged active without its state being
        ' Active. The failure is shown in a message box because logging is not available yet.
        If Not Me.LoggerIsActive OrElse Me.logger.State <> lorvitroIPC.eState.Active Then
            MessageBox.Show(Me, "Logger failed to initialize, cannot continue", "Initialization Error", MessageBoxButtons.OK)
            Me.Close()
            Exit Function
        End If
        Me.InitializeMessage("logger initialized", 5, True)
        Me.InitializeMessage("verifying samples", -1, True)
        Dim vcont As New clsContentManager
        ' A False result closes the form. This method shows no message of its own here.
        If Not Await vcont.Content_ManageAsync(Me, False) Then
            Me.Close()
            Exit Function
        End If
        Me.InitializeMessage("samples verified", 5, True)
        Me.InitializeMessage("establishing device control", -1, True)
        ' The repository is stored in modMain so other code can reach it. Any load errors are
        ' chained onto a new message stack named after the form, tagged "Initialize", and logged
        ' at error severity before the form closes.
        modMain.ShowRepository = New ixdevio.ShowRepository()
        If modMain.ShowRepository.ContainsErrors Then
            Me.stack = New lorvitroMessages(Me.Name)
            Me.stack.Chain(modMain.ShowRepository.lorvitroMessages, "Initialize")
            Me.logit(Me.stack, lorvitroMessages.lorvitroMessage.eSeverity.msError)
            MessageBox.Show(Me, "repository failed to initialize, cannot continue", "Initialization Error", MessageBoxButtons.OK)
            Me.Close()
            Exit Function
        End If

        ' The handler is attached only after the error check, so a repository that failed to load
        ' never gets one.
        AddHandler modMain.ShowRepository.Messages, AddressOf Me.ShowRepository_Messages
        ' The DMX repository gets a delegate rather than the logger itself, so its start-up notes
        ' pass through DmxRepository_Logit.
        modMain.InitDMXRepository(AddressOf Me.DmxRepository_Logit)

        Me.InitializeMessage("device control initialized", 10, True)
        Me.InitializeMessage("initialize settings", -1, True)
        Me.Form_Settings()
        Me.InitializeMessage("settings initialized", 3, True)
        ' Every subsystem is started in dmNormal mode with an empty first argument. Their
        ' readiness is checked later, in one pass, by InitializeCheckAsync.
        Me.av_init("", lorvitroComm.eDiagMode.dmNormal)
        Me.countdown_init("", lorvitroComm.eDiagMode.dmNormal)
        Me.sheet_init("", lorvitroComm.eDiagMode.dmNormal)
        Me.chord_init("", lorvitroComm.eDiagMode.dmNormal)
        Me.switch_init("", lorvitroComm.eDiagMode.dmNormal)
        Me.dmx_init("", lorvitroComm.eDiagMode.dmNormal)
        Me.helios_init("", lorvitroComm.eDiagMode.dmNormal)
        Me.InitializeMessage("instantiate data", -1, True)
        Me._lorvitroData = New ixdevio.clsMusicShow
        Me.InitializeMessage("data instantiated", 5, True)
        Me.InitializeMessage("loading buttons", -1, True)
        ' scHide with an empty song name runs as part of the "loading buttons" step.
        Me.Song_Manage(eSongCommand.scHide, "")
        Me.InitializeMessage("buttons loaded", 1, True)
        Me.InitializeMessage("checking app initialization", -1, True)
        ' Waits at most 10 seconds for Pending servers. It returns no result, so the loop below
        ' re-reads each state itself.
        Await Me.InitializeCheckAsync(Me.servers, 10)
        ' A null entry, or any state other than Active (including one still Pending after the
        ' timeout), asks the user. OK moves on to the next server, and Cancel closes the form.
        For Each kvp In Me.servers
            If kvp.Value Is Nothing OrElse kvp.Value.State <> lorvitroIPC.eState.Active Then
                If MessageBox.Show(Me, $"{kvp.Key} failed to initialize, continue or cancel?", "Initialization Error", MessageBoxButtons.OKCancel) = DialogResult.Cancel Then
                    Me.Close()
                    Exit Function
                End If
            End If
        Next
        Me.InitializeMessage("ready for use", 100, True)
        ' The splash is hidden, removed from Controls and disposed, so nothing may touch UcSplash1
        ' after this point.
        Me.UcSplash1.Visible = False
        Me.Controls.Remove(Me.UcSplash1)
        Me.UcSplash1.Dispose()

        Me.Text = "Music Show"
        ' Setting Size, MaximumSize and MinimumSize to the same saved value locks the window to
        ' that size.
        Me.Size = Me._savedFormSize
        Me.MaximumSize = Me._savedFormSize
        Me.MinimumSize = Me._savedFormSize
        Me.TopMost = False
        Me.BringToFront()
        Me.Activate()

        ' Trigger registration after initialization is complete
        If Not My.Settings.HasRegistered Then
            ' InputBox returns an empty string both on Cancel and on a blank entry, and both count
            ' as declining.
            Dim email As String = InputBox("Welcome to MusicShow!" & vbCrLf & vbCrLf &
                                            "Please register your email to receive free tutorials, DMX fixture profiles, and software updates:",
                                            "Registration")

            If Not String.IsNullOrEmpty(email) Then
                ' Only a successful registration sets and saves HasRegistered. A failure leaves it
                ' False so the prompt returns on the next start, and the product's messages are
                ' logged as a warning.
                Dim isSuccess As Boolean = Await ixdevio.clsMusicShow.Product.Current.RegisterEmailOnlineAsync(email)

                If isSuccess Then
                    MessageBox.Show("Registration successful!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    My.Settings.HasRegistered = True
                    My.Settings.Save()
                Else
                    MessageBox.Show("Could not connect to registration server. We will try again next time.", "Offline", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.logit(ixdevio.clsMusicShow.Product.Current.lorvitroMessages, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                End If
            Else
                ' Mark as registered so it doesn't pester them every time
                My.Settings.HasRegistered = True
                My.Settings.Save()
            End If
        End If
    End Function


    ''' <summary>
    ''' maxwait is number of seconds allowed for initialization
    ''' </summary>
    Private Async Function InitializeCheckAsync(servers As Dictionary(Of String, lorvitroComm), Optional maxwait As Integer = 10) As Task
        ' The server list is logged first, marking null entries as warnings, so the log shows
        ' every starting state before polling begins.
        Me.logit($"initialization check started, maxwait:{maxwait.ToString} seconds", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        Me.logit("Server List", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        For Each kvp In servers
            If kvp.Value Is Nothing Then
                Me.logit($"checking {kvp.Key} state: null", lorvitroMessages.lorvitroMessage.eSeverity.msWarn, False)
            Else
                Me.logit($"checking {kvp.Key} state:{kvp.Value.State.ToString}", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            End If
        Next
        Dim iter As Integer = 0
        Dim result As Boolean = False
        Dim printdate As Date = Now
        ' The loop polls every 250 ms and continues while any non-null server is Pending and no
        ' more than maxwait seconds have passed since printdate. For example, with maxwait 10 and
        ' one server stuck in Pending, the loop runs about 40 times (10 / 0.25) and exits with
        ' result True. Null entries are skipped here, and the caller reports them.
        Do
            iter += 1
            result = False
            For Each kvp In servers
                If kvp.Value Is Nothing Then Continue For
                If kvp.Value.State = lorvitroIPC.eState.Pending Then
                    Me.logit($"found {kvp.Key} {kvp.Value.State.ToString}", lorvitroMessages.lorvitroMessage.eSeverity.msWarn, False)
                    result = True
                End If
            Next
            ' The delay comes after the scan, so even when nothing is Pending there is one 250 ms
            ' wait and iter ends at 1 or more.
            Await Task.Delay(250)
        Loop While result AndAlso ((Now.Subtract(printdate).TotalSeconds <= maxwait))
        Me.logit($"initialization check ended at {Now.ToString("HH:mm:ss")} outstanding:{result.ToString} iter:{iter.ToString}", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
    End Function

#Region "Support Network"
    ''' <summary>
    ''' The enum prefixes group the requests: stp repositions, sts asks for status, stc enters
    ''' control mode, str signals ready, and ste terminates. Each value maps to one subsystem
    ''' method. Values with no case do nothing.
    ''' </summary>
    Public Async Sub Support_Manage(supporttype As eSupportType)
        Select Case supporttype
            Case frmShow.eSupportType.stpChord
                Me.chord_Request_Command_Reposition()
            Case frmShow.eSupportType.stpAV
                Me.av_Request_Command_Reposition()
            Case frmShow.eSupportType.stpCountDown
                Me.countdown_Request_Command_Reposition()
            Case frmShow.eSupportType.stpLog
                Me.logger_Request_Command_Reposition()
            Case eSupportType.stpSwitch
                Me.switch_Request_Command_Reposition()
            Case frmShow.eSupportType.stpSheet
                Me.sheet_Request_Command_Reposition()
            Case frmShow.eSupportType.stpShow
                ' Moves the form to the top-left corner of the primary display's working area,
                ' which excludes the taskbar.
                Me.Top = SystemInformation.WorkingArea.Top
                Me.Left = SystemInformation.WorkingArea.Left
            Case frmShow.eSupportType.stpDMX
                Me.dmx_Request_Command_Reposition()
            Case frmShow.eSupportType.stpHelios
                Me.helios_Request_Command_Reposition()
        'statuses
            Case frmShow.eSupportType.stsChord : Me.chord_Status()
            Case frmShow.eSupportType.stsAV : Me.av_Status()
            Case frmShow.eSupportType.stsCountDown : Me.countdown_Status()
            Case frmShow.eSupportType.stsLog : Me.logger_Status()
            Case eSupportType.stsSwitch : Me.switch_Status()
            Case frmShow.eSupportType.stsSheet : Me.sheet_Status()
            Case frmShow.eSupportType.stsShow : Me.Status()
            Case frmShow.eSupportType.stsDMX : Me.dmx_Status()
            Case frmShow.eSupportType.stsHelios : Me.helios_Status()
        'control
            Case frmShow.eSupportType.stcLog : Me.logger_Request_Command_ControlMode()
            Case frmShow.eSupportType.stcChord : Me.chord_Request_Command_ControlMode()
            Case frmShow.eSupportType.stcAV : Me.av_Request_Command_ControlMode()
            Case frmShow.eSupportType.stcCountDown : Me.countdown_Request_Command_ControlMode()
            Case eSupportType.stcSwitch : Me.switch_Request_Command_ControlMode()
            Case frmShow.eSupportType.stcSheet : Me.sheet_Request_Command_ControlMode()
            Case frmShow.eSupportType.stcDMX : Me.dmx_Request_Command_ControlMode()
            Case frmShow.eSupportType.stcHelios : Me.helios_Request_Command_ControlMode()
            ' The show form has no separate control-mode method, so it shows its verbose group box
            ' and logs the change directly.
            Case frmShow.eSupportType.stcShow
                Me.gbverbose.Visible = True
                Me.logit("control mode enabled", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        'ready
            Case frmShow.eSupportType.strChord : Me.chord_Request_Command_Ready()
            Case frmShow.eSupportType.strSwitch : Me.switch_Request_Command_Ready()
            Case frmShow.eSupportType.strLog : Me.logger_Request_Command_Ready()
            Case frmShow.eSupportType.strCountDown : Me.countdown_Request_Command_Ready()
            Case frmShow.eSupportType.strAV : Me.av_Request_Command_Ready()
            Case frmShow.eSupportType.strSheet : Me.sheet_Request_Command_Ready()
            Case frmShow.eSupportType.strDMX : Me.dmx_Request_Command_Ready()
            Case frmShow.eSupportType.strHelios : Me.helios_Request_Command_Ready()
        'terminate
            Case eSupportType.steChord : Me.chord_Term()
            Case eSupportType.steSwitch : Me.switch_Term()
            Case eSupportType.steCountDown : Me.countdown_Term()
            Case eSupportType.steAV : Me.av_Term()
            Case eSupportType.steSheet : Me.sheet_Term()
            Case eSupportType.steDMX : Me.dmx_term()
            Case eSupportType.steHelios : Me.helios_term()
        End Select
    End Sub
#End Region

#Region "Velopack"
    ''' <summary>
    ''' The update source comes from a ShowRepository constant. While a check or download runs, the
    ''' title and wait cursor show that work is in progress, and every exit path puts them back.
    ''' </summary>
    Private Async Sub Velo_Manage()
        Dim pipe As String = ixdevio.ShowRepository.MUSICSHOWWEBUPDATE
        Dim updateManager As Velopack.UpdateManager = Nothing
        Me.logit("checking for sw updates", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        ' 1. Get your original app title
        Dim originalTitle As String = "Music Show"
        ' 2. Enter "Update Mode" visually
        Me.Text = "Checking for software updates..."
        Me.UseWaitCursor = True ' Optional: Changes mouse to spinning wheel
        ' If the update manager cannot be built, the visual state is restored and the method
        ' returns before any check is made.
        Try
            updateManager = New Velopack.UpdateManager(pipe)
        Catch ex As Exception
            Me.UseWaitCursor = False
            Me.Text = originalTitle
            MessageBox.Show(Me, "Failed to initialize update manager: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        Dim currentVersionString As String = ""
        ' An installed copy reports Velopack's version. Otherwise the assembly version is shown
        ' with a "(Debug/Not Installed)" suffix, so the dialogs below always have a version to
        ' show.
        If updateManager.IsInstalled AndAlso updateManager.CurrentVersion IsNot Nothing Then
            currentVersionString = updateManager.CurrentVersion.ToString()
        Else
            currentVersionString = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & " (Debug/Not Installed)"
        End If
        Try
            ' A Nothing result means no newer release exists. Otherwise TargetFullRelease carries
            ' the version that is offered and later applied.
            Dim newVersionInfo As Velopack.UpdateInfo = Await updateManager.CheckForUpdatesAsync()
            ' 3. Exit "Update Mode" visually (when the check is complete)
            Me.UseWaitCursor = False
            Me.Text = originalTitle
            ' 4. Process the results
            If newVersionInfo Is Nothing Then
                MessageBox.Show(Me, "Your application is fully up to date!" & vbCrLf & vbCrLf & $"Current Version: {currentVersionString}", "Up to Date", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Dim targetVersion As String = newVersionInfo.TargetFullRelease.Version.ToString()
                Dim promptMessage As String = "A new software update is available!" & vbCrLf & vbCrLf &
                                              $"Current Version: {currentVersionString}" & vbCrLf &
                                              $"New Version: {targetVersion}" & vbCrLf & vbCrLf &
                                              "Would you like to download and install this update?"

                Dim userResp = MessageBox.Show(Me, promptMessage, "Update Available", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If userResp = DialogResult.Yes Then
                    Me.logit("Starting background download of software update...", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)

                    ' Turn mouse back to busy wheel for the download process
                    Me.UseWaitCursor = True
                    ' Progress goes to VeloUpdateProgress, which writes it into the title. The
                    ' title is set back once the download finishes. A download failure falls to
                    ' the general Catch below, which also restores the cursor and title.
                    Await updateManager.DownloadUpdatesAsync(newVersionInfo, AddressOf Me.VeloUpdateProgress)
                    Me.UseWaitCursor = False
                    Me.Text = originalTitle ' Restore title
                    ' Choosing No keeps the downloaded update on disk and only tells the user it
                    ' will apply on the next start.
                    Dim restartResp = MessageBox.Show(Me, "Download complete! Would you like to restart the application now to apply the update?", "Apply Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If restartResp = DialogResult.Yes Then
                        ' This will close the current application and fire up the new version!
                        updateManager.ApplyUpdatesAndRestart(newVersionInfo.TargetFullRelease)
                    Else
                        MessageBox.Show(Me, "The update has been downloaded and will be automatically applied the next time you open the application.", "Update Postponed", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If
        Catch ex As Velopack.Exceptions.NotInstalledException
            ' This is specifically how Velopack tells you it's running from a debug folder
            Me.UseWaitCursor = False
            ' Catch clauses are tried in order, so this not-installed case must stay above the
            ' general Exception clause or it would be shown as a network error.
            Me.Text = originalTitle
            MessageBox.Show(Me, "This application is currently in development mode." & vbCrLf & vbCrLf & $"Local Assembly Version: {currentVersionString}", "Development Mode", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            ' The generic network failure boxes
            Me.UseWaitCursor = False
            Me.Text = originalTitle
            MessageBox.Show(Me, "An error occurred while checking for updates. Please verify your internet connection." & vbCrLf & vbCrLf & $"Error: {ex.Message}", "Network Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Every enum here fixes its integer values explicitly, so stored or compared numbers do not
    ''' shift if members are reordered.
    ''' </summary>
    Private Enum eActive As Integer
        eScene = 0
        eScenes = 1
        eSong = 2
        eSet = 3
    End Enum

    Private Enum eListDelayType As Integer
        dtNone = 0
        dtPlay = 1
        dtNext = 2
    End Enum

    ''' <summary>
    ''' Song_Manage takes these commands. Initialize uses scHide with an empty name while loading
    ''' buttons.
    ''' </summary>
    Public Enum eSongCommand As Integer
        scLoad = 0
        scPlay = 1
        scRestart = 2
        scResume = 3
        scStop = 4
        scHide = 5
        scTick = 6
        scClick = 7
    End Enum

    ''' <summary>
    ''' The show repository's messages go to the logger.
    ''' </summary>
    Private Sub ShowRepository_Messages(msgs As lorvitroMessages)
        ' Attached to the repository's Messages event in Initialize, and only after the repository
        ' loaded without errors.
        Me.logit(msgs)
    End Sub

    ''' <summary>
    ''' The DMX repository's start-up notes go to the logger.
    ''' </summary>
    Private Sub DmxRepository_Logit(message As String, severity As lorvitroMessages.lorvitroMessage.eSeverity)
        ' Passed as a delegate to modMain.InitDMXRepository, it logs with the same False third
        ' argument used by the other startup log calls.
        Me.logit(message, severity, False)
    End Sub

    ''' <summary>
    ''' Velopack reports the download's percent here; it shows in the title.
    ''' </summary>
    Private Sub VeloUpdateProgress(progress As Integer)
        ' The callback may arrive off the UI thread. BeginInvoke re-posts it to the form's thread
        ' without blocking the download, and the early Return stops this call from touching the
        ' form directly.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of Integer)(AddressOf VeloUpdateProgress), progress)
            Return
        End If
        Me.Text = $"MusicShow - Downloading software update: {progress}%"
        ' Refresh repaints at once so the percentage updates while the download is still running.
        Refresh()
    End Sub

End Class
