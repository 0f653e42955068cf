' Edits a Helios laser configuration bound to one ILDA file and returns it to the caller as a
' HeliosCue. Form_Load starts the logger and, when the repository supports Helios, a Helios
' client, then loads the config named by the incoming cue; otherwise the user picks one with New
' single, New multi or Existing. The fields heliosfile, heliosentry and ilda hold the current
' config, its repository entry and the parsed ILDA file, and every load path replaces them
' together. Update_Form copies the config into the text boxes, and Update_Settings copies edited
' boxes back just before Save commits the entry. Exit builds ResultCue from the entry name, and
' closing tears down the Helios client before the logger.
Imports System.ComponentModel
Imports System.Globalization
Imports ixdevio
Imports ixdevio.clsILDA
Imports ixdevio.lorvitroComm
Imports lorvitroMessage = ixdevio.lorvitroMessages.lorvitroMessage
Imports ixdevio.lorvitroMessages.lorvitroMessage

Public Class frmHeliosConfig
    Implements IDeviceCueEditor

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
    ''' <summary>
    ''' the final result of this form - a cue configured to process the ILDA file, updated after a save
    ''' </summary>
    Public Property ResultCue As ShowCue Implements IDeviceCueEditor.ResultCue
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever client is assigned; it stays
    ''' Nothing when helios_init finds no Helios support.
    ''' </summary>
    Public WithEvents helios As lorvitroClient_Helios
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?

    ''' <summary>
    ''' Repository entry of the current config; its EntityName becomes the ConfigFile of the cue
    ''' built on Exit. It is Nothing until a config is loaded or created.
    ''' </summary>
    Private heliosentry As ShowRepository.ShowEntry
    ''' <summary>
    ''' Starts as a default Helios so Form_Load and Update_Form have an object to read before any
    ''' file is chosen; LoadHeliosConfig and newentity replace it.
    ''' </summary>
    Private heliosfile As clsILDA.Helios = New clsILDA.Helios
    Private sourcecue As ShowCue
    ''' <summary>
    ''' Parsed ILDA file of the current target, rebuilt from the full path each time a file is
    ''' loaded or analyzed; Save's diagnostic reports run on it.
    ''' </summary>
    Private ilda As New clsILDA

    Private repository As ShowRepository


    ''' <summary>
    ''' Toggled by Buttond; when True, Save also produces load, analysis and optimizer reports.
    ''' </summary>
    Private _diag As Boolean = False
    Private _rotate As Boolean = True

    ''' <summary>
    ''' False only while Update_Form writes the boxes, so Update_Settings does nothing during that
    ''' window and cannot read a half-filled form.
    ''' </summary>
    Private _update_settings As Boolean = True
    'login - start
    Sub helios_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = eDiagMode.dmNormal)

        ' Without Helios support the client is never built, and the later ?. and IsNot Nothing
        ' checks turn Helios calls into no-ops.
        If ShowRepository.Current.SupportHelios() Then
            helios = New lorvitroClient_Helios(Me, clientname, diagmode, False)
        Else
            logit("Helios not supported by devices, Helios client not initialized", eSeverity.msWarn)
        End If
    End Sub
    ''' <summary>
    ''' Both Helios events are only forwarded to the log at info severity.
    ''' </summary>
    Private Sub helios_messages_handler(stack As lorvitroMessages) Handles helios.Messages
        Me.logit(stack, eSeverity.msInfo)
    End Sub
    Private Sub helios_message_response(rsmessage As lorvitroComm.rsMessage, senderName As String) Handles helios.comm_message_response
        logit("message " & rsmessage.Message, eSeverity.msInfo)
    End Sub


    ''' <summary>
    ''' Teardown errors are logged rather than rethrown, so Form_Closing still goes on to
    ''' logger_Term.
    ''' </summary>
    Private Sub helios_term()
        If helios IsNot Nothing Then
            Try
                helios.Term()
            Catch ex As Exception
                logit($"Error during Helios teardown: {ex.Message}", eSeverity.msError)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Registered in logger_init and removed in logger_Term; both handlers end in
    ''' Process_Global_Exception.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(sender As Object, e As System.Threading.ThreadExceptionEventArgs)

        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, ("UI Thread Exception"))
    End Sub
    Private Sub Global_UnhandledException_Handler(sender As Object, e As System.UnhandledExceptionEventArgs)

        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        ' ExceptionObject need not be an Exception, so a placeholder exception is built to keep
        ' the shared handler's input non-null.
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")

        End If

        Process_Global_Exception(ex, ("Background Thread/Task Exception"))
    End Sub

    ''' <summary>
    ''' Logs the message and stack trace, saves the logger's messages, then ends the process with
    ''' exit code 1. Without a logger it exits immediately.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim exitMessage As String = $"Unhandled Exception ({context}): {ex.Message}"
        If logger IsNot Nothing Then
            logger.Logit(exitMessage, eSeverity.msError, NameOf(Process_Global_Exception))
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", eSeverity.msError, NameOf(Process_Global_Exception))
            logger.Save_Messages()
        End If
        Environment.Exit(1)
    End Sub
    Public WithEvents logger As lorvitroClient_Log

    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = eDiagMode.dmNormal, Optional realtimelogging As Boolean = False)

        ' The global handlers are added before the logger exists, so a failure while it is created
        ' still exits the process, just without logging.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub
    Private Sub logger_Term()
        ' Handlers come off first so exceptions during shutdown no longer reach this closing form;
        ' the closing message is written while the logger still exists, and errors from Term are
        ' swallowed.
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        Me.logit("terminating logger", eSeverity.msInfo)
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each logit overload does nothing when logger is Nothing, so logging before logger_init or
    ''' after a failed start is silently dropped.
    ''' </summary>
    Public Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)

        If logger IsNot Nothing Then logger.Logit(message, responsereq)
    End Sub
    Public Sub logit(message As String, Optional severity As eSeverity = eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, severity, responsereq)

    End Sub
    Public Sub logit(stack As lorvitroMessages, Optional severity As eSeverity = eSeverity.msInfo)
        If stack IsNot Nothing Then
            If logger IsNot Nothing Then logger.Logit(stack, severity, "logit")

        End If
    End Sub


    ''' <summary>
    ''' Only stores the incoming cue; Form_Load reads it to decide whether an existing config is
    ''' opened.
    ''' </summary>
    Public Sub New(helioscue As ShowCue)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sourcecue = helioscue

    End Sub


    ''' <summary>
    ''' Nothing back from the prompt means no entry was chosen or loaded, and the current config is
    ''' kept.
    ''' </summary>
    Private Sub btnnewmulti_Click(sender As Object, e As EventArgs) Handles btnnewmulti.Click

        Dim entry As ShowRepository.ShowEntry = ShowRepository.Current.PromptILDAMultiEntry(Nothing)
        If entry Is Nothing Then logit("error loading ilda", eSeverity.msInfo) : Exit Sub
        newentity(entry, ILDATarget.eILDAType.Multi)

    End Sub

    Private Sub btnnewsingle_Click(sender As Object, e As EventArgs) Handles btnnewsingle.Click
        Dim entry As ShowRepository.ShowEntry = ShowRepository.Current.PromptILDASingleEntry(Nothing)
        If entry Is Nothing Then logit("error loading ilda", eSeverity.msInfo) : Exit Sub
        newentity(entry, ILDATarget.eILDAType.[Single])

    End Sub
    ''' <summary>
    ''' Sends a play cue whose ConfigFile is the label text, which is the config XML after a load,
    ''' the ILDA name after New, and the saved full path after Save.
    ''' </summary>
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Dim cue As New HeliosCue With {
            .Action = ShowCue.eCueAction.play,
            .ConfigFile = lblconfigfile.Text
        }
        Dim scene As New Scenes.ScenesEntry
        scene.ShowCues.Devicecue_Update(cue)
        ' helios is Nothing when helios_init found no Helios support, and then nothing is sent.
        helios?.Request_Scene(scene, False)

    End Sub
    ''' <summary>
    ''' Builds the analysis flags from the checkboxes. cball adds the four summary flags but not
    ''' amApply. Example: checking Notes and Apply gives amNotes Or amRecommends Or amApply, because
    ''' checking Apply also checks Recommends.
    ''' </summary>
    Private Sub ButtonAnalyze_Click(sender As Object, e As EventArgs) Handles ButtonAnalyze.Click
        Dim mode As AnalysisMode = AnalysisMode.amNone
        If cbframesummary.Checked Or cball.Checked Then mode = mode Or AnalysisMode.amFrameSummary
        If cbfilesummary.Checked Or cball.Checked Then mode = mode Or AnalysisMode.amFileSummary
        If cbnotes.Checked Or cball.Checked Then mode = mode Or AnalysisMode.amNotes
        If cbrecommends.Checked Or cball.Checked Then mode = mode Or AnalysisMode.amRecommends
        If cbapply.Checked Then mode = mode Or AnalysisMode.amApply

        ' Before an ILDA file is chosen, or when its entry is gone, there is nothing to analyze.
        Dim target As ILDATarget = heliosfile.ILDATarget
        ' The If operator picks which repository list to search according to the target type, so a
        ' multi target is never looked up among single entries.
        If target Is Nothing OrElse Not If(target.ILDAType = ILDATarget.eILDAType.Multi, ShowRepository.Current.ExistsILDAMultiEntry(target.ILDAFile), ShowRepository.Current.ExistsILDASingleEntry(target.ILDAFile)) Then
            tbrecommend.Text = "no ILDA file to analyze: choose one with New"
            Exit Sub
        End If

        tbrecommend.Text = "analyzing ilda...."
        ' Refresh paints the message before the analysis runs on the UI thread.
        tbrecommend.Refresh()

        If heliosfile.ILDATarget.ILDAType = ILDATarget.eILDAType.Multi Then
            ilda = New clsILDA(ShowRepository.Current.GetILDAMultiEntry(heliosfile.ILDATarget.ILDAFile).FullPath)
        Else
            ilda = New clsILDA(ShowRepository.Current.GetILDASingleEntry(heliosfile.ILDATarget.ILDAFile).FullPath)
        End If
        ilda.Analyze(mode, heliosfile)

        tbrecommend.Lines = ilda.Analyzer_Report.ToArray
        tbrecommend.SelectionLength = 0
        ' Passing False refreshes the boxes and edit state from heliosfile but skips the status
        ' text, so the analysis report stays in tbrecommend.
        Update_Form(False)


    End Sub
    Private Sub Buttond_Click(sender As Object, e As EventArgs) Handles Buttond.Click
        ' The button's back colour holds the toggle state: green means diagnostics on.
        If Buttond.BackColor = SystemColors.Control Then
            Buttond.BackColor = Color.LightGreen
            _diag = True
        Else
            Buttond.BackColor = SystemColors.Control

            _diag = False
        End If
    End Sub

    Private Sub Buttonexist_Click(sender As Object, e As EventArgs) Handles Buttonexist.Click

        Dim entry As ShowRepository.ShowEntry = ShowRepository.Current.PromptHeliosEntry(Me)
        ' False covers both a cancelled prompt (Nothing) and an entry that is not a Helios config;
        ' either way the form keeps its current state.
        If Not LoadHeliosConfig(entry) Then
            logit("error loading config", eSeverity.msInfo) : Exit Sub
        End If

    End Sub

    Private Sub ButtonExit_Click(sender As Object, e As EventArgs) Handles ButtonExit.Click
        Dim incoming = TryCast(sourcecue, HeliosCue)
        ' The entry name, not its full path, goes into ConfigFile; Form_Load later resolves it
        ' with GetHeliosEntry.
        Dim configFilePath = If(heliosentry IsNot Nothing, heliosentry.EntityName, String.Empty)

        ' Device name and slot come from the incoming cue when it is a HeliosCue. An action of
        ' none becomes play; for example, device X, slot 3 and action none give device X, slot 3
        ' and action play.
        If Not String.IsNullOrEmpty(configFilePath) Then
            ResultCue = New HeliosCue With {
                .DeviceName = If(incoming IsNot Nothing, incoming.DeviceName, String.Empty),
                .Slot = If(incoming IsNot Nothing, incoming.Slot, 0),
                .Action = If(incoming IsNot Nothing AndAlso incoming.Action <> ShowCue.eCueAction.none, incoming.Action, ShowCue.eCueAction.play),
                .ConfigFile = configFilePath
            }
        Else
            ' With no config the dialog still returns OK, so the caller has to check ResultCue for
            ' Nothing.
            ResultCue = Nothing
        End If

        DialogResult = DialogResult.OK
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        Try
            ' Create an instance of the lorvitroHelp control from your utility library.
            Using helpControl = lorvitroHelp.FromFile("Music Show - Help", "Troubleshooting Your Laser Display.rtf", GetType(clsILDA.Helios))
                helpControl.ShowDialog()
            End Using
        Catch ex As Exception
            ' A help failure is only reported, and the form stays open.
            MessageBox.Show("Could not load the help file: " & ex.Message, "Help Error")
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        ' Box edits are copied into heliosfile first so the commit writes what the user sees.
        Update_Settings()

        ' --- Generate all diagnostic information strings ---
        Dim loadreport As String = ""
        Dim analyzereport As String = ""
        Dim optimizereport As String = ""



        ' A failed commit stops here, before the message and the label update.
        If Not ShowRepository.Current.Commit(heliosentry) Then
            MessageBox.Show("Failed to save configuration.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim savedpath As String = heliosentry.FullPath
        Dim msgtxt As String = $"Configuration file for {filepart(heliosfile.ILDATarget.ILDAFile, True)} saved to{vbCrLf}{vbTab}{savedpath}"

        If _diag Then
            ' Run each diagnostic function to fill the string variables
            ilda.SaveLoadReport(loadreport)
            ilda.Analyze(AnalysisMode.amAll, heliosfile)
            ilda.SaveAnalysisReport(analyzereport)
            ilda.Optimize(heliosfile)
            ilda.SaveOptimizerReport(optimizereport)

            msgtxt &= $"{vbCrLf}Diagnostic Files{vbCrLf}Load Report:{vbCrLf}{vbTab}{loadreport}{vbCrLf}Analyzer Report:{vbCrLf}{vbTab}{analyzereport}{vbCrLf}Optimizer Report:{vbCrLf}{vbTab}{optimizereport}"

        End If

        MessageBox.Show(msgtxt, "Helios ILDA", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The label now holds the saved full path, which btnTest sends as ConfigFile.
        lblconfigfile.Text = heliosentry.FullPath

    End Sub
    Private Sub cbapply_CheckedChanged(sender As Object, e As EventArgs) Handles cbapply.CheckedChanged
        ' Apply depends on recommendations, so checking it checks Recommends; unchecking Apply
        ' leaves Recommends as it is.
        If cbapply.Checked Then
            cbrecommends.Checked = True
        End If
    End Sub

    Private Sub Form_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        logit("closing", eSeverity.msInfo)
        ' The Helios client goes down first so its teardown errors can still reach the logger.
        helios_term()
        logger_Term()
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        Dim loggername As String = "Helios config"
        ' The logger starts before helios_init so the not-supported warning can be logged.
        logger_init(loggername)
        repository = New ShowRepository()

        helios_init(loggername)

        ' --- Centralized File Loading Logic ---
        Dim configWasLoaded As Boolean = False
        Dim heliosConfigCue = TryCast(sourcecue, HeliosCue)

        ' Only a HeliosCue with a non-blank ConfigFile opens an existing config; any other cue
        ' starts a new one.
        If heliosConfigCue IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(heliosConfigCue.ConfigFile) Then
            ' Path #1: A pre-existing configuration was passed in from the DMX viewer.
            Dim heliosentry = ShowRepository.Current.GetHeliosEntry(heliosConfigCue.ConfigFile)
            ' The local heliosentry shadows the field; the field is set inside LoadHeliosConfig
            ' only when the load succeeds.
            configWasLoaded = LoadHeliosConfig(heliosentry)
        End If

        ' Reached for a new config or a failed load; the default heliosfile is then shown or, if
        ' not analyzed, only the click-to-edit state is set.
        If Not configWasLoaded Then
            ' This final step is ONLY run if the form is creating a new config from scratch.
            If heliosfile.Analyzed Then
                Update_Form()
            Else
                ConfigureClickToEdit(Me, False, Nothing, "Click to edit")
            End If
        End If

        ApplyTheme(Me)

    End Sub

    ''' <summary>
    ''' Returns False for a Nothing entry or when the loaded object is not a Helios. Either way the
    ''' form keeps its current config.
    ''' </summary>
    Private Function LoadHeliosConfig(entry As ShowRepository.ShowEntry) As Boolean
        If entry Is Nothing Then
            Return False
        End If

        ' The fields are assigned only after the type check, so a failed load leaves the previous
        ' config and entry in place.
        Dim loaded As clsILDA.Helios = TryCast(entry.LoadedObject, clsILDA.Helios)
        If loaded Is Nothing Then
            Return False
        End If
        heliosentry = entry
        heliosfile = loaded

        logit(heliosfile.Status, eSeverity.msInfo)

        Dim ildaShowEntry As ShowRepository.ShowEntry

        ' --- ILDA Type Correction: Determine the correct entry to get the full path ---
        If heliosfile.ILDATarget.ILDAType = ILDATarget.eILDAType.Multi Then
            ildaShowEntry = ShowRepository.Current.GetILDAMultiEntry(heliosfile.ILDATarget.ILDAFile)
        Else
            ' For single files or if type is unknown, default to the single file entry.
            ildaShowEntry = ShowRepository.Current.GetILDASingleEntry((heliosfile.ILDATarget.ILDAFile))
        End If

        ' If the ILDA entry is missing, ilda and the preview keep the previous file while the
        ' config values are still shown.
        If ildaShowEntry IsNot Nothing Then
            ilda = New clsILDA(ildaShowEntry.FullPath)
            Ucilda1.LoadILDA(ildaShowEntry.FullPath)
        End If

        lblconfigfile.Text = heliosfile.XMLFile
        Update_Form()
        Return True

    End Function

    Private Sub newentity(ildaentry As ShowRepository.ShowEntry, ildatype As ILDATarget.eILDAType)

        ' The ILDA entity name doubles as the Helios config key, so choosing the same ILDA file
        ' again reopens its existing config.
        Dim key = ildaentry.EntityName


        If ShowRepository.Current.ExistsHeliosEntry(key) Then
            heliosentry = ShowRepository.Current.GetHeliosEntry(key)
            heliosfile = TryCast(heliosentry.LoadedObject, clsILDA.Helios)
        Else
            ' A new config targets the chosen file with the given type; its entry is only built
            ' here and reaches the repository when Save commits it.
            heliosfile = New clsILDA.Helios With {.EntityName = ildaentry.EntityName,
                .ILDATarget = New ILDATarget() With {.ILDAFile = ildaentry.EntityName, .ILDAType = ildatype}}
            heliosentry = New ShowRepository.ShowEntry(ShowRepository.eEntryType.Helios, heliosfile)
            logit(heliosfile.Status, eSeverity.msInfo)

        End If

        ' The label shows the ILDA name, not a config path, until Save replaces it with the saved
        ' path.
        lblconfigfile.Text = heliosfile.ILDATarget.ILDAFile


        ilda = New clsILDA(ildaentry.FullPath)

        Ucilda1.LoadILDA(ildaentry.FullPath)


        Update_Form()

    End Sub

    Private Sub tbcolorchangedwellpointcount_Click(sender As Object, e As EventArgs) Handles tbcolorchangedwellpointcount.Click
        ' Each box click opens the generic number editor typed to the field, with the matching
        ' IldaDefaultSettings value as the default; the edited text is read back only by
        ' Update_Settings on Save.
        EditNumberTextBox(Of Integer)(tbcolorchangedwellpointcount, IldaDefaultSettings.ColorChangeDwellPointCount, Nothing)

    End Sub

    Private Sub tbcornerdwellpointcount_Click(sender As Object, e As EventArgs) Handles tbcornerdwellpointcount.Click
        EditNumberTextBox(Of Integer)(tbcornerdwellpointcount, IldaDefaultSettings.CornerDwellPointCount, Nothing)

    End Sub

    Private Sub tbfps_Click(sender As Object, e As EventArgs) Handles tbfps.Click
        EditNumberTextBox(Of Double)(tbfps, IldaDefaultSettings.FPS, Nothing)

    End Sub

    Private Sub tbintensity_Click(sender As Object, e As EventArgs) Handles tbintensity.Click
        ' Intensity is edited as a Byte but read back through UpdateAndLogInt in Update_Settings.
        EditNumberTextBox(Of Byte)(tbintensity, IldaDefaultSettings.MasterIntensity, Nothing)

    End Sub

    Private Sub tblja_Click(sender As Object, e As EventArgs) Handles tblja.Click
        EditNumberTextBox(Of Integer)(tblja, IldaDefaultSettings.LongJumpArrivalDwellPoints, Nothing)

    End Sub

    Private Sub tbljd_Click(sender As Object, e As EventArgs) Handles tbljd.Click
        EditNumberTextBox(Of Integer)(tbljd, IldaDefaultSettings.LongJumpDepartureDwellPoints, Nothing)

    End Sub

    Private Sub tbljt_Click(sender As Object, e As EventArgs) Handles tbljt.Click
        EditNumberTextBox(Of Double)(tbljt, IldaDefaultSettings.LongJumpThreshold, Nothing)

    End Sub

    Private Sub tbloop_Click(sender As Object, e As EventArgs) Handles tbloop.Click
        EditNumberTextBox(Of Integer)(tbloop, IldaDefaultSettings.LoopCount, Nothing)

    End Sub

    Private Sub tbmaxinterpointsdistance_Click(sender As Object, e As EventArgs) Handles tbmaxinterpointsdistance.Click
        EditNumberTextBox(Of Double)(tbmaxinterpointsdistance, IldaDefaultSettings.MaxInterPointDistance, Nothing)

    End Sub

    Private Sub tbminangle_Click(sender As Object, e As EventArgs) Handles tbminangle.Click
        EditNumberTextBox(Of Double)(tbminangle, IldaDefaultSettings.MinAngleForCornerDwellDegrees, Nothing)

    End Sub

    Private Sub tbrdpepsilon_Click(sender As Object, e As EventArgs) Handles tbrdpepsilon.Click
        EditNumberTextBox(Of Double)(tbrdpepsilon, IldaDefaultSettings.RdpEpsilon, Nothing)

    End Sub

    Private Sub tbscale_Click(sender As Object, e As EventArgs) Handles tbscale.Click
        EditNumberTextBox(Of Integer)(tbscale, IldaDefaultSettings.Scale, Nothing)
    End Sub

    Private Sub tbscanrate_Click(sender As Object, e As EventArgs) Handles tbscanrate.Click
        EditNumberTextBox(Of Integer)(tbscanrate, IldaDefaultSettings.TargetScannerPpsRate, Nothing)
    End Sub
    ''' <summary>
    ''' Passing a property ByRef makes VB copy the result back after the call, which is how
    ''' Update_Settings writes heliosfile. Text that does not parse leaves the value unchanged and
    ''' logs nothing. Differences up to 0.00001 count as no change, so 0.5 against 0.500001 is
    ''' neither stored nor logged.
    ''' </summary>
    Private Sub UpdateAndLogDouble(ByRef propertyToUpdate As Double, newValueText As String, propertyName As String)
        Dim newDoubleValue As Double
        ' Parsed with the invariant culture to match the invariant text Update_Form writes into
        ' the decimal boxes.
        If Double.TryParse(newValueText, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, newDoubleValue) Then
            If Math.Abs(propertyToUpdate - newDoubleValue) > 0.00001 Then
                Dim oldValue As Double = propertyToUpdate
                propertyToUpdate = newDoubleValue ' Update the code model
                logit($"{propertyName} changed from {oldValue} to {newDoubleValue}", eSeverity.msWarn)
            End If
        End If
    End Sub

    Private Sub UpdateAndLogInt(ByRef propertyToUpdate As Integer, newValueText As String, propertyName As String)
        Dim newIntValue As Integer
        ' Integers parse with the current culture; unparsable text keeps the old value, and only a
        ' real change is stored and logged as a warning.
        If Integer.TryParse(newValueText, newIntValue) Then
            If propertyToUpdate <> newIntValue Then
                Dim oldValue As Integer = propertyToUpdate
                propertyToUpdate = newIntValue

                logit($"{propertyName} changed from {oldValue} to {newIntValue}", eSeverity.msWarn)
            End If
        End If
    End Sub

    Private Sub Update_Form(Optional recommend As Boolean = True)

        _update_settings = False ' Prevent event-on-change from running

        ' Cache the helios object to prevent the repeated dereferencing warning
        With heliosfile

            ' Integer fields use the default ToString, while the decimal fields below use the
            ' invariant culture.
            LabelILDA.Text = $"ILDA: {.ILDATarget.ILDAFile}"
            tbscale.Text = .Scale.ToString
            tbloop.Text = .Loop.ToString
            tbscanrate.Text = .TargetScannerPpsRate.ToString
            tbcolorchangedwellpointcount.Text = .ColorChangeDwellPointCount.ToString
            tbcornerdwellpointcount.Text = .CornerDwellPointCount.ToString
            ' Decimal boxes show invariant text, as the number editor writes and Save reads it.
            tbmaxinterpointsdistance.Text = .MaxInterPointDistance.ToString(CultureInfo.InvariantCulture)
            tbrdpepsilon.Text = .RdpEpsilon.ToString(CultureInfo.InvariantCulture)
            tbfps.Text = .FPS.ToString(CultureInfo.InvariantCulture)
            tbljt.Text = .LongJumpThreshold.ToString(CultureInfo.InvariantCulture)
            tbljd.Text = .LongJumpDepartureDwellPoints.ToString
            tblja.Text = .LongJumpArrivalDwellPoints.ToString
            tbminangle.Text = .MinAngleForCornerDwellDegrees.ToString(CultureInfo.InvariantCulture)
            tbintensity.Text = .MasterIntensity.ToString
        End With


        _update_settings = True ' Re-enable event-on-change

        ' Whether boxes are editable follows heliosfile.Analyzed, so a config that has not been
        ' analyzed gets the same False setting Form_Load uses for a new form.
        ConfigureClickToEdit(Me, heliosfile.Analyzed, Nothing, "Click to edit")

        ' Analyze passes False to keep its report; the other callers replace tbrecommend with this
        ' status line.
        If recommend Then
            If heliosfile.Analyzed Then
                tbrecommend.Text = "existing config found and analyze contents listed"
            Else
                tbrecommend.Text = "analyze required"
            End If
        End If


    End Sub


    Private Sub Update_Settings()
        ' Skipped while Update_Form is filling the boxes; each field is read independently, so one
        ' bad box does not stop the others.
        If _update_settings Then
            ' Get a reference to the helios object to prevent repeated property lookups
            With heliosfile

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


    Private Sub btncancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        ' Cancel leaves ResultCue untouched, so it is Nothing unless Exit set it earlier.
        DialogResult = DialogResult.Cancel
    End Sub
End Class
