''' <summary>
''' Shows a modal editor for a set of device cues that works on a copy of the caller's set, made by
''' an XML round trip. On Load it builds the grid and buttons in code, then binds the grid to a
''' BindingList filled from the copy. Add, edit and delete each change both the copy and that list,
''' then reset the binding. Editing opens a dialog chosen by device type, and a result whose action
''' reads NONE removes the cue. Save closes with OK and End closes with Cancel, asking first if
''' anything changed.
''' </summary>
Public Class frmCues

    Private _originalCues As ixdevio.clsDeviceCues

    ''' <summary>
    ''' The working copy that every add, edit and delete writes to, and that ResultCues returns.
    ''' </summary>
    Private _clonedCues As ixdevio.clsDeviceCues
    Private _deviceControl As ixdevio.clsDeviceControl

    ''' <summary>
    ''' The grid rows mirror this list by index. It is a separate list from _clonedCues.DeviceCues,
    ''' so every change is made to both by hand.
    ''' </summary>
    Private _uiCues As ComponentModel.BindingList(Of ixdevio.clsDeviceCue)
    Private _cuesBinding As BindingSource

    ''' <summary>
    ''' Set by any add, edit or delete, and read only by End to decide whether to ask before
    ''' closing.
    ''' </summary>
    Private _isChanged As Boolean = False


    Public Sub New(originalCues As ixdevio.clsDeviceCues, dc As ixdevio.clsDeviceControl)
        _originalCues = originalCues

        _deviceControl = dc

        ' Deserializing builds new objects from the XML, so changes made in this form do not touch
        ' the caller's set.
        Dim xml = ixdevio.lorvitroXML.SerializeToString(originalCues)

        _clonedCues = ixdevio.lorvitroXML.DeserializeFromString(Of ixdevio.clsDeviceCues)(xml)

        ' Falls back to an empty set so later calls on _clonedCues never start from Nothing.
        If _clonedCues Is Nothing Then _clonedCues = New ixdevio.clsDeviceCues

    End Sub

    ''' <summary>
    ''' Returned whatever the dialog result, so the caller uses the dialog result to decide whether
    ''' to take it.
    ''' </summary>
    Public ReadOnly Property ResultCues() As ixdevio.clsDeviceCues
        Get
            Return _clonedCues
        End Get
    End Property

    Private Sub Initialize_Components_Manual()
        Me.Text = "Preset Cue Manager"
        Me.Size = New Size(580, 360)
        Me.StartPosition = FormStartPosition.CenterParent

        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' With no control box the title bar has no close button, so Save and End are the only ways
        ' out.
        Me.ControlBox = False

        pnlButtons = New Panel With {.Dock = DockStyle.Bottom, .Height = 50, .Padding = New Padding(10, 10, 10, 10)}

        btnAdd = New Button With {.Text = "Add Cue", .Width = 110, .Dock = DockStyle.Left}
        AddHandler btnAdd.Click, AddressOf btnAdd_Click
        Dim spacerLeft As New Panel() With {.Dock = DockStyle.Left, .Width = 10}
        btnDelete = New Button With {.Text = "Delete", .Width = 90, .Dock = DockStyle.Left}
        AddHandler btnDelete.Click, AddressOf btnDelete_Click

        btnEnd = New Button With {.Text = "End", .Width = 90, .Dock = DockStyle.Right}
        AddHandler btnEnd.Click, AddressOf btnEnd_Click
        Dim spacerRight As New Panel() With {.Dock = DockStyle.Right, .Width = 10}
        btnSave = New Button With {.Text = "Save", .Width = 90, .Dock = DockStyle.Right}
        AddHandler btnSave.Click, AddressOf btnSave_Click

        pnlButtons.Controls.AddRange(New Control() {btnAdd, spacerLeft, btnDelete, btnEnd, spacerRight, btnSave})

        ' Columns are not generated and users cannot add or delete rows, so rows change only
        ' through the Add and Delete paths that keep both cue lists in step.
        dgvCues = New DataGridView With {.Dock = DockStyle.Fill, .EnableHeadersVisualStyles = False, .RowHeadersVisible = False,
                    .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AutoGenerateColumns = False,
                    .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                    .Margin = New Padding(10, 10, 10, 0)}
        dgvCues.ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
        dgvCues.ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
        dgvCues.ColumnHeadersDefaultCellStyle.Font = New Font(dgvCues.Font, FontStyle.Bold Or FontStyle.Underline)
        dgvCues.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        AddHandler dgvCues.CellDoubleClick, AddressOf dgvCues_CellDoubleClick
        AddHandler dgvCues.CellMouseClick, AddressOf dgvCues_CellMouseClick
        AddHandler dgvCues.CellFormatting, AddressOf dgvCues_CellFormatting
        AddHandler dgvCues.DataError, AddressOf dgvCues_DataError

        Dim col1 As New DataGridViewTextBoxColumn
        col1.DataPropertyName = "DeviceName"
        col1.HeaderText = "Device Name"
        col1.Width = 140
        col1.ReadOnly = True

        ' Has no DataPropertyName; its text is filled by dgvCues_CellFormatting, which finds it by
        ' column index 1.
        Dim col2 As New DataGridViewTextBoxColumn
        col2.HeaderText = "Action"
        col2.Width = 110
        col2.ReadOnly = True
        col2.DefaultCellStyle = New DataGridViewCellStyle() With {.Alignment = DataGridViewContentAlignment.MiddleCenter}

        Dim col3 As New DataGridViewTextBoxColumn
        col3.DataPropertyName = "DisplayString"
        col3.HeaderText = "Display Value / Status"
        col3.Width = 270
        col3.ReadOnly = True

        dgvCues.Columns.AddRange(col1, col2, col3)

        Me.Controls.Add(dgvCues)
        Me.Controls.Add(pnlButtons)

        ' Brought to the front so docking lays out the bottom panel first and the Fill grid takes only
        ' the remaining space.
        dgvCues.BringToFront()

        ' Its items are cleared and rebuilt on each right-click in dgvCues_CellMouseClick.
        cmsCuesGrid = New ContextMenuStrip

    End Sub


    ''' <summary>
    ''' Must run after Initialize_Components_Manual, because dgvCues is created there. The list
    ''' copies the cue references, so the grid holds the same cue objects as the copy but in its own
    ''' list.
    ''' </summary>
    Private Sub BindControls()

        Dim listCues As New List(Of ixdevio.clsDeviceCue)
        If _clonedCues IsNot Nothing AndAlso _clonedCues.DeviceCues IsNot Nothing Then
            listCues.AddRange(_clonedCues.DeviceCues)
        End If

        _uiCues = New ComponentModel.BindingList(Of ixdevio.clsDeviceCue)(listCues)
        _cuesBinding = New BindingSource

        _cuesBinding.DataSource = _uiCues
        dgvCues.DataSource = _cuesBinding

    End Sub


    Private Sub dgvCues_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)

        If e.RowIndex >= 0 Then
            Dim d As ixdevio.clsDeviceCue = TryCast(dgvCues.Rows(e.RowIndex).DataBoundItem, ixdevio.clsDeviceCue)
            If d IsNot Nothing Then
                ' Index 1 depends on col2 being second in the AddRange call above.
                If e.ColumnIndex = 1 Then
                    e.Value = d.ActionBase.ToString
                    e.FormattingApplied = True
                End If
            End If
        End If
    End Sub

    Private Sub dgvCues_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        ' Stops grid data errors from being thrown.
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Opens frmCueDMX for dmx and dmxUSB devices and frmCue for every other type. After OK it
    ''' reads the result through IDeviceCueEditor. If the form lacks that interface or returns
    ''' Nothing, nothing changes.
    ''' </summary>
    Private Sub EditCue(cue As ixdevio.clsDeviceCue, device As ixdevio.clsDeviceControl.clsDevices.clsDevice)
        'Edit selected cue... if : from grid row dblClick or from context menu

        Dim f As Form = Nothing
        Select Case device.DeviceType
            Case ixdevio.clsDeviceControl.clsDevices.clsDevice.eDeviceType.dmx,
                 ixdevio.clsDeviceControl.clsDevices.clsDevice.eDeviceType.dmxUSB
                f = New frmCueDMX(cue, device, _deviceControl)
            Case Else
                f = New frmCue(cue, device, _deviceControl)
        End Select

        ' ShowDialog does not dispose the form on close, so Using disposes it here.
        Using f
            Dim r = f.ShowDialog(Me)
            If r = DialogResult.OK Then
                Dim fb As modWrappers.IDeviceCueEditor = TryCast(f, modWrappers.IDeviceCueEditor)
                Dim resultCue As ixdevio.clsDeviceCue = Nothing
                If fb IsNot Nothing Then resultCue = fb.ResultCue

                If resultCue IsNot Nothing Then
                    ' The check ignores case, so an action of "None" or "none" also removes the
                    ' cue.
                    If resultCue.ActionBase.ToString.ToUpper = "NONE" Then
                        _clonedCues.Devicecue_Remove(resultCue)
                        ' Removes the object passed in, because that is what the grid list holds;
                        ' resultCue may be a different instance.
                        _uiCues.Remove(cue)
                    Else
                        _clonedCues.Devicecue_Update(resultCue)
                        Dim j = _uiCues.IndexOf(cue)
                        ' Replacing at the same index keeps the row in place. If the cue is not
                        ' found (j = -1), only the copy is updated.
                        If j >= 0 Then _uiCues.Item(j) = resultCue
                    End If

                    _isChanged = True

                    RefreshGrid()
                End If
            End If
        End Using

    End Sub

    Private Sub AddCue_Sequence()
        'Add Sequence to add new cue for device: Reusable if call from btn-Click or form context menu

        Dim listDevices As New List(Of String)
        For Each uc In _uiCues
            listDevices.Add(uc.DeviceName)
        Next
        Dim device = _deviceControl.Devices.get_Device(listDevices, Nothing)
        ' Does nothing if no device is returned, the device is not loaded, or its name is empty.
        If device Is Nothing OrElse Not device.IsLoaded OrElse String.IsNullOrEmpty(device.DeviceName) Then Exit Sub

        'Create new cue ---------------------------------------------------------------------------------
        Dim resultCue As ixdevio.clsDeviceCue

        resultCue = ixdevio.clsDeviceCues.DevicecueCreate(device, 1)

        If resultCue IsNot Nothing Then

            ' The cue is added to both lists before the editor opens. If the user cancels the
            ' edit, the new cue stays with its created values and _isChanged is already True.
            _uiCues.Add(resultCue)              'Add to UI binding
            _clonedCues.Devicecue_Update(resultCue)

            _isChanged = True

            ' If the editor returns action NONE, EditCue removes the new cue again.
            EditCue(resultCue, device)           'Open the edit form

        End If

    End Sub

    Private Sub DeleteCue_Sequence()

        ' CurrentRow is Nothing when the grid is empty.
        If dgvCues.CurrentRow Is Nothing OrElse dgvCues.CurrentRow.Index < 0 Then Exit Sub

        ' Grid row index is used as the list index. This works because BindingList does not sort,
        ' so the row order matches the list order.
        Dim uc = _uiCues(dgvCues.CurrentRow.Index)      'Get the current row DeviceCue
        If uc IsNot Nothing Then
            If MessageBox.Show($"Are you sure you want to remove the cue for device '{uc.DeviceName}'?", "Confirm Remove",
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                _clonedCues.Devicecue_Remove(uc)
                _uiCues.Remove(uc)

                _isChanged = True

                RefreshGrid()
            End If
        End If

    End Sub


#Region "Buttons Events"

    Private Sub btnAdd_Click(sender As Object, e As EventArgs)
        AddCue_Sequence()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs)
        DeleteCue_Sequence()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnEnd_Click(sender As Object, e As EventArgs)
        ' Stays open only when there are changes and the user answers No. With no changes, or
        ' after Yes, it closes with Cancel.
        If _isChanged AndAlso MessageBox.Show("You have unsaved cue changes. Are you sure you want to exit without saving?", "Confirm Exit",
                                MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
            'Cancel Exit
        Else
            ' The copy may still hold edits at this point. The Cancel result tells the caller to
            ' ignore ResultCues.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

#End Region


    Private Sub dgvCues_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)

        If e.RowIndex >= 0 Then
            Dim cue As ixdevio.clsDeviceCue = _uiCues(e.RowIndex)
            ' A cue whose device is not found or not loaded is ignored without any message.
            Dim device = _deviceControl.Devices.get_Device(cue.DeviceName)
            If device IsNot Nothing AndAlso device.IsLoaded Then
                EditCue(cue, device)
            End If
        End If

    End Sub


    Private Sub dgvCues_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Right AndAlso e.RowIndex >= 0 Then
            ' Moves the current cell to the clicked row, so "Remove Device Cue" deletes the row
            ' under the mouse through DeleteCue_Sequence, which reads CurrentRow.
            dgvCues.CurrentCell = dgvCues.Rows(e.RowIndex).Cells(e.ColumnIndex)
            cmsCuesGrid.Items.Clear()

            cmsCuesGrid.Items.Add("Edit Device Cue", Nothing, Sub()
                                                                  ' The lambda captures this click's e, so it edits
                                                                  ' the right-clicked row even though it runs later,
                                                                  ' when the menu item is chosen.
                                                                  Dim cue As ixdevio.clsDeviceCue = _uiCues(e.RowIndex)
                                                                  Dim device = _deviceControl.Devices.get_Device(cue.DeviceName)
                                                                  If device IsNot Nothing AndAlso device.IsLoaded Then
                                                                      EditCue(cue, device)
                                                                      RefreshGrid()
                                                                  End If
                                                              End Sub)
            cmsCuesGrid.Items.Add("Remove Device Cue", Nothing, AddressOf btnDelete_Click)
            cmsCuesGrid.Show(Cursor.Position)
        End If

    End Sub

    Private Sub RefreshGrid()
        ' Makes the grid reread every item, so replaced or changed cues are redrawn. The False
        ' argument means only the values changed, not the columns.
        _cuesBinding.ResetBindings(False)
    End Sub


    Private Sub form_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Building must come before binding, because BindControls assigns to dgvCues.
        Initialize_Components_Manual()
        BindControls()
    End Sub

End Class
