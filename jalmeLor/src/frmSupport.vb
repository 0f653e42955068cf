' Provides a support panel form that opens modal editors for show data and forwards support-action
' button clicks to the owning frmShow. On load it starts logging, installs process-wide exception
' handlers, restores the saved window position and creates the shared ShowRepository if none
' exists yet. On closing it saves the position and shuts logging down, so logger_init and
' logger_Term bracket the form's lifetime. Many buttons share five click handlers, and Launch
' turns each button's Tag plus the handler's click type into one eSupportType value. Unhandled
' exceptions from any thread are logged when a logger exists and then end the process.
Option Explicit On

Imports System.ComponentModel
Imports System.Threading
Imports ixdevio
Public Class frmSupport


#Region "Global Exception Handler ------------------------------------------------------------------------------"
    ''' <summary>
    ''' Receives exceptions thrown on Windows Forms UI threads, once logger_init has registered it
    ''' with Application.ThreadException, and passes them on with a context label that marks their
    ''' origin in the log.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Dim t_ex As Exception = e.Exception
        Process_Global_Exception(t_ex, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' ExceptionObject is typed Object and may hold something that does not derive from
        ' Exception. TryCast then yields Nothing, so a placeholder exception is built to keep
        ' Process_Global_Exception from reading Message and StackTrace on Nothing.
        Dim t_ex As Exception = TryCast(e.ExceptionObject, Exception)
        If t_ex Is Nothing Then
            t_ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(t_ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Both global handlers end here. It writes the message and the stack trace as two error
    ''' entries, saves the logger's messages, then ends the process with exit code 1. When no logger
    ''' exists the logging is skipped but the exit still happens, so an unhandled exception never
    ''' lets the application keep running.
    ''' </summary>
    Private Sub Process_Global_Exception(ByVal ex As Exception, ByVal context As String)
        ' For example, a UI thread exception with message "x" is logged as "Unhandled Exception
        ' (UI Thread Exception): x".
        Dim t_error_message As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        If (Not logger Is Nothing) Then
            logger.Logit(t_error_message, lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Logit(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            ' Messages are saved here, before Environment.Exit ends the process on the next line.
            logger.Save_Messages()
        End If
        Environment.Exit(1)
    End Sub
#End Region

#Region "Logging ---------------------------------------------------------------------------------"
    ''' <summary>
    ''' Created in logger_init and not cleared by logger_Term. Every logging path in this form
    ''' checks it for Nothing, so calls made before Load are dropped rather than failing.
    ''' </summary>
    Public WithEvents logger As lorvitroClient_Log

    ''' <summary>
    ''' Registers the global exception handlers before creating the logger, then builds the logger
    ''' with this form as its first argument and flushes startup events. The parameters default to
    ''' an empty client name, normal diagnostic mode and no real-time logging, and frmSupport_Load
    ''' relies on those defaults.
    ''' </summary>
    Private Sub logger_init(Optional ByVal clientname As String = "", Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal, Optional ByVal realtimelogging As Boolean = False)
        AddHandler Application.ThreadException, New ThreadExceptionEventHandler(AddressOf Global_ThreadException_Handler)
        AddHandler AppDomain.CurrentDomain.UnhandledException, New UnhandledExceptionEventHandler(AddressOf Global_UnhandledException_Handler)
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub

    Private Sub logger_Term()
        ' Logged first, while the logger is still live. The handlers are then removed so the
        ' global hooks do not outlive this form.
        logit("terminating logger", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        ' Any failure during logger shutdown is swallowed so the Closing handler that calls this
        ' always completes.
        Try
            If Not logger Is Nothing Then logger.Term()
        Catch ex As Exception
            'Just silently skip the error
        End Try
    End Sub

    ''' <summary>
    ''' The three logit overloads accept a prepared message, a plain string with a severity, or a
    ''' lorvitroMessages collection. Each forwards to the logger and does nothing while the logger
    ''' is Nothing. frmSupport_Load passes logit as a delegate to ShowRepository.Messages and
    ''' InitDMXRepository.
    ''' </summary>
    Public Sub logit(ByVal message As lorvitroMessages.lorvitroMessage, Optional ByVal responsereq As Boolean = False)
        If Not logger Is Nothing Then logger.Logit(message, responsereq)
    End Sub
    Public Sub logit(ByVal message As String, Optional ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo, Optional ByVal responsereq As Boolean = False)
        If Not logger Is Nothing Then logger.Logit(message, severity, responsereq)
    End Sub
    ''' <summary>
    ''' Also returns early on a Nothing collection, and passes the literal "logit" to the logger as
    ''' the source name.
    ''' </summary>
    Public Sub logit(ByVal stack As lorvitroMessages, Optional ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If (stack Is Nothing) OrElse (logger Is Nothing) Then Exit Sub
        logger.Logit(stack, severity, "logit") ' Accept pre-existing messages
    End Sub
#End Region

    Private Sub btndmxsdconfig_Click(sender As Object, e As EventArgs) Handles btndmxsdconfig.Click

    End Sub

    Private Sub btnmap_Click(sender As Object, e As EventArgs) Handles btnmap.Click
        ' Opens the DMX board editor modally with this form as owner. The Using block disposes it
        ' once ShowDialog returns.
        Using editor As New cyvoVan.frmDMXBoard(Nothing, 0)
            editor.ShowDialog(Me)
        End Using
    End Sub

    Private Sub Btnvalidate_Click(sender As Object, e As EventArgs)
        MessageBox.Show("Validation report written to " & ShowRepository.Current.Validate(lorvitroBase.eValidateType.Deep), "Music Show", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    Private Sub BtnValidate_Click_1(sender As Object, e As EventArgs) Handles BtnValidate.Click
        ' Shows the text returned by a deep validation of the current show as the message body.
        MessageBox.Show(ShowRepository.Current.Validate(lorvitroBase.eValidateType.Deep), "Music Show", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    Private Sub Buttonav_Click(sender As Object, e As EventArgs) Handles Buttonav.Click
        ' The frmScene-based buttons differ only in the entry type passed to SetupEditor, each
        ' with an empty second argument. Each dialog is modal and disposed on return.
        Using editor As New frmScene()
            editor.SetupEditor(ixdevio.ShowRepository.eEntryType.AVConfig, "")
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub Buttondevice_Click(sender As Object, e As EventArgs) Handles Buttondevice.Click
        Using editor As New frmdevice()
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub Buttondmxconfig_Click(sender As Object, e As EventArgs) Handles btndmxconfig.Click
        Using editor As New frmScene()
            editor.SetupEditor(ixdevio.ShowRepository.eEntryType.DMXConfig, "")
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub ButtonEnd_Click(sender As Object, e As EventArgs) Handles ButtonEnd.Click
        ' Closing raises frmSupport_Closing, which saves the position and terminates the logger.
        Close()
    End Sub

    Private Sub Buttonhelios_Click(sender As Object, e As EventArgs) Handles Buttonhelios.Click
        Using editor As New frmScene()
            editor.SetupEditor(ixdevio.ShowRepository.eEntryType.HeliosConfig, "")
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.Support)
    End Sub

    Private Sub ButtonLicense_Click(sender As Object, e As EventArgs) Handles ButtonLicense.Click
        Using editor As New frmLicense()
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonscenelist_Click(sender As Object, e As EventArgs) Handles Buttonscenelist.Click
        Using editor As New frmScene()
            editor.SetupEditor(ixdevio.ShowRepository.eEntryType.SceneList, "")
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonscene_Click(sender As Object, e As EventArgs) Handles Buttonscene.Click
        Using editor As New frmScene()
            editor.SetupEditor(ixdevio.ShowRepository.eEntryType.Scene, "")
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonsetlist_Click(sender As Object, e As EventArgs) Handles Buttonsetlist.Click
        Using editor As New frmSetList()
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonshow_Click(sender As Object, e As EventArgs) Handles Buttonshow.Click
        Using editor As New frmScene()
            editor.SetupEditor(ixdevio.ShowRepository.eEntryType.ShowConfig, "")
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonsong_Click(sender As Object, e As EventArgs) Handles Buttonsong.Click
        Using editor As New frmScene()
            editor.SetupEditor(ixdevio.ShowRepository.eEntryType.Song, "")
            editor.ShowDialog()
        End Using
    End Sub

    Private Sub Buttonswitch_Click(sender As Object, e As EventArgs) Handles Buttonswitch.Click
        Using editor As New frmScene()
            editor.SetupEditor(ixdevio.ShowRepository.eEntryType.SwitchConfig, "")
            editor.ShowDialog()
        End Using
    End Sub

#Region "multi-purpose buttons ----------------------------------------------------"
    ''' <summary>
    ''' Describes which kind of button was clicked. Each click handler below passes a fixed value,
    ''' and Launch combines it with the button's Tag.
    ''' </summary>
    Private Enum eClickType
        ctControl
        ctStatus
        ctRepos
        ctReady
        ctContent
        ctManage
        ctVelo
        ctExit
    End Enum

    ''' <summary>
    ''' One handler per click type serves a whole column of buttons. The sender is cast to Button so
    ''' Launch can read its Tag, so these handlers must stay wired only to Button controls.
    ''' </summary>
    Private Sub Control_Click(sender As Object, e As EventArgs) Handles Buttonlogcontrol.Click, Buttonavcontrol.Click, Buttoncountdowncontrol.Click, Buttonswitchcontrol.Click, Buttonshowrepository.Click, Buttonsheetcontrol.Click, Buttonchordcontrol.Click, Buttondmxcontrol.Click, Buttonhelioscontrol.Click
        Launch(DirectCast(sender, Button), eClickType.ctControl)
    End Sub

    Private Sub Exit_Click(sender As Object, e As EventArgs) Handles Buttonavexit.Click, Buttoncountdownexit.Click, Buttonswitchexit.Click, Buttonsheetexit.Click, Buttonchordexit.Click, Buttondmxexit.Click, Buttonheliosexit.Click
        Launch(DirectCast(sender, Button), eClickType.ctExit)
    End Sub

    Private Sub Ready_click(sender As Object, e As EventArgs) Handles Buttonlogready.Click, Buttonavready.Click, Buttoncountdownready.Click, Buttonswitchready.Click, Buttonsheetready.Click, Buttonchordready.Click, Buttondmxready.Click, Buttonheliosready.Click, Buttonshowready.Click
        Launch(DirectCast(sender, Button), eClickType.ctReady)
    End Sub

    Private Sub Repos_Click(sender As Object, e As EventArgs) Handles Buttonlogrepos.Click, Buttonavrepos.Click, Buttoncountdownrepos.Click, Buttonswitchrepos.Click, Buttonsheetrepos.Click, Buttonchordrepos.Click, Buttondmxrepos.Click, Buttonheliosrepos.Click, Buttonshowrepos.Click
        Launch(DirectCast(sender, Button), eClickType.ctRepos)
    End Sub

    Private Sub Status_Click(sender As Object, e As EventArgs) Handles ButtonLogStatus.Click, Buttonavstatus.Click, Buttoncountdownstatus.Click, Buttonswitchstatus.Click, Buttonsheetstatus.Click, Buttonchordstatus.Click, Buttondmxstatus.Click, Buttonheliosstatus.Click, Buttonshowstatus.Click
        Launch(DirectCast(sender, Button), eClickType.ctStatus)
    End Sub

    ''' <summary>
    ''' Maps Tag and click type to a support action. The prefix of the result follows the click type
    ''' (stc control, sts status, stp repository, str ready, ste exit) and the suffix follows the
    ''' Tag. For example, Buttonavexit with Tag "av" reaches Exit_Click, so ctExit selects steAV.
    ''' Any pairing without a case, or a Tag not listed, leaves stNone and nothing is forwarded.
    ''' </summary>
    Private Sub Launch(button As Button, clicktype As eClickType)
        Dim t_support As frmShow.eSupportType = frmShow.eSupportType.stNone
        ' Tag is compared as text, so each button's Tag must match one of these names for its
        ' click to do anything.
        Select Case button.Tag
            ' The log group has no exit case, so a log button wired to Exit_Click would do
            ' nothing.
            Case "log"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcLog
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsLog
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpLog
                    Case eClickType.ctReady
                        t_support = frmShow.eSupportType.strLog
                End Select
            Case "av"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcAV
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsAV
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpAV
                    Case eClickType.ctReady
                        t_support = frmShow.eSupportType.strAV
                    Case eClickType.ctExit
                        t_support = frmShow.eSupportType.steAV
                End Select
            Case "countdown"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcCountDown
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsCountDown
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpCountDown
                    Case eClickType.ctReady
                        t_support = frmShow.eSupportType.strCountDown
                    Case eClickType.ctExit
                        t_support = frmShow.eSupportType.steCountDown
                End Select
            Case "switch"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcSwitch
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsSwitch
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpSwitch
                    Case eClickType.ctReady
                        t_support = frmShow.eSupportType.strSwitch
                    Case eClickType.ctExit
                        t_support = frmShow.eSupportType.steSwitch
                End Select
            Case "show"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcShow
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsShow
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpShow
                    Case eClickType.ctReady
                        ' The show group's ready button closes this form instead of forwarding an
                        ' action. t_support stays stNone, so the check below then skips the owner
                        ' call.
                        Close()
                End Select
            Case "sheet"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcSheet
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsSheet
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpSheet
                    Case eClickType.ctReady
                        t_support = frmShow.eSupportType.strSheet
                    Case eClickType.ctExit
                        t_support = frmShow.eSupportType.steSheet
                End Select
            Case "chord"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcChord
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsChord
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpChord
                    Case eClickType.ctReady
                        t_support = frmShow.eSupportType.strChord
                    Case eClickType.ctExit
                        t_support = frmShow.eSupportType.steChord
                End Select
            Case "dmx"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcDMX
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsDMX
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpDMX
                    Case eClickType.ctReady
                        t_support = frmShow.eSupportType.strDMX
                    Case eClickType.ctExit
                        t_support = frmShow.eSupportType.steDMX
                End Select
            Case "helios"
                Select Case clicktype
                    Case eClickType.ctControl
                        t_support = frmShow.eSupportType.stcHelios
                    Case eClickType.ctStatus
                        t_support = frmShow.eSupportType.stsHelios
                    Case eClickType.ctRepos
                        t_support = frmShow.eSupportType.stpHelios
                    Case eClickType.ctReady
                        t_support = frmShow.eSupportType.strHelios
                    Case eClickType.ctExit
                        t_support = frmShow.eSupportType.steHelios
                End Select
        End Select
        ' Forwarding happens only when the owner is a frmShow, so this form must be shown with a
        ' frmShow as Owner for any of these buttons to take effect.
        If t_support <> frmShow.eSupportType.stNone Then
            Dim t_parent As frmShow = TryCast(Owner, frmShow)
            If Not t_parent Is Nothing Then t_parent.Support_Manage(t_support)
        End If
    End Sub

#End Region


    Private Sub frmSupport_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' The position saved here is restored by frmSupport_Load the next time the form opens.
        My.Settings.SupportPoint = Location
        My.Settings.Save()

        ' Runs last, after settings are saved, so the global handlers stay installed for the whole
        ' lifetime of the form.
        logger_Term()
    End Sub


    Private Sub frmSupport_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Started first so the exception handlers are in place and logging is available for the
        ' rest of the load.
        logger_init() ' start logging service

        Dim winenviron As New WinEnviron()
        ' Point.IsEmpty is true only when both X and Y are zero, so a never-saved setting is
        ' skipped. A form genuinely saved at (0, 0) also keeps its default location. Otherwise the
        ' saved point and the current Size go through WinEnviron.FormLocation, whose result
        ' becomes the location.
        If Not My.Settings.SupportPoint.IsEmpty Then
            Location = winenviron.FormLocation(My.Settings.SupportPoint, Size)
        End If

        ' The repository is created only when none exists. Its Messages handler and the DMX
        ' repository setup, both pointed at this form's logit, are therefore attached once rather
        ' than on every load.
        If ShowRepository Is Nothing Then  'Initiate data load
            ShowRepository = New ShowRepository()
            AddHandler ShowRepository.Messages, AddressOf Me.logit
            InitDMXRepository(AddressOf Me.logit)
        End If

        ' Runs before the license check, so the coral set below is the last colour this method
        ' assigns to the license button.
        ApplyTheme(Me)

        ' When the current product reports a warning, the license button is highlighted in coral.
        If clsMusicShow.Product.Current.Warning Then
            ButtonLicense.BackColor = Color.Coral
        End If
    End Sub

End Class
