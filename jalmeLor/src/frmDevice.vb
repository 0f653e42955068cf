Option Explicit On

Imports System.ComponentModel
Imports System.Threading
Imports ixdevio
Imports lorvitroMessage = ixdevio.lorvitroMessages.lorvitroMessage
Public Class frmdevice
    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub
    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ' ExceptionObject is not always an Exception, so it is wrapped here so that Message
            ' and StackTrace are always available.
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim msg As String = $"Unhandled Exception ({context}): {ex.Message}"
        ' CRITICAL: Ensure logger is not called on a dead thread or a deadlocked state.
        If logger IsNot Nothing Then
            logger.Logit(msg, lorvitroMessage.eSeverity.msError, NameOf(Process_Global_Exception))
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessage.eSeverity.msError, NameOf(Process_Global_Exception))
            logger.Save_Messages()
        End If
        ' The process ends here even if logging failed or the logger was never created.
        Environment.Exit(1)
    End Sub

    '---------------------------------------
    '  logger
    '---------------------------------------
    Public WithEvents logger As lorvitroClient_Log

    Private Sub logger_init(Optional clientname As String = "",
                       Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmVerbose,
                       Optional realtimelogging As Boolean = False)

        ' The handlers are registered before the logger exists. An exception thrown while
        ' constructing the logger therefore exits without being logged.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging)

        logger.FlushStartupEvents()
    End Sub
    Private Sub logger_Term()
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        ' This is logged before Term so the message still goes through a live logger. Errors from
        ' Term are ignored so the form can still close.
        logit("terminating logger", lorvitroMessage.eSeverity.msInfo)
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception
        End Try
    End Sub
    'need for easy use for our logger
    Public Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)
        ' These overloads do nothing before logger_init has created the logger.
        If logger IsNot Nothing Then logger.Logit(message, responsereq)
    End Sub
    Public Sub logit(message As String, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, severity, responsereq)
    End Sub
    Public Sub logit(stack As lorvitroMessages, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.msInfo)
        If stack IsNot Nothing AndAlso logger IsNot Nothing Then
            logger.Logit(stack, severity)
        End If
    End Sub

    Private device As Device
    Private showentry As ShowRepository.ShowEntry
    Private showrepository As ShowRepository

    Private _channelsBinding As BindingSource ' Used for re-binding updates
    Private _isInternalUpdate As Boolean = False
    ''' <summary>
    ''' This is the grid's editing copy of the channels, kept apart from device.Channels until Save.
    ''' </summary>
    Private _uiChannelList As BindingList(Of Device.clsChannels.clsChannel)

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Save()
    End Sub

    Private Sub Buttonend_Click(sender As Object, e As EventArgs) Handles Buttonend.Click
        Me.Close()
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.DeviceEditor)
    End Sub
    Private Sub Buttonsaveas_Click(sender As Object, e As EventArgs) Handles btnsaveas.Click
        Dim result = PromptForTitle(ShowRepository.eEntryType.Device, Me)

        If result.Result = DialogResult.OK Then
            ' The new title renames the device and the name box before the same show entry is
            ' committed.
            device.EntityName = result.Title
            tbName.Text = result.Title
            Save()
        End If
    End Sub
    Private Sub dgvChannels_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvChannels.CellMouseClick
        ' Check if the right mouse button was clicked and the click location is within a row
        If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then

            ' Crucial step: Ensure the grid's current cell and row are selected immediately on right-click
            dgvChannels.CurrentCell = dgvChannels.Rows(e.RowIndex).Cells(e.ColumnIndex)

            ' Get the bound object for the clicked row
            Dim chan As Device.clsChannels.clsChannel = TryCast(dgvChannels.Rows(e.RowIndex).DataBoundItem, Device.clsChannels.clsChannel)

            If chan IsNot Nothing Then
                ' Use the index of the clicked column to determine the property being clicked
                Select Case e.ColumnIndex
                    Case 0
                        Dim contextMenu = New ContextMenuStrip()
                        AddHandler contextMenu.Closed, Sub() Me.BeginInvoke(New Action(AddressOf contextMenu.Dispose))

                        ' Add menu items for insertion and deletion
                        contextMenu.Items.Add("Insert Channel", Nothing, AddressOf Menu_InsertChannel)
                        contextMenu.Items.Add("Delete Channel", Nothing, AddressOf Menu_DeleteChannel)

                        ' Show the context menu near the mouse click location
                        contextMenu.Show(dgvChannels, dgvChannels.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).Location)

                    Case 1 ' <-- ChannelFunction Property Click (String Editor)
                        Dim newFunction As String = PromptForString(
                                "Enter new channel function:",
                                "Edit Channel",
                                chan.ChannelFunction,
                                Me,
                                required:=True)

                        ' A cancelled or empty answer leaves the function unchanged.
                        If newFunction IsNot Nothing AndAlso Not String.IsNullOrEmpty(newFunction) Then
                            ' Update the underlying object
                            chan.ChannelFunction = newFunction
                            ' Force the DataGridView row to repaint.
                            dgvChannels.InvalidateRow(e.RowIndex)
                        End If

                    Case 2 ' <-- Ranges Property Click (Range Editor)
                        If chan IsNot Nothing Then

                            Using editor As New frmRange()
                                editor.Text = $"Channel({chan.ChannelNumber}) {chan.ChannelFunction}"
                                editor.OriginalRanges = chan.Ranges

                                If editor.ShowDialog(Me) = DialogResult.OK Then
                                    ' Force the DataGridView row to repaint.
                                    dgvChannels.InvalidateRow(e.RowIndex)
                                End If ' If editor.ShowDialog(Me)...
                            End Using

                            ' The row is repainted whether the range dialog returned OK or not.
                            dgvChannels.InvalidateRow(e.RowIndex)
                        End If ' End If chan IsNot Nothing

                End Select ' End Select e.ColumnIndex
            End If ' End If chan IsNot Nothing
        End If ' End If right-click
    End Sub

    Private Sub form_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        logger_Term()
    End Sub
    Private Sub form_Load(sender As Object, e As EventArgs) Handles Me.Load
        logger_init("device")
        ApplyTheme(Me)
    End Sub

    Private Sub form_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Dim keepPrompting As Boolean = True
        ' This loop runs until the user quits, creates a device, or loads one. A cancelled create
        ' prompts again silently, while a failed load shows a warning first.
        Do While keepPrompting
            Select Case PromptForAction("Device", "Music Show", Me)
                Case eEditAction.doExit  ' Exit/Cancel
                    keepPrompting = False ' Stop asking

                    Me.exit()

                Case eEditAction.doNew  ' Create NewEntity
                    If NewEntity() = True Then
                        keepPrompting = False ' Success: Stop asking
                    Else
                        ' NewEntity failed or was cancelled: Keep asking
                    End If

                Case eEditAction.doLoad  ' Load Existing
                    If LoadExisting() = True Then
                        keepPrompting = False ' Success: Stop asking
                    Else
                        ' LoadExisting failed or was cancelled: Keep asking
                        MessageBox.Show("Failed to load the selected file, or the action was cancelled.",
                                        "Load Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

            End Select
        Loop ' End Do While
    End Sub

    '---------------------------------------
    '  populate
    '---------------------------------------

    Private Function LoadExisting() As Boolean
        ' We prompt for an existing PhysicalDevice entry.
        showentry = ShowRepository.Current.PromptPhysicalDeviceEntry(Nothing)

        ' A Nothing entry means the prompt was cancelled.
        If showentry IsNot Nothing Then
            ' The user selected a device to load.
            device = showentry.GetTypedObject(Of Device)
            tbfile.Text = device.XMLFile
            logit(device.Status)

            btnSave.Enabled = True

            BindControls() ' populate the controls from the entity

            Return True ' Successfully loaded and bound
        Else
            ' User cancelled the prompt
            Return False ' Action did not succeed, keep prompting in the caller
        End If
    End Function

    Private Sub Menu_DeleteChannel(sender As Object, e As EventArgs)
        ' This uses CurrentRow, which the right-click handler moved to the clicked row before
        ' showing the menu.
        If dgvChannels.CurrentRow Is Nothing Then Exit Sub

        Dim row_index = dgvChannels.CurrentRow.Index

        ' 1. Delete item from list
        _uiChannelList.RemoveAt(row_index)

        ' 2. Renumber all channels
        RenumberChannels()
    End Sub

    Private Sub Menu_InsertChannel(sender As Object, e As EventArgs)
        ' Insert a new channel before the clicked row
        If dgvChannels.CurrentCell Is Nothing Then Exit Sub
        Dim newIndex As Integer = dgvChannels.CurrentCell.RowIndex

        ' 1. Get function from user
        Dim newFunction As String

        newFunction = PromptForString(
                "Enter new channel function:",
                "Edit Channel",
                "",
                Me,
                required:=False)

        ' A cancelled or blank function aborts the insert, and the list is left unchanged.
        If String.IsNullOrWhiteSpace(newFunction) Then Exit Sub

        ' 2. Create new Channel object and insert it.
        Dim newChannel As New Device.clsChannels.clsChannel(newIndex + 1, newFunction)
        ' Inserting at the clicked row's index puts the new channel before that row. Its number,
        ' newIndex + 1, matches its position. For example, clicking the third row gives the new
        ' channel number 3, and the old 3 becomes 4 after RenumberChannels.
        _uiChannelList.Insert(newIndex, newChannel)

        ' 3. Renumber
        RenumberChannels()

    End Sub

    Private Function NewEntity() As Boolean
        showentry = ShowRepository.Current.NewDeviceEntry()

        If showentry IsNot Nothing Then
            Dim _titleResult = PromptForEntry(ShowRepository.eEntryType.Device, Me)
            If _titleResult.Result = DialogResult.OK Then

                device = showentry.GetTypedObject(Of Device)
                ' The length entered with the title is used both as the channel count and as the
                ' size of the DMX address block requested. A new device always starts as Dumb.
                device.Create(_titleResult.Title, CInt(_titleResult.Length), Device.eDeviceType.dmx, DMXRepository.Current.DMXAvailableAddress(CInt(_titleResult.Length)))

                ' 'na' indicates that the file is not set yet
                tbfile.Text = "na"
                BindControls()
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function
    Private Sub RenumberChannels()
        ' Suspend list change notification while we modify numbers
        _channelsBinding.RaiseListChangedEvents = False

        ' Position decides the number. For example, deleting the second of four channels turns
        ' 1,3,4 into 1,2,3.
        For i As Integer = 0 To _uiChannelList.Count - 1
            ' Update the ChannelNumber property of the underlying object
            _uiChannelList(i).ChannelNumber = i + 1
        Next

        ' Resume notification and force a full refresh
        _channelsBinding.RaiseListChangedEvents = True

        ' This is often necessary when renumbering to ensure the entire grid refreshes correctly.
        _channelsBinding.ResetBindings(False)
    End Sub
    Private Sub Save()

        Try


            ' Commits any cell still being edited, so the typed value reaches the list before it
            ' is copied.
            dgvChannels.EndEdit()

            ' CRITICAL BRIDGE: Clear and re-add channels from the UI list back to the device object.
            device.Channels = New Device.clsChannels()

            ' Channels are renumbered 1..n after every insert and delete, so this duplicate check
            ' should never drop a row. A repeated ChannelNumber would keep only the first and
            ' silently lose the rest.
            For Each uiChannel In _uiChannelList
                If Not device.Channels.ContainsChannel(uiChannel.ChannelNumber) Then
                    device.Channels.AddChannel(uiChannel)
                End If
            Next

            If ShowRepository.Current.Commit(showentry) Then
                MessageBox.Show("Saved Successfully")
                btnSave.Enabled = True
            Else
                MessageBox.Show("Not saved")
            End If

        Catch ex As Exception
            MessageBox.Show("Error saving: " & ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Fills the controls from device; the grid edits a copy of its channels until Save.
    ''' </summary>
    Private Sub BindControls()
        _isInternalUpdate = True
        tbName.Text = device.EntityName
        tbAddress.Text = device.DeviceAddress.ToString
        txttype.DataSource = [Enum].GetValues(GetType(Device.eDeviceType))
        txttype.SelectedItem = device.DeviceType
        _uiChannelList = New BindingList(Of Device.clsChannels.clsChannel)(If(device.Channels?.ChannelsArray, {}).ToList())
        _channelsBinding = New BindingSource(_uiChannelList, Nothing)
        dgvChannels.DataSource = _channelsBinding
        _isInternalUpdate = False
        UpdateAddressControlState()
    End Sub

    Private Sub [exit]()
        Me.Close()
    End Sub
    Private Function IsDmxDeviceType(devType As Device.eDeviceType) As Boolean
        Return devType = Device.eDeviceType.dmx OrElse devType = Device.eDeviceType.dmxsd
    End Function

    Private Sub UpdateAddressControlState()
        If device Is Nothing Then Return
        ' Click-to-edit addressing is only offered for Dumb and Smart devices.
        ConfigureClickToEdit(Me, IsDmxDeviceType(device.DeviceType))
    End Sub

    Private Sub txttype_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txttype.SelectedIndexChanged
        ' Selections made while _isInternalUpdate is set, or before a device exists, are not
        ' written back to the device.
        If _isInternalUpdate OrElse device Is Nothing Then Return
        If TypeOf txttype.SelectedItem Is Device.eDeviceType Then
            device.DeviceType = CType(txttype.SelectedItem, Device.eDeviceType)
            UpdateAddressControlState()
        End If
    End Sub

    Private Sub txtAddress_Click(sender As Object, e As EventArgs) Handles tbAddress.Click
        If device Is Nothing OrElse Not IsDmxDeviceType(device.DeviceType) Then Return
        ' The board gets the UI list's channel count, which can differ from device.Channels before
        ' a save.
        Using dlg As New cyvoVan.frmDMXBoard(device, _uiChannelList.Count)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                device.DeviceAddress = dlg.SelectedAddress
                tbAddress.Text = dlg.SelectedAddress.ToString
            End If
        End Using
    End Sub
End Class
