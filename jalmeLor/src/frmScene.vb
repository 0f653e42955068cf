' Provides a single editor form for songs, scene lists, scenes and several device configuration
' types, where the entry type set by SetupEditor decides the caption, the grid columns, the
' context menus and which repository prompt loads or creates the data. After the form is shown,
' the user chooses to create, load or exit; a wrapper implementing IEditorSource is then kept in
' editorsource, and BindControls binds the text boxes and a fixed 14-column DataGridView to it.
' Right-clicks store the clicked row and column in shared fields, build a context menu, and the
' menu handlers read those fields to edit the source, set isDirty and rebind. Closing checks
' isDirty, offers to save, and shuts down the logger and the global exception handlers that
' form_Load installed.
Imports System.ComponentModel
Imports System.Threading
Imports cyvoVan
Imports ixdevio
Imports lorvitroMessage = ixdevio.lorvitroMessages.lorvitroMessage

Public Class frmScene

    ''' <summary>
    ''' Grid layout constants: ROWCOL is the row index DataGridView reports for a column-header
    ''' click, column 0 shows elapsed time or the step number, column 1 shows notes or the name, and
    ''' columns 2 to 13 hold the twelve device slots. A grid column maps to a slot through col -
    ''' DEV1COL + 1, so grid column 2 is slot 1 and column 13 is slot 12.
    ''' </summary>
    Private Const ROWCOL As Integer = -1
    Private Const ELAPSEDCOL As Integer = 0
    Private Const NOTESCOL As Integer = 1
    Private Const DEVCOLS As Integer = 12
    Private Const DEV1COL As Integer = 2
    Private Const DEV12COL As Integer = 13

    ''' <summary>
    ''' Application.ThreadException event handler, registered in logger_init and removed in
    ''' logger_Term; it passes the exception on for logging and process exit.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        ' Handle exceptions on the UI thread (WinForms)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        ' Handle unhandled exceptions on other threads
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        ' ExceptionObject can be an object that is not an Exception, in which case TryCast yields
        ' Nothing and a generic Exception is built so the logging below still has a message and a
        ' stack trace property to read.
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Writes the message and stack trace to the logger and saves the pending messages at once,
    ''' because Environment.Exit ends the process right away with exit code 1. When logger is
    ''' Nothing nothing is logged, but the process still exits.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        ' Log the exception using the central logger
        Dim messageString = $"Unhandled Exception ({context}): {ex.Message}"
        If logger IsNot Nothing Then
            logger.Logit(messageString, lorvitroMessage.eSeverity.msError)
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessage.eSeverity.msError)

            ' Attempt to save all pending messages immediately
            logger.Save_Messages()
        End If

        ' Exit the application
        ' For production, you'd want this to be less abrupt.
        Environment.Exit(1)
    End Sub

#Region "logging support"
    Public WithEvents logger As lorvitroClient_Log
    ''' <summary>
    ''' Installs both global exception handlers before creating the logger, then creates the logger
    ''' with this form as owner and flushes the events queued at startup. form_Load calls this, and
    ''' logger_Term undoes the handler registration on close.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "",
                       Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal,
                       Optional realtimelogging As Boolean = False)
        ' Exceptions on the UI thread arrive through Application.ThreadException, while exceptions
        ' on other threads come through AppDomain.UnhandledException below; both end in
        ' Process_Global_Exception.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler

        ' Handler for exceptions on non-UI threads (e.g., the MonitorThread, Timers, Tasks)
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        ' logger is declared WithEvents, so this assignment also connects any event handlers that
        ' use the Handles clause on logger.
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub

    ''' <summary>
    ''' Logs before shutdown so the message still reaches the logger, then detaches the handlers so
    ''' a late exception cannot reach a logger that is shutting down; any failure in Term is
    ''' discarded so closing the form continues.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger")
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception
            ' swallow
        End Try
    End Sub

    ''' <summary>
    ''' All three logit overloads do nothing while logger is Nothing, so they can be called before
    ''' form_Load or after a failed init without a check at the call site.
    ''' </summary>
    Public Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If
    End Sub

    Public Sub logit(message As String, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, severity, responsereq)
        End If
    End Sub

    Public Sub logit(stack As lorvitroMessages, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.msInfo)
        If stack Is Nothing Then Exit Sub
        If logger IsNot Nothing Then logger.Logit(stack, severity)
    End Sub
#End Region
    ''' <summary>
    ''' Editing mode set by SetupEditor; nearly every branch in the form switches on it, so it has
    ''' to be set before the form loads.
    ''' </summary>
    Private entrytype As ShowRepository.eEntryType
    Private showentry As ShowRepository.ShowEntry
    Private dgvscenessize As New Size(1030, 310)
    ''' <summary>
    ''' The list the grid shows through sceneBindingSource; the context menu handlers index it with
    ''' the grid row number, which works because the grid is bound to it directly in the same order.
    ''' </summary>
    Private sceneBindingList As BindingList(Of Scenes.ScenesEntry)
    Private sceneBindingSource As BindingSource
    Private editorsource As IEditorSource
    ''' <summary>
    ''' Set by every edit and by new entries, cleared after a load or a successful save;
    ''' form_Closing reads it to decide whether to offer saving.
    ''' </summary>
    Private isDirty As Boolean = False
    ''' <summary>
    ''' True while BindControls runs, so the TextChanged handlers ignore the text changes caused by
    ''' data binding and do not mark the entry dirty.
    ''' </summary>
    Private isInitializing As Boolean = False
    Private isInternalUpdate As Boolean = False
    Private loadingLabel As Label
    Private cmsDelayCell As New ContextMenuStrip()
    Private WithEvents cmsDeviceCell As New ContextMenuStrip()
    Private WithEvents cmsDeviceHeader As New ContextMenuStrip()
    Private WithEvents cmsElapsedCell As New ContextMenuStrip()
    ''' <summary>
    ''' The right-click position stored by dgvScenes_CellMouseClick; the menu handlers take no
    ''' parameters and read these two fields to find their target cell.
    ''' </summary>
    Private clickedColIdx As Integer = -1 ' Used to store the column index for context menu actions
    Private clickedRowIdx As Integer = -1 ' Used to store the row index for context menu actions
    Private currentShowConfig As ShowConfig

#Region "Entity-specific Event Rows"
    ''' <summary>
    ''' Row indices of the song marker rows, found by BindMap. -16 means that no row was found; it
    ''' can never equal a real row index or the header's -1, so the comparisons in the click and
    ''' menu code fail for markers that do not exist.
    ''' </summary>
    Private prerow As Integer
    Private startdelayrow As Integer = -16 ' Start delay row index
    Private startrow As Integer
    Private endrow As Integer
    Private enddelayrow As Integer = -16 ' End delay row index
    Private postrow As Integer
#End Region

#Region "form control setup"

    ''' <summary>
    ''' Builds the grid column for device slot index (1 to 12), bound to the property named
    ''' DeviceCue&lt;index&gt;Display, so slot 3 reads DeviceCue3Display. Whether a device name is
    ''' set for the slot decides the header text, and an empty header later suppresses the cell menu
    ''' for that column.
    ''' </summary>
    Private Function BindCol(index As Integer) As DataGridViewTextBoxColumn
        Dim result As New DataGridViewTextBoxColumn()
        Dim devname As String = editorsource.GetColumnDeviceName(index)
        Dim aDevice As Device
        If Not String.IsNullOrEmpty(devname) Then
            aDevice = ShowRepository.Current.GetDevice(editorsource.GetColumnDeviceName(index), False)
        Else
            aDevice = Nothing
        End If

        With result
            'Dont use .name, ever, consumes gazillabytes of memory in combination with the datasource etc...
            .DataPropertyName = "DeviceCue" & index.ToString & "Display"
            ' Header order: the repository device's EntityName, otherwise the raw name stored for
            ' the column, otherwise empty when no device is assigned.
            If aDevice IsNot Nothing AndAlso Not String.IsNullOrEmpty(aDevice.EntityName) Then
                .HeaderText = aDevice.EntityName
            ElseIf Not String.IsNullOrEmpty(devname) Then
                .HeaderText = devname
            Else
                .HeaderText = String.Empty
            End If
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .DefaultCellStyle.BackColor = Color.LightYellow
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            .MinimumWidth = 85
        End With
        Return result
    End Function

    ''' <summary>
    ''' Rebuilds the whole editor view from editorsource: text box bindings, the optional length
    ''' binding, and the grid columns and data source, keeping the current cell and scroll position
    ''' where they still fit. Every edit handler calls it after changing the source so the cells
    ''' show the new values. Does nothing when no entry is loaded.
    ''' </summary>
    Private Sub BindControls()
        If editorsource Is Nothing Then Exit Sub
        ' Cleared again at the end of this method; between these points the TextChanged handlers
        ' skip setting isDirty.
        isInitializing = True
        tbfile.Text = If(String.IsNullOrEmpty(editorsource.File), "not saved yet", editorsource.File)

        ' Songs and scene lists have a length and allow the grid to add and delete rows; scenes
        ' and the five config types have neither, so the length box is hidden and row add/delete
        ' is turned off below.
        Dim hastime As Boolean = entrytype <> ShowRepository.eEntryType.scene AndAlso Not IsConfigEditType()

        tblength.Visible = hastime
        lblength.Visible = hastime

        ' The Helios group box is shown only for show configs, and its check box writes straight
        ' into the ShowConfig object instead of through a binding.
        If entrytype = ShowRepository.eEntryType.showconfig Then
            Dim aShowConfig As ShowConfig = DirectCast(editorsource.BaseObject, ShowConfig)
            cbhelios.Checked = aShowConfig.HeliosSupport
            With gbshow
                .Location = New Point(665, 10)
                .Visible = True
            End With
        Else
            gbshow.Visible = False
        End If

        'Binding Sources
        With dgvScenes
            .Show()
            .Enabled = True
            .BringToFront()
        End With

        ' Existing bindings are cleared first because this method runs again after each edit, and
        ' adding a second binding to the same Text property throws.
        tbTitle.DataBindings.Clear()
        tbNote.DataBindings.Clear()
        tblength.DataBindings.Clear()

        tbTitle.DataBindings.Add("Text", editorsource, "Title", False, DataSourceUpdateMode.OnPropertyChanged)
        tbNote.DataBindings.Add("Text", editorsource, "Note", False, DataSourceUpdateMode.OnPropertyChanged)

        'next level of info
        If hastime Then
            ' Only songs format the length as a time string and parse it back through the
            ' Format/Parse handlers; the other types bind the raw value.
            If entrytype = ShowRepository.eEntryType.song Then
                'convert to and from datatime on song / createitemtype
                Dim binder As New Binding("Text", editorsource, "Length", True, DataSourceUpdateMode.OnPropertyChanged)
                AddHandler binder.Format, AddressOf LengthBinding_Format
                AddHandler binder.Parse, AddressOf LengthBinding_Parse
                tblength.DataBindings.Add(binder) 'Text
            Else
                tblength.DataBindings.Add("Text", editorsource, "Length", False, DataSourceUpdateMode.OnPropertyChanged)
            End If
        End If

        'save datagridview information
        Dim currrow As Integer = -1
        Dim currcol As Integer = -1
        ' This local startrow holds the first visible row index for restoring the scroll position;
        ' it shadows the field of the same name, which this method leaves unchanged.
        Dim startrow As Integer = -1
        If dgvScenes.CurrentCell IsNot Nothing Then
            currrow = dgvScenes.CurrentCell.RowIndex
            currcol = dgvScenes.CurrentCell.ColumnIndex
            startrow = dgvScenes.FirstDisplayedScrollingRowIndex
        End If

        ' The binding source is created once and kept, and only its DataSource is swapped for the
        ' fresh list from the editor source.
        sceneBindingList = editorsource.GetScenes
        If sceneBindingSource Is Nothing Then sceneBindingSource = New BindingSource()
        sceneBindingSource.DataSource = sceneBindingList

        Dim elapsedcol As New DataGridViewTextBoxColumn
        With elapsedcol

            .DataPropertyName = "ElapsedDisplay"
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .Width = 20
            ' Songs show the formatted ElapsedDisplay under "Elapsed", scene lists and config
            ' types show the raw Elapsed number as a step "#", and scenes hide the column; DMXCue
            ' and Helios keep the ElapsedDisplay binding set above.
            Select Case entrytype
                Case ShowRepository.eEntryType.song
                    .DataPropertyName = "ElapsedDisplay"
                    .HeaderText = "Elapsed"
                    .Visible = True
                Case ShowRepository.eEntryType.scenelist
                    .DataPropertyName = "Elapsed"
                    .DefaultCellStyle.Format = "0"
                    .HeaderText = "#"
                    .Visible = True
                Case ShowRepository.eEntryType.scene
                    .DataPropertyName = "ElapsedDisplay"
                    .HeaderText = ""
                    .Visible = False
                Case ShowRepository.eEntryType.HeliosConfig, ShowRepository.eEntryType.DMXConfig, ShowRepository.eEntryType.SwitchConfig, ShowRepository.eEntryType.showconfig, ShowRepository.eEntryType.avconfig
                    .DataPropertyName = "Elapsed"
                    .DefaultCellStyle.Format = "0"
                    .HeaderText = "#"
                    .Visible = True
                Case ShowRepository.eEntryType.DMXCue
                    'end case
                Case ShowRepository.eEntryType.Helios
                    'end case
            End Select
        End With

        Dim notescol As New DataGridViewTextBoxColumn
        With notescol
            ' In config modes the second column edits the entity name; otherwise it holds the
            ' notes, where Enter inserts a line break (see ProcessCmdKey).
            If IsConfigEditType() Then
                .DataPropertyName = "EntityName"
                .HeaderText = "Name"
            Else
                .DataPropertyName = "Notes"
                .HeaderText = "Notes"
            End If
            .Width = 120 ' Set a fixed width for the second column
        End With

        With dgvScenes
            .EnableHeadersVisualStyles = False
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.Font = New Font(dgvScenes.Font, FontStyle.Bold Or FontStyle.Underline)
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter ' Center the column titles
            .ScrollBars = ScrollBars.Both
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .RowHeadersVisible = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            ' With auto generation off, the grid shows only the 14 columns added here, whatever
            ' properties ScenesEntry exposes.
            .AutoGenerateColumns = False 'setup manually
            .AllowUserToAddRows = hastime
            .AllowUserToDeleteRows = hastime
            ' The data source is detached before the columns are cleared and rebuilt; setting it
            ' again afterwards raises DataBindingComplete, which recomputes the song marker rows.
            .DataSource = Nothing
            .Columns.Clear()

            .Columns.Add(elapsedcol)
            .Columns.Add(notescol)

            'device columns 2-13
            For i As Integer = 1 To DEVCOLS
                ' BindCol(i) for i = 1 to 12 lands at grid index i + 1, which lines up with
                ' DEV1COL (2) through DEV12COL (13).
                .Columns.Add(BindCol(i))
            Next

            'restore datagridview information
            .DataSource = sceneBindingSource
            If currrow > -1 Then
                ' The list may be shorter after a delete, so the saved row is clamped to the last
                ' row; if the grid is empty the value becomes -1 and nothing is restored.
                If currrow >= .Rows.Count Then currrow = .Rows.Count - 1
                If currrow >= 0 Then
                    If startrow >= 0 AndAlso startrow < .Rows.Count Then
                        .FirstDisplayedScrollingRowIndex = startrow
                    End If
                    If currcol >= 0 AndAlso currcol < .Columns.Count Then

                        .CurrentCell = .Rows(currrow).Cells(currcol)
                        .Rows(currrow).Selected = True
                    End If
                End If
            End If
        End With
        ' Cleared only at the end; an exception between the two assignments would leave it True
        ' and stop later text edits from setting isDirty.
        isInitializing = False
    End Sub

    ''' <summary>
    ''' Finds the song marker rows by reading the text in column 0: "PRE" and "POST" must match
    ''' exactly, and the start, start delay, end and end delay rows match by prefix. Every marker is
    ''' reset to -16 first, so a marker missing from the current data reads as not found instead of
    ''' keeping an old index.
    ''' </summary>
    Private Sub BindMap()
        prerow = -16
        startdelayrow = -16
        startrow = -16
        endrow = -16
        enddelayrow = -16
        postrow = -16

        ' Row indices change after each insert, delete or sort, so callers run this again before
        ' comparing clickedRowIdx with the marker fields.
        For Each row As DataGridViewRow In dgvScenes.Rows

            If row.IsNewRow Then Continue For ' Skip the new row placeholder in the DataGridView
            ' For songs, column 0 is bound to ElapsedDisplay, which carries the marker labels;
            ' empty or DBNull cells are skipped.
            Dim val As Object = row.Cells(0).Value ' Assuming the first column contains the rowtype
            If val Is Nothing OrElse IsDBNull(val) Then Continue For
            Dim valtxt As String = val.ToString
            Select Case True
                Case valtxt = "PRE"
                    prerow = row.Index
                Case valtxt.StartsWith("START DELAY (")
                    startdelayrow = row.Index
                Case valtxt.StartsWith("START (")
                    startrow = row.Index
                Case valtxt.StartsWith("END (")
                    endrow = row.Index
                Case valtxt.StartsWith("END DELAY (")
                    enddelayrow = row.Index
                Case valtxt = "POST"
                    postrow = row.Index
            End Select
        Next
    End Sub

#End Region

#Region "cell context menu setup"

    ''' <summary>
    ''' Right-clicking a non-elapsed cell on a delay row only shows an informational item with no
    ''' handler, since delay rows hold no device cues.
    ''' </summary>
    Private Sub Build_cmsdelaycell()
        cmsDelayCell.Items.Clear()
        cmsDelayCell.Items.Add("no device support on delay")
        cmsDelayCell.Show(Cursor.Position)
    End Sub

    Private Sub Build_cmsdevicecell()
        ' Force the grid's CurrentCell to match the right-clicked cell
        ' (This ensures your existing RowSetValue logic still works)
        dgvScenes.CurrentCell = dgvScenes.Rows(clickedRowIdx).Cells(clickedColIdx)

        ' Both items call handlers that read clickedRowIdx and clickedColIdx, so these fields must
        ' still hold the right-clicked cell when an item is chosen.
        With cmsDeviceCell
            .Items.Clear()
            .Items.Add("Edit Device Cue", Nothing, AddressOf CueCell_Edit)
            .Items.Add("Delete Device Cue", Nothing, AddressOf CueCell_Delete)
            .Show(Cursor.Position)
        End With
    End Sub

    ''' <summary>
    ''' Opened for a right-click on any device column header; the handlers convert clickedColIdx to
    ''' a slot number.
    ''' </summary>
    Private Sub Build_cmsdeviceheader()

        With cmsDeviceHeader
            .Items.Clear()
            .Items.Add("Add Device Column", Nothing, AddressOf Header_Edit)
            .Items.Add("Delete Device Column", Nothing, AddressOf Header_Delete)
            .Show(Cursor.Position)
        End With
    End Sub


    ''' <summary>
    ''' Song elapsed-cell menu, chosen by where the clicked row lies relative to the marker rows
    ''' that BindMap just recomputed. Example: with startrow 1 and endrow 6, row 1 offers only
    ''' insert, rows 2 to 5 offer edit, insert and delete, and row 6 offers length adjustment.
    ''' </summary>
    Private Sub Build_cmselapsedcell_Song()
        BindMap() 'ensure the maps are correct
        cmsElapsedCell.Items.Clear()


        ' Select Case True runs the first case whose expression is True, so the delay rows are
        ' handled before the range test even if a delay row index lies between startrow and
        ' endrow.
        Select Case True
            Case clickedRowIdx = startdelayrow Or clickedRowIdx = enddelayrow
                'these cells have delay values, which are editable only if it is a row cell (i.e int), not a preconfigured value
                'these are system impacting values editable only in the songs edit mode.
                cmsElapsedCell.Items.Add("Edit Delay Time", Nothing, AddressOf DelayCell_Edit).Enabled = True
                ' The delete item is added but disabled, so the user sees that delay rows cannot
                ' be removed.
                cmsElapsedCell.Items.Add("Delete Current Row", Nothing, AddressOf RowDelete).Enabled = False

            Case clickedRowIdx = startrow
                'first regular item in a song is the start row; the delay row only exists if a start delay is defined, so the 2nd regular row could be either a regular row or the end delay row if no start delay.
                'starting value cannot be edited
                cmsElapsedCell.Items.Add("Insert Row After", Nothing, AddressOf RowInsert_Song).Enabled = True

            ' Rows strictly between start and end are ordinary timed rows; their elapsed edit is
            ' limited to the values of their neighbours in ElapsedCell_Edit.
            Case clickedRowIdx > startrow And clickedRowIdx < endrow
                'time in between can be edited and rows added or removed
                cmsElapsedCell.Items.Add("Edit Elapsed Time", Nothing, AddressOf ElapsedCell_Edit).Enabled = True
                cmsElapsedCell.Items.Add("Insert Row After", Nothing, AddressOf RowInsert_Song).Enabled = True
                cmsElapsedCell.Items.Add("Delete Current Row", Nothing, AddressOf RowDelete).Enabled = True

            Case clickedRowIdx = endrow
                'last regular item is the end of the song and the rows after it would consist of the end delay (if there is one) and any post configuration row.
                'the runtime delay of this row can be edited to adjust the length of the song. 
                cmsElapsedCell.Items.Add("Adjust Song Length", Nothing, AddressOf RowAdjust_Song).Enabled = True

            ' Rows outside these cases, such as PRE, POST or rows after END, get no menu and the
            ' row selection is left as it was.
            Case Else
                Exit Sub
        End Select
        dgvScenes.Rows(clickedRowIdx).Selected = True ' Select the row that was right-clicked
        cmsElapsedCell.Show(Cursor.Position)
    End Sub

    ''' <summary>
    ''' Step menu for list-like modes: new steps are appended with the next number and any step can
    ''' be deleted. Of the types that CellMouseClick sends here, only scenelist passes the check
    ''' below; scenes and config types return without a menu.
    ''' </summary>
    Private Sub Build_elapsedcell_SongList()
        If entrytype = ShowRepository.eEntryType.scene Or IsConfigEditType() Then Exit Sub ' No context menu for Scene or config entries
        cmsElapsedCell.Items.Clear()
        cmsElapsedCell.Items.Add("Insert Step After", Nothing, AddressOf RowInsert_SceneList)
        cmsElapsedCell.Items.Add("Delete Step", Nothing, AddressOf RowDelete)
        dgvScenes.Rows(clickedRowIdx).Selected = True ' Select the row that was right-clicked
        cmsElapsedCell.Show(Cursor.Position)

    End Sub


#End Region

#Region "Binding controls"

    ''' <summary>
    ''' The order of the tests matters. The delay-row test runs first, so a right-click on a start
    ''' or end delay row opens the delay notice in any column but elapsed. Header clicks (row -1) on
    ''' device columns open the column menu: Mono raises only ColumnHeaderMouseClick for them, Windows
    ''' both events, which show the one menu. Device cells under an empty header get no menu.
    ''' </summary>
    Private Sub dgvScenes_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvScenes.CellMouseClick, dgvScenes.ColumnHeaderMouseClick
        ' Only right-clicks are handled; the left button keeps the grid's normal selection and
        ' editing.
        If e.Button = MouseButtons.Right Then
            ' Store the right-clicked cell coordinates
            clickedColIdx = e.ColumnIndex
            clickedRowIdx = e.RowIndex
            ' Compares against the delay markers from the last BindMap; while there are no delay
            ' rows these hold -16, so this branch is skipped.
            If (clickedRowIdx = startdelayrow Or clickedRowIdx = enddelayrow) AndAlso clickedColIdx <> ELAPSEDCOL Then
                'contextual menu for delay cells
                Build_cmsdelaycell()
            ElseIf clickedRowIdx = ROWCOL AndAlso clickedColIdx >= DEV1COL AndAlso clickedColIdx <= DEV12COL Then
                ' dev header 
                Build_cmsdeviceheader()
            ElseIf clickedRowIdx > ROWCOL AndAlso clickedColIdx >= DEV1COL AndAlso clickedColIdx <= DEV12COL Then
                ' device cue cell
                If dgvScenes.Columns(clickedColIdx).HeaderText <> String.Empty Then
                    ' A device column without an assigned device has an empty header, and its
                    ' cells get no cue menu because no device exists to edit.
                    Build_cmsdevicecell()
                End If
            ElseIf clickedColIdx = ELAPSEDCOL AndAlso clickedRowIdx > ROWCOL Then
                'first column presuming row is not the header
                Select Case entrytype
                    Case ShowRepository.eEntryType.song
                        Build_cmselapsedcell_Song()
                    Case ShowRepository.eEntryType.scene, ShowRepository.eEntryType.DMXCue, ShowRepository.eEntryType.Helios
                        ' No context menu for these entry types
                    Case ShowRepository.eEntryType.avconfig, ShowRepository.eEntryType.DMXConfig, ShowRepository.eEntryType.HeliosConfig, ShowRepository.eEntryType.scenelist, ShowRepository.eEntryType.showconfig, ShowRepository.eEntryType.SwitchConfig
                        ' Config types are routed here too, but Build_elapsedcell_SongList returns
                        ' early for them.
                        Build_elapsedcell_SongList()
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after every data source assignment in BindControls, so for songs the marker rows always
    ''' reflect the rows just bound; the elapsed column is then sized to its widest cell and
    ''' repainted.
    ''' </summary>
    Private Sub dgvScenes_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvScenes.DataBindingComplete
        If entrytype = ShowRepository.eEntryType.song Then
            BindMap()
            dgvScenes.AutoResizeColumn(ELAPSEDCOL, DataGridViewAutoSizeColumnMode.AllCells)
            dgvScenes.InvalidateColumn(ELAPSEDCOL) ' Force a redraw of the first column to ensure proper rendering
        End If
        ' The bound check keeps AutoResizeColumn from being called on a column index that does not
        ' exist when binding completes before all columns are present.
        For col As Integer = DEV1COL To DEV12COL
            If col < dgvScenes.Columns.Count Then
                dgvScenes.AutoResizeColumn(col, DataGridViewAutoSizeColumnMode.ColumnHeader)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Passes the clicked button to the logger's verbose-state routine with True; form_Load calls
    ''' the same routine with False at start.
    ''' </summary>
    Private Sub Btnv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        logger.SetVerboseButtonState(CType(sender, Button), True)
    End Sub

    Private Sub btns_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Status()
    End Sub

    ''' <summary>
    ''' Click fires after the check box changes its state, so Checked already holds the new value
    ''' written into the ShowConfig.
    ''' </summary>
    Private Sub cbhelios_Click(sender As Object, e As EventArgs) Handles cbhelios.Click
        DirectCast(editorsource.BaseObject, ShowConfig).HeliosSupport = cbhelios.Checked
        isDirty = True
    End Sub


#End Region

#Region "Bind Edit actions to context menu items"

    ''' <summary>
    ''' Removes the clicked cell's device cue from the row's scene. It returns without change when
    ''' the column has no known device, the scene has no cue collection, or no cue for that device
    ''' exists, then stores the scene back and rebuilds the grid.
    ''' </summary>
    Private Sub CueCell_Delete()
        logit($"DeviceCell_Delete called for row {clickedRowIdx.ToString}")
        'Is the current cell within the datasource editable?
        Dim aScene As Scenes.ScenesEntry = sceneBindingList.Item(clickedRowIdx)
        ' Converts the grid column to a slot number: a right-click on grid column 5 gives 5 - 2 +
        ' 1 = slot 4.
        Dim colidx As Integer = clickedColIdx - DEV1COL + 1
        Dim aDevice As Device = ShowRepository.Current.GetDevice(editorsource.GetColumnDeviceName(colidx), False)
        If aDevice Is Nothing OrElse aScene.ShowCues Is Nothing OrElse Not aScene.ShowCues.ContainsDevice(aDevice.EntityName) Then Exit Sub

        'delete value in devicecue from the datasource, which will update the object.devicecuelist etc
        aScene.ShowCues.Devicecue_RemoveByDevicename(aDevice.EntityName)
        ' The changed scene is handed back to the editor source, which keeps its own scene data;
        ' BindControls then reloads the grid from GetScenes.
        editorsource.AddScene(aScene)

        isDirty = True
        BindControls() 'rebinds the DGV and updates the cell with new information
    End Sub


    ''' <summary>
    ''' Opens the cue dialog that matches the device type for the clicked cell, starting from the
    ''' existing cue for that device or a new cue for the slot. On OK, the dialog's ResultCue is
    ''' stored in the scene, or the cue is removed when its action is None, and the grid is rebuilt.
    ''' </summary>
    Private Sub CueCell_Edit()
        Dim diag As Form = Nothing
        Dim devicecue As ShowCue
        Dim colidx As Integer = clickedColIdx - DEV1COL + 1

        Dim aScene As Scenes.ScenesEntry = sceneBindingList.Item(clickedRowIdx)
        ' Unlike CueCell_Delete, this lookup passes True as the second argument; a missing device
        ' ends the edit without a dialog.
        Dim aDevice As Device = ShowRepository.Current.GetDevice(editorsource.GetColumnDeviceName(colidx), True)
        If aDevice Is Nothing Then Exit Sub
        ' Cues are matched by device name, so a cell edit replaces the one cue for that device in
        ' the scene and does not add a second one.
        If aScene.ShowCues.ContainsDevice(aDevice.EntityName) Then
            devicecue = aScene.ShowCues.DevicecueByDeviceName(aDevice.EntityName)
        Else
            devicecue = ShowCues.DevicecueCreate(aDevice, colidx)
        End If

        ' DMX devices use the dedicated DMX dialog; the other listed types share frmCue; unlisted
        ' types log a warning and leave before a dialog is created.
        Select Case aDevice.DeviceType
            Case Device.eDeviceType.Helios
                diag = New frmCue(devicecue, aDevice)
            Case Device.eDeviceType.chord
                diag = New frmCue(devicecue, aDevice)
            Case Device.eDeviceType.audio, Device.eDeviceType.still, Device.eDeviceType.wmp, Device.eDeviceType.slide
                diag = New frmCue(devicecue, aDevice)
            Case Device.eDeviceType.dmx, Device.eDeviceType.dmxsd, Device.eDeviceType.opendmx
                diag = New frmCueDMX(devicecue, aDevice, False, Nothing)
            Case Device.eDeviceType.helios
                diag = New frmCue(devicecue, aDevice)
            Case Device.eDeviceType.camera
                diag = New frmCue(devicecue, aDevice)
            Case Device.eDeviceType.usbrelay4, Device.eDeviceType.usbrelay8
                diag = New frmCue(devicecue, aDevice)
            Case Else
                logit($"Device type {aDevice.DeviceType.ToString()} not supported yet", lorvitroMessage.eSeverity.msWarn)
                Exit Sub
        End Select

        ' Using disposes the dialog on every path, including Cancel.
        Using diag
            If diag.ShowDialog = DialogResult.OK Then
                ' Dialogs that implement IDeviceCueEditor can return a new cue object; otherwise
                ' the cue passed to the constructor is kept, with any changes the dialog made to
                ' it.
                Dim result As IDeviceCueEditor = TryCast(diag, IDeviceCueEditor)
                If result IsNot Nothing AndAlso result.ResultCue IsNot Nothing Then
                    devicecue = result.ResultCue
                End If
                ' The slot and device name are forced to the clicked column so a cue from the
                ' dialog always lands in the column it was edited from.
                devicecue.Slot = colidx
                If String.IsNullOrEmpty(devicecue.DeviceName) AndAlso aDevice IsNot Nothing Then
                    devicecue.DeviceName = aDevice.EntityName
                End If
                ' A cue whose action is set to None acts as a delete, so clearing the action in
                ' the dialog empties the cell.
                If devicecue.Action = ShowCue.eCueAction.None Then
                    aScene.ShowCues.Devicecue_Remove(devicecue)
                Else
                    aScene.ShowCues.Devicecue_Update(devicecue)
                End If
                logit("editorsource before addscene")
                logit(editorsource.Status)
                editorsource.AddScene(aScene)
                logit("editorsource after addscene")
                logit(editorsource.Status)
                isDirty = True
                BindControls() 'rebinds the DGV and updates the cell with new information
            Else
                logit("Edit cancelled, no changes made", lorvitroMessage.eSeverity.msWarn)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Edits a start or end delay row. The delay lives in the scene's Value, not in Elapsed, and
    ''' the prompt limits it to 0 through 3600 seconds; when the prompt yields no value nothing
    ''' changes.
    ''' </summary>
    Private Sub DelayCell_Edit()
        logit("delaycell_edit called for row " & clickedRowIdx.ToString)
        Dim aScene As Scenes.ScenesEntry = sceneBindingList.Item(clickedRowIdx)
        ' The current Value is passed as the prompt's default so the dialog opens on the existing
        ' delay.
        Dim newdelay As Double? = PromptForTimeString("Enter delay time (Format: 'mm:ss.xx' or 'sss.xx'):",
                                                       "Edit Delay", aScene.Value, 0, 3600, Me)
        If newdelay.HasValue Then
            aScene.Value = newdelay.Value
            editorsource.AddScene(aScene)
            isDirty = True
            BindControls() 'rebinds the DGV and updates the cell with new information
        End If
    End Sub

    ''' <summary>
    ''' Edits the elapsed time of a row between START and END, limited to the values of its
    ''' neighbours so the time order is kept. Example: rows at 10, 20 and 30 seconds; editing the
    ''' middle one limits the input to values between 10 and 30.
    ''' </summary>
    Private Sub ElapsedCell_Edit()

        logit("elapsedcell_edit called for row " & clickedRowIdx.ToString)
        ' The first row after START has 0 as its lower limit instead of the START row's own value.
        Dim prevvalue As Double = If(clickedRowIdx = startrow + 1, 0, TryCast(dgvScenes.Rows(clickedRowIdx - 1).DataBoundItem, Scenes.ScenesEntry)?.Elapsed)
        Dim currvalue As Double = TryCast(dgvScenes.Rows(clickedRowIdx).DataBoundItem, Scenes.ScenesEntry)?.Elapsed
        ' The row just before END gets 32766 as its upper limit; any other row is limited by the
        ' next row's Elapsed, or by the entry length when that row has no scene object.
        Dim nextvalue As Double = If(clickedRowIdx = endrow - 1, 32766, If(TryCast(dgvScenes.Rows(clickedRowIdx + 1).DataBoundItem, Scenes.ScenesEntry)?.Elapsed, editorsource.Length))

        logit($"prev:{prevvalue.ToString} curr:{currvalue.ToString} next:{nextvalue.ToString}")

        Dim newelapsed As Double? = PromptForTimeString(
            $"Enter elapsed time (Format: 'ss.xx', 'mm:ss.xx', or 'mm.ss.xx'):{vbCrLf}Must be between {FormatToBoth(prevvalue)} and {FormatToBoth(nextvalue)}.",
            "Edit Elapsed", currvalue, prevvalue, nextvalue, Me)

        ' Edit elapsed time
        If newelapsed.HasValue Then
            Dim newveltimedbl As Double = newelapsed.Value
            Dim aScene As Scenes.ScenesEntry = TryCast(dgvScenes.Rows(clickedRowIdx).DataBoundItem, Scenes.ScenesEntry)
            If aScene IsNot Nothing Then
                aScene.Elapsed = newveltimedbl
                editorsource.AddScene(aScene)
            End If
            isDirty = True
            ' The new time may change the row order, so the list is sorted again and the edited
            ' row is found again by its new elapsed value.
            SortAndRefresh(newveltimedbl)
        End If

    End Sub

    ' Formats total seconds into a combined format: "seconds total [minutes.seconds]"
    Private Function FormatToBoth(totalSeconds As Double) As String

        ' Returns "total [mm.ss.ss]" for showing bounds in prompts; 125.5 gives minutes 2 and
        ' remainder 5.5, which produces "125.50 [02.05.50]". A negative total returns only the
        ' plain two-decimal number, such as "-3.00".
        If totalSeconds < 0 Then Return totalSeconds.ToString("0.00")

        ' --- Calculate Components ---
        ' Calculate the total number of whole minutes
        Dim minutes As Integer = Math.Floor(totalSeconds / 60)

        ' Calculate the remaining seconds after subtracting the full minutes
        Dim remainingSeconds As Double = totalSeconds - (minutes * 60)

        ' --- Build the Output String ---

        ' 1. Total Seconds (2 decimal places, standard displayed value)
        Dim totalSecondsStr As String = totalSeconds.ToString("0.00")

        ' 2. Minutes Component (2 digits, padded)
        Dim minutesStr As String = minutes.ToString("00")

        ' 3. Seconds/Fraction Component (5 characters: 2 digits and 2 decimal places, padded)
        ' This ensures you get "03.50" for 3.5 seconds, ready for the minute prefix.
        Dim remainingSecondsStr As String = remainingSeconds.ToString("00.00")

        ' 4. Combine for the final format: total [min.sec]
        Dim formattedString As String = $"{totalSecondsStr} [{minutesStr}.{remainingSecondsStr}]"
        Return formattedString

    End Function

    ''' <summary>
    ''' Handles the form's Closing event. Settings are saved before any prompt, so they are stored
    ''' even when the close is then cancelled. The logger is shut down only on paths where the close
    ''' goes ahead.
    ''' </summary>
    Private Sub form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stores the name of the active DMX config only when one is set; otherwise the earlier
        ' setting value is kept.
        If DMXRepository.DMXConfig IsNot Nothing Then My.Settings.DMXConfig = DMXRepository.DMXConfig.EntityName
        My.Settings.Save()
        ' With unsaved changes: Cancel keeps the form open, Yes saves and keeps the form open if
        ' the save fails (for example, with an empty title), and No discards the changes.
        If Me.isDirty Then
            Dim result As DialogResult = MessageBox.Show("You have unsaved changes. Would you like to save them before exiting?", "Save Changes", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
            Select Case result
                Case DialogResult.Cancel
                    e.Cancel = True
                Case DialogResult.Yes
                    If Save() Then
                        logger_Term()
                    Else
                        e.Cancel = True
                    End If
                Case Else ' No
                    logger_Term()
            End Select
        Else
            ' No unsaved changes, allow the form to close without prompting
            If editorsource IsNot Nothing Then
                ' Without unsaved changes, confirmation is asked only when an entry is loaded;
                ' choosing exit before loading anything closes at once.
                Dim closeresult As DialogResult = MessageBox.Show("Are you sure you want to exit?", "Confirm Exit", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If closeresult = DialogResult.No Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            logger_Term()
        End If


    End Sub

    ''' <summary>
    ''' Initialises the logger with a client name built from entrytype, so SetupEditor has to run
    ''' before the form loads; otherwise the enum's zero value is used here and in every later
    ''' branch.
    ''' </summary>
    Private Sub form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        logger_init($"editor {entrytype.ToString()}", lorvitroComm.eDiagMode.dmNormal, False)
        logger.SetVerboseButtonState(Buttonv, False)
        btnSave.Enabled = False
        tbTitle.Text = "n/a"
        tbfile.Text = "n/a"
        tblength.Text = "n/a"
        tbNote.Text = "n/a"
        ' Initialize DataGridView
        With Me.dgvScenes
            ' The grid stays hidden and disabled until BindControls shows it after an entry has
            ' been created or loaded.
            .Enabled = False
            .Hide()
            .Width = Me.ClientSize.Width - .Left - 15
        End With
        ApplyTheme(Me)
    End Sub

#End Region

#Region "File Load / New"

    ''' <summary>
    ''' Prompts again and again until the user exits, creates a new entry or loads one. A cancelled
    ''' new entry prompts again silently; a failed or cancelled load shows a warning and then
    ''' prompts again.
    ''' </summary>
    Private Sub form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim loopcheck As Boolean = True
        While loopcheck
            ' The exit choice calls Close directly from inside the Shown handler, which runs
            ' form_Closing before the loop ends.
            Select Case PromptForAction(entrytype.ToString, "Music Show", Me)
                Case eEditAction.doExit
                    loopcheck = False
                    [exit]()
                Case eEditAction.doNew
                    If NewEntity() Then
                        loopcheck = False
                    End If
                Case eEditAction.doLoad
                    If LoadExisting() Then
                        loopcheck = False
                    Else
                        MessageBox.Show("Failed to load the selected file, or the action was cancelled.", "Load Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
            End Select

        End While
        ' editorsource is still Nothing when the user exits without creating or loading anything,
        ' and then the grid is not bound.
        If editorsource IsNot Nothing Then BindControls()
    End Sub

    ''' <summary>
    ''' Shows or hides a centred label during synchronous loading; the label is created once and
    ''' reused on later loads.
    ''' </summary>
    Private Sub ShowLoading(show As Boolean)
        If show Then
            If loadingLabel Is Nothing Then
                loadingLabel = New Label()
                loadingLabel.Text = "Loading XML File, please wait..."
                loadingLabel.Font = New Font(Me.Font.FontFamily, 12, FontStyle.Bold)
                loadingLabel.TextAlign = ContentAlignment.MiddleCenter
                loadingLabel.BackColor = Color.LightGoldenrodYellow
                loadingLabel.ForeColor = Color.DarkSlateGray
                loadingLabel.BorderStyle = BorderStyle.FixedSingle
                loadingLabel.Size = New Size(300, 80)
            End If
            ' Centred with integer division: a client area 1000 wide gives (1000 - 300) \ 2 = 350.
            loadingLabel.Left = (Me.ClientSize.Width - loadingLabel.Width) \ 2
            loadingLabel.Top = (Me.ClientSize.Height - loadingLabel.Height) \ 2
            If Not Me.Controls.Contains(loadingLabel) Then
                Me.Controls.Add(loadingLabel)
            End If
            loadingLabel.Visible = True
            loadingLabel.BringToFront()
            ' The loading runs on the UI thread, so the label and form are repainted at once;
            ' without these calls the label would not appear until the load had finished.
            loadingLabel.Update()
            Me.Update()
        Else
            If loadingLabel IsNot Nothing Then loadingLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Prompts the repository for an existing entry of the current type and wraps it in the
    ''' matching IEditorSource. A cancelled prompt or an exception leaves newobj Nothing and returns
    ''' False; on success the wrapper becomes editorsource, saving is enabled and the dirty flag is
    ''' cleared.
    ''' </summary>
    Private Function LoadExisting() As Boolean
        ShowLoading(True)
        Dim newobj As IEditorSource = Nothing
        Try
            Select Case entrytype
                Case ShowRepository.eEntryType.song
                    showentry = ShowRepository.Current.PromptSongEntry(Me, True)
                    If showentry IsNot Nothing Then newobj = New SongWrapper(showentry, Nothing)

                Case ShowRepository.eEntryType.scenelist
                    showentry = ShowRepository.Current.PromptSceneListEntry(Nothing)
                    If showentry IsNot Nothing Then newobj = New SceneListWrapper(showentry, Nothing)

                Case ShowRepository.eEntryType.scene
                    showentry = ShowRepository.Current.PromptSceneEntry(Nothing)
                    If showentry IsNot Nothing Then newobj = New SceneWrapper(showentry, Nothing)

                Case ShowRepository.eEntryType.DMXConfig
                    showentry = ShowRepository.Current.PromptDMXConfigEntry(Nothing)
                    If showentry IsNot Nothing Then
                        ' DMX configs are also loaded into the DMX repository before being
                        ' wrapped.
                        ixdevio.DMXRepository.Current.Load(showentry)
                        newobj = New ConfigWrapper(Of DMXConfig)(showentry, Nothing)
                    End If

                Case ShowRepository.eEntryType.HeliosConfig
                    showentry = ShowRepository.Current.PromptHeliosConfigEntry(Nothing)
                    If showentry IsNot Nothing Then
                        newobj = New ConfigWrapper(Of HeliosConfig)(showentry, Nothing)
                    End If

                Case ShowRepository.eEntryType.SwitchConfig
                    showentry = ShowRepository.Current.PromptSwitchConfigEntry(Nothing)
                    If showentry IsNot Nothing Then
                        newobj = New ConfigWrapper(Of SwitchConfig)(showentry, Nothing)
                    End If

                Case ShowRepository.eEntryType.showconfig
                    showentry = ShowRepository.Current.PromptShowConfigEntry(Nothing)
                    If showentry IsNot Nothing Then
                        ' The typed ShowConfig is kept in currentShowConfig in addition to the
                        ' wrapper.
                        currentShowConfig = showentry.GetTypedObject(Of ShowConfig)()
                        newobj = New ConfigWrapper(Of ShowConfig)(showentry, Nothing)
                    End If

                Case ShowRepository.eEntryType.avconfig
                    showentry = ShowRepository.Current.PromptAVConfigEntry(Nothing)
                    If showentry IsNot Nothing Then
                        newobj = New ConfigWrapper(Of AVConfig)(showentry, Nothing)
                    End If
            End Select

        Catch ex As Exception

            ' Exceptions are logged and not raised again; the method then returns False, and
            ' form_Shown reports the failure and prompts again.
            logit($"Error during XML Load:  {ex.Message}", lorvitroMessage.eSeverity.msError)

        Finally
            ShowLoading(False)
        End Try

        ' Types without a case above, such as DMXCue and Helios, leave newobj Nothing and fall
        ' into the False branch.
        If newobj IsNot Nothing Then
            editorsource = newobj
            Me.btnSave.Enabled = True
            isDirty = False ' Reset dirty state after loading
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Asks for the new entry's details, and on OK creates a fresh repository entry of the current
    ''' type wrapped together with the prompt result. Returns False only on cancel, and the caller
    ''' then prompts again.
    ''' </summary>
    Private Function NewEntity() As Boolean
        Dim resultPromptEntry As PromptResult = PromptForEntry(entrytype, Me)

        ' Handle Cancellation
        If resultPromptEntry.Result <> DialogResult.OK Then
            Return False ' User cancelled
        End If


        ' Each type pairs a repository factory with its wrapper; the config types share the
        ' generic ConfigWrapper with the matching config class.
        Select Case entrytype
            Case ShowRepository.eEntryType.song
                editorsource = New SongWrapper(ShowRepository.Current.NewSongEntry, resultPromptEntry)
            Case ShowRepository.eEntryType.scenelist
                editorsource = New SceneListWrapper(ShowRepository.Current.NewSceneListEntry(), resultPromptEntry)
            Case ShowRepository.eEntryType.scene
                editorsource = New SceneWrapper(ShowRepository.Current.NewSceneEntry(), resultPromptEntry)
            Case ShowRepository.eEntryType.DMXConfig
                editorsource = New ConfigWrapper(Of DMXConfig)(ShowRepository.Current.NewDMXConfigEntry(), resultPromptEntry)
            Case ShowRepository.eEntryType.HeliosConfig
                editorsource = New ConfigWrapper(Of HeliosConfig)(ShowRepository.Current.NewHeliosConfigEntry(), resultPromptEntry)
            Case ShowRepository.eEntryType.SwitchConfig
                editorsource = New ConfigWrapper(Of SwitchConfig)(ShowRepository.Current.NewSwitchConfigEntry(), resultPromptEntry)
            Case ShowRepository.eEntryType.showconfig
                editorsource = New ConfigWrapper(Of ShowConfig)(ShowRepository.Current.NewShowConfigEntry(), resultPromptEntry)
            Case ShowRepository.eEntryType.avconfig
                editorsource = New ConfigWrapper(Of AVConfig)(ShowRepository.Current.NewAVConfigEntry(), resultPromptEntry)
        End Select
        logit(editorsource.Status)
        btnSave.Enabled = True
        ' A new entry counts as unsaved from the start, so closing without a save triggers the
        ' save prompt.
        isDirty = True ' if not saved a prompt for save occurs
        Return True
    End Function

#End Region

#Region "Save - Save As"

    ''' <summary>
    ''' Validates and saves the current entry under the trimmed title from the text box. Returns
    ''' False with a warning when the title is blank, otherwise returns the wrapper's save result;
    ''' only a successful save clears isDirty and shows the resulting file path.
    ''' </summary>
    Private Function Save() As Boolean
        If tbTitle.Text.Trim = "" Then
            MessageBox.Show("Please enter a Title before saving.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        editorsource.Title = tbTitle.Text.Trim
        ' The trimmed title is set on the source and also passed to Save, so a title from the Save
        ' As prompt reaches both.
        Dim result As Boolean = editorsource.Save(tbTitle.Text.Trim)
        If result Then
            MessageBox.Show("Saved Successfully")
            tbfile.Text = editorsource.File
            btnSave.Enabled = True
            isDirty = False ' Reset dirty state after successful save
        Else
            MessageBox.Show("Not saved")
        End If
        Return result
    End Function


#End Region

#Region "menu button editmode Scene"
    ''' <summary>
    ''' Changes the song length through the wrapper's AdjustLength, with the prompt limited to 30
    ''' through 3600 seconds; entering the current length shows a notice and changes nothing.
    ''' </summary>
    Private Sub RowAdjust_Song()
        logit("adjustlength_song called")
        Dim newLengthInput As Double? = PromptForTimeString(
            "Enter new song length (Format: 'mm:ss.xx' or 'sss.xx'):",
            "Adjust Song Length",
            editorsource.Length,
            30, 3600,
            Me
        )
        If newLengthInput.HasValue Then
            Dim newSeconds As Double = newLengthInput.Value
            logit($"New length entered: {newSeconds.ToString}")
            ' Exact Double comparison: a value that differs only by a fraction still counts as a
            ' change and goes to AdjustLength.
            If newSeconds = editorsource.Length Then
                MessageBox.Show("Entered length is the same as current length. No changes made.", "No Change", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            editorsource.AdjustLength(newSeconds)
            isDirty = True
            BindControls() 'redraw cells

        End If
    End Sub

    ''' <summary>
    ''' Removes the scene behind the right-clicked row from both the bound list and the editor
    ''' source; a row index outside the grid, or a row without a scene object, changes nothing.
    ''' </summary>
    Private Sub RowDelete()


        ' Validate clicked row
        If clickedRowIdx < 0 OrElse clickedRowIdx >= dgvScenes.Rows.Count Then
            Exit Sub
        End If

        Dim aScene As Scenes.ScenesEntry =
                TryCast(dgvScenes.Rows(clickedRowIdx).DataBoundItem, Scenes.ScenesEntry)
        If aScene IsNot Nothing Then
            ' The source removes the scene by its elapsed value, so the value is read from the
            ' scene after it has left the list; for songs the marker rows are then recomputed
            ' because the later rows have moved up by one.
            sceneBindingList.Remove(aScene)
            editorsource.RemoveScene(aScene.Elapsed)


            isDirty = True

            ' Rebuild map and refresh UI
            If entrytype = ShowRepository.eEntryType.song Then BindMap()
            logit("Deleted scene at " & aScene.ElapsedDisplay)
        End If
    End Sub

    ''' <summary>
    ''' Appends a scene-list step numbered one above the current highest: steps 1, 2 and 5 give 6,
    ''' and an empty list gives 1. The new entry is only added to the bound list here; it is not
    ''' passed to editorsource.AddScene.
    ''' </summary>
    Private Sub RowInsert_SceneList()
        Dim newEntry As Scenes.ScenesEntry = New Scenes.ScenesEntry()
        Dim newelapsed As Double = If(sceneBindingList.Count > 0, sceneBindingList.Max(Function(s) s.Elapsed) + 1, 1)
        newEntry.Elapsed = newelapsed ' Next step number after the highest existing one
        sceneBindingList.Add(newEntry)
        isDirty = True
    End Sub


    ''' <summary>
    ''' Inserts a song row after the clicked row. The new time must lie strictly between the clicked
    ''' row's elapsed value (0 for START) and the next row's value, or the song length when the next
    ''' row is END or has no scene; the suggested default is the midpoint rounded to a quarter
    ''' second.
    ''' </summary>
    Private Sub RowInsert_Song()
        logit($"Rowinsert called for row {clickedRowIdx.ToString}")
        Dim newvaluedefault As Double 'default insert value is approx midway
        Dim newvaluemin As Double
        Dim newvaluemax As Double

        ' Get the elapsed value of the clicked row (0 for the start row)
        If clickedRowIdx = startrow Then
            newvaluemin = 0
        Else
            ' For rows other than START the lower limit is the clicked row's own elapsed value.
            newvaluemin = TryCast(dgvScenes.Rows(clickedRowIdx).DataBoundItem, Scenes.ScenesEntry)?.Elapsed
        End If
        ' Get the nextrow object and elapsed
        Dim NextScene As Scenes.ScenesEntry = TryCast(dgvScenes.Rows(clickedRowIdx + 1).DataBoundItem, Scenes.ScenesEntry)
        ' The END row's elapsed value is not used as a limit; the song length is used instead.
        If NextScene IsNot Nothing AndAlso NextScene.ElapsedDisplay.StartsWith("END") Then
            newvaluemax = editorsource.Length
        Else
            newvaluemax = If(NextScene?.Elapsed, editorsource.Length)
        End If
        ' Rounds the midpoint to the nearest 0.25: limits 10 and 20 give 15; limits 10 and 10.5
        ' give 10.25.
        newvaluedefault = Math.Round(((newvaluemin + (newvaluemax - newvaluemin) / 2) * 4), MidpointRounding.AwayFromZero) / 4

        ' No quarter-second value fits strictly inside: limits 10 and 10.25 give a midpoint of
        ' 10.125, which rounds away from zero to 10.25 and equals the upper limit, so the insert
        ' is refused.
        If newvaluedefault <= newvaluemin OrElse newvaluedefault >= newvaluemax Then
            ' No space between rows to add a new one
            MessageBox.Show($"Cannot insert scene.{vbCrLf}There is not enough space between {FormatToBoth(newvaluemin)} and {FormatToBoth(newvaluemax)} to fit a 0.25 step.", "Interval Too Small",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        logit("elapsed value: " & newvaluemin.ToString & " insert value:" & newvaluedefault.ToString)
        Dim newelapsed As Double? = PromptForTimeString($"Enter elapsed time (Format: 'ss.xx', 'mm:ss.xx', or 'mm.ss.xx'):{vbCrLf}Must be between {FormatToBoth(newvaluemin)} and {FormatToBoth(newvaluemax)}.",
                                                        "Insert Elapsed", newvaluedefault, newvaluemin, newvaluemax, Me)
        ' A cancelled prompt returns Nothing and nothing is inserted.
        If newelapsed IsNot Nothing Then
            Dim newveltimedbl As Double = newelapsed.Value
            Dim newScene As New Scenes.ScenesEntry With {
                .Elapsed = newveltimedbl
            }
            ' Unlike RowInsert_SceneList, the new scene goes both into the editor source and into
            ' the bound list, and the list is then sorted so the row appears in time order.
            editorsource.AddScene(newScene)
            sceneBindingList.Add(newScene)
            isDirty = True

            'apply sort, rebind and select the newly inserted cue in the cell
            SortAndRefresh(newveltimedbl)
        End If
    End Sub

#End Region

#Region "Menu Bar editmode SceneList"

    ''' <summary>
    ''' Sorts the bound list by Elapsed in place and refreshes the grid, then selects the first row
    ''' whose Elapsed equals selectElapsed exactly; the default -99 means no row is selected.
    ''' </summary>
    Private Sub SortAndRefresh(Optional selectElapsed As Double = -99)
        If sceneBindingList IsNot Nothing Then
            Dim sorted = sceneBindingList.OrderBy(Function(s) s.Elapsed).ToList()
            ' Change notifications are off while the list is cleared and filled again, so the grid
            ' does not redraw for every item; ResetBindings then triggers a single full refresh.
            sceneBindingList.RaiseListChangedEvents = False
            sceneBindingList.Clear()
            For Each s In sorted
                sceneBindingList.Add(s)
            Next
            sceneBindingList.RaiseListChangedEvents = True
            sceneBindingSource.ResetBindings(False)
            If selectElapsed <> -99 Then
                For Each row As DataGridViewRow In dgvScenes.Rows
                    ' Exact equality works here because the value searched for is the same Double
                    ' that was just stored in the scene.
                    If DirectCast(row.DataBoundItem, Scenes.ScenesEntry).Elapsed = selectElapsed Then
                        dgvScenes.CurrentCell = row.Cells(0)
                        row.Selected = True
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

#End Region

#Region "Menu Bar"

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.SceneEditor)
    End Sub

    ''' <summary>
    ''' Asks for a new title, puts it in the title box and saves through Save, which copies the box
    ''' into the source; a cancelled prompt changes nothing.
    ''' </summary>
    Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click
        ' Ask for a title
        Dim titleResult As PromptResult = PromptForTitle(entrytype, Me, "") ' Reuse existing prompt for title

        ' Check if the user clicked OK
        If titleResult.Result = DialogResult.OK Then
            Me.tbTitle.Text = titleResult.Title
            ' Perform save operation
            Save()
        End If
    End Sub


    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Save()
    End Sub

#End Region
    ''' <summary>
    ''' Brackets are needed because Exit is a reserved word in Visual Basic.
    ''' </summary>
    Private Sub [exit]()
        Me.Close()
    End Sub

    Private Sub btnEnd_Click(sender As Object, e As EventArgs) Handles btnEnd.Click
        Me.Close()
    End Sub


#Region "Properties and controls"
    ''' <summary>
    ''' Must be called before the form is shown: it sets entrytype, which form_Load and every later
    ''' branch read, and sets the caption. DMXCue and Helios keep the designer caption.
    ''' </summary>
    Public Sub SetupEditor(mode As ShowRepository.eEntryType, Optional filePath As String = "")
        entrytype = mode

        ' Setup the editor based on the mode
        Select Case mode
            Case ShowRepository.eEntryType.song
                Me.Text = "Song Editor"
            Case ShowRepository.eEntryType.scenelist
                Me.Text = "SceneList Editor"
            Case ShowRepository.eEntryType.scene
                Me.Text = "Scene Editor"
            Case ShowRepository.eEntryType.DMXConfig
                Me.Text = "DMX Config Editor"
            Case ShowRepository.eEntryType.HeliosConfig
                Me.Text = "Helios Config Editor"
            Case ShowRepository.eEntryType.SwitchConfig
                Me.Text = "Switch Config Editor"
            Case ShowRepository.eEntryType.showconfig
                Me.Text = "Show Config Editor"
            Case ShowRepository.eEntryType.avconfig
                Me.Text = "AV Config Editor"
            Case ShowRepository.eEntryType.DMXCue
                'end case
            Case ShowRepository.eEntryType.Helios
                'end case
        End Select
    End Sub

    ''' <summary>
    ''' True for the five configuration types, which show names instead of notes, have no length and
    ''' get no row context menus.
    ''' </summary>
    Private Function IsConfigEditType() As Boolean
        Select Case entrytype
            Case ShowRepository.eEntryType.DMXConfig, ShowRepository.eEntryType.HeliosConfig, ShowRepository.eEntryType.SwitchConfig, ShowRepository.eEntryType.showconfig, ShowRepository.eEntryType.avconfig
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Only Double values are formatted through ShowTime; any other value passes through to the
    ''' text box unchanged.
    ''' </summary>
    Private Sub LengthBinding_Format(sender As Object, e As ConvertEventArgs)
        ' Source (Double/decimal) -> Target (Text)
        Dim displayString As String

        If e.Value IsNot Nothing AndAlso TypeOf e.Value Is Double Then
            ' Use your custom formatter
            clsMusicShow.ShowTime(CDbl(e.Value), displayString)
            e.Value = displayString
        End If
    End Sub

    ''' <summary>
    ''' Text that TryParseTime rejects becomes 0.0, so an invalid entry sets the song length to zero
    ''' instead of being refused.
    ''' </summary>
    Private Sub LengthBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' Source (Text) -> Target (Double/decimal)
        Dim parsedValue As Double

        If e.Value IsNot Nothing Then
            ' Use your custom, robust parser
            If TryParseTime(e.Value.ToString(), parsedValue) Then
                ' Successfully parsed the user's time input (e.g., "1:30.50")
                e.Value = parsedValue
            Else
                ' Fallback for invalid input
                e.Value = 0.0
            End If
        End If
    End Sub


    ''' <summary>
    ''' These three handlers mark the entry dirty only for user typing; text set by BindControls
    ''' runs while isInitializing is True and is ignored.
    ''' </summary>
    Private Sub tblength_TextChanged(sender As Object, e As EventArgs) Handles tblength.TextChanged
        If isInitializing Then Exit Sub
        isDirty = True
    End Sub

    Private Sub tbNote_TextChanged(sender As Object, e As EventArgs) Handles tbNote.TextChanged
        If isInitializing Then Exit Sub
        isDirty = True
    End Sub

    Private Sub tbTitle_TextChanged(sender As Object, e As EventArgs) Handles tbTitle.TextChanged
        If isInitializing Then Exit Sub
        isDirty = True
    End Sub


    ''' <summary>
    ''' After confirmation, clears every cue in the clicked device column through the editor source,
    ''' then rebinds; No leaves the data unchanged.
    ''' </summary>
    Private Sub Header_Delete()

        Dim result As DialogResult = MessageBox.Show("Clear all data in this column?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = DialogResult.No Then Exit Sub

        ' Same column-to-slot conversion as the cue handlers: grid column 2 is slot 1.
        Dim colidx As Integer = clickedColIdx - DEV1COL + 1
        editorsource.ClearColumn(colidx)
        isDirty = True
        BindControls()

    End Sub

    ''' <summary>
    ''' Assigns a device to the clicked column. The prompt receives the device names already used in
    ''' other columns and, for the config types that have one, a list of allowed device types; other
    ''' types pass Nothing as that list.
    ''' </summary>
    Private Sub Header_Edit()
        Dim resultdev As Device = Nothing

        Dim devicenames As New List(Of String)
        ' Header texts are collected without duplicates, and empty headers of unassigned columns
        ' are skipped.
        For col As Integer = DEV1COL To DEV12COL
            If dgvScenes.Columns(col).HeaderText <> "" AndAlso Not devicenames.Contains(dgvScenes.Columns(col).HeaderText) Then
                devicenames.Add(dgvScenes.Columns(col).HeaderText)
            End If
        Next
        Dim devicetypes As List(Of Device.eDeviceType) = Nothing
        Select Case entrytype
            Case ShowRepository.eEntryType.avconfig
                devicetypes = New List(Of Device.eDeviceType)({Device.eDeviceType.audio, Device.eDeviceType.still, Device.eDeviceType.wmp, Device.eDeviceType.slide, Device.eDeviceType.camera})
            Case ShowRepository.eEntryType.DMXConfig
                devicetypes = New List(Of Device.eDeviceType)({Device.eDeviceType.dmx, Device.eDeviceType.dmxsd})
            Case ShowRepository.eEntryType.HeliosConfig
                devicetypes = New List(Of Device.eDeviceType)({Device.eDeviceType.helios})
            Case ShowRepository.eEntryType.SwitchConfig
                devicetypes = New List(Of Device.eDeviceType)({Device.eDeviceType.usbrelay4, Device.eDeviceType.usbrelay8})
        End Select


        ' A cancelled prompt, or a device without a name, leaves the column as it was.
        resultdev = ShowRepository.Current.PromptDevice(devicenames, devicetypes, Me)

        If resultdev IsNot Nothing AndAlso Not String.IsNullOrEmpty(resultdev.EntityName) Then
            Dim colidx As Integer = clickedColIdx - DEV1COL + 1
            editorsource.SetColumnDeviceName(colidx, resultdev.EntityName)
            logit("Set column " & colidx & " to " & resultdev.EntityName)
            isDirty = True
            BindControls() 'rebinds the DGV and updates the cell with new information

            ' After adding the column and its data, auto-size that specific column
            If clickedColIdx < dgvScenes.Columns.Count Then
                ' BindControls recreated the columns, so the clicked column is sized again to fit
                ' its new header.
                dgvScenes.AutoResizeColumn(clickedColIdx, DataGridViewAutoSizeColumnMode.ColumnHeader)
            End If


        End If
    End Sub

    ''' <summary>
    ''' Builds a status message stack with the version, the build data, the form geometry and, for
    ''' songs, the marker row indices (-16 for each marker not found), then chains the editor and
    ''' logger status and logs the result.
    ''' </summary>
    Private Sub Status()
        'status and feature
        Dim stack As New lorvitroMessages(Name, lorvitroMessage.eMessageType.Status)
        stack.StoreTitled("version", My.Application.Info.Version.ToString, "Status")
        ' Line breaks are removed from the build resource so it fits on one status line.
        stack.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), "Status")
        stack.StoreTitled("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", "Status")

        If entrytype = ShowRepository.eEntryType.song Then 'dump event rows for song edits
            BindMap()
            stack.StoreSep("rows", "Status")
            stack.StoreTitled("pre", prerow, "Status")
            stack.StoreTitled("start delay", startdelayrow, "Status")
            stack.StoreTitled("start", startrow, "Status")
            stack.StoreTitled("end", endrow, "Status")
            stack.StoreTitled("end delay", enddelayrow, "Status")
            stack.StoreTitled("post", postrow, "Status")
        End If
        If editorsource IsNot Nothing Then stack.Chain(editorsource.Status, "Status")
        If logger IsNot Nothing Then stack.Chain(logger.Status, "Status")
        logit(stack)

    End Sub


    ''' <summary>
    ''' While a notes cell is being edited, Enter inserts a line break at the caret instead of
    ''' ending the edit: text "ab" with the caret at 1 becomes "a", CRLF, "b", and the caret moves
    ''' to 3, after the break.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean

        If keyData = Keys.Enter AndAlso dgvScenes.IsCurrentCellInEditMode Then
            ' Enter in any other column, or in the name column of config modes, goes to the base
            ' handling and ends the edit as usual.
            If dgvScenes.CurrentCell.ColumnIndex <> NOTESCOL OrElse IsConfigEditType() Then
                Return MyBase.ProcessCmdKey(msg, keyData)
            End If
            ' Insert a line break in the current cell
            Dim tb As TextBox = TryCast(dgvScenes.EditingControl, TextBox)
            If tb IsNot Nothing Then
                ' If the editing control is not a TextBox, this block is skipped and Enter falls
                ' through to the base handling.
                Dim pos As Integer = tb.SelectionStart
                tb.Text = tb.Text.Insert(pos, vbCrLf)
                tb.SelectionStart = pos + vbCrLf.Length
                Return True ' Prevent default Enter handling
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

#End Region

End Class
