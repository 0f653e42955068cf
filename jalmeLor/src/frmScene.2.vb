Imports djslUC
Imports ixdevio
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics.CodeAnalysis
Imports System.Threading

Public Class frmScene

    ''' <summary>
    ''' -1 is also the row index of the column header row. It doubles as the "nothing clicked" start
    ''' value.
    ''' </summary>
    Private Const ROWCOL As Integer = -1    ' DataGridView column index for the row header
    Private Const ELAPSEDCOL As Integer = 0
    Private Const NOTESCOL As Integer = 1
    ''' <summary>
    ''' Grid layout: column 0 is elapsed, column 1 is notes or name, and columns 2 to 13 are device
    ''' slots 1 to 12.
    ''' </summary>
    Private Const DEVCOLS As Integer = 12
    Private Const DEV1COL As Integer = 2
    Private Const DEV12COL As Integer = 13

    Private bindinglist As BindingList(Of clsScenes.clsScenesEntry)
    Private bindingsource As BindingSource
    Private clickedColIdx As Integer = ROWCOL
    Private clickedRowIdx As Integer = ROWCOL

    Private WithEvents cmsDeviceCell As New ContextMenuStrip
    Private WithEvents cmsDeviceHeader As New ContextMenuStrip
    Private WithEvents cmsElapsedCell As New ContextMenuStrip
    Private dgvscenessize As New Size(1030, 310)
    Private DMXToolTip As New ToolTip
    Private editorsource As modWrappers.IEditorSource
    Private edittype As modHelpers.eEditType
    Private enddelayrow As Integer
    Private endrow As Integer
    Private isDirty As Boolean = False
    Private isInitializing As Boolean = False
    Private isInternalUpdate As Boolean = False
    Private loadingLabel As Windows.Forms.Label
    Private postrow As Integer
    Private prerow As Integer
    Public showcontrol As clsShowControl
    Private startdelayrow As Integer
    Private startrow As Integer

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        ' Handles exceptions on the Main UI thread
        Process_Global_Exception(e.Exception, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        ' Handles exceptions on ALL other threads (Background Workers, etc.)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        ' Handle non-exception objects if necessary
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If

        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Every unhandled exception, from the UI or another thread, is logged and then ends the
    ''' process with exit code 1.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        ' 1. Log to Console/File immediately
        Dim errorMsg As String = $"Unhandled Exception ({context}): {ex.Message}"
        logit(New djslMessage(errorMsg, djslMessage.eSeverity.infoalways))
        logit(New djslMessage($"Global Exception Stack Trace: {ex.StackTrace}", djslMessage.eSeverity.infoalways))

        ' Force any cached or queued logs out to disk before crashing
        If logger IsNot Nothing Then
            ' Flushed first because Environment.Exit below ends the process and nothing after it
            ' runs.
            logger.Save_Messages()
        End If

        ' 3. Decide: Log and Kill or Log and Keep Alive?
        Environment.Exit(1)
    End Sub

    Public WithEvents logger As djslClient_Log
    Private Sub logger_init(Optional clientname As String = "",
                            Optional diagmode As djslComm.eDiagMode = djslComm.eDiagMode.all,
                            Optional realtimelogging As Boolean = False)

        '' Attach global exception handlers before any other complex logic
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        ' Both handlers are attached here, so only exceptions after form_Load reach
        ' Process_Global_Exception.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New djslClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
        logger.FlushStartupEvents()
    End Sub

    ' The handler for our own Response event (e.g., an acknowledgment from the server)
    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.", False)>
    Private Sub logger_Response_handler(ByVal packet As djslIPC.Packet) Handles logger.Response
        ' Note: Tracker messages are not sent as IPC to the client. Responses if any are.
    End Sub

    ' Handles clean shutdown of the logger and any attached show
    Private Sub logger_Term()
        ' Logged before Term so the message is still sent.
        logit("terminating logger")
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        ' Failures while stopping the logger are ignored so that closing the form is never
        ' blocked.
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub logit(ByVal message As djslMessage, Optional ByVal responsereq As Boolean = False)
        ' Messages before logger_init are dropped silently.
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If
    End Sub

    Public Sub logit(message As String, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.Verbose, Optional ByVal responsereq As Boolean = False)
        logit(New djslMessage(message, severity), responsereq)
    End Sub

    Public Sub logit(stack As djslStack, Optional ByVal severity As djslMessage.eSeverity = djslMessage.eSeverity.Verbose)
        If stack IsNot Nothing Then
            For Each message In stack.Messages(False)
                logit(message)
            Next
        End If
    End Sub

    Private Function BindCol(index As Integer) As DataGridViewTextBoxColumn
        Dim col As New DataGridViewTextBoxColumn

        '1. Get the device configuration by its Z-index from the scene source 
        Dim dev As clsShowControl.clsDevice = Device(showcontrol.showsupport.DeviceFiles, editorsource.GetColumnDeviceName(index))

        ' 2. Create a fresh object for EVERY iteration!
        With col
            ' A unique DataPropertyName per column is ESSENTIAL for data binding
            .DataPropertyName = "DeviceCue" & index.ToString & "Display"

            ' 3. Set the Header Text to the Device Name
            If dev IsNot Nothing AndAlso Not String.IsNullOrEmpty(dev.DeviceName) Then
                .HeaderText = dev.DeviceName
            Else
                ' If the device isn't found (e.g., a newly created, empty scene), use a placeholder
                .HeaderText = String.Empty
            End If

            ' Styling & Width management
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .DefaultCellStyle.BackColor = Color.LightYellow
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            .MinimumWidth = 85
        End With
        Return col
    End Function

    Private Sub BindControls()
        If editorsource IsNot Nothing Then
            ' This suppresses the dirty flag while bindings push values into the text boxes. It is
            ' reset at the end of this method.
            isInitializing = True

            ' Support for editor state (file display)
            tbfile.Text = If(String.IsNullOrEmpty(editorsource.File), "not saved yet", editorsource.File)
            btnSaveXML.Enabled = True

            ' Cache the Master Check
            Dim isMaster = IsMasterEditType(edittype)

            ' UI Visibility: Hide length for single scenes and configurations
            Dim showLength = (edittype <> modHelpers.eEditType.singlescene) AndAlso Not isMaster
            tblength.Visible = showLength
            lblength.Visible = showLength

            '' Support for DMX/Helios Config
            If editorsource.IsDMX Then
                tbUniverse.Text = editorsource.Universe.ToString
                tbdmx.Text = editorsource.OpenDMX
                tbilda.Text = editorsource.ILDADefault
                With gbdmx
                    .Location = New Point(665, 10)
                    .Visible = True
                End With
            Else
                gbdmx.Visible = False
            End If

            If editorsource.IsShow Then
                cbhelios.Checked = editorsource.HeliosSupport
                With gbshow
                    .Location = New Point(665, 10)
                    .Visible = True
                End With
            Else
                gbshow.Visible = False
            End If

            ' Delay dgvScenes visibility until after DMX group box positioning to avoid
            ' column width resize from overlapping controls
            With dgvScenes
                .Show()
                .Enabled = True
                .BringToFront()
            End With

            tbTitle.DataBindings.Clear()
            tbNote.DataBindings.Clear()
            tblength.DataBindings.Clear()
            tbTitle.DataBindings.Add("Text", editorsource, "Title", False, DataSourceUpdateMode.OnPropertyChanged)
            tbNote.DataBindings.Add("Text", editorsource, "Note", False, DataSourceUpdateMode.OnPropertyChanged)

            ' Standard Binding for Length (Double <-> String)
            If showLength Then
                ' Song length is shown as a formatted time through Format/Parse. Other types bind
                ' the raw number.
                If edittype = modHelpers.eEditType.song Then
                    Dim lengthBinding As New Binding("Text", editorsource, "Length", True, DataSourceUpdateMode.OnPropertyChanged)
                    AddHandler lengthBinding.Format, AddressOf LengthBinding_Format
                    AddHandler lengthBinding.Parse, AddressOf LengthBinding_Parse
                    tblength.DataBindings.Add(lengthBinding)
                Else
                    tblength.DataBindings.Add("Text", editorsource, "Length", False, DataSourceUpdateMode.OnPropertyChanged)
                End If
            End If

            ' 1. Capture Selection State for retention (standard across all types now)
            Dim currentRow As Integer = -1
            Dim currentCol As Integer = -1
            Dim currentFirstDisplayedRow As Integer = -1

            If dgvScenes.CurrentCell IsNot Nothing Then
                currentRow = dgvScenes.CurrentCell.RowIndex
                currentCol = dgvScenes.CurrentCell.ColumnIndex
                ' Capture the scroll position so we can restore it after binding.
                currentFirstDisplayedRow = dgvScenes.FirstDisplayedScrollingRowIndex
            End If

            ' Set selections & update data source
            ' IMPORTANT: Create the BindingList and set the DataSource BEFORE configuring columns.
            ' If AutoGenerateColumns was true or if columns have been bound previously,
            ' we should avoid the bare data-source refresh flash.
            bindinglist = editorsource.GetScenes
            If bindingsource Is Nothing Then
                bindingsource = New BindingSource
            End If
            bindingsource.DataSource = bindinglist


            ' 2. Generate/Set DataGridView Columns
            Dim elapsedcol As New DataGridViewTextBoxColumn
            With elapsedcol
                .DataPropertyName = "ElapsedDisplay"
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                .Width = 20

                ' Songs show the time text, and list and config types show Elapsed as a
                ' whole-number step. A single scene hides the column.
                Select Case edittype
                    Case modHelpers.eEditType.song
                        .DataPropertyName = "ElapsedDisplay"
                        .HeaderText = "Elapsed"
                        .Visible = True
                    Case modHelpers.eEditType.scenelist,
                         modHelpers.eEditType.av,
                         modHelpers.eEditType.dmx,
                         modHelpers.eEditType.fxa,
                         modHelpers.eEditType.show,
                         modHelpers.eEditType.switch
                        .DataPropertyName = "Elapsed"
                        .DefaultCellStyle.Format = "0"
                        .HeaderText = "#"
                        .Visible = True
                    Case modHelpers.eEditType.singlescene
                        .DataPropertyName = "ElapsedDisplay"
                        .HeaderText = ""
                        .Visible = False
                End Select
            End With

            Dim notescol As New DataGridViewTextBoxColumn
            With notescol
                ' Config types show the entry Name in column 1. ProcessCmdKey relies on this when
                ' it limits newline entry to non-config notes.
                If IsMasterEditType(edittype) Then
                    .DataPropertyName = "Name"
                    .HeaderText = "Name"
                Else
                    .DataPropertyName = "Notes"
                    .HeaderText = "Notes"
                End If
                .Width = 120
            End With

            ' Coalesce column setup, state saving, and data loading
            With dgvScenes
                .EnableHeadersVisualStyles = False
                .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                .ColumnHeadersDefaultCellStyle.Font = New Font(dgvScenes.Font, FontStyle.Bold Or FontStyle.Underline)
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .ScrollBars = ScrollBars.Both
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                .RowHeadersVisible = False
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
                .AutoGenerateColumns = False
                ' Only song and scene list grids let the user add or delete rows directly.
                .AllowUserToAddRows = showLength
                .AllowUserToDeleteRows = showLength

                ' Clear, set source to Nothing (suspends binding), then rebuild columns
                .DataSource = Nothing
                .Columns.Clear()
                .Columns.Add(elapsedcol)
                .Columns.Add(notescol)

                For i As Integer = 1 To DEVCOLS
                    .Columns.Add(BindCol(i))
                Next

                ' Bind data LAST so the grid renders fully configured columns
                .DataSource = bindingsource

                ' Restore the view state
                If currentRow > -1 Then
                    ' The list may have shrunk since the last bind, so the old row is clamped to
                    ' the last row. A column outside the new column set is not restored.
                    If currentRow >= .Rows.Count Then currentRow = .Rows.Count - 1
                    If currentRow >= 0 Then
                        If currentFirstDisplayedRow >= 0 AndAlso currentFirstDisplayedRow < .Rows.Count Then
                            .FirstDisplayedScrollingRowIndex = currentFirstDisplayedRow
                        End If

                        If currentCol >= 0 AndAlso currentCol < .Columns.Count Then
                            .CurrentCell = .Rows(currentRow).Cells(currentCol)
                            .Rows(currentRow).Selected = True
                        End If
                    End If
                End If
            End With
            isInitializing = False
        End If
    End Sub

    Private Sub BindMap()
        prerow = 0
        startdelayrow = 0
        startrow = 0
        endrow = 0
        enddelayrow = 0
        postrow = 0

        ' Row markers are found by the display text in column 0. Any marker that is not present
        ' stays 0, and the callers treat 0 as "not found" through their "> 0" guards. The song
        ' body is the rows strictly between startrow and endrow.
        For Each row As DataGridViewRow In dgvScenes.Rows
            ' Skip the new-row placeholder (isNewRow True)
            If Not row.IsNewRow Then
                ' Handle cases where the column is named differently (display name)
                Dim value = row.Cells(0).Value
                ' Skip the empty cells (isdbnull True)
                If value IsNot Nothing AndAlso Not IsDBNull(value) Then
                    Dim valuestring As String = value.ToString
                    Select Case True
                        Case valuestring = "PRE"
                            prerow = row.Index
                        Case valuestring.StartsWith("START DELAY (")
                            startdelayrow = row.Index
                        Case valuestring.StartsWith("START (")
                            startrow = row.Index
                        Case valuestring.StartsWith("END (")
                            endrow = row.Index
                        Case valuestring.StartsWith("END DELAY (")
                            enddelayrow = row.Index
                        Case valuestring = "POST"
                            postrow = row.Index
                    End Select
                End If
            End If
        Next
    End Sub

    Private Sub Build_cmsdevicecell()
        ' The clicked cell becomes current so the user sees which cell the menu acts on. The menu
        ' actions themselves use clickedRowIdx and clickedColIdx.
        dgvScenes.CurrentCell = dgvScenes.Rows(clickedRowIdx).Cells(clickedColIdx)
        cmsDeviceCell.Items.Clear()
        ' Add individual items
        cmsDeviceCell.Items.Add("Edit Device Cue", Nothing, Sub(a, ea) CueCell_Edit())
        cmsDeviceCell.Items.Add("Delete Device Cue", Nothing, Sub(a, ea) CueCell_Delete())
        ' show the menu
        cmsDeviceCell.Show(Cursor.Position)
    End Sub

    Private Sub Build_cmsdeviceheader()
        ' Clear old items before adding new ones so you don't duplicate
        cmsDeviceHeader.Items.Clear()
        ' Add individual items
        cmsDeviceHeader.Items.Add("Add Device Column", Nothing, Sub(a, ea) Header_Edit())
        cmsDeviceHeader.Items.Add("Delete Device Column", Nothing, Sub(a, ea) Header_Delete())
        ' show the menu
        cmsDeviceHeader.Show(Cursor.Position)
    End Sub

    Private Sub Build_cmselapsedcell_Song()

        BindMap()
        ' Clear old items before adding new ones so you don't duplicate
        cmsElapsedCell.Items.Clear()

        ' Add individual items
        '(clickedrow is the row for delaycell_Edit())
        Select Case True
            ' Select Case True takes the first matching case. Rows outside START through END, such
            ' as PRE and POST, return without showing a menu.
            Case (clickedRowIdx = startdelayrow AndAlso startdelayrow > 0) Or (clickedRowIdx = enddelayrow AndAlso enddelayrow > 0)
                cmsElapsedCell.Items.Add("Edit Delay Time", Nothing, Sub(a, ea) DelayCell_Edit()).Enabled = True
                ' Delay rows list Delete but keep it disabled, so the START/END delay structure
                ' cannot be removed from here.
                cmsElapsedCell.Items.Add("Delete Current Row", Nothing, Sub(a, ea) RowDelete()).Enabled = False
            Case clickedRowIdx = startrow
                cmsElapsedCell.Items.Add("Insert Row After", Nothing, Sub(a, ea) RowInsert_Song()).Enabled = True
            Case clickedRowIdx > startrow And clickedRowIdx < endrow
                cmsElapsedCell.Items.Add("Edit Elapsed Time", Nothing, Sub(a, ea) ElapsedCell_Edit()).Enabled = True
                cmsElapsedCell.Items.Add("Insert Row After", Nothing, Sub(a, ea) RowInsert_Song()).Enabled = True
                cmsElapsedCell.Items.Add("Delete Current Row", Nothing, Sub(a, ea) RowDelete()).Enabled = True
            Case clickedRowIdx = endrow
                cmsElapsedCell.Items.Add("Adjust Song Length", Nothing, Sub(a, ea) RowAdjust_Song()).Enabled = True
            Case Else
                Return
        End Select

        'Select the row for overall context
        dgvScenes.Rows(clickedRowIdx).Selected = True

        cmsElapsedCell.Show(Cursor.Position)

    End Sub

    Private Sub Build_elapsedcell_SongList()
        ' The caller also routes the config edit types here, but they return at this point. Only
        ' scene lists get the insert/delete step menu.
        If (edittype = modHelpers.eEditType.singlescene) Or IsMasterEditType(edittype) Then Return

        ' Clear old items before adding new ones so you don't duplicate
        cmsElapsedCell.Items.Clear()
        cmsElapsedCell.Items.Add("Insert Step After", Nothing, Sub(a, ea) RowInsert_SceneList())
        cmsElapsedCell.Items.Add("Delete Step", Nothing, Sub(a, ea) RowDelete())

        'Select the row for overall context
        dgvScenes.Rows(clickedRowIdx).Selected = True

        cmsElapsedCell.Show(Cursor.Position)
    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Status()
    End Sub

    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        logger.SetVerboseButtonState(sender, True)
    End Sub

    Private Sub cbhelios_Click(sender As Object, e As EventArgs) Handles cbhelios.Click

        ' Mirrors the checkbox into the source immediately, with no separate save step for the
        ' flag.
        If cbhelios.Checked Then
            editorsource.HeliosSupport = True
        Else
            editorsource.HeliosSupport = False
        End If
        isDirty = True

    End Sub

    Private Sub CueCell_Delete()
        logit($"DeviceCell_Delete called for row {clickedRowIdx.ToString}")
        Dim selectedscene As clsScenes.clsScenesEntry = bindinglist.Item(clickedRowIdx)
        ' device index for this cell is the column - 2 (for elapsed and notes cols) + 1 (index is 1 based)
        Dim index As Integer = clickedColIdx - DEV1COL + 1
        Dim cell As clsShowControl.clsDevice = modHelpers.Device(showcontrol.showsupport.DeviceFiles, editorsource.GetColumnDeviceName(index))
        If selectedscene.DeviceCues IsNot Nothing Then
            If selectedscene.DeviceCues.ContainsDevice(cell.DeviceName) Then
                selectedscene.DeviceCues.Devicecue_RemoveByDevicename(cell.DeviceName)
                editorsource.AddScene(selectedscene)
                isDirty = True
                BindControls()
            End If
        End If
    End Sub

    Private Sub CueCell_Edit()
        Dim frm As Form = Nothing
        Dim cell As clsDeviceCue

        ' device index for this cell is the column - 2 (for elapsed and notes cols) + 1 (index is 1 based)
        Dim index As Integer = clickedColIdx - DEV1COL + 1
        Dim selectedscene As clsScenes.clsScenesEntry = bindinglist.Item(clickedRowIdx)
        Dim selecteddevice As clsShowControl.clsDevice = modHelpers.Device(showcontrol.showsupport.DeviceFiles, editorsource.GetColumnDeviceName(index))
        ' Get or create the cue from the scene.DeviceCues. NOTE: Creates a cue if none exists, doesn't add it to the scene
        If selectedscene.DeviceCues.ContainsDevice(selecteddevice.DeviceName) Then
            cell = selectedscene.DeviceCues.DevicecueByDeviceName(selecteddevice.DeviceName)
        Else
            cell = clsShowCues.DevicecueCreate(selecteddevice, index)
        End If

        ' logging
        logit(selecteddevice.Status, djslMessage.eSeverity.Debug)
        logit(cell.Status, djslMessage.eSeverity.Debug)

        ' pick a form to edit the cue
        Select Case selecteddevice.DeviceType
            Case clsShowControl.clsDevice.eDeviceType.music
                frm = New frmCue(cell, selecteddevice, showcontrol)
            Case clsShowControl.clsDevice.eDeviceType.ILDA
                frm = New frmCue(cell, selecteddevice, showcontrol)
            Case clsShowControl.clsDevice.eDeviceType.video,
                     clsShowControl.clsDevice.eDeviceType.FireworksAurora,
                     clsShowControl.clsDevice.eDeviceType.FireworksXMAS,
                     clsShowControl.clsDevice.eDeviceType.Helios
                frm = New frmCue(cell, selecteddevice, showcontrol)
            Case clsShowControl.clsDevice.eDeviceType.DMXSD,
                     clsShowControl.clsDevice.eDeviceType.DMXMovingHead
                frm = New frmCueDMX(cell, selecteddevice, showcontrol)
            Case clsShowControl.clsDevice.eDeviceType.FireworksVifa
                frm = New frmCue(cell, selecteddevice, showcontrol)
            Case clsShowControl.clsDevice.eDeviceType.pyro
                frm = New frmCue(cell, selecteddevice, showcontrol)
            Case clsShowControl.clsDevice.eDeviceType.NutcrackerMatrix,
                 clsShowControl.clsDevice.eDeviceType.NutcrackerPanel
                frm = New frmCue(cell, selecteddevice, showcontrol)

            Case Else
                logit($"Device type {selecteddevice.DeviceType.ToString} not supported yet",
                                    djslMessage.eSeverity.infoalways)
                Return
        End Select
        ' frm is always set here, because the only branch that leaves it Nothing returns above.
        Using frm
            If frm.ShowDialog() = DialogResult.OK Then
                Dim editor As IDeviceCueEditor = TryCast(frm, IDeviceCueEditor)
                If editor IsNot Nothing AndAlso editor.ResultCue IsNot Nothing Then
                    ' An editor that returns its own ResultCue replaces the working cue. Otherwise
                    ' the cue passed in, possibly edited in place, is used.
                    cell = editor.ResultCue
                End If
                logit("DeviceCue updated")
                logit(cell.Status, djslMessage.eSeverity.Debug)
                ' A cue set to action none is removed instead of stored, so empty cues are not
                ' saved with the scene.
                If cell.Action = clsDeviceCue.eCueAction.none Then
                    ' Remove the cue from the scene since it was set to none
                    selectedscene.DeviceCues.Devicecue_Remove(cell)
                Else
                    ' Add/Update the cue in the scene as appropriate
                    selectedscene.DeviceCues.Devicecue_Update(cell)
                End If
                ' Add the device cue to the scene, either to update or add it
                editorsource.AddScene(selectedscene)
                isDirty = True
                BindControls()
            Else
                logit("Edit cancelled, no changes made", djslMessage.eSeverity.Debug)
            End If ' dialog()
        End Using ' frm
    End Sub

    Private Sub DelayCell_Edit()
        logit($"delaycell_edit called for row {clickedRowIdx.ToString}")
        Dim selectedscene As clsScenes.clsScenesEntry = bindinglist.Item(clickedRowIdx)
        ' Get new value from user
        Dim newDelay As Double? = PromptForTimeString("Enter delay time (Format: 'mm:ss.xx' or 'sss.xx'):", "Edit Delay", selectedscene.Value, 0, 3600.0)
        If newDelay.HasValue Then
            selectedscene.Value = newDelay.Value
            editorsource.AddScene(selectedscene)
            isDirty = True
            BindControls()
        End If
    End Sub

    Private Sub dgvScenes_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvScenes.CellFormatting

        ' Only the song grid's first column on data rows is custom formatted. Header rows arrive
        ' with RowIndex -1.
        If edittype <> modHelpers.eEditType.song OrElse e.ColumnIndex <> 0 OrElse e.RowIndex <= -1 Then
            Return ' exit if not the right type of cell to format
        End If

        Dim savedscene As clsScenes.clsScenesEntry = TryCast(dgvScenes.Rows(e.RowIndex).DataBoundItem, clsScenes.clsScenesEntry)

        If savedscene Is Nothing Then
            Return
        End If

        Dim timedisplay As String

        ' The main body of the song can be straight elapsed
        If endrow > 0 AndAlso e.RowIndex > startrow AndAlso e.RowIndex < endrow Then
            clsMusicShow.ShowTime(savedscene.Elapsed, timedisplay)
            e.Value = timedisplay
            e.FormattingApplied = True
        ElseIf e.RowIndex = startdelayrow AndAlso startdelayrow > 0 Then
            ' Delay rows show the scene's Value (the delay), not its Elapsed.
            clsMusicShow.ShowTime(savedscene.Value, timedisplay)
            e.Value = $"{"START DELAY"} ({timedisplay})"
            e.FormattingApplied = True
        ElseIf e.RowIndex = endrow AndAlso endrow > 0 Then
            clsMusicShow.ShowTime(editorsource.Length, timedisplay)
            e.FormattingApplied = True
        ElseIf e.RowIndex = enddelayrow AndAlso enddelayrow > 0 Then
            clsMusicShow.ShowTime(savedscene.Value, timedisplay)
            e.Value = $"{"END DELAY"} ({timedisplay})"
            e.FormattingApplied = True
        End If

    End Sub

    Private Sub dgvScenes_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvScenes.CellMouseClick
        'context menu on right mouse click
        If e.Button = MouseButtons.Right Then
            clickedColIdx = e.ColumnIndex
            clickedRowIdx = e.RowIndex

            ' Right-click on a DataGridView column header
            ' The column index range is 2-13 and the row index is -1
            If e.RowIndex = ROWCOL AndAlso clickedColIdx >= DEV1COL AndAlso clickedColIdx <= DEV12COL Then
                ' Show menu to add or delete ONLY device columns
                Build_cmsdeviceheader()

                ' Right-click on a Dev Column Body 
            ElseIf e.RowIndex > -1 AndAlso clickedColIdx >= DEV1COL AndAlso clickedColIdx <= DEV12COL Then
                ' if not an empty cell menu to edit or delete the devicecue
                If Not dgvScenes.Columns(clickedColIdx).HeaderText = String.Empty Then
                    '  and not an empty cell, menu to edit or delete the devicecue
                    Build_cmsdevicecell()
                End If
            ElseIf clickedColIdx = ELAPSEDCOL AndAlso clickedRowIdx > ROWCOL Then
                Select Case edittype
                    Case modHelpers.eEditType.song
                        'menu to edit elapsed value, insert row, delete row
                        Build_cmselapsedcell_Song()
                    Case modHelpers.eEditType.scenelist,
                         modHelpers.eEditType.av,
                         modHelpers.eEditType.dmx,
                         modHelpers.eEditType.fxa,
                         modHelpers.eEditType.show,
                         modHelpers.eEditType.switch
                        ' menu to insert scene or delete scene up to and including end
                        Build_elapsedcell_SongList()
                End Select
            End If
        End If

    End Sub

    Private Sub dgvScenes_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvScenes.DataBindingComplete
        ' IMPORTANT: Do NOT set dgvScenes.DataSource = Nothing here - that generates a
        ' ListChanged/Reset event which leads back into DataBindingComplete -> infinite loop!

        If edittype = modHelpers.eEditType.song Then
            ' The markers are recomputed after every rebind, because inserts, deletes and sorts
            ' shift row indexes. CellFormatting and the song context menu both read these fields.
            BindMap()

            ' 3. Standard Column Resizing
            dgvScenes.AutoResizeColumn(ELAPSEDCOL, DataGridViewAutoSizeColumnMode.AllCells)
            dgvScenes.InvalidateColumn(ELAPSEDCOL)
        End If

        ' Ensure the device columns are resized to fit their headers
        For index As Integer = DEV1COL To DEV12COL
            If index < dgvScenes.Columns.Count Then
                dgvScenes.AutoResizeColumn(index, DataGridViewAutoSizeColumnMode.ColumnHeader)
            End If
        Next

    End Sub

    Private Sub ElapsedCell_Edit()

        logit($"elapsedcell_edit called for row {clickedRowIdx.ToString}")
        Dim prevrowbefore As Double
        ' The bounds for the new value are the neighbouring rows' elapsed times. For the first
        ' body row the lower bound is 0. For the last body row the upper bound is 32766 rather
        ' than song length.
        If clickedRowIdx = startrow + 1 Then
            prevrowbefore = 0 ' First scene starts at 0
        Else
            Dim prevRowObject As clsScenes.clsScenesEntry = TryCast(dgvScenes.Rows(clickedRowIdx - 1).DataBoundItem, clsScenes.clsScenesEntry)
            prevrowbefore = If(prevRowObject IsNot Nothing, prevRowObject.Elapsed, 0)
        End If

        Dim currelapsed As Double
        Dim savedscene As clsScenes.clsScenesEntry = TryCast(dgvScenes.Rows(clickedRowIdx).DataBoundItem, clsScenes.clsScenesEntry)
        currelapsed = If(savedscene IsNot Nothing, savedscene.Elapsed, 0)

        Dim nextrowelapsed As Double
        If clickedRowIdx = endrow - 1 Then
            nextrowelapsed = 32766 ' Max value for the END row elapsed according to the XSD
        Else
            Dim _nextrow As clsScenes.clsScenesEntry = TryCast(dgvScenes.Rows(clickedRowIdx + 1).DataBoundItem, clsScenes.clsScenesEntry)
            nextrowelapsed = If(_nextrow IsNot Nothing, _nextrow.Elapsed, editorsource.Length)
        End If
        logit($"prev:{prevrowbefore.ToString} curr:{currelapsed.ToString} next:{nextrowelapsed.ToString}")

        ' Get new value from user
        Dim newElapsed As Double? = PromptForTimeString(
            $"Enter elapsed time (Format: 'ss.xx', 'mm:ss.xx', or 'mm.ss.xx'):{vbCrLf}" &
            $"Must be between {FormatToBoth(prevrowbefore)} and {FormatToBoth(nextrowelapsed)}.",
            "Edit Elapsed",
            currelapsed, ' value
            prevrowbefore, ' min value
            nextrowelapsed)  ' max value
        If newElapsed.HasValue Then
            Dim newval As Double = newElapsed.Value

            If savedscene IsNot Nothing Then
                savedscene.Elapsed = newval
                ' And save the scene in the source
                editorsource.AddScene(savedscene)

            End If
            isDirty = True
            ' The edited row may now be out of order, so the list is resorted and the edited row
            ' reselected.
            SortAndRefresh(newval)
        End If

    End Sub

    ' ****************************************************
    'w Window form events
    ' *****************************************************

    ' Helper to format seconds into both formats for the user
    Private Function FormatToBoth(totalSeconds As Double) As String
        If totalSeconds < 0 Then Return totalSeconds.ToString("0.00")

        ' Example: 125.5 gives "125.50 [02.05.50]". Negative values return only the raw form.
        Dim wholeMinutes As Integer = Math.Floor(totalSeconds / 60)
        Dim remainingSeconds As Double = totalSeconds - (wholeMinutes * 60)

        Dim rawStr As String = totalSeconds.ToString("0.00")
        Dim minStr As String = wholeMinutes.ToString("00")
        Dim secStr As String = remainingSeconds.ToString("00.00")

        Return $"{rawStr} [{minStr}.{secStr}]"
    End Function

    Private Sub form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If isDirty Then
            Dim result = MessageBox.Show("You have unsaved changes. Would you like to save them before exiting?",
                                    "Save Changes",
                                    MessageBoxButtons.YesNoCancel,
                                    MessageBoxIcon.Warning)

            Select Case result
                Case DialogResult.Yes
                    ' A failed save, such as an empty title, keeps the form open so the changes
                    ' are not lost.
                    If Not SaveCurrentData() Then
                        e.Cancel = True
                        Return
                    End If
                Case DialogResult.No
                    ' Continue to close
                Case DialogResult.Cancel
                    e.Cancel = True
                    Return
            End Select
        Else
            If MessageBox.Show("Are you sure you want to exit?", "Confirm Exit", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                e.Cancel = True
                Return
            End If
        End If

        ' The logger is stopped only when the close actually goes ahead. Every cancel path returns
        ' before this line.
        logger_Term()
    End Sub

    Private Sub form_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The logger starts first because every later step logs through it. The logit calls do
        ' nothing until it exists.
        logger_init("editor " & edittype.ToString)

        showcontrol = New clsShowControl

        logger.SetVerboseButtonState(Buttonv, False)
        ' Initially disable Save until a file is open/new entity created
        btnSaveXML.Enabled = False

        With dgvScenes
            .Enabled = False
            ' The grid stays disabled and hidden until an entity is bound, so no clicks reach it
            ' while editorsource is Nothing.
            .Hide() ' Hide it initially; BindControls will show it after DMX condition is handled.
            ' The grid is stretched to the form's client width, leaving a 15-pixel right margin.
            .Width = Me.ClientSize.Width - .Left - 15
        End With

        With DMXToolTip
            ' Standard tooltip appearance settings
            .AutoPopDelay = 5000
            .InitialDelay = 500
            .ReshowDelay = 100
            .ShowAlways = True

            ' Assign the ToolTip text to your specific controls
            .SetToolTip(tbUniverse, "Click to update")
            .SetToolTip(tbdmx, "Click to update")
            .SetToolTip(tbilda, "Click to update")
        End With

    End Sub

    Private Sub form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim continueloop As Boolean = True ' Controls the loop

        ' The prompt repeats until the user exits or a create or load succeeds. A failed load
        ' shows a warning, and a cancelled create simply prompts again.
        While continueloop
            Select Case PromptForAction(edittype.ToString, "Music Show", Me)
                Case modHelpers.eEditAction.[exit]
                    continueloop = False ' Exit the loop
                    [exit]()
                Case modHelpers.eEditAction.create
                    If NewEntity() Then
                        continueloop = False
                    End If ' Exit the loop if successful
                Case modHelpers.eEditAction.load
                    ' other enablers are defined in other events
                    If LoadXml() Then
                        continueloop = False ' Exit the loop if successful
                    Else
                        MessageBox.Show("Failed to load the selected file, or the action was cancelled.", "Load Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
            End Select
        End While

    End Sub

    Private Sub Header_Delete()

        Dim dialogresult As DialogResult = MessageBox.Show("Clear all data in this column?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If dialogresult = DialogResult.Yes Then
            ' column index is 2 + 1
            Dim index As Integer = clickedColIdx - DEV1COL + 1
            ' clear the column data from the scene list
            editorsource.ClearColumn(index)
            isDirty = True
            BindControls()
        End If
    End Sub

    Private Sub Header_Edit()
        ' Create a list that tracks the device names used for each column, if there are any assigned
        Dim header As New List(Of String)
        For index As Integer = DEV1COL To DEV12COL
            With dgvScenes.Columns(index)
                If Not .HeaderText = "" Then
                    If Not header.Contains(.HeaderText) Then header.Add(.HeaderText)
                End If
            End With
        Next
        ' Setup the list of device types used to display devices by adding or changing columns
        Dim types As List(Of clsShowControl.clsDevice.eDeviceType) = Nothing

        Select Case edittype
            Case modHelpers.eEditType.av
                types = New List(Of clsShowControl.clsDevice.eDeviceType) From {
                            clsShowControl.clsDevice.eDeviceType.FireworksVifa,
                            clsShowControl.clsDevice.eDeviceType.video,
                            clsShowControl.clsDevice.eDeviceType.FireworksAurora,
                            clsShowControl.clsDevice.eDeviceType.FireworksXMAS,
                            clsShowControl.clsDevice.eDeviceType.Helios}
            Case modHelpers.eEditType.dmx
                types = New List(Of clsShowControl.clsDevice.eDeviceType) From {
                        clsShowControl.clsDevice.eDeviceType.DMXSD,
                        clsShowControl.clsDevice.eDeviceType.DMXMovingHead}
            Case modHelpers.eEditType.fxa
                types = New List(Of clsShowControl.clsDevice.eDeviceType) From {
                        clsShowControl.clsDevice.eDeviceType.pyro,
                        clsShowControl.clsDevice.eDeviceType.DMXSD
                }
            Case modHelpers.eEditType.switch
                types = New List(Of clsShowControl.clsDevice.eDeviceType) From {
                        clsShowControl.clsDevice.eDeviceType.NutcrackerMatrix,
                        clsShowControl.clsDevice.eDeviceType.NutcrackerPanel
                }
            ' Song, scene list, single scene and show types pass no type filter.
            Case Else
                ' do nothing
        End Select
        ' Prompt the user for a device but off a header that tracks which devices are currently in the columns but may not include some assigned to this event.
        Dim col As clsShowControl.clsDevice = Device(showcontrol.showsupport.DeviceFiles, header, types)
        If col IsNot Nothing AndAlso Not String.IsNullOrEmpty(col.DeviceName) Then
            Dim index As Integer = clickedColIdx - DEV1COL + 1
            ' Set the column to the device name selected
            editorsource.SetColumnDeviceName(index, col.DeviceName)
            logit("Set column " & index & " to " & col.DeviceName)
            isDirty = True
            ' Rebind the controls to show the updated column
            BindControls()

            ' Apply only the width auto-fit to the column that was added or modified.
            If clickedColIdx < dgvScenes.Columns.Count Then
                ' BindControls rebuilt every column, so only the changed column is re-fitted here.
                dgvScenes.AutoResizeColumn(clickedColIdx, DataGridViewAutoSizeColumnMode.ColumnHeader)
            End If
        End If
    End Sub

    ' Returns True if the entity is a configuration (AV, DMX, Helios, show or switch)
    Private Function IsMasterEditType(type As modHelpers.eEditType) As Boolean
        Select Case type
            Case modHelpers.eEditType.av,
                         modHelpers.eEditType.dmx,
                         modHelpers.eEditType.fxa,
                         modHelpers.eEditType.show,
                         modHelpers.eEditType.switch
                Return True
            Case Else
                Return False
        End Select

    End Function

    Private Sub LengthBinding_Format(ByVal sender As Object, ByVal e As ConvertEventArgs)
        If e.Value IsNot Nothing AndAlso TypeOf e.Value Is Double Then
            Dim val As String
            clsMusicShow.ShowTime(CDbl(e.Value), val)
            e.Value = val
        End If
    End Sub

    Private Sub LengthBinding_Parse(ByVal sender As Object, ByVal e As ConvertEventArgs)
        If e.Value IsNot Nothing Then
            Dim val As Double
            ' Accepts "m:ss.xx" or raw seconds, the same rules as the prompts.
            If TryParseTime(e.Value.ToString(), val) Then
                e.Value = val
            Else
                ' Text that cannot be parsed is stored as length 0 rather than rejected.
                e.Value = 0.0
            End If
        End If
    End Sub

    ' *****LOADING*****
    Private Function LoadXml() As Boolean
        ' 'mWrapper would be defined as a base class (e.g. ConfigWrapper(Of T As djslBase))
        ShowLoading(True)
        ' Declare the wrapper as the non-generic interface
        Dim mWrapper As modWrappers.IEditorSource = Nothing
        Try

            Select Case edittype
                Case modHelpers.eEditType.song
                    logit("Loading Song XML...", djslMessage.eSeverity.Debug)
                    Dim msong As clsSong = clsShowSupport.Current.GetSong("", Nothing)
                    logit("Song loaded...", djslMessage.eSeverity.Debug)
                    ' A wrapper is made only for a loaded entity. A cancelled or failed load
                    ' leaves mWrapper Nothing and the method returns False.
                    If msong.IsLoaded Then
                        mWrapper = New SongWrapper(msong)
                    End If
                Case modHelpers.eEditType.scenelist
                    Dim mcuelist As clsSceneList = clsShowSupport.Current.GetSceneList("", Nothing)
                    If mcuelist.IsLoaded Then
                        mWrapper = New SceneListWrapper(mcuelist)
                    End If
                Case modHelpers.eEditType.singlescene
                    Dim mscene As clsScene = clsShowSupport.Current.GetScene("", Nothing)
                    If mscene.IsLoaded Then
                        mWrapper = New SingleSceneWrapper(mscene)
                    End If
                    ' The config wrappers are of type configwrapper(Of T:djslBase)  
                    ' Setting the mwrapper to the defined interface makes the code cleaner and more scalable.
                Case modHelpers.eEditType.dmx
                    Dim mConfig As clsDMXConfig = clsShowSupport.Current.GetDMXConfig("", Nothing)
                    If mConfig.IsLoaded Then
                        mWrapper = New modWrappers.ConfigWrapper(Of clsDMXConfig)(mConfig, modHelpers.eEditType.dmx)
                    End If
                Case modHelpers.eEditType.fxa
                    Dim mConfig As clsHeliosConfig = clsShowSupport.Current.GetHeliosConfig("", Nothing)
                    If mConfig.IsLoaded Then
                        mWrapper = New modWrappers.ConfigWrapper(Of clsHeliosConfig)(mConfig, modHelpers.eEditType.fxa)
                    End If
                Case modHelpers.eEditType.switch
                    Dim mConfig As clsSwitchConfig = clsShowSupport.Current.GetSwitchConfig("", Nothing)
                    If mConfig.IsLoaded Then
                        mWrapper = New modWrappers.ConfigWrapper(Of clsSwitchConfig)(mConfig, modHelpers.eEditType.switch)
                    End If
                Case modHelpers.eEditType.show
                    Dim mConfig As clsShowConfig = clsShowSupport.Current.GetShowConfig("", Nothing)
                    If mConfig.IsLoaded Then
                        mWrapper = New modWrappers.ConfigWrapper(Of clsShowConfig)(mConfig, modHelpers.eEditType.show)
                    End If
                Case modHelpers.eEditType.av
                    Dim mConfig As clsAVConfig = clsShowSupport.Current.GetAVConfig("", Nothing)
                    If mConfig.IsLoaded Then
                        mWrapper = New modWrappers.ConfigWrapper(Of clsAVConfig)(mConfig, modHelpers.eEditType.av)
                    End If
                Case Else
            End Select
        Catch ex As Exception
            ' Load errors are logged and swallowed. The caller only sees False.
            logit($"Error during XML Load:  {ex.Message}", djslMessage.eSeverity.infoalways)
        Finally
            ' The label is hidden even when loading throws.
            ShowLoading(False)  ' Hide the loading label
        End Try

        If mWrapper IsNot Nothing Then
            editorsource = mWrapper
            BindControls()
            ' Cleared after binding so a freshly loaded file starts unchanged.
            isDirty = False
            Return True
        End If
        Return False

    End Function

    Private Function NewEntity() As Boolean

        Dim result As modHelpers.EntityPromptResult = PromptForEntity(edittype, showcontrol, Me)

        If result.Action = DialogResult.OK Then
            ' Create a new entity based on the edit type
            Select Case edittype
                Case modHelpers.eEditType.song
                    editorsource = New SongWrapper(New clsSong)
                Case modHelpers.eEditType.scenelist
                    editorsource = New SceneListWrapper(New clsSceneList)
                Case modHelpers.eEditType.singlescene
                    editorsource = New SingleSceneWrapper(New clsScene)
                Case modHelpers.eEditType.dmx
                    editorsource = New ConfigWrapper(Of clsDMXConfig)(New clsDMXConfig, modHelpers.eEditType.dmx)
                Case modHelpers.eEditType.fxa
                    editorsource = New ConfigWrapper(Of clsHeliosConfig)(New clsHeliosConfig, modHelpers.eEditType.fxa)
                Case modHelpers.eEditType.switch
                    editorsource = New ConfigWrapper(Of clsSwitchConfig)(New clsSwitchConfig, modHelpers.eEditType.switch)
                Case modHelpers.eEditType.show
                    editorsource = New ConfigWrapper(Of clsShowConfig)(New clsShowConfig, modHelpers.eEditType.show)
                Case modHelpers.eEditType.av
                    editorsource = New ConfigWrapper(Of clsAVConfig)(New clsAVConfig, modHelpers.eEditType.av)
            End Select
            ' A new entity counts as unsaved at once, so closing asks to save it.
            editorsource.CreateNew(result.Title, result.Length)
            logit(editorsource.Status)
            ' Populate the form with default data
            BindControls()
            ' Set after BindControls, which clears nothing, but would otherwise leave the flag as
            ' initialization left it.
            isDirty = True
            Return True
        End If
        Return False
    End Function

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Check for the Enter key
        If keyData = Keys.Enter Then
            ' Check if the grid is actually in edit mode
            If dgvScenes.IsCurrentCellInEditMode Then
                ' Ensure we are only allowing this for the Notes column
                ' Assuming Notes is column index 1:
                If dgvScenes.CurrentCell.ColumnIndex = NOTESCOL AndAlso Not IsMasterEditType(edittype) Then

                    ' Get the TextBox control currently active in the grid
                    Dim tb As TextBox = TryCast(dgvScenes.EditingControl, TextBox)


                    If tb IsNot Nothing Then
                        ' Insert the newline at the current cursor position
                        Dim currentPosition As Integer = tb.SelectionStart
                        tb.Text = tb.Text.Insert(currentPosition, vbCrLf)
                        ' The caret moves past the inserted CR/LF pair, so typing continues on the
                        ' new line.
                        tb.SelectionStart = currentPosition + vbCrLf.Length

                        ' Returning True tells the system the key was handled, 
                        ' preventing the Enter key from committing the edit.
                        Return True
                    End If
                End If
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Function PromptForTimeString(promptText As String, title As String, defaultValue As Double, minVal As Double, maxVal As Double) As Double?
        Using promptForm As New Form
            With promptForm
                .Width = 380
                .Height = 180
                .FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
                .Text = title
                .StartPosition = FormStartPosition.CenterParent
                .MaximizeBox = False
                .MinimizeBox = False
            End With

            Dim txtLabel As New Label() With {.Left = 20, .Top = 15, .Width = 340, .Height = 35, .Text = promptText}
            Dim txtInput As New TextBox() With {.Left = 20, .Top = 55, .Width = 320}
            clsMusicShow.ShowTime(defaultValue, txtInput.Text)

            Dim btnOK As New Button() With {.Text = "OK", .Left = 160, .Top = 95, .Width = 85, .DialogResult = DialogResult.OK}
            Dim btnCancel As New Button() With {.Text = "Cancel", .Left = 255, .Top = 95, .Width = 85, .DialogResult = DialogResult.Cancel}

            promptForm.Controls.Add(txtLabel)
            promptForm.Controls.Add(txtInput)
            promptForm.Controls.Add(btnOK)
            promptForm.Controls.Add(btnCancel)
            promptForm.AcceptButton = btnOK
            promptForm.CancelButton = btnCancel

            ' Validation logic
            AddHandler promptForm.FormClosing, Sub(senderObj, eArgs)
                                                   If promptForm.DialogResult = DialogResult.OK Then
                                                       Dim tempSeconds As Double
                                                       ' Validate format
                                                       If Not TryParseTime(txtInput.Text, tempSeconds) Then
                                                           MessageBox.Show("Please enter a valid time format: 'mm:ss.xx' or raw 'sss.xx'.", "Format Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                           ' Cancelling FormClosing keeps the dialog open, so
                                                           ' the user can correct the value without losing the
                                                           ' typed text.
                                                           eArgs.Cancel = True
                                                       ElseIf tempSeconds <= minVal OrElse tempSeconds >= maxVal Then
                                                           Dim minStr As String
                                                           Dim maxStr As String
                                                           clsMusicShow.ShowTime(minVal, minStr)
                                                           clsMusicShow.ShowTime(maxVal, maxStr)
                                                           MessageBox.Show($"Value must be strictly between {minStr} and {maxStr}.", "Range Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                           eArgs.Cancel = True
                                                       End If
                                                   End If
                                               End Sub

            If promptForm.ShowDialog(Me) = DialogResult.OK Then
                Dim result As Double
                ' The text is parsed again after the dialog closes. It returns Nothing (no value)
                ' on Cancel or when the parse fails.
                If TryParseTime(txtInput.Text, result) Then Return result
            End If
        End Using
        Return Nothing
    End Function

    Private Sub RowAdjust_Song()
        logit($"adjustlength_song called")

        ' We allow resetting to 30 seconds (minimum effective value for the DMX playlist looping)

        ' Get the new song length in seconds from the user
        Dim newLength As Double? = PromptForTimeString(
            "Enter new song length (Format: 'mm:ss.xx' or 'sss.xx'):",
            "Adjust Song Length",
            editorsource.Length,
            30,
            3600)

        If newLength IsNot Nothing Then
            ' The length must lie strictly between 30 and 3600 seconds. Entering the current
            ' length changes nothing.
            Dim newval As Double = newLength
            logit($"New length entered: {newval.ToString}")
            If newval = editorsource.Length Then
                MessageBox.Show("Entered length is the same as current length. No changes made.", "No Change", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            Else
                ' Rebinding is needed because the source may change rows when the length is
                ' adjusted.
                editorsource.AdjustLength(newval)
                isDirty = True
                BindControls()
            End If
        End If
    End Sub

    Private Sub RowDelete()
        Dim selectedscene As clsScenes.clsScenesEntry = CType(dgvScenes.Rows(clickedRowIdx).DataBoundItem, clsScenes.clsScenesEntry)
        If selectedscene IsNot Nothing Then
            ' The scene is removed from both the grid list and the source, keyed by its elapsed
            ' time. The source is then written to file at once under the current title.
            bindinglist.Remove(selectedscene)
            editorsource.RemoveScene(selectedscene.Elapsed)
            editorsource.Save(tbTitle.Text)
            isDirty = True
            logit("Deleted scene at " & selectedscene.ElapsedDisplay)
        End If
    End Sub

    Private Sub RowInsert_SceneList()
        Dim newentry As New clsScenes.clsScenesEntry
        With newentry
            ' The new step number is one past the current highest. Elapsed 1, 2, 5 gives 6, and an
            ' empty list gives 1.
            .Elapsed = If(bindinglist.Count > 0, bindinglist.Max(Function(s) s.Elapsed) + 1, 1)
        End With

        bindinglist.Add(newentry)
        isDirty = True
    End Sub

    Private Sub RowInsert_Song()
        logit($"Rowinsert called for row {clickedRowIdx.ToString}")

        Dim prevElapsed As Double
        Dim nextElapsed As Double
        Dim newElapsed As Double

        ' Determine the effective "before" elapsed time for ALLOWED INSERTION BOUNDARIES

        ' Start row insertion boundary is: 0 for start row or the selected elapsed value for others.
        If clickedRowIdx = startrow Then
            prevElapsed = 0
        Else
            Dim prevScene As clsScenes.clsScenesEntry = TryCast(dgvScenes.Rows(clickedRowIdx).DataBoundItem, clsScenes.clsScenesEntry)
            prevElapsed = If(prevScene IsNot Nothing, prevScene.Elapsed, 0)
        End If

        ' Determine the effective "after" elapsed time for ALLOWED INSERTION BOUNDARIES
        Dim nextscene As clsScenes.clsScenesEntry = TryCast(dgvScenes.Rows(clickedRowIdx + 1).DataBoundItem, clsScenes.clsScenesEntry)
        ' The END row's elapsed is not a usable bound, so song length is the upper limit. An
        ' unbound next row also falls back to length.
        If nextscene IsNot Nothing AndAlso nextscene.ElapsedDisplay.StartsWith("END") Then
            nextElapsed = editorsource.Length
        Else
            nextElapsed = If(nextscene IsNot Nothing, nextscene.Elapsed, editorsource.Length)
        End If

        ' Calculate insertion point (midpoint between before and after + the startrow default, 
        '   rounded to 0.25s AwayFromZero 
        newElapsed = Math.Round(((prevElapsed + ((nextElapsed - prevElapsed) / 2)) * 4), MidpointRounding.AwayFromZero) / 4

        ' Exit if it does not make the steps required of the music show software
        If newElapsed <= prevElapsed OrElse newElapsed >= nextElapsed Then
            MessageBox.Show($"Cannot insert scene.{vbCrLf}There is not enough space between {FormatToBoth(prevElapsed)} and {FormatToBoth(nextElapsed)} to fit a 0.25 step.", "Interval Too Small", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        logit($"elapsed value: {prevElapsed.ToString} insert value:{newElapsed.ToString}")
        ' Get new value from user
        Dim userElapsed As Double? = PromptForTimeString(
                $"Enter elapsed time (Format: 'ss.xx', 'mm:ss.xx', or 'mm.ss.xx'):{vbCrLf}" &
                $"Must be between {FormatToBoth(prevElapsed)} and {FormatToBoth(nextElapsed)}.",
                "Insert Elapsed",
                newElapsed,
                prevElapsed,
                nextElapsed)


        ' Use inserted value as long as it is within the allowable boundaries
        If userElapsed.HasValue Then
            Dim userval As Double = userElapsed.Value
            Dim newScene As New clsScenes.clsScenesEntry With {.Elapsed = userval}

            ' Add to the show object
            editorsource.AddScene(newScene)

            ' Add to DataGridView binding list first so the grid updates immediately
            bindinglist.Add(newScene)
            isDirty = True
            ' Then sort and refresh the binding list to maintain sort order (raises ListChanged)
            SortAndRefresh(userval)

        End If
    End Sub

    Private Function SaveCurrentData() As Boolean
        ' An empty title blocks the save and returns False. form_Closing uses that result to keep
        ' the form open.
        If tbTitle.Text.Trim = "" Then
            MessageBox.Show("Please enter a Title before saving.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        editorsource.Title = tbTitle.Text.Trim

        If editorsource.IsDMX Then
            Dim _u As Integer
            ' A non-numeric universe keeps the previously stored value.
            If Integer.TryParse(tbUniverse.Text, _u) Then
                editorsource.Universe = _u
            End If
            editorsource.OpenDMX = tbdmx.Text.Trim
            editorsource.ILDADefault = tbilda.Text.Trim
        End If
        editorsource.Save(tbTitle.Text.Trim)
        tbfile.Text = editorsource.File
        isDirty = False
        Return True
    End Function

    Public Sub SetupEditor(mode As modHelpers.eEditType, Optional filePath As String = "")
        ' form_Load names the logger from this value and form_Shown prompts by it, so call this
        ' before the form is shown.
        Me.edittype = mode

        ' Set the Form Title based on the mode
        Select Case mode
            Case modHelpers.eEditType.song : Me.Text = "Song Editor"
            Case modHelpers.eEditType.scenelist : Me.Text = "SceneList Editor"
            Case modHelpers.eEditType.singlescene : Me.Text = "Scene Editor"
            Case modHelpers.eEditType.dmx : Me.Text = "DMX Config Editor"
            Case modHelpers.eEditType.fxa : Me.Text = "Helios Config Editor"
            Case modHelpers.eEditType.switch : Me.Text = "Switch Config Editor"
            Case modHelpers.eEditType.show : Me.Text = "Show Config Editor"
            Case modHelpers.eEditType.av : Me.Text = "AV Config Editor"
        End Select
    End Sub

    Private Sub ShowLoading(show As Boolean)
        If show Then
            ' Create/Show Label
            If loadingLabel Is Nothing Then
                ' The label is built once and reused. Only its position and visibility change per
                ' call.
                loadingLabel = New Windows.Forms.Label()
                loadingLabel.Text = "Loading XML File, please wait..."
                loadingLabel.Font = New Font(Me.Font.FontFamily, 12, FontStyle.Bold)
                loadingLabel.TextAlign = ContentAlignment.MiddleCenter
                loadingLabel.BackColor = Color.LightGoldenrodYellow
                loadingLabel.ForeColor = Color.DarkSlateGray
                loadingLabel.BorderStyle = BorderStyle.FixedSingle
                loadingLabel.Size = New Size(300, 80)
            End If

            ' Center it on the form
            loadingLabel.Left = (Me.ClientSize.Width - loadingLabel.Width) \ 2
            loadingLabel.Top = (Me.ClientSize.Height - loadingLabel.Height) \ 2

            If Not Me.Controls.Contains(loadingLabel) Then
                Me.Controls.Add(loadingLabel)
            End If
            loadingLabel.Visible = True
            loadingLabel.BringToFront()
            ' Forces an immediate paint. The load runs on the UI thread and would otherwise block
            ' the label from appearing.
            loadingLabel.Update()
            Me.Update()
        Else
            If loadingLabel IsNot Nothing Then
                loadingLabel.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' -99 is the sentinel for "select nothing". Any other value selects the first row whose
    ''' Elapsed equals it exactly.
    ''' </summary>
    Private Sub SortAndRefresh(Optional selectElapsed As Double = -99)
        If bindinglist IsNot Nothing Then
            ' 1. Get the sorted list from your datasource
            Dim sortedScenes = bindinglist.OrderBy(Function(s) s.Elapsed).ToList()

            ' 2. Clear the binding list WITHOUT the DataGridView detaching or collapsing
            bindinglist.RaiseListChangedEvents = False
            bindinglist.Clear()

            ' 3. Add the sorted items back into the same list instance
            For Each scene In sortedScenes
                bindinglist.Add(scene)
            Next
            bindinglist.RaiseListChangedEvents = True

            ' 4. Tell the DGV to instantly scan the list and redraw the rows in sorted order
            bindingsource.ResetBindings(False)

            ' 5. Add inserted scene back in to its correct position and set mouse position
            If selectElapsed <> -99 Then

                For Each row As DataGridViewRow In dgvScenes.Rows
                    ' Exact Double comparison. The value must be the very number that was stored,
                    ' not one that was reformatted and reparsed.
                    If (CType(row.DataBoundItem, clsScenes.clsScenesEntry)).Elapsed = selectElapsed Then
                        dgvScenes.CurrentCell = row.Cells(0)
                        row.Selected = True
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub Status()
        logger.Request_FlowerBox(My.Application.Info.AssemblyName, "--Status--", djslMessage.eSeverity.Verbose, False)
        Dim msg As New djslStack
        msg.PushStatus("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", 21)
        If edittype = modHelpers.eEditType.song Then
            ' The markers are refreshed so the reported rows match the current grid.
            BindMap()
            msg.PushSep("rows")
            msg.PushStatus("pre", prerow, 21)
            msg.PushStatus("start delay", startdelayrow, 21)
            msg.PushStatus("start", startrow, 21)
            msg.PushStatus("end", endrow, 21)
            msg.PushStatus("end delay", enddelayrow, 21)
            msg.PushStatus("post", postrow, 21)
        End If
        If editorsource IsNot Nothing Then
            msg.Push(editorsource.Status, djslMessage.eSeverity.Verbose)
        End If
        If logger IsNot Nothing Then
            msg.Push(logger.Status, djslMessage.eSeverity.Verbose)
        End If
        logit(msg)
    End Sub

    Private Sub tbdmx_Click(sender As Object, e As EventArgs) Handles tbdmx.Click
        Dim newDmxPath As String = showcontrol.showsupport.OpenDMXEntry(False, Nothing).File
        ' Marks dirty only when the picked path differs from the one shown.
        If newDmxPath <> tbdmx.Text Then
            tbdmx.Text = newDmxPath
            editorsource.OpenDMX = newDmxPath
            isDirty = True
        End If
    End Sub

    Private Sub tbilda_Click(sender As Object, e As EventArgs) Handles tbilda.Click
        Dim newDmxDevice = DMXSDDevice(showcontrol.showsupport.DeviceFiles).DeviceName
        ' Marks dirty only when a different device is picked.
        If newDmxDevice <> tbilda.Text Then
            tbilda.Text = newDmxDevice
            editorsource.ILDADefault = newDmxDevice
            isDirty = True
        End If
    End Sub

    Private Sub tblength_TextChanged(sender As Object, e As EventArgs) Handles tblength.TextChanged
        ' Handled by binding in BindControls. Mark dirty only after initialization.
        If Not isInitializing Then isDirty = True
    End Sub

    Private Sub tbNote_TextChanged(sender As Object, e As EventArgs) Handles tbNote.TextChanged
        ' Handled by binding in BindControls. Mark dirty only after initialization.
        If Not isInitializing Then isDirty = True
    End Sub

    Private Sub tbTitle_TextChanged(sender As Object, e As EventArgs) Handles tbTitle.TextChanged
        ' Handled by binding in BindControls. Mark dirty only after initialization.
        If Not isInitializing Then isDirty = True
    End Sub

    Private Sub tbuniverse_Click(sender As Object, e As EventArgs) Handles tbUniverse.Click
        Dim newUniverse As String = showcontrol.showsupport.ENTTECUniverse(False, Nothing).File
        ' Marks dirty only when the universe changed.
        If newUniverse <> tbUniverse.Text Then
            tbUniverse.Text = newUniverse
            editorsource.Universe = CInt(newUniverse)
            isDirty = True
        End If
    End Sub

    ' Manual tracking for controls where SourceUpdateMode.OnPropertyChanged isn't feasible
    Private Sub TextboxDmx_Changed(sender As Object, e As EventArgs)
        If isInitializing Then Return

        ' For now we'll sync directly to the model as you type in the textboxes help.
        isDirty = True
        If editorsource IsNot Nothing AndAlso editorsource.IsDMX Then
            If sender Is tbUniverse Then
                Dim _u As Integer
                If Integer.TryParse(tbUniverse.Text, _u) Then editorsource.Universe = _u
            ElseIf sender Is tbdmx Then
                editorsource.OpenDMX = tbdmx.Text
            ElseIf sender Is tbilda Then
                editorsource.ILDADefault = tbilda.Text
            End If
        End If
    End Sub
    Private Function TryParseTime(input As String, ByRef seconds As Double) As Boolean
        input = input.Trim()
        If String.IsNullOrEmpty(input) Then Return False

        ' Exactly one colon is allowed. For example, "2:05.5" gives 2*60 + 5.5 = 125.5, while
        ' "1:2:3" returns False. Without a colon, the whole text is read as seconds.
        If input.Contains(":"c) Then
            ' Handles "mm:ss" formats (splitting on COLON handles the [mm:ss] format AND the mm:ss default case)
            Dim parts() As String = input.Split(":"c)
            Dim _min, _sec As Double
            If parts.Length = 2 AndAlso Double.TryParse(parts(0), _min) AndAlso Double.TryParse(parts(1), _sec) Then
                seconds = (_min * 60) + _sec
                Return True
            End If
        ElseIf Double.TryParse(input, seconds) Then
            ' Handles raw "sss.xx" format
            ' No further processing needed.
            Return True
        End If
        Return False
    End Function

    Private Sub [exit]()

        ' closing the form will call formclosing, which checks for unsaved changes
        Me.Close()

    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp("SceneEditor", "")
    End Sub

    Private Sub Buttonsaveas_Click(sender As Object, e As EventArgs) Handles Buttonsaveas.Click
        Dim result As modHelpers.EntityPromptResult = PromptForTitle(edittype, showcontrol, Me)

        If result.Action = DialogResult.OK Then
            ' The title binding pushes this text to the source before the save.
            tbTitle.Text = result.Title
            ' Save the current data with the new title
            SaveCurrentData()

        End If
    End Sub

    Private Sub btnSaveXML_Click(sender As Object, e As EventArgs) Handles btnSaveXML.Click
        SaveCurrentData()

    End Sub

    Private Sub ButtonEnd_Click(sender As Object, e As EventArgs) Handles ButtonEnd.Click

        Me.Close()

    End Sub
End Class
