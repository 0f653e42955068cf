Option Explicit On


Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Windows
Imports ixdevio
Imports ixdevio.clsILDA.Helios
Imports ixdevio.lorvitroComm
Imports ixdevio.lorvitroMessage
Imports ixdevio.modHelpers

Public Class frmHeliosConfig

    'message logger
    Private Sub logger_init(Optional clientname As String = "", Optional ByVal diagmode As eDiagMode = eDiagMode.Off, Optional realtimelogging As Boolean = False)

        'set the unhandled exception catcher
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler


        'set the logger
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)

        'flush any startup messages
        logger.FlushStartupEvents()


    End Sub

    Public WithEvents logger As lorvitroClient_Log

    ''' <summary>
    ''' Legacy raw response handler. Transition to comm_message_response or 
    ''' comm_command_response when raiseTypedEvents is True.
    ''' </summary>
    ''' <param name="packet"></param>
    <Obsolete("Legacy raw response handler. Transition to comm_message_response " &
        "or comm_command_response when raiseTypedEvents is True.")>
    Private Sub logger_Response_handler(packet As lorvitroIPC.Packet) Handles logger.Response

    End Sub

    Private Sub logger_Term()
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        'trace
        logit("terminating logger")

        ' Errors during logger teardown are swallowed because nothing is left to log them to.
        Try

            If logger IsNot Nothing Then
                logger.Term()
            End If

        Catch ex As Exception

            'none

        End Try

    End Sub

    ''' <summary>
    ''' log an existing message
    ''' </summary>
    ''' <param name="message"></param>
    ''' <param name="responsereq"></param>
    Public Sub logit(message As lorvitroMessage, Optional ByVal responsereq As Boolean = False)

        ' Messages sent before the logger exists or after it is cleared are dropped.
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If

    End Sub

    ''' <summary>
    ''' create and log a new message from the calling module
    ''' </summary>
    ''' <param name="message"></param>
    ''' <param name="severity"></param>
    ''' <param name="responsereq"></param>
    Public Sub logit(message As String, Optional ByVal severity As eSeverity = eSeverity.Info, Optional ByVal responsereq As Boolean = False)
        ' The message is wrapped in a lorvitroMessage with the given severity before logging.
        logit(New lorvitroMessage(message, severity), responsereq)

    End Sub

    ''' <summary>
    ''' log a stack
    ''' </summary>
    ''' <param name="stack"></param>
    ''' <param name="severity"></param>
    Public Sub logit(stack As lorvitroStack, Optional severity As eSeverity = eSeverity.Info)

        If stack IsNot Nothing Then
            For Each message As lorvitroMessage In stack.Messages(False)
                logit(message)
            Next

        End If

    End Sub

    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        ' Handles exceptions thrown on the UI thread (most common GUI crashes)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        ' Handles exceptions thrown on non-UI threads (background tasks, timers, etc.)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        ' ExceptionObject may not derive from Exception, so a placeholder keeps the logging path
        ' working.
        If ex Is Nothing Then
            ' A non-CLS exception was thrown (rare, but possible)
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If

        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    Private Sub Process_Global_Exception(ex As Exception, context As String)
        ' 1. Log the error immediately
        Dim logMessage As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)

        ' Log the core exception information
        logit(New lorvitroMessage(logMessage, eSeverity.Errors))

        ' Log the stack trace (essential for debugging)
        logit(New lorvitroMessage($"Global Exception Stack Trace: {ex.StackTrace}", eSeverity.Errors))

        ' 2. Flush the queues to disk before the potential termination
        '    This is CRITICAL to ensure the error is logged before the app dies.
        If logger IsNot Nothing Then
            logger.Save_Messages()
        End If

        ' Every exception reaching either global handler ends the process with exit code 1. The
        ' log is flushed first, so the error is on disk before the process exits.
        System.Environment.Exit(1) ' Terminate the process immediately after logging.
    End Sub

    'helios control
    Public WithEvents helios As lorvitroClient_Helios
    Public Sub helios_init(Optional clientname As String = "", Optional ByVal diagmode As eDiagMode = eDiagMode.Off)
        If ixdevio.modHelpers.SupportHelios(showcontrol.showsupport.DeviceFiles) Then
            'start the ipc system
            helios = New ixdevio.lorvitroClient_Helios(Me, clientname, diagmode, False, True)
        Else
            logit("Helios not supported by devices, Helios client not initialized", eSeverity.Warning)
        End If
    End Sub
    Private Sub helios_message_handler(message As ixdevio.lorvitroMessage) Handles helios.Message
        logit(message)
    End Sub

    ''' <summary>
    ''' Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.
    ''' </summary>
    ''' <param name="packet"></param>
    <Obsolete("Legacy raw response handler. Transition to comm_message_response " &
        "when raiseTypedEvents is True.")>
    Private Sub helios_Response_handler(packet As lorvitroIPC.Packet) Handles helios.Response

        'make compare to pass
        Dim segment As Boolean = True

        ' segment is True, so this branch runs only when XCheck returns True for "rsMessage".
        If segment = packet.XCheck("rsMessage") Then
            'handle a log entry
            Dim rsMessage = ixdevio.lorvitroXML.DeserializeFromString(Of lorvitroComm.rsMessage)(packet.AppXML)
            logit("message " & rsMessage.Message)
        Else
            'unsupported response code
            logit(packet.SourcePartner.Name & " unsupported response received:" & packet.DisplayString, eSeverity.Warning)
        End If

    End Sub

    Private Sub helios_message_response(msg As rsMessage, senderName As String) Handles helios.comm_message_response

        logit("message " & msg.Message)

    End Sub

    Private Sub helios_term()

        If helios IsNot Nothing Then
            Try
                helios.Term()
            Catch ex As Exception
                ' Teardown errors are logged, not rethrown, so the logger still terminates
                ' afterwards.
                logit(New lorvitroMessage($"Error during Helios teardown: {ex.Message}", eSeverity.Errors))
            End Try
        End If

    End Sub

    Private Sub AnyNumericTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbloop.KeyPress, tbmaxinterpointsdistance.KeyPress, tbscale.KeyPress, tbscanrate.KeyPress, tbfps.KeyPress, tbrdpepsilon.KeyPress, tbljd.KeyPress, tbljt.KeyPress, tbcornerdwellpointcount.KeyPress, tbcolorchangedwellpointcount.KeyPress
        Dim textBox As TextBox = CType(sender, TextBox)
        Dim detail As IUISettingDetail = TryCast(textBox.Tag, IUISettingDetail)

        ' Control keys such as Backspace always pass. A box whose Tag is not an IUISettingDetail
        ' gets no character filtering.
        If detail Is Nothing OrElse [Char].IsControl(e.KeyChar) Then Return

        ' Allow numbers always
        If [Char].IsDigit(e.KeyChar) Then Return

        ' Handle Decimal Point
        If detail.AllowDecimals AndAlso e.KeyChar = "."c Then
            ' A second point is rejected even when the existing one is inside the current
            ' selection, because the whole text is checked.
            If textBox.Text.Contains(".") Then
                e.Handled = True
                ShowTooltipError(textBox, "Only one decimal point is allowed.")
            End If
            Return ' Allow the single decimal point
        End If

        ' Handle Negative Sign
        ' Must be at the start and only once.
        ' SelectionStart = 0 means it's being typed before any other text.
        If detail.AllowNegative AndAlso e.KeyChar = "-"c Then
            ' Check if the cursor is at the beginning AND no negative sign already exists
            If textBox.SelectionStart <> 0 OrElse textBox.Text.Contains("-") Then
                e.Handled = True
                ShowTooltipError(textBox, "Negative sign only allowed at the beginning.")
            End If
            Return ' Allow the initial negative sign
        End If

        ' Disallow all other non-numeric characters
        e.Handled = True

        Dim allowedChars As String = "numbers"
        If detail.AllowDecimals Then allowedChars &= " (and one decimal point)"
        If detail.AllowNegative Then allowedChars &= " (and a leading negative sign)"

        ShowTooltipError(textBox, $"Invalid character for {detail.Name}. Only {allowedChars} are allowed.")
    End Sub

    ''' <summary>
    ''' Handles the Validating event for numeric TextBoxes to enforce the setting detail rules (min/max, integer).
    ''' </summary>
    ''' <param name="sender">The TextBox being validated.</param>
    ''' <param name="e">Provides data for the Validating event.</param>
    Private Sub AnyNumericTextBox_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles tbloop.Validating, tbmaxinterpointsdistance.Validating, tbscale.Validating, tbscanrate.Validating, tbfps.Validating, tbrdpepsilon.Validating, tbljd.Validating, tbljt.Validating, tbcornerdwellpointcount.Validating, tbcolorchangedwellpointcount.Validating, tblja.Validating
        Dim textBox As TextBox = CType(sender, TextBox)
        Dim detail As IUISettingDetail = TryCast(textBox.Tag, IUISettingDetail)

        ' Exit if the setting detail is missing
        If detail Is Nothing Then Return

        ' Clear any previous errors
        ErrorProvider1.SetError(textBox, "")

        ' Get the input string
        Dim input As String = textBox.Text

        ' Empty input is allowed
        If String.IsNullOrWhiteSpace(input) Then Return

        ' Attempt to parse the value
        Dim value As Decimal
        If Decimal.TryParse(input, value) Then
            ' Check Integer requirement
            If Not detail.AllowDecimals AndAlso input.Contains(".") Then
                ErrorProvider1.SetError(textBox, $"{detail.Name} does not allow decimal values.")
                ' Focus stays in this box because the form uses EnablePreventFocusChange.
                ' SelectAll lets the next keystroke replace the rejected text.
                e.Cancel = True
                textBox.SelectAll()
                Return
            End If

            ' Check Min/Max bounds
            If value < detail.MinValueDec OrElse value > detail.MaxValueDec Then
                ' Both bounds are inclusive. For example, with Min 0 and Max 100, both 0 and 100
                ' pass and 100.5 fails.
                ErrorProvider1.SetError(textBox, $"{detail.Name} must be between {detail.MinValueDec} and {detail.MaxValueDec}.")
                e.Cancel = True
                textBox.SelectAll()
                Return
            End If
        Else
            ' Parsing failed (invalid numeric format)
            ErrorProvider1.SetError(textBox, $"Invalid numeric format for {detail.Name}.")
            e.Cancel = True
            textBox.SelectAll()
            Return
        End If

        ' All checks passed; e.Cancel remains False, allowing the focus to move.
    End Sub
    ''' <summary>
    ''' Displays a temporary ToolTip error message near the control.
    ''' </summary>
    Private ToolTip1 As New ToolTip()
    Private Sub ShowTooltipError(control As Control, message As String)
        ToolTip1.ToolTipTitle = "Input Error"
        ' The tip appears at the control's top-left corner and hides after 2000 ms.
        ToolTip1.Show(message, control, 0, 0, 2000)
    End Sub

    Private showcontrol As clsShowControl
    Private _diag As Boolean = False
    Private _rotate As Boolean = True
    Private ildaconfig As New clsILDA.Helios
    Private ilda As New clsILDA

    Private Sub ButtonAnalyze_Click(sender As Object, e As EventArgs) Handles ButtonAnalyze.Click
        ' The flags start empty. "All" adds the four report flags but never Apply.
        Dim mode As clsILDA.AnalysisMode = 0

        If cbframesummary.Checked Or cball.Checked Then mode = mode Or clsILDA.AnalysisMode.FrameSummary
        If cbfilesummary.Checked Or cball.Checked Then mode = mode Or clsILDA.AnalysisMode.Summary
        If cbnotes.Checked Or cball.Checked Then mode = mode Or clsILDA.AnalysisMode.Notes
        If cbrecommends.Checked Or cball.Checked Then mode = mode Or clsILDA.AnalysisMode.Rec
        If cbapply.Checked Then mode = mode Or clsILDA.AnalysisMode.Apply

        tbrecommend.Text = "analyzing ilda...."
        ' Refresh paints the status text before Analyze blocks the UI thread.
        tbrecommend.Refresh()

        ' ilda is rebuilt from the config's ILDA on each run, so results match the currently
        ' selected file.
        ilda = New clsILDA(ildaconfig.ILDA)
        ilda.Analyze(mode, ildaconfig)

        tbrecommend.Lines = ilda.Analyzer_Report.ToArray
        tbrecommend.SelectionLength = 0

        'update the ui
        Update_Form(False)

    End Sub

    Private Sub Buttond_Click(sender As Object, e As EventArgs) Handles Buttond.Click

        ' The button's back colour is the only record of diagnostic mode. _diag decides whether
        ' Save also writes the reports.
        If Buttond.BackColor = SystemColors.Control Then
            Buttond.BackColor = Color.LightGreen
            _diag = True
        Else
            Buttond.BackColor = SystemColors.Control
            _diag = False
        End If

    End Sub

    Private Sub Buttonexist_Click(sender As Object, e As EventArgs) Handles Buttonexist.Click

        Dim FILE As String = showcontrol.showsupport.HeliosFile(False, Nothing).File
        logit("selected config file: " & FILE)

        'Load the config
        ildaconfig = clsShowSupport.Current.GetHelios(FILE, Nothing)
        ' ildaconfig has already been replaced by the failed load, but the form fields and the
        ' config label keep their previous contents.
        If Not ildaconfig.IsLoaded Then
            logit("error loading " & FILE)
            logit(ildaconfig.Stack, eSeverity.Errors)
            Exit Sub
        Else
            logit(ildaconfig.Status)
        End If

        ' ilda is recreated from the loaded config's ILDA so later analysis and save work on that
        ' file.
        ilda = New clsILDA(ildaconfig.ILDA)

        lblconfigfile.Text = ildaconfig.XMLFile
        Update_Form()

    End Sub

    Private Sub Buttonnew_Click(sender As Object, e As EventArgs) Handles Buttonnew.Click

        'get an ilda file selection and name the new config file
        Dim ILDAItem = showcontrol.showsupport.IldaFile(False, Nothing)

        ' Retrieve the loaded entity from the supported file collection using the display name.
        Dim HeliosItem = showcontrol.showsupport.HeliosFiles(ILDAItem.Display)
        logit(HeliosItem.Status)
        ildaconfig = If(TryCast(HeliosItem.LoadedObject, clsILDA.Helios), New clsILDA.Helios With {.ILDA = ILDAItem.FullPath})

        lblconfigfile.Text = HeliosItem.File

        'create and analyze an ilda based on the selection
        ilda = DirectCast(ILDAItem.LoadedObject, clsILDA)
        Ucilda1.LoadILDA(ILDAItem.FullPath)

        'enable ui
        Update_Form()

    End Sub

    Private Sub Form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        logit("closing")

        'clean up connections
        helios_term()
        ' The logger is shut down last so that errors from the Helios teardown are still logged.
        logger_Term()
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load

        'establish s connection
        Dim CLIENTNAME = "Helios config"
        ' The logger starts first, so the global exception handlers are in place and later init
        ' messages, such as the Helios warning, are captured.
        logger_init(CLIENTNAME)
        showcontrol = New clsShowControl
        ' helios stays Nothing when the devices do not support Helios. helios_term checks for
        ' that.
        helios_init(CLIENTNAME)

        'initialize the propery tag for each info text box
        tbscale.Tag = clsILDA.IldaDefaultSettings.Scale
        tbloop.Tag = clsILDA.IldaDefaultSettings.LoopCount
        tbmaxinterpointsdistance.Tag = clsILDA.IldaDefaultSettings.MaxInterPointDistance
        tbscanrate.Tag = clsILDA.IldaDefaultSettings.TargetScannerPpsRate
        tbcolorchangedwellpointcount.Tag = clsILDA.IldaDefaultSettings.ColorChangeDwellPointCount
        tbcornerdwellpointcount.Tag = clsILDA.IldaDefaultSettings.CornerDwellPointCount
        tbrdpepsilon.Tag = clsILDA.IldaDefaultSettings.RdpEpsilon
        tbfps.Tag = clsILDA.IldaDefaultSettings.FPS
        tbljt.Tag = clsILDA.IldaDefaultSettings.LongJumpThreshold
        tbljd.Tag = clsILDA.IldaDefaultSettings.LongJumpDepartureDwellPoints
        tblja.Tag = clsILDA.IldaDefaultSettings.LongJumpArrivalDwellPoints
        tbminangle.Tag = clsILDA.IldaDefaultSettings.MinAngleForCornerDwellDegrees
        tbintensity.Tag = clsILDA.IldaDefaultSettings.MasterIntensity

        'set autovalidate on to validate and display errors per TextBox input
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange

        ' ildaconfig is still the new, empty clsILDA.Helios here, so the form is filled only if
        ' that object reports Analyzed.
        If ildaconfig.Analyzed Then
            Update_Form()
        End If

    End Sub

    ''' <summary>
    ''' Height is lines times font height plus the current border and padding. For example, 10 lines
    ''' of 15 px with 4 px of border gives 154.
    ''' </summary>
    Public Sub SetTextBoxHeightInLines(tb As TextBox, numberOfLines As Integer)

        ' A null box or fewer than one line leaves the height unchanged.
        If tb Is Nothing OrElse numberOfLines < 1 Then
            Return
        End If

        ' Ensure the control is configured to accept wrapped text and show all lines
        ' Multiline must be True for a TextBox to have multiple lines, but this determines the *visible* height
        If Not tb.Multiline Then
            ' Without Multiline a TextBox's height follows its font, so the new height would not
            ' stick.
            tb.Multiline = True
        End If
        ' ScrollBars.None or ScrollBars.Vertical is usually set in the designer for this behavior

        ' Calculate line height using the control's font
        Dim lineHeight As Integer
        ' Create a Graphics object from the text box to get accurate font metrics
        Using g As Graphics = tb.CreateGraphics()
            ' GetHeight(g) returns the height (in pixels) of a typical line of text
            ' Math.Ceiling ensures we always round up to prevent cramping the last line
            lineHeight = CInt(Math.Ceiling(tb.Font.GetHeight(g)))
        End Using

        ' Calculate the required height for the text content
        Dim requiredTextHeight As Integer = numberOfLines * lineHeight

        ' The total TextBox height includes the client area height (text space) and the border/padding
        Dim borderAndPadding As Integer = tb.Height - tb.ClientSize.Height

        ' Set the final height of the TextBox control
        tb.Height = CInt(requiredTextHeight + borderAndPadding)

    End Sub

    Private Sub UpdateAndLogDouble(ByRef propertyToUpdate As Double, ByVal newValueText As String, ByVal propertyName As String)
        Dim newValue As Double

        ' Invariant culture with NumberStyles.Any reads "1,000.5" as 1000.5. Text that does not
        ' parse leaves the property unchanged and logs nothing.
        If Double.TryParse(newValueText, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, newValue) Then
            ' Use a small epsilon for floating-point comparison to prevent log spam from rounding issues
            If Math.Abs(propertyToUpdate - newValue) > 0.00001 Then
                ' Differences of 0.00001 or less are ignored. For example, 30 and 30.000001 count
                ' as unchanged.
                Dim logMessage As String = $"{propertyName} changed from {propertyToUpdate} to {newValue}"
                propertyToUpdate = newValue
                logit(logMessage, eSeverity.Warning)
            End If
        End If
    End Sub

    Private Sub UpdateAndLogInt(ByRef propertyToUpdate As Integer, ByVal newValueText As String, ByVal propertyName As String)
        Dim newValue As Integer

        ' Integer.TryParse rejects "1.5", so such text leaves the property unchanged.
        If Integer.TryParse(newValueText, newValue) Then
            ' Integers are compared by direct equality
            If propertyToUpdate <> newValue Then
                Dim logMessage As String = $"{propertyName} changed from {propertyToUpdate} to {newValue}"
                propertyToUpdate = newValue
                logit(logMessage, eSeverity.Warning)
            End If
        End If
    End Sub

    Private _update_settings As Boolean = True

    Private Sub Update_Form(Optional ByVal recommend As Boolean = True)

        ' While this flag is False, Update_Settings ignores the boxes, so half-written text is
        ' never copied back into ildaconfig.
        _update_settings = False

        With ildaconfig

            LabelILDA.Text = "ILDA: " & .ILDA
            tbscale.Text = .Scale.ToString
            tbloop.Text = .Loop.ToString
            tbscanrate.Text = .TargetScannerPpsRate.ToString
            tbcolorchangedwellpointcount.Text = .ColorChangeDwellPointCount.ToString
            tbcornerdwellpointcount.Text = .CornerDwellPointCount.ToString

            ' Decimal boxes show invariant text, as UpdateAndLogDouble reads it.
            tbmaxinterpointsdistance.Text = .MaxInterPointDistance.ToString(Globalization.CultureInfo.InvariantCulture)
            tbrdpepsilon.Text = .RdpEpsilon.ToString(Globalization.CultureInfo.InvariantCulture)
            tbfps.Text = .FPS.ToString(Globalization.CultureInfo.InvariantCulture)

            tbljt.Text = .LongJumpThreshold.ToString(Globalization.CultureInfo.InvariantCulture)
            tbljd.Text = .LongJumpDepartureDwellPoints.ToString
            tblja.Text = .LongJumpArrivalDwellPoints.ToString

            tbminangle.Text = .MinAngleForCornerDwellDegrees.ToString(Globalization.CultureInfo.InvariantCulture)
            tbintensity.Text = .MasterIntensity.ToString

        End With
        _update_settings = True


        'set recommend text
        If recommend Then
            If ildaconfig.Analyzed Then
                tbrecommend.Text = "existing config found and analyze contents listed"

            Else
                tbrecommend.Text = "anaylze required"

            End If
        End If

    End Sub

    Private Sub Update_Settings()

        If _update_settings Then
            With ildaconfig
                UpdateAndLogInt(.Scale, tbscale.Text, "Scale")
                UpdateAndLogInt(.Loop, tbloop.Text, "Loop")

                UpdateAndLogInt(.ColorChangeDwellPointCount, tbcolorchangedwellpointcount.Text, "Color Change Dwells")
                UpdateAndLogInt(.CornerDwellPointCount, tbcornerdwellpointcount.Text, "Corner Dwells")
                UpdateAndLogInt(.LongJumpDepartureDwellPoints, tbljd.Text, "Long Jump Departure Dwells")
                UpdateAndLogInt(.LongJumpArrivalDwellPoints, tblja.Text, "Long Jump Arrival Dwells")
                UpdateAndLogInt(.TargetScannerPpsRate, tbscanrate.Text, "Target Scan Rate")
                UpdateAndLogInt(.MasterIntensity, tbintensity.Text, "Master Intensity")
                UpdateAndLogDouble(.FPS, tbfps.Text, "FPS")
                UpdateAndLogDouble(.LongJumpThreshold, tbljt.Text, "Long Jump Threshold")
                UpdateAndLogDouble(.MaxInterPointDistance, tbmaxinterpointsdistance.Text, "Max Inter-Point Distance")
                UpdateAndLogDouble(.RdpEpsilon, tbrdpepsilon.Text, "RDP Epsilon")
                UpdateAndLogDouble(.MinAngleForCornerDwellDegrees, tbminangle.Text, "Min Angle for Dwell")

            End With
        End If
    End Sub

    Private Sub cbapply_CheckedChanged(sender As Object, e As EventArgs) Handles cbapply.CheckedChanged
        ' Apply turns Recommends on. Clearing Apply leaves Recommends checked.
        If cbapply.Checked Then
            cbrecommends.Checked = True
        End If
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click

        Dim newfile As String = ""
        Dim loadreport As String = ""
        Dim analysisreport As String = ""
        Dim optimizereport As String = ""

        ' The config is committed before the message is built, so a commit exception stops the
        ' save without showing a message.
        clsShowSupport.Current.HeliosFiles.Commit(ildaconfig)
        newfile = ildaconfig.XMLFile

        'update the form with save text
        Dim msg As String = "Configuration file for " & filepart(ildaconfig.ILDA, True) & " saved to" & vbNewLine & vbTab & newfile

        'save reports (if diag)
        If _diag Then

            ' The steps run in a fixed order: load report, then analysis in Optimize mode, then
            ' optimizer. Each report is saved right after its step.
            ilda.SaveLoadReport(loadreport)

            ilda.Analyze(clsILDA.AnalysisMode.Optimize, ildaconfig)
            ilda.SaveAnalysisReport(analysisreport)

            ilda.Optimize(ildaconfig)
            ilda.SaveOptimizerReport(optimizereport)

            msg += vbNewLine & "Diagnostic Files" &
                vbNewLine & "Load Report:" & vbNewLine & vbTab & loadreport &
                vbNewLine & "Analyzer Report:" & vbNewLine & vbTab & analysisreport &
                vbNewLine & "Optimizer Report:" & vbNewLine & vbTab & optimizereport
        End If

        MessageBox.Show(msg, "Helios ILDA", MessageBoxButtons.OK, MessageBoxIcon.Information)

        lblconfigfile.Text = ildaconfig.XMLFile

    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs)
        Dim test As New clsHeliosCue
        test.Action = ixdevio.clsDeviceCue.eCueAction.initialize
        test.ConfigFile = lblconfigfile.Text

        Dim request As New clsScenes.clsScenesEntry
        request.DeviceCues.Devicecue_Update(test)
        helios?.Request_Scene(request, False)

    End Sub

    Private Sub ButtonExit_Click(sender As Object, e As EventArgs) Handles ButtonExit.Click
        ' Close raises Closing, which tears down the Helios client and the logger.
        Me.Close()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click

        Try
            ' Load and display errors are caught and shown here. Letting them reach the global
            ' handlers would end the whole process.
            Using helpDialog As ixdevio.lorvitroHelp = ixdevio.lorvitroHelp.FromFile("Music Show - Help", "Troubleshooting Your Laser Display.rtf", GetType(ixdevio.clsILDA.Helios))
                helpDialog.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Could not load the help file: " & ex.Message, "Help Error")
        End Try

    End Sub
End Class
