' Edits one set list in a grid: the user creates a new one or loads an existing one, changes its
' entries through right-click menus, and commits it through the shared clsShowSupport.Current.
' form_Shown asks for the action, and NewEntity or LoadXml fills _setlist, enables the controls
' and calls BindControls. BindControls copies the entries, sorted by key, into the BindingList
' _uiSetList that feeds the grid, and the menu actions edit that list at the row and column of the
' last right click. isDirty records unsaved edits: SaveCurrentData clears it after copying
' _uiSetList back into the entity, and form_Closing reads it to decide which prompt to show.
' logger_init also installs process-wide exception handlers that log the failure, save the log and
' end the process.
Imports System.ComponentModel
Imports ixdevio


Public Class frmSetList

#Region "Properties"

    ''' <summary>
    ''' Registered in logger_init and removed in logger_Term; it hands Windows Forms UI-thread
    ''' exceptions to the shared handler with a UI context label.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(sender As Object, e As System.Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    ''' <summary>
    ''' ExceptionObject can be something other than an Exception, so it is wrapped in a generic
    ''' Exception to give the logging below a message and a stack trace to read.
    ''' </summary>
    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Logs the message and then the stack trace as two error entries, saves the logger's messages
    ''' if a logger exists, and ends the process with exit code 1, so this method never returns to
    ''' its caller. Until logger_init has run, logit drops both entries.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim msg As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        logit(New lorvitroMessage(msg, lorvitroMessage.eSeverity.Error), False)
        logit(New lorvitroMessage(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), lorvitroMessage.eSeverity.Error), False)
        If logger IsNot Nothing Then
            logger.Save_Messages()
        End If
        Environment.Exit(1)
    End Sub

    ''' <summary>
    ''' Created in logger_init. Every logit overload checks it for Nothing, so logging does nothing
    ''' before initialization.
    ''' </summary>
    Public WithEvents logger As lorvitroClient_Log

    ''' <summary>
    ''' These indices follow the order in which BindControls adds the grid columns. The right-click
    ''' Select Case, CellFormatting and DataBindingComplete use the literal numbers 0 to 5, so any
    ''' change in column order must update those as well.
    ''' </summary>
    Private Const ORDERCOL As Integer = 0
    Private Const PLAYCOMMANDCOL As Integer = 1
    Private Const PLAYDELAYCOL As Integer = 2
    Private Const SONGCOL As Integer = 3
    Private Const NEXTCOMMANDCOL As Integer = 4
    Private Const NEXTDELAYCOL As Integer = 5

    ''' <summary>
    ''' form_Load calls this first, so the global handlers and the logger are in place before any
    ''' other step logs.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.Normal, Optional realtimelogging As Boolean = False)
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
        logger.FlushStartupEvents()
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.", False)>
    Private Sub logger_Response_handler(packet As lorvitroIPC.Packet) Handles logger.Response
    End Sub

    ''' <summary>
    ''' Called only from form_Closing, once the close is going ahead. It logs before Term so the
    ''' last message still reaches a live logger, and it swallows any exception from Term so the
    ''' form can still close.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger")
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every logit overload ends up here.
    ''' </summary>
    Public Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If
    End Sub

    ''' <summary>
    ''' Wraps plain text in a message with the given severity, Info by default.
    ''' </summary>
    Public Sub logit(message As String, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.Info, Optional responsereq As Boolean = False)
        logit(New lorvitroMessage(message, severity), responsereq)
    End Sub

    ''' <summary>
    ''' Forwards each message of the stack in turn, each with its own severity; nothing is logged
    ''' for a Nothing stack.
    ''' </summary>
    Public Sub logit(stack As lorvitroStack, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.Info)
        If stack IsNot Nothing Then
            For Each msg As lorvitroMessage In stack.Messages(False)
                logit(msg)
            Next
        End If
    End Sub

    ''' <summary>
    ''' One menu for each column group. The right-click handler clears and rebuilds its items on
    ''' every use, so click handlers do not pile up.
    ''' </summary>
    Private WithEvents cmsCommandCell As New ContextMenuStrip
    Private WithEvents cmsDelayCell As New ContextMenuStrip
    Private WithEvents cmsOrderCell As New ContextMenuStrip
    Private WithEvents cmsSongCell As New ContextMenuStrip


    ''' <summary>
    ''' Created in form_Load. PromptForEntity receives it, and SongCellEdit uses its song picker.
    ''' </summary>
    Private showcontrol As clsShowControl
    ''' <summary>
    ''' Applied to the grid in form_Load.
    ''' </summary>
    Private dgvsetlistsize As New Size(630, 350)

#End Region

#Region "Form Setlist entity"
    ''' <summary>
    ''' Set by the right-click handler and read by every context-menu action in place of
    ''' CurrentCell. The value -1 means no right click has happened yet.
    ''' </summary>
    Private _clickedColIdx As Integer = -1 'BF Right Click position
    Private _clickedRowIdx As Integer = -1
    Private _setlist As clsSetList
    ''' <summary>
    ''' Replaced by a new instance on each BindControls call, together with _uiSetList.
    ''' </summary>
    Private _setlistbinding As BindingSource
    ''' <summary>
    ''' Holds the grid rows in display order. SaveCurrentData writes its contents back into
    ''' _setlist.EntriesArray.
    ''' </summary>
    Private _uiSetList As BindingList(Of clsSetList.clsSetListEntry)

    ''' <summary>
    ''' Set by every edit path, cleared by LoadXml and by a successful save, and read by
    ''' form_Closing.
    ''' </summary>
    Private isDirty As Boolean = False
    ''' <summary>
    ''' True while BindControls runs, so the Text binding on tbTitle does not mark the form dirty.
    ''' </summary>
    Private isInitializing As Boolean = False

#End Region
#Region "form controls"
    ''' <summary>
    ''' Rebuilds both the title binding and the grid from _setlist on every call, then tries to
    ''' restore the previous current cell and scroll position.
    ''' </summary>
    Private Sub BindControls()
        ' Does nothing until NewEntity or LoadXml has assigned a set list.
        If _setlist Is Nothing Then Return

        ' Suppress events while binding to prevent unwanted dirty flags
        isInitializing = True

        ' 1. Capture the current selection state before clearing the grid
        Dim selectedRow As Integer = -1
        Dim selectedCol As Integer = -1
        Dim firstDisplayedRow As Integer = -1
        ' Without a current cell all three values stay -1, and step 6 skips the restore.
        If dgvSongs.CurrentCell IsNot Nothing Then
            selectedRow = dgvSongs.CurrentCell.RowIndex
            selectedCol = dgvSongs.CurrentCell.ColumnIndex
            firstDisplayedRow = dgvSongs.FirstDisplayedScrollingRowIndex
        End If

        ' 2. Top details binding
        tbTitle.DataBindings.Clear()
        ' The old binding is cleared first because a second binding on Text would throw.
        ' OnPropertyChanged pushes each keystroke into Title right away.
        tbTitle.DataBindings.Add("Text", _setlist, "Title", False, DataSourceUpdateMode.OnPropertyChanged)

        ' 3. Transform Dictionary to sorted array for grid
        Dim sortedList As New List(Of clsSetList.clsSetListEntry)
        If _setlist.SetListEntries IsNot Nothing Then
            ' Entries are ordered by dictionary key, so keys stored as 3, 1, 2 are shown as 1, 2,
            ' 3.
            For Each kvp In _setlist.SetListEntries.OrderBy(Function(x) x.Key)
                sortedList.Add(kvp.Value)
            Next
        End If

        ' 4. Create a dedicated UI-bound list and point the BindingSource to it.
        _uiSetList = New BindingList(Of clsSetList.clsSetListEntry)(sortedList)
        _setlistbinding = New BindingSource()
        _setlistbinding.DataSource = _uiSetList

        ' 5. Configure Grid DataSource mapping
        Dim orderCol As New DataGridViewTextBoxColumn() With {.DataPropertyName = "Order", .HeaderText = "Order", .Width = 50, .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleCenter} _
                            , .ReadOnly = True}
        ' The Order column above is read-only, so only RenumberRows changes it. These columns map
        ' to entry properties through DataPropertyName.
        Dim playCmdCol As New DataGridViewTextBoxColumn() With {.DataPropertyName = "PlayCommand", .HeaderText = "Play Action", .Width = 100}
        Dim playDelayCol As New DataGridViewTextBoxColumn() With {.DataPropertyName = "PlayDelay", .HeaderText = "Pre-Delay", .Width = 80}
        Dim songCol As New DataGridViewTextBoxColumn() With {.DataPropertyName = "SongFile", .HeaderText = "Song File", .Width = 200}
        Dim nextCmdCol As New DataGridViewTextBoxColumn() With {.DataPropertyName = "NextCommand", .HeaderText = "End Action", .Width = 100}
        Dim nextDelayCol As New DataGridViewTextBoxColumn() With {.DataPropertyName = "NextDelay", .HeaderText = "Post-Delay", .Width = 80}


        With dgvSongs
            ' Header visual styles are turned off so that the custom header colours take effect.
            .EnableHeadersVisualStyles = False
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.Font = New Font(dgvSongs.Font, FontStyle.Bold Or FontStyle.Underline)
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersVisible = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            ' Turning off auto-generation keeps the grid to these six columns, and clearing the
            ' collection stops repeated calls from adding duplicate columns.
            .AutoGenerateColumns = False
            .Columns.Clear()

            .Columns.Add(orderCol)
            .Columns.Add(playCmdCol)
            .Columns.Add(playDelayCol)
            .Columns.Add(songCol)
            .Columns.Add(nextCmdCol)
            .Columns.Add(nextDelayCol)

            ' Binding raises DataBindingComplete, which sizes the two delay columns.
            .DataSource = _setlistbinding

            ' 6. Re-apply the current status to the grid 
            If selectedRow > -1 AndAlso selectedRow < .Rows.Count Then
                ' The scroll position is restored before CurrentCell is set. Both indices are
                ' checked against the new row count, so an old row 5 is not restored when only
                ' rows 0 to 4 exist.
                If firstDisplayedRow >= 0 AndAlso firstDisplayedRow < .Rows.Count Then
                    .FirstDisplayedScrollingRowIndex = firstDisplayedRow
                End If
                If selectedCol >= 0 AndAlso selectedCol < .Columns.Count Then
                    .CurrentCell = .Rows(selectedRow).Cells(selectedCol)
                    .Rows(selectedRow).Selected = True
                End If
            End If
        End With

        ' Edits made after this point mark the form dirty again.
        isInitializing = False
    End Sub


    ''' <summary>
    ''' Returns False without saving when the title box is blank or only whitespace. form_Closing
    ''' uses that result to keep the form open.
    ''' </summary>
    Private Function SaveCurrentData() As Boolean
        If tbTitle.Text.Trim() = "" Then
            MessageBox.Show("Please enter a Title before saving.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Copy the sorted UI list back into the setlist object
        _setlist.EntriesArray = _uiSetList.ToArray()

        ' isDirty is cleared only after Commit returns, so a Commit that throws leaves the unsaved
        ' state in place.
        clsShowSupport.Current.SetlistFiles.Commit(_setlist)

        logit("SetList saved: " & _setlist.Title)
        isDirty = False
        Return True
    End Function

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        ' Writes a status dump of the form, the set list and the logger to the log.
        Status()
    End Sub

    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        ' Hands this button to the logger to change its verbose state.
        logger.SetVerboseButtonState(DirectCast(sender, Button), True)
    End Sub

    ''' <summary>
    ''' Acts on the row and column of the last right click. The chosen action goes to the play
    ''' column or the end column, depending on which one was clicked.
    ''' </summary>
    Private Sub CommandCellEdit()

        ' Ensure you are using the correct index for your playlist items
        Dim entry As clsSetList.clsSetListEntry = _uiSetList.Item(_clickedRowIdx)
        Dim newCmd As clsSetList.clsSetListEntry.eSetListAction = PromptForCommand("Select Action", "Edit Command", Me)

        If _clickedColIdx = PLAYCOMMANDCOL Then entry.PlayCommand = newCmd
        If _clickedColIdx = NEXTCOMMANDCOL Then entry.NextCommand = newCmd

        isDirty = True
        ' Repaints the grid so the changed property shows up.
        dgvSongs.Refresh()
    End Sub

    Private Sub DelayCellEdit()
        Dim entry As clsSetList.clsSetListEntry = _uiSetList.Item(_clickedRowIdx)

        ' Shows the clicked delay as the default. Limits of 0 and 3600 are passed, and the prompt
        ' accepts only values strictly between them, so exactly 0 or 3600 seconds is refused.
        Dim currentSeconds As Double = If(_clickedColIdx = PLAYDELAYCOL, Convert.ToDouble(entry.PlayDelay), Convert.ToDouble(entry.NextDelay))
        Dim newSeconds As Double? = PromptForTimeString("Enter delay time (Format: 'mm:ss.xx' or 'sss.xx'):", "Edit Delay", currentSeconds, 0, 3600)

        ' Bailout if they Hit ESC/Cancel
        If newSeconds Is Nothing Then Return

        ' Assign to proper Decimal DB structure
        If _clickedColIdx = PLAYDELAYCOL Then entry.PlayDelay = CDec(newSeconds.Value)
        If _clickedColIdx = NEXTDELAYCOL Then entry.NextDelay = CDec(newSeconds.Value)

        ' The grid is repainted only when a value was accepted.
        isDirty = True
        dgvSongs.Refresh()
    End Sub

    Private Sub dgvSongs_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvSongs.CellMouseClick
        ' Reacts only to right clicks on data rows; header clicks have RowIndex -1.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso e.RowIndex >= 0 Then
            _clickedColIdx = e.ColumnIndex
            _clickedRowIdx = e.RowIndex

            ' Force focus to the clicked cell to trigger dgv.CurrentCell updates if needed,
            ' though we now explicitly use _clickedRowIdx everywhere in our logic.
            dgvSongs.CurrentCell = dgvSongs.Rows(_clickedRowIdx).Cells(_clickedColIdx)

            logit("right click on col " & _clickedColIdx.ToString & " row " & _clickedRowIdx.ToString)

            ' The literal cases match ORDERCOL to NEXTDELAYCOL.
            Select Case _clickedColIdx
                Case 0 ' Order Column
                    cmsOrderCell.Items.Clear()
                    cmsOrderCell.Items.Add("Insert Row After", Nothing, AddressOf RowInsert)
                    cmsOrderCell.Items.Add("Delete Current Row", Nothing, AddressOf RowDelete)
                    cmsOrderCell.Show(Cursor.Position)

                Case 1, 4 ' Action Commands
                    cmsCommandCell.Items.Clear()
                    cmsCommandCell.Items.Add("Edit Command", Nothing, AddressOf CommandCellEdit)
                    cmsCommandCell.Show(Cursor.Position)

                Case 2, 5 ' Time Delays
                    cmsDelayCell.Items.Clear()
                    cmsDelayCell.Items.Add("Edit Delay", Nothing, AddressOf DelayCellEdit)
                    cmsDelayCell.Show(Cursor.Position)

                Case 3 ' Song
                    cmsSongCell.Items.Clear()
                    cmsSongCell.Items.Add("Select Song...", Nothing, AddressOf SongCellEdit)
                    cmsSongCell.Show(Cursor.Position)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' If there are unsaved edits, Yes saves and keeps the form open when the save fails, Cancel
    ''' keeps it open, and No discards the edits. If there are none, the user only confirms the
    ''' exit. Each Close call passes through here, including those from LoadXml and NewEntity.
    ''' </summary>
    Private Sub form_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If isDirty Then
            Dim result = MessageBox.Show("You have unsaved changes. Would you like to save them before exiting?", "Save Changes", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
            If result = DialogResult.Yes Then
                If Not SaveCurrentData() Then
                    e.Cancel = True
                    Return
                End If
            ElseIf result = DialogResult.Cancel Then
                e.Cancel = True
                Return
            End If ' else DialogResult.No: discard changes and exit
        Else
            ' Standard exit confirmation
            If MessageBox.Show("Are you sure you want to exit?", "Confirm Exit", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                e.Cancel = True
                Return
            End If
        End If

        ' Reached only when the close goes ahead.
        logger_Term()
    End Sub

    ''' <summary>
    ''' Turns on the controls that form_Load disabled, once a set list exists.
    ''' </summary>
    Private Sub form_enable()
        tbTitle.Enabled = True
        btnSaveXML.Enabled = True

        With dgvSongs
            .Show()
            .Enabled = True
            .BringToFront()
        End With
    End Sub

    ''' <summary>
    ''' The grid stays hidden and disabled until a set list is created or loaded.
    ''' </summary>
    Private Sub form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        logger_init("SetList")
        logger.SetVerboseButtonState(Buttonv, False)
        showcontrol = New clsShowControl()

        tbTitle.Enabled = False
        btnSaveXML.Enabled = False

        ' Initialize the DataGridView size in song view - reuse for set list view
        With dgvSongs
            .Hide()
            .Enabled = False
            .Size = dgvsetlistsize
        End With
    End Sub



    Private Sub form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs after the form is visible, so the prompt has a shown owner. Each choice leads
        ' either to the enabled editor or to Me.Close.
        Select Case PromptForAction("Select Setlist action", "Music Show", Me)
            Case modHelpers.eEditAction.edit
                [exit]()

            Case modHelpers.eEditAction.[new]
                NewEntity()

            Case modHelpers.eEditAction.load
                LoadXml()

        End Select
    End Sub

    ''' <summary>
    ''' When GetSetList does not report a loaded set list, the form closes without binding anything.
    ''' </summary>
    Private Sub LoadXml()

        ' initialize for Edit existing setlist xml file
        _setlist = clsShowSupport.Current.GetSetList("", Nothing)

        If _setlist.IsLoaded Then
            form_enable()
            logit(_setlist.Status)
            BindControls()
            ' Reset after binding, so a freshly loaded list counts as unchanged.
            isDirty = False
        Else
            Me.Close()
        End If
    End Sub

    Private Sub NewEntity()

        ' verify it's not already existing in list class... only do if a list
        ' use file save window to create file (add new entry)
        ' which will update the music library.

        Dim result As modHelpers.EntityPromptResult = PromptForEntity(eEditType.setlist, showcontrol, Me)
        ' Any result other than OK closes the form.
        If result.Action = DialogResult.OK Then

            ' create class object, set Title, save to file

            _setlist = New clsSetList With {
                .Title = result.Title
            }
            _setlist.CreateSetList(6)

            form_enable()
            BindControls()
            ' A new set list starts dirty, so closing asks to save it even when nothing was
            ' edited.
            isDirty = True
        Else
            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' While a grid cell is being edited, Enter inserts a line break at the caret instead of ending
    ''' the edit. For example, a caret at 4 in "abcdef" gives "abcd", a line break, then "ef", with
    ''' the caret moved past the two inserted characters. All other keys keep their default
    ''' handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Enter AndAlso dgvSongs.IsCurrentCellInEditMode Then
            Dim tb = TryCast(dgvSongs.EditingControl, TextBox)
            If tb IsNot Nothing Then
                Dim curPos = tb.SelectionStart
                tb.Text = tb.Text.Insert(curPos, vbCrLf)
                tb.SelectionStart = curPos + vbCrLf.Length
                Return True ' Handled
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub RenumberRows()
        ' Order numbers run from 1, in list order.
        For i = 0 To _uiSetList.Count - 1
            _uiSetList(i).Order = i + 1
        Next
    End Sub

    Private Sub RowDelete()
        ' The bounds check ignores a stale click index that no longer points to a row.
        If _clickedRowIdx >= 0 AndAlso _clickedRowIdx < _uiSetList.Count Then
            _uiSetList.RemoveAt(_clickedRowIdx)
            RenumberRows()
            isDirty = True
            BindControls()
        End If
    End Sub

    Private Sub RowInsert()
        ' The blank entry goes directly after the clicked row. Clicking the last of 3 rows (index
        ' 2) gives newIdx 3, which equals Count, so the entry is appended.
        Dim newIdx As Integer = _clickedRowIdx + 1
        Dim newEntry As New clsSetList.clsSetListEntry()
        If newIdx >= _uiSetList.Count Then
            _uiSetList.Add(newEntry)
        Else
            _uiSetList.Insert(newIdx, newEntry)
        End If
        RenumberRows()
        isDirty = True
        BindControls()
    End Sub

    Private Sub SongCellEdit()
        ' Acts on the row of the last right click.
        Dim entry As clsSetList.clsSetListEntry = _uiSetList.Item(_clickedRowIdx)

        ' Launch the song picker
        Dim selectedFile As String = showcontrol.showsupport.SongFile(False, Nothing).File

        ' If the user successfully selected a file (didn't escape out)
        If Not String.IsNullOrEmpty(selectedFile) Then
            ' 1. Update underlying properties for the target song line
            entry.SongFile = selectedFile

            ' 2. Call the built-in song parser 
            entry.LoadSong()

            isDirty = True
            ' 3. Refresh the grid to show the changes
            dgvSongs.Refresh()
        End If
    End Sub

    Private Sub Status()
        ' A header block is written before the status lines.
        logger.Request_FlowerBox(My.Application.Info.AssemblyName, "--Status--", lorvitroMessage.eSeverity.Info, False)

        Dim stack As New lorvitroStack
        ' The form position and size are pushed first, followed by the set list and logger status
        ' when they exist.
        stack.PushStatus("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", 21)
        If _setlist IsNot Nothing Then
            stack.Push(_setlist.Status, lorvitroMessage.eSeverity.Info)
        End If
        If logger IsNot Nothing Then
            stack.Push(logger.Status, lorvitroMessage.eSeverity.Info)
        End If

        logit(stack)
    End Sub

    ' =============================================
    ' Control Exit 
    ' =============================================
    Private Sub [exit]()
        ' Bracketed because Exit is a reserved word. Closing goes through form_Closing like every
        ' other close.
        Me.Close()
    End Sub

    Private Sub ButtonEnd_Click(sender As Object, e As EventArgs) Handles ButtonEnd.Click
        Me.Close()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        ' Opens the help for the SetList topic.
        clsMusicShow.ShowHelp("SetList", "")
    End Sub

    Private Sub btnSaveXML_Click(sender As Object, e As EventArgs) Handles btnSaveXML.Click
        ' The result is ignored because SaveCurrentData shows its own validation message.
        SaveCurrentData()
    End Sub

    Private Sub Btnsaveas_Click(sender As Object, e As EventArgs) Handles Btnsaveas.Click
    End Sub


#End Region


#Region "Songview specific docked sub form"


    Private Sub dgvSongs_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvSongs.CellFormatting
        ' Delay columns 2 and 5 show the bound entry's delay as formatted time rather than the raw
        ' number. FormattingApplied tells the grid to use e.Value as it is.
        If e.ColumnIndex = 2 OrElse e.ColumnIndex = 5 Then
            If e.RowIndex > -1 Then
                Dim rowObj As clsSetList.clsSetListEntry = TryCast(dgvSongs.Rows(e.RowIndex).DataBoundItem, clsSetList.clsSetListEntry)
                If rowObj IsNot Nothing Then
                    Dim val As Decimal = If(e.ColumnIndex = 2, Convert.ToDouble(rowObj.PlayDelay), Convert.ToDouble(rowObj.NextDelay))
                    clsMusicShow.ShowTime(val, e.Value)
                    e.FormattingApplied = True
                End If
            End If
        End If
    End Sub
    Private Sub dgvSongs_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvSongs.DataBindingComplete
        ' Runs after each binding, widening the delay columns to their formatted text and
        ' repainting them.
        dgvSongs.AutoResizeColumn(2, DataGridViewAutoSizeColumnMode.AllCells)
        dgvSongs.AutoResizeColumn(5, DataGridViewAutoSizeColumnMode.AllCells)
        dgvSongs.InvalidateColumn(2)
        dgvSongs.InvalidateColumn(5)
    End Sub

    ''' <summary>
    ''' Builds and shows a modal time-entry dialog. The FormClosing check keeps it open until the
    ''' input parses and falls inside the range. It returns the parsed seconds on OK, or Nothing on
    ''' Cancel or when the window is closed.
    ''' </summary>
    Private Function PromptForTimeString(promptText As String, title As String, ByVal defaultValue As Double, ByVal minVal As Double, ByVal maxVal As Double) As Double?

        Using prompt As New Form()
            prompt.Width = 380
            prompt.Height = 180
            prompt.FormBorderStyle = FormBorderStyle.FixedDialog
            prompt.Text = title
            prompt.StartPosition = FormStartPosition.CenterParent
            prompt.MaximizeBox = False
            prompt.MinimizeBox = False
            Dim textLabel As New Label() With {.Left = 20, .Top = 15, .Width = 340, .Height = 35, .Text = promptText}
            Dim inputTextBox As New TextBox() With {.Left = 20, .Top = 55, .Width = 320}

            ' Format the default value into min:sec.ms
            Dim defaultDeci As New Decimal(defaultValue)
            ' The text box starts with the default value in the same time format used by the grid.
            clsMusicShow.ShowTime(defaultDeci, inputTextBox.Text)

            Dim confirmation As New Button() With {.Text = "OK", .Left = 160, .Top = 95, .Width = 85, .DialogResult = DialogResult.OK}
            Dim cancelation As New Button() With {.Text = "Cancel", .Left = 255, .Top = 95, .Width = 85, .DialogResult = DialogResult.Cancel}

            prompt.Controls.Add(textLabel)
            prompt.Controls.Add(inputTextBox)
            prompt.Controls.Add(confirmation)
            prompt.Controls.Add(cancelation)
            prompt.AcceptButton = confirmation
            prompt.CancelButton = cancelation

            ' Strict Validation Logic
            AddHandler prompt.FormClosing, Sub(senderObj, eArgs)
                                               ' Validation runs only for OK. Cancel, Escape or the
                                               ' window's close box skip it, and the method then
                                               ' returns Nothing.
                                               If prompt.DialogResult = DialogResult.OK Then
                                                   Dim parsedSeconds As Double
                                                   ' Attempt to parse time (handles "mm:ss.xx" or raw "sss.xx")
                                                   If Not clsMusicShow.ShowSeconds(inputTextBox.Text, parsedSeconds) Then
                                                       MessageBox.Show("Please enter a valid time format: 'mm:ss.xx' or raw 'sss.xx'.", "Format Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                       eArgs.Cancel = True
                                                   ElseIf parsedSeconds <= minVal OrElse parsedSeconds >= maxVal Then ' Expect strict > < boundaries
                                                       Dim formatMin As String = Nothing, formatMax As String = Nothing
                                                       clsMusicShow.ShowTime(New Decimal(minVal), formatMin)
                                                       clsMusicShow.ShowTime(New Decimal(maxVal), formatMax)
                                                       MessageBox.Show($"Value must be strictly between {formatMin} and {formatMax}.", "Range Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                       ' Cancelling the close keeps the dialog open with
                                                       ' the text as typed.
                                                       eArgs.Cancel = True
                                                   End If
                                               End If
                                           End Sub

            If prompt.ShowDialog(Me) = DialogResult.OK Then
                Dim finalSecs As Double
                ' The text is parsed again here because the value parsed in the closing handler is
                ' local to it.
                If clsMusicShow.ShowSeconds(inputTextBox.Text, finalSecs) Then Return finalSecs
            End If
        End Using

        ' Nothing for a nullable Double gives the caller a null value.
        Return Nothing
    End Function

#End Region

#Region "field changes"
    Private Sub tbTitle_TextChanged(sender As Object, e As EventArgs) Handles tbTitle.TextChanged
        ' Text set by the binding inside BindControls does not count as an edit.
        If Not isInitializing Then
            isDirty = True
        End If
    End Sub

#End Region
End Class
