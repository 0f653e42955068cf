' A form for editing a device definition. It starts a logger and process-wide exception handlers
' when it loads, then keeps prompting on first show until the user exits, creates a new device or
' loads one that reports itself loaded. The chosen device's channels are edited in a grid through
' _channelsBinding over _uiChannelList, and a detail text box follows the selected row, guarded by
' _isInternalUpdate. Saving rebuilds the device's channel collection from that list, copies the SD
' card fields back and commits the device. Closing the form detaches the handlers and ends the
' logger.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports ixdevio
Imports ixdevio.clsShowControl
Imports ixdevio.clsShowControl.clsChannels

Public Class frmdevice
    ''' <summary>
    ''' Declared WithEvents so the Handles logger.Response clause binds; it stays Nothing until
    ''' logger_init runs in form_Load.
    ''' </summary>
    Public WithEvents logger As lorvitroClient_Log
    Private _channelsBinding As BindingSource ' Binding source for channels
    Private showcontrol As ixdevio.clsShowControl
    Private device As clsShowControl.clsDevice
    ''' <summary>
    ''' True while the selection handler writes the detail text box, so
    ''' txtDescriptionDetail_TextChanged does not copy that text back into the channel.
    ''' </summary>
    Private _isInternalUpdate As Boolean = False
    ''' <summary>
    ''' The list the grid edits; Save, btnAddRow_Click and RenumberChannels all read channels from
    ''' it.
    ''' </summary>
    Private _uiChannelList As BindingList(Of clsChannels.clsChannel)


#Region "logger"
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.INFO, Optional realtimelogging As Boolean = False) ' Initializes the logger with optional client name, diagnostic mode and real-time logging
        ' The handlers are attached before the logger exists; if they fire that early, logit drops
        ' the messages because logger is Nothing, but the process still exits.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True)
        logger.FlushStartupEvents()
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.", False)>
    Private Sub logger_Response_handler(packet As lorvitroIPC.Packet) Handles logger.Response
        ' Legacy raw response handler.
    End Sub

    Private Sub logger_Term() ' Handles the termination of the logger
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        ' Logged before Term so the termination message is still recorded; any exception from Term
        ' is swallowed so closing can go on.
        logit("terminating logger")
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)

        If logger IsNot Nothing Then logger.Logit(message, responsereq)

    End Sub

    ''' <summary>
    ''' Wraps the text in a lorvitroMessage with the given severity and passes it to the message
    ''' overload, so every overload ends at logger.Logit.
    ''' </summary>
    Public Sub logit(message As String, Optional ByVal severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.INFO, Optional responsereq As Boolean = False)
        logit(New lorvitroMessage(message, severity), responsereq)
    End Sub

    ''' <summary>
    ''' A Nothing stack is ignored; otherwise each message is forwarded on its own and keeps the
    ''' severity it already carries.
    ''' </summary>
    Public Sub logit(stack As lorvitroStack, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.INFO)
        If stack IsNot Nothing Then
            For Each message In stack.Messages
                logit(message)
            Next
        End If

    End Sub
#End Region

#Region "Global Exception Handling"
    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub
    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        ' ExceptionObject need not be an Exception, so a placeholder is substituted and
        ' Process_Global_Exception always receives a non-null exception.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub
    ''' <summary>
    ''' Logs the message and the stack trace as ERR, saves the logger's messages, then ends the
    ''' process with exit code 1, so no unhandled exception returns to running code.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim errMsg As String = $"Unhandled Exception ({context}): {ex.Message}"
        logit(New lorvitroMessage(errMsg, lorvitroMessage.eSeverity.ERR))
        logit(New lorvitroMessage($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessage.eSeverity.ERR))
        logger?.Save_Messages()

        Environment.Exit(1)
    End Sub
#End Region


#Region "Form Load and Public Methods"
    ''' <summary>
    ''' Turns off change events while numbering the rows 1..N in list order, then redraws once.
    ''' Example: after the middle row of 1, 2, 3 is removed, the rows that remain become 1, 2.
    ''' </summary>
    Private Sub RenumberChannels()
        If _uiChannelList IsNot Nothing Then
            _channelsBinding.RaiseListChangedEvents = False
            For i As Integer = 0 To _uiChannelList.Count - 1
                _uiChannelList(i).ChannelNumber = i + 1
            Next
            _channelsBinding.RaiseListChangedEvents = True
            _channelsBinding.ResetBindings(False) ' Redraw the grid
        End If
    End Sub

    Private Sub btnAddRow_Click(sender As Object, e As EventArgs)
        ' The new number is the highest existing number plus one, not the count plus one, so gaps
        ' cannot cause a duplicate: numbers 1, 2, 5 give 6, and an empty list gives 1.
        Dim newChannelNumber As Integer = 1
        If _uiChannelList.Count > 0 Then
            Dim maxVal As Integer = 0
            For Each c In _uiChannelList
                If c.ChannelNumber > maxVal Then maxVal = c.ChannelNumber
            Next
            newChannelNumber = maxVal + 1
        End If

        Dim newChannel As New clsChannel(newChannelNumber, "New Function", "0-255: Description")
        _channelsBinding.Add(newChannel)
    End Sub

    Private Sub btnDeleteRow_Click(sender As Object, e As EventArgs)
        ' Without a current row there is nothing to remove.
        If dgvChannels.CurrentRow IsNot Nothing Then
            ' Delete from BindingList; UI updates automatically.
            _channelsBinding.RemoveCurrent()
        End If
    End Sub

    Private Function LoadXML() As Boolean

        Dim loaddevice As clsShowControl.clsDevice = clsShowSupport.Current.GetDevice()

        ' When GetDevice returns Nothing, the null-conditional gives Nothing, which If treats as
        ' False, so the function returns False and the caller prompts again.
        If loaddevice?.IsLoaded Then
            Me.device = loaddevice
            Me.TextBoxfile.Text = loaddevice.XMLFile
            logit(device.Status)
            BindControls()
            Return True
        End If
        Return False
    End Function

    Private Sub dgvChannels_SelectionChanged(sender As Object, e As EventArgs) Handles dgvChannels.SelectionChanged
        If _channelsBinding Is Nothing Then Return
        _isInternalUpdate = True
        Try
            ' Exceptions here are swallowed, and Finally always clears _isInternalUpdate so later
            ' edits in the text box are written back.
            If _channelsBinding.Current Is Nothing Then
                txtDescriptionDetail.Text = ""
            Else
                Dim chan As clsChannels.clsChannel = TryCast(_channelsBinding.Current, clsChannels.clsChannel)
                If chan IsNot Nothing AndAlso Not String.IsNullOrEmpty(chan.ChannelRangeDescriptions) Then
                    Dim displayText As String = chan.ChannelRangeDescriptions
                    ' Strips CR, then turns each LF into CRLF so the text box breaks lines for
                    ' both endings: "a\nb" and "a\r\nb" both show as two lines.
                    txtDescriptionDetail.Text = displayText.Replace(vbCr, "").Replace(vbLf, vbCrLf)
                Else
                    txtDescriptionDetail.Text = ""
                End If
            End If
        Catch ex As Exception
        Finally
            _isInternalUpdate = False
        End Try
    End Sub

    Private Sub form_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        logger_Term()
    End Sub

    Private Sub form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        logger_init("device")
        showcontrol = New ixdevio.clsShowControl

    End Sub

    Private Sub form_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        Dim loop1 As Boolean = True

        ' Repeats the prompt until Exit, a successful NewEntity or a successful load. A cancelled
        ' new entity prompts again silently, a failed load warns first, and any other result
        ' simply prompts again.
        While loop1
            Dim result = PromptForAction("Device", "Music Show", Me)

            Select Case result
                Case eEditAction.Exit
                    loop1 = False
                    [exit]()
                Case eEditAction.NewEntity
                    If NewEntity() Then loop1 = False
                Case eEditAction.LoadEntity
                    If LoadXML() Then
                        loop1 = False
                    Else
                        MessageBox.Show(
                            "Failed to load the selected file, or the action was cancelled.",
                            "Load Failed",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
                        )
                    End If


            End Select

        End While

        ' After Exit, device can still be Nothing, and the null-conditional then skips this block;
        ' the SD fields are shown only for devices that support them.
        If device?.SupportsSDCard Then
            gbsd.Visible = True
            tbildach.Text = device.SDSupport.ModeChannel
            tbildaval.Text = device.SDSupport.ModeValue
            tbfolderch.Text = device.SDSupport.FolderChannel
            tbfilech.Text = device.SDSupport.FileChannel
        End If

    End Sub

    Private Function NewEntity() As Boolean
        Dim result = PromptForEntity(eEditType.Device, showcontrol, Me)

        If result.Action = DialogResult.OK Then
            ' The new device gets only its name from the dialog; a cancelled dialog leaves device
            ' unchanged and returns False.
            device = New clsShowControl.clsDevice With {.DeviceName = result.Title}
            BindControls()
            Return True
        End If

        Return False
    End Function
    Private Sub txtDescriptionDetail_TextChanged(sender As Object, e As EventArgs) Handles txtDescriptionDetail.TextChanged
        ' Skips writes caused by the selection handler and cases where no row is selected.
        If _isInternalUpdate OrElse _channelsBinding Is Nothing OrElse _channelsBinding.Current Is Nothing Then
            Return
        End If

        Dim chan As clsChannels.clsChannel = TryCast(_channelsBinding.Current, clsChannels.clsChannel)
        If chan Is Nothing Then Return

        ' Update the property
        chan.ChannelRangeDescriptions = txtDescriptionDetail.Text

        ' Notify grid
        If dgvChannels.CurrentRow IsNot Nothing Then
            ' The property changed outside a grid edit, so the row is repainted to show the new
            ' value.
            dgvChannels.InvalidateRow(dgvChannels.CurrentRow.Index)
        End If
    End Sub

    Private Sub [exit]()
        Close()
    End Sub


#End Region

    Private Sub btnmap_Click(sender As Object, e As EventArgs) Handles btnmap.Click
        Dim patches As New List(Of frmDMXMap.DmxDevicePatch)()
        ' Devices come from showcontrol.showsupport, not from clsShowSupport.Current, and only
        ' DMX-eligible ones are patched, each with its name, address and channel count.
        For Each _device As clsShowControl.clsDevice In Me.showcontrol.showsupport.DeviceFiles
            If _device.DMXEligible Then
                patches.Add(New frmDMXMap.DmxDevicePatch(_device.DeviceName, _device.DeviceAddress, _device.Channels.Count))
            End If
        Next

        ' Using disposes the map dialog once ShowDialog returns.
        Using frm As New frmDMXMap()
            frm.LoadPatch(patches)
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        clsMusicShow.ShowHelp("EditDevice")
    End Sub
    Private Sub Save()
        Try

            ' EndEdit commits a pending cell edit first, so the loop below sees the latest values
            ' in _uiChannelList.
            dgvChannels.EndEdit()
            device.Channels = New clsChannels()
            For Each c In _uiChannelList
                ' Channels are rebuilt from scratch, and rows that share a number keep only the
                ' first: two rows numbered 3 save a single channel 3.
                If Not device.Channels.ContainsChannel(c.ChannelNumber) Then
                    device.Channels.AddChannel(c)
                End If
            Next

            If device.SupportsSDCard Then
                device.SDSupport.ModeChannel = tbildach.Text
                device.SDSupport.ModeValue = tbildaval.Text
                device.SDSupport.FolderChannel = tbfolderch.Text
                device.SDSupport.FileChannel = tbfilech.Text
            End If

            clsShowSupport.Current.DeviceFiles.Commit(device)
            MessageBox.Show("Saved Successfully")
        Catch ex As Exception
            MessageBox.Show($"Error saving: {ex.Message}")
        End Try
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Save()
    End Sub

    Private Sub Buttonsaveas_Click(sender As Object, e As EventArgs) Handles Buttonsaveas.Click
        Dim result = PromptForTitle(eEditType.Device, showcontrol, Me)

        ' Cancelling the title prompt saves nothing; on OK the new title goes into txtName before
        ' Save runs.
        If result.Action = DialogResult.OK Then
            Me.txtName.Text = result.Title
            Save()
        End If

    End Sub

    Private Sub Buttonend_Click(sender As Object, e As EventArgs) Handles Buttonend.Click
        Close()
    End Sub


End Class
