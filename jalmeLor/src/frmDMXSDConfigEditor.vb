' Presents a modal dialog for adjusting the ScanSpeed and FrameSpeed of each entry in a DMX SD
' config's Lookup. The constructor builds the controls in code and then calls BindData, which
' resets out-of-range speeds to the default and binds a BindingList of the Lookup's entries to the
' grid. CellValidating turns any bad speed edit into the default as the cell is committed. Proceed
' then rebuilds Lookup from the bound list, keyed by DisplayName, and closes with OK.
Imports System.ComponentModel
Imports System.IO.Compression
Imports ixdevio.clsShowControl

Public Class frmDMXSDConfigEditor
    ''' <summary>
    ''' The range is inclusive at both ends. The label, the column headers, the cell validation and
    ''' both clamping loops all read these three constants.
    ''' </summary>
    Public Const MIN_SPEED As Integer = 10
    Public Const MAX_SPEED As Integer = 40
    Public Const DEFAULT_SPEED As Integer = 30

    ''' <summary>
    ''' After the constructor this is never Nothing, because a missing config is replaced by a new
    ''' empty one.
    ''' </summary>
    Dim _config As ixdevio.clsShowControl.clsDMXSD.clsDMXSDConfig
    ''' <summary>
    ''' Holds a snapshot list taken from Lookup.Values in BindData, and Proceed rebuilds Lookup from
    ''' it.
    ''' </summary>
    Dim _bindingList As BindingList(Of clsDMXSD.clsDMXSDConfig.clsDMXSDConfigEntry)
    Dim _bindingSource As BindingSource

    ''' <summary>
    ''' The controls must be created before BindData runs, because BindData assigns
    ''' dgvEntries.DataSource.
    ''' </summary>
    Sub New(config As clsDMXSD.clsDMXSDConfig)
        InitializeCustomComponent()
        _config = If(config, New clsDMXSD.clsDMXSDConfig())
        BindData()
    End Sub

    Private Sub InitializeCustomComponent()
        Me.Text = "DMX SD Configuration Editor"
        Me.Size = New Size(650, 450)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        ' Add a Label with instructions
        lblInstructions = New Label() With {
            .Left = 15,
            .Top = 12,
            .Width = 600,
            .Height = 25,
            .Text = $"Adjust ScanSpeed and FrameSpeed rates (Allowed range: {MIN_SPEED} - {MAX_SPEED}, Default: {DEFAULT_SPEED}).",
            .Font = New Font(Me.Font.FontFamily, 9.5F, FontStyle.Regular)
        }

        ' Add a DataGridView
        dgvEntries = New DataGridView() With {
            .Left = 15,
            .Top = 45,
            .Width = 600,
            .Height = 310,
            .AutoGenerateColumns = False,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .RowHeadersVisible = False,
            .EnableHeadersVisualStyles = False
        }

        ' Style the header
        dgvEntries.ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
        dgvEntries.ColumnHeadersDefaultCellStyle.Font = New Font(dgvEntries.Font, FontStyle.Bold)

        ' Add DisplayName column
        Dim colDisplayName As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "DisplayName",
            .HeaderText = "Display Name",
            .ReadOnly = True,
            .Width = 200,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        }

        ' Frame Count is shown for reference only, so only the two speed columns accept edits.
        Dim colFrameCount As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "FrameCount",
            .HeaderText = "Frame Count",
            .ReadOnly = True,
            .Width = 100,
            .DefaultCellStyle = New DataGridViewCellStyle() With {.Alignment = DataGridViewContentAlignment.MiddleCenter}
        }

        ' Add ScanSpeed column
        Dim colScanSpeed As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "ScanSpeed",
            .HeaderText = $"Scan Speed ({MIN_SPEED}-{MAX_SPEED})",
            .ReadOnly = False,
            .Width = 140,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleCenter,
                .BackColor = Color.LightYellow
            }
        }

        ' Add FrameSpeed column
        Dim colFrameSpeed As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "FrameSpeed",
            .HeaderText = $"Frame Speed ({MIN_SPEED}-{MAX_SPEED})",
            .ReadOnly = False,
            .Width = 140,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleCenter,
                .BackColor = Color.LightYellow
            }
        }

        ' Add columns to the DataGridView
        dgvEntries.Columns.AddRange(colDisplayName, colFrameCount, colScanSpeed, colFrameSpeed)

        ' Add OK Button
        btnSave = New Button() With {
            .Text = "Proceed",
            .Left = 405,
            .Top = 365,
            .Width = 100,
            .Height = DEFAULT_SPEED,
            .DialogResult = DialogResult.OK
        }
        ' The button also carries DialogResult.OK, so clicking it ends the dialog with OK once
        ' this handler has rewritten Lookup.
        AddHandler btnSave.Click, AddressOf btnProceed_Click

        ' Add Cancel Button
        btnCancel = New Button() With {
            .Text = "Cancel",
            .Left = 515,
            .Top = 365,
            .Width = 100,
            .Height = DEFAULT_SPEED,
            .DialogResult = DialogResult.Cancel
        }

        ' Add controls to the form
        Me.Controls.Add(lblInstructions)
        Me.Controls.Add(dgvEntries)
        Me.Controls.Add(btnSave)
        Me.Controls.Add(btnCancel)

        ' Assign buttons to the form
        Me.AcceptButton = btnSave
        ' Enter triggers Proceed, and Esc closes with Cancel without the rebuild in
        ' btnProceed_Click.
        Me.CancelButton = btnCancel
    End Sub

    Private Sub BindData()
        ' Ensure all values in _config.Lookup conform to the allowed speed range
        For Each entry In _config.Lookup.Values
            ' For example, a ScanSpeed of 5 or 41 becomes 30, while 10 and 40 stay because both
            ' bounds are allowed.
            If entry.ScanSpeed < MIN_SPEED OrElse entry.ScanSpeed > MAX_SPEED Then
                entry.ScanSpeed = DEFAULT_SPEED
            End If
            If entry.FrameSpeed < MIN_SPEED OrElse entry.FrameSpeed > MAX_SPEED Then
                entry.FrameSpeed = DEFAULT_SPEED
            End If
        Next

        ' Create BindingList for two-way binding
        _bindingList = New BindingList(Of clsDMXSD.clsDMXSDConfig.clsDMXSDConfigEntry)(_config.Lookup.Values.ToList())

        ' Create BindingSource for handling binding
        _bindingSource = New BindingSource() With {.DataSource = _bindingList}
        ' AutoGenerateColumns is False, so only the four columns defined above appear, each
        ' matched to a property through its DataPropertyName.
        dgvEntries.DataSource = _bindingSource
    End Sub

    ''' <summary>
    ''' Runs when an edited cell is about to be committed, before the new value is pushed into the
    ''' bound entry.
    ''' </summary>
    Private Sub dgvEntries_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgvEntries.CellValidating
        ' Check if we are processing a data row, not the new row
        If e.RowIndex >= 0 AndAlso Not dgvEntries.Rows(e.RowIndex).IsNewRow Then
            ' Get the column name
            Dim columnName As String = dgvEntries.Columns(e.ColumnIndex).DataPropertyName

            ' Validate ScanSpeed and FrameSpeed only
            If columnName = "ScanSpeed" OrElse columnName = "FrameSpeed" Then
                ' Parsing as Decimal lets fractional text such as 25.5 pass the range check.
                Dim newValue As Decimal
                ' If the value is not numeric or outside the range, set to default value
                If Not Decimal.TryParse(e.FormattedValue.ToString(), newValue) OrElse newValue < MIN_SPEED OrElse newValue > MAX_SPEED Then
                    MessageBox.Show($"Speed value must be a numeric value between {MIN_SPEED} and {MAX_SPEED}.{vbCrLf}Defaulting to {DEFAULT_SPEED}.", "Validation Limit", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ' The editing text is replaced rather than the event cancelled, so the edit
                    ' completes with 30 instead of keeping the user in the cell.
                    dgvEntries.EditingControl.Text = DEFAULT_SPEED.ToString()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lookup is emptied first and then refilled only from the bound list, so its contents
    ''' afterwards come entirely from the grid.
    ''' </summary>
    Private Sub btnProceed_Click(sender As Object, e As EventArgs)
        ' Update _config.Lookup with the latest edited data
        _config.Lookup.Clear()
        For Each entry In _bindingList
            ' The clamp is repeated so that no out-of-range value reaches Lookup, whatever the
            ' grid's validation let through.
            If entry.ScanSpeed < MIN_SPEED OrElse entry.ScanSpeed > MAX_SPEED Then
                entry.ScanSpeed = DEFAULT_SPEED
            End If
            If entry.FrameSpeed < MIN_SPEED OrElse entry.FrameSpeed > MAX_SPEED Then
                entry.FrameSpeed = DEFAULT_SPEED
            End If
            ' Prevent adding duplicate keys
            If Not _config.Lookup.ContainsKey(entry.DisplayName) Then
                _config.Lookup.Add(entry.DisplayName, entry)
            End If
        Next

        ' Close the form with DialogResult.OK
        Me.DialogResult = DialogResult.OK
        ' The form closes only after Lookup has been fully rebuilt, so the caller reads the
        ' finished config.
        Me.Close()
    End Sub


End Class
