' Implements a DMX cue editor dialog that shows a device's channels as a board of vertical
' sliders, loads the edited cue's byte values onto it and returns a new cue through ResultCue with
' a DialogResult. Form_Load starts the logger, optionally a DMX client, wires hover and slider
' handlers, then Initialize decodes the incoming cue (plain DMX, SD card or ILDA) into Channels
' and Enable_Board mirrors Channels onto the sliders. Hovering a channel group makes it the active
' group, whose function and range descriptions are listed and kept in step with its slider. Live
' board mode skips the DMX client and sends previews to a caller-supplied callback.
Imports System.ComponentModel
Imports syviFen
Imports ixdevio
Imports ixdevio.clsILDA
Imports ixdevio.Device
Imports ixdevio.DMXRepository

Public Class frmCueDMX
    Implements ixdevio.IDeviceCueEditor
    ''' <summary>
    ''' One page of the slider; it also pads the scrollbar Maximum so that the reachable Value tops
    ''' out at SCROLL_MAX_VALUE.
    ''' </summary>
    Private Const SCROLL_LARGE_CHANGE As Integer = 10
    Private Const SCROLL_SMALL_CHANGE As Integer = 1
    ''' <summary>
    ''' Highest DMX channel value; sliders store the inverted value, so slider Value 0 (top) means
    ''' 255 and Value 255 (bottom) means 0.
    ''' </summary>
    Private Const SCROLL_MAX_VALUE As Integer = 255

    ''' <summary>
    ''' Board state being edited: channel numbers and current values, with CommandString as the
    ''' encoded form saved into cues and previews.
    ''' </summary>
    Private Channels As clsChannels
    Private Device As Device
    Private devicecue As ShowCue
    Private dmxcue As DMXCue
    Private dmxsdentry As clsDMXSD.DMXSDEntry
    Private dmxsdcue As DMXSDCue
    Private sdcardentry As ShowRepository.ShowEntry

    Private _activegroupColor As Color = Color.LightCyan
    Private _active_group As GroupBox = Nothing
    ''' <summary>
    ''' Keyed by channel group name; entries exist only for groups registered in
    ''' Initialize_Board_Handlers, so the hover handlers index it only for those groups.
    ''' </summary>
    Private _groupboxHoverStates As New Dictionary(Of String, Boolean)
    Private _inactivegroupColor As Color = Color.DarkCyan
    Private _unusedgroupColor As Color = Color.LightGray
    ''' <summary>
    ''' Live board mode is set only by the constructor: no DMX client is created, preview goes to
    ''' _onLivePreview, and save-as-cue and SD build are disabled.
    ''' </summary>
    Private ReadOnly _isLiveBoardMode As Boolean = False
    Private ReadOnly _onLivePreview As Action(Of Byte()) = Nothing

    ''' <summary>
    ''' Entering a child control reaches the group's state directly, so the group stays active while
    ''' the cursor moves across its slider and label.
    ''' </summary>
    Private Sub ChildControl_MouseEnter(sender As Object, e As EventArgs)
        Dim group As GroupBox = CType(CType(sender, Control).Parent, GroupBox)
        If Not _groupboxHoverStates(group.Name) Then
            _groupboxHoverStates(group.Name) = True
            group.BackColor = _activegroupColor
            _active_group = group
        End If
        Update_Channel()
    End Sub

    ''' <summary>
    ''' Leaving a child control into its own group must not deactivate the group, so the cursor
    ''' position is tested against the group's client area first.
    ''' </summary>
    Private Sub ChildControl_MouseLeave(sender As Object, e As EventArgs)
        Dim group As GroupBox = CType(CType(sender, Control).Parent, GroupBox)
        ' Check if cursor is currently *inside* the group's bounds using client coordinates
        Dim cursorPos As Point = Cursor.Position
        Dim groupClientPos As Point = group.PointToClient(cursorPos)
        If Not group.ClientRectangle.Contains(groupClientPos) Then
            ' Cursor is truly outside the group's area
            If _groupboxHoverStates(group.Name) Then
                ' We previously recorded it as inside
                _groupboxHoverStates(group.Name) = False

                group.BackColor = _inactivegroupColor
                _active_group = Nothing
            End If
        End If
        Update_Channel()
    End Sub

    ''' <summary>
    ''' The bounds test screens out enter events raised while the cursor is not actually inside the
    ''' group's client area.
    ''' </summary>
    Private Sub GroupBox_MouseEnter(sender As Object, e As EventArgs)
        Dim group As GroupBox = CType(sender, GroupBox)
        ' Check if cursor is actually inside the group's bounds using client coordinates
        Dim cursorPos As Point = Cursor.Position
        Dim groupClientPos As Point = group.PointToClient(cursorPos)
        If group.ClientRectangle.Contains(groupClientPos) Then
            If Not _groupboxHoverStates(group.Name) Then
                _groupboxHoverStates(group.Name) = True
                group.BackColor = _activegroupColor
                _active_group = CType(sender, GroupBox)
            End If
        End If
        Update_Channel()
    End Sub

    ''' <summary>
    ''' WinForms raises MouseLeave on a group when the cursor moves onto one of its child controls;
    ''' the bounds test keeps the group active in that case.
    ''' </summary>
    Private Sub GroupBox_MouseLeave(sender As Object, e As EventArgs)
        Dim group As GroupBox = CType(sender, GroupBox)
        ' Check if cursor is truly outside the group's bounds using client coordinates
        Dim cursorPos As Point = Cursor.Position
        Dim groupClientPos As Point = group.PointToClient(cursorPos)
        If Not group.ClientRectangle.Contains(groupClientPos) Then
            If _groupboxHoverStates(group.Name) Then
                ' We previously recorded it as inside
                _groupboxHoverStates(group.Name) = False

                group.BackColor = _inactivegroupColor
                _active_group = Nothing
            End If
        End If
        Update_Channel()
    End Sub

    ''' <summary>
    ''' Must run before Enable_Board sets slider values, because the default scrollbar range would
    ''' reject channel values above its Maximum.
    ''' </summary>
    Private Sub Initialize_Board_Handlers()
        'create hover handlers for groupboxes in board
        logit("initializing board handlers", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        For Each ctrl As Control In gbboard.Controls
            If TypeOf ctrl Is GroupBox Then
                ' Only groups named with four characters whose last two are numeric (for example a
                ' name ending in "07" gives channel 7) count as channel groups.
                Dim group As GroupBox = CType(ctrl, GroupBox)
                'check to see if this is a channel groupbox
                If group.Name.Length = 4 AndAlso IsNumeric(group.Name.Substring(2)) Then
                    'add the group to dictionary by name
                    _groupboxHoverStates.Add(group.Name, False)

                    ' Add GroupBox events
                    AddHandler group.MouseEnter, AddressOf GroupBox_MouseEnter
                    AddHandler group.MouseLeave, AddressOf GroupBox_MouseLeave
                    For Each c As Control In group.Controls
                        'add handlers to controls within the groupbox
                        AddHandler c.MouseEnter, AddressOf ChildControl_MouseEnter
                        AddHandler c.MouseLeave, AddressOf ChildControl_MouseLeave

                        'set up scrollbars
                        If TypeOf c Is VScrollBar Then
                            Dim VSB As VScrollBar = CType(c, VScrollBar)
                            VSB.Minimum = 0
                            ' Example: 255 + 10 - 1 = 264; a WinForms scrollbar reaches at most
                            ' Maximum - LargeChange + 1, which is 255.
                            VSB.Maximum = SCROLL_MAX_VALUE + SCROLL_LARGE_CHANGE - 1 'remaining range is reserved
                            ' Inverted scale, so the starting position is the bottom and matches
                            ' the "0" label set below.
                            VSB.Value = SCROLL_MAX_VALUE
                            VSB.LargeChange = SCROLL_LARGE_CHANGE
                            VSB.SmallChange = SCROLL_SMALL_CHANGE
                        End If

                        'set up labels
                        If TypeOf c Is Label Then
                            CType(c, Label).Text = "0"
                        End If
                    Next
                End If
            End If
        Next
    End Sub

#Region "dmx_client"
    ''' <summary>
    ''' Remains Nothing in live board mode or when DMX is unsupported; preview checks for this
    ''' before requesting a scene.
    ''' </summary>
    Public WithEvents dmx As lorvitroClient_DMX
    Public Sub dmx_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = ixdevio.lorvitroComm.eDiagMode.dmNormal)
        ' Skips client creation when the show repository reports no DMX support, leaving dmx as
        ' Nothing.
        If ShowRepository.Current.SupportDMX Then
            'create the client object
            dmx = New lorvitroClient_DMX(Me, clientname, diagmode, False)
        Else
            logit("DMX not supported by devices, DMX client not initialized", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End If
    End Sub

    Private Sub dmx_messages_handler(stack As ixdeVio.lorvitroMessages) Handles dmx.Messages
        logit(stack)
    End Sub

    Private Sub dmx_message_response(rsmessage As lorvitroComm.rsMessage, senderName As String) Handles dmx.comm_message_response
        logit("message " & rsmessage.Message)
    End Sub

    ''' <summary>
    ''' Teardown errors are logged rather than thrown so form closing continues to logger_Term.
    ''' </summary>
    Private Sub dmx_term()
        If dmx IsNot Nothing Then
            Try
                dmx.Term()
            Catch ex As Exception
                logit($"Error during DMX teardown: {ex.Message}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)
            End Try
        End If
    End Sub
#End Region

#Region "global exceptions"
    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub
    ''' <summary>
    ''' ExceptionObject need not be an Exception, so a placeholder exception is built to keep
    ''' Process_Global_Exception's message and stack-trace logging uniform.
    ''' </summary>
    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub
    ''' <summary>
    ''' Logs the message and stack trace, saves the log if a logger exists, then ends the whole
    ''' process with exit code 1.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim message As String = $"Unhandled Exception ({context}): {ex.Message}"
        If logger IsNot Nothing Then
            logger.Logit(message, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, "Process_Global_Exception")
            logger.Save_Messages()
        End If
        Environment.Exit(1)
    End Sub

#End Region

#Region "rennefenger"
    Public WithEvents logger As ixdevio.lorvitroClient_Log
    ''' <summary>
    ''' Registers the process-wide exception handlers before creating the logger; logger_Term
    ''' removes them again.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = ixdevio.lorvitroComm.eDiagMode.dmNormal, Optional realtimelogging As Boolean = False)
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler         ' UI thread exceptions
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler    ' Non-UI thread exceptions

        'create the logging client object
        logger = New ixdevio.lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        'log any startup events now that we are ready to receive them
        logger.FlushStartupEvents()
    End Sub

    ''' <summary>
    ''' The closing log line is written before logger.Term so it is still delivered; Term errors are
    ''' swallowed so closing finishes.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "logging"
    ''' <summary>
    ''' All logit overloads do nothing while logger is Nothing, so calls before logger_init or after
    ''' termination are lost silently.
    ''' </summary>
    Public Sub logit(message As ixdevio.lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, responsereq)
    End Sub

    Public Sub logit(message As String, Optional severity As ixdevio.lorvitroMessages.lorvitroMessage.eSeverity = ixdeVio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, severity, responsereq)
    End Sub

    ''' <summary>
    ''' A Nothing stack is ignored; the "logit" tag identifies this path in the log.
    ''' </summary>
    Public Sub logit(stack As ixdevio.lorvitroMessages, Optional severity As ixdevio.lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If stack IsNot Nothing Then
            'want to control which messages are being logged and which ones arent
            If logger IsNot Nothing Then logger.Logit(stack, severity, "logit")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Stores the cue being edited and its device; board setup waits for Form_Load because it needs
    ''' the designer controls and the logger.
    ''' </summary>
    Public Sub New(devicecue As ShowCue,
                   device As Device,
                   Optional isLiveBoardMode As Boolean = False,
                   Optional onLivePreview As Action(Of Byte()) = Nothing)
        InitializeComponent()
        Me.devicecue = devicecue
        Me.Device = device
        Me._isLiveBoardMode = isLiveBoardMode
        Me._onLivePreview = onLivePreview
    End Sub

    ''' <summary>
    ''' Bytes for the device after the dialog: from ResultCue when set, otherwise from the current
    ''' board; zero-filled or empty arrays cover the other cases.
    ''' </summary>
    Public ReadOnly Property ResultBytes As Byte()
        Get
            ' Without a device channel list there is no defined length, so an empty array is
            ' returned.
            If Device Is Nothing OrElse Device.Channels Is Nothing Then Return Array.Empty(Of Byte)()
            If Me.ResultCue IsNot Nothing Then
                If ResultCue.Action = ShowCue.eCueAction.Play AndAlso DMXRepository.Current IsNot Nothing Then
                    Return DMXRepository.Current.DMXCue_Bytes(Me.Device, Me.ResultCue)
                Else
                    ' Non-Play results such as the Stop cue from Clear yield all zeros, one byte
                    ' per device channel; for 12 channels that is 12 zero bytes.
                    Return New Byte(Device.Channels.Count - 1) {}
                End If
            Else
                ' No ResultCue yet (for example after Cancel): the board's CommandString is
                ' decoded, or zeros when the board string is blank.
                Return If(
                    String.IsNullOrWhiteSpace(Me.Channels.CommandString),
                    New Byte(Device.Channels.Count - 1) {},
                    modHelpers.StringToBytes(Me.Channels.CommandString)
                )
            End If
        End Get
    End Property

    Public Property ResultCue As ShowCue Implements IDeviceCueEditor.ResultCue

#Region "Button Handlers"
    ''' <summary>
    ''' Creates a named repository cue from the board values, commits it, then makes it the cue
    ''' being edited and shows it as the cue setting.
    ''' </summary>
    Private Sub btnboardsaveascue_Click(Sender As System.Object, e As System.EventArgs) Handles btnboardsaveascue.Click
        Dim cuename As String = modHelpers.PromptForString("Enter cue name", "Cue Name", "new", Nothing, True)
        ' Nothing means the prompt was cancelled, so no cue is created.
        If cuename Is Nothing Then Return
        If TypeOf devicecue Is DMXCue Then
            Dim cueentry As ShowRepository.ShowEntry = ShowRepository.Current.NewDMXCueEntry
            Dim newcue As DMXCue = cueentry.GetTypedObject(Of DMXCue)()
            newcue.Action = ShowCue.eCueAction.Play
            newcue.DMXString = Me.Channels.CommandString
            newcue.DeviceName = Device.EntityName
            newcue.EntityName = cuename
            ' Replacing devicecue means later saves build on the newly committed cue rather than
            ' the one passed in.
            devicecue = newcue
            ShowRepository.Current.Commit(cueentry)
        End If
        If TypeOf devicecue Is DMXSDCue Then
            Dim cueentry As ShowRepository.ShowEntry = ShowRepository.Current.NewDMXSDCueEntry
            Dim newcue As DMXSDCue = cueentry.GetTypedObject(Of DMXSDCue)()
            newcue.Action = ShowCue.eCueAction.Play
            newcue.DMXString = Me.Channels.CommandString
            newcue.DeviceName = Device.EntityName
            newcue.EntityName = cuename
            devicecue = newcue
            ShowRepository.Current.Commit(cueentry)
        End If
        CueFile(devicecue)
    End Sub

    ''' <summary>
    ''' Saves the board values inline in the cue for the same device and scene slot; if devicecue is
    ''' neither type, ResultCue is left as it was but the dialog still returns OK.
    ''' </summary>
    Private Sub btnboardsave_Click(sender As Object, e As EventArgs) Handles Btnboardsave.Click
        If TypeOf devicecue Is DMXCue Then
            Dim newcue As New DMXCue
            newcue.Action = ShowCue.eCueAction.Play
            newcue.DeviceName = devicecue.DeviceName 'the device that this cue applies to
            newcue.Slot = devicecue.Slot 'the slot in the scene
            newcue.DMXString = Channels.CommandString
            ResultCue = newcue
        End If

        If TypeOf devicecue Is DMXSDCue Then
            Dim newcue As New DMXSDCue
            newcue.Action = ShowCue.eCueAction.Play
            newcue.DeviceName = devicecue.DeviceName 'the device that this cue applies to
            newcue.Slot = devicecue.Slot 'the slot in the scene
            newcue.DMXString = Channels.CommandString
            ResultCue = newcue
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btncancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        'by definition do nothing
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' DMXSDCue is tested first in this Select Case; the resulting Stop cue keeps the device and
    ''' slot so it clears exactly that slot.
    ''' </summary>
    Private Sub btnclear_Click(sender As Object, e As EventArgs) Handles btnclear.Click
        'clear this cue
        Select Case True
            Case TypeOf devicecue Is DMXSDCue
                Dim tmpcue As New DMXSDCue
                tmpcue.Action = ShowCue.eCueAction.Stop
                ResultCue = tmpcue
            Case TypeOf devicecue Is DMXCue
                Dim tmpcue As New DMXCue
                tmpcue.Action = ShowCue.eCueAction.Stop
                ResultCue = tmpcue
        End Select

        ResultCue.DeviceName = devicecue.DeviceName 'the device that this cue applies to
        ResultCue.Slot = devicecue.Slot 'the slot in the scene

        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Saves a reference to the selected cue file by name (lbcuesetting.Text) instead of inline
    ''' channel values.
    ''' </summary>
    Private Sub btncuesave_Click(sender As Object, e As EventArgs) Handles btncuesave.Click
        Select Case True
            Case TypeOf devicecue Is DMXSDCue
                Dim newcue As New DMXSDCue
                newcue.Action = ShowCue.eCueAction.Play
                newcue.DeviceName = Device.EntityName 'the device that this cue applies to
                newcue.CueFile = lbcuesetting.Text
                newcue.Slot = devicecue.Slot 'the slot in the scene
                ResultCue = newcue
            Case TypeOf devicecue Is DMXCue
                Dim newcue As New DMXCue
                newcue.Action = ShowCue.eCueAction.Play
                newcue.DeviceName = Device.EntityName 'the device that this cue applies to
                newcue.CueFile = lbcuesetting.Text
                newcue.Slot = devicecue.Slot 'the slot in the scene
                ResultCue = newcue
        End Select
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' SD-eligible devices choose from SD cues, others from plain DMX cues; the chosen cue's bytes
    ''' replace the board values.
    ''' </summary>
    Private Sub btncueselect_Click(sender As Object, e As EventArgs) Handles btncueselect.Click
        Dim cue As ShowCue = Nothing
        If Device.DMXSDEligible Then
            cue = ShowRepository.Current.PromptDMXSDCue(Device.EntityName, Nothing)
        Else
            cue = ShowRepository.Current.PromptDMXCue(Device.EntityName, Nothing)
        End If
        If cue IsNot Nothing Then
            ' Show selected cue file
            lbcuesetting.Text = cue.EntityName
            Channels.SetChannelValues(DMXRepository.Current.DMXCue_Bytes(Device, cue))
            Enable_Board()
        End If
    End Sub

    'ilda build sd
    Private Sub btnildabuildsd_Click(sender As System.Object, e As System.EventArgs) Handles btnildabuildsd.Click
        Dim form As New frmDMXSD()
        form.ShowDialog()
    End Sub

    'ilda save
    Private Sub btnildasave_Click(sender As System.Object, e As System.EventArgs) Handles btnildasave.Click
        ' sdcardentry is set only by btnildaselect_Click, so a cue opened with an ILDA already set
        ' saves as Show unless an entry is chosen again.
        If rbildaDisplay.Checked AndAlso sdcardentry IsNot Nothing Then
            Dim newcue As New DMXSDCue
            newcue.Action = ShowCue.eCueAction.Play
            newcue.DeviceName = devicecue.DeviceName 'the device that this cue applies to
            newcue.Slot = devicecue.Slot 'the slot in the scene
            newcue.ILDA = sdcardentry.EntityName
            ResultCue = newcue
        Else
            Dim newcue As New DMXSDCue
            newcue.Action = ShowCue.eCueAction.Show
            newcue.DeviceName = devicecue.DeviceName 'the device that this cue applies to
            newcue.Slot = devicecue.Slot 'the slot in the scene
            ResultCue = newcue
        End If

        Me.DialogResult = DialogResult.OK
    End Sub

    'ilda select
    Private Sub btnildaselect_Click(sender As System.Object, e As System.EventArgs) Handles btnIldaselect.Click
        sdcardentry = ShowRepository.Current.PromptDMXSDCardEntry(Nothing)
        If sdcardentry IsNot Nothing Then
            ' LoadILDA reads dmxsdcue.ILDA, so dmxsdcue has to be replaced before it is called.
            dmxsdcue = New DMXSDCue With {.Action = ShowCue.eCueAction.Play, .ILDA = sdcardentry.EntityName}
            LoadILDA()
        End If
    End Sub

    'preview
    Private Sub btnpreview_Click(sender As Object, e As EventArgs) Handles btnpreview.Click
        ' Live mode sends raw board bytes to the caller and skips blank boards; otherwise a
        ' one-cue scene is sent through the DMX client.
        If _isLiveBoardMode Then
            If Not String.IsNullOrWhiteSpace(Channels.CommandString) Then
                _onLivePreview?.Invoke(modHelpers.StringToBytes(Channels.CommandString))
            End If
        Else
            Dim newcue As New DMXCue With
            {
                .Action = ShowCue.eCueAction.Play,
                .DeviceName = devicecue.DeviceName,
                .Slot = devicecue.Slot,
                .DMXString = Channels.CommandString
            }

            ' A fresh scene holding only this cue, so the preview drives just this device's slot.
            Dim previewScene As New Scenes.ScenesEntry()
            previewScene.ShowCues.Devicecue_Update(newcue)
            If dmx IsNot Nothing Then dmx.Request_Scene(previewScene, False)
        End If
    End Sub
#End Region

#Region "help/notify"
    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.DMXCueEditor)
    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Status()
    End Sub

    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        logger.SetVerboseButtonState(sender, True)
    End Sub

#End Region

#Region "form handlers"
    ''' <summary>
    ''' Mirrors Channels onto the board: channels in the cue are enabled with slider and label set,
    ''' the rest are disabled and greyed.
    ''' </summary>
    Private Sub Enable_Board()
        Dim number As Integer
        For Each ctrl As Control In gbboard.Controls
            If TypeOf ctrl Is GroupBox Then
                Dim group As GroupBox = CType(ctrl, GroupBox)
                'check to see if this is a channel groupbox
                If group.Name.Length = 4 AndAlso IsNumeric(group.Name.Substring(2)) Then
                    number = CType(group.Name.Substring(2), Integer)
                    If Channels.ContainsChannel(number) Then
                        'this is an active channel in the cue
                        Dim channelobj As clsChannels.clsChannel = Channels.Channel(number)
                        group.Enabled = True
                        group.BackColor = _inactivegroupColor

                        Dim scrname As String = "vsb" & Format(number, "00")
                        Dim item As VScrollBar = group.Controls.Find(scrname, True)(0)
                        ' Example: channel value 200 sets slider Value 55, because the slider is
                        ' inverted.
                        item.Value = SCROLL_MAX_VALUE - channelobj.Value 'invert it

                        Dim lblname As String = "lbl" & Format(number, "00")
                        Dim lbl As Label = group.Controls.Find(lblname, True)(0)
                        lbl.Text = channelobj.Value
                    Else
                        'this is a non-active channel
                        group.Enabled = False
                        group.BackColor = _unusedgroupColor
                    End If
                End If
            End If
        Next
    End Sub

    'form handlers
    Private Sub Form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        ' The DMX client is torn down before the logger so its teardown errors can still be
        ' logged.
        logit("Form closing")
        dmx_term()
        logger_Term()
    End Sub

    ''' <summary>
    ''' Order matters: the logger starts first so later logit calls are recorded, board handlers set
    ''' slider ranges before Initialize assigns values, and Channels is created before Initialize
    ''' fills it.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        logger_init("CueDMX")
        If Not Me._isLiveBoardMode Then
            dmx_init("CueDMX")
        End If
        Initialize_Board_Handlers()

        lbdescription.Items.Clear()

        lblDMXDevice.Text = "DMX Device:" & Device.EntityName
        lbladdress.Text = "Device Address:" & Format(Device.DeviceAddress, "000") & " Channels:" & Format(Device.Channels.ChannelCount, "000")

        If Device.DMXSDEligible Then
            gbIlda.Enabled = True
            btnildabuildsd.Enabled = Not _isLiveBoardMode
        Else
            gbIlda.Enabled = False
            btnildabuildsd.Enabled = False
        End If

        If Me._isLiveBoardMode Then
            btnboardsaveascue.Enabled = False
        End If

        Channels = New clsChannels
        Initialize()

        'apply theme last
        modHelpers.ApplyTheme(Me)
    End Sub

    ''' <summary>
    ''' Decodes devicecue into Channels, then refreshes the board; the ILDA path returns early
    ''' because LoadILDA refreshes the board itself.
    ''' </summary>
    Private Sub Initialize()
        If TypeOf devicecue Is DMXSDCue Then
            dmxsdcue = TryCast(devicecue, DMXSDCue)
            If dmxsdcue.Action = ShowCue.eCueAction.Play Then
                If Not String.IsNullOrEmpty(dmxsdcue.ILDA) Then
                    'we will want to display the ilda
                    LoadILDA()
                    Exit Sub
                End If

                ' A referenced cue file is loaded first; an inline DMXString checked next
                ' overwrites those values when present.
                If Not String.IsNullOrEmpty(dmxsdcue.CueFile) Then
                    ' Fetch the cue file via ShowRepository
                    CueFile(ShowRepository.Current.GetDMXSDCue(Device.EntityName, dmxsdcue.CueFile))

                End If

                If Not String.IsNullOrEmpty(dmxsdcue.DMXString) Then
                    Channels.SetChannelValues(DMXRepository.Current.DMXCue_Bytes(Device, dmxsdcue))
                End If
            Else
                ' Non-Play cues are decoded directly from the cue itself.
                Channels.SetChannelValues(DMXRepository.Current.DMXCue_Bytes(Device, dmxsdcue))
            End If
        End If

        If TypeOf devicecue Is DMXCue Then
            dmxcue = TryCast(devicecue, DMXCue)
            If dmxcue.Action = ShowCue.eCueAction.Play Then
                If Not String.IsNullOrEmpty(dmxcue.CueFile) Then
                    ' Fetch the cue file via ShowRepository
                    CueFile(ShowRepository.Current.GetDMXCue(Device.EntityName, dmxcue.CueFile))
                End If
                If Not String.IsNullOrEmpty(dmxcue.DMXString) Then
                    Channels.SetChannelValues(DMXRepository.Current.DMXCue_Bytes(Device, dmxcue))
                End If
            Else
                Channels.SetChannelValues(DMXRepository.Current.DMXCue_Bytes(Device, dmxcue))
            End If
        End If

        Enable_Board()
    End Sub

    ''' <summary>
    ''' Marks tmpcue as the active cue setting and loads its bytes onto the board; callers still
    ''' need Enable_Board to update the sliders.
    ''' </summary>
    Private Sub CueFile(tmpcue As ShowCue)
        gbsetting.Enabled = True
        lbcuesetting.Text = tmpcue.EntityName
        Channels.SetChannelValues(DMXRepository.Current.DMXCue_Bytes(Device, tmpcue))
    End Sub

    ''' <summary>
    ''' Requires dmxsdcue with ILDA set; looks up the SD entry, resolves the file path from the
    ''' entry's ILDA type, shows it in the ILDA control and loads the cue's channel bytes.
    ''' </summary>
    Public Sub LoadILDA()
        dmxsdentry = DMXRepository.Current.dmxsd.SDEntries(dmxsdcue.ILDA)

        Dim fullpath As String

        If dmxsdentry.ILDATarget.ILDAType = ILDATarget.eILDAType.[Single] Then
            fullpath = ShowRepository.Current.GetILDASingleEntry(dmxsdentry.ILDATarget.ILDAFile).FullPath
        End If

        If dmxsdentry.ILDATarget.ILDAType = ILDATarget.eILDAType.Multi Then
            fullpath = ShowRepository.Current.GetILDAMultiEntry(dmxsdentry.ILDATarget.ILDAFile).FullPath
        End If

        Select Case dmxsdentry.ILDATarget.ILDAType
            Case ILDATarget.eILDAType.[Single]
                fullpath = ShowRepository.Current.GetILDASingleEntry(dmxsdentry.ILDATarget.ILDAFile).FullPath
            Case ILDATarget.eILDAType.Multi
                fullpath = ShowRepository.Current.GetILDAMultiEntry(dmxsdentry.ILDATarget.ILDAFile).FullPath
            Case ILDATarget.eILDAType.SDCard
                fullpath = ShowRepository.Current.GetDMXSDCardEntry(dmxsdentry.ILDATarget.ILDAFile).FullPath

        End Select

        ' Display is selected, so a following btnildasave_Click saves Play with the ILDA when
        ' sdcardentry is set.
        rbildaDisplay.Checked = True
        rbildahide.Checked = False
        Ucilda.LoadILDA(fullpath)

        Channels.SetChannelValues(DMXRepository.Current.DMXCue_Bytes(Device, dmxsdcue))
        Enable_Board()
    End Sub

    ''' <summary>
    ''' Collects form position and size, plus the logger's own status when present, into one status
    ''' message and logs it.
    ''' </summary>
    Private Sub Status()
        Dim stack As New ixdevio.lorvitroMessages(Me.Name, ixdeVio.lorvitroMessages.lorvitroMessage.eMessageType.status)
        stack.StoreBox("Status", "Status")
        stack.StoreTitled("form", String.Format("position({0}) current size({1})", Me.Location.ToString, Me.Size.ToString), "Status")
        If logger IsNot Nothing Then stack.Chain(logger.Status, "Status")
        logit(stack)
    End Sub

    ''' <summary>
    ''' Shows the active group's channel number, function and range description lines, then
    ''' highlights the line that matches its slider; with no active group it shows placeholders.
    ''' </summary>
    Private Sub Update_Channel()
        If _active_group IsNot Nothing Then
            lbactive.Text = _active_group.Name
            ' Group names carry the channel number from the third character on, for example "07"
            ' gives 7.
            Dim channelnumber As Integer = _active_group.Name.Substring(2)
            lblchannel.Text = "Channel  : " & channelnumber.ToString("00")
            ' Function and descriptions come from the device definition, not from the board's
            ' Channels.
            lblfunction.Text = "Function: " & Device.Channels.Channel(channelnumber).ChannelFunction
            lbdescription.Items.Clear()
            If Device.Channels.ContainsChannel(channelnumber) Then
                ' Each description line holds one range, split on line feeds, in the form
                ' "low-high:text" or "value:text" that Update_Description parses.
                For Each line As String In Split(Device.Channels.Channel(channelnumber).ChannelRangeDescriptions, vbLf)
                    lbdescription.Items.Add(line)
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
    ''' Selects the description line whose range holds the active slider's value; if none matches,
    ''' the last line is selected.
    ''' </summary>
    Private Sub Update_Description()
        If _active_group IsNot Nothing Then
            Dim vsbName As String = "vsb" & _active_group.Name.Substring(2) ' Assuming group name contains scroll bar name
            Dim vsb As VScrollBar = _active_group.Controls.Find(vsbName, True)(0)
            ' Example: slider Value 240 gives channel value 15, which with lines "0-9:off" and
            ' "10-19:slow" selects index 1.
            Dim vsvalue As Integer = SCROLL_MAX_VALUE - vsb.Value ''the bar is inverted
            Dim espliti As String()
            Dim esplitj As String()
            Dim indexcurrentitem As Integer
            For indexcurrentitem = 0 To (lbdescription.Items.Count - 1)
                espliti = Split(lbdescription.Items.Item(indexcurrentitem), ":")
                If InStr(1, espliti(0), "-") > 0 Then
                    esplitj = Split(espliti(0), "-")
                    If vsvalue >= esplitj(0) And vsvalue <= esplitj(1) Then
                        Exit For
                    End If
                Else
                    If vsvalue = espliti(0) Then
                        Exit For
                    End If
                End If
            Next
            ' When no line matches, the loop ends with the index equal to Count, so this falls
            ' through to selecting the last line.
            If indexcurrentitem < (lbdescription.Items.Count - 1) Then
                lbdescription.SelectedIndex = indexcurrentitem
            Else
                lbdescription.SelectedIndex = (lbdescription.Items.Count - 1)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only sliders 01 to 16 are wired here, so channels above 16 have no slider on this board.
    ''' </summary>
    Private Sub VSB_Scroll_Handler(sender As Object, e As ScrollEventArgs) Handles vsb01.Scroll, vsb02.Scroll, vsb03.Scroll, vsb04.Scroll, vsb05.Scroll, vsb06.Scroll, vsb07.Scroll, vsb08.Scroll, vsb09.Scroll, vsb10.Scroll, vsb11.Scroll, vsb12.Scroll, vsb13.Scroll, vsb14.Scroll, vsb15.Scroll, vsb16.Scroll
        Dim scrollBar As VScrollBar = CType(sender, VScrollBar)
        ' Slider names carry the channel number after "vsb", for example "vsb07" gives 7, matching
        ' label "lbl07" in the same group.
        Dim channelNumber As Integer = CType(scrollBar.Name.Substring(3), Integer)
        ' Inverts the slider position into the stored value, so Value 55 gives 200; the label
        ' shows the same value.
        Channels.Channel(channelNumber).Value = SCROLL_MAX_VALUE - scrollBar.Value
        Dim lbl As Label = CType(TryCast(scrollBar.Parent, GroupBox).Controls.Find("lbl" & scrollBar.Name.Substring(3), True)(0), Label)
        lbl.Text = (SCROLL_MAX_VALUE - scrollBar.Value).ToString
        Update_Description()
    End Sub

End Class
