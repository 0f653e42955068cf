Option Explicit On

Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading
Imports ixdevio
Imports ixdevio.HeliosDac
Public Class frmHelios

    ''' <summary>
    ''' Device index passed to DeviceStatus and WriteFrame. It must match the device chosen in
    ''' Helios_Init.
    ''' </summary>
    Private Const HELIOSID As Integer = 0
    Private Const HELIOSMAX As Double = 32767
    Private Const HELIOSSIZE As Integer = 2048

    Private HeliosController As HeliosController
    ''' <summary>
    ''' These three fields are set together when a display starts and cleared together when it is
    ''' stopped.
    ''' </summary>
    Private HeliosTask As Task = Nothing
    Private HeliosTaskCt As CancellationToken = Nothing
    Private HeliosTaskCts As CancellationTokenSource = Nothing

    Public WithEvents dmx As lorvitroClient_DMX
    Sub dmx_init(Optional ByVal clientname As String = "", Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)
        ' dmx stays Nothing when no device file supports DMX. dmx_term checks for that.
        If showcontrol.SupportDMX() Then
            dmx = New lorvitroClient_DMX(Me, clientname, diagmode, False)
        Else : logit("DMX not supported by devices, DMX client not initialized", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End If
    End Sub
    Private Sub dmx_message_handler(stack As lorvitroMessages) Handles dmx.Messages
        logit(stack)
    End Sub
    Private Sub dmx_message_response(msg As lorvitroComm.rsMessage, senderName As String) Handles dmx.comm_message_response
        logit("message " & msg.Message)
    End Sub
    Private Sub dmx_term()
        If dmx IsNot Nothing Then
            Try
                dmx.Term()
            Catch ex As Exception
                logit($"Error during DMX teardown: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            End Try
        End If
    End Sub

    Private Sub Helios_Init(Optional ByVal forcemsg As Boolean = False)

        ' The warning is shown when drivers are missing, but the devices are still opened
        ' afterwards. The FTDIBUS check only applies on Windows 10. The message box blocks form
        ' load until it is dismissed.
        If forcemsg OrElse Not WinEnviron.InstalledDriver("WINUSB") OrElse
            (WinEnviron.isWindows(WinEnviron.eWindowsVersion.Win10) AndAlso Not WinEnviron.InstalledDriver("FTDIBUS")) Then

            logit("forcemsg:" & forcemsg.ToString & " winusb:" & WinEnviron.InstalledDriver("WINUSB").ToString & " ftdibus:" & WinEnviron.InstalledDriver("FTDIBUS").ToString, lorvitroMessages.lorvitroMessage.eSeverity.msError)

            Dim msg As String = ""
            If Not WinEnviron.InstalledDriver("WINUSB") Then
                logit("WINUSB driver not installed", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                msg = "WINUSB driver not installed, Helios will be unavailable" & vbCrLf &
                    "Either download & run from the Zadig website @" & vbCrLf &
                    "zadig.akeo.ie." & vbCrLf &
                    "Or run the Zadig utility installed @" & vbCrLf &
                    "C:\Music Show\Helios\WINUSB driver\zadig-2.9.exe." & vbCrLf &
                    "In the dropdown list, find 'Helios Laser DAC'" & vbCrLf &
                    "Select WINUSB (should be default) as driver and click 'Install Driver'" & vbCrLf
            End If
            If WinEnviron.isWindows(WinEnviron.eWindowsVersion.Win10) AndAlso Not WinEnviron.InstalledDriver("FTDIBUS") Then
                logit("FTDIBUS driver not installed", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                msg = msg & "FTDIBUS driver not installed, DMX will be unavailable" & vbCrLf &
                  "Either download & install from the ftdi website @" & vbCrLf &
                 "https://ftdichip.com/drivers/." & vbCrLf &
                 "Or from Device Manager search for driver software @" & vbCrLf &
                 "C:\Music Show\Helios\FT232 USB UART." & vbCrLf
            End If
            msg = msg & "Once completed Helios should now be detectable and usable."
            MessageBox.Show(msg, "Helios Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        HeliosController = New HeliosController()
        Dim iCount As Integer = HeliosController.OpenDevices()
        logit("helios count:" & iCount.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If iCount > 0 Then
            For iIndex As Integer = 0 To iCount - 1
                logit("name:" & HeliosController.GetName(iIndex) & " firmware:" & HeliosController.GetFirmwareVersion(iIndex).ToString & " status:" & HeliosController.DeviceStatus(iIndex).ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
            Next
            ' Only device 0 is used. This matches HELIOSID and the literal 0 used for the shutter
            ' and StopOutput calls.
            Dim heliosdevice As HeliosDac.HeliosDevice = HeliosController.GetDevice(0)
            logit("helios using " & heliosdevice.GetName & "/" & heliosdevice.GetFirmwareVersion.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
            With LabelStatus : .Text = "Open/Connected" : .BackColor = Color.LightGreen : End With
            LabelSerialNumber.Text = "DAC" & heliosdevice.GetFirmwareVersion.ToString
            LabelDescripton.Text = heliosdevice.GetName
        Else
            With LabelStatus : .Text = "Error/Invalid" : .BackColor = Color.LightPink : End With
            LabelSerialNumber.Text = ""
            LabelDescripton.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' The display is stopped before CloseDevices so no frame is written to a closed device.
    ''' </summary>
    Private Sub Helios_Term()
        Dim heliosCue As New HeliosCue
        heliosCue.Action = ShowCue.eCueAction.Stop
        Service_Command_Helios_Sync(heliosCue)
        HeliosController.CloseDevices()
    End Sub
    Public WithEvents logger As lorvitroClient_Log
    Private Sub logger_init(Optional ByVal clientname As String = "", Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal, Optional realtimelogging As Boolean = False)

        ' The handlers are attached before the logger exists. logit drops messages while logger is
        ' Nothing.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()

    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.")>
    Private Sub logger_Response_handler(packet As lorvitroIPC.Packet)

    End Sub

    Private Sub logger_Term()
        logit("terminating logger", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception
            'ignore for now. nothing we can do at this point
        End Try

    End Sub

    Public Sub logit(ByVal message As lorvitroMessages.lorvitroMessage, Optional ByVal responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message)
        End If
    End Sub

    Public Sub logit(ByVal message As String,
                     Optional ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo,
                     Optional ByVal responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, severity)
    End Sub

    Public Sub logit(ByVal stack As lorvitroMessages, Optional ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If stack IsNot Nothing Then
            For Each msg In stack
                logit(msg)
            Next
        End If
    End Sub
#Region "global exception handling"
    ' Event handler for unhandled exceptions on the UI thread
    Private Sub Global_ThreadException_Handler(sender As Object, e As System.Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")

    End Sub

    ' Event handler for all other unhandled exceptions
    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If

        Process_Global_Exception(ex, "Background Thread/Task Exception")

    End Sub
    Private Sub Process_Global_Exception(ex As Exception, context As String)

        Dim msg As String = $"Unhandled Exception ({context}): {ex.Message}"
        logit(msg, lorvitroMessages.lorvitroMessage.eSeverity.msError)
        logit($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
        ' Messages are saved before Environment.Exit because the process ends at that call.
        If logger IsNot Nothing Then logger.Save_Messages()

        ' Force the application to exit to prevent undefined state
        Environment.Exit(1)
    End Sub
#End Region
    Public WithEvents djslcomm_helios As lorvitroComm_Helios
    Private Sub comm_message(ByVal stack As lorvitroMessages) Handles djslcomm_helios.Messages
        logit(stack)
    End Sub
    Private Sub comm_Init(Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)
        djslcomm_helios = New lorvitroComm_Helios(diagmode, False)
        djslcomm_helios.Initialize()
    End Sub

    Private Sub comm_NoClients() Handles djslcomm_helios.NoClients
        logit("no clients")
        Me.Close()
    End Sub

    Private Sub comm_Term()
        If djslcomm_helios IsNot Nothing Then
            logit("shutting down server comm")
            logit(djslcomm_helios.Status)
            djslcomm_helios.Close()
            djslcomm_helios = Nothing
        End If
    End Sub
    Private heliosconfig As HeliosConfig
    Private Sub comm_command_request(cmd As lorvitroComm.rqCommand, senderName As String) Handles djslcomm_helios.comm_command_request
        Dim responsetext As String = ""

        If cmd.RespReq Then
            ' The response text is only set when the sender asked for one. SendResponse skips
            ' empty text.
            responsetext = "request command " & cmd.Command.ToString & " received"
        End If
        Select Case cmd.Command

            Case lorvitroComm.eStdCommand.cExit
                Service_Command_Exit()

            Case lorvitroComm.eStdCommand.cStatus
                Service_Command_Status()

            Case lorvitroComm.eStdCommand.cReposition
                Service_Command_Reposition(True)

            Case lorvitroComm.eStdCommand.cReady
                Service_Command_Ready()

            Case lorvitroComm.eStdCommand.cControlMode
                Service_Command_ControlMode()

            Case lorvitroComm.eStdCommand.cMinimize
                Service_Command_Minimize()

            Case Else
                logit("unsupported command received:" & cmd.Command.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End Select

        SendResponse(responsetext, senderName)

    End Sub

    Private Sub SendResponse(responseText As String, senderName As String)
        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_helios IsNot Nothing Then
            logit("response requested from:" & senderName)
            djslcomm_helios.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)
        End If
    End Sub

    Private Sub Service_Command_ControlMode()
        logit("controlmode enabled")
        With Me.Buttone : .Enabled = True : .Visible = True : End With
        With Me.Buttons : .Enabled = True : .Visible = True : End With
        With Me.Buttonv : .Enabled = True : .Visible = True : End With
        ' False keeps control mode from sending an activate response to the main controller.
        Service_Command_Reposition(False)
    End Sub

    'handle comm exit
    Private Sub Service_Command_Exit()
        [Exit]()
    End Sub
    'handle a minimize command
    Private Sub Service_Command_Minimize()
        'sends charm back to background
        Me.WindowState = FormWindowState.Minimized

    End Sub

    'handle ready state, generally used after a pause or model change. 
    'ie telling the charm that if it needs to do anything it should do it now and let us know when it is ready
    Private Sub Service_Command_Ready()
        logit("before ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")

        'change us to be a regular window title. 
        With Me
            .ButtonH.Hide()
            .ButtonM.Hide()
            .Buttone.Hide()
            .Buttons.Hide()
            .Buttonv.Hide()
            .Buttonhelp.Hide()

            .FormBorderStyle = FormBorderStyle.FixedDialog
            .Text = ""
        End With
        Service_Command_Ready_special()

        logit("after ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")

    End Sub
    Dim _originalsize As Size
    'handle a reposition command. from a ready state we need to move ready to the foreground and let us know that we are done repositioning
    Private Sub Service_Command_Reposition(Optional ByVal notify As Boolean = True)
        'move ready to the foreground and let's interact with them
        With Me
            .ButtonH.Show() : .ButtonH.BringToFront()
            .ButtonM.Show() : .ButtonM.BringToFront()
            .Buttonhelp.Show() : .Buttonhelp.BringToFront()
            .WindowState = FormWindowState.Normal
            .FormBorderStyle = FormBorderStyle.Fixed3D
            .Size = _originalsize
            .Text = Assembly.GetExecutingAssembly.GetName.Name
            .Top = SystemInformation.WorkingArea.Top
            .Left = SystemInformation.WorkingArea.Left
            Service_Command_Reposition_special()
        End With
        'if we have to let main know we are done moving quickly to foreground send activate
        If notify Then
            logit("responding with activate")
            djslcomm_helios.Respond_Command_Activate(Text, "")
        End If
    End Sub
    Private Sub Service_Command_Status()
        logit("--Status--", , True)

        Dim stack As New lorvitroMessages
        stack.StoreTitled("version", My.Application.Info.Version.ToString)
        stack.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")))
        stack.StoreTitled("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
        'add our framework info
        stack.StoreTitled("runtime", "framework description: " & RuntimeInformation.FrameworkDescription)
        Service_Command_Status_special(stack)
        logit(stack)
    End Sub

    Private Sub [Exit]()
        logit("exit")
        Me.Close()
    End Sub

    Private Sub Service_Command_Ready_special()
        'if you have controls/buttons on your charm you can show and hide them here
    End Sub
    Private Sub Service_Command_Reposition_special()
    End Sub
    Private Sub Service_Command_Status_special(stack As lorvitroMessages)
        'add your own details here
        stack.StoreTitled("Helios", "Name(" & LabelDescripton.Text & ") Status(" & LabelStatus.Text & ") Ser(" & LabelSerialNumber.Text & ")")
        stack.StoreTitled("winusb installed:" & WinEnviron.InstalledDriver("WINUSB").ToString, "")
        stack.Store(djslcomm_helios.Status)
        stack.Store(WinEnviron.PortInfo(), lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub

    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
        [Exit]()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.Helios)
    End Sub

    Private Sub ButtonH_Click(sender As Object, e As EventArgs) Handles ButtonH.Click
        Service_Command_Ready()
    End Sub

    Private Sub ButtonM_Click(sender As Object, e As EventArgs) Handles ButtonM.Click
        Service_Command_Minimize()
    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Service_Command_Status()
    End Sub

    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        djslcomm_helios.SetVerboseButtonState(sender, True)
    End Sub

    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Control AndAlso e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub

    Private Sub ButtonOff_Click(sender As Object, e As EventArgs) Handles Buttonoff.Click
        Service_Command_Off()
    End Sub

    Private Sub Buttonconfigload_Click(sender As Object, e As EventArgs) Handles Buttonconfigload.Click
        ' The field is replaced before the load check, so a failed load also drops the earlier
        ' config. In that case the buttons are not rebuilt.
        heliosconfig = ShowRepository.Current.PromptHeliosConfig(Me)
        If heliosconfig Is Nothing Then
            logit("device control/presets not loaded", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            Exit Sub
        End If
        logit(heliosconfig.Status)
        'buttons are created by the number of scenes in the device lists file, the first n scenes in the dmx master file
        heliosconfig.Initialize_Buttons(gbscenes)
    End Sub
    Private Sub Buttont_Click(sender As Object, e As EventArgs)
        Dim heliosCue As New HeliosCue
        heliosCue.Action = ShowCue.eCueAction.Load
        heliosCue.ConfigFile = "C:\Music Show\Helios\2heart.cfg.xml"
        logit(heliosCue.Status)

    End Sub

    ''' <summary>
    ''' Hardware goes first so the display is stopped while logging still works. The logger goes
    ''' last so errors from the earlier steps are still recorded. Each step has its own Try so one
    ''' failure does not skip the rest.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        logit("closing")

        ' 1. Teardown Hardware (Serial/USB)
        Try
            Helios_Term()
        Catch ex As Exception
            logit($"Catastrophic hardware teardown error during HeliosTerm: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            logit($"Teardown Stack Trace: {ex.StackTrace}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
        End Try

        ' 2. Teardown External Communications (Logger, DMX, Pipelines)
        Try
            dmx_term()
        Catch ex As Exception
            logit($"Error during DMX teardown: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
        End Try
        Try
            comm_Term()
        Catch ex As Exception
            logit($"Error during communication teardown: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
        End Try
        Try
            logger_Term()
        Catch ex As Exception
            ' Logger is failing, nothing more we can do.
        End Try

    End Sub
    ''' <summary>
    ''' The logger starts first so later steps can log. The comm object must exist before
    ''' Client_Launched is read. showcontrol must exist before Form_Settings and dmx_init, which
    ''' read the show repository.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        logger_init()
        comm_Init()
        showcontrol = New ShowRepository
        'set arguments for charm, configuration and logging
        Form_Settings()

        ' KeyPreview lets the form see Ctrl+V even when a child control has focus.
        Me.KeyPreview = True
        logit("ctrl-v for diag mode enabled")

        'if we were not launched by the main, we can allow control
        If Not djslcomm_helios.Client_Launched Then Service_Command_ControlMode()

        dmx_init()
        'check for at least one helios
        Helios_Init(False)
        ' Test and Off cues set FPS and scan rate on this object, so it has to exist before any
        ' Load cue.
        ildaconfig = New clsILDA.Helios()
        Labels()
    End Sub
    Private Sub Form_Settings()
        Dim winenv As New WinEnviron
        If Not My.Settings.FormPoint.IsEmpty Then
            Me.Location = winenv.FormLocation(My.Settings.FormPoint, Me.Size)
        End If
        ' The size is captured before any Ready command changes the border. Reposition restores
        ' it.
        _originalsize = Me.Size             'preserve the form size as is
        ' Falls back to the music show master config when the setting is empty or names no
        ' config, and to a new config (its placeholder scenes) when that is missing too.
        If Not My.Settings.ControlFile = "" AndAlso showcontrol.ExistsHeliosConfig(My.Settings.ControlFile) Then
            heliosconfig = showcontrol.GetHeliosConfig(My.Settings.ControlFile)
        Else
            logit("no master control file in settings, loading " & ShowRepository.MUSICSHOWHELIOSCONFIG)
            heliosconfig = showcontrol.GetHeliosConfig(ShowRepository.MUSICSHOWHELIOSCONFIG)
        End If
        If heliosconfig Is Nothing Then
            logit("device control/presets not loaded", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            heliosconfig = New HeliosConfig
        End If
        'buttons are created by the number of scenes in the device lists file, the first n scenes in the dmx master file
        heliosconfig.Initialize_Buttons(gbscenes)
    End Sub
    Private ildaconfig As clsILDA.Helios
    Private showcontrol As ShowRepository
    Private ilda As clsILDA
    ''' <summary>
    ''' This parameter shadows the field of the same name. Calling with no argument shows "-na-" in
    ''' every label.
    ''' </summary>
    Private Sub Labels(Optional ByVal ildaconfig As clsILDA.Helios = Nothing)
        If ildaconfig Is Nothing Then
            Labelilda.Text = "ILDA: -na-"
            LabelScreenRate.Text = "ScanRate: -na-"
            LabelDisplayCount.Text = "Loop: -na-"
            LabelScale.Text = "Scale: -na-"
            LabelFPS.Text = "FPS: -na-"
            Exit Sub
        End If
        Dim _MusicShow As New clsMusicShow
        Labelilda.Text = "ILDA: " & filepart(ildaconfig.ILDATarget.ILDAFile, True)
        LabelScreenRate.Text = "ScanRate: " & ildaconfig.TargetScannerPpsRate
        LabelDisplayCount.Text = "Loop: " & ildaconfig.Loop
        LabelScale.Text = "Scale: " & ildaconfig.Scale
        LabelFPS.Text = "FPS: " & ildaconfig.FPS

    End Sub

    Private Sub SaveDACFramesAsCSV(dacframeslist As List(Of HeliosDac.HeliosPoint()), Optional ifile As String = "")
        If ifile = "" Then ifile = "dacframes_" & Now.ToString("yyMMddHHmmss")
        Dim _MusicShow As New clsMusicShow
        Dim csvlines As New List(Of String)
        Dim frameindex As Integer = 0
        Dim pointindex As Integer = 0
        ' The header row comes first. After it there is one row per point, numbered by frame and
        ' by point within the frame.
        csvlines.Add("Frame,Point," & HeliosDac.HeliosPoint.CSVHeader)
        For Each framepointvalues As HeliosDac.HeliosPoint() In dacframeslist
            pointindex = 0
            For Each pointvalues In framepointvalues
                csvlines.Add(frameindex.ToString & "," & pointindex.ToString & "," & pointvalues.CSV)
                pointindex = pointindex + 1
            Next
            frameindex = frameindex + 1
        Next
        _MusicShow.SaveAsCSV(csvlines, ifile, False)
    End Sub

    'undo any helios actions synchronously
    Private Sub Service_Command_Helios_Sync(ByVal helioscue As HeliosCue)
        logit(helioscue.Status)
        'if helios is already working, stop it
        If HeliosTask IsNot Nothing AndAlso Not HeliosTask.IsCompleted Then
            logit("Service_Command_Helios_Sync cancelling heliostask")
            HeliosTaskCts.Cancel()
            'wait for the task to complete
            Try
                'sync
                If Not HeliosTask.Wait(3000) Then
                    logit("Service_Command_Helios_Sync Warning: Task wait timed out.", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                End If

            Catch ex As AggregateException
                ' Task.Wait wraps exceptions, including cancellation, into AggregateException
                For Each innerEx In ex.InnerExceptions
                    If TypeOf innerEx Is OperationCanceledException Then
                        logit("Service_Command_Helios_Sync" & $" Cancelled Message: {innerEx.Message}")
                    Else
                        logit("Service_Command_Helios_Sync" & $" Ex Message: {innerEx.Message}")
                    End If
                Next
            Catch ex As Exception
                logit("Service_Command_Helios_Sync" & $" Ex Message: {ex.Message}")
            Finally
                ' Clean up the CancellationTokenSource and reset HeliosTask to Nothing
                If HeliosTaskCts IsNot Nothing Then
                    HeliosTaskCts.Dispose()
                    HeliosTaskCts = Nothing
                End If
                HeliosTaskCt = Nothing ' Clear the token
                HeliosTask = Nothing
            End Try
        End If
    End Sub

    Private Sub Service_Command_Off()
        logit("sending off")
        Dim heliosCue As New HeliosCue
        heliosCue.Action = ShowCue.eCueAction.Stop
        Service_Command_Helios(heliosCue)
        ' The cue call is not awaited, so it can return while the cancelled display is still
        ' stopping. The shutter is also closed directly here.
        Me.HeliosController.SetShutter(0, True)

    End Sub

    ' Helios asynchronous display
    Private Async Function Helios_Display(ByVal _dacframes As List(Of HeliosPoint()), ByVal ildaconfig As clsILDA.Helios, token As CancellationToken) As Task
        Dim Loop_i As Integer = 0           ' Number of iterations
        Dim currentFrameTicks As Integer = 0
        Dim loop_framecount As Integer = _dacframes.Count
        Dim targetFPS As Double = ildaconfig.FPS
        ' A zero or negative FPS falls back to 30. Otherwise every tick would be 0 and the first
        ' frame would repeat forever.
        If targetFPS <= 0 Then targetFPS = 30
        Dim keepLooping As Boolean = True

        ' Task watches the stopwatch in relation to the number of frames/FPS rate and updates currentframeticks
        ' Writeframe speed is controlled by the device

        Dim frameTickRateStopwatch As New Stopwatch
        Dim writeStopwatch As New Stopwatch()
        Dim timeoutMilliseconds As Integer = 2000
        Dim deviceReady As Boolean

        ' Finally runs on normal end, on cancellation and on any error, so the shutter is always
        ' closed and output stopped when the display ends.
        Try
            ' 1. Open Shutter (Fast DLL Call)
            logit("Helios_Display opening shutter")
            Me.HeliosController.SetShutter(0, False)

            logit("Helios_Display starting output")
            frameTickRateStopwatch.Start()

            ' Loop and wait
            Await Task.Run(
                Async Function() 'lambda to run the following on a separate thread
                    ' The lambda is Async, so Task.Run waits for the whole loop, not just its
                    ' first await.
                    Do While Not token.IsCancellationRequested AndAlso keepLooping

                        token.ThrowIfCancellationRequested()    'dont start any more iterations

                        ' Update current frame ticks based on elapsed time and frames per second
                        currentFrameTicks = Math.Floor(frameTickRateStopwatch.Elapsed.TotalSeconds * targetFPS)
                        ' Check if we've finished all frames
                        If currentFrameTicks >= loop_framecount Then
                            ' Counting the loops
                            Loop_i += 1
                            ' If Loop = 0, it loops infinitely
                            If ildaconfig.Loop <> 0 AndAlso Loop_i >= ildaconfig.Loop Then
                                keepLooping = False    ' Stop the loop after 'Loop' iterations
                                Exit Do ' Exit the function if 'Loop' iterations have been completed
                            End If
                            ' Restarting the stopwatch wraps the frame index back to 0 for the
                            ' next pass.
                            frameTickRateStopwatch.Restart()      'restart the stopwatch
                            currentFrameTicks = 0
                        End If

                        ' Write the frame with the corresponding ILDA number
                        Dim framepoints As HeliosPoint() = _dacframes(currentFrameTicks)

                        ' Calculate the necessary delay time in milliseconds
                        Dim delay As Double = (framepoints.Length / ildaconfig.TargetScannerPpsRate) * 1000  ' delay in milliseconds

                        'exit the wait once the writeframe completes
                        deviceReady = False
                        ' Start the stopwatch
                        writeStopwatch.Restart()
                        ' The delay is the time the device needs to scan the frame just sent. At
                        ' 20000 pps, 1000 points give 50 ms, so the task sleeps 30 ms and then
                        ' polls. Frames shorter than 400 points at that rate skip the sleep.
                        Dim efficiencydelay As Integer = CInt(delay - 20)
                        ' The delay uses the token, so cancelling during the sleep throws
                        ' OperationCanceledException, and that goes straight to cleanup.
                        If efficiencydelay > 0 Then Await Task.Delay(efficiencydelay, token) ' This is the safety net, allowing other threads/cores to run

                        ' Polls the device every millisecond or so until it reports ready. After
                        ' 2000 ms without ready, the display gives up.
                        Do
                            ' Check the status of the device
                            If Me.HeliosController.DeviceStatus(HELIOSID) Then
                                deviceReady = True
                                Exit Do
                            Else
                                ' Prevent excessive CPU usage by adding a short delay
                                Dim targetSpinTime As Long = writeStopwatch.ElapsedMilliseconds + 1
                                ' Spins instead of sleeping so the next check lands about 1 ms
                                ' later. This loop does not watch the token.
                                Do While writeStopwatch.ElapsedMilliseconds < targetSpinTime
                                    Thread.SpinWait(500)
                                Loop
                            End If
                        Loop While writeStopwatch.ElapsedMilliseconds < timeoutMilliseconds

                        writeStopwatch.Stop()

                        If deviceReady Then
                            ' 3. Write Frame (Fast DLL Call)
                            Me.HeliosController.WriteFrame(HELIOSID, ildaconfig.TargetScannerPpsRate, framepoints, 0)
                        Else
                            ' If helios fails to respond within the timeout period, log the error and stop the output
                            logit("Helios_Display timeout waiting for ready signal, stopping output", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                            ' A device that never becomes ready ends the whole display, not just
                            ' this frame. The shutter is closed in Finally.
                            keepLooping = False
                            Exit Do
                        End If


                    Loop
                End Function, token)
            logit("Helios_Display completed after " & Loop_i & " iterations")
        Catch ex As OperationCanceledException
            'do nothing
        Catch ex As Exception
            logit("Helios_DisplayEx Message:" & ex.Message, lorvitroMessages.lorvitroMessage.eSeverity.msError)
            logit("Helios_DisplayEx Stack:" & ex.StackTrace, lorvitroMessages.lorvitroMessage.eSeverity.msError)
        Finally
            ' 5. Guaranteed Cleanup
            logit("Helios_Display closing shutter")
            Me.HeliosController.SetShutter(0, True)
            logit("Helios_Display shutter closed, stopping output")
            Me.HeliosController.StopOutput(0)
            logit("Helios_Display stopped")
        End Try
    End Function
    ''' <summary>
    ''' The await returns once the new display has started, not when it ends. The response is sent
    ''' after that.
    ''' </summary>
    Private Async Sub comm_devicecues_request(rqdevicecues As lorvitroComm.rqDeviceCues, senderName As String) Handles djslcomm_helios.comm_devicecues_request
        Dim responsetext As String = ""

        If rqdevicecues.RespReq Then
            responsetext = "request devicecommands received"
        End If
        Await Service_Command_Helios(rqdevicecues.DeviceCues.DevicecueOfByDeviceName(Of HeliosCue)("Helios"))

        SendResponse(responsetext, senderName)
    End Sub
    Private Async Sub comm_scene_request(scene As lorvitroComm.rqScene, senderName As String) Handles djslcomm_helios.comm_scene_request
        Dim responsetext As String = ""

        If scene.RespReq Then
            responsetext = "request heliosscene received"
        End If
        ' A scene without a Helios cue leaves the current display running.
        If scene.Scene.ShowCues.DevicecueExists(Of HeliosCue)() Then
            Await Service_Command_Helios(scene.Scene.ShowCues.DevicecueOfByDeviceName(Of HeliosCue)("Helios"))
        End If
        SendResponse(responsetext, senderName)
    End Sub

    'for testing
    Private Async Sub Buttong_Click(sender As Object, e As EventArgs)
        Dim heliosCue As New HeliosCue
        heliosCue.Action = ShowCue.eCueAction.Gradient
        Await Service_Command_Helios(heliosCue)
    End Sub
    Private Async Sub btnilda_Click(sender As Object, e As EventArgs) Handles btnilda.Click
        ' An empty file name means nothing was chosen, and no cue is sent.
        Dim ilda As String = showcontrol.PromptHeliosEntry(Me)?.EntityName
        If ilda = "" Then logit("no ilda file selected", lorvitroMessages.lorvitroMessage.eSeverity.msWarn) : Exit Sub
        logit("selected ilda:" & ilda)
        Dim heliosCue As New HeliosCue
        heliosCue.Action = ShowCue.eCueAction.Load
        heliosCue.ConfigFile = ilda
        Await Service_Command_Helios(heliosCue)
    End Sub
    ''' <summary>
    ''' The designer Tag values 1 to 8 are used directly as the index into ScenesEntries.
    ''' </summary>
    Private Async Sub Buttonscene_Click(sender As Object, e As EventArgs) Handles Buttonscene1.Click, Buttonscene2.Click, Buttonscene3.Click, Buttonscene4.Click, Buttonscene5.Click, Buttonscene6.Click, Buttonscene7.Click, Buttonscene8.Click
        logit("preset clicked:" & sender.tag.ToString)
        Dim scene As Scenes.ScenesEntry
        'handle scene button
        scene = heliosconfig.SceneList.Scenes.ScenesEntries(CInt(sender.tag))
        logit(scene.Status)
        'notify server of scene change so that messages are forwarded to the dmx client.
        dmx?.Request_Scene(scene, False)
        ' A scene without a Helios cue leaves the current display running.
        If scene.ShowCues.DevicecueExists(Of HeliosCue)() Then
            Await Service_Command_Helios(scene.ShowCues.DevicecueOfByDeviceName(Of HeliosCue)("Helios"))
        End If

    End Sub
    Private Async Function Service_Command_Helios(ByVal helioscue As HeliosCue, Optional ByVal optimize As Boolean = True) As Task
        ' Only one display may drive the device at a time, so a running display is cancelled and
        ' awaited before any new frames are built. Its Finally block closes the shutter and stops
        ' output before this continues. A cue that arrived meanwhile may have started another
        ' display; that one is cancelled in turn, and its references are left to it until then.
        While HeliosTask IsNot Nothing AndAlso Not HeliosTask.IsCompleted
            Dim running As Task = HeliosTask
            logit("Service_Command_Helios cancelling heliostask")
            HeliosTaskCts.Cancel()
            'wait for the running display to stop
            Try
                Await running
            Catch ex As OperationCanceledException
                logit("Service_Command_Helios" & $" Cancelled Message: {ex.Message}")
            Catch ex As Exception
                logit("Service_Command_Helios" & $" Ex Message: {ex.Message}")
            Finally
                If HeliosTask Is running Then
                    HeliosTaskCts?.Dispose()
                    HeliosTaskCts = Nothing
                    HeliosTaskCt = Nothing
                    HeliosTask = Nothing
                End If
            End Try
        End While

        ' End only stops the running display. No frames are built and nothing new starts.
        If helioscue.Action = ShowCue.eCueAction.Stop Then GoTo HeliosExit
        ' To hold the calculated pattern
        Dim _dacframes As New List(Of HeliosPoint())

        Select Case helioscue.Action
                ' Testing 30 frames
            Case ShowCue.eCueAction.Test
                Dim scanSpeed As Integer = 0
                Dim frameheight As Integer = 0

                'set ILDA config parameters hard coded values for Test pattern
                ildaconfig.FPS = 20
                ' These assignments change this form's own ildaconfig (after a Load, Show or Play cue
                ' a copy of the repository's config, which stays as it is). The display reads FPS,
                ' Loop and TargetScannerPpsRate from it, and later Test or Off cues overwrite them again.
                ildaconfig.TargetScannerPpsRate = 20000
                'Frame rate refers the the number of Frames per second, which govern the rate of image refresh on laser scanners or projectors.
                'Point rate determines the speed of AOM/galvo scanning systems, affecting the visibility of image corners.
                ' For Helios, one rep = 1 second /FPS /#Reps_sec * #Point_perRep = 20000

                For f As Integer = 0 To 29
                    Dim helioststragingframe(0 To 999) As HeliosPoint
                    ' Integer division gives heights 0 to 3958 across the 30 frames. For example,
                    ' frame 15 is at 2047.
                    frameheight = (f * 4095) \ 30
                    ' Prepare a frame with 1000 points.
                    ' Draws a 500 points line and repeats it at different heights
                    ' between 0 and 4095

                    For i = 0 To 499
                        ' Ramp up from 0 to 4095
                        scanSpeed = (i * 4095) \ 500
                        ' The X ramp runs from 0 to 4086 going up. Coming back, it runs from 4095
                        ' down to 9.
                        helioststragingframe(i).X = CUShort(scanSpeed)
                        helioststragingframe(i).Y = CUShort(frameheight)
                        helioststragingframe(i).Red = 208
                        helioststragingframe(i).Green = 255
                        helioststragingframe(i).Blue = 208
                        helioststragingframe(i).Intensity = 136

                    Next
                    For i = 500 To 999
                        ' Ramp down from 4095 to 0
                        scanSpeed = (4095 - ((i - 500) * 4095) \ 500)
                        helioststragingframe(i).X = CUShort(scanSpeed)
                        helioststragingframe(i).Y = CUShort(frameheight)
                        helioststragingframe(i).Red = 208
                        helioststragingframe(i).Green = 255
                        helioststragingframe(i).Blue = 208
                        helioststragingframe(i).Intensity = 136
                    Next

                    _dacframes.Add(helioststragingframe)
                Next

                'case for using an ilda config file to create a Helios frame files with preoptimized jump behavior 
                'to better suit the helios and not blast your retinas
            Case ShowCue.eCueAction.Load, ShowCue.eCueAction.Show, ShowCue.eCueAction.Play
                ' Replaces the shared config with a copy of the repository's, so its FPS, scan rate
                ' and loop count apply to this display and to the labels, and later Test or Off cues
                ' change only the copy.
                ildaconfig = ShowRepository.Current.GetHelios(helioscue.ConfigFile).Clone
                logit("Service_Command_Helios request_command_helios ilda")
                logit(ildaconfig.Status)
                Labels(ildaconfig)
                    ' The scale percent becomes a half-range in DAC units. Scale 100 gives 2048,
                    ' and scale 50 gives 1024. Points are mapped to 0 to twice this value, centred
                    ' on it.
                    Dim ilda_scale As Integer = HELIOSSIZE * (ildaconfig.Scale / 100) 'Convert scale % to DAC range
                    ' Stays Nothing until the first non-empty frame. Jump dwell points are
                    ' therefore only added between frames, never before the first one.
                    Dim last As HeliosPoint? = Nothing 'Use Nullable"Of HeliosPoint" for the last point tracking

                    ' 1. Load the ILDA data
                    Dim ilda As New clsILDA(If(ildaconfig.ILDATarget.ILDAType = clsILDA.ILDATarget.eILDAType.Multi, ShowRepository.Current.GetILDAMulti(ildaconfig.ILDATarget.ILDAFile), ShowRepository.Current.GetILDASingle(ildaconfig.ILDATarget.ILDAFile)))

                    ' 2. Optimize
                    If optimize Then ilda.Optimize(ildaconfig)
                    ' 3. Process each frame (singular "IldaFrame" entities)
                    For Each loopframe As clsILDA.ILDAFrame In ilda.Frames
                        ' Empty frames add no frame and leave the last point unchanged.
                        If loopframe.Points.Count = 0 Then Continue For ' Skip empty frames

                        Dim ildaframelist As New List(Of HeliosPoint)

                        ' Determine the first point's properties and handle long jumps
                        If last IsNot Nothing Then ' Handle long jumps between frames
                            Dim firstIldaPoint As clsILDA.IldaPoint = loopframe.Points.First()
                            ' Scale ILDA coordinates and add the current scale
                            Dim firstX = CUShort(ilda_scale * firstIldaPoint.X / Short.MaxValue + ilda_scale)
                            Dim firstY = CUShort(ilda_scale * firstIldaPoint.Y / Short.MaxValue + ilda_scale)

                            ' Check for long jump condition 
                            Dim dx = CDbl(firstX) - CDbl(last.Value.X)
                            Dim dy = CDbl(firstY) - CDbl(last.Value.Y)
                            Dim distance As Double = Math.Sqrt(dx * dx + dy * dy)
                            ' Jumps over 50 DAC units get blanked dwell points at the old and the
                            ' new position, so the beam is dark while it moves. From (100,100) to
                            ' (140,130) the distance is exactly 50, so no dwell is added.
                            If distance > 50 Then
                                ' Departure dwell points
                                For p As Integer = 1 To ildaconfig.LongJumpDepartureDwellPoints
                                    ildaframelist.Add(New HeliosPoint(last.Value.X, last.Value.Y, 0, 0, 0, 0))
                                Next
                                ' Arrival dwell points
                                For p As Integer = 1 To ildaconfig.LongJumpArrivalDwellPoints
                                    ildaframelist.Add(New HeliosPoint(firstX, firstY, 0, 0, 0, 0))
                                Next
                            End If
                        End If

                        ' 4. Process the actual ILDA points within the frame
                        For i As Integer = 0 To loopframe.Points.Count - 1
                            Dim iildapoint As clsILDA.IldaPoint = loopframe.Points(i)
                            Dim ipoint As New HeliosPoint ' The new point for Helios
                            ' Scale ILDA coordinates and add the current scale
                            ipoint.X = CUShort(ilda_scale * iildapoint.X / Short.MaxValue + ilda_scale)
                            ipoint.Y = CUShort(ilda_scale * iildapoint.Y / Short.MaxValue + ilda_scale)

                            If iildapoint.IsBlanking Then
                                ' Blanking point
                                ipoint.Red = 0
                                ipoint.Green = 0
                                ipoint.Blue = 0
                                ipoint.Intensity = 0
                            Else
                                ' Normal point
                                Dim rgb As clsILDA.IldaPoint.RGB = iildapoint.PointRGB
                                ipoint.Red = CByte(rgb.Red)
                                ipoint.Green = CByte(rgb.Green)
                                ipoint.Blue = CByte(rgb.Blue)
                                ipoint.Intensity = 255
                            End If
                            ildaframelist.Add(ipoint)
                        Next

                        Dim ildapoints() As HeliosPoint = ildaframelist.ToArray
                        _dacframes.Add(ildapoints)
                        ' The last point includes any dwell points, so the next jump is measured
                        ' from the end of this frame.
                        If ildapoints.Length > 0 Then last = ildapoints.Last
                    Next

            Case ShowCue.eCueAction.Gradient
                'channel movement on /off test pattern
                Dim scanSpeed As Integer
                Dim frameheight As Integer
                Dim effectcolor As Single
                Dim redbytes As Byte, greenbytes As Byte, bluebytes As Byte
                Dim pointindex As Integer
                Dim retraceindex As Integer
                Dim scanX As UShort
                Dim scanY As Integer

                'set ILDA config parameters 
                ildaconfig.FPS = 30
                ildaconfig.TargetScannerPpsRate = 20000

                'Frame rate refers the the number of Frames per second, which govern the rate of image refresh on laser scanners or projectors.
                'Point rate determines the speed of AOM/galvo scanning systems, affecting the visibility of image corners.
                ' For Helios, one rep = 1 second /FPS /#Reps_sec * #Point_perRep = 20000

                For frameheight = 0 To 29
                    ' Each frame has 1003 points: 1000 visible points plus 3 blanked retrace
                    ' points.
                    Dim helioststragingframe(0 To 1002) As HeliosPoint
                    'each frame scans at its own height
                    scanY = CInt(Math.Round((frameheight * 4095) / 29.0))
                    ' Ensure the final value is within the valid range for helios points (0 to 4095)
                    scanY = Math.Min(4095, Math.Max(0, scanY))

                    redbytes = 0
                    greenbytes = 0
                    bluebytes = 0

                    ' Determine the 0-1 scale for the color transition
                    effectcolor = frameheight / 29.0F
                    ' Define color for segment 1 (Red to Green)
                    If effectcolor < 0.5 Then
                        ' Scale value from 0 (red) to 0.5 (green)
                        Dim colorScale As Single = effectcolor * 2   ' Scale to 0-1, green fades in as effect values increases, red decreases  
                        ' The color sweeps from red through green to blue across the frames. Frame
                        ' 10 gives 0.345, which is red 79 and green 176. Frame 29 gives pure blue.
                        redbytes = CByte(255 * (1 - colorScale))     ' Decreasing red
                        greenbytes = CByte(255 * colorScale)         ' Increasing green
                        bluebytes = 0                          ' Blue remains zero in this range
                    Else
                        ' Scale value from 0.5 (green) to 1 (blue)
                        Dim colorScale As Single = (effectcolor - 0.5) * 2 ' Scale to 0-1
                        redbytes = 0                                       ' Red is zero in this range
                        greenbytes = CByte(255 * (1 - colorScale))    ' Decreasing green
                        bluebytes = CByte(255 * colorScale)       ' Increasing blue
                    End If

                    scanX = 0

                    'fill the frame with points
                    For pointindex = 0 To 999
                        ' Dividing by 499 makes the ramp reach 4095 at point 499 and return to 0
                        ' at point 999. The retrace points therefore sit at X 0.
                        If pointindex < 500 Then
                            ' Ramp up for the first 500 points
                            scanSpeed = CInt(Math.Round((pointindex * 4095) / 499.0))
                        Else
                            ' Ramp down for the remaining points
                            scanSpeed = CInt(Math.Round(4095 - ((pointindex - 500) * 4095) / 499.0))
                        End If
                        ' Ensure the final value does not exceed 4095
                        scanSpeed = Math.Min(4095, Math.Max(0, scanSpeed))

                            helioststragingframe(pointindex).X = CUShort(scanSpeed)
                            helioststragingframe(pointindex).Y = CUShort(scanY)
                            helioststragingframe(pointindex).Red = redbytes
                            helioststragingframe(pointindex).Green = greenbytes
                            helioststragingframe(pointindex).Blue = bluebytes
                            helioststragingframe(pointindex).Intensity = 255

                            If pointindex = 999 Then
                                'capture the last position for the retrace points
                                scanX = CUShort(scanSpeed)
                            End If
                        Next
                    'add the blanked retrace points at the last position
                    For retraceindex = 0 To 2
                        pointindex = 1000 + retraceindex
                        helioststragingframe(pointindex).X = scanX
                        helioststragingframe(pointindex).Y = CUShort(scanY)
                        helioststragingframe(pointindex).Red = 0
                        helioststragingframe(pointindex).Green = 0
                        helioststragingframe(pointindex).Blue = 0
                        helioststragingframe(pointindex).Intensity = 0
                    Next
                    _dacframes.Add(helioststragingframe)

                Next
            ' An unsupported action still stops the previous display and then returns without
            ' starting one.
            Case Else
                logit("Service_Command_Helios helios command not supported:" & helioscue.CommandString,
                      lorvitroMessages.lorvitroMessage.eSeverity.msError)
                GoTo HeliosExit
        End Select

        ' If no frames were built, for example when every ILDA frame is empty, no display starts.
        ' The previous display has already been stopped.
        If _dacframes.Count > 0 Then
            HeliosTaskCts = New CancellationTokenSource()
            HeliosTaskCt = HeliosTaskCts.Token
            ' The display runs on a pool thread and owns the frame list from here on. HeliosTask
            ' completes when the loop count is reached, the device times out, or HeliosTaskCts is
            ' cancelled.
            HeliosTask = Task.Run(Function() Helios_Display(_dacframes, ildaconfig, HeliosTaskCt), HeliosTaskCt)
            logit("Service_Command_Helios helios_display started for " & _dacframes.Count & " frames")
        End If
HeliosExit:
    End Function


End Class
