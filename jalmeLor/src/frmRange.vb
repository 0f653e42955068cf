' Edits a list of channel value ranges that together must cover 0 to 255 with no gaps or overlaps.
' On load the caller's OriginalRanges are copied into EditableRanges, and the read-only grid is
' bound to that copy. Every change from the cell-click prompts or the context menu goes through
' NormalizeRanges, which restores contiguity and refreshes the grid. Save writes the edited
' objects back into OriginalRanges and sets DialogResult to OK. Closing any other way leaves
' OriginalRanges unchanged.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.DataGridView
Imports ixdevio
Imports ixdevio.Device.clsChannels

Public Class frmRange
  Public Property EditableRanges As BindingList(Of clsChannel.ChannelRange)
  Public Property OriginalRanges As BindingList(Of clsChannel.ChannelRange)
  Private Sub frmRange_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    EditableRanges = New BindingList(Of clsChannel.ChannelRange)
    If OriginalRanges IsNot Nothing Then
      For Each tmpRange As clsChannel.ChannelRange In OriginalRanges
        ' Each range is copied into a new object, so edits stay off the caller's objects until
        ' Save.
        EditableRanges.Add(New clsChannel.ChannelRange With {.Start = tmpRange.Start, .End = tmpRange.End, .Description = tmpRange.Description})
      Next
    End If
    ' Normalizing before binding repairs any gaps or overlaps in the incoming data. With no
    ' incoming ranges it creates a single 0-255 range.
    NormalizeRanges()
    BindControls()

    ' Escape presses Buttonend, which closes without saving.
    Me.CancelButton = Buttonend
    ApplyTheme(Me)
  End Sub

  Private Sub BindControls()
    Dim BackColor4 As Color = Color.FromArgb(236, 252, 238)
    ' Start gets a grey background and has no edit prompt, because NormalizeRanges always derives
    ' it from the previous range's End. End and Description share BackColor4 and open prompts when
    ' clicked.
    Dim StartColumn As New DataGridViewTextBoxColumn With {
    .DataPropertyName = "Start",
    .HeaderText = "Start",
    .Name = "Start",
    .ReadOnly = True,
    .SortMode = DataGridViewColumnSortMode.NotSortable,
    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells,
    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleCenter, .BackColor = Color.FromArgb(245, 245, 245)}
    }
    Dim EndColumn As New DataGridViewTextBoxColumn With {
    .DataPropertyName = "End",
    .HeaderText = "End",
    .Name = "End",
    .ReadOnly = True,
    .SortMode = DataGridViewColumnSortMode.NotSortable,
    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells,
    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleCenter, .BackColor = BackColor4}
    }
    Dim DescriptionColumn As New DataGridViewTextBoxColumn With {
    .DataPropertyName = "Description",
    .HeaderText = "Description",
    .Name = "Description",
    .ReadOnly = True,
    .SortMode = DataGridViewColumnSortMode.NotSortable,
    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
    .DefaultCellStyle = New DataGridViewCellStyle With {.BackColor = BackColor4}
    }
    With dgvranges
      .AutoGenerateColumns = False
      ' The new-row placeholder goes first and the list is bound after the columns exist: Mono's
      ' grid throws when a column is added over rows.
      .AllowUserToAddRows = False
      .Columns.Clear()
      .Columns.Add(StartColumn)
      .Columns.Add(EndColumn)
      .Columns.Add(DescriptionColumn)
      .DataSource = EditableRanges
      ' The grid itself is read-only; all edits go through the click handler below.
      .ReadOnly = True
      .AllowUserToDeleteRows = False
      .RowHeadersVisible = False
      .SelectionMode = DataGridViewSelectionMode.CellSelect
    End With
  End Sub

  Private Sub dgvranges_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvranges.CellMouseClick

    ' Header clicks arrive with RowIndex -1 and are ignored.
    If e.RowIndex < 0 Then Exit Sub
    ' Moving CurrentCell makes a right-clicked cell visibly selected before the menu or prompt
    ' opens.
    dgvranges.CurrentCell = dgvranges.Rows(e.RowIndex).Cells(e.ColumnIndex)
    Dim tmprange = EditableRanges(e.RowIndex)
    Select Case e.ColumnIndex
      Case 0 ' Start
        If e.Button = MouseButtons.Right Then
          Dim menu As New ContextMenuStrip
          ' Disposal is deferred with BeginInvoke, so the menu is not disposed inside its own
          ' Closed event.
          AddHandler menu.Closed, Sub() Me.BeginInvoke(New Action(AddressOf menu.Dispose))
          menu.Items.Add("Insert Range", Nothing, Sub() Menu_Insert(e.RowIndex))
          ' Delete is disabled when only one range is left, because the list can never be empty.
          menu.Items.Add("Delete Range", Nothing, Sub() Menu_Delete(e.RowIndex)).Enabled = (EditableRanges.Count > 1)
          menu.Show(dgvranges, dgvranges.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).Location)
        End If
      Case 1 'End
        If e.Button = MouseButtons.Left OrElse e.Button = MouseButtons.Right Then
          ' The range's Start and 255 are passed as the bounds. An unchanged value exits without
          ' renormalizing.
          Dim newValue = CInt(PromptForNumber("Enter End Value", "Edit Range", tmprange.End, eNumberType.Integer, tmprange.Start, 255, Me))
          If newValue = tmprange.End Then Exit Sub
          tmprange.End = newValue
          ' Changing End moves the next range's Start to End + 1. Reaching 255 drops every later
          ' range.
          NormalizeRanges()
        End If
      Case 2 ' Description
        If e.Button = MouseButtons.Left OrElse e.Button = MouseButtons.Right Then
          Dim Newvalue As String = PromptForString("Enter Description", "Edit Description", tmprange.Description, Me, True)
          If Newvalue Is Nothing Then Exit Sub
          tmprange.Description = Newvalue
          ' Only the text changed, so redrawing this row is enough; no renormalizing is needed.
          dgvranges.InvalidateRow(e.RowIndex)
        End If
    End Select
  End Sub
  Private Sub NormalizeRanges()

    If EditableRanges Is Nothing Then Exit Sub
    If EditableRanges.Count = 0 Then
      ' An empty list becomes a single 0-255 "user defined" range.
      EditableRanges.Add(New clsChannel.ChannelRange With {.Start = 0, .End = 255, .Description = "user defined"})
      dgvranges.ResetBindings()
      Exit Sub
    End If

    EditableRanges(0).Start = 0

    For i = 1 To EditableRanges.Count - 1
      Dim prevEnd = EditableRanges(i - 1).End
      ' Once a range reaches 255, every later range is unreachable and is removed. For example,
      ' with three ranges and row 0 ending at 255, rows 1 and 2 go.
      If prevEnd >= 255 Then
        EditableRanges(i - 1).End = 255
        While EditableRanges.Count > i
          EditableRanges.RemoveAt(i)
        End While
        Exit For
      End If
      ' Each range starts right after the previous one. For example, [0-50],[60-100],[90-120]
      ' becomes [0-50],[51-100],[101-120].
      EditableRanges(i).Start = prevEnd + 1
      ' Each range keeps at least one value and never goes past 255.
      If EditableRanges(i).End < EditableRanges(i).Start Then
        EditableRanges(i).End = EditableRanges(i).Start
      End If
      If EditableRanges(i).End > 255 Then
        EditableRanges(i).End = 255
      End If
    Next

    Dim lastrange = EditableRanges.Count - 1
    ' A trailing gap is filled. In the example above, [121-255] "user defined" is appended.
    If EditableRanges(lastrange).End < 255 Then
      Dim newStart As Integer = EditableRanges(lastrange).End + 1
      EditableRanges.Add(New clsChannel.ChannelRange With {.Start = newStart, .End = 255, .Description = "user defined"})
    End If

    ' This also clamps a sole range whose End exceeded 255, which the loop never visits.
    EditableRanges(EditableRanges.Count - 1).End = 255

    dgvranges.ResetBindings()

  End Sub
  Private Sub Menu_Insert(ByVal rowIndex As Integer)
    Dim DividedRange = EditableRanges(rowIndex)
    Dim tmpDiff As Integer = DividedRange.End - DividedRange.Start
    If tmpDiff < 1 Then
      MessageBox.Show("This range cannot be split any further (it covers only 1 value).", "Insert Range", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If
    ' The split point is at the lower half. For example, 10-20 gives 10-15 and 16-20, and 10-11
    ' gives 10-10 and 11-11.
    Dim mid As Integer = DividedRange.Start + (tmpDiff \ 2)

    Dim originalEnd = DividedRange.End

    DividedRange.End = mid

    Dim newRange As New clsChannel.ChannelRange With {
    .Start = mid + 1,
    .End = originalEnd,
    .Description = "user defined"
    }
    EditableRanges.Insert(rowIndex + 1, newRange)

    NormalizeRanges()

  End Sub

  Private Sub Menu_Delete(ByVal rowIndex As Integer)
    If EditableRanges.Count <= 1 Then Exit Sub

    ' When the last range is deleted, the one before it grows to 255. Otherwise NormalizeRanges
    ' pulls the next range's Start down to fill the gap. For example, deleting [51-100] from
    ' [0-50],[51-100],[101-255] leaves [0-50],[51-255].
    If rowIndex = EditableRanges.Count - 1 Then
      EditableRanges(rowIndex - 1).End = 255
    End If

    EditableRanges.RemoveAt(rowIndex)
    NormalizeRanges()
  End Sub

  Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
    Save()
  End Sub


  Private Sub Buttonend_Click(sender As Object, e As EventArgs) Handles Buttonend.Click
    [exit]()
  End Sub

  Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
    clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.RangeEditor)
  End Sub
  Private Sub Save()

    ' The caller's list is refilled in place, so anyone holding that list sees the edited range
    ' objects.
    OriginalRanges.Clear()
    For Each tmpRange As clsChannel.ChannelRange In EditableRanges
      OriginalRanges.Add(tmpRange)
    Next
    DialogResult = DialogResult.OK
    [exit]()
  End Sub
  Private Sub [exit]()
    Me.Close()
  End Sub

End Class
