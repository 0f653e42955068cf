' Shows an image as a sheet that scrolls upward over a set number of seconds, driven by commands
' from a lorvitroComm_Sheet link or by the form's own buttons. Form_Load starts the logger first
' and then the comm link, and records the form size and picture box layout that later resets
' return to. Command and sheet requests are handled by Service_* methods, which switch the form
' between a bare full-picture "ready" view and a bordered view with buttons. Scrolling is a timer
' loop in ScrollIt that moves pb1 up by a share of the remaining distance on each tick. On
' closing, comm shuts down before the logger so its final status is still logged.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading

Imports ixdevio
Imports ixdevio.lorvitroComm_Sheet

Public Class frmSheet

    ''' <summary>
    ''' Location and size of pb1 as laid out at load. A reset uses its size for the blank bitmap,
    ''' and a reposition puts pb1 back where it was.
    ''' </summary>
    Private _pb1rect As New Rectangle
    ''' <summary>
    ''' Form size captured at load, before Ready can change the border style. Reposition restores
    ''' it.
    ''' </summary>
    Private _originalsize As New Size

    ''' <summary>
    ''' File path of the loaded sheet image.
    ''' </summary>
    Private _sheet As String
    ''' <summary>
    ''' Scroll duration in seconds. ScrollIt adds it to Now to get _finaltime.
    ''' </summary>
    Private _length As Decimal

    ''' <summary>
    ''' Set by a load and cleared when a scroll ends. ScrollIt only starts a new scroll while it is
    ''' True, so play without a prior load does nothing.
    ''' </summary>
    Private _ready As Boolean = False

#Region "Buttons"

    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
        [Exit]()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        Try
            Using hlp = lorvitroHelp.FromFile("Music Show - Help", "Log Help.htm", Me.GetType)
                hlp.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Could not load the help file: " & ex.Message, "Help Error")
        End Try
    End Sub

    Private Sub ButtonH_Click(sender As Object, e As EventArgs) Handles ButtonH.Click
        Service_Command_Ready()
    End Sub

    Private Sub ButtonM_Click(sender As Object, e As EventArgs) Handles Buttonm.Click
        Service_Command_Minimize()
    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Service_Command_Status()
    End Sub

    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        ' Passes True, unlike the False call in Form_Load, so the comm object can tell a button
        ' press from the initial setup.
        djslcomm_sheet.SetVerboseButtonState(CType(sender, Button), True)
    End Sub

#End Region

#Region "Control key"
    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' The equality test runs before And, so this is a Boolean And of the Ctrl flag with the V
        ' key test. KeyPreview, set in Form_Load, lets this fire while a child control has focus.
        If e.Control And e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub
#End Region

#Region "logging"
    Public WithEvents logger As lorvitroClient_Log

    ''' <summary>
    ''' Both global exception handlers are hooked before the logger exists. An exception raised
    ''' during construction then still reaches Process_Global_Exception, whose logit calls do
    ''' nothing while logger is Nothing.
    ''' </summary>
    Private Sub logger_init(Optional ByVal clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal, Optional ByVal realtimelogging As Boolean = False)

        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)

        logger.FlushStartupEvents()
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.")>
    Private Sub logger_Response_handler(packet As ixdevio.lorvitroIPC.Packet)
    End Sub

    ''' <summary>
    ''' Errors from Term are swallowed so that form closing always finishes.
    ''' </summary>
    Private Sub logger_Term()
        logit("terminating logger")
        Try
            If logger IsNot Nothing Then
                logger.Term()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every overload does nothing when logger is Nothing, so logging before logger_init or after
    ''' shutdown is silently dropped.
    ''' </summary>
    Public Overloads Sub logit(message As lorvitroMessages.lorvitroMessage, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message)
        End If
    End Sub

    Public Overloads Sub logit(message As String, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        If logger IsNot Nothing Then
            logger.Logit(message, severity)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing stack is ignored rather than forwarded.
    ''' </summary>
    Public Overloads Sub logit(stack As lorvitroMessages, Optional severity As lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If stack IsNot Nothing AndAlso logger IsNot Nothing Then
            logger.Logit(stack, severity)
        End If
    End Sub

#Region "Global Exception Handling"

    Private Sub Global_ThreadException_Handler(sender As Object, e As ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        ' If the exception object is not a standard .NET exception, create one to hold the object
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If

        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ''' <summary>
    ''' Both global handlers end here. The message and stack trace are logged at error severity and
    ''' saved before the process exits with code 1, so the form's closing path does not run.
    ''' </summary>
    Private Sub Process_Global_Exception(ex As Exception, context As String)
        ' 1. Log the error
        Dim errorMessage As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        logit(errorMessage, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)

        ' Log the full stack trace
        logit(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)

        ' 2. Final log write
        If logger IsNot Nothing Then
            logger.Save_Messages()
        End If

        ' 3. Kill the application to prevent it from being in an unstable state.
        Environment.Exit(1)
    End Sub

#End Region ' Global Exception Handling

#End Region ' logging

#Region "comm"
    Public WithEvents djslcomm_sheet As lorvitroComm_Sheet

    Private Sub comm_message(message As lorvitroMessages) Handles djslcomm_sheet.Messages
        logit(message)
    End Sub
    Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)

        ' Created before Form_Load reads Client_Launched and calls SetVerboseButtonState, both of
        ' which need this object.
        djslcomm_sheet = New lorvitroComm_Sheet(diagmode, False)

        djslcomm_sheet.Initialize()

    End Sub
    ''' <summary>
    ''' When the last client is gone the form closes, which runs Form_Closing and its shutdown
    ''' order.
    ''' </summary>
    Private Sub comm_NoClients() Handles djslcomm_sheet.NoClients
        logit("no clients")
        Me.Close()
    End Sub
    ''' <summary>
    ''' Logs the link status before closing it, then sets the field to Nothing so later SendResponse
    ''' and null checks skip it.
    ''' </summary>
    Private Sub comm_Term()
        If djslcomm_sheet IsNot Nothing Then
            logit("shutting down server comm")
            logit(djslcomm_sheet.Status)
            djslcomm_sheet.Close()

            djslcomm_sheet = Nothing
        End If

    End Sub
    ''' <summary>
    ''' The reply text is built before dispatch, and only when the request asks for one. If the
    ''' command closes the form, comm_Term clears djslcomm_sheet first, and SendResponse then sends
    ''' nothing.
    ''' </summary>
    Private Sub comm_command_request(cmd As lorvitroComm.rqCommand, senderName As String) Handles djslcomm_sheet.comm_command_request
        Dim responsetext As String = ""

        logit("typed command request received from:" & senderName, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        logit(cmd.DisplayString, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

        If cmd.RespReq Then
            responsetext = "request command " & cmd.Command.ToString & " received"
        End If

        Select Case cmd.Command
            Case lorvitroComm.eStdCommand.cExit
                Service_Command_Exit()
            Case lorvitroComm.eStdCommand.cStatus
                Service_Command_Status()
            Case lorvitroComm.eStdCommand.cReposition
                Service_Command_Reposition()
            Case lorvitroComm.eStdCommand.cReady
                Service_Command_Ready()
            Case lorvitroComm.eStdCommand.cControlMode
                Service_Command_ControlMode()
            Case lorvitroComm.eStdCommand.cMinimize
                Service_Command_Minimize()
            Case Else
                logit("unsupported command received:" & cmd.Command.ToString, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End Select

        SendResponse(responsetext, senderName)
    End Sub

    ''' <summary>
    ''' The sheet is handled before the reply text is built, so the acknowledgment goes out only
    ''' after any load or scroll start has been done.
    ''' </summary>
    Private Sub comm_sheet_request(sheet As lorvitroComm_Sheet.rqSheet, senderName As String) Handles djslcomm_sheet.comm_sheet_request

        Service_Sheet(sheet)

        Dim responsetext As String = ""

        If sheet.respreq Then
            responsetext = "request sheet " & sheet.DisplayString & " received"
        End If

        logit("sheet request")

        SendResponse(responsetext, senderName)
    End Sub

    Private Sub SendResponse(responseText As String, senderName As String)
        ' An empty text means no reply was requested.
        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_sheet IsNot Nothing Then

            logit("response requested from:" & senderName)
            djslcomm_sheet.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)

        End If
    End Sub

#End Region ' comm

#Region "Service_RemoteCommand"
    ''' <summary>
    ''' Shows the exit, status and verbose buttons, then repositions without notify, so a local
    ''' Ctrl+V or a standalone start sends no Activate response.
    ''' </summary>
    Private Sub Service_Command_ControlMode()
        logit("controlmode enabled")

        With Buttone
            .Enabled = True
            .Visible = True
        End With

        With Buttons
            .Enabled = True
            .Visible = True
        End With

        With Buttonv
            .Enabled = True
            .Visible = True
        End With

        Service_Command_Reposition(False)

    End Sub

    Private Sub Service_Command_Exit()
        [Exit]()
    End Sub

    Private Sub Service_Command_Minimize()
        Me.WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Hides every button, removes the caption, and then stretches pb1 over the whole form. The
    ''' size is logged before and after because the border change can alter it.
    ''' </summary>
    Private Sub Service_Command_Ready()
        logit("before ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
        ButtonH.Hide()
        buttonm.Hide()

        Buttone.Hide()
        Buttons.Hide()
        buttonv.Hide()

        Buttonhelp.Hide()

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = ""

        Service_Command_Ready_special()

        logit("after ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
    End Sub

    ''' <summary>
    ''' Undoes Ready: it shows the title and help buttons, restores the load-time size and pb1
    ''' layout, and moves the form to the top-left of the working area. A remote reposition then
    ''' answers with Activate and the assembly name as title.
    ''' </summary>
    Private Sub Service_Command_Reposition(Optional notify As Boolean = True)
        ButtonH.Show()
        ButtonH.BringToFront()

        buttonm.Show()
        buttonm.BringToFront()

        Buttonhelp.Show()
        Buttonhelp.BringToFront()

        Me.WindowState = FormWindowState.Normal
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow

        Me.Size = _originalsize

        Me.Text = My.Application.Info.AssemblyName

        Me.Top = SystemInformation.WorkingArea.Top
        Me.Left = SystemInformation.WorkingArea.Left

        Service_Command_Reposition_special()

        If notify Then
            logit("responding with activate")
            djslcomm_sheet.Respond_Command_Activate(Me.Text, "")
        End If
    End Sub

    ''' <summary>
    ''' Collects version, build text with line breaks stripped, form geometry, runtime and comm
    ''' status into one message stack, and logs it as a single entry.
    ''' </summary>
    Private Sub Service_Command_Status()
        logit("--Status--", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, True)

        Dim sta As New lorvitroMessages

        sta.StoreTitled("version", My.Application.Info.Version.ToString)
        sta.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")))
        sta.StoreTitled("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")

        sta.StoreTitled("runtime", "framework description: " & RuntimeInformation.FrameworkDescription)

        Service_Command_Status_special(sta)

        logit(sta)
    End Sub

    Private Sub [Exit]()
        logit("exit")
        Me.Close()
    End Sub

    ''' <summary>
    ''' Makes pb1 cover the form from its top-left corner. A later load with AutoSize resizes it
    ''' again to the image.
    ''' </summary>
    Private Sub Service_Command_Ready_special()
        With pb1
            .Top = 0
            .Left = 0
            .Width = Me.Width
            .Height = Me.Height
        End With
    End Sub

    Private Sub Service_Command_Reposition_special()
        With pb1
            .Top = _pb1rect.Top
            .Left = _pb1rect.Left
            .Size = _pb1rect.Size
        End With
    End Sub

    Private Sub Service_Command_Status_special(stack As lorvitroMessages)
        stack.Store(djslcomm_sheet.Status)
    End Sub

#End Region ' Service Commands

#Region "Form & Control Handling"

    ''' <summary>
    ''' The order matters. Comm is closed while the logger still runs, the location is saved for
    ''' Form_Settings to use next time, and the logger is stopped last.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As CancelEventArgs) Handles Me.FormClosing
        logit("closing")

        comm_Term()

        My.Settings.FormPoint = Me.Location
        My.Settings.Save()

        logger_Term()
    End Sub

    ''' <summary>
    ''' The logger comes before comm so comm messages have somewhere to go. Control mode turns on
    ''' only when the form was not started by a client.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        logger_init()
        comm_Init()

        Form_Settings()

        Me.KeyPreview = True

        logit("ctrl-v for diag mode enabled")

        If Not djslcomm_sheet.Client_Launched Then
            Service_Command_ControlMode()
        End If

        djslcomm_sheet.SetVerboseButtonState(Buttonv, False)
    End Sub

    ''' <summary>
    ''' A saved location is passed through WinEnviron.FormLocation together with the form size, not
    ''' used directly. The size and pb1 layout are captured here before any command changes them.
    ''' </summary>
    Private Sub Form_Settings()
        Dim se As New WinEnviron

        If Not My.Settings.FormPoint.IsEmpty Then
            Me.Location = se.FormLocation(My.Settings.FormPoint, Me.Size)
        End If

        _originalsize = Me.Size

        pb1.SizeMode = PictureBoxSizeMode.AutoSize

        With _pb1rect
            .Location = pb1.Location
            .Size = pb1.Size
        End With

    End Sub

#End Region

#Region "Sheet Handling"

    ''' <summary>
    ''' Finds the first image signature in the field bytes and returns the bytes from that offset to
    ''' the end, dropping any leading OLE header. The signatures are tested in the order shown, and
    ''' the first type found wins even if another appears earlier. Only the first 300 decoded
    ''' characters are searched, so the input must decode to at least that length. The match is a
    ''' character index in the decoded text but is used as a byte offset.
    ''' </summary>
    Friend Shared Function GetImageBytesFromOLEField(ByVal oleFieldBytes As Byte()) As Byte()
        Dim bmp As String = "BM" 'Bitmap
        Dim jpgJFIF As String = ChrW(&HFF) & ChrW(&HD8) & ChrW(&HFF) 'JPEG
        Dim png As String = ChrW(&H89) & "PNG" & vbCrLf & ChrW(&H1A) & vbLf 'PNG-Portable Network Graphics
        Dim gif1 As String = "GIF8" 'GIF-Graphics Interchange Format
        Dim tiff1 As String = "II*" & ChrW(0) 'TIFF-Tagged Image File Format
        Dim asciiText As String = System.Text.Encoding.UTF7.GetString(oleFieldBytes)
        Dim utfString As String = System.Text.Encoding.UTF8.GetString(oleFieldBytes)
        Dim r As Byte()

        Dim asciiSubString As String = asciiText.Substring(0, 300)

        Dim resultIndex As Integer = -1
        If asciiSubString.IndexOf(bmp) <> -1 Then
            resultIndex = asciiSubString.IndexOf(bmp)
        ElseIf (asciiSubString.IndexOf(jpgJFIF) <> -1) Then
            resultIndex = asciiSubString.IndexOf(jpgJFIF)
        ElseIf (asciiSubString.IndexOf(png) <> -1) Then
            resultIndex = asciiSubString.IndexOf(png)
        ElseIf (asciiSubString.IndexOf(gif1) <> -1) Then
            resultIndex = asciiSubString.IndexOf(gif1)
        ElseIf (asciiSubString.IndexOf(tiff1) <> -1) Then
            resultIndex = asciiSubString.IndexOf(tiff1)
        Else
            Throw New Exception("Unable to determine header size for the OLE Object")
        End If

        If resultIndex = -1 Then
            Throw New Exception("Unable to determine header size for the OLE Object")
        End If

        ' The array upper bound is one less than the tail length, so r holds exactly Length -
        ' resultIndex bytes. For example, 1000 bytes with the signature at 78 give 922 bytes.
        ReDim r(oleFieldBytes.Length - resultIndex - 1)

        Array.ConstrainedCopy(oleFieldBytes, resultIndex, r, 0, oleFieldBytes.Length - resultIndex)

        Return r
    End Function

    Private Sub Service_Sheet(rqsheet As rqSheet)
        logit("request sheet:" & rqsheet.DisplayString)

        ' Reset (clear) and stop match only when the action is exactly that value, not when they are
        ' combined with other flags.
        If rqsheet.action = eSheetAction.a_Reset Then
            ' The blank bitmap has the load-time pb1 size. Its fill uses the form size, and
            ' drawing is clipped to the bitmap.
            Dim newbitmap As Bitmap = New Bitmap(_pb1rect.Size.Width, _pb1rect.Size.Height)
            Dim gfx As Graphics = Graphics.FromImage(newbitmap)
            gfx.FillRectangle(New SolidBrush(SystemColors.Control), 0, 0, Me.Width, Me.Height)  'width and height of the field. 
            gfx.DrawImageUnscaled(newbitmap, 0, 0)
            pb1.Image = newbitmap
            pb1.Top = 0
        End If

        If rqsheet.action = eSheetAction.a_Stop Then
            timer_scroll.Enabled = False
            ' The stop time is kept so a later resume can push the end time out by the paused
            ' span.
            _stoppedat = Now
        End If

        ' Load, play/restart (scroll) and resume are tested bitwise, so combined actions work. Load runs before
        ' scroll so ScrollIt sees the new image and _ready.
        If (rqsheet.action And eSheetAction.a_Load) <> 0 Then

            _sheet = rqsheet.Sheet
            _length = rqsheet.Length
            _ready = True

            ' AutoSize makes pb1 as tall as the image, so moving its Top upward shows the rest of
            ' the sheet.
            pb1.SizeMode = PictureBoxSizeMode.AutoSize
            pb1.Image = Image.FromFile(_sheet)

            logit("loaded pb1 height:" & pb1.Height.ToString)
        End If

        If ((rqsheet.action And eSheetAction.a_Restart) Or
            (rqsheet.action And eSheetAction.a_Play)) <> 0 Then
            ScrollIt(True)
        End If

        If (rqsheet.action And eSheetAction.a_Resume) <> 0 Then
            ' The time spent stopped moves the end on, so the rest scrolls at the same speed.
            _finaltime = _finaltime.Add(Now - _stoppedat)
            timer_scroll.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' End time of the current scroll. Each tick spreads the remaining distance over the time left
    ''' until it.
    ''' </summary>
    Private _finaltime As Date
    Private _stoppedat As Date
    ''' <summary>
    ''' Pixels to move on the next tick, recomputed after every move.
    ''' </summary>
    Private _incrY As Integer
    ''' <summary>
    ''' Pixels scrolled so far. pb1.Top is set to its negative.
    ''' </summary>
    Private _currY As Integer
    ''' <summary>
    ''' Pixels still to scroll before the image bottom reaches the bottom of the original pb1 area.
    ''' </summary>
    Private _remainingY As Integer
    ''' <summary>
    ''' Estimated ticks left, from the time remaining and the timer interval.
    ''' </summary>
    Private _remainingrefreshes As Decimal

    Private Sub timer_scroll_Tick(sender As Object, e As EventArgs) Handles timer_scroll.Tick
        ScrollIt(False)
    End Sub

    ''' <summary>
    ''' init starts a new scroll, and ticks pass False. The step is recomputed each time from the
    ''' time left, so late ticks catch up and a resume keeps the pace. For example, a 1000-pixel
    ''' image in a 200-pixel area gives 800 pixels. With 40 s and a 100 ms interval that is 400
    ''' refreshes and 2 pixels a tick.
    ''' </summary>
    Private Sub ScrollIt(ByVal init As Boolean)

        If init AndAlso _ready Then
            _finaltime = Now.AddSeconds(_length)
            _currY = 0

            ' The scroll ends when the image bottom meets the bottom of the original view, not the
            ' top. An image shorter than the view gives a negative distance.
            Dim _scrollendY As Integer = pb1.Image.Height - _pb1rect.Size.Height
            _remainingY = _scrollendY
            _incrY = 0

            timer_scroll.Enabled = True

            logit("final time:" & _finaltime.ToString)
            logit("pb1 height:" & pb1.Height.ToString & " width:" & pb1.Width.ToString)
            logit("image height:" & pb1.Image.Height.ToString & " width:" & pb1.Image.Width.ToString)

            logit("endy:" & _scrollendY.ToString)
        End If

        ' Time, not distance, ends the scroll. The last position reached is kept and _ready is
        ' cleared, so replaying needs a new load.
        If Now >= _finaltime Then
            logit("timer off")
            timer_scroll.Enabled = False

            _ready = False
        Else
            ' The move uses the increment from the previous call, so the first call after init
            ' leaves the image at the top.
            pb1.Invoke(Sub()
                           pb1.Top = 0 - _currY
                           pb1.Update()
                       End Sub)

            _remainingY -= _incrY
            _remainingrefreshes = (_finaltime - Now).TotalMilliseconds / timer_scroll.Interval
            _incrY = CInt(_remainingY / _remainingrefreshes)

            _currY += _incrY

            logit("remainingy:" & _remainingY.ToString &
              " remainingrefreshes:" & _remainingrefreshes.ToString &
              " incry:" & _incrY.ToString &
              " currenty:" & _currY.ToString)

        End If

    End Sub

#End Region

End Class
