' Runs a DMX lighting control window that keeps one 512-channel board model in DMXBoard and shows
' it two ways: as designer-built slider group boxes for the selected device's channels, and as 512
' NumericUpDown fields on generated tab pages. Form_Load builds the logger, moves the designer
' controls onto a main tab, adds the channel tabs and wires the hover and scroll handlers, in that
' order. NUDData_Get copies the numeric fields into DMXBoard and NUDData_Update copies DMXBoard
' back out to them. Update_MainTab pushes board values into the sliders, and slider scrolling
' writes straight into DMXBoard. Choosing a device, setting file or ILDA entry runs through
' Update_Device, which copies that device's channels into the board and refreshes both views.
Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports ixdevio
Public Class frmBoard

#Region "Form Level Declarations"
    Private Const MAINTABNAME As String = "DMX Control Board"
    Private Const MAINTABPAGENAME As String = "maintabpage"
    ''' <summary>
    ''' Four tabs of 128 channels give the 512 channels of one DMX universe, which the loops in
    ''' NUDData_Get and NUDData_Update also assume.
    ''' </summary>
    Private Const CHANNELSPERTAB As Integer = 128
    Private Const NUMTABS As Integer = 4
    ''' <summary>
    ''' Each tab lays out 8 column pairs of 16 rows, which is 128 label/field pairs, matching
    ''' CHANNELSPERTAB.
    ''' </summary>
    Private Const COLUMNSPERTAB As Integer = 8
    Private Const ROWSPERTAB As Integer = 16
    ''' <summary>
    ''' The large change is also added into each slider's Maximum so the top reachable value stays
    ''' at 255.
    ''' </summary>
    Private Const SCROLL_LARGE_CHANGE As Integer = 10
    Private Const SCROLL_SMALL_CHANGE As Integer = 1
    ''' <summary>
    ''' Sliders are inverted: the channel level is SCROLL_MAX_VALUE minus the scrollbar Value, so
    ''' Value 0 (top) is level 255 and Value 255 (bottom) is level 0.
    ''' </summary>
    Private Const SCROLL_MAX_VALUE As Integer = 255
    Private _activegroupColor As Color = Color.LightCyan
    ''' <summary>
    ''' The group box currently under the mouse, or Nothing; Update_Channel and Update_Description
    ''' read their channel number from its name.
    ''' </summary>
    Private _active_group As GroupBox = Nothing
    ''' <summary>
    ''' The device whose channels are mapped onto the slider boxes; it is set only by Update_Device
    ''' and read by the scroll, hover and main-tab refresh code.
    ''' </summary>
    Private _device As clsDeviceControl.clsDevices.clsDevice = Nothing
    Private _devicesetting As clsDeviceControl.clsDeviceSettings.clsDeviceSetting = Nothing
    ''' <summary>
    ''' Set in Form_Shown and cleared on the first Activated after it, so focus is moved to the main
    ''' tab only once per showing.
    ''' </summary>
    Private _forceFocusToMainTab As Boolean = False
    ''' <summary>
    ''' One hover flag per slider group box name, filled by InitializeHandlers; the mouse handlers
    ''' index it directly, so only registered boxes may raise them.
    ''' </summary>
    Private _groupboxHoverStates As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
    Private _handlersinitialized As Boolean = False
    Private _inactivegroupColor As Color = Color.DarkCyan
    Private _mainTooltip As ToolTip
    Private _NonZeroValueColor As Color = Color.LightYellow
    Private _SelectedTabColor As Color = Color.LightGreen
    Private _tabsInitialized As Boolean = False
    ''' <summary>
    ''' Holds all 512 channel values; every view reads from or writes to this object, and it is
    ''' replaced when a board file is loaded.
    ''' </summary>
    Private DMXBoard As clsDeviceControl.clsDMXBoard
#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "Form Open/Shown Control Handlers"
    ''' <summary>
    ''' Entering any child of a slider box highlights the parent box, because a GroupBox gets
    ''' MouseLeave when the cursor moves onto its own children.
    ''' </summary>
    Private Sub ChildControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _parent As GroupBox = CType(CType(sender, Control).Parent, GroupBox)
        ' The hover flag makes repeated enters from sibling controls a no-op apart from the
        ' channel panel refresh.
        If Not _groupboxHoverStates(_parent.Name) Then
            _groupboxHoverStates(_parent.Name) = True
            _parent.BackColor = _activegroupColor
            _active_group = _parent
        End If
        Update_Channel()
    End Sub
    Private Sub ChildControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _parent As GroupBox = CType(CType(sender, Control).Parent, GroupBox)
        ' Moving from a child back onto its own group box also fires this leave, so the cursor is
        ' tested against the parent's client area and the highlight is only dropped once it is
        ' really outside.
        Dim _mousepos As Point = Cursor.Position
        Dim _relativeMousePos As Point = _parent.PointToClient(_mousepos)

        ' Check if the mouse is actually OUTSIDE the parent's bounds
        If Not _parent.ClientRectangle.Contains(_relativeMousePos) Then
            If _groupboxHoverStates(_parent.Name) Then
                _groupboxHoverStates(_parent.Name) = False
                _parent.BackColor = _inactivegroupColor
                _active_group = Nothing
            End If
        End If
        Update_Channel()
    End Sub
    Private Sub GroupBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _groupbox As GroupBox = CType(sender, GroupBox)
        Dim _mousepos As Point = Cursor.Position
        Dim _relativeMousePos As Point = _groupbox.PointToClient(_mousepos)

        ' Only highlight if we haven't just handled it and we're inside
        If _groupbox.ClientRectangle.Contains(_relativeMousePos) Then
            ' The box may already be flagged from a child's MouseEnter; in that case only the info
            ' panel is refreshed.
            If Not _groupboxHoverStates(_groupbox.Name) Then
                _groupboxHoverStates(_groupbox.Name) = True
                _groupbox.BackColor = _activegroupColor
                _active_group = _groupbox
            End If
        End If

        Update_Channel()

    End Sub
    Private Sub GroupBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _groupbox As GroupBox = CType(sender, GroupBox)
        Dim _mousepos As Point = Cursor.Position
        Dim _relativeMousePos As Point = _groupbox.PointToClient(_mousepos)

        ' Only reset if we haven't just handled it and we're still not inside
        If Not _groupbox.ClientRectangle.Contains(_relativeMousePos) Then
            ' The flag check keeps the colour and _active_group from being reset twice when the
            ' child and group-box leave events both arrive.
            If _groupboxHoverStates(_groupbox.Name) Then
                _groupboxHoverStates(_groupbox.Name) = False
                _groupbox.BackColor = _inactivegroupColor
                _active_group = Nothing
            End If
        End If
        Update_Channel()
    End Sub
#End Region

#Region "Error Handling and Logger"

    Public WithEvents logger As lorvitroClient_Log
    ''' <summary>
    ''' The global exception handlers are attached before the logger exists, so an early crash still
    ''' reaches Process_Global_Exception, whose logit calls do nothing while logger is Nothing.
    ''' </summary>
    Private Sub logger_init(Optional ByVal clientname As String = "", Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.info, Optional ByVal realtimelogging As Boolean = False)
        ' Build the logger
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        ' FlushStartupEvents runs straight after construction so messages queued during start-up
        ' are written before the form logs anything itself.
        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging)
        logger.FlushStartupEvents()

    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.")>
    Private Sub logger_Response_handler(ByVal packet As lorvitroIPC.Packet) Handles logger.Response
        ' Deprecated: This handler is replaced by RaiseTypedEvents in lorvitroComm.vb
        ' Commands are now dispatched via comm_command_response, messages via comm_message_response.
    End Sub
    Private Sub logger_Term()
        logit("terminating logger")
        ' The global handlers are detached before the logger is terminated so a late exception
        ' cannot log to a logger that has already stopped.
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        ' Any exception thrown by Term is discarded so form closing always completes.
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Every logit overload ends here, and messages are dropped silently when no logger exists yet
    ''' or any longer.
    ''' </summary>
    Public Sub logit(ByVal message As lorvitroMessage, Optional ByVal responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If
    End Sub
    Public Sub logit(ByVal message As String, Optional ByVal severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.info, Optional ByVal responsereq As Boolean = False)
        logit(New lorvitroMessage(message, severity), responsereq)
    End Sub
    ''' <summary>
    ''' Each message in the stack is logged with info severity and no response request, whatever
    ''' severity is passed in.
    ''' </summary>
    Public Sub logit(ByVal stack As lorvitroStack, Optional ByVal severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.info)
        If stack IsNot Nothing Then
            For Each _message In stack.Messages
                logit(_message)
            Next
        End If
    End Sub
    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Dim _ex As Exception = e.Exception
        Process_Global_Exception(_ex, "UI Thread Exception")
    End Sub
    ''' <summary>
    ''' ExceptionObject is typed as Object and may not derive from Exception, so a generic Exception
    ''' is made up to carry the report.
    ''' </summary>
    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, e As UnhandledExceptionEventArgs)
        Dim _ex As Exception = TryCast(e.ExceptionObject, Exception)
        If _ex Is Nothing Then
            _ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(_ex, "Background Thread/Task Exception")
    End Sub
    ''' <summary>
    ''' Both global handlers end here; the message and stack trace are logged as severe, the queue
    ''' is saved, and the process exits with code 1 without returning to the faulting code.
    ''' </summary>
    Private Sub Process_Global_Exception(ByVal ex As Exception, ByVal context As String)
        ' Log the failure
        Dim errorMessage As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        logit(New lorvitroMessage(errorMessage, lorvitroMessage.eSeverity.severe))
        logit(New lorvitroMessage($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessage.eSeverity.severe))

        ' Flush queued messages to Log File (The "Last Gasp")
        If logger IsNot Nothing Then logger.Save_Messages()

        ' Terminate
        Environment.Exit(1)
    End Sub
#End Region

    ''' <summary>
    ''' Created in Form_Load; it supplies the device list, the DMXSD/ILDA selection and the device
    ''' used to build the first DMXBoard.
    ''' </summary>
    Private WithEvents DeviceControl As clsDeviceControl

    ''' <summary>
    ''' Replaces the whole board with one read from a file and puts the main tab into a review-only
    ''' state, because no device mapping comes with the file.
    ''' </summary>
    Private Sub bLoadboard_Click(sender As Object, e As EventArgs) Handles bLoadboard.Click
        Dim _isloaded As Boolean
        ' The constructor is given an empty string here, unlike Form_Load which passes
        ' DeviceControl; the result is checked through IsLoaded.
        DMXBoard = New clsDeviceControl.clsDMXBoard(String.Empty)
        _isloaded = DMXBoard.IsLoaded
        If _isloaded Then
            lblDMXDevice.Text = "DMX Board file: '" & DMXBoard.XMLFile & "'"
            lbladdress.Text = $"Device Address: n/a Channels: n/a"
            lbdescription.Items.Clear()
            lbdescription.Items.Add("Device info, sliders, and descriptions")
            lbdescription.Items.Add("are unavailable after a file load.")
            lbdescription.Items.Add("")
            lbdescription.Items.Add("You can review settings on the channel tabs.")
            'show the board name in the UI.
            Labelboard.Text = DMXBoard.XMLFile
            ' reset the channel levels in the sliders
            Dim _tab As TabPage = CType(Me.Controls.Item(MAINTABNAME).Controls.Item(MAINTABPAGENAME), TabPage)
            For Each _control As Control In _tab.Controls
                If TypeOf _control Is GroupBox Then
                    Dim _gb As GroupBox = CType(_control, GroupBox)
                    ' Slider boxes are recognised by a four-character name ending in two digits,
                    ' for example "gb07"; other group boxes on the page are skipped.
                    If _gb.Name.Length = 4 AndAlso IsNumeric(_gb.Name.Substring(2)) Then
                        For Each _subcontrol As Control In _gb.Controls
                            If TypeOf _subcontrol Is VScrollBar Then
                                CType(_subcontrol, VScrollBar).Value = 0
                            End If
                            If TypeOf _subcontrol Is Label Then
                                CType(_subcontrol, Label).Text = "0"
                            End If
                        Next
                        ' Disabled boxes are also skipped by ButtonSavesetting_Click, so nothing
                        ' from them is saved until Update_Device enables them again.
                        _gb.Enabled = False
                    End If
                End If
            Next
            ' Pushes the loaded channel values into all 512 numeric fields on the channel tabs.
            NUDData_Update()
        Else
            logit("error loading dmx board")
        End If
    End Sub

    ''' <summary>
    ''' An empty result from the prompt leaves the board name and file unchanged and writes nothing.
    ''' </summary>
    Private Sub bSaveboard_Click(sender As Object, e As EventArgs) Handles bSaveboard.Click
        Dim _board As String = modHelpers.PromptFilePart("Save DMX Board file as...", "DMX Board files")
        If _board <> String.Empty Then
            Labelboard.Text = _board
            DMXBoard.Name = _board
            DMXBoard.WriteXML()
        End If
    End Sub

    ''' <summary>
    ''' Only a setting that reports IsLoaded is used; it is kept in _devicesetting so Update_Device
    ''' can import it into the named device.
    ''' </summary>
    Private Sub ButtonLoadsetting_Click(sender As Object, e As EventArgs) Handles ButtonLoadsetting.Click
        _devicesetting = New clsDeviceControl.clsDeviceSettings.clsDeviceSetting(String.Empty)
        If _devicesetting.IsLoaded Then
            logit("loaded device setting for " & _devicesetting.DeviceName & "/" & _devicesetting.XMLFile)
            logit(_devicesetting.Status)
            Labelsetting.Text = _devicesetting.XMLFile
            Update_Device(_devicesetting.DeviceName)
        End If
    End Sub

    Private Sub ButtonSavesetting_Click(sender As Object, e As EventArgs) Handles ButtonSavesetting.Click
        ' The device name is the text between the first and second colon of the label, which for
        ' Update_Device's format "DMX Device:name" is the name.
        Dim _parts As String() = Split(lblDMXDevice.Text, ":")
        Dim _devicesetting As clsDeviceControl.clsDeviceSettings.clsDeviceSetting = New clsDeviceControl.clsDeviceSettings.clsDeviceSetting
        _devicesetting.DeviceName = _parts(1).Trim
        ' save only the active faders.
        Dim _tab As TabPage = CType(Me.Controls.Item(MAINTABNAME).Controls.Item(MAINTABPAGENAME), TabPage)
        For Each _control As Control In _tab.Controls
            If TypeOf _control Is GroupBox Then
                Dim _gb As GroupBox = CType(_control, GroupBox)
                ' Only enabled slider boxes, which are the channels of the current device,
                ' contribute settings.
                If _gb.Enabled AndAlso _gb.Name.Length = 4 AndAlso IsNumeric(_gb.Name.Substring(2)) Then
                    For Each _subcontrol As Control In _gb.Controls
                        If TypeOf _subcontrol Is Label Then
                            Dim _lbl As Label = CType(_subcontrol, Label)
                            ' Settings are keyed by the slider number from the label name, for
                            ' example "lbl03" gives 3, so they are relative to the device address
                            ' rather than absolute DMX channels.
                            _devicesetting.Settings.AddSetting(CInt(_lbl.Name.Substring(3)), CInt(_lbl.Text))
                        End If
                    Next
                End If
            End If
        Next
        ' The file name is read after WriteXML, and an empty name leaves the label showing the
        ' previous file.
        _devicesetting.WriteXML()
        Dim _file As String = _devicesetting.XMLFile

        If _file <> "" Then
            Labelsetting.Text = _file
        End If

    End Sub

    ''' <summary>
    ''' A Nothing entry means no selection was made and nothing changes.
    ''' </summary>
    Private Sub ButtonSelectIlda_Click(sender As Object, e As EventArgs) Handles ButtonSelectIlda.Click
        Dim _entry As clsDeviceControl.clsDMXSD.clsDMXSDINFO.clsDMXSDEntry = DeviceControl.DMXSDInfo.SelectILDA()
        If _entry IsNot Nothing Then
            logit(_entry.Status)
            Labelilda.Text = _entry.FullName
            Dim _ilda As clsILDA = New clsILDA(_entry.FullName)
            ' Only the first frame of a loaded ILDA file is shown as a preview.
            If _ilda.State = clsILDA.eState.loaded Then
                PictureBox1.Image = _ilda.Bitmap(0)
            End If
            ' The entry's setting is kept so Update_Device imports it into the DMXSD device; when
            ' that device is Nothing the setting is only stored.
            _devicesetting = _entry.DeviceSetting
            If DeviceControl.Devices.DMXSDDevice IsNot Nothing Then Update_Device(DeviceControl.Devices.DMXSDDevice.DeviceName)
        End If
    End Sub

    Private Sub Form_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Activated can fire many times while the form is open; the flag limits the forced focus
        ' to the first activation after Shown.
        If _forceFocusToMainTab Then
            _forceFocusToMainTab = False ' Process this request only once per "Shown"
            ' The tab control is searched for recursively by name because InitializeTabs creates
            ' it at run time.
            Dim _mainTabControlCollection() As Control = Me.Controls.Find(MAINTABNAME, True)
            If _mainTabControlCollection.Length > 0 AndAlso TypeOf _mainTabControlCollection(0) Is TabControl Then
                Dim _mainTabControl As TabControl = CType(_mainTabControlCollection(0), TabControl)
                _mainTabControl.SelectTab(0)
                If _mainTabControl.TabPages(0).Controls.Count > 0 Then
                    _mainTabControl.TabPages(0).Controls(0).Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits made in the numeric fields since the last tab switch are copied into DMXBoard before
    ''' the logger is shut down.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        logit("Form closing")
        ' Save Form Data to DMXBoard
        NUDData_Get()
        ' Terminate Logging
        logger_Term()
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The logger is built first so the start-up logit calls below are recorded.
        logger_init("DMXBoard")
        ' Build Form components at Runtime
        logit("intializing tabs")
        ' InitializeTabs must run before InitializeHandlers, which looks the slider boxes up under
        ' the main tab page that InitializeTabs creates.
        InitializeTabs()
        logit("initializing handlers")
        InitializeHandlers()
        logit("initializing NUD data")
        ' DeviceControl has to exist before the board is built from it and before any device,
        ' setting or ILDA handler runs.
        DeviceControl = New clsDeviceControl
        DMXBoard = New clsDeviceControl.clsDMXBoard(DeviceControl)
        ' Needs both the generated numeric fields and _mainTooltip from InitializeTabs.
        NUDData_Update()
        ' Show help/welcome.
        lbdescription.Items.Clear()
        lbdescription.Items.Add("Select DMX Device, or Load a DMXBoard file")
    End Sub
    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Set Focus. We do it here instead of the trapping the activated event
        ' because the activated event may fire multiple times during the form's display.
        _forceFocusToMainTab = True
    End Sub

#Region "Custom Initialization and Handlers"
    ''' <summary>
    ''' Runs only once; it registers each slider box in the hover dictionary, hooks the hover events
    ''' for the box and its children, and puts each slider and label at level 0.
    ''' </summary>
    Private Sub InitializeHandlers()
        ' Add handler and initial focus to Tab Page
        If _handlersinitialized = False Then
            For Each _control As Control In MyBase.Controls.Item(MAINTABNAME).Controls.Item(MAINTABPAGENAME).Controls
                If TypeOf _control Is GroupBox Then
                    Dim _groupbox As GroupBox = CType(_control, GroupBox)
                    ' The same "gb" plus two digits name test is used here, in the board load and
                    ' save handlers and in Update_Device, so they all agree on which boxes are
                    ' sliders.
                    If _groupbox.Name.Length = 4 AndAlso IsNumeric(_groupbox.Name.Substring(2)) Then
                        _groupboxHoverStates.Add(_groupbox.Name, False)
                        AddHandler _groupbox.MouseEnter, AddressOf GroupBox_MouseEnter
                        AddHandler _groupbox.MouseLeave, AddressOf GroupBox_MouseLeave
                        For Each _child As Control In _groupbox.Controls
                            AddHandler _child.MouseEnter, AddressOf ChildControl_MouseEnter
                            AddHandler _child.MouseLeave, AddressOf ChildControl_MouseLeave
                            If TypeOf _child Is VScrollBar Then
                                Dim _scroll As VScrollBar = CType(_child, VScrollBar)
                                _scroll.Minimum = 0
                                ' A scrollbar can only reach Maximum minus LargeChange plus 1, so
                                ' 255 + 10 - 1 = 264 lets the user drag to 255 and no further.
                                _scroll.Maximum = 255 + SCROLL_LARGE_CHANGE - 1
                                ' Value 255 is the bottom of the inverted slider, which is level 0
                                ' and matches the "0" written into the label below.
                                _scroll.Value = SCROLL_MAX_VALUE
                                _scroll.LargeChange = SCROLL_LARGE_CHANGE
                                _scroll.SmallChange = SCROLL_SMALL_CHANGE
                            End If
                            If TypeOf _child Is Label Then
                                CType(_child, Label).Text = "0"
                            End If
                        Next
                    End If
                End If
            Next
            ' The flag stops a second call from adding duplicate dictionary keys, which
            ' Dictionary.Add would reject, or double event handlers.
            _handlersinitialized = True
        End If
    End Sub
    ''' <summary>
    ''' Wraps every designer control on the form into a main tab page and adds four generated tabs
    ''' of channel fields; the flag makes repeated calls a no-op.
    ''' </summary>
    Private Sub InitializeTabs()
        If Not _tabsInitialized Then
            SuspendLayout()
            _mainTooltip = New ToolTip()
            ' 1) Grab the existing controls in the form (including the GroupBox array).
            Dim leftoverControls As New List(Of Control)()
            ' The controls are copied to a list first because moving a control into another
            ' container removes it from this form's Controls during the move.
            For i As Integer = MyBase.Controls.Count - 1 To 0 Step -1
                leftoverControls.Add(MyBase.Controls(i))
            Next
            ' Walking the indexes backwards and then reversing gives the original order, so the
            ' controls keep their order on the new page.
            leftoverControls.Reverse()

            ' 2) Create the main TabControl
            Dim mainTabControl As New TabControl()
            ' The tab control and its page are found later by these names through Controls.Item,
            ' so the names must not change.
            mainTabControl.Name = MAINTABNAME
            mainTabControl.ItemSize = New Size(160, 32)
            mainTabControl.DrawMode = TabDrawMode.OwnerDrawFixed
            mainTabControl.Size = New Size(940, 560)

            ' Owner drawing is required for DrawItem to be raised, which is what colours the
            ' selected tab.
            AddHandler mainTabControl.DrawItem, AddressOf MainTabControl_DrawItem
            AddHandler mainTabControl.SelectedIndexChanged, AddressOf MainTabControl_SelectedIndexChanged
            MyBase.Controls.Add(mainTabControl)

            ' 3) Create your "maintabpage" tab page and move the GroupBoxes here
            Dim maintabpage As New TabPage(MAINTABNAME)
            maintabpage.Name = MAINTABPAGENAME
            With maintabpage
                .SuspendLayout()
                ' The snapshot taken before the tab control was added is moved here, so the new
                ' tab control is not placed inside its own page.
                .Controls.AddRange(leftoverControls.ToArray)
                .ResumeLayout(False)
            End With
            mainTabControl.Controls.Add(maintabpage)

            ' 4) Create the additional tab pages with a TableLayoutPanel each
            For tabIndex As Integer = 0 To NUMTABS - 1
                ' Captions count channels from 1, for example tab index 1 gives "Channels 129 -
                ' 256".
                Dim tabPage As New TabPage(String.Format("Channels {0} - {1}", tabIndex * CHANNELSPERTAB + 1, (tabIndex + 1) * CHANNELSPERTAB))
                tabPage.Name = "tabpage" & tabIndex.ToString
                mainTabControl.Controls.Add(tabPage)
                Dim tableLayout As New TableLayoutPanel()
                tableLayout.Dock = DockStyle.Fill
                tableLayout.AutoScroll = True
                tableLayout.BackColor = Color.FromArgb(240, 240, 240)
                tableLayout.SuspendLayout()
                tabPage.Controls.Add(tableLayout)
                ' let's figure out all of the table details.
                ' configure column sizing
                For _colIndex As Integer = 0 To ROWSPERTAB - 1  ' each rows contains 8  column pair of (label,intval) column structure
                    ' The loop bound is ROWSPERTAB, and 16 equals the 8 label/field column pairs
                    ' that each tab needs.
                    tableLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                Next
                For i As Integer = 0 To ROWSPERTAB - 1 ' row control: label followed by intval
                    tableLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
                Next
                Dim _controls As New List(Of Control)
                ' Now, add controls
                Dim _firstcontrolnumber As Integer = tabIndex * CHANNELSPERTAB + 1
                ' Channels fill columns top to bottom: in tab 1, channelIndex 37 is channel 166 in
                ' row 5, with its label in column 4 and its field in column 5.
                For channelIndex As Integer = 0 To CHANNELSPERTAB - 1         ' Channels 1 to CHANNEL_Tab
                    Dim _controlnumber As Integer = _firstcontrolnumber + channelIndex
                    Dim _row As Integer = channelIndex Mod ROWSPERTAB
                    Dim _labelcolumn As Integer = (channelIndex \ ROWSPERTAB) * 2
                    Dim _nudcolumn As Integer = _labelcolumn + 1

                    ' Label for channel
                    Dim labelControl As New Label()
                    labelControl.Text = String.Format("Ch {0}:", _controlnumber)
                    labelControl.TextAlign = ContentAlignment.MiddleRight ' Align label text to the right
                    labelControl.AutoSize = True
                    labelControl.Anchor = AnchorStyles.Right ' Align the label to the right
                    labelControl.Margin = New Padding(3, 3, 0, 3)
                    tableLayout.SetColumn(labelControl, _labelcolumn)
                    tableLayout.SetRow(labelControl, _row)

                    ' NUD for channel input
                    Dim nudControl As New NumericUpDown()
                    nudControl.Name = String.Format("NUD_Channel_{0}", _controlnumber)
                    nudControl.Minimum = 0
                    nudControl.Maximum = 255
                    nudControl.Value = 0
                    nudControl.Width = 60
                    nudControl.Anchor = AnchorStyles.Left
                    nudControl.Margin = New Padding(0, 3, 3, 3)
                    tableLayout.SetColumn(nudControl, _nudcolumn)
                    tableLayout.SetRow(nudControl, _row)

                    ' The field names "NUD_Channel_n" with n from 1 to 512 are the keys
                    ' NUDData_Get and NUDData_Update search for.
                    AddHandler nudControl.ValueChanged, AddressOf NUD_ValueChanged

                    _controls.Add(labelControl)
                    _controls.Add(nudControl)
                Next
                ' Now, add all the buffered controls to the tablelayout
                With tableLayout
                    .Controls.AddRange(_controls.ToArray)
                    .ResumeLayout(False)
                End With
            Next

            ResumeLayout(True)
            _tabsInitialized = True
        End If
    End Sub
#End Region

    Private Sub LblDMXDevice_Click(sender As Object, e As EventArgs) Handles lblDMXDevice.Click
        Update_Device()
    End Sub

#Region "Tab Handling Handlers"

    ''' <summary>
    ''' Fills the selected tab with _SelectedTabColor, leaves tabColor at its default Color value
    ''' for the other tabs, and centres the caption in the tab bounds.
    ''' </summary>
    Private Sub MainTabControl_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs)
        ' Tab Handling
        Dim tabPage As TabPage = CType(sender, TabControl).TabPages(e.Index)
        ' Check if this is the selected tab

        Dim g As Graphics = e.Graphics
        Dim rect As Rectangle = e.Bounds

        Dim tabColor As Color

        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            tabColor = _SelectedTabColor
        End If

        Using brushPage As SolidBrush = New SolidBrush(tabColor)
            ' Fill the background for the tab
            g.FillRectangle(brushPage, rect)
        End Using

        ' Draw tab text
        Using brushText As SolidBrush = New SolidBrush(Color.Black)

            Dim tabText As String = tabPage.Text
            Dim textFont As Font = e.Font
            Dim textSize As System.Drawing.SizeF = g.MeasureString(tabText, textFont)
            ' With the 160-pixel ItemSize and a caption 100 pixels wide, the text starts 30 pixels
            ' in from the tab's left edge.
            Dim textX As Single = rect.X + (rect.Width - textSize.Width) / 2
            Dim textY As Single = rect.Y + (rect.Height - textSize.Height) / 2
            g.DrawString(tabText, textFont, brushText, textX, textY)
        End Using
    End Sub

    ''' <summary>
    ''' Returning to the main tab first pulls the numeric field edits into DMXBoard and then redraws
    ''' the sliders from it, so the sliders show edits made on the channel tabs.
    ''' </summary>
    Private Sub MainTabControl_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Check if the specific TabPage by Name is selected
        If CType(sender, TabControl).SelectedTab.Name = MAINTABPAGENAME Then
            NUDData_Get()
            Update_MainTab()
        End If
    End Sub

    ''' <summary>
    ''' Searches the whole form recursively for each of the 512 field names; channels whose field is
    ''' missing keep their board value.
    ''' </summary>
    Public Sub NUDData_Get()
        ' read the channel NUD data and save to DMXBoard
        Dim _ctl As Control()
        For i As Integer = 1 To 512
            Dim _controlname As String = String.Format("NUD_Channel_{0}", i)
            _ctl = Me.Controls.Find(_controlname, True)
            If _ctl.Length > 0 AndAlso TypeOf _ctl(0) Is NumericUpDown Then
                Dim _intval As NumericUpDown = CType(_ctl(0), NumericUpDown)
                DMXBoard.Channels.SetChannelValue(i, Convert.ToInt32(_intval.Value))
            End If
        Next
    End Sub
    ''' <summary>
    ''' A channel value of -1 or less leaves the field's number unchanged, while the tooltip, text
    ''' colour and any tag colour are still applied.
    ''' </summary>
    Private Sub NUDData_Update()
        ' update nuds to match info in dmx board
        Dim _channel As clsDeviceControl.clsChannels.clsChannel
        For i As Integer = 1 To 512
            _channel = DMXBoard.Channels.Channel(i)
            ' update UI element
            Dim _controlname As String = String.Format("NUD_Channel_{0}", _channel.ChannelNumber)
            Dim _nud_matches As Control() = Controls.Find(_controlname, True)
            If _nud_matches.Length > 0 AndAlso TypeOf _nud_matches(0) Is NumericUpDown Then
                Dim _nud As NumericUpDown = CType(_nud_matches(0), NumericUpDown)

                ' Setting Value raises NUD_ValueChanged, which resets BackColor, so the tag colour
                ' below is applied afterwards and takes precedence.
                If _channel.Value > -1 Then
                    _nud.Value = _channel.Value
                End If
                _mainTooltip.SetToolTip(_nud, _channel.TooltipText)

                ' Unavailable channels are shown in red text and all others are set back to black,
                ' so a channel stops showing red once its status changes.
                If _channel.ChannelStatus = clsDeviceControl.clsChannels.clsChannel.eChannelStatus.unavailable Then
                    _nud.ForeColor = Color.Red
                Else
                    _nud.ForeColor = Color.Black
                End If

                If _channel.IsColorTagged Then
                    _nud.BackColor = _channel.HighlightColor
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' A NumericUpDown whose Tag holds a Color always shows that colour; any other field is shown
    ''' in _NonZeroValueColor when nonzero and in the normal window colour at zero.
    ''' </summary>
    Private Sub NUD_ValueChanged(sender As Object, e As EventArgs)
        Dim _NUD As NumericUpDown = CType(sender, NumericUpDown)
        If TypeOf CType(sender, NumericUpDown).Tag Is Color Then
            ' never change back color of lighting changes.
            _NUD.BackColor = CType(CType(sender, NumericUpDown).Tag, Color)
        Else
            If _NUD.Value <> 0 Then
                _NUD.BackColor = _NonZeroValueColor
            Else
                _NUD.BackColor = System.Drawing.SystemColors.Window
            End If
        End If
    End Sub
#End Region

#Region "Update Infrastructure"
    ''' <summary>
    ''' Fills the channel info panel for the hovered slider box, using the two digits of its name as
    ''' the channel number within _device, so a device must already have been chosen through
    ''' Update_Device.
    ''' </summary>
    Private Sub Update_Channel()
        If _active_group IsNot Nothing Then
            lbactive.Text = _active_group.Name
            ' For example the box "gb05" gives channel 5, shown as "05".
            Dim _number As Integer = CInt(_active_group.Name.Substring(2))
            lblchannel.Text = "Channel  : " & _number.ToString("00")
            lblfunction.Text = "Function: " & _device.Channels.Channel(_number).ChannelFunction
            lbdescription.Items.Clear()
            If _device.Channels.ContainsChannel(_number) Then
                ' Range descriptions are stored as one text with a line feed between entries, and
                ' each entry becomes a list row that Update_Description matches against.
                Dim _parts As String() = Split(_device.Channels.Channel(_number).ChannelRangeDescriptions, vbLf)
                For Each _part As String In _parts
                    lbdescription.Items.Add(_part)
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
    ''' Selects the description row whose "low-high:" or "value:" prefix covers the hovered slider's
    ''' current level.
    ''' </summary>
    Private Sub Update_Description()
        If _active_group IsNot Nothing Then
            Dim _vsb_locate As String = "vsb" & _active_group.Name.Substring(2)
            Dim _vsb_collection As Control() = _active_group.Controls.Find(_vsb_locate, True)
            Dim _vsb As VScrollBar = CType(_vsb_collection(0), VScrollBar)
            ' Converts the inverted scrollbar position to a level, so Value 55 gives level 200.
            Dim _value As Integer = SCROLL_MAX_VALUE - _vsb.Value

            Dim _valueparts() As String
            Dim _rangeparts() As String
            ' Get the values
            Dim i As Integer = 0
            While i <= lbdescription.Items.Count - 1
                _valueparts = Split(CStr(lbdescription.Items(i)), ":")
                ' With rows "0-9: off", "10-127: slow" and "128-255: fast", level 200 stops at row
                ' 2 and level 30 stops at row 1.
                If InStr(1, _valueparts(0), "-") > 0 Then
                    _rangeparts = Split(_valueparts(0), "-")
                    If _value >= CDbl(_rangeparts(0)) And _value <= CDbl(_rangeparts(1)) Then
                        Exit While
                    End If
                Else
                    If _value = CDbl(_valueparts(0)) Then
                        Exit While
                    End If
                End If
                i = i + 1
            End While
            ' When no row matches, i ends equal to Count and the last row is selected; an empty
            ' list gives -1, which clears the selection.
            If i < lbdescription.Items.Count - 1 Then
                lbdescription.SelectedIndex = i
            Else
                lbdescription.SelectedIndex = lbdescription.Items.Count - 1
            End If

        End If

    End Sub
    ''' <summary>
    ''' Selects a device by name, or with no name by whatever DMXDevice returns for an empty string,
    ''' and then maps it onto the sliders and copies its channels into the board.
    ''' </summary>
    Private Sub Update_Device(Optional ByVal devicename As String = "")
        _device = DeviceControl.Devices.DMXDevice(devicename)
        ' The stored device setting is only imported when a name was given, which is the
        ' load-setting and ILDA path and not a click on the device label.
        If devicename <> "" Then
            _device.Import_DeviceSetting(_devicesetting)
        End If
        ' A device that is not DMX-eligible leaves the labels, slider boxes and board exactly as
        ' they were.
        If _device.DMXEligible Then
            lblDMXDevice.Text = "DMX Device:" & _device.DeviceName
            lbladdress.Text = "Device Address:" & Format(_device.DeviceAddress, "000") & " Channels:" & Format(_device.Channels.ChannelCount, "000")
            ' let's enable the groupboxes for active channels
            Dim _tab As TabPage = CType(Me.Controls.Item(MAINTABNAME).Controls.Item(MAINTABPAGENAME), TabPage)
            For Each _control As Control In _tab.Controls
                If TypeOf _control Is GroupBox Then
                    Dim _gb As GroupBox = CType(_control, GroupBox)
                    ' A slider box is enabled only if the device has a channel with the box's
                    ' number, so a 6-channel device enables gb01 to gb06 and disables the rest.
                    If _gb.Name.Length = 4 AndAlso IsNumeric(_gb.Name.Substring(2)) Then
                        If _device.Channels.ContainsChannel(CInt(_gb.Name.Substring(2))) Then
                            _gb.Enabled = True
                        Else
                            _gb.Enabled = False
                        End If
                    End If
                End If
            Next
            ' re-load the active board with device data
            For i As Integer = 1 To _device.Channels.ChannelCount
                ' Channels are copied one by one, so board channels the device does not cover keep
                ' their current values.
                Dim _channel As clsDeviceControl.clsChannels.clsChannel = _device.Channels.Channel(i)
                DMXBoard.Channels.SetChannel(_channel)
            Next
            NUDData_Update()
            Update_MainTab()
        End If
    End Sub
    ''' <summary>
    ''' Redraws the sliders from DMXBoard, mapping the device's channel k to box k, so with a device
    ''' at address 100 and 3 channels, board channels 100, 101 and 102 appear in gb01, gb02 and
    ''' gb03.
    ''' </summary>
    Private Sub Update_MainTab()
        logit(DMXBoard.Channels.Status())
        If _device IsNot Nothing Then
            Dim _first As Integer = _device.DeviceAddress
            Dim _last As Integer = _device.DeviceAddress + _device.Channels.ChannelCount - 1
            Dim _channel As clsDeviceControl.clsChannels.clsChannel
            Dim _i As Integer = 0
            For _index As Integer = _first To _last
                _channel = DMXBoard.Channels.Channel(_index)
                _i += 1
                ' Box, scrollbar and label names share the same two-digit number, for example
                ' "gb03", "vsb03" and "lbl03".
                Dim _groupBoxName As String = "gb" & Format(_i, "00")
                Dim _groupbox As GroupBox = CType(Me.Controls.Item(MAINTABNAME).Controls.Item(MAINTABPAGENAME).Controls.Find(_groupBoxName, True)(0), GroupBox)
                Dim _vsb As VScrollBar = CType(_groupbox.Controls.Find("vsb" & Format(_i, "00"), True)(0), VScrollBar)
                ' The slider is inverted here as well, so a level of 200 sets the scrollbar Value
                ' to 55.
                _vsb.Value = SCROLL_MAX_VALUE - _channel.Value
                Dim _lbl As Label = CType(_groupbox.Controls.Find("lbl" & Format(_i, "00"), True)(0), Label)
                _lbl.Text = CStr(_channel.Value)
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' All sixteen designer sliders share this handler, and the number is read from the name, so a
    ''' slider must keep the "vsb" plus two digits pattern.
    ''' </summary>
    Private Sub VSB_Scroll_Handler(sender As Object, e As ScrollEventArgs) Handles vsb01.Scroll, vsb02.Scroll, vsb03.Scroll, vsb04.Scroll, vsb05.Scroll, vsb06.Scroll, vsb07.Scroll, vsb08.Scroll, vsb09.Scroll, vsb10.Scroll, vsb11.Scroll, vsb12.Scroll, vsb13.Scroll, vsb14.Scroll, vsb15.Scroll, vsb16.Scroll
        Dim _vsb As VScrollBar = CType(sender, VScrollBar)
        ' Slider NN writes board channel DeviceAddress + NN - 1, so vsb03 with the device at
        ' address 100 writes channel 102 at level 255 minus the scrollbar Value.
        DMXBoard.Channels.SetChannelValue(_device.DeviceAddress + CInt(_vsb.Name.Substring(3)) - 1, SCROLL_MAX_VALUE - _vsb.Value)
        Dim lbl As String = "lbl" & _vsb.Name.Substring(3)
        CType(TryCast(_vsb.Parent, GroupBox).Controls.Find(lbl, True)(0), Label).Text = (SCROLL_MAX_VALUE - _vsb.Value).ToString
        Update_Description()
        ' Refreshes all 512 numeric fields so the channel tabs show the new level straight away.
        NUDData_Update()
    End Sub

End Class
