' Edits a set list in a grid and saves it through the show repository. When the form is shown it
' loops on an action prompt until the user exits or a new or existing set list is ready.
' BindControls then copies the set list's keyed entries, in key order, into a BindingList that the
' read-only grid shows through a BindingSource. Each mouse click stores the clicked row and column
' in fields, and the edit helpers and context menu actions use them to change that entry and set
' isDirty. Save writes the list back as an array and commits the entry. Closing offers to save any
' changes and then shuts down the logger.
Imports System.ComponentModel
Imports ixdevio
Public Class frmSetList

    ' --- Constants for Grid Columns ---
    Private Const ORDERCOL As Integer = 0
    ''' <summary>
    ''' These indexes must match the order in which BindControls adds the columns, because the
    ''' click, formatting and resize handlers choose their behaviour by column index alone.
    ''' </summary>
    Private Const PLAYCOMMANDCOL As Integer = 1
    Private Const PLAYDELAYCOL As Integer = 2
    Private Const SONGCOL As Integer = 3
    Private Const NEXTCOMMANDCOL As Integer = 4
    Private Const NEXTDELAYCOL As Integer = 5

    ''' <summary>
    ''' Registered only by logger_init, so any exception that escapes a UI event handler after Load
    ''' ends the whole process through Process_Global_Exception.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(sender As Object, e As Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        ' Note: e.ExceptionObject is not guaranteed to be an Exception object.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        ' An exception built here was never thrown, so its StackTrace is Nothing and the stack
        ' trace log line carries no trace.
        If ex Is Nothing Then
            ' Handle non-CLS compliant exceptions
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Writes the message and the stack trace as two error entries, flushes them, then ends the
    ''' process with exit code 1; if the logger was never created the process still exits but
    ''' nothing is recorded.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        ' --- 1. Log the Exception ---
        Dim logMessage = $"Unhandled Exception ({context}): {ex.Message}"

        If logger IsNot Nothing Then
            logger.Logit(logMessage, lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            ' The flush has to come before Environment.Exit, which ends the process at once, so
            ' any buffered messages would otherwise be lost.
            logger.Save_Messages()
        End If

        ' --- 2. Exit ---
        ' Force the application to close.
        ' This ensures no corrupted state remains running.
        Environment.Exit(1) ' Exit code 1 indicates an error

    End Sub

#Region "logger"
    ''' <summary>
    ''' Stays Nothing until form_Load calls logger_init, which is why each logit overload checks it
    ''' before use.
    ''' </summary>
    Public WithEvents logger As lorvitroClient_Log
    Private Sub logger_init(Optional clientname As String = "",
                            Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal,
                            Optional realtimelogging As Boolean = False)
        ' Register the handler to catch exceptions on the UI thread
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        ' Register the handler to catch unhandled exceptions on non-UI threads and tasks
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        ' The logger is built only after both global handlers are attached, so an exception during
        ' its construction already takes the logging and exit path.
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub
    ''' <summary>
    ''' Runs only from form_Closing once the close is going ahead. Detaching the handlers first
    ''' means a later exception no longer forces an exit, and any error raised by Term is swallowed
    ''' so it cannot stop the form from closing.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        ' Catch and handle any further errors
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' All three overloads silently drop the message when no logger exists, so they are harmless to
    ''' call before form_Load.
    ''' </summary>
    Public Sub logit(message As lorvitroMessages.lorvitroMessage,
                     Optional responsereq As Boolean = False)
        If logger Is Nothing Then Exit Sub
        logger.Logit(message, responsereq)
    End Sub
    Public Sub logit(message As String,
                     Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo,
                     Optional responsereq As Boolean = False)
        If logger Is Nothing Then Exit Sub
        logger.Logit(message, severity, responsereq)
    End Sub
    Public Sub logit(stack As lorvitroMessages,
                     Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        ' A Nothing stack is ignored before the logger check, so a missing status never reaches
        ' the logger.
        If stack Is Nothing Then Exit Sub
        If logger Is Nothing Then Exit Sub
        logger.Logit(stack, severity, "logit")
    End Sub
#End Region

#Region "General Form Handlers"
    ''' <summary>
    ''' Applied to the grid while it is hidden in form_Load.
    ''' </summary>
    Dim dgvsetlistsize As New System.Drawing.Size(630, 350)
    ''' <summary>
    ''' Rebuilds the title binding, the row list and all six grid columns from _setlist on every
    ''' call, and does nothing when no set list is loaded. isInitializing is held True throughout so
    ''' the Text change caused by rebinding the title does not mark the set list dirty.
    ''' </summary>
    Private Sub BindControls()
        If _setlist Is Nothing Then
            Exit Sub
        End If
        isInitializing = True

        ' --- Save current selection before wiping the data ---
        Dim selectedRow As Integer = -1
        ' The current cell and scroll row are saved because clearing the columns and resetting
        ' DataSource below discard both; -1 means nothing to restore.
        Dim selectedCol As Integer = -1
        Dim scrollRow As Integer = -1
        If dgvSongs.CurrentCell IsNot Nothing Then
            selectedRow = dgvSongs.CurrentCell.RowIndex
            selectedCol = dgvSongs.CurrentCell.ColumnIndex
            scrollRow = dgvSongs.FirstDisplayedScrollingRowIndex
        End If

        ' --- Clear Databindings on Title ---
        tbTitle.DataBindings.Clear()

        ' --- Rebind Setlist Title ---
        tbTitle.DataBindings.Add("Text", _setlist, "EntityName", False, DataSourceUpdateMode.OnPropertyChanged)

        ' Convert Dictionary to List
        Dim entriesList As New List(Of ixdevio.SetList.SetListEntry)
        If _setlist.SetListEntries IsNot Nothing Then
            ' The rows follow ascending dictionary key, so keys 3, 1 and 2 give rows in the order
            ' 1, 2, 3. From here on the BindingList order is the row order, and Save writes back
            ' that order rather than the keys.
            For Each kvp In _setlist.SetListEntries.OrderBy(Function(x) x.Key)
                entriesList.Add(kvp.Value)
            Next
        End If

        ' Create BindingList from the sorted list
        _uiSetList = New BindingList(Of SetList.SetListEntry)(entriesList)

        ' --- Bind DGV ---
        _setlistbinding.DataSource = _uiSetList

        ' --- Configure Columns (inline, evaluate once) ---
        Dim shadeColor As Color = Color.FromArgb(236, 252, 238)
        With dgvSongs
            ' --- 0 Row Order --- Add-In column order
            Dim cOrder As New DataGridViewTextBoxColumn With {
                .DataPropertyName = "Order",
                .HeaderText = "Order",
                .Width = 50,
                .ReadOnly = True,
                .SortMode = DataGridViewColumnSortMode.NotSortable,
                .DefaultCellStyle = New DataGridViewCellStyle With {
                    .Alignment = DataGridViewContentAlignment.MiddleCenter,
                    .BackColor = Color.FromArgb(245, 245, 245)
                }
            }

            ' --- 1 Play Command ---
            Dim cPlayAction As New DataGridViewTextBoxColumn With {
                .DataPropertyName = "PlayCommand",
                .HeaderText = "Play Action",
                .Width = 100,
                .ReadOnly = True,
                .SortMode = DataGridViewColumnSortMode.NotSortable,
                .DefaultCellStyle = New DataGridViewCellStyle With {
                    .BackColor = shadeColor
                }
            }

            ' --- 2 Play Delay ---
            Dim cPreDelay As New DataGridViewTextBoxColumn With {
                .DataPropertyName = "PlayDelay",
                .HeaderText = "Pre-Delay",
                .Width = 80,
                .ReadOnly = True,
                .SortMode = DataGridViewColumnSortMode.NotSortable,
                .DefaultCellStyle = New DataGridViewCellStyle With {
                    .BackColor = shadeColor
                }
            }

            ' --- 3 Song File ---
            Dim cSongFile As New DataGridViewTextBoxColumn With {
                .DataPropertyName = "SongFile",
                .HeaderText = "Song File",
                .Width = 200,
                .ReadOnly = True,
                .SortMode = DataGridViewColumnSortMode.NotSortable,
                .DefaultCellStyle = New DataGridViewCellStyle With {
                    .BackColor = shadeColor
                }
            }

            ' --- 4 Next Command ---
            Dim cNextAction As New DataGridViewTextBoxColumn With {
                .DataPropertyName = "NextCommand",
                .HeaderText = "End Action",
                .Width = 100,
                .ReadOnly = True,
                .SortMode = DataGridViewColumnSortMode.NotSortable,
                .DefaultCellStyle = New DataGridViewCellStyle With {
                    .BackColor = shadeColor
                }
            }

            ' --- 5 Next Delay ---
            Dim cPostDelay As New DataGridViewTextBoxColumn With {
                .DataPropertyName = "NextDelay",
                .HeaderText = "Post-Delay",
                .Width = 80,
                .ReadOnly = True,
                .SortMode = DataGridViewColumnSortMode.NotSortable,
                .DefaultCellStyle = New DataGridViewCellStyle With {
                    .BackColor = shadeColor
                }
            }

            ' --- Set DGV Header Style (One-time) ---
            .EnableHeadersVisualStyles = False
            ' EnableHeadersVisualStyles must be False first, or the system theme overrides these
            ' header colours.
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.Font = New Font(.Font, FontStyle.Bold Or FontStyle.Underline)
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' --- Populate DGV ---
            .ReadOnly = True
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .RowHeadersVisible = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            ' With AutoGenerateColumns off, only the six columns added below appear, bound by
            ' DataPropertyName; it is set before DataSource so no extra columns are created from
            ' the entry's properties.
            .AutoGenerateColumns = False
            ' Clearing first keeps a repeat call from doubling the columns.
            .Columns.Clear()
            .Columns.Add(cOrder)            ' 0
            .Columns.Add(cPlayAction)       ' 1
            .Columns.Add(cPreDelay)         ' 2
            .Columns.Add(cSongFile)         ' 3
            .Columns.Add(cNextAction)       ' 4
            .Columns.Add(cPostDelay)        ' 5
            .DataSource = _setlistbinding

            ' --- Restore the scroll position and selection ---
            If selectedRow > -1 AndAlso selectedRow < .Rows.Count Then
                If scrollRow >= 0 AndAlso scrollRow < .Rows.Count Then
                    .FirstDisplayedScrollingRowIndex = scrollRow
                End If

                If selectedCol >= 0 AndAlso selectedCol < .Columns.Count Then
                    .CurrentCell = .Rows(selectedRow).Cells(selectedCol)
                    .Rows(selectedRow).Selected = True
                End If
            End If

        End With
        isInitializing = False
    End Sub
    ''' <summary>
    ''' Each menu's items are cleared and rebuilt on every right click, so handlers never pile up
    ''' across clicks.
    ''' </summary>
    Private WithEvents cmsCommandCell As New ContextMenuStrip
    Private WithEvents cmsDelayCell As New ContextMenuStrip
    Private WithEvents cmsOrderCell As New ContextMenuStrip
    Private WithEvents cmsSongCell As New ContextMenuStrip
    ''' <summary>
    ''' Set by every edit and by a new set list, cleared after a load and after a successful save;
    ''' form_Closing reads it to decide whether to offer saving.
    ''' </summary>
    Private isDirty As Boolean = False
    Private isInitializing As Boolean = False
    ''' <summary>
    ''' The repository entry that owns _setlist; Save commits this entry, so the typed set list
    ''' changes are saved through it.
    ''' </summary>
    Private showentry As ShowRepository.ShowEntry
    Private showRepo As ShowRepository

    ''' <summary>
    ''' Renames the loaded set list and saves it. The title is set on both the object and the text
    ''' box so Save's empty-title check and the commit both see it, and the same showentry is
    ''' committed under the new name.
    ''' </summary>
    Private Sub Btnsaveas_Click(sender As Object, e As EventArgs) Handles Btnsaveas.Click
        Dim result = modHelpers.PromptForTitle(ShowRepository.eEntryType.SETLIST, Me, "")
        If result.Result = DialogResult.OK Then
            If _setlist IsNot Nothing Then
                _setlist.EntityName = result.Title
            End If
            tbTitle.Text = result.Title
            Save()
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Save()
    End Sub

    Private Sub ButtonEnd_Click(sender As Object, e As EventArgs) Handles ButtonEnd.Click
        Me.Close()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.SetListEditor)
    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Status()
    End Sub
    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        ' The True argument to SetVerboseButtonState here, against False when form_Load first sets
        ' up the button, is the only difference between the two calls.
        logger.SetVerboseButtonState(sender, True)
    End Sub

#Region "ContextMenus"
    ''' <summary>
    ''' Both are set by dgvSongs_CellMouseClick before any editor runs, and the context menu actions
    ''' read them later when an item is chosen, so they always refer to the most recent cell click.
    ''' </summary>
    Private _clickedColIdx As Integer = -1
    Private _clickedRowIdx As Integer = -1
    Private _setlist As SetList
    Private _setlistbinding As BindingSource
    Private _uiSetList As BindingList(Of SetList.SetListEntry)

    ' Renumber Rows based on current order of _uiSetList
    Private Sub RenumberRows()
        For i = 0 To _uiSetList.Count - 1
            _uiSetList(i).Order = i + 1
        Next
    End Sub

    ''' <summary>
    ''' Asks for a command and stores whatever PromptForCommand returns in the play or end command,
    ''' according to the clicked column. It marks the set list dirty every time, even when the value
    ''' is unchanged.
    ''' </summary>
    Private Sub CommandCellEdit()
        ' Edit action
        Dim selectedEntry = _uiSetList(_clickedRowIdx)
        Dim selectedaction = modHelpers.PromptForCommand("Select Action", "Edit Command", Me)
        If _clickedColIdx = PLAYCOMMANDCOL Then
            selectedEntry.PlayCommand = selectedaction
        End If
        If _clickedColIdx = NEXTCOMMANDCOL Then
            selectedEntry.NextCommand = selectedaction
        End If
        isDirty = True
        ' Refresh redraws the grid so the changed property shows in its cell.
        dgvSongs.Refresh()
    End Sub

    ''' <summary>
    ''' Delays are held as Decimal seconds. The prompt is seeded with the current value as a Double
    ''' and limited to 0 through 3600 seconds, so a delay of 90.5 seconds comes back as the Double
    ''' 90.5 and is stored as Decimal 90.5.
    ''' </summary>
    Private Sub DelayCellEdit()
        ' Edit delay in seconds
        Dim selectedEntry = _uiSetList(_clickedRowIdx)
        Dim curDelay As Double
        If _clickedColIdx = PLAYDELAYCOL Then
            curDelay = CDbl(selectedEntry.PlayDelay)    ' currently in seconds
        Else
            curDelay = CDbl(selectedEntry.NextDelay)    ' currently in seconds
        End If
        ' Prompt for new time delay value (0 to 1 hour)
        Dim result = modHelpers.PromptForTimeString("Enter delay time (Format: 'mm:ss.xx' or 'sss.xx'):", "Edit Delay", curDelay, 0, 3600, Me)

        ' Nothing means the prompt was cancelled, so the entry and the dirty flag stay as they
        ' were.
        If result IsNot Nothing Then
            ' Assign the double value back into the Decimal variable
            Dim newDelay As Double = result
            If _clickedColIdx = PLAYDELAYCOL Then
                selectedEntry.PlayDelay = New Decimal(newDelay) ' Assign the Double to the Decimal
            End If
            If _clickedColIdx = NEXTDELAYCOL Then
                selectedEntry.NextDelay = New Decimal(newDelay) ' Assign the Double to the Decimal
            End If
            isDirty = True
            dgvSongs.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a song entry from the repository and stores its name in the clicked row.
    ''' A cancelled pick or an empty name returns before any change, and LoadSong is called only
    ''' after SongFile holds the new name.
    ''' </summary>
    Private Sub SongCellEdit()
        ' Edit song file
        Dim selectedEntry = _uiSetList(_clickedRowIdx)
        Dim selectedSong As ShowRepository.ShowEntry = Nothing
        selectedSong = ShowRepository.Current.PromptSongEntry(Me, False)
        If selectedSong Is Nothing Then Return
        If String.IsNullOrEmpty(selectedSong.EntityName) Then Return
        selectedEntry.SongFile = selectedSong.EntityName
        selectedEntry.LoadSong()
        isDirty = True

        ' Refresh the grid to show the new selection
        dgvSongs.Refresh()
    End Sub
#End Region

#Region "Common"

    ''' <summary>
    ''' Displays the delay cells through clsMusicShow.ShowTime, taking the value from the bound
    ''' entry rather than from e.Value. stringValue starts as the cell's raw value and is replaced
    ''' by whatever ShowTime leaves in it.
    ''' </summary>
    Private Sub dgvSongs_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvSongs.CellFormatting
        ' Format the Delay columns
        If e.ColumnIndex = PLAYDELAYCOL OrElse e.ColumnIndex = NEXTDELAYCOL Then
            ' Ensure it's not a header row
            If e.RowIndex > -1 Then
                ' Get the underlying SetListEntry object bound to this row
                Dim setlistEntry As SetList.SetListEntry = TryCast(dgvSongs.Rows(e.RowIndex).DataBoundItem, SetList.SetListEntry)

                If setlistEntry IsNot Nothing Then
                    ' The Decimal delay is turned into a Double and then back into the Decimal
                    ' variable because both branches of If share the Double type.
                    Dim decimalValue As Decimal = If(e.ColumnIndex = PLAYDELAYCOL, CDbl(setlistEntry.PlayDelay), CDbl(setlistEntry.NextDelay))
                    Dim stringValue As String = e.Value
                    clsMusicShow.ShowTime(decimalValue, stringValue)
                    e.Value = stringValue

                    ' Mark the formatting as applied
                    e.FormattingApplied = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps each column and mouse button to an action. In the command, delay and song columns a
    ''' left click edits at once and a right click opens a one-item menu for the same edit. The
    ''' Order column answers only to a right click, with insert and delete.
    ''' </summary>
    Private Sub dgvSongs_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvSongs.CellMouseClick
        ' Header clicks have RowIndex -1 and would break the row lookups below.
        If e.RowIndex < 0 Then Exit Sub

        ' Save dgv update data state to clicked locations
        _clickedColIdx = e.ColumnIndex
        _clickedRowIdx = e.RowIndex

        ' The current cell follows the clicked cell so the highlight shows which row an edit or
        ' menu action will change.
        dgvSongs.CurrentCell = dgvSongs.Rows(_clickedRowIdx).Cells(_clickedColIdx)

        Select Case _clickedColIdx

            Case ORDERCOL   ' Order column
                If e.Button = MouseButtons.Right Then  ' Only Row change is via the Right Mouse Button
                    cmsOrderCell.Items.Clear()
                    cmsOrderCell.Items.Add("Insert Row After", Nothing, Sub(a, b)
                                                                            RowInsert()
                                                                        End Sub)
                    Dim deleteitem As ToolStripItem = cmsOrderCell.Items.Add("Delete Current Row", Nothing, Sub(a, b)
                                                                                                                RowDelete()
                                                                                                            End Sub)
                    ' With one row left, delete is greyed out, so this menu can never empty the
                    ' list.
                    deleteitem.Enabled = _uiSetList.Count > 1 ' Disable if only one row
                    cmsOrderCell.Show(Cursor.Position)
                End If

            Case PLAYCOMMANDCOL, NEXTCOMMANDCOL
                If e.Button = MouseButtons.Left Then  ' Only command edit is the left button
                    CommandCellEdit()
                ElseIf e.Button = MouseButtons.Right Then  ' Special action is via the Right Mouse Button
                    cmsCommandCell.Items.Clear()
                    cmsCommandCell.Items.Add("Edit Command", Nothing, Sub(a, b)
                                                                          CommandCellEdit()
                                                                      End Sub)
                    cmsCommandCell.Show(Cursor.Position)
                End If

            Case PLAYDELAYCOL, NEXTDELAYCOL
                If e.Button = MouseButtons.Left Then  ' Only delay edit is via the Left Mouse Button
                    DelayCellEdit()
                ElseIf e.Button = MouseButtons.Right Then    ' Special action is via the Right Mouse Button
                    cmsDelayCell.Items.Clear()
                    cmsDelayCell.Items.Add("Edit Delay", Nothing, Sub(a, b)
                                                                      DelayCellEdit()
                                                                  End Sub)
                    cmsDelayCell.Show(Cursor.Position)
                End If

            Case SONGCOL
                If e.Button = MouseButtons.Left Then  ' Only song edit is via the Left Mouse Button
                    SongCellEdit()
                ElseIf e.Button = MouseButtons.Right Then    ' Special action is via the Right Mouse Button
                    cmsSongCell.Items.Clear()
                    cmsSongCell.Items.Add("Select Song...", Nothing, Sub(a, b)
                                                                         SongCellEdit()
                                                                     End Sub)
                    cmsSongCell.Show(Cursor.Position)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Fits the two delay columns to their text after each bind; 2 and 5 are the same indexes as
    ''' PLAYDELAYCOL and NEXTDELAYCOL. Invalidating them repaints the cells with the new widths.
    ''' </summary>
    Private Sub dgvSongs_DataBindingComplete(
        sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvSongs.DataBindingComplete
        ' Auto fit Delay columns
        dgvSongs.AutoResizeColumn(2, DataGridViewAutoSizeColumnMode.AllCells)
        dgvSongs.AutoResizeColumn(5, DataGridViewAutoSizeColumnMode.AllCells)
        dgvSongs.InvalidateColumn(2)
        dgvSongs.InvalidateColumn(5)
    End Sub

    ''' <summary>
    ''' There are three cases. With unsaved changes the user chooses Yes, No or Cancel, and Yes
    ''' cancels the close if Save fails; a clean, loaded set list only asks for confirmation; with
    ''' no set list the form closes without asking. Every cancel returns early, so logger_Term runs
    ''' only when the form really closes.
    ''' </summary>
    Private Sub form_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If isDirty AndAlso _setlist IsNot Nothing Then
            Dim result As DialogResult = MessageBox.Show("You have unsaved changes. Would you like to save them before exiting?",
                                                         "Save Changes",
                                                         MessageBoxButtons.YesNoCancel,
                                                         MessageBoxIcon.Warning)
            If result = DialogResult.Cancel Then       ' Cancel the close operation if the user clicked Cancel.
                e.Cancel = True
                Return
            ElseIf result = DialogResult.Yes Then  ' Save the changes if the user clicked Yes.
                If Not Save() Then
                    e.Cancel = True
                    Return
                End If
            End If
        ElseIf _setlist IsNot Nothing Then
            Dim result As DialogResult = MessageBox.Show("Are you sure you want to exit?",
                                                         "Confirm Exit",
                                                         MessageBoxButtons.YesNo,
                                                         MessageBoxIcon.Question)
            If result = DialogResult.No Then
                e.Cancel = True
                Return
            End If
        End If

        logger_Term()
    End Sub

    ''' <summary>
    ''' Undoes the hiding done in form_Load, once a set list is ready to show.
    ''' </summary>
    Private Sub form_enable()
        With dgvSongs
            .Show()
            .Enabled = True
            .BringToFront()
        End With
    End Sub

    ''' <summary>
    ''' Starts the logger first so everything after it can log. Save and the title stay locked and
    ''' the grid hidden until a set list exists. The BindingSource is created here because
    ''' BindControls assigns its DataSource without checking it.
    ''' </summary>
    Private Sub form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        logger_init("SetList")
        logger.SetVerboseButtonState(Buttonv, False)
        showRepo = New ShowRepository
        tbTitle.ReadOnly = True
        btnSave.Enabled = False

        ' Hide grid until we have data
        With dgvSongs
            .Hide()
            .Enabled = False
            .Size = dgvsetlistsize
        End With
        _setlistbinding = New BindingSource
        ApplyTheme(Me)
    End Sub

    ''' <summary>
    ''' Keeps asking until exit is chosen or a new or loaded set list succeeds. A cancelled new
    ''' entry simply asks again, and a failed load shows a warning first; exit closes with no set
    ''' list, so form_Closing skips its prompts.
    ''' </summary>
    Private Sub form_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Dim selection As modHelpers.eEditAction
        Dim ActionPrompt = True
        While ActionPrompt = True
            selection = modHelpers.PromptForAction("SetList", "Music Show", Me)
            Select Case selection
                Case modHelpers.eEditAction.doExit
                    ActionPrompt = False
                    [exit]()
                Case modHelpers.eEditAction.doNew ' Create a new SetList
                    If NewEntity() Then ActionPrompt = False
                Case modHelpers.eEditAction.doLoad ' Edit existing SetList
                    If LoadExisting() Then
                        ActionPrompt = False
                    Else
                        MessageBox.Show("Failed to load the selected file, or the action was cancelled.",
                                    "Load Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
            End Select
        End While
    End Sub
    ''' <summary>
    ''' Returns False only when the user picks no entry. _setlist must be set before BindControls,
    ''' which exits early on Nothing, and isDirty is cleared last so loading does not count as a
    ''' change.
    ''' </summary>
    Private Function LoadExisting() As Boolean
        showentry = ShowRepository.Current.PromptSetListEntry(Me)
        If showentry Is Nothing Then Return False
        _setlist = showentry.GetTypedObject(Of SetList)()
        btnSave.Enabled = True  ' Now that a Show is selected, enable save
        form_enable()   ' make UI viewable
        BindControls()  ' Bind UI
        isDirty = False ' Reset dirty flag since we just loaded data
        Return True
    End Function

    ''' <summary>
    ''' Creates a repository entry and sets up its set list from the prompted title and length,
    ''' which is converted with CInt. It returns False when the prompt is not OK or no entry is
    ''' created. Unlike a load, the result is marked dirty, so closing offers to save even if
    ''' nothing was edited.
    ''' </summary>
    Private Function NewEntity() As Boolean
        ' Prompt for a title and length to create a SetList
        Dim response = modHelpers.PromptForEntry(ShowRepository.eEntryType.SETLIST, Me)
        If response.Result = DialogResult.OK Then
            showentry = ShowRepository.Current.NewSetListEntry()
            If showentry Is Nothing Then Return False
            _setlist = showentry.GetTypedObject(Of SetList)()
            _setlist.Create(response.Title, CInt(response.Length))
            btnSave.Enabled = True  ' Now that a Show is selected, enable save
            form_enable()   ' make UI viewable
            BindControls()  ' Bind UI
            isDirty = True ' Mark as dirty since we just created a new SetList
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Pressing Enter while a grid text cell is being edited inserts a line break at the caret
    ''' instead of committing the edit. For example, with the caret at 5 the CRLF goes in at 5 and
    ''' the caret moves to 7. All other keys fall through to the base handling.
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

    ''' <summary>
    ''' The index check ignores a stale click position; after removal the remaining rows are
    ''' renumbered from 1.
    ''' </summary>
    Private Sub RowDelete()
        If _clickedRowIdx >= 0 AndAlso _clickedRowIdx < _uiSetList.Count Then
            _uiSetList.RemoveAt(_clickedRowIdx)
            RenumberRows()
            isDirty = True
            dgvSongs.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Inserts a blank entry after the clicked row. When the clicked row is the last one, Add
    ''' appends instead of Insert; for example, three rows with index 2 clicked give insertIdx 3,
    ''' which equals Count and so appends.
    ''' </summary>
    Private Sub RowInsert()
        Dim insertIdx As Integer = _clickedRowIdx + 1
        Dim newEntry As New ixdevio.SetList.SetListEntry()

        If insertIdx >= _uiSetList.Count Then
            _uiSetList.Add(newEntry)
        Else
            _uiSetList.Insert(insertIdx, newEntry)
        End If

        RenumberRows()
        isDirty = True

        ' Reset the bindings instead of .Refresh to keep the scroll position
        _setlistbinding.ResetBindings(False)

    End Sub

    ''' <summary>
    ''' Refuses a blank or whitespace-only title. It then copies the current row order into
    ''' EntriesArray, so inserts, deletes and renumbering are saved, and commits the entry. Only a
    ''' successful commit clears isDirty and returns True; a failure leaves the set list dirty,
    ''' which makes form_Closing cancel the close.
    ''' </summary>
    Private Function Save() As Boolean
        If tbTitle.Text.Trim() = "" Then
            MessageBox.Show("Please enter a Title before saving.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        _setlist.EntriesArray = _uiSetList.ToArray()
        If ShowRepository.Current.Commit(showentry) Then
            logit("SetList saved: " & _setlist.EntityName, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
            MessageBox.Show("Saved Successfully")
            btnSave.Enabled = True
        Else
            logit("Failed to save SetList: " & _setlist.EntityName, lorvitroMessages.lorvitroMessage.eSeverity.msError)
            MessageBox.Show("Not saved")
            Return False
        End If
        isDirty = False
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Any real title edit marks the set list dirty; the Text changes caused by BindControls are
    ''' skipped through isInitializing.
    ''' </summary>
    Private Sub tbTitle_TextChanged(sender As Object, e As EventArgs) Handles tbTitle.TextChanged
        If isInitializing Then Exit Sub ' Skip updating dirty flag during initialization
        isDirty = True
    End Sub

    ''' <summary>
    ''' Square brackets are needed because Exit is a reserved word in Visual Basic.
    ''' </summary>
    Private Sub [exit]()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds one status message with the app version, the build data with line breaks removed, and
    ''' the form's position and size. The set list's and the logger's own status are added only when
    ''' they exist, and the message is sent to the log.
    ''' </summary>
    Private Sub Status()
        Dim stack As New lorvitroMessages(Me.Name, lorvitroMessages.lorvitroMessage.eMessageType.Status)
        stack.StoreBox("Status", "Status")
        stack.StoreTitled("version", My.Application.Info.Version.ToString, "Status")
        stack.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), "Status")
        stack.StoreTitled("form", $"position({Me.Location.ToString()}) current size({Me.Size.ToString()})", "Status")

        If _setlist IsNot Nothing Then
            stack.Chain(_setlist.Status, "Status")
        End If

        If logger IsNot Nothing Then
            stack.Chain(logger.Status, "Status")
        End If

        logit(stack)
    End Sub
#End Region
End Class
