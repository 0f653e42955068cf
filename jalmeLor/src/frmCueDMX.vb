' Edits one DMX or DMX-SD device cue in a modal dialog and hands the result back through
' ResultCue. Form_Load starts the logger and DMX clients, builds a working clsChannels set from
' the incoming cue (or from the device's own channels), and Enable_Board mirrors it onto a board
' of group boxes, each holding an inverted scroll bar and a value label for one channel. Scrolling
' writes 255 minus the bar position back into Channels. Hover handlers track the active group so
' that Update_Channel and Update_Description can show that channel's function and its matching
' range description. Save buttons build a new cue from Channels, an ILDA entry or a cue file, set
' ResultCue and close with OK, and Form_Closing tears down DMX before the logger.
Imports ixdevio

Public Class frmCueDMX
  Implements modWrappers.IDeviceCueEditor

  ''' <summary>
  ''' Page step of the channel scroll bars; it also sets how far Maximum must exceed 255, as shown
  ''' in Initialize_Board_Handlers.
  ''' </summary>
  Private Const SCROLL_LARGE_CHANGE As Integer = 10
  Private Const SCROLL_SMALL_CHANGE As Integer = 1
  ''' <summary>
  ''' Highest channel value. Bars are inverted, so a channel value is SCROLL_MAX_VALUE minus the bar
  ''' position, which puts 255 at the top of each bar.
  ''' </summary>
  Private Const SCROLL_MAX_VALUE As Integer = 255
  ''' <summary>
  ''' Working channel values edited on the board; created in Form_Load, overwritten by cue and ILDA
  ''' loads, and encoded through CommandString when saving or previewing.
  ''' </summary>
  Private Channels As clsShowControl.clsChannels
  Private Device As clsShowControl.clsDevice
  Private devicecue As clsDeviceCue
  ''' <summary>
  ''' Set by the constructor, then replaced by a new clsShowControl in Form_Load after dmx_init has
  ''' already read its showsupport.
  ''' </summary>
  Private showcontrol As clsShowControl
  ''' <summary>
  ''' ILDA entry for a DMX-SD display cue; Nothing until Form_Load or btnildaselect picks one, and
  ''' btnildasave refuses to save a display cue without it.
  ''' </summary>
  Private dmxsdconfigentity As clsShowControl.clsDMXSD.clsDMXSDConfig.clsDMXSDConfigEntry


    ''' <summary>
    ''' Entering any control inside a registered group makes that group active; the hover flag stops
    ''' an already active group from being recolored, while Update_Channel runs every time so the
    ''' info labels follow the pointer.
    ''' </summary>
    Private Sub ChildControl_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    Dim ParentGroupBox As GroupBox = CType(CType(sender, Control).Parent, GroupBox)
    If Not _groupboxHoverStates(ParentGroupBox.Name) Then
      _groupboxHoverStates(ParentGroupBox.Name) = True
      ParentGroupBox.BackColor = _activegroupColor
      _active_group = ParentGroupBox
    End If
    Update_Channel()
  End Sub

  Private Sub ChildControl_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    Dim ParentGroupBox As GroupBox = CType(CType(sender, Control).Parent, GroupBox)
    Dim mousePos As Point = Control.MousePosition
    Dim ControlRelativeMousePos As Point = ParentGroupBox.PointToClient(mousePos)
    ' Moving from a child back onto its own group's background keeps the group active; only a
    ' pointer outside the group's client area deactivates it.
    If Not ParentGroupBox.ClientRectangle.Contains(ControlRelativeMousePos) Then
      If _groupboxHoverStates(ParentGroupBox.Name) Then
        _groupboxHoverStates(ParentGroupBox.Name) = False
        ParentGroupBox.BackColor = _inactivegroupColor
        _active_group = Nothing
      End If
    End If
    Update_Channel()
  End Sub

  Private Sub GroupBox_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    Dim GroupBox As GroupBox = CType(sender, GroupBox)
    Dim mousePos As Point = Control.MousePosition
    Dim ControlRelativeMousePos As Point = CType(sender, Control).PointToClient(mousePos)
    ' Uses the live cursor position rather than the event, and activates only when the pointer
    ' truly lies inside the client area.
    If GroupBox.ClientRectangle.Contains(ControlRelativeMousePos) Then
      If Not _groupboxHoverStates(GroupBox.Name) Then
        _groupboxHoverStates(GroupBox.Name) = True
        GroupBox.BackColor = _activegroupColor
        _active_group = GroupBox
      End If
    End If
    Update_Channel()
  End Sub

  Private Sub GroupBox_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    Dim GroupBox As GroupBox = CType(sender, GroupBox)
    Dim mousePos As Point = Control.MousePosition
    Dim ControlRelativeMousePos As Point = CType(sender, Control).PointToClient(mousePos)
    ' Moving from a group onto one of its own child controls also raises MouseLeave; this
    ' client-rectangle test keeps the group active in that case.
    If Not GroupBox.ClientRectangle.Contains(ControlRelativeMousePos) Then
      If _groupboxHoverStates(GroupBox.Name) Then
        _groupboxHoverStates(GroupBox.Name) = False
        GroupBox.BackColor = _inactivegroupColor
        _active_group = Nothing
      End If
    End If
    Update_Channel()
  End Sub

  ''' <summary>
  ''' Registers every channel group on gbboard and its controls for hover tracking and sets up their
  ''' bars and labels. The hover handlers index _groupboxHoverStates by group name, so each name is
  ''' added here together with its handlers, before any hover event can fire.
  ''' </summary>
  Private Sub Initialize_Board_Handlers()
    logit("initializing board handlers")
    For Each GroupBox As Control In gbboard.Controls
      If TypeOf GroupBox Is GroupBox Then
        Dim g As GroupBox = CType(GroupBox, GroupBox)
        ' Only a four-character name whose last two characters are numeric marks a channel group;
        ' a name ending "07" means channel 7. Any other control is skipped.
        If g.Name.Length = 4 AndAlso IsNumeric(g.Name.Substring(2)) Then
          _groupboxHoverStates.Add(g.Name, False)
          AddHandler g.MouseEnter, AddressOf GroupBox_MouseEnter
          AddHandler g.MouseLeave, AddressOf GroupBox_MouseLeave
          For Each control As Control In g.Controls
            AddHandler control.MouseEnter, AddressOf ChildControl_MouseEnter
            AddHandler control.MouseLeave, AddressOf ChildControl_MouseLeave
            If TypeOf control Is VScrollBar Then
              Dim sb As VScrollBar = CType(control, VScrollBar)
              With sb
                .Minimum = 0
                ' A WinForms scroll bar can only reach Maximum - LargeChange + 1, so 264 - 10 + 1
                ' = 255 makes the full range of 0 to 255 reachable.
                .Maximum = 264
                ' Starting at the bottom gives channel value 255 - 255 = 0, which matches the
                ' label text "0" set below.
                .Value = SCROLL_MAX_VALUE
                .LargeChange = SCROLL_LARGE_CHANGE
                .SmallChange = SCROLL_SMALL_CHANGE
              End With
            End If
            If TypeOf control Is Label Then
              CType(control, Label).Text = "0"
            End If
          Next
        End If
      End If
    Next

  End Sub
  Public WithEvents dmx As lorvitroClient_DMX
  ''' <summary>
  ''' Creates the DMX client only when the show's device files support DMX; otherwise dmx stays
  ''' Nothing, and btnpreview logs a warning instead of sending.
  ''' </summary>
  Public Sub dmx_init(Optional ByVal clientname As String = "",
                        Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.None)
    ' Reads the showcontrol passed to the constructor, because Form_Load calls this before
    ' replacing showcontrol.
    If SupportDMX(showcontrol.showsupport.DeviceFiles) Then
      dmx = New lorvitroClient_DMX(Me, clientname, diagmode, False, True)
    Else
      logit("DMX not supported by devices, DMX client not initialized", lorvitroMessage.eSeverity.warning)
    End If
  End Sub

  Private Sub dmx_message_handler(message As lorvitroMessage) Handles dmx.Message
    logit(message)
  End Sub

  Private Sub dmx_message_response(msg As lorvitroComm.rsMessage, senderName As String) Handles dmx.comm_message_response
    logit("message " & msg.Message, lorvitroMessage.eSeverity.notice)
  End Sub
  <Obsolete("Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.", False)>
  Private Sub dmx_Response_handler(packet As lorvitroIPC.Packet) Handles dmx.Response
    Select Case True
      Case packet.XCheck(lorvitroXML.GetTypeName(Of lorvitroComm.rsMessage))
        Dim msg As lorvitroComm.rsMessage = lorvitroXML.DeserializeFromString(Of lorvitroComm.rsMessage)(packet.AppXML)
        logit("message " & msg.Message, lorvitroMessage.eSeverity.notice)
      Case Else
        logit(packet.SourcePartner.Name & " unsupported response received:" & packet.DisplayString, lorvitroMessage.eSeverity.warning)
    End Select

  End Sub

  ''' <summary>
  ''' Errors from dmx.Term are logged and not rethrown, so Form_Closing still goes on to
  ''' logger_Term.
  ''' </summary>
  Private Sub dmx_term()
    If dmx IsNot Nothing Then
      Try
        dmx.Term()
      Catch ex As Exception
        logit(New lorvitroMessage($"Error during DMX teardown: {ex.Message}",
                                            lorvitroMessage.eSeverity.Error))
      End Try
    End If
  End Sub
  Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
    ' Get the exception object from the event arguments
    Dim caughtException As Exception = e.Exception

    ' Call the common processing method
    Process_Global_Exception(caughtException, "UI Thread Exception")
  End Sub
  Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
    ' ExceptionObject need not be an Exception; when it is not, a generic Exception takes its
    ' place so that Process_Global_Exception always receives one.
    Dim currentException As Exception = TryCast(e.ExceptionObject, Exception)
    If currentException Is Nothing Then
      currentException = New Exception("An unknown non-CLS unhandled exception occurred.")
    End If
    Process_Global_Exception(currentException, "Background Thread/Task Exception")
  End Sub

  ''' <summary>
  ''' Shared end point for both global handlers. It logs the message and stack trace, saves the
  ''' logger's messages when a logger exists, then ends the process with exit code 1, so nothing
  ''' runs after an unhandled exception.
  ''' </summary>
  Private Sub Process_Global_Exception(ex As Exception, context As String)
    ' 1. Log the error details    
    Dim errorMessage As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
    logit(New lorvitroMessage(errorMessage, lorvitroMessage.eSeverity.Error))

    ' Log the stack trace (important for debugging)
    logit(New lorvitroMessage(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), lorvitroMessage.eSeverity.Error))

    ' 2. Log sending (flush the log and messages)
    If logger IsNot Nothing Then
      logger.Save_Messages()
    End If

    ' --- 3. Terminate the application immediately (Fail Fast) ---
    ' Crucial: Must terminate to avoid a corrupted state.
    Environment.Exit(1) ' Use a non-zero exit code to indicate failure
  End Sub
  Public WithEvents logger As lorvitroClient_Log
  Private Sub logger_init(Optional ByVal clientname As String = "",
                          Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.None,
                          Optional ByVal realtimelogging As Boolean = False)
    ' The global handlers are hooked before the logger is created; a failure at this point still
    ' exits the process, but logit drops its messages while logger is Nothing.
    AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
    AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
    logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
    ' flush initialization messsages
    logger.FlushStartupEvents()
  End Sub

  ''' <summary>
  ''' Raw logger responses are accepted and ignored.
  ''' </summary>
  <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.", False)>
  Private Sub logger_Response_handler(packet As lorvitroIPC.Packet) Handles logger.Response
  End Sub

  Private Sub logger_Term()
    logit("terminating logger")
    ' Unhooks the global handlers before terminating the logger; any termination error is
    ' swallowed so that closing is not interrupted.
    RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
    RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
    Try
      If logger IsNot Nothing Then
        logger.Term()
      End If
    Catch ex As Exception
      ' ignore any errors during termination
    End Try
  End Sub

  ''' <summary>
  ''' Every logit overload ends here; before logger_init has run, logger is Nothing and messages are
  ''' silently dropped.
  ''' </summary>
  Public Sub logit(ByVal message As lorvitroMessage,
                   Optional ByVal responsereq As Boolean = False)
    If logger IsNot Nothing Then
      logger.Logit(message, responsereq)
    End If
  End Sub
  Public Sub logit(ByVal message As String,
                   Optional ByVal severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.notice,
                   Optional ByVal responsereq As Boolean = False)
    logit(New lorvitroMessage(message, severity), responsereq)
  End Sub
  ''' <summary>
  ''' Sends each message of the stack through the first overload with the message's own severity; a
  ''' Nothing stack logs nothing.
  ''' </summary>
  Public Sub logit(ByVal stack As lorvitroStack,
                   Optional ByVal severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.notice)
    If stack IsNot Nothing Then
      For Each message As lorvitroMessage In stack.Messages
        logit(message)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Only stores the cue to edit, its device and the show control; the clients and the board are
  ''' set up in Form_Load.
  ''' </summary>
  Public Sub New(ByVal devicecue As clsDeviceCue, ByVal device As clsShowControl.clsDevice, ByVal showcontrol As clsShowControl)
    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Me.devicecue = devicecue
    Me.Device = device
    Me.showcontrol = showcontrol
  End Sub
  Private _activegroupColor As Color = Color.LightCyan
  Private _active_group As GroupBox = Nothing
  ''' <summary>
  ''' Hover flag per channel-group name, filled by Initialize_Board_Handlers; a key must exist
  ''' before that group's hover handlers run.
  ''' </summary>
  Private _groupboxHoverStates As New Dictionary(Of String, Boolean)
  Private _inactivegroupColor As Color = Color.DarkCyan
  ''' <summary>
  ''' Color for groups whose channel the working Channels set lacks; Enable_Board also disables
  ''' those groups.
  ''' </summary>
  Private _unusedgroupColor As Color = Color.LightGray
  ''' <summary>
  ''' Cue returned to the caller, set by the save and clear buttons just before they close with OK.
  ''' </summary>
  Private _ResultCue As clsDeviceCue
  Public Property ResultCue As clsDeviceCue Implements modWrappers.IDeviceCueEditor.ResultCue
    Get
      Return _ResultCue
    End Get
    Set(value As clsDeviceCue)
      _ResultCue = value
    End Set
  End Property
  ''' <summary>
  ''' Stores the current board as a new named cue file of the same kind as devicecue instead of
  ''' returning it, and the dialog stays open; an empty or cancelled name aborts.
  ''' </summary>
  Private Sub btnboardsaveascue_Click(Sender As Object, e As EventArgs) Handles btnboardsaveascue.Click
    Dim name As String = PromptForString("Enter cue name", "Cue Name", "new", Nothing)
    If String.IsNullOrEmpty(name) Then
      Return
    End If
    If TypeOf devicecue Is clsDMXCue Then
      Dim dcue As New clsDMXCue With {
        .Action = clsDeviceCue.eCueAction.Create,
        .DMXString = Channels.CommandString,
        .DeviceName = Device.DeviceName,
        .Title = name
      }
      clsShowSupport.Current.DMXCueFiles.Commit(dcue)
    End If
    If TypeOf devicecue Is clsDMXSDCue Then
      Dim s As New clsDMXSDCue With {
        .Action = clsDeviceCue.eCueAction.Create,
        .DMXString = Channels.CommandString,
        .DeviceName = Device.DeviceName,
        .Title = name
      }
      clsShowSupport.Current.DMXSDCueFiles.Commit(s)
    End If
    ' The new clsShowSupport is built after the commit, so later lookups through
    ' showcontrol.showsupport come from an instance created once the new file exists.
    showcontrol.showsupport = New clsShowSupport
  End Sub

  ''' <summary>
  ''' Returns the board as the cue for the original device and slot; setting DialogResult closes the
  ''' modal dialog with OK.
  ''' </summary>
  Private Sub btnboardsave_Click(sender As Object, e As EventArgs) Handles Btnboardsave.Click
    If TypeOf devicecue Is clsDMXCue Then
      Dim dcue As New clsDMXCue With {
        .Action = clsDeviceCue.eCueAction.Create,
        .DeviceName = devicecue.DeviceName,
        .Slot = devicecue.Slot,
        .DMXString = Channels.CommandString
      }
      ResultCue = dcue
    End If
    If TypeOf devicecue Is clsDMXSDCue Then
      Dim s As New clsDMXSDCue With {
        .Action = clsDeviceCue.eCueAction.Create,
        .DeviceName = devicecue.DeviceName,
        .Slot = devicecue.Slot,
        .DMXString = Channels.CommandString
      }
      ResultCue = s
    End If
    DialogResult = DialogResult.OK
  End Sub

  Private Sub btndmxsd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btndmxsd.Click
    Dim frmdmxsd As New frmDMXSD
    Call frmdmxsd.ShowDialog()
    ' Once the DMX-SD configuration dialog closes, the device's DMX-SD configuration is rebuilt so
    ' that later ILDA selection reads the updated data.
    Call showcontrol.Build_DMXSDConfig(Device.DeviceName)
  End Sub

  ''' <summary>
  ''' Display mode saves a Create cue naming the selected ILDA entry; Hide mode saves a Hide cue
  ''' with no file. Both keep the original device name and slot.
  ''' </summary>
  Private Sub btnildasave_Click(sender As Object, e As EventArgs) Handles btnildasave.Click
    If rbDisplay.Checked Then
      If dmxsdconfigentity Is Nothing Then
        logit("No ILDA entry selected, cue not saved", lorvitroMessage.eSeverity.warning)
        Return
      End If
      Dim s As New clsDMXSDCue
      With s
        .Action = clsDeviceCue.eCueAction.Create
        .DeviceName = devicecue.DeviceName
        .Slot = devicecue.Slot
        .ILDAFile = dmxsdconfigentity.DisplayName
        ResultCue = s
      End With
    Else
      Dim s As New clsDMXSDCue
      With s
        .Action = clsDeviceCue.eCueAction.Hide
        .DeviceName = devicecue.DeviceName
        .Slot = devicecue.Slot
        ResultCue = s
      End With
    End If
    DialogResult = DialogResult.OK
  End Sub

  Private Sub btnildaselect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIldaselect.Click
    ' The picked entry replaces the current one; LoadILDA changes nothing when the selection comes
    ' back as Nothing.
    dmxsdconfigentity = showcontrol.DMXSDConfig.SelectILDA
    LoadILDA()
  End Sub

  ''' <summary>
  ''' Returns a cue that refers to the chosen cue file only by its displayed name, with just Action
  ''' and CueFile set; the first matching Case decides the cue type.
  ''' </summary>
  Private Sub btnsettingsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsettingsave.Click
    Select Case True
      Case TypeOf devicecue Is clsDMXSDCue
        Dim s As New clsDMXSDCue
        With s
          .Action = clsDeviceCue.eCueAction.Create
          .CueFile = lbsetting.Text
          ResultCue = s
        End With
      Case TypeOf devicecue Is clsDMXCue
        Dim s As New clsDMXCue
        With s
          .Action = clsDeviceCue.eCueAction.Create
          .CueFile = lbsetting.Text
          ResultCue = s
        End With
    End Select
    DialogResult = DialogResult.OK
  End Sub

  Private Sub btnsettingselect_Click(sender As Object, e As EventArgs) Handles btnselectcuefile.Click
    ' Picks a DMX cue file for this device, loads it as a clsDMXCue, logs its status, shows its
    ' display name and pushes its decoded bytes onto the board.
    Dim se As clsShowSupport.clsShowEntity = showcontrol.showsupport.DMXCueFile(Device.DeviceName, False, Nothing)
    Dim s As New clsDMXCue(se.FullPath, se.DeviceName)
    logit(s.Status, lorvitroMessage.eSeverity.warning)
    lbsetting.Text = se.Display
    Channels.SetChannelValues(showcontrol.DMXCue_Bytes(Device, s))
    Enable_Board()
  End Sub

  Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
    Status()
  End Sub

  Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
    logger.SetVerboseButtonState(CType(sender, Button), True)
  End Sub
  ''' <summary>
  ''' Mirrors Channels onto the board. Groups whose channel exists are enabled, colored inactive and
  ''' set to the channel value; the rest are disabled and gray. For example, a value of 200 puts the
  ''' bar at 255 - 200 = 55 and the label at "200".
  ''' </summary>
  Private Sub Enable_Board()
    For Each control In gbboard.Controls
      If TypeOf control Is GroupBox Then
        Dim g As GroupBox = CType(control, GroupBox)
        If g.Name.Length = 4 AndAlso IsNumeric(g.Name.Substring(2)) Then
          Dim channelnumber As Integer = CType(g.Name.Substring(2), Integer)
          If Channels.ContainsChannel(channelnumber) Then
            Dim channel As clsShowControl.clsChannels.clsChannel = Channels.Channel(channelnumber)
            g.Enabled = True
            g.BackColor = _inactivegroupColor
            ' Control names use two-digit numbers, so channel 7 looks up "vsb07" and "lbl07".
            Dim vsbname As String = "vsb" & Format(channelnumber, "00")
            Dim vsb As VScrollBar = g.Controls.Find(vsbname, True)(0)
            vsb.Value = SCROLL_MAX_VALUE - channel.Value
            Dim labelname As String = "lbl" & Format(channelnumber, "00")
            Dim lb As Label = g.Controls.Find(labelname, True)(0)
            lb.Text = channel.Value
          Else
            g.Enabled = False
            g.BackColor = _unusedgroupColor
          End If
        End If
      End If
    Next

  End Sub

  ''' <summary>
  ''' DMX is terminated before the logger so that any DMX teardown error can still be logged.
  ''' </summary>
  Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.FormClosing
    logit("Form closing", lorvitroMessage.eSeverity.notice)

    ' 1. Close DMX
    Call dmx_term()

    ' 2. Close logger
    logger_Term()

  End Sub

  ''' <summary>
  ''' Order matters here. The logger starts first so later logit calls are kept; DMX starts while
  ''' showcontrol is still the constructor's; and board handlers are wired before any hover can
  ''' happen. Only then is showcontrol rebuilt and checked, and an invalid one cancels and closes
  ''' the dialog.
  ''' </summary>
  Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Call logger_init("CueDMX")
    Call dmx_init("CueDMX")
    Call Initialize_Board_Handlers()
    showcontrol = New clsShowControl()
    If showcontrol.IsValid = False Then
      logit(showcontrol.Status, lorvitroMessage.eSeverity.Error)
      MessageBox.Show("ShowControl is not valid, see log for details", "CueDMX",
                              MessageBoxButtons.OK, MessageBoxIcon.Error)
      DialogResult = DialogResult.Cancel
      Close()
      Return
    End If
    logit(showcontrol.showsupport.DMXCueFiles.Status, lorvitroMessage.eSeverity.warning)

    lbdescription.Items.Clear()
    lblDMXDevice.Text = "DMX Device:" & Device.DeviceName
    ' Address and channel count are zero-padded to three digits, so an address of 1 shows as
    ' "001".
    lbladdress.Text = "Device Address:" & Format(Device.DeviceAddress, "000") & " Channels:" & Format(Device.Channels.ChannelCount, "000")
    If Device.DMXSDEligible Then
      gbIlda.Enabled = True
      btndmxsd.Enabled = True
      showcontrol.Build_DMXSDConfig(Device.DeviceName)   ' only reconfig if needed. 
    Else
      gbIlda.Enabled = False
      btndmxsd.Enabled = False
    End If

    ' Channels must exist before the DMX-SD case calls LoadILDA, because LoadILDA writes into it.
    Channels = New clsShowControl.clsChannels
    ' The first matching Case wins, so DMX-SD is tested before plain DMX; any other cue type
    ' starts from Device.Channels instead of values decoded from a cue.
    Select Case True
      Case TypeOf devicecue Is clsDMXSDCue
        Dim dcue As New clsDMXSDCue(devicecue.CommandString, Device.DeviceName)
        ' A Create DMX-SD cue restores its ILDA selection and display mode; any other action
        ' selects Hide mode.
        If dcue.Action = clsDeviceCue.eCueAction.Create Then
          dmxsdconfigentity = showcontrol.DMXSDConfig.ILDA(dcue.ILDAFile)
          LoadILDA()
          rbDisplay.Checked = True
        Else
          rbhide.Checked = True
        End If
        ' Values decoded from the cue are applied after LoadILDA, so they replace the ILDA-derived
        ' values.
        Channels.SetChannelValues(showcontrol.DMXCue_Bytes(Device, dcue))
      Case TypeOf devicecue Is clsDMXCue
        Dim dcue As New clsDMXCue(devicecue.CommandString, Device.DeviceName)
        Channels.SetChannelValues(showcontrol.DMXCue_Bytes(Device, dcue))
      Case Else
        Channels = Device.Channels
    End Select

    logit(Channels.Status, lorvitroMessage.eSeverity.warning)
    Enable_Board()
  End Sub
  ''' <summary>
  ''' Loads the selected ILDA source into the preview control, switches to display mode and sets the
  ''' board to the channel bytes of a Create cue for that entry.
  ''' </summary>
  Public Sub LoadILDA()
    If dmxsdconfigentity IsNot Nothing Then
      rbDisplay.Checked = True
      Ucilda1.LoadILDA(dmxsdconfigentity.SourceFile)
      Dim s As New clsDMXSDCue With {
        .Action = clsDeviceCue.eCueAction.Create,
        .ILDAFile = dmxsdconfigentity.DisplayName
      }
      Channels.SetChannelValues(showcontrol.DMXCue_Bytes(Device, s))
      Enable_Board()
    End If
  End Sub
  ''' <summary>
  ''' Logs a status header, followed by one stack holding the form's location and size and, when a
  ''' logger exists, the logger's status.
  ''' </summary>
  Private Sub Status()
    logger.Request_FlowerBox(My.Application.Info.AssemblyName, "--Status--", lorvitroMessage.eSeverity.notice, False)
    Dim stack As New lorvitroStack
    stack.PushStatus("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", 21)
    If logger IsNot Nothing Then
      stack.Push(logger.Status, lorvitroMessage.eSeverity.notice)
    End If

    logit(stack)
  End Sub
  ''' <summary>
  ''' Shows the active group's channel number, function and range description lines, then highlights
  ''' the line that matches the bar; with no active group the labels show placeholders and the list
  ''' keeps its items.
  ''' </summary>
  Private Sub Update_Channel()
    If _active_group IsNot Nothing Then
      lbactive.Text = _active_group.Name
      ' The last two characters of the group name, converted implicitly, give the channel number.
      Dim channelnumber As Integer = _active_group.Name.Substring(2)
      lblchannel.Text = "Channel  : " & channelnumber.ToString("00")
      lblfunction.Text = "Function: " & Device.Channels.Channel(channelnumber).ChannelFunction
      lbdescription.Items.Clear()
      If Device.Channels.ContainsChannel(channelnumber) Then
        ' A channel's range descriptions are held as one string, one range per line, and are split
        ' on line feeds into list items.
        Dim strs() As String = Split(Device.Channels.Channel(channelnumber).ChannelRangeDescriptions, vbLf)
        For Each str As String In strs
          lbdescription.Items.Add(str)
        Next
      End If
      Update_Description()
    Else
      lbactive.Text = "(none)"
      lblchannel.Text = "Channel: n/a"
      lblfunction.Text = "Function: n/a"
    End If
  End Sub
  ''' <summary>
  ''' Selects the description line whose range holds the active channel's value. Each line begins
  ''' with "low-high" or a single value before a colon, and the first match wins. For example, a
  ''' value of 12 against "0-9:..." and "10-19:..." selects index 1.
  ''' </summary>
  Private Sub Update_Description()
    If _active_group IsNot Nothing Then
      Dim vsbname As String = "vsb" & _active_group.Name.Substring(2)
      Dim vsb As VScrollBar = _active_group.Controls.Find(vsbname, True)(0)
      Dim v As Integer = SCROLL_MAX_VALUE - vsb.Value
      Dim IndexCandidate As Integer
      Dim strs(), strr() As String
      Dim index As Integer = 0
      While index <= lbdescription.Items.Count - 1
        IndexCandidate = index
        strs = Split(lbdescription.Items(index), ":")
        If InStr(1, strs(0), "-") > 0 Then
          strr = Split(strs(0), "-")
          If v >= CDbl(strr(0)) And v <= CDbl(strr(1)) Then
            Exit While
          End If
        Else
          If v = CDbl(strs(0)) Then
            Exit While
          End If
        End If
        index = index + 1
      End While
      ' With no match the loop leaves IndexCandidate at the last index, so the last line is
      ' selected; an empty list leaves it at 0, and SelectedIndex becomes -1.
      If IndexCandidate < lbdescription.Items.Count - 1 Then
        lbdescription.SelectedIndex = IndexCandidate
      Else
        lbdescription.SelectedIndex = lbdescription.Items.Count - 1
      End If
    End If
  End Sub
  ''' <summary>
  ''' Handles all sixteen bars and takes the channel number from the name after "vsb". For example,
  ''' vsb03 at position 55 sets channel 3 to 200 and its label lbl03 to "200".
  ''' </summary>
  Private Sub VSB_Scroll_Handler(sender As Object, e As ScrollEventArgs) Handles vsb08.Scroll,
                                                                                 vsb07.Scroll,
                                                                                 vsb06.Scroll,
                                                                                 vsb05.Scroll,
                                                                                 vsb04.Scroll,
                                                                                 vsb03.Scroll,
                                                                                 vsb02.Scroll,
                                                                                 vsb10.Scroll,
                                                                                 vsb01.Scroll,
                                                                                 vsb09.Scroll,
                                                                                 vsb11.Scroll,
                                                                                 vsb12.Scroll,
                                                                                 vsb13.Scroll,
                                                                                 vsb14.Scroll,
                                                                                 vsb15.Scroll,
                                                                                vsb16.Scroll
    Dim s As VScrollBar = CType(sender, VScrollBar)
    Dim channel As Integer = CType(s.Name.Substring(3), Integer)
    Channels.Channel(channel).Value = SCROLL_MAX_VALUE - s.Value
    TryCast(s.Parent, GroupBox).Controls.Find("lbl" & s.Name.Substring(3), True)(0).Text = (SCROLL_MAX_VALUE - s.Value).ToString
    Update_Description()
  End Sub


  Private Sub Buttonhelp_Click_1(sender As Object, e As EventArgs) Handles Buttonhelp.Click
    clsMusicShow.ShowHelp("CueEditor", "")
  End Sub

  ''' <summary>
  ''' Returns a cue with action None, of the same kind as devicecue, then closes with OK.
  ''' </summary>
  Private Sub btnclear_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnclear.Click
    Select Case True
      Case TypeOf devicecue Is clsDMXSDCue
        Dim s As New clsDMXSDCue
        With s
          .Action = clsDeviceCue.eCueAction.None
          ResultCue = s
        End With

      Case TypeOf devicecue Is clsDMXCue
        Dim s As New clsDMXCue
        With s
          .Action = clsDeviceCue.eCueAction.None
          ResultCue = s
        End With
    End Select
    ' This shared tail fills in the device name and slot on whichever cue the Select assigned.
    With ResultCue
      .DeviceName = devicecue.DeviceName
      .Slot = devicecue.Slot
    End With
    DialogResult = DialogResult.OK
  End Sub

  ''' <summary>
  ''' Sends the current board to the DMX client as a one-cue scene without closing the dialog; a
  ''' plain clsDMXCue is built for both cue kinds.
  ''' </summary>
  Private Sub btnpreview_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnpreview.Click
    ' Set the DMX to the current channel. 
    Dim dcue As New clsDMXCue With {
        .Action = clsDeviceCue.eCueAction.Create,
        .DeviceName = devicecue.DeviceName,
        .Slot = devicecue.Slot,
        .DMXString = Channels.CommandString
      }
    Dim ds As New clsScenes.clsScenesEntry
    ds.DeviceCues.DeviceCue_Update(dcue)
    If dmx IsNot Nothing Then
      Call dmx.Request_Scene(ds, False)
    Else
      logit("DMX client not initialized, preview not sent", lorvitroMessage.eSeverity.warning)
    End If
  End Sub

  Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
    ' Closes the dialog with Cancel; ResultCue is not set here.
    DialogResult = DialogResult.Cancel
  End Sub
End Class
