' Edits one show cue for one device in a modal dialog, and installs process-wide exception
' handlers that log through a client logger and then end the process. The constructor sorts the
' incoming cue by its runtime type into one typed field and a device-type value. Load then
' disables every option and re-enables only those that type uses, filling them from the cue. Save
' writes the controls back onto the held cue and publishes a fresh copy as ResultCue, Clear
' publishes an empty cue of the same type, and Cancel leaves ResultCue untouched. The logger is
' created on Load and terminated on closing, so the logit helpers do nothing before Load.
Imports System.ComponentModel
Imports System.IO
Imports cyvoVan
Imports lorvitroUC
Imports ixdevio

Public Class frmCue
    Implements ixdevio.IDeviceCueEditor
    'logging.
    Private Sub Global_ThreadException_Handler(sender As Object, e As Threading.ThreadExceptionEventArgs)
        Dim ex = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    ''' <summary>
    ''' ExceptionObject is typed Object because the runtime can throw values that are not
    ''' System.Exception. Such values are replaced by a placeholder so the shared routine always
    ''' receives an Exception.
    ''' </summary>
    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Every unhandled exception ends here. The message and the stack trace go out as two separate
    ''' error entries, and Save_Messages writes them before the exit. When the logger is Nothing,
    ''' nothing is recorded but the process still ends with exit code 1, so any exception reaching
    ''' either global handler is fatal.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        Dim ErrMsg As String = $"Unhandled Exception ({context}): {ex.Message}"
        If logger IsNot Nothing Then
            logger.Logit(ErrMsg, lorvitroMessages.lorvitroMessage.eSeverity.msError)
            logger.Logit($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessages.lorvitroMessage.eSeverity.msError)
            ' For throwing exceptions, you might want to use Save_Messages() to ensure logs are dumped to the file
            logger.Save_Messages()
        End If
        'Throwing an exception or exiting the application can be done here based on severity or application state.
        Environment.Exit(1) ' Close the application
    End Sub

    ''' <summary>
    ''' Created in logger_init and left in place after logger_Term. Every logit overload checks it
    ''' for Nothing first, so calls made before Load are dropped silently.
    ''' </summary>
    Public WithEvents logger As ixdevio.lorvitroClient_Log

    ''' <summary>
    ''' Called from Form_Load. The two global handlers are hooked before the logger exists, so an
    ''' exception in that gap still reaches Process_Global_Exception, which then skips logging but
    ''' still exits.
    ''' </summary>
    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As ixdevio.lorvitroComm.eDiagMode = ixdevio.lorvitroComm.eDiagMode.dmTrace, Optional realtimelogging As Boolean = False)
        ' Application.ThreadException receives only UI-thread exceptions; the AppDomain event
        ' covers the rest, including background threads.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New ixdevio.lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub

    ''' <summary>
    ''' Called from Form_Closing. The info message is logged before Term so it is still recorded,
    ''' and the handlers are removed so that later exceptions no longer end the process through this
    ''' form. Any exception from Term is swallowed, letting the close finish.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        RemoveHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        Try
            If logger IsNot Nothing Then Call logger.Term()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The three overloads forward to the logger and differ only in what is passed: a prepared
    ''' message, plain text with a severity, or a whole message stack.
    ''' </summary>
    Public Overloads Sub logit(message As ixdevio.lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, responsereq)
    End Sub

    Public Overloads Sub logit(message As String, Optional severity As ixdevio.lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, severity, responsereq)
    End Sub

    ''' <summary>
    ''' A Nothing stack is dropped, as is any call while the logger is Nothing.
    ''' </summary>
    Public Overloads Sub logit(stack As lorvitroMessages, Optional severity As ixdevio.lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If stack IsNot Nothing Then
            If logger IsNot Nothing Then logger.Logit(stack, severity)
        End If
    End Sub

    'devices
    Private audioCue As ixdevio.AudioCue
    ''' <summary>
    ''' At most one of these typed cue fields is set by the constructor, the one matching the
    ''' incoming cue's runtime type. The others stay Nothing, so each Init and Save method touches
    ''' only its own field.
    ''' </summary>
    Private CameraCue As ixdevio.CameraCue
    Private ChordCue As ixdevio.ChordCue
    ''' <summary>
    ''' Supplies the channel captions for camera and relay cues, and the fallback device name for
    ''' the Helios preview.
    ''' </summary>
    Private Device As ixdevio.Device
    ''' <summary>
    ''' Set once in the constructor. Every Select in Load, Save, Clear and Select dispatches on it,
    ''' and the camera action handler checks it too.
    ''' </summary>
    Private devicetype As ixdevio.Device.eDeviceType
    Private HeliosCue As ixdevio.HeliosCue
    Private SlideCue As ixdevio.SlideCue
    Private StillCue As ixdevio.StillCue
    Private USB4Cue As ixdevio.USBRelay4Cue
    Private usb8Cue As ixdevio.USBRelay8Cue
    Private WMPCue As ixdevio.WMPCue
    '


    Public Sub New(devicecue As ixdevio.ShowCue, device As ixdevio.Device)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Select Case True
            ' The cases are tested in order and the first TypeOf that holds wins, so a type listed
            ' earlier takes precedence over any later type it also matches. The Save methods write
            ' the controls back onto this same field before building ResultCue.
            Case TypeOf devicecue Is ixdevio.SlideCue
                devicetype = ixdevio.Device.eDeviceType.slide
                SlideCue = devicecue
            Case TypeOf devicecue Is ixdevio.AudioCue
                devicetype = ixdevio.Device.eDeviceType.Audio
                audioCue = devicecue
            Case TypeOf devicecue Is ixdevio.USBRelay4Cue
                devicetype = ixdevio.Device.eDeviceType.USBRelay4
                USB4Cue = devicecue
            Case TypeOf devicecue Is ixdevio.USBRelay8Cue
                devicetype = ixdevio.Device.eDeviceType.USBRelay8
                usb8Cue = devicecue
            Case TypeOf devicecue Is ixdevio.HeliosCue
                devicetype = ixdevio.Device.eDeviceType.Helios
                HeliosCue = devicecue
            Case TypeOf devicecue Is ixdevio.ChordCue
                devicetype = ixdevio.Device.eDeviceType.Chord
                ChordCue = devicecue
            Case TypeOf devicecue Is ixdevio.CameraCue
                devicetype = ixdevio.Device.eDeviceType.Camera
                CameraCue = devicecue
            Case TypeOf devicecue Is ixdevio.StillCue
                devicetype = ixdevio.Device.eDeviceType.still
                StillCue = devicecue
            Case TypeOf devicecue Is ixdevio.WMPCue
                devicetype = ixdevio.Device.eDeviceType.wmp
                WMPCue = devicecue
            Case Else
                ' Any other cue type leaves every typed field Nothing. No Select elsewhere has a
                ' case for unsupported, so Load leaves only the None option enabled.
                devicetype = ixdevio.Device.eDeviceType.unsupported
        End Select
        ' The Init methods for camera and relay cues index this device's channels directly, 1 to 4
        ' or 1 to 8.
        Me.Device = device
    End Sub

    ''' <summary>
    ''' Stays Nothing until Save or Clear assigns it. A caller reads it through IDeviceCueEditor
    ''' after ShowDialog returns OK, as btnheliosconfig does with frmHeliosConfig, so Cancel yields
    ''' whatever it held before.
    ''' </summary>
    Public Property ResultCue As ixdevio.ShowCue Implements ixdevio.IDeviceCueEditor.ResultCue

    Private Sub btncancel_Click_1(sender As Object, e As EventArgs) Handles btncancel.Click
        ' Setting DialogResult on a modal form closes it, which raises FormClosing and terminates
        ' the logger.
        DialogResult = DialogResult.Cancel
        Return
    End Sub

    Private Sub btnclear_Click_1(sender As Object, e As EventArgs) Handles btnclear.Click
        ' Builds a fresh cue of the same type with Action None, so file, volume, layout, chord and
        ' switch values are all dropped. Only the device name and slot are carried over below.
        Select Case devicetype
            Case ixdevio.Device.eDeviceType.Audio
                ResultCue = New ixdevio.AudioCue With {.Action = ixdevio.ShowCue.eCueAction.None}
            Case ixdevio.Device.eDeviceType.USBRelay4
                ResultCue = New ixdevio.USBRelay4Cue With {.Action = ixdevio.ShowCue.eCueAction.None}
            Case ixdevio.Device.eDeviceType.USBRelay8
                ResultCue = New ixdevio.USBRelay8Cue With {.Action = ixdevio.ShowCue.eCueAction.None}
            Case ixdevio.Device.eDeviceType.Helios
                ResultCue = New ixdevio.HeliosCue With {.Action = ixdevio.ShowCue.eCueAction.None}
            Case ixdevio.Device.eDeviceType.Chord
                ResultCue = New ixdevio.ChordCue With {.Action = ixdevio.ShowCue.eCueAction.None}
            Case ixdevio.Device.eDeviceType.Camera
                ResultCue = New ixdevio.CameraCue With {.Action = ixdevio.ShowCue.eCueAction.None}
            Case ixdevio.Device.eDeviceType.still
                ResultCue = New ixdevio.StillCue With {.Action = ixdevio.ShowCue.eCueAction.None}
            Case ixdevio.Device.eDeviceType.wmp
                ResultCue = New ixdevio.WMPCue With {.Action = ixdevio.ShowCue.eCueAction.None}
            Case ixdevio.Device.eDeviceType.slide
                ResultCue = New ixdevio.SlideCue With {.Action = ixdevio.ShowCue.eCueAction.None}
        End Select
        With ResultCue
            .DeviceName = DeviceCue.DeviceName
            .Slot = DeviceCue.Slot
        End With
        DialogResult = DialogResult.OK
        Return
    End Sub

    ''' <summary>
    ''' Opens the Helios configuration dialog seeded with what this form currently shows. The name
    ''' and slot come from the held Helios cue, falling back to the device's entity name and slot 0.
    ''' The action comes from the radio buttons, and only the file-name part of the label is passed,
    ''' so "shows\laser.cfg" is sent as "laser.cfg".
    ''' </summary>
    Private Sub btnheliosconfig_Click(sender As Object, e As EventArgs) Handles btnheliosconfig.Click
        ' First, create a preview HeliosCue populated with the filter/action/etc if needed for init.
        Dim previewResult As New ixdevio.HeliosCue With {
                        .DeviceName = If(HeliosCue IsNot Nothing, HeliosCue.DeviceName, If(Device IsNot Nothing, Device.EntityName, String.Empty)),
                        .Slot = If(HeliosCue IsNot Nothing, HeliosCue.Slot, 0),
                        .Action = GetSelectedHeliosAction(),
                        .ConfigFile = Path.GetFileName(lbfile.Text.Trim())
        }

        ' Use Using for automatic disposal and control the call
        Using frmHeliosConfig As New jalmeLor.frmHeliosConfig(previewResult)
            If frmHeliosConfig.ShowDialog(Me) = DialogResult.OK Then
                ' The edited cue is read through the editor interface. A result that is not a
                ' HeliosCue, or that has no config file, is ignored and nothing here changes.
                Dim edited = TryCast(DirectCast(frmHeliosConfig, IDeviceCueEditor)?.ResultCue, ixdevio.HeliosCue)
                If edited IsNot Nothing AndAlso Not String.IsNullOrEmpty(edited.ConfigFile) Then
                    ' The dialog's file and action are written straight onto the held cue, then
                    ' mirrored into the label and radio buttons so that a later Save reads the
                    ' same values back.
                    HeliosCue.ConfigFile = edited.ConfigFile
                    HeliosCue.Action = edited.Action

                    lbfile.Text = edited.ConfigFile

                    ' Handle HeliosCue.Action properly for radio buttons
                    Select Case HeliosCue.Action
                        ' Show, Stop and None map to their buttons; any other action leaves the
                        ' radio buttons as they were.
                        Case ixdevio.ShowCue.eCueAction.Show
                            rbshow.Checked = True
                        Case ixdevio.ShowCue.eCueAction.Stop
                            rbstop.Checked = True
                        Case ixdevio.ShowCue.eCueAction.None
                            rbnone.Checked = True
                    End Select

                    ' The preview reloads from the repository entry for the new file; Preview
                    ' ignores a Nothing entry.
                    Dim se = ixdevio.ShowRepository.Current.GetHeliosEntry(HeliosCue.ConfigFile)
                    Me.Preview(se)
                End If
            Else
                ' Any result other than OK only logs a warning and keeps the current cue.
                logit("Helios config edit cancelled, no changes made", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Each Save method copies the controls onto the held cue and then sets ResultCue to a new cue
    ''' built from it. The dialog closes with OK even when no case matches.
    ''' </summary>
    Private Sub btnsave_Click_1(sender As Object, e As EventArgs) Handles btnsave.Click
        Select Case devicetype
            Case ixdevio.Device.eDeviceType.Audio
                SaveAudio()
            Case ixdevio.Device.eDeviceType.USBRelay4
                SaveUSB4()
            Case ixdevio.Device.eDeviceType.USBRelay8
                SaveUSB8()
            Case ixdevio.Device.eDeviceType.Helios
                SaveHelios()
            Case ixdevio.Device.eDeviceType.Chord
                SaveChord()
            Case ixdevio.Device.eDeviceType.Camera
                SaveCamera()
            Case ixdevio.Device.eDeviceType.still
                SaveStill()
            Case ixdevio.Device.eDeviceType.wmp
                SaveWMP()
            Case ixdevio.Device.eDeviceType.slide
                SaveSlide()
        End Select
        DialogResult = DialogResult.OK
        Return
    End Sub

    ''' <summary>
    ''' Only slide, audio, still, WMP and Helios cues have a file picker; other types leave entry
    ''' Nothing and nothing changes. A Nothing entry from a prompt also leaves the label and preview
    ''' as they were.
    ''' </summary>
    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Dim entry As ixdevio.ShowRepository.ShowEntry = Nothing
        Select Case devicetype
            Case ixdevio.Device.eDeviceType.slide
                entry = ixdevio.ShowRepository.Current.PromptSlideShowEntry(Nothing)
            Case ixdevio.Device.eDeviceType.Audio
                entry = ixdevio.ShowRepository.Current.PromptAudioEntry(Nothing)
            Case ixdevio.Device.eDeviceType.still
                entry = ixdevio.ShowRepository.Current.PromptStillImageEntry(Nothing)
            Case ixdevio.Device.eDeviceType.wmp
                entry = ixdevio.ShowRepository.Current.PromptWMPVideoEntry(Nothing)
            Case ixdevio.Device.eDeviceType.Helios
                entry = ixdevio.ShowRepository.Current.PromptHeliosEntry(Nothing)
        End Select
        If entry IsNot Nothing Then
            ' The label holds the entry name. The Save methods later keep only its file-name part
            ' via Path.GetFileName.
            lbfile.Text = entry.EntityName
            Preview(entry)
        End If
    End Sub

    Private Sub Buttonhelp_Click_1(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        ixdevio.clsMusicShow.ShowHelp(ixdevio.clsMusicShow.eHelpSection.CueEditor)
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the button losing the check and for the one gaining it, so
    ''' this can run twice per click, and both runs reach the same state. It also fires while
    ''' InitCamera sets the stored action, before the camera buttons are set.
    ''' </summary>
    Private Sub CameraAction_CheckedChanged(sender As Object, e As EventArgs) Handles rbhide.CheckedChanged, rbnone.CheckedChanged, rbready.CheckedChanged, rbshow.CheckedChanged
        If devicetype = ixdevio.Device.eDeviceType.Camera Then
            UpdateCameraAllState()
        End If
    End Sub

    ''' <summary>
    ''' Closing by any route, whether OK, Cancel or the title bar, ends the logger and removes the
    ''' global handlers.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As CancelEventArgs) Handles Me.FormClosing
        logit("Form closing", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        logger_Term()
    End Sub

    ''' <summary>
    ''' Order matters here. The logger comes first so that the Init methods can log, and Init
    ''' disables everything before the type-specific method re-enables its own controls. The theme
    ''' is applied last.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        logger_init("Cue", ixdevio.lorvitroComm.eDiagMode.dmTrace)
        Init()
        Select Case devicetype
            Case ixdevio.Device.eDeviceType.Audio
                InitAudio()
            Case ixdevio.Device.eDeviceType.USBRelay4
                InitUSB4()
            Case ixdevio.Device.eDeviceType.USBRelay8
                InitUSB8()
            Case ixdevio.Device.eDeviceType.Helios
                InitHelios()
            Case ixdevio.Device.eDeviceType.Chord
                InitChord()
            Case ixdevio.Device.eDeviceType.Camera
                InitCamera()
            Case ixdevio.Device.eDeviceType.still
                InitStill()
            Case ixdevio.Device.eDeviceType.wmp
                InitWMP()
            Case ixdevio.Device.eDeviceType.slide
                InitSlide()
        End Select
        ixdevio.modHelpers.ApplyTheme(Me)
    End Sub

    ''' <summary>
    ''' Show is tested before Stop. Any other state, including rbnone or no button checked, maps to
    ''' None.
    ''' </summary>
    Private Function GetSelectedHeliosAction() As ixdevio.ShowCue.eCueAction
        Dim action As ixdevio.ShowCue.eCueAction = ixdevio.ShowCue.eCueAction.None
        Select Case True
            Case rbshow.Checked : action = ixdevio.ShowCue.eCueAction.Show
            Case rbstop.Checked : action = ixdevio.ShowCue.eCueAction.Stop
        End Select
        Return action
    End Function

    ''' <summary>
    ''' Resets the form to a baseline with every action and group disabled except None, which stays
    ''' available for every device type. Each Init method then enables only what its cue uses.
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
    ''' Audio offers play, loop, stop and none. An action outside those four leaves the radio
    ''' buttons as Init left them.
    ''' </summary>
    Private Sub InitAudio()
        rbplay.Enabled = True
        rbLoop.Enabled = True
        rbstop.Enabled = True
        rbnone.Enabled = True
        Select Case audioCue.Action
            Case ixdevio.ShowCue.eCueAction.Play
                rbplay.Checked = True
            Case ixdevio.ShowCue.eCueAction.Loop
                rbLoop.Checked = True
            Case ixdevio.ShowCue.eCueAction.Stop
                rbstop.Checked = True
            Case ixdevio.ShowCue.eCueAction.None
                rbnone.Checked = True
        End Select
        Panelvolume.Enabled = True
        ' The bar is inverted so a louder cue puts the thumb higher. Its top is the reachable
        ' Maximum - LargeChange + 1 (100), as in vsvolume_Scroll, so the thumb sits where a
        ' scroll to that volume puts it.
        vsvolume.Value = vsvolume.Maximum - vsvolume.LargeChange + 1 - audioCue.Volume
        ' The label, not the bar, is what SaveAudio reads back, so both must be set together.
        lbvolume.Text = audioCue.Volume.ToString
        With gbfile
            .Enabled = True
            .Text = "Audio file"
        End With
        lbfile.Text = audioCue.File
    End Sub

    ''' <summary>
    ''' Camera cues pick a camera and a layout. The camera captions are the device's channel
    ''' functions for channels 1 to 4.
    ''' </summary>
    Private Sub InitCamera()
        rbshow.Enabled = True
        rbhide.Enabled = True
        rbready.Enabled = True
        Select Case CameraCue.Action
            Case ixdevio.ShowCue.eCueAction.Show
                rbshow.Checked = True
            Case ixdevio.ShowCue.eCueAction.Hide
                rbhide.Checked = True
            Case ixdevio.ShowCue.eCueAction.Ready
                rbready.Checked = True
            Case ixdevio.ShowCue.eCueAction.None
                rbnone.Checked = True
        End Select
        gbcamera.Enabled = True
        modHelpers.ConfigureClickToEdit(gbdisplay, True, Nothing, "Click to edit")
        rbcamera0.Text = "all cameras"
        rbcamera1.Text = Device.Channels.Channel(1).ChannelFunction
        rbcamera2.Text = Device.Channels.Channel(2).ChannelFunction
        rbcamera3.Text = Device.Channels.Channel(3).ChannelFunction
        rbcamera4.Text = Device.Channels.Channel(4).ChannelFunction
        ' All cameras is stored as Camera0, the name the player acts on. A stored name that matches
        ' none of the other four captions selects camera1. The captions come from the device's
        ' channel functions, so renaming a channel makes older cues fall back to camera1.
        Select Case CameraCue.CameraName
            Case "Camera0"
                rbcamera0.Checked = True
            ' Select Case compares the stored name against each caption in turn, so if two
            ' channels share the same function text, the lower-numbered button is picked.
            Case rbcamera1.Text
                rbcamera1.Checked = True
            Case rbcamera2.Text
                rbcamera2.Checked = True
            Case rbcamera3.Text
                rbcamera3.Checked = True
            Case rbcamera4.Text
                rbcamera4.Checked = True
            Case Else
                rbcamera1.Checked = True
        End Select
        ' Runs after the stored camera is selected so the rule applies to the final choice. For
        ' example, a stored Camera0 with action Show checks rbcamera0, and this call then disables
        ' it and moves the check to rbcamera1.
        UpdateCameraAllState()
        gbdisplay.Enabled = True
        ' Layout numbers are shown as text; the Save methods parse them back with Integer.Parse.
        tbxpos.Text = CameraCue.Layout.Point.X.ToString
        tbypos.Text = CameraCue.Layout.Point.Y.ToString
        tbwsize.Text = CameraCue.Layout.Size.Width.ToString
        tbhsize.Text = CameraCue.Layout.Size.Height.ToString
        tbdrift.Text = CameraCue.Layout.Drift.ToString
        gbzorder.Enabled = True
        tbzorder.Text = CameraCue.Layout.ZOrder.ToString
    End Sub

    ''' <summary>
    ''' Chord cues offer only show or none. The chord and note boxes are filled only for a Show cue;
    ''' otherwise they are not touched here.
    ''' </summary>
    Private Sub InitChord()
        rbshow.Enabled = True
        rbnone.Enabled = True
        Select Case ChordCue.Action
            Case ixdevio.ShowCue.eCueAction.None
                rbnone.Checked = True
            Case ixdevio.ShowCue.eCueAction.Show
                rbshow.Checked = True
        End Select
        gbchord.Enabled = True
        modHelpers.ConfigureClickToEdit(gbchord, True, Nothing, "Click to edit")
        If ChordCue.Action = ixdevio.ShowCue.eCueAction.Show Then
            tbChord.Text = ChordCue.Chord
            tbnote.Text = ChordCue.Notes
        End If
    End Sub

    ''' <summary>
    ''' The config button is enabled only for Helios cues, and a preview is loaded only when the cue
    ''' already names a config file.
    ''' </summary>
    Private Sub InitHelios()
        rbshow.Enabled = True
        rbstop.Enabled = True
        Select Case HeliosCue.Action
            Case ixdevio.ShowCue.eCueAction.Show
                rbshow.Checked = True
            Case ixdevio.ShowCue.eCueAction.Stop
                rbstop.Checked = True
            Case ixdevio.ShowCue.eCueAction.None
                rbnone.Checked = True
        End Select
        With gbfile
            .Enabled = True
            .Text = "Helios file"
        End With
        lbfile.Text = HeliosCue.ConfigFile
        btnheliosconfig.Enabled = True
        If Not String.IsNullOrEmpty(HeliosCue.ConfigFile) Then
            Dim se = ixdevio.ShowRepository.Current.GetHeliosEntry(HeliosCue.ConfigFile)
            Me.Preview(se)
        End If
    End Sub

    ''' <summary>
    ''' Slide cues combine a file with a layout. The preview loads from the repository entry for the
    ''' stored file name when there is one.
    ''' </summary>
    Private Sub InitSlide()
        rbplay.Enabled = True
        rbLoop.Enabled = True
        rbstop.Enabled = True
        rbnone.Enabled = True

        Select Case SlideCue.Action
            Case ixdevio.ShowCue.eCueAction.Play
                rbplay.Checked = True
            Case ixdevio.ShowCue.eCueAction.Loop
                rbLoop.Checked = True
            Case ixdevio.ShowCue.eCueAction.Stop
                rbstop.Checked = True
            Case ixdevio.ShowCue.eCueAction.None
                rbnone.Checked = True
        End Select

        With gbfile
            .Enabled = True
            .Text = "SlideShow file"
        End With

        lbfile.Text = SlideCue.File
        If Not String.IsNullOrEmpty(SlideCue.File) Then
            Dim se = ixdevio.ShowRepository.Current.GetSlideShowEntry(SlideCue.File)
            Me.Preview(se)
        End If

        gbdisplay.Enabled = True
        modHelpers.ConfigureClickToEdit(gbdisplay, True, Nothing, "Click to edit")

        tbxpos.Text = SlideCue.Layout.Point.X.ToString
        tbypos.Text = SlideCue.Layout.Point.Y.ToString
        tbwsize.Text = SlideCue.Layout.Size.Width.ToString
        tbhsize.Text = SlideCue.Layout.Size.Height.ToString
        tbdrift.Text = SlideCue.Layout.Drift.ToString
        gbzorder.Enabled = True
        tbzorder.Text = SlideCue.Layout.ZOrder.ToString
    End Sub

    ''' <summary>
    ''' Still cues offer show and hide. The still-image entry looked up here is passed to Preview,
    ''' which loads only audio, slideshow and Helios entries, so nothing is previewed for a still
    ''' file.
    ''' </summary>
    Private Sub InitStill()
        rbshow.Enabled = True
        rbhide.Enabled = True
        Select Case StillCue.Action
            Case ixdevio.ShowCue.eCueAction.Hide
                rbhide.Checked = True
            Case ixdevio.ShowCue.eCueAction.Show
                rbshow.Checked = True
        End Select
        With gbfile
            .Enabled = True
            .Text = "Still file"
        End With
        lbfile.Text = StillCue.File
        If Not String.IsNullOrEmpty(StillCue.File) Then
            Dim se = ixdevio.ShowRepository.Current.GetStillImageEntry(StillCue.File)
            Me.Preview(se)
        End If
        gbdisplay.Enabled = True
        modHelpers.ConfigureClickToEdit(gbdisplay, True, Nothing, "Click to edit")
        tbxpos.Text = StillCue.Layout.Point.X.ToString
        tbypos.Text = StillCue.Layout.Point.Y.ToString
        tbwsize.Text = StillCue.Layout.Size.Width.ToString
        tbhsize.Text = StillCue.Layout.Size.Height.ToString
        tbdrift.Text = StillCue.Layout.Drift.ToString
        gbzorder.Enabled = True
        tbzorder.Text = StillCue.Layout.ZOrder.ToString
    End Sub

    ''' <summary>
    ''' Relay cues set each switch on or off. USBGroupBox enables a switch box only when the device
    ''' has that channel, and sets its caption again when it does.
    ''' </summary>
    Private Sub InitUSB4()
        rbshow.Enabled = True
        Select Case USB4Cue.Action
            Case ixdevio.ShowCue.eCueAction.Show
                rbshow.Checked = True
            Case ixdevio.ShowCue.eCueAction.None
                rbnone.Checked = True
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
    ''' Works like InitUSB4 but with eight switches. On a device with fewer channels, the extra
    ''' boxes are disabled by USBGroupBox.
    ''' </summary>
    Private Sub InitUSB8()
        rbshow.Enabled = True

        Select Case usb8Cue.Action
            Case ixdevio.ShowCue.eCueAction.Show
                rbshow.Checked = True
            Case ixdevio.ShowCue.eCueAction.None
                rbnone.Checked = True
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
    ''' WMP cues combine play, loop and stop with a file, a volume and a layout. The bar uses the
    ''' same inverted mapping as audio.
    ''' </summary>
    Private Sub InitWMP()
        rbplay.Enabled = True
        rbLoop.Enabled = True
        rbstop.Enabled = True
        Select Case WMPCue.Action
            Case ixdevio.ShowCue.eCueAction.Play
                rbplay.Checked = True
            Case ixdevio.ShowCue.eCueAction.Loop
                rbLoop.Checked = True
            Case ixdevio.ShowCue.eCueAction.Stop
                rbstop.Checked = True
        End Select
        With gbfile
            .Enabled = True
            .Text = "WMP file"
        End With
        lbfile.Text = WMPCue.File
        Panelvolume.Enabled = True
        vsvolume.Value = vsvolume.Maximum - vsvolume.LargeChange + 1 - WMPCue.Volume
        lbvolume.Text = WMPCue.Volume.ToString
        gbdisplay.Enabled = True
        modHelpers.ConfigureClickToEdit(gbdisplay, True, Nothing, "Click to edit")
        tbxpos.Text = WMPCue.Layout.Point.X.ToString
        tbypos.Text = WMPCue.Layout.Point.Y.ToString
        tbwsize.Text = WMPCue.Layout.Size.Width.ToString
        tbhsize.Text = WMPCue.Layout.Size.Height.ToString
        tbdrift.Text = WMPCue.Layout.Drift.ToString
        gbzorder.Enabled = True
        tbzorder.Text = WMPCue.Layout.ZOrder.ToString
    End Sub

    ''' <summary>
    ''' Only audio, slideshow and Helios config entries are loaded into the preview control.
    ''' Nothing, and any other entry type such as still or WMP, is ignored.
    ''' </summary>
    Private Sub Preview(showentry As ixdevio.ShowRepository.ShowEntry)
        If showentry IsNot Nothing Then
            If showentry.EntryType = ixdevio.ShowRepository.eEntryType.Audio OrElse
               showentry.EntryType = ixdevio.ShowRepository.eEntryType.SlideShow OrElse
               showentry.EntryType = ixdevio.ShowRepository.eEntryType.HeliosConfig Then
                UcPreview1.Load(showentry)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the form back onto the held audio cue, then publishes a new AudioCue copied from it.
    ''' The volume comes from the label, which vsvolume_Scroll keeps current.
    ''' </summary>
    Private Sub SaveAudio()
        Select Case True
            Case rbplay.Checked : audioCue.Action = ixdevio.ShowCue.eCueAction.Play
            Case rbLoop.Checked : audioCue.Action = ixdevio.ShowCue.eCueAction.Loop
            Case rbstop.Checked : audioCue.Action = ixdevio.ShowCue.eCueAction.Stop
            Case rbnone.Checked : audioCue.Action = ixdevio.ShowCue.eCueAction.None
        End Select
        ' Only the file name is kept, so "music\intro.wav" is stored as "intro.wav".
        audioCue.File = Path.GetFileName(lbfile.Text)
        audioCue.Volume = Convert.ToInt32(lbvolume.Text)
        ResultCue = New ixdevio.AudioCue With {
            .DeviceName = audioCue.DeviceName,
            .Slot = audioCue.Slot,
            .Action = audioCue.Action,
            .File = audioCue.File,
            .Volume = audioCue.Volume
        }
    End Sub

    ''' <summary>
    ''' All cameras is saved as Camera0 and the other choices as their captions, matching the lookup
    ''' in InitCamera.
    ''' </summary>
    Private Sub SaveCamera()
        Select Case True
            Case rbhide.Checked : CameraCue.Action = ixdevio.ShowCue.eCueAction.Hide
            Case rbshow.Checked : CameraCue.Action = ixdevio.ShowCue.eCueAction.Show
            Case rbnone.Checked : CameraCue.Action = ixdevio.ShowCue.eCueAction.None
            Case rbready.Checked : CameraCue.Action = ixdevio.ShowCue.eCueAction.Ready
        End Select
        Select Case True
            Case rbcamera0.Checked : CameraCue.CameraName = "Camera0"
            Case rbcamera1.Checked : CameraCue.CameraName = rbcamera1.Text
            Case rbcamera2.Checked : CameraCue.CameraName = rbcamera2.Text
            Case rbcamera3.Checked : CameraCue.CameraName = rbcamera3.Text
            Case rbcamera4.Checked : CameraCue.CameraName = rbcamera4.Text
        End Select
        ' Integer.Parse throws on empty or non-numeric text. That exception escapes the click
        ' handler and reaches the UI-thread handler, which logs it and ends the process.
        CameraCue.Layout.Point = New Point(Integer.Parse(tbxpos.Text), Integer.Parse(tbypos.Text))
        CameraCue.Layout.Size = New Size(Integer.Parse(tbwsize.Text), Integer.Parse(tbhsize.Text))
        CameraCue.Layout.Drift = Integer.Parse(tbdrift.Text)
        CameraCue.Layout.ZOrder = Integer.Parse(tbzorder.Text)
        ResultCue = New ixdevio.CameraCue With {
            .DeviceName = CameraCue.DeviceName,
            .Slot = CameraCue.Slot,
            .Action = CameraCue.Action,
            .CameraName = CameraCue.CameraName,
            .Layout = CameraCue.Layout
        }
    End Sub

    ''' <summary>
    ''' A None chord cue is stored with empty chord and notes, so clearing the action also clears
    ''' the text.
    ''' </summary>
    Private Sub SaveChord()
        Select Case True
            Case rbshow.Checked
                ChordCue.Action = ixdevio.ShowCue.eCueAction.Show
                ChordCue.Chord = tbChord.Text
                ChordCue.Notes = tbnote.Text
            Case rbnone.Checked
                ChordCue.Action = ixdevio.ShowCue.eCueAction.None
                ChordCue.Chord = ""
                ChordCue.Notes = ""
        End Select
        ResultCue = New ixdevio.ChordCue With {
            .DeviceName = ChordCue.DeviceName,
            .Slot = ChordCue.Slot,
            .Action = ChordCue.Action,
            .Chord = ChordCue.Chord,
            .Notes = ChordCue.Notes
        }
    End Sub

    ''' <summary>
    ''' ConfigFile is emptied first so that only a Show cue keeps a file. Stop and None are stored
    ''' with an empty config file even when the label names one.
    ''' </summary>
    Private Sub SaveHelios()
        HeliosCue.ConfigFile = String.Empty
        Select Case True
            Case rbshow.Checked
                HeliosCue.Action = ixdevio.ShowCue.eCueAction.Show
                HeliosCue.ConfigFile = Path.GetFileName(lbfile.Text)
            Case rbstop.Checked : HeliosCue.Action = ixdevio.ShowCue.eCueAction.Stop
            Case rbnone.Checked : HeliosCue.Action = ixdevio.ShowCue.eCueAction.None
        End Select
        ResultCue = New ixdevio.HeliosCue With {
            .DeviceName = HeliosCue.DeviceName,
            .Slot = HeliosCue.Slot,
            .Action = HeliosCue.Action,
            .ConfigFile = HeliosCue.ConfigFile
        }
    End Sub

    ''' <summary>
    ''' Action, file name and the four layout numbers are written to the held slide cue before the
    ''' copy is made.
    ''' </summary>
    Private Sub SaveSlide()
        Select Case True
            Case rbplay.Checked : SlideCue.Action = ixdevio.ShowCue.eCueAction.Play
            Case rbLoop.Checked : SlideCue.Action = ixdevio.ShowCue.eCueAction.Loop
            Case rbstop.Checked : SlideCue.Action = ixdevio.ShowCue.eCueAction.Stop
            Case rbnone.Checked : SlideCue.Action = ixdevio.ShowCue.eCueAction.None
        End Select
        SlideCue.File = Path.GetFileName(lbfile.Text)
        SlideCue.Layout.Point = New Point(Integer.Parse(tbxpos.Text), Integer.Parse(tbypos.Text))
        SlideCue.Layout.Size = New Size(Integer.Parse(tbwsize.Text), Integer.Parse(tbhsize.Text))
        SlideCue.Layout.Drift = Integer.Parse(tbdrift.Text)
        SlideCue.Layout.ZOrder = Integer.Parse(tbzorder.Text)

        ResultCue = New ixdevio.SlideCue With {
        .DeviceName = SlideCue.DeviceName,
        .Slot = SlideCue.Slot,
        .Action = SlideCue.Action,
        .File = SlideCue.File,
        .Layout = SlideCue.Layout
    }
    End Sub

    ''' <summary>
    ''' Follows the same pattern as SaveSlide with show, hide and none actions: the held still cue
    ''' is updated first, then copied into ResultCue.
    ''' </summary>
    Private Sub SaveStill()
        Select Case True
            Case rbshow.Checked : StillCue.Action = ixdevio.ShowCue.eCueAction.Show
            Case rbhide.Checked : StillCue.Action = ixdevio.ShowCue.eCueAction.Hide
            Case rbnone.Checked : StillCue.Action = ixdevio.ShowCue.eCueAction.None
        End Select
        StillCue.File = Path.GetFileName(lbfile.Text)
        StillCue.Layout.Point = New Point(Integer.Parse(tbxpos.Text), Integer.Parse(tbypos.Text))
        StillCue.Layout.Size = New Size(Integer.Parse(tbwsize.Text), Integer.Parse(tbhsize.Text))
        StillCue.Layout.Drift = Integer.Parse(tbdrift.Text)
        StillCue.Layout.ZOrder = Integer.Parse(tbzorder.Text)
        ResultCue = New ixdevio.StillCue With {
            .DeviceName = StillCue.DeviceName,
            .Slot = StillCue.Slot,
            .Action = StillCue.Action,
            .File = StillCue.File,
            .Layout = StillCue.Layout
        }
    End Sub

    ''' <summary>
    ''' Each switch is stored as the text "1" when its on button is checked and "0" otherwise.
    ''' </summary>
    Private Sub SaveUSB4()
        Select Case True
            Case rbshow.Checked : USB4Cue.Action = ixdevio.ShowCue.eCueAction.Show
            Case rbnone.Checked : USB4Cue.Action = ixdevio.ShowCue.eCueAction.None
        End Select
        With USB4Cue
            .SW1 = If(rb1on.Checked, "1", "0")
            .SW2 = If(rb2on.Checked, "1", "0")
            .SW3 = If(rb3on.Checked, "1", "0")
            .SW4 = If(rb4on.Checked, "1", "0")
        End With
        ResultCue = New ixdevio.USBRelay4Cue With {
                    .DeviceName = USB4Cue.DeviceName,
                    .Slot = USB4Cue.Slot,
                    .Action = USB4Cue.Action,
                    .SW1 = USB4Cue.SW1,
                    .SW2 = USB4Cue.SW2,
                    .SW3 = USB4Cue.SW3,
                    .SW4 = USB4Cue.SW4
                }
    End Sub

    ''' <summary>
    ''' Eight-switch version of SaveUSB4. A switch whose box USBGroupBox disabled is still saved
    ''' from its on button's current state.
    ''' </summary>
    Private Sub SaveUSB8()
        Select Case True
            Case rbshow.Checked : usb8Cue.Action = ixdevio.ShowCue.eCueAction.Show
            Case rbnone.Checked : usb8Cue.Action = ixdevio.ShowCue.eCueAction.None
        End Select
        With usb8Cue
            .SW1 = If(rb1on.Checked, "1", "0")
            .SW2 = If(rb2on.Checked, "1", "0")
            .SW3 = If(rb3on.Checked, "1", "0")
            .SW4 = If(rb4on.Checked, "1", "0")
            .SW5 = If(rb5on.Checked, "1", "0")
            .SW6 = If(rb6on.Checked, "1", "0")
            .SW7 = If(rb7on.Checked, "1", "0")
            .SW8 = If(rb8on.Checked, "1", "0")
        End With
        ResultCue = New ixdevio.USBRelay8Cue With {
            .DeviceName = usb8Cue.DeviceName,
            .Slot = usb8Cue.Slot,
            .Action = usb8Cue.Action,
            .SW1 = usb8Cue.SW1,
            .SW2 = usb8Cue.SW2,
            .SW3 = usb8Cue.SW3,
            .SW4 = usb8Cue.SW4,
            .SW5 = usb8Cue.SW5,
            .SW6 = usb8Cue.SW6,
            .SW7 = usb8Cue.SW7,
            .SW8 = usb8Cue.SW8
        }
    End Sub

    ''' <summary>
    ''' Combines SaveAudio's volume handling with the layout parsing used by SaveSlide.
    ''' </summary>
    Private Sub SaveWMP()
        Select Case True
            Case rbplay.Checked : WMPCue.Action = ixdevio.ShowCue.eCueAction.Play
            Case rbLoop.Checked : WMPCue.Action = ixdevio.ShowCue.eCueAction.Loop
            Case rbstop.Checked : WMPCue.Action = ixdevio.ShowCue.eCueAction.Stop
            Case rbnone.Checked : WMPCue.Action = ixdevio.ShowCue.eCueAction.None
        End Select
        WMPCue.File = Path.GetFileName(lbfile.Text)
        WMPCue.Volume = Convert.ToInt32(lbvolume.Text)
        WMPCue.Layout.Point = New Point(Integer.Parse(tbxpos.Text), Integer.Parse(tbypos.Text))
        WMPCue.Layout.Size = New Size(Integer.Parse(tbwsize.Text), Integer.Parse(tbhsize.Text))
        WMPCue.Layout.Drift = Integer.Parse(tbdrift.Text)
        WMPCue.Layout.ZOrder = Integer.Parse(tbzorder.Text)

        ResultCue = New ixdevio.WMPCue With {
            .DeviceName = WMPCue.DeviceName,
            .Slot = WMPCue.Slot,
            .Action = WMPCue.Action,
            .File = WMPCue.File,
            .Volume = WMPCue.Volume,
            .Layout = WMPCue.Layout
        }
    End Sub

    ''' <summary>
    ''' The layout boxes are edited through a helper on click, and whatever value the helper leaves
    ''' in each box is what the Save methods parse.
    ''' </summary>
    Private Sub tbxpos_Click(sender As Object, e As EventArgs) Handles tbxpos.Click
        modHelpers.EditNumberTextBox(tbxpos, "Layout X Position (%)", , 1, 1, 100, "", Nothing)
    End Sub

    Private Sub tbypos_Click(sender As Object, e As EventArgs) Handles tbypos.Click
        modHelpers.EditNumberTextBox(tbypos, "Layout Y Position (%)", , 1, 1, 100, "", Nothing)
    End Sub

    Private Sub tbwsize_Click(sender As Object, e As EventArgs) Handles tbwsize.Click
        modHelpers.EditNumberTextBox(tbwsize, "Layout Width (%)", , 100, 1, 100, "", Nothing)
    End Sub

    Private Sub tbhsize_Click(sender As Object, e As EventArgs) Handles tbhsize.Click
        modHelpers.EditNumberTextBox(tbhsize, "Layout Height (%)", , 100, 1, 100, "", Nothing)
    End Sub

    Private Sub tbdrift_Click(sender As Object, e As EventArgs) Handles tbdrift.Click
        modHelpers.EditNumberTextBox(tbdrift, "Layout Drift", , 0, 0, 100, "", Nothing)
    End Sub

    Private Sub tbzorder_Click(sender As Object, e As EventArgs) Handles tbzorder.Click
        modHelpers.EditNumberTextBox(tbzorder, "Layout Z-Order", , 1, 1, 10, "", Nothing)
    End Sub

    ''' <summary>
    ''' The chord text and notes are edited through the string helper on click. SaveChord keeps them
    ''' only when Show is checked.
    ''' </summary>
    Private Sub tbChord_Click(sender As Object, e As EventArgs) Handles tbChord.Click
        modHelpers.EditStringTextBox(tbChord, "Enter Chord:", "", False, Nothing)
    End Sub

    Private Sub tbnote_Click(sender As Object, e As EventArgs) Handles tbnote.Click
        modHelpers.EditStringTextBox(tbnote, "Enter Chord Notes:", "", True, Nothing)
    End Sub

    ''' <summary>
    ''' All cameras can be chosen only for a Hide action. When another action is checked while it is
    ''' selected, the selection moves to camera1, so a non-Hide camera cue is saved with a single
    ''' camera.
    ''' </summary>
    Private Sub UpdateCameraAllState()
        rbcamera0.Enabled = rbhide.Checked
        If Not rbcamera0.Enabled AndAlso rbcamera0.Checked Then rbcamera1.Checked = True
    End Sub

    ''' <summary>
    ''' Sets up one switch box. The on and off buttons are found by name inside the box, so box 3
    ''' must directly contain controls named rb3on and rb3off. A channel the device lacks disables
    ''' the box and leaves its buttons as they are.
    ''' </summary>
    Private Sub USBGroupBox(gb As GroupBox, index As Integer, switch As Boolean)
        If Device.Channels.ContainsChannel(index) Then
            With gb
                .Enabled = True
                .Text = Device.Channels.Channel(index).ChannelFunction
                If switch Then
                    CType(.Controls("rb" & index & "on"), RadioButton).Checked = True
                Else
                    CType(.Controls("rb" & index & "off"), RadioButton).Checked = True
                End If
            End With
        Else
            gb.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Turns the inverted bar position back into a volume. With the reachable top at 100, a thumb
    ''' at Value 30 shows volume 70. A cue loaded with volume 70 sets Value to 100 - 70 = 30, so the
    ''' two mappings agree.
    ''' </summary>
    Private Sub vsvolume_Scroll(sender As Object, e As ScrollEventArgs) Handles vsvolume.Scroll
        Dim volume As Integer = vsvolume.Maximum - vsvolume.LargeChange + 1
        lbvolume.Text = (volume - vsvolume.Value).ToString
    End Sub
End Class
