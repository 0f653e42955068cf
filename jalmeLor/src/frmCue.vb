' Edits a single device cue in a modal dialog and hands the edited cue back through ResultCue. The
' constructor checks the cue's runtime type, records it in devicetype and keeps the cue in the
' matching typed field. On load, every control is disabled, and then the Init method for that type
' enables and fills only the controls its cue uses. Save reads the controls back into the same
' cue, builds a fresh cue of that type as ResultCue and sets DialogResult; Clear builds an empty
' cue instead. Between Load and FormClosing the form also owns a logger and process-wide exception
' handlers.
Imports ixdevio

Public Class frmCue
    Implements modWrappers.IDeviceCueEditor


#Region "Logging"
    ''' <summary>
    ''' Stays Nothing until Form_Load calls logger_init. Until then the logit overloads drop their
    ''' messages.
    ''' </summary>
    Public WithEvents logger As lorvitroClient_Log


    ''' <summary>
    ''' Attaches both global exception handlers before creating the logger, so from load onward a
    ''' failure on any thread goes through Process_Global_Exception. logger_Term removes the same
    ''' handlers, so the two calls must stay paired across Load and FormClosing.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.LogMsg, Optional realtimelogging As Boolean = False)
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
        logger.FlushStartupEvents()

    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.")>
    Private Sub logger_Response_handler(packet As lorvitroIPC.Packet) Handles logger.Response
    End Sub

    ''' <summary>
    ''' The closing message is logged before Term runs, while the logger can still accept it.
    ''' Exceptions from Term are swallowed, so a failing logger cannot stop the form from closing.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger")
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Every other overload ends up here; the message is forwarded only when the logger exists.
    ''' </summary>
    Public Overloads Sub logit(message As lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, responsereq)
        End If
    End Sub
    ''' <summary>
    ''' Wraps the text with its severity in a lorvitroMessage and passes responsereq through
    ''' unchanged.
    ''' </summary>
    Public Overloads Sub logit(message As String, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.Log, Optional responsereq As Boolean = False)
        Me.logit(New lorvitroMessage(message, severity), responsereq)
    End Sub

    ''' <summary>
    ''' Forwards each message in the stack's Messages one at a time through the message overload,
    ''' with responsereq left at False. A Nothing stack logs nothing.
    ''' </summary>
    Public Overloads Sub logit(stack As lorvitroStack, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.Log)
        If stack IsNot Nothing Then
            For Each Message As lorvitroMessage In stack.Messages

                logit(Message)
            Next
        End If
    End Sub

#End Region


#Region "Generic Exception Handlers"
    ''' <summary>
    ''' Runs for exceptions that escape an event handler on the UI thread while logger_init's
    ''' subscription is active.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        ' Log the exception without causing an infinite loop
        Dim Message As Exception = e.Exception

        Me.Process_Global_Exception(Message, "UI Thread Exception")
    End Sub

    ''' <summary>
    ''' ExceptionObject is typed Object, and the cast yields Nothing for objects that are not
    ''' Exception. Substituting a generic Exception means Process_Global_Exception always gets a
    ''' non-null value to read Message and StackTrace from.
    ''' </summary>
    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' Log the exception without causing an infinite loop
        Dim Message As Exception = TryCast(e.ExceptionObject, Exception)

        If Message Is Nothing Then
            ' Handle the case where a non-CLS unhandled exception occurred
            Message = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If

        Me.Process_Global_Exception(Message, "Background Thread/Task Exception")

    End Sub

    ''' <summary>
    ''' Logs two Fault messages, the first with the context text and exception message and the
    ''' second with the stack trace. It then asks the logger to save its messages and ends the
    ''' process with exit code 1, so no caller of ShowDialog gets a result after this runs.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim msg As String

        ' Log the unhandled exception that escaped your local try/catch
        msg = $"Unhandled Exception ({context}): {ex.Message}"
        Me.logit(New lorvitroMessage(msg, lorvitroMessage.eSeverity.Fault))

        ' Optionally log the stack trace for deeper debugging
        Me.logit(New lorvitroMessage($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessage.eSeverity.Fault))

        ' The null-conditional call lets the exit still happen if the fault occurs before the
        ' logger exists.
        logger?.Save_Messages()
        Environment.Exit(1)

    End Sub

#End Region
    ''' <summary>
    ''' The constructor sets exactly one of these typed cue fields, the one matching devicetype, and
    ''' the others stay Nothing. Each Init and Save method reads only its own field, so they must
    ''' only run for the matching devicetype.
    ''' </summary>
    Private audioCue As clsAudioCue
    Private CameraCue As clsCameraCue
    Private ChordCue As clsChordCue
    ''' <summary>
    ''' Supplies the channel list whose ChannelFunction texts label the camera buttons and relay
    ''' switch groups.
    ''' </summary>
    Private Device As clsShowControl.clsDevice
    ''' <summary>
    ''' Used only through showsupport, for the file pickers behind btnSelect.
    ''' </summary>
    Private showcontrol As clsShowControl
    ''' <summary>
    ''' Set once in the constructor and then used to choose the branch in Form_Load, btnSelect,
    ''' btnsave and btnclear.
    ''' </summary>
    Private devicetype As clsShowControl.clsDevice.eDeviceType
    Private HeliosCue As clsHeliosCue
    Private SlideCue As clsSlideCue
    Private StillCue As clsStillCue
    Private USB4Cue As clsUSBRelay4Cue
    Private usb8Cue As clsUSBRelay8Cue
    Private WMPCue As clsWMPCue

    ''' <summary>
    ''' The typed field holds the same object reference as devicecue, so Save writes its edits into
    ''' the caller's cue as well as into the new ResultCue.
    ''' </summary>
    Public Sub New(devicecue As clsDeviceCue, device As clsShowControl.clsDevice, showcontrol As clsShowControl)

        InitializeComponent()

        ' Select Case True runs the first case whose TypeOf test holds. If one of these cue
        ' classes inherited from another, the derived class's test would have to come first or it
        ' would never be reached.
        Select Case True
            Case TypeOf devicecue Is clsSlideCue
                devicetype = clsShowControl.clsDevice.eDeviceType.Slide
                SlideCue = DirectCast(devicecue, clsSlideCue)
            Case TypeOf devicecue Is clsAudioCue
                devicetype = clsShowControl.clsDevice.eDeviceType.Audio
                audioCue = DirectCast(devicecue, clsAudioCue)
            Case TypeOf devicecue Is clsUSBRelay4Cue
                devicetype = clsShowControl.clsDevice.eDeviceType.USB4
                USB4Cue = DirectCast(devicecue, clsUSBRelay4Cue)
            Case TypeOf devicecue Is clsUSBRelay8Cue
                devicetype = clsShowControl.clsDevice.eDeviceType.USB8
                usb8Cue = DirectCast(devicecue, clsUSBRelay8Cue)
            Case TypeOf devicecue Is clsHeliosCue
                devicetype = clsShowControl.clsDevice.eDeviceType.Helios
                HeliosCue = DirectCast(devicecue, clsHeliosCue)
            Case TypeOf devicecue Is clsChordCue
                devicetype = clsShowControl.clsDevice.eDeviceType.Chord
                ChordCue = DirectCast(devicecue, clsChordCue)
            Case TypeOf devicecue Is clsCameraCue
                devicetype = clsShowControl.clsDevice.eDeviceType.Camera
                CameraCue = DirectCast(devicecue, clsCameraCue)
            Case TypeOf devicecue Is clsStillCue
                devicetype = clsShowControl.clsDevice.eDeviceType.Still
                StillCue = DirectCast(devicecue, clsStillCue)
            Case TypeOf devicecue Is clsWMPCue
                devicetype = clsShowControl.clsDevice.eDeviceType.WMP
                WMPCue = DirectCast(devicecue, clsWMPCue)
            ' For any other cue type, devicetype is none. Form_Load then calls no Init method, and
            ' the form keeps the all-disabled state from Init.
            Case Else
                devicetype = clsShowControl.clsDevice.eDeviceType.none
        End Select

        Me.Device = device
        Me.showcontrol = showcontrol

    End Sub


#Region "IDeviceCueEditor"
    ''' <summary>
    ''' Remains Nothing until a Save method or btnclear assigns it. Cancel leaves it unchanged, so
    ''' the caller should read it only after an OK result.
    ''' </summary>
    Public Property ResultCue As clsDeviceCue Implements modWrappers.IDeviceCueEditor.ResultCue
#End Region

#Region "Cue Editor"

    Private Sub btnheliosconfig_Click(sender As Object, e As EventArgs) Handles btnheliosconfig.Click
        My.Forms.frmHeliosConfig.ShowDialog()
    End Sub

    Private Sub btnsave_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the file picker that matches the device type and shows the chosen file's Display text.
    ''' USB4, USB8, Chord and Camera have no picker, so selectedFile stays empty for them. An empty
    ''' result, such as from a cancelled picker, leaves the current label unchanged.
    ''' </summary>
    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Dim selectedFile As String = ""
        Select Case devicetype
            Case clsShowControl.clsDevice.eDeviceType.Slide
                selectedFile = Me.showcontrol.showsupport.SlideShowFile(False, Nothing).Display
            Case clsShowControl.clsDevice.eDeviceType.Audio
                selectedFile = Me.showcontrol.showsupport.AudioFile(False, Nothing).Display
            Case clsShowControl.clsDevice.eDeviceType.Still
                selectedFile = Me.showcontrol.showsupport.StillFile(False, Nothing).Display
            Case clsShowControl.clsDevice.eDeviceType.WMP
                selectedFile = Me.showcontrol.showsupport.WMPFile(False, Nothing).Display
            Case clsShowControl.clsDevice.eDeviceType.Helios
                selectedFile = Me.showcontrol.showsupport.HeliosFile(False, Nothing).Display
        End Select
        If selectedFile <> "" Then lbfile.Text = selectedFile
    End Sub

    ''' <summary>
    ''' Ends the logger and removes the global handlers that Form_Load installed.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        logit("Form closing")
        logger_Term()
    End Sub

    ''' <summary>
    ''' The order matters here. Init must disable everything first, and then one device-specific
    ''' method re-enables only its own controls. Reversing the two calls would leave every control
    ''' disabled.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        logger_init("Cue")

        Init()

        Select Case devicetype
            Case clsShowControl.clsDevice.eDeviceType.Audio
                InitAudio()
            Case clsShowControl.clsDevice.eDeviceType.USB4
                InitUSB4()
            Case clsShowControl.clsDevice.eDeviceType.USB8
                InitUSB8()
            Case clsShowControl.clsDevice.eDeviceType.Helios
                InitHelios()
            Case clsShowControl.clsDevice.eDeviceType.Chord
                InitChord()
            Case clsShowControl.clsDevice.eDeviceType.Camera
                InitCamera()
            Case clsShowControl.clsDevice.eDeviceType.Still
                InitStill()
            Case clsShowControl.clsDevice.eDeviceType.WMP
                InitWMP()
            Case clsShowControl.clsDevice.eDeviceType.Slide
                InitSlide()
        End Select


    End Sub
    ''' <summary>
    ''' Establishes the baseline state for every device type. Only the None action button remains
    ''' enabled, so each cue type can offer None even when its own Init method does not mention it.
    ''' </summary>
    Private Sub Init()
        rbshow.Enabled = False
        rbhide.Enabled = False
        rbplay.Enabled = False
        rbLoop.Enabled = False
        rbready.Enabled = False
        rbstop.Enabled = False
        rbnone.Enabled = True

        gbcamera.Enabled = False
        gbchord.Enabled = False
        gbfile.Enabled = False
        Panelvolume.Enabled = False
        gbdisplay.Enabled = False
        gbzorder.Enabled = False
        gbusbio.Enabled = False
        gbsw1.Enabled = False
        gbsw2.Enabled = False
        gbsw3.Enabled = False
        gbsw4.Enabled = False
        gbsw5.Enabled = False
        gbsw6.Enabled = False
        gbsw7.Enabled = False
        gbsw8.Enabled = False
        btnheliosconfig.Enabled = False

    End Sub
    ''' <summary>
    ''' Checks the action button that matches the cue's current Action. An Action outside these four
    ''' cases leaves every button unchecked.
    ''' </summary>
    Private Sub InitAudio()

        rbplay.Enabled = True
        rbLoop.Enabled = True
        rbstop.Enabled = True
        rbnone.Enabled = True
        Select Case audioCue.Action
            Case clsDeviceCue.eCueAction.Play
                rbplay.Checked = True
            Case clsDeviceCue.eCueAction.Loop
                rbLoop.Checked = True
            Case clsDeviceCue.eCueAction.Stop
                rbstop.Checked = True
            Case clsDeviceCue.eCueAction.None
                rbnone.Checked = True
        End Select

        Panelvolume.Enabled = True
        ' The bar is inverted so that the top means loud: Value = 100 - Volume, the reachable top
        ' Maximum - LargeChange + 1 that vsvolume_Scroll uses, so a volume of 50 puts the thumb at
        ' 50. The scroll bar throws if Value falls outside 0..Maximum, so Volume must lie between
        ' 0 and 100 here.
        vsvolume.Value = vsvolume.Maximum - vsvolume.LargeChange + 1 - audioCue.Volume

        ' The file group is shared by the audio, helios, slide, still and WMP types, so each one
        ' relabels it.
        With gbfile
            .Enabled = True
            .Text = "Audio file"
        End With

        lbfile.Text = audioCue.File

    End Sub
    ''' <summary>
    ''' The four camera buttons take their text from channels 1 to 4. The stored CameraName is then
    ''' matched against that text, so the saved value is a channel's function name and not an index.
    ''' </summary>
    Private Sub InitCamera()
        rbshow.Enabled = True
        rbhide.Enabled = True
        rbready.Enabled = True
        Select Case CameraCue.Action
            Case clsDeviceCue.eCueAction.Show
                rbshow.Checked = True
            Case clsDeviceCue.eCueAction.Hide
                rbhide.Checked = True
            Case clsDeviceCue.eCueAction.Ready
                rbready.Checked = True
            Case clsDeviceCue.eCueAction.None
                rbnone.Checked = True
        End Select

        gbcamera.Enabled = True
        rbcamera1.Text = Device.Channels.Channel(1).ChannelFunction
        rbcamera2.Text = Device.Channels.Channel(2).ChannelFunction
        rbcamera3.Text = Device.Channels.Channel(3).ChannelFunction
        rbcamera4.Text = Device.Channels.Channel(4).ChannelFunction

        ' Select Case compares in order, so if two channels share a function name, the first
        ' matching button is checked. If CameraName matches none of them, no camera button is
        ' checked.
        Select Case CameraCue.CameraName
            Case rbcamera1.Text
                rbcamera1.Checked = True
            Case rbcamera2.Text
                rbcamera2.Checked = True
            Case rbcamera3.Text
                rbcamera3.Checked = True
            Case rbcamera4.Text
                rbcamera4.Checked = True
        End Select

        gbdisplay.Enabled = True
        tbxpos.Text = CameraCue.Layout.Point.X.ToString
        tbypos.Text = CameraCue.Layout.Point.Y.ToString
        tbwsize.Text = CameraCue.Layout.Size.Width.ToString
        tbhsize.Text = CameraCue.Layout.Size.Height.ToString
        tbdrift.Text = CameraCue.Layout.Drift.ToString
        gbzorder.Enabled = True
        tbzorder.Text = CameraCue.Layout.ZOrder.ToString

    End Sub
    ''' <summary>
    ''' The chord and note boxes are filled only when the cue is a Show cue, so a None cue opens
    ''' with the boxes unchanged.
    ''' </summary>
    Private Sub InitChord()
        rbshow.Enabled = True
        rbnone.Enabled = True
        Select Case ChordCue.Action
            Case clsDeviceCue.eCueAction.None
                rbnone.Checked = True
            Case clsDeviceCue.eCueAction.Show
                rbshow.Checked = True
        End Select

        gbchord.Enabled = True
        If ChordCue.Action = clsDeviceCue.eCueAction.Show Then
            tbChord.Text = ChordCue.Chord
            tbnote.Text = ChordCue.Notes
        End If

    End Sub
    ''' <summary>
    ''' The label displays ConfigFile, and btnheliosconfig becomes usable only for Helios cues.
    ''' </summary>
    Private Sub InitHelios()
        rbshow.Enabled = True
        rbstop.Enabled = True
        Select Case HeliosCue.Action
            Case clsDeviceCue.eCueAction.Show
                rbshow.Checked = True
            Case clsDeviceCue.eCueAction.Stop
                rbstop.Checked = True
            Case clsDeviceCue.eCueAction.None
                rbnone.Checked = True
        End Select

        With gbfile
            .Enabled = True
            .Text = "Helios file"
        End With
        lbfile.Text = HeliosCue.ConfigFile
        btnheliosconfig.Enabled = True

    End Sub
    ''' <summary>
    ''' Fills the same layout text boxes as the camera, still and WMP editors, so the Save methods
    ''' for these types parse the same controls.
    ''' </summary>
    Private Sub InitSlide()
        rbplay.Enabled = True
        rbLoop.Enabled = True
        rbstop.Enabled = True
        rbnone.Enabled = True
        Select Case SlideCue.Action
            Case clsDeviceCue.eCueAction.Play
                rbplay.Checked = True
            Case clsDeviceCue.eCueAction.Loop
                rbLoop.Checked = True
            Case clsDeviceCue.eCueAction.Stop
                rbstop.Checked = True
            Case clsDeviceCue.eCueAction.None
                rbnone.Checked = True
        End Select

        With gbfile
            .Enabled = True
            .Text = "SlideShow file"
        End With

        lbfile.Text = SlideCue.File

        gbdisplay.Enabled = True
        tbxpos.Text = SlideCue.Layout.Point.X.ToString
        tbypos.Text = SlideCue.Layout.Point.Y.ToString
        tbwsize.Text = SlideCue.Layout.Size.Width.ToString
        tbhsize.Text = SlideCue.Layout.Size.Height.ToString
        tbdrift.Text = SlideCue.Layout.Drift.ToString
        gbzorder.Enabled = True
        tbzorder.Text = SlideCue.Layout.ZOrder.ToString


    End Sub
    ''' <summary>
    ''' Checks only the Show or Hide button. For any other Action, no button is checked.
    ''' </summary>
    Private Sub InitStill()
        rbshow.Enabled = True
        rbhide.Enabled = True
        Select Case StillCue.Action
            Case clsDeviceCue.eCueAction.Hide
                rbhide.Checked = True
            Case clsDeviceCue.eCueAction.Show
                rbshow.Checked = True
        End Select

        With gbfile
            .Enabled = True
            .Text = "Still file"
        End With
        lbfile.Text = StillCue.File

        gbdisplay.Enabled = True
        tbxpos.Text = StillCue.Layout.Point.X.ToString
        tbypos.Text = StillCue.Layout.Point.Y.ToString
        tbwsize.Text = StillCue.Layout.Size.Width.ToString
        tbhsize.Text = StillCue.Layout.Size.Height.ToString
        tbdrift.Text = StillCue.Layout.Drift.ToString
        gbzorder.Enabled = True
        tbzorder.Text = StillCue.Layout.ZOrder.ToString

    End Sub
    ''' <summary>
    ''' The group titles are set here from channels 1 to 4. USBGroupBox then sets them again,
    ''' enables only the groups whose channel exists and checks the on or off button from the stored
    ''' switch state.
    ''' </summary>
    Private Sub InitUSB4()
        rbshow.Enabled = True
        Select Case USB4Cue.Action
            Case clsDeviceCue.eCueAction.None
                rbnone.Checked = True
            Case clsDeviceCue.eCueAction.Show
                rbshow.Checked = True
        End Select

        gbusbio.Enabled = True

        gbsw1.Text = Device.Channels.Channel(1).ChannelFunction
        gbsw2.Text = Device.Channels.Channel(2).ChannelFunction
        gbsw3.Text = Device.Channels.Channel(3).ChannelFunction
        gbsw4.Text = Device.Channels.Channel(4).ChannelFunction

        USBGroupBox(gbsw1, 1, USB4Cue.SW1)
        USBGroupBox(gbsw2, 2, USB4Cue.SW2)
        USBGroupBox(gbsw3, 3, USB4Cue.SW3)
        USBGroupBox(gbsw4, 4, USB4Cue.SW4)

    End Sub
    ''' <summary>
    ''' Same pattern as InitUSB4, extended to eight switches and channels 1 to 8.
    ''' </summary>
    Private Sub InitUSB8()
        rbshow.Enabled = True
        Select Case usb8Cue.Action
            Case clsDeviceCue.eCueAction.None
                rbnone.Checked = True
            Case clsDeviceCue.eCueAction.Show
                rbshow.Checked = True
        End Select

        gbusbio.Enabled = True
        gbsw1.Text = Device.Channels.Channel(1).ChannelFunction
        gbsw2.Text = Device.Channels.Channel(2).ChannelFunction
        gbsw3.Text = Device.Channels.Channel(3).ChannelFunction
        gbsw4.Text = Device.Channels.Channel(4).ChannelFunction
        gbsw5.Text = Device.Channels.Channel(5).ChannelFunction
        gbsw6.Text = Device.Channels.Channel(6).ChannelFunction
        gbsw7.Text = Device.Channels.Channel(7).ChannelFunction
        gbsw8.Text = Device.Channels.Channel(8).ChannelFunction

        USBGroupBox(gbsw1, 1, usb8Cue.SW1)
        USBGroupBox(gbsw2, 2, usb8Cue.SW2)
        USBGroupBox(gbsw3, 3, usb8Cue.SW3)
        USBGroupBox(gbsw4, 4, usb8Cue.SW4)
        USBGroupBox(gbsw5, 5, usb8Cue.SW5)
        USBGroupBox(gbsw6, 6, usb8Cue.SW6)
        USBGroupBox(gbsw7, 7, usb8Cue.SW7)
        USBGroupBox(gbsw8, 8, usb8Cue.SW8)

    End Sub
    ''' <summary>
    ''' Unlike InitAudio, this also writes the volume number into lbvolume, which SaveWMP later
    ''' reads back instead of the scroll bar.
    ''' </summary>
    Private Sub InitWMP()
        rbplay.Enabled = True
        rbLoop.Enabled = True
        rbstop.Enabled = True
        Select Case WMPCue.Action
            Case clsDeviceCue.eCueAction.Play
                rbplay.Checked = True
            Case clsDeviceCue.eCueAction.Loop
                rbLoop.Checked = True
            Case clsDeviceCue.eCueAction.Stop
                rbstop.Checked = True
        End Select
        With gbfile
            .Enabled = True
            .Text = "WMP file"
        End With
        lbfile.Text = WMPCue.File

        Panelvolume.Enabled = True
        ' Same inverted mapping as for audio: Value = 100 - Volume, and Volume must stay within
        ' 0..100 or the assignment throws.
        vsvolume.Value = vsvolume.Maximum - vsvolume.LargeChange + 1 - WMPCue.Volume
        lbvolume.Text = WMPCue.Volume.ToString
        gbdisplay.Enabled = True
        tbxpos.Text = WMPCue.Layout.Point.X.ToString
        tbypos.Text = WMPCue.Layout.Point.Y.ToString
        tbwsize.Text = WMPCue.Layout.Size.Width.ToString
        tbhsize.Text = WMPCue.Layout.Size.Height.ToString
        tbdrift.Text = WMPCue.Layout.Drift.ToString
        gbzorder.Enabled = True
        tbzorder.Text = WMPCue.Layout.ZOrder.ToString

    End Sub
    ''' <summary>
    ''' Writes the form state into audioCue and then builds a new clsAudioCue from it. Only the
    ''' fields copied here reach ResultCue.
    ''' </summary>
    Private Sub SaveAudio()
        ' The first checked button wins. If no action button is checked, Action keeps the value it
        ' had before.
        Select Case True
            Case rbplay.Checked
                audioCue.Action = clsDeviceCue.eCueAction.Play
            Case rbLoop.Checked
                audioCue.Action = clsDeviceCue.eCueAction.Loop
            Case rbstop.Checked
                audioCue.Action = clsDeviceCue.eCueAction.Stop
            Case rbnone.Checked
                audioCue.Action = clsDeviceCue.eCueAction.None
        End Select

        ' Stores only the file name, so "music\intro.mp3" becomes "intro.mp3" and the folder part
        ' is dropped.
        audioCue.File = System.IO.Path.GetFileName(lbfile.Text)
        ' Inverts the bar mapping from InitAudio: a thumb at Value 30 gives a Volume of 100 - 30 =
        ' 70.
        audioCue.Volume = vsvolume.Maximum - vsvolume.LargeChange + 1 - vsvolume.Value

        Dim c As New clsAudioCue
        c.DeviceName = audioCue.DeviceName
        c.Slot = audioCue.Slot
        c.Action = audioCue.Action
        c.File = audioCue.File
        c.Volume = audioCue.Volume
        ResultCue = c

    End Sub
    ''' <summary>
    ''' Writes the action, camera and layout fields into CameraCue and builds a new clsCameraCue
    ''' from it. If no camera button is checked, CameraName keeps its earlier value.
    ''' </summary>
    Private Sub SaveCamera()
        Select Case True
            Case rbhide.Checked
                CameraCue.Action = clsDeviceCue.eCueAction.Hide
            Case rbshow.Checked
                CameraCue.Action = clsDeviceCue.eCueAction.Show
            Case rbnone.Checked
                CameraCue.Action = clsDeviceCue.eCueAction.None
            Case rbready.Checked
                CameraCue.Action = clsDeviceCue.eCueAction.Ready
        End Select

        Select Case True
            Case rbcamera1.Checked
                CameraCue.CameraName = rbcamera1.Text
            Case rbcamera2.Checked
                CameraCue.CameraName = rbcamera2.Text
            Case rbcamera3.Checked
                CameraCue.CameraName = rbcamera3.Text
            Case rbcamera4.Checked
                CameraCue.CameraName = rbcamera4.Text
        End Select

        ' Integer.Parse throws on empty or non-numeric text, so every layout box must hold an
        ' integer. Otherwise the method stops before ResultCue is assigned.
        CameraCue.Layout.Point = New Point(Integer.Parse(tbxpos.Text), Integer.Parse(tbypos.Text))
        CameraCue.Layout.Size = New Size(Integer.Parse(tbwsize.Text), Integer.Parse(tbhsize.Text))
        CameraCue.Layout.Drift = Integer.Parse(tbdrift.Text)
        CameraCue.Layout.ZOrder = Integer.Parse(tbzorder.Text)

        Dim c As New clsCameraCue
        c.DeviceName = CameraCue.DeviceName
        c.Slot = CameraCue.Slot
        c.Action = CameraCue.Action
        c.CameraName = CameraCue.CameraName
        c.Layout = CameraCue.Layout
        ResultCue = c

    End Sub
    ''' <summary>
    ''' Choosing None clears Chord and Notes, so a cleared chord cue carries no stale text into
    ''' ResultCue.
    ''' </summary>
    Private Sub SaveChord()
        Select Case True
            Case rbshow.Checked
                ChordCue.Action = clsDeviceCue.eCueAction.Show
                ChordCue.Chord = tbChord.Text
                ChordCue.Notes = tbnote.Text
            Case rbnone.Checked
                ChordCue.Action = clsDeviceCue.eCueAction.None
                ChordCue.Chord = ""
                ChordCue.Notes = ""
        End Select

        Dim c As New clsChordCue()
        c.DeviceName = ChordCue.DeviceName
        c.Slot = ChordCue.Slot
        c.Action = ChordCue.Action
        c.Chord = ChordCue.Chord
        c.Notes = ChordCue.Notes
        ResultCue = c

    End Sub
    ''' <summary>
    ''' ConfigFile is cleared before the branch, so only a Show cue keeps a file name and Stop or
    ''' None cues are saved with an empty ConfigFile.
    ''' </summary>
    Private Sub SaveHelios()
        HeliosCue.ConfigFile = String.Empty
        Select Case True
            Case rbshow.Checked
                HeliosCue.Action = clsDeviceCue.eCueAction.Show
                HeliosCue.ConfigFile = System.IO.Path.GetFileName(lbfile.Text)
            Case rbstop.Checked
                HeliosCue.Action = clsDeviceCue.eCueAction.Stop
            Case rbnone.Checked
                HeliosCue.Action = clsDeviceCue.eCueAction.None
        End Select

        Dim c As New clsHeliosCue
        c.DeviceName = HeliosCue.DeviceName
        c.Slot = HeliosCue.Slot
        c.Action = HeliosCue.Action
        c.ConfigFile = HeliosCue.ConfigFile
        ResultCue = c

    End Sub
    ''' <summary>
    ''' Uses the same steps as SaveStill and SaveWMP: the action first, then the file name without
    ''' its folder, then the four parsed layout values.
    ''' </summary>
    Private Sub SaveSlide()
        Select Case True
            Case rbplay.Checked
                SlideCue.Action = clsDeviceCue.eCueAction.Play
            Case rbLoop.Checked
                SlideCue.Action = clsDeviceCue.eCueAction.Loop
            Case rbstop.Checked
                SlideCue.Action = clsDeviceCue.eCueAction.Stop
            Case rbnone.Checked
                SlideCue.Action = clsDeviceCue.eCueAction.None
        End Select

        SlideCue.File = System.IO.Path.GetFileName(lbfile.Text)
        SlideCue.Layout.Point = New Point(Integer.Parse(tbxpos.Text), Integer.Parse(tbypos.Text))
        SlideCue.Layout.Size = New Size(Integer.Parse(tbwsize.Text), Integer.Parse(tbhsize.Text))
        SlideCue.Layout.Drift = Integer.Parse(tbdrift.Text)
        SlideCue.Layout.ZOrder = Integer.Parse(tbzorder.Text)

        Dim c As New clsSlideCue
        c.DeviceName = SlideCue.DeviceName
        c.Slot = SlideCue.Slot
        c.Action = SlideCue.Action
        c.File = SlideCue.File
        c.Layout = SlideCue.Layout

        ResultCue = c

    End Sub
    ''' <summary>
    ''' If none of the three action buttons is checked, StillCue.Action keeps its previous value.
    ''' </summary>
    Private Sub SaveStill()
        Select Case True
            Case rbshow.Checked
                StillCue.Action = clsDeviceCue.eCueAction.Show
            Case rbhide.Checked
                StillCue.Action = clsDeviceCue.eCueAction.Hide
            Case rbnone.Checked
                StillCue.Action = clsDeviceCue.eCueAction.None
        End Select

        StillCue.File = System.IO.Path.GetFileName(lbfile.Text)
        StillCue.Layout.Point = New Point(Integer.Parse(tbxpos.Text), Integer.Parse(tbypos.Text))
        StillCue.Layout.Size = New Size(Integer.Parse(tbwsize.Text), Integer.Parse(tbhsize.Text))
        StillCue.Layout.Drift = Integer.Parse(tbdrift.Text)
        StillCue.Layout.ZOrder = Integer.Parse(tbzorder.Text)

        Dim c As New clsStillCue
        c.DeviceName = StillCue.DeviceName
        c.Slot = StillCue.Slot
        c.Action = StillCue.Action
        c.File = StillCue.File
        c.Layout = StillCue.Layout
        ResultCue = c

    End Sub
    ''' <summary>
    ''' The switch states are read from rb1on to rb4on whether or not their group box is enabled.
    ''' </summary>
    Private Sub SaveUSB4()
        Select Case True
            Case rbshow.Checked
                USB4Cue.Action = clsDeviceCue.eCueAction.Show
            Case rbnone.Checked
                USB4Cue.Action = clsDeviceCue.eCueAction.None
        End Select

        With USB4Cue
            ' CBool converts "1" to True and "0" to False, so each switch simply takes the checked
            ' state of its on button.
            .SW1 = CBool(If(rb1on.Checked, "1", "0"))
            .SW2 = CBool(If(rb2on.Checked, "1", "0"))
            .SW3 = CBool(If(rb3on.Checked, "1", "0"))
            .SW4 = CBool(If(rb4on.Checked, "1", "0"))
        End With

        Dim c As New clsUSBRelay4Cue
        c.DeviceName = USB4Cue.DeviceName
        c.Slot = USB4Cue.Slot
        c.Action = USB4Cue.Action
        c.SW1 = USB4Cue.SW1
        c.SW2 = USB4Cue.SW2
        c.SW3 = USB4Cue.SW3
        c.SW4 = USB4Cue.SW4

        ResultCue = c

    End Sub
    ''' <summary>
    ''' Same as SaveUSB4, extended to eight switches.
    ''' </summary>
    Private Sub SaveUSB8()
        Select Case True
            Case rbshow.Checked
                usb8Cue.Action = clsDeviceCue.eCueAction.Show
            Case rbnone.Checked
                usb8Cue.Action = clsDeviceCue.eCueAction.None
        End Select
        With usb8Cue
            .SW1 = CBool(If(rb1on.Checked, "1", "0"))
            .SW2 = CBool(If(rb2on.Checked, "1", "0"))
            .SW3 = CBool(If(rb3on.Checked, "1", "0"))
            .SW4 = CBool(If(rb4on.Checked, "1", "0"))
            .SW5 = CBool(If(rb5on.Checked, "1", "0"))
            .SW6 = CBool(If(rb6on.Checked, "1", "0"))
            .SW7 = CBool(If(rb7on.Checked, "1", "0"))
            .SW8 = CBool(If(rb8on.Checked, "1", "0"))
        End With

        Dim c As New clsUSBRelay8Cue()
        c.DeviceName = usb8Cue.DeviceName
        c.Slot = usb8Cue.Slot
        c.Action = usb8Cue.Action
        c.SW1 = usb8Cue.SW1
        c.SW2 = usb8Cue.SW2
        c.SW3 = usb8Cue.SW3
        c.SW4 = usb8Cue.SW4
        c.SW5 = usb8Cue.SW5
        c.SW6 = usb8Cue.SW6
        c.SW7 = usb8Cue.SW7
        c.SW8 = usb8Cue.SW8

        ResultCue = c

    End Sub
    ''' <summary>
    ''' The volume comes from lbvolume's text, so Convert.ToInt32 throws unless the label holds a
    ''' number. The label is set by InitWMP and then kept current by vsvolume_Scroll.
    ''' </summary>
    Private Sub SaveWMP()
        Select Case True
            Case rbplay.Checked
                WMPCue.Action = clsDeviceCue.eCueAction.Play
            Case rbLoop.Checked
                WMPCue.Action = clsDeviceCue.eCueAction.Loop
            Case rbstop.Checked
                WMPCue.Action = clsDeviceCue.eCueAction.Stop
            Case rbnone.Checked
                WMPCue.Action = clsDeviceCue.eCueAction.None
        End Select

        WMPCue.File = System.IO.Path.GetFileName(lbfile.Text)
        WMPCue.Volume = Convert.ToInt32(lbvolume.Text)
        WMPCue.Layout.Point = New Point(Integer.Parse(tbxpos.Text), Integer.Parse(tbypos.Text))
        WMPCue.Layout.Size = New Size(Integer.Parse(tbwsize.Text), Integer.Parse(tbhsize.Text))
        WMPCue.Layout.Drift = Integer.Parse(tbdrift.Text)
        WMPCue.Layout.ZOrder = Integer.Parse(tbzorder.Text)

        Dim c As New clsWMPCue()
        c.DeviceName = WMPCue.DeviceName
        c.Slot = WMPCue.Slot
        c.Action = WMPCue.Action
        c.File = WMPCue.File
        c.Volume = WMPCue.Volume
        c.Layout = WMPCue.Layout
        ResultCue = c

    End Sub
    ''' <summary>
    ''' Finds the on or off button by building its name from the index, such as "rb3on" or "rb3off".
    ''' That button must be a direct child of the given group box, or the lookup returns Nothing and
    ''' setting Checked throws. Groups whose channel is missing are disabled rather than filled.
    ''' </summary>
    Private Sub USBGroupBox(gb As GroupBox, index As Integer, switch As Boolean)
        If Device.Channels.ContainsChannel(index) Then
            With gb
                .Enabled = True
                .Text = Device.Channels.Channel(index).ChannelFunction
                If switch Then
                    DirectCast(.Controls("rb" & index & "on"), RadioButton).Checked = True
                Else
                    DirectCast(.Controls("rb" & index & "off"), RadioButton).Checked = True
                End If
            End With
        Else
            gb.Enabled = False
        End If


    End Sub
    ''' <summary>
    ''' v is the highest value the thumb can reach, and the label shows v minus the current value.
    ''' With v at 100, the thumb at the top shows 100 and at the bottom shows 0.
    ''' </summary>
    Private Sub vsvolume_Scroll(sender As System.Object, e As System.Windows.Forms.ScrollEventArgs) Handles vsvolume.Scroll
        Dim v As Integer = vsvolume.Maximum - vsvolume.LargeChange + 1
        lbvolume.Text = (v - vsvolume.Value).ToString
    End Sub
    Private Sub Buttonhelp_Click_1(sender As System.Object, e As System.EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp("CueEditor", "")
    End Sub
    ''' <summary>
    ''' Replaces the cue with an empty one of the same type whose Action is None. It takes
    ''' DeviceName and Slot from modMain.DeviceCue rather than from the edited cue, then closes the
    ''' dialog with OK.
    ''' </summary>
    Private Sub btnclear_Click_1(sender As System.Object, e As System.EventArgs) Handles btnclear.Click
        Select Case devicetype
            Case clsShowControl.clsDevice.eDeviceType.Audio
                ResultCue = New clsAudioCue With {.Action = clsDeviceCue.eCueAction.None}
            Case clsShowControl.clsDevice.eDeviceType.USB4
                ResultCue = New clsUSBRelay4Cue With {.Action = clsDeviceCue.eCueAction.None}
            Case clsShowControl.clsDevice.eDeviceType.USB8
                ResultCue = New clsUSBRelay8Cue With {.Action = clsDeviceCue.eCueAction.None}
            Case clsShowControl.clsDevice.eDeviceType.Helios
                ResultCue = New clsHeliosCue With {.Action = clsDeviceCue.eCueAction.None}
            Case clsShowControl.clsDevice.eDeviceType.Chord
                ResultCue = New clsChordCue With {.Action = clsDeviceCue.eCueAction.None}
            Case clsShowControl.clsDevice.eDeviceType.Camera
                ResultCue = New clsCameraCue With {.Action = clsDeviceCue.eCueAction.None}
            Case clsShowControl.clsDevice.eDeviceType.Still
                ResultCue = New clsStillCue With {.Action = clsDeviceCue.eCueAction.None}
            Case clsShowControl.clsDevice.eDeviceType.WMP
                ResultCue = New clsWMPCue With {.Action = clsDeviceCue.eCueAction.None}
            Case clsShowControl.clsDevice.eDeviceType.Slide
                ResultCue = New clsSlideCue With {.Action = clsDeviceCue.eCueAction.None}
        End Select
        With ResultCue
            .DeviceName = modMain.DeviceCue.DeviceName
            .Slot = modMain.DeviceCue.Slot
        End With


        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Closes the dialog without touching ResultCue.
    ''' </summary>
    Private Sub btncancel_Click_1(sender As System.Object, e As System.EventArgs) Handles btncancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Calls the Save method for the current type and then closes with OK. A Save method that
    ''' throws while parsing stops before DialogResult is set, so the dialog stays open.
    ''' </summary>
    Private Sub btnsave_Click_1(sender As System.Object, e As System.EventArgs) Handles btnsave.Click
        Select Case devicetype
            Case clsShowControl.clsDevice.eDeviceType.Audio
                SaveAudio()
            Case clsShowControl.clsDevice.eDeviceType.USB4
                SaveUSB4()
            Case clsShowControl.clsDevice.eDeviceType.USB8
                SaveUSB8()
            Case clsShowControl.clsDevice.eDeviceType.Helios
                SaveHelios()
            Case clsShowControl.clsDevice.eDeviceType.Chord
                SaveChord()
            Case clsShowControl.clsDevice.eDeviceType.Camera
                SaveCamera()
            Case clsShowControl.clsDevice.eDeviceType.Still
                SaveStill()
            Case clsShowControl.clsDevice.eDeviceType.WMP
                SaveWMP()
            Case clsShowControl.clsDevice.eDeviceType.Slide
                SaveSlide()
        End Select
        Me.DialogResult = DialogResult.OK

    End Sub

#End Region

End Class
