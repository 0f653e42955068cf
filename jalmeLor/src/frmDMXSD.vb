Imports System.IO
Imports System.Reflection
Imports ixdevio
Imports ixdevio.clsShowControl
Imports ixdevio.clsShowSupport

Public Class frmDMXSD

    Private data As New clsMusicShow

    Dim showsupport As clsShowSupport
    Dim showcontrol As clsShowControl

    Private device As clsShowControl.clsDevice
    Dim _holddmxsdcue As clsDMXSDCue

    Dim ilda As clsILDA
    Private _verbose As Boolean = False

#Enable Warning IDE1006 ' Naming Styles
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'initialize everything
        logger_init("DMXSD", lorvitroComm.eDiagMode.Trace, False)

        showcontrol = New clsShowControl()
        dmx_init("DMXSD", lorvitroComm.eDiagMode.Trace)

        Form_Settings()

    End Sub

    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        logit("closing")

        dmx_term()

        'Save the form location
        Dim settings As My.MySettings = My.MySettings.Default
        settings.FormPoint = Me.Location
        settings.Save()

        'close logger last in case we have additional messages to report
        logger_Term()


    End Sub

    Public WithEvents dmx As lorvitroClient_DMX

    Public Sub dmx_init(Optional ByVal clientname As String = "", Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.Trace)
        'initialize for DMX using a shared config and settings file.
        'dmx client does not run standalone, but it shares the dmx config and settings file used by the DMX server

        If SupportDMX(showcontrol.showsupport.DeviceFiles) Then
            dmx = New lorvitroClient_DMX(Me, clientname, diagmode, False, True)
        Else
            logit("DMX not supported by devices, DMX client not initialized", lorvitroMessage.eSeverity.eImportant)
        End If
    End Sub

    Private Sub dmx_message_handler(ByVal message As lorvitroMessage) Handles dmx.Message
        logit(message)
    End Sub


    <Obsolete("Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.")>
    Private Sub dmx_Response_handler(ByVal packet As lorvitroIPC.Packet) Handles dmx.Response
        Select Case True
            Case packet.XCheck("rsMessage")
                'success.  Log it.
                Dim response = lorvitroXML.DeserializeFromString(Of lorvitroComm.rsMessage)(packet.AppXML)
                logit($"message {response.Message}")

            Case Else
                logit($"{packet.SourcePartner.Name} unsupported response received:{packet.DisplayString}", lorvitroMessage.eSeverity.eWarning)
        End Select

    End Sub

    Private Sub dmx_message_response(msg As lorvitroComm.rsMessage, senderName As String) Handles dmx.comm_message_response
        logit($"message {msg.Message}")
    End Sub

    Private Sub dmx_term()
        If dmx IsNot Nothing Then
            Try
                dmx.Term()
            Catch ex As Exception
                logit(New lorvitroMessage($"Error during DMX teardown: {ex.Message}", lorvitroMessage.eSeverity.eWarning))
            End Try
        End If
    End Sub


#Region "Logging"

    Public WithEvents logger As lorvitroClient_Log

    Private Sub logger_init(Optional ByVal clientname As String = "", Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.Trace, Optional ByVal realtimelogging As Boolean = False)


        'Trap unhandled exceptions and log them, which is only useful if logging is active
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler


        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
        logger.FlushStartupEvents()

    End Sub


    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.")>
    Private Sub logger_Response_handler(ByVal packet As lorvitroIPC.Packet) Handles logger.Response
        ' We shouldn't ever be getting anything from the logger server, but in case there is at least one thing we
        ' want to do is to close the open log for that device log.  This response handler exists because the term process
        ' can close the log gracefully
    End Sub


    Private Sub logger_Term()
        logit("terminating logger")
        RemoveHandler System.Windows.Forms.Application.ThreadException, AddressOf Global_ThreadException_Handler
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler
        Try
            If logger IsNot Nothing Then logger.Term()

        Catch ex As Exception
            ' No further action

        End Try
    End Sub

    Sub logit(ByVal message As lorvitroMessage, Optional ByVal responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, responsereq)
    End Sub

    Sub logit(ByVal message As String, Optional ByVal severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.eInfo, Optional ByVal responsereq As Boolean = False)
        logit(New lorvitroMessage(message, severity), responsereq)
    End Sub


    Sub logit(ByVal stack As lorvitroStack, Optional ByVal severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.eInfo)
        'Write the elements of a stack object to the log
        If stack IsNot Nothing Then
            For Each message In stack.Messages
                logit(message)
            Next
        End If
    End Sub


    Private Sub Global_ThreadException_Handler(sender As System.Object, e As System.Threading.ThreadExceptionEventArgs)
        ' This handles exceptions in the main UI thread and ensures they are logged before exit.
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    ' --- 2. Global Exception Handler for Non-UI Threads/Background Tasks ---
    Private Sub Global_UnhandledException_Handler(sender As System.Object, e As System.UnhandledExceptionEventArgs)
        ' This handles unhandled exceptions in background threads, TPL tasks, or the AppDomain.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        If ex Is Nothing Then
            ' Should not happen, but guard against non-CLS exceptions
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If

        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    Private Sub Process_Global_Exception(ByVal ex As Exception, ByVal context As String)
        Dim logmessage As String = $"Unhandled Exception ({context}): {ex.Message}"

        ' Check if the logger is available and log the exception details
        logit(New lorvitroMessage(logmessage, lorvitroMessage.eSeverity.eWarning))
        logit(New lorvitroMessage($"Global Exception Stack Trace: {ex.StackTrace}", lorvitroMessage.eSeverity.eWarning))

        ' If the logger server is active, try to log the exception immediately
        If logger IsNot Nothing Then
            ' Send the exception to the logger server before terminating the application
            logger.Save_Messages()
        End If

        ' Terminate the application cleanly after the packet has (hopefully) been sent
        System.Environment.Exit(1)
    End Sub

#End Region

    Private Sub Build_SD(ByVal buildtype As clsDMXSD.eBuildType)

        Dim SourceDir = If(buildtype = clsDMXSD.eBuildType.Validated, clsMusicShow.MUSICSHOWDMXSDVALIDATED, clsMusicShow.MUSICSHOWDMXSDPENDING)

        ' --- Configuration and Validation ---
        Dim config As New clsShowControl.clsDMXSD.clsDMXSDConfig
        config.BuildSDSource(SourceDir, device.DeviceName)

        Dim errorlist As String = String.Empty
        If config.Ready(errorlist) = False Then
            MessageBox.Show(errorlist, "Invalid DMX SD Configuration", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' --- Progress Handling ---
        Dim dmxsd As New clsShowControl.clsDMXSD(device)
        AddHandler dmxsd.Progress, AddressOf Dmxsd_Progress

        ' Initialize progress UI
        Dim bar As ProgressBar = Me.ProgressBar
        bar.Value = 0
        bar.Visible = True
        lblstatus.Visible = True

        Try
            ' --- SD Card Availability Check Loop ---
            While dmxsd.SDAvail(True) = False

                ' Hide progress UI while looping/prompting the user
                Me.ProgressBar.Visible = False
                Me.lblstatus.Visible = False

                Dim result = MessageBox.Show(
        $"Please insert the SD card labeled '{dmxsd.Device.DeviceName}' for device '{dmxsd.Device.DeviceName}' into your PC and click Retry.",
        "Target SD Card Required",
        MessageBoxButtons.RetryCancel,
        MessageBoxIcon.Warning)

                If result <> Windows.Forms.DialogResult.Retry Then
                    logit($"SD build cancelled: SD card for device '{dmxsd.Device.DeviceName}' not found.")
                    Exit Sub
                End If

                ' If we didn't exit, re-show the progress UI and loop
                Dim pbar As ProgressBar = Me.ProgressBar
                pbar.Value = 0
                pbar.Visible = True
                lblstatus.Visible = True
            End While
            ' --- End SD Card Availability Check Loop ---


            ' --- Configuration Editor and Build Execution ---
            Using f As New frmDMXSDConfigEditor(config)
                If f.ShowDialog(Me) = DialogResult.OK Then
                    dmxsd.Build_SD(config)
                    With tmrprogress
                        .Interval = 3000
                        .Start()
                    End With
                Else
                    Me.ProgressBar.Visible = False
                    Me.lblstatus.Visible = False
                End If
            End Using

        Finally
            RemoveHandler dmxsd.Progress, AddressOf Dmxsd_Progress
        End Try

        Exit Sub

    End Sub

    Private Sub tmrprogress_Tick(sender As Object, e As EventArgs) Handles tmrprogress.Tick

        tmrprogress.Stop()

        ProgressBar.Visible = False
        lblstatus.Visible = False

    End Sub

    Private Sub ButtonCheck_Click(sender As Object, e As EventArgs) Handles Buttoncheck.Click

        'makes sure that the pending directory contains ONLY validated ILD files that are unique for the existing music show
        logit($"checking {clsMusicShow.MUSICSHOWDMXSDPENDING} contents")

        'get a list of ld and ild files in the directory
        Dim files = IO.Directory.GetFiles(clsMusicShow.MUSICSHOWDMXSDPENDING)

        For Each file In files
            If file.ToUpper.EndsWith(".ILD") Then
                Dim ilda As New clsILDA(file)
                If ilda.IsValid = False Then
                    logit("invalid format/contents " & file, lorvitroMessage.eSeverity.eWarning)
                End If

                If IO.File.Exists(clsMusicShow.MUSICSHOWDMXSDVALIDATED & IO.Path.GetFileName(file)) Then
                    logit("already validated " & file, lorvitroMessage.eSeverity.eWarning)
                End If

                If IO.Path.GetFileName(file).Length > 12 Then
                    logit("invalid filename/length " & file, lorvitroMessage.eSeverity.eWarning)
                End If

                ilda.Dispose()

            End If
        Next

        logit("check done")

        Exit Sub

    End Sub

    Private Sub Buttoncopy_Click(sender As Object, e As EventArgs) Handles Buttoncopy.Click

        'takes an ilda file and copies it to the pending folder

        Dim musicShow As New clsMusicShow()

        If ilda Is Nothing Then
            logit("no ILDA file loaded", lorvitroMessage.eSeverity.eWarning)
            Exit Sub
        End If

        Dim targetfile As String = clsMusicShow.MUSICSHOWDMXSDPENDING & musicShow.filepart(ilda.FilePath, False)

        If Not File.Exists(targetfile) Then
            Try
                File.Copy(ilda.FilePath, targetfile)
                logit($"{ musicShow.filepart(ilda.FilePath, True)} copied To {targetfile}")
            Catch ex As Exception
                logit($"Error copying file '{ musicShow.filepart(ilda.FilePath, True)}' to '{targetfile}': {ex.Message}", lorvitroMessage.eSeverity.eWarning)
            End Try
        Else
            logit($"Skipped: '{ musicShow.filepart(ilda.FilePath, True)}' already exists in '{clsMusicShow.MUSICSHOWDMXSDPENDING}'.")
        End If

    End Sub

    Private Sub Buttondel_Click(sender As Object, e As EventArgs) Handles Buttondel.Click

        'deletes an ilda file from the pending folder

        Dim filename As String = IO.Path.GetFileName(_holddmxsdcue.ILDAFile)

        'Make sure the file is writable
        IO.File.SetAttributes(clsMusicShow.MUSICSHOWDMXSDPENDING & filename, IO.FileAttributes.Normal)
        ' Delete the file.
        IO.File.Delete(clsMusicShow.MUSICSHOWDMXSDPENDING & filename)

        SetButtons()

    End Sub

    Private Sub Buttonilda_Click(sender As Object, e As EventArgs) Handles ButtonILDA.Click

        Dim Entity = showcontrol.showsupport.IldaFile

        ' Check IsValid (which implicitly checks for FullPath existence)
        If Entity?.IsValid Then
            Ucilda1.LoadILDA(Entity.FullPath)
            ilda = CType(Entity.LoadedObject, clsILDA)
            _holddmxsdcue = New clsDMXSDCue With {.ILDAFile = Entity.FullPath}
        End If

    End Sub

    Private Sub ButtonMove_Click(sender As Object, e As EventArgs) Handles ButtonMove.Click

        Dim filename As String = IO.Path.GetFileName(_holddmxsdcue.ILDAFile)

        ' Move the file.

        IO.File.Move(clsMusicShow.MUSICSHOWDMXSDPENDING & filename, clsMusicShow.MUSICSHOWDMXSDVALIDATED & filename)

        SetButtons()

    End Sub

    Private Sub ButtonPending_Click(sender As Object, e As EventArgs) Handles Buttonpending.Click
        Build_SD(clsDMXSD.eBuildType.Pending)
    End Sub

    Private Sub ButtonSend_Click(sender As Object, e As EventArgs) Handles ButtonSendtodmx.Click
        SendToDMX()
    End Sub


    Private Sub ButtonSingles_Click(sender As Object, e As EventArgs)

        Dim duplicates As Boolean

        Dim reportstack As lorvitroStack = WinEnviron.DuplicateFileList(duplicates, New List(Of String) From {clsMusicShow.MUSICSHOWILDASINGLE})

        If duplicates Then
            logit(reportstack)
        End If

    End Sub

    Private Sub Dmxsd_Progress(percent As Integer, message As String)

        ProgressBar.Value = percent
        lblstatus.Text = message

        ' 2. Log the progress
        logit($"Build ({percent}%): {message}")

        ' 3. Process Windows messages to force UI repaint
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click

        logger.Request_FlowerBox(My.Application.Info.AssemblyName, "--Status--", lorvitroMessage.eSeverity.eInfo, False)

        'form information
        Dim status As New lorvitroStack
        status.PushStatus("version", My.Application.Info.Version.ToString, 21)
        status.PushStatus("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")), 21)
        status.PushStatus("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", 21)

        logit(status)

    End Sub

    Private Sub ButtonValidated_Click(sender As Object, e As EventArgs) Handles Buttonvalidated.Click

        Build_SD(clsDMXSD.eBuildType.Validated)

    End Sub

    Private Sub Form_Settings()
        Dim env As New WinEnviron
        Dim settings As My.MySettings = My.MySettings.Default

        If settings.FormPoint.IsEmpty = False Then
            'Move the form to the saved location
            Me.Location = env.FormLocation(settings.FormPoint, Me.Size)
        End If

        device = modHelpers.DMXSDDevice(showcontrol.showsupport.DeviceFiles)

        LblDmxsd.Text = device.DeviceName

    End Sub

    Private Sub LoadPreview(ByVal file As String)
    End Sub

    Private Sub SendToDMX()

        Dim channels As New Dictionary(Of Integer, Integer)

        Dim ch As Integer

        ' 1. Collect and Validate DMX Channel Values
        For Each ctrl As Control In GroupBoxDMX.Controls
            If TypeOf ctrl Is NumericUpDown Then
                Dim ud As NumericUpDown = ctrl

                ' Parse the Tag (channel number) and the Value (control value); the first value per channel is kept
                If Int32.TryParse(ud.Tag, ch) AndAlso Int32.TryParse(ud.Value, ch) AndAlso Not channels.ContainsKey(ud.Tag) Then
                    channels.Add(ud.Tag, Convert.ToInt32(ud.Value))
                End If
            End If
        Next

        ' 2. Format DMX Channel String
        Dim dmxstring As String = String.Empty

        ' Iterate up to max channel (16 channels)
        Const MAX_CHANNELS As Integer = 16
        For i As Integer = 1 To MAX_CHANNELS
            If channels.ContainsKey(i) Then
                ' Append the channel value, followed by the comma separator
                dmxstring += channels(i).ToString() + ","
            End If
        Next

        ' Remove the trailing comma that was added after the last channel value
        dmxstring = dmxstring.TrimEnd(",")


        ' 3. Setup and Request DMX Scene

        Dim dmxsdcue As clsDMXSDCue
        Dim scene As clsScenes.clsScenesEntry

        ' Initialize cue properties using object initializer
        dmxsdcue = New clsDMXSDCue() With {
            .Slot = 1,
            .DeviceName = "ILDADEFAULT",
            .Action = clsDeviceCue.eCueAction.DMXSD,
            .DMXString = dmxstring
        }

        ' Create a new scene entry to hold the cue
        scene = New clsScenes.clsScenesEntry

        ' Add the DMXSD cue to the scene's cue list
        scene.DeviceCues.Devicecue_Update(dmxsdcue)

        ' Log the scene being requested
        logit(scene.Status, lorvitroMessage.eSeverity.eImportant)

        ' Send the scene request to the DMX server
        If dmx Is Nothing Then
            logit("DMX client not initialized", lorvitroMessage.eSeverity.eWarning)
            Exit Sub
        End If
        dmx.Request_Scene(scene, False)

        ' Log completion
        logit("Done!", lorvitroMessage.eSeverity.eImportant)

    End Sub

    Private Sub SetButtons()

        Dim filename As String = IO.Path.GetFileName(_holddmxsdcue.ILDAFile)

        If IO.File.Exists(clsMusicShow.MUSICSHOWDMXSDPENDING & filename) Then
            Buttondel.Enabled = True
        Else
            Buttondel.Enabled = False
        End If

        ' Check if the file is present in the validated directory
        If IO.File.Exists(clsMusicShow.MUSICSHOWDMXSDPENDING & filename) And Not IO.File.Exists(clsMusicShow.MUSICSHOWDMXSDVALIDATED & filename) Then
            ButtonMove.Enabled = True
        Else
            ButtonMove.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Recursively copies any ILD, ILDA files from the source directory tree to either 
    ''' the Singles or Multis subfolder based on their frame count, skipping files 
    ''' that already exist in the target folder.
    ''' </summary>
    ''' <param name="source">The path to the root directory containing the source ILD, ILDA files.</param>
    Private Sub Singles_Copy(ByVal source As String)

        'Try to copy any ILD, ILDA files from the source directory to the singles subfolder of the current directory
        Try

            logit("source:" & source)

            ' Get ILD files first
            Dim filesFound() As String = Directory.GetFiles(source)
            logit("source files found:" & filesFound.Length.ToString)

            Dim target As String

            For Each sourcefile As String In filesFound

                If Not (sourcefile.ToUpper.EndsWith(".ILD") Or sourcefile.ToUpper.EndsWith(".ILDA")) Then Continue For    'no ILD file
                'Set the target of the copy based on the number of frames in the file
                Dim ilda As New clsILDA(sourcefile)
                If Not ilda.IsValid Then
                    logit("Skipping invalid ILDA file: " & sourcefile, lorvitroMessage.eSeverity.eWarning)
                    ilda.Dispose()
                    Continue For
                End If

                If ilda.FrameCount = 1 Then
                    target = clsMusicShow.MUSICSHOWILDASINGLE
                Else
                    target = clsMusicShow.MUSICSHOWILDAMULTI
                End If
                ilda.Dispose()

                Dim filename As String = IO.Path.GetFileName(sourcefile)
                Dim targetFile As String = Path.Combine(target, filename)

                ' CRITICAL CHECK: Only copy if the file does NOT already exist
                If Not File.Exists(targetFile) Then
                    Try
                        File.Copy(sourcefile, targetFile)
                        logit($"{filename} copied To {targetFile}")
                    Catch ex As Exception
                        logit($"Error copying file '{sourcefile}' to '{targetFile}': {ex.Message}", lorvitroMessage.eSeverity.eWarning)
                    End Try
                Else
                    logit($"Skipped: '{filename}' already exists in '{target}'.")
                End If
            Next


        Catch ex As Exception
            logit($"Error getting files from '{source}': {ex.Message}", lorvitroMessage.eSeverity.eWarning)
        End Try

        'Then look for subdirectories in the directory and recursively call Singles_Copy for those
        Try
            Dim foldersFound() As String = Directory.GetDirectories(source)
            For Each folder As String In foldersFound
                Dim subfoldername As String = IO.Path.GetFileName(folder)
                Singles_Copy(folder)
            Next
        Catch ex As Exception
            logit($"Error getting subdirectories from '{source}': {ex.Message}", lorvitroMessage.eSeverity.eWarning)
        End Try

    End Sub

    ''' <summary>
    ''' Loops through all ILD and ILDA files in the current directory
    ''' </summary>
    ''' <param name="source">The path to the directory containing the source ILD, ILDA files.</param>
    Private Sub Singles_Validate(ByVal source As String)

        'loops through all ILD and ILDA files in the current directory
        'and validates the content and structure of the ILDA files
        Try

            logit("source:" & source)

            ' Get ILD files first
            Dim filesFound() As String = Directory.GetFiles(source)
            logit("source files found:" & filesFound.Length.ToString)

            For Each file As String In filesFound

                If Not (file.ToUpper.EndsWith(".ILD") Or file.ToUpper.EndsWith(".ILDA")) Then Continue For    'no ILD/ILDA file

                logit("processing: " & file)
                Dim ilda As New clsILDA(file)

                'Work the ilda object to validate the file's content
                If Not ilda.IsValid Then logit(ilda.Status, lorvitroMessage.eSeverity.eWarning)
                ilda.Dispose()

            Next

        Catch ex As Exception
            logit($"Error getting files from '{source}': {ex.Message}", lorvitroMessage.eSeverity.eWarning)

        End Try

    End Sub


    Private Sub ButtonEnd_Click_1(sender As Object, e As EventArgs) Handles ButtonEnd.Click
        Me.Close()
    End Sub


End Class
