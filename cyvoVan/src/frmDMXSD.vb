Imports ixdevio

Public Class frmDMXSD

    Public WithEvents dmx As lorvitroClient_DMX

    Dim showsupport As ShowRepository
    Dim device As Device

    Private Enum ePreviewSource
        None
        SingleFrame
        Pending
        Validated
    End Enum
    Private _activePreviewSource As ePreviewSource = ePreviewSource.None
    Private _activePreviewEntry As ShowRepository.ShowEntry = Nothing

#Region "dmx"

    Sub dmx_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)
        If ShowRepository.Current.SupportDMX Then
            dmx = New lorvitroClient_DMX(Me, clientname, diagmode, False)
        Else
            logit("DMX not supported by devices, DMX client not initialized", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End If
    End Sub

    Private Sub dmx_messages_handler(stack As lorvitroMessages) Handles dmx.Messages
        logit(stack)
    End Sub

    Private Sub dmx_message_response(rsmessage As lorvitroComm.rsMessage, senderName As String) Handles dmx.comm_message_response
        logit("message " & rsmessage.Message)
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

#End Region

#Region "logger"

    Public WithEvents logger As lorvitroClient_Log

    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal, Optional realtimelogging As Boolean = False)
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub

    Private Sub logger_Term()
        logit("terminating logger")
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception
            'do nothing here
        End Try
    End Sub

    Sub logit(message As lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq.ToString)
        End If
    End Sub

    Sub logit(message As String, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, severity, responsereq.ToString)
        End If
    End Sub

    Sub logit(stack As lorvitroMessages, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If stack Is Nothing OrElse logger Is Nothing Then Exit Sub
        logger.Logit(stack, severity, "logit")
    End Sub

    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        ' Handle UI thread exceptions.
        Process_Global_Exception(e.Exception, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' Handle non-UI thread exceptions.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    Private Sub Process_Global_Exception(ByVal ex As Exception, ByVal context As String)
        Dim message As String = $"Unhandled Exception ({context}): {ex.Message}"
        If logger IsNot Nothing Then
            logger.Logit(message, lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Save_Messages()
        End If

        Environment.Exit(1)
    End Sub

#End Region

    Private Sub Btnsinglepreview_Click(sender As Object, e As EventArgs) Handles btnsinglepreview.Click
        Dim entry = ShowRepository.Current.PromptILDASingleEntry(Me)
        If entry IsNot Nothing Then
            ShowPreview(entry, ePreviewSource.SingleFrame)
        End If
    End Sub

    Private Sub Btnsingletopend_Click(sender As Object, e As EventArgs) Handles btnsingletopend.Click
        If _activePreviewSource = ePreviewSource.SingleFrame AndAlso _activePreviewEntry IsNot Nothing Then
            Dim autclass As String = String.Empty
            Dim result = DMXRepository.Current.dmxsd.CopyToPending(_activePreviewEntry.FullPath, autclass)
            logit(autclass, If(result, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eSeverity.msWarn))
            If Not result Then
                MessageBox.Show(Me, autclass, "Copy to Pending", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    Private Sub Btnpreviewpend_Click(sender As Object, e As EventArgs) Handles btnpreviewpend.Click
        ShowRepository.Current.RefreshGroup(ShowRepository.eEntryType.DMXSDPending)
        Dim entry = ShowRepository.Current.PromptDMXSDPendingEntry(Me)
        If entry IsNot Nothing Then
            ShowPreview(entry, ePreviewSource.Pending)
        Else
            MessageBox.Show(Me, "No ILDA files found in Pending.", "Preview Pending", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub Btnlistpend_Click(sender As Object, e As EventArgs) Handles btnlistpend.Click
        Dim pendfilelist = DMXRepository.Current.dmxsd.GetPendingFileNames
        modHelpers.DisplayList(pendfilelist, "Pending ILDA Files", "Files in Pending:", Me, "No ILDA files found in Pending.")
    End Sub

    Private Sub Btnvalidatepend_Click(sender As Object, e As EventArgs) Handles btnvalidatepend.Click
        Dim validmsgs As lorvitroMessages = Nothing
        Dim allvalid = DMXRepository.Current.dmxsd.CheckPending(validmsgs)
        logit(validmsgs)
        MessageBox.Show(Me,
                        If(allvalid, "All Pending ILDA files passed validation.", "One or more Pending ILDA files have issues. See log for details."),
                        "Validate Pending",
                        MessageBoxButtons.OK,
                        If(allvalid, MessageBoxIcon.Information, MessageBoxIcon.Warning))
    End Sub

    Private Sub Btndeletepend_Click(sender As Object, e As EventArgs) Handles btndeletepend.Click
        If _activePreviewSource = ePreviewSource.Pending AndAlso _activePreviewEntry IsNot Nothing Then
            Dim answer = MessageBox.Show(Me, $"Delete '{_activePreviewEntry.File}' from Pending?", "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If answer = DialogResult.Yes Then
                Dim autclass As String = String.Empty
                Dim result = DMXRepository.Current.dmxsd.DeleteFromPending(_activePreviewEntry, autclass)
                logit(autclass, If(result, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eSeverity.msWarn))
                If result Then
                    ShowPreview(Nothing, ePreviewSource.None)
                Else
                    MessageBox.Show(Me, autclass, "Delete Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End If
    End Sub

    Private Sub Btnmovetovalid_Click(sender As Object, e As EventArgs) Handles btnmovetovalid.Click
        If _activePreviewSource = ePreviewSource.Pending AndAlso _activePreviewEntry IsNot Nothing Then
            Dim autclass As String = String.Empty
            Dim result = DMXRepository.Current.dmxsd.MovePendingToValidated(_activePreviewEntry, autclass)
            logit(autclass, If(result, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eSeverity.msWarn))
            If result Then
                ShowPreview(Nothing, ePreviewSource.None)
            Else
                MessageBox.Show(Me, autclass, "Move to Validated", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    Private Sub Btnbuildpend_Click(sender As Object, e As EventArgs) Handles btnbuildpend.Click
        Build_SD(DMXRepository.clsDMXSD.eBuildType.btFromPending)
    End Sub

    Private Sub Btnpreviewvalid_Click(sender As Object, e As EventArgs) Handles btnpreviewvalid.Click
        ShowRepository.Current.RefreshGroup(ShowRepository.eEntryType.DMXSDValidated)
        Dim entry = ShowRepository.Current.PromptDMXSDValidatedEntry(Me)
        If entry IsNot Nothing Then
            ShowPreview(entry, ePreviewSource.Validated)
        Else
            MessageBox.Show(Me, "No ILDA files found in Validated.", "Preview Validated", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub Btnlistvalid_Click(sender As Object, e As EventArgs) Handles btnlistvalid.Click
        Dim validfilelist = DMXRepository.Current.dmxsd.GetValidatedFileNames
        modHelpers.DisplayList(validfilelist, "Validated ILDA Files", "Files in Validated:", Me, "No ILDA files found in Validated.")
    End Sub

    Private Sub Btnvalidatevalid_Click(sender As Object, e As EventArgs) Handles btnvalidatevalid.Click
        Dim validmsgs As lorvitroMessages = Nothing
        Dim allvalid = DMXRepository.Current.dmxsd.CheckValidated(validmsgs)
        logit(validmsgs)
        MessageBox.Show(Me,
                        If(allvalid, "All Validated ILDA files passed validation.", "One or more Validated ILDA files have issues. See log for details."),
                        "Validate Validated",
                        MessageBoxButtons.OK,
                        If(allvalid, MessageBoxIcon.Information, MessageBoxIcon.Warning))
    End Sub

    Private Sub Btndeletevalid_Click(sender As Object, e As EventArgs) Handles btndeletevalid.Click
        If _activePreviewSource = ePreviewSource.Validated AndAlso _activePreviewEntry IsNot Nothing Then
            Dim answer = MessageBox.Show(Me, $"Delete '{_activePreviewEntry.File}' from Validated?", "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If answer = DialogResult.Yes Then
                Dim autclass As String = String.Empty
                Dim result = DMXRepository.Current.dmxsd.DeleteFromValidated(_activePreviewEntry, autclass)
                logit(autclass, If(result, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eSeverity.msError))
                If result Then
                    ShowPreview(Nothing, ePreviewSource.None)
                Else
                    MessageBox.Show(Me, autclass, "Delete Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End If
    End Sub

    Private Sub Btnbuildvalid_Click(sender As Object, e As EventArgs) Handles btnbuildvalid.Click
        Build_SD(DMXRepository.clsDMXSD.eBuildType.btFromValidated)
    End Sub

    Private Sub BtnEnd_Click(sender As Object, e As EventArgs) Handles btnEnd.Click
        Close()
    End Sub

    Private Sub Btns_Click(sender As Object, e As EventArgs) Handles btns.Click
        Dim stack As New lorvitroMessages(Me.Name, lorvitroMessages.lorvitroMessage.eMessageType.Status)
        stack.StoreBox("Status", "Btns_Click")
        stack.StoreTitled("version", My.Application.Info.Version.ToString, "Btns_Click")
        stack.StoreTitled("assembly", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString, "Btns_Click")
        stack.StoreTitled("form", $"position({Me.Location.ToString}) current size({Me.Size.ToString})", "Btns_Click")

        logit(stack)

    End Sub

    Private Sub BtnSendtodmx_Click(sender As Object, e As EventArgs) Handles btnSendtodmx.Click
        SendToDMX()
    End Sub

    Private Sub Build_SD(buildtype As DMXRepository.clsDMXSD.eBuildType)
        ' Construct the list of ILDA files to build for the SD card
        DMXRepository.Current.dmxsd.BuildSDEntries(buildtype)

        ' Check if we are ready to build the SD card
        Dim autclass As String = String.Empty
        If Not DMXRepository.Current.dmxsd.Ready(autclass) Then
            MessageBox.Show(Me, autclass, "Invalid DMX SD Configuration", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        AddHandler DMXRepository.Current.dmxsd.Progress, AddressOf Dmxsd_Progress
        ProgressBar.Value = 0
        ProgressBar.Visible = True
        lblstatus.Visible = True
        Try
            While True
                If DMXRepository.Current.dmxsd.SDAvail(True) Then
                    Exit While
                End If

                ProgressBar.Visible = False
                lblstatus.Visible = False
                Dim answer = MessageBox.Show(Me,
                                  $"Please insert the SD card labeled '{DMXRepository.clsDMXSD.REQUIRED_SD_LABEL}' into your PC and click Retry.",
                                  "Target SD Card Required",
                                  MessageBoxButtons.RetryCancel,
                                  MessageBoxIcon.Warning)

                If answer <> DialogResult.Retry Then
                    logit($"SD build cancelled: SD card '{DMXRepository.clsDMXSD.REQUIRED_SD_LABEL}' not found.",
                          lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                    Return
                End If

                ProgressBar.Value = 0
                ProgressBar.Visible = True
                lblstatus.Visible = True
            End While

            ' Start the copy process.
            DMXRepository.Current.dmxsd.Build_SD()

            With tmrprogress
                .Interval = 3000
                .Start()
            End With
        Finally
            RemoveHandler DMXRepository.Current.dmxsd.Progress, AddressOf Dmxsd_Progress
        End Try

    End Sub

    Private Sub CollectNumericUpDowns(parent As Control, commands As Dictionary(Of Integer, Integer))
        For Each ctrl As Control In parent.Controls
            Dim UpDown = TryCast(ctrl, NumericUpDown)
            If UpDown IsNot Nothing AndAlso UpDown.Tag IsNot Nothing Then
                Dim ch As Integer
                If Integer.TryParse(UpDown.Tag.ToString(), ch) Then
                    If Not commands.ContainsKey(ch) Then
                        commands.Add(ch, Convert.ToInt32(UpDown.Value))
                    End If
                End If
            End If

            ' Recursive call for any nested controls that might have children (like GroupBox)
            If ctrl.HasChildren Then
                CollectNumericUpDowns(ctrl, commands)
            End If
        Next
    End Sub

    Private Sub Dmxsd_Progress(percent As Integer, message As String)
        ProgressBar.Value = percent
        lblstatus.Text = message
        logit($"Build ({percent}%): {message}", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        Application.DoEvents()
    End Sub

    Private Sub Form_Closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        logit("closing")
        dmx_term()
        logger_Term()
    End Sub


    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        logger_init("DMXSD", lorvitroComm.eDiagMode.dmNormal)

        showsupport = New ShowRepository()

        dmx_init("DMXSD", lorvitroComm.eDiagMode.dmNormal)

        Form_Settings()

        gbmulti.Enabled = False
        SetButtons()

        modHelpers.ApplyTheme(Me)

    End Sub

    Private Sub Form_Settings()

        Dim pcname = New WinEnviron
        device = ShowRepository.Current.GetDMXSDDevice(Nothing)
        LblDmxsd.Text = device.EntityName

    End Sub

    Private Sub SendToDMX()

        Dim commands As New Dictionary(Of Integer, Integer)()
        CollectNumericUpDowns(Me, commands)

        Dim cuestring As String = ""
        For i As Integer = 1 To 16
            If commands.ContainsKey(i) Then
                cuestring &= commands(i).ToString & ","
            Else
                cuestring &= "0,"
            End If
        Next
        cuestring = cuestring.TrimEnd(","c)

        Dim dmxsdcue As New DMXSDCue
        dmxsdcue.Slot = 1
        dmxsdcue.DeviceName = device.EntityName
        dmxsdcue.Action = ShowCue.eCueAction.Show
        dmxsdcue.DMXString = cuestring

        Dim show_dmx As New Scenes.ScenesEntry
        show_dmx.ShowCues.Devicecue_Update(dmxsdcue)
        logit(show_dmx.Status, lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        If dmx IsNot Nothing Then
            dmx.Request_Scene(show_dmx, False)
        Else
            logit("DMX client not initialized, scene not sent", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End If

        logit("Done!", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
    End Sub

    Private Sub SetButtons()
        Dim hasEntry = _activePreviewEntry IsNot Nothing
        btnsingletopend.Enabled = hasEntry AndAlso _activePreviewSource = ePreviewSource.SingleFrame
        btndeletepend.Enabled = hasEntry AndAlso _activePreviewSource = ePreviewSource.Pending
        btnmovetovalid.Enabled = hasEntry AndAlso _activePreviewSource = ePreviewSource.Pending
        btndeletevalid.Enabled = hasEntry AndAlso _activePreviewSource = ePreviewSource.Validated
    End Sub

    Private Sub ShowPreview(entry As ShowRepository.ShowEntry, source As ePreviewSource)
        _activePreviewEntry = entry
        _activePreviewSource = If(entry IsNot Nothing, source, ePreviewSource.None)
        If entry IsNot Nothing Then
            Ucilda1.LoadILDA(entry.FullPath)
        End If
        SetButtons()
    End Sub

    Private Sub tmrprogress_Tick(sender As Object, e As EventArgs) Handles tmrprogress.Tick
        tmrprogress.Stop()
        ProgressBar.Visible = False
        lblstatus.Visible = False

    End Sub
End Class
