Imports System.Runtime.InteropServices
Imports ixdevio

Public Class frmChord
    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles Buttone.Click
        [Exit]()
    End Sub

    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        Try
            ' Using disposes the dialog after it closes. A load failure is shown in a message box
            ' instead of being thrown.
            Using helpForm As lorvitroHelp = lorvitroHelp.FromFile("Music Show - Help", "Log Help.htm", Me.GetType)
                helpForm.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Could not load the help file: " & ex.Message, "Help Error")
        End Try
    End Sub

    Private Sub ButtonH_Click(sender As Object, e As EventArgs) Handles ButtonH.Click
        Service_Command_Ready()
    End Sub
    Private Sub ButtonM_Click(sender As Object, e As EventArgs) Handles ButtonM.Click
        Service_Command_Minimize()
    End Sub

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Buttons.Click
        Service_Command_Status()
    End Sub

    Private Sub Buttonv_Click(sender As Object, e As EventArgs) Handles Buttonv.Click
        Me.djslComm_Chord.SetVerboseButtonState(sender, True)
    End Sub

    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' = binds tighter than And, so this is Control combined with the result of the KeyCode
        ' test.
        If e.Control And e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub

#Region "logger"
    Public WithEvents logger As lorvitroClient_Log

    Private Sub logger_init(Optional ByVal clientname As String = "",
                            Optional ByVal diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal,
                            Optional ByVal realtimelogging As Boolean = False)

        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, Nothing)
        logger.FlushStartupEvents()
    End Sub

    '!!legacy pattern. see djslComm_Log (transition)
    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.")>
    Private Sub logger_Response_handler(ByVal packet As lorvitroIPC.Packet)
    End Sub

    Private Sub logger_Term()
        Me.logit("terminating logger")

        'this is a one way trip but capture exceptions since we'll never get the response and
        '  therefore will never throw out control.
        Try
            If Not logger Is Nothing Then logger.Term()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub logit(ByVal message As lorvitroMessages.lorvitroMessage,
                     Optional ByVal responsereq As Boolean = False)

        ' Messages are dropped without notice while logger is Nothing.
        If Not logger Is Nothing Then logger.Logit(message)

    End Sub
    Public Sub logit(ByVal message As String,
                     Optional ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo,
                     Optional ByVal responsereq As Boolean = False)

        If Not logger Is Nothing Then logger.Logit(message, severity)

    End Sub
    Public Sub logit(ByVal stack As lorvitroMessages,
                     Optional ByVal severity As lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

        If Not stack Is Nothing AndAlso Not logger Is Nothing Then logger.Logit(stack, severity)

    End Sub
#End Region

#Region "Global Exception Handlers"

    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        'Handles all other exceptions that aren't caught or in an event handler
        'May actually cause the app to die
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        ' ExceptionObject is not always an Exception, so a placeholder keeps the logging below
        ' working.
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    Private Sub Process_Global_Exception(ex As Exception, context As String)
        ' Log the error
        Dim message As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        logit(message, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
        logit($"Global Exception Stack Trace: {ex.StackTrace}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, False)

        ' Save buffered messages so we don't lose data in justcase monitoring
        If Not logger Is Nothing Then logger.Save_Messages()

        ' Environment.Exit skips Form_Closing, so settings are not saved and logger_Term does not
        ' run. Buffered messages are saved just before for that reason.
        Environment.Exit(1) 'force exit the app with non-zero exit code and don't allow nested cleanup events to happen
    End Sub

#End Region

#Region "djslComm Handlers"
    Public WithEvents djslComm_Chord As lorvitroComm_Chord

    Private Sub comm_message(message As lorvitroMessages) Handles djslComm_Chord.Messages
        Me.logit(message)
    End Sub

    Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal)

        djslComm_Chord = New ixdevio.lorvitroComm_Chord(diagmode, False)
        djslComm_Chord.Initialize()
    End Sub
    ''' <summary>
    ''' The window closes once no clients remain.
    ''' </summary>
    Private Sub comm_NoClients() Handles djslComm_Chord.NoClients
        Me.logit("no clients")
        Me.Close()
    End Sub
    Private Sub comm_Term()
        If Not Me.djslComm_Chord Is Nothing Then
            Me.logit("shutting down server comm")
            Me.logit(Me.djslComm_Chord.Status)
            Me.djslComm_Chord.Close()
            ' Cleared so a second call does nothing.
            Me.djslComm_Chord = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A response text is built only when RespReq is set. It is sent after the command has been
    ''' handled, and it is also sent for unsupported commands.
    ''' </summary>
    Private Sub comm_command_request(ByVal cmd As lorvitroComm.rqCommand, ByVal senderName As String) Handles djslComm_Chord.comm_command_request

        Dim response As String = ""

        Me.logit(cmd.DisplayString)

        'possible response
        If cmd.RespReq Then response = "request command " & cmd.Command.ToString & " received"

        Select Case cmd.Command
            Case lorvitroComm.eStdCommand.cExit : Service_Command_Exit()
            Case lorvitroComm.eStdCommand.cStatus : Service_Command_Status()
            Case lorvitroComm.eStdCommand.cReposition : Service_Command_Reposition()
            Case lorvitroComm.eStdCommand.cReady : Service_Command_Ready()
            Case lorvitroComm.eStdCommand.cControlMode : Service_Command_ControlMode()
            Case lorvitroComm.eStdCommand.cMinimize : Service_Command_Minimize()
            Case Else : Me.logit("unsupported command received:" & cmd.Command.ToString, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End Select


        'send response
        SendResponse(response, senderName)
    End Sub

    Private Sub comm_chord_request(ByVal chord As lorvitroComm_Chord.rqChord, ByVal senderName As String) Handles djslComm_Chord.comm_chord_request
        Service_Chord(chord)
    End Sub
    Private Sub SendResponse(ByVal responseText As String, ByVal senderName As String)
        ' An empty text means no response was requested, so nothing is sent.
        If Not String.IsNullOrEmpty(responseText) AndAlso Me.djslComm_Chord IsNot Nothing Then
            Me.logit("response requested from:" & senderName)
            Me.djslComm_Chord.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)
        End If
    End Sub

#End Region

#Region "default services"

    Private Sub Service_Command_ControlMode()
        '-----------------------------------------------
        '  set form into controlmode and reposition
        '-----------------------------------------------
        Me.logit("controlmode enabled")
        Buttone.Enabled = True : Buttone.Visible = True
        Buttons.Enabled = True : Buttons.Visible = True
        Buttonv.Enabled = True : Buttonv.Visible = True
        ' notify is False because control mode is entered locally (Ctrl-V, or no launching
        ' client), so no activate response is sent.
        Service_Command_Reposition(False)
    End Sub

    Private Sub Service_Command_Exit()
        [Exit]()
    End Sub
    Private Sub Service_Command_Minimize()
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub Service_Command_Ready()
        Me.logit("before ready: " & "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
        ButtonH.Hide()
        ButtonM.Hide()
        Buttone.Hide()
        Buttons.Hide()
        Buttonv.Hide()
        Buttonhelp.Hide()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Text = ""
        Service_Command_Ready_special()
        Me.logit("after ready: " & "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
    End Sub

    Private Sub Service_Command_Reposition(Optional ByVal notify As Boolean = True)
        ' BringToFront is needed because after Ready, pb1 fills the whole form from 0,0 and would
        ' cover these buttons.
        ButtonH.Show() : ButtonH.BringToFront()
        ButtonM.Show() : ButtonM.BringToFront()
        Buttonhelp.Show() : Buttonhelp.BringToFront()
        Me.WindowState = FormWindowState.Normal
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Size = Me._originalsize
        Me.Text = My.Application.Info.AssemblyName
        Me.Top = SystemInformation.WorkingArea.Top
        Me.Left = SystemInformation.WorkingArea.Left

        Service_Command_Reposition_special()

        'respond with an activate command with 'title' as message 
        If notify Then
            Me.logit("responding with activate")
            Me.djslComm_Chord.Respond_Command_Activate(Me.Text)
        End If
    End Sub
    Private Sub Service_Command_Status()

        ' The header alone is logged with a response request.
        Me.logit("--Status--", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, True)
        Dim _stack As lorvitroMessages = New lorvitroMessages

        _stack.StoreTitled("version", My.Application.Info.Version.ToString)
        ' CR and LF are stripped so the build data logs on one line.
        _stack.StoreTitled("build", Trim(My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "")))
        _stack.StoreTitled("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
        _stack.StoreTitled("runtime", "framework description: " & RuntimeInformation.FrameworkDescription)

        Service_Command_Status_special(_stack)

        Me.logit(_stack)

    End Sub

    Private Sub [Exit]()
        Me.logit("exit")
        Me.Close()
    End Sub
#End Region

#Region "special services"

    ''' <summary>
    ''' pb1 is moved to the form's top left corner. The AutoSize mode set in Form_Load keeps it at
    ''' the chart's size.
    ''' </summary>
    Private Sub Service_Command_Ready_special()
        Me.Text = ""
        With pb1
            .Top = 0 : .Left = 0
            .Width = Me.Width : .Height = Me.Height
        End With

    End Sub
    Private Sub Service_Command_Reposition_special()
        Me.Text = My.Application.Info.AssemblyName
        Me.Top = SystemInformation.WorkingArea.Top
        Me.Left = SystemInformation.WorkingArea.Left
        With pb1
            .Top = Me._pb1rect.Top
            .Left = Me._pb1rect.Left
            .Size = Me._pb1rect.Size
        End With

    End Sub
    Private Sub Service_Command_Status_special(ByVal stack As lorvitroMessages)

        stack.Store(Me.djslComm_Chord.Status)

    End Sub
#End Region

#Region "form events"
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        '------------------------------------------------------------------------
        '   terminate subsystems and save settings. do it manually
        '------------------------------------------------------------------------
        Me.logit("closing")

        ' Comm is closed and its status logged while the logger is still running. The logger is
        ' stopped last so the closing messages get through.
        comm_Term()

        My.Settings.FormPoint = Me.Location
        My.Settings.Save()

        logger_Term()
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'create log and comm objects to be used for the life of this run
        logger_init()
        ' The logger is created first so that messages raised while comm starts up can be logged.
        comm_Init()

        Form_Settings()

        ' Lets Ctrl-V reach the form even when a button has focus.
        KeyPreview = True


        'let the developer know Cntrl-V is active.
        Me.logit("ctrl-v for diag mode enabled")

        'show widgets if no controlmode
        If Not Me.djslComm_Chord.Client_Launched Then Service_Command_ControlMode()

        ' AutoSize lets pb1 grow to the chart's full height, so Scroll can move it up past the box.
        pb1.SizeMode = PictureBoxSizeMode.AutoSize
        Me.djslComm_Chord.SetVerboseButtonState(Buttonv, False)

    End Sub

    Private Sub Form_Settings()
        'Figure out my initial screen position and size that fits in this invirnoment
        Dim _winenviron As WinEnviron = New WinEnviron
        ' An empty FormPoint means no location was saved, so the designer position is kept.
        If Not My.Settings.FormPoint.IsEmpty Then
            Me.Location = _winenviron.FormLocation(My.Settings.FormPoint, Me.Size)
        End If
        ' Captured after the location is restored. Reposition puts this size back after Ready has
        ' changed the border.
        Me._originalsize = Me.Size
        ' _pb1rect records pb1 as the designer placed it, before control mode's Reposition reads
        ' it. The blank image from clear and the layout from Reposition both come from it.
        With _pb1rect
            .Location = pb1.Location
            .Size = pb1.Size
        End With
    End Sub

#End Region

#Region "task specific"
    Dim _length As Decimal '-chord length (seconds)
    Dim _originalsize As Size = New Size
    Dim _pb1rect As Rectangle = New Rectangle

    ''' <summary>
    ''' action is a set of flags. a_Reset (clear), a_Load (draw), a_Play and a_Restart (scroll) are
    ''' tested with And, so they can be combined, and they run in this order. Scroll runs last
    ''' because it needs the new image height and _length. a_Stop and a_Resume are compared with =,
    ''' so they act only when sent alone. a_Resume turns the timer back on at the position it stopped
    ''' at, and moves the end time on by the time spent stopped.
    ''' </summary>
    Private Sub Service_Chord(ByVal rqchord As lorvitroComm_Chord.rqChord)

        Me.logit("request chord:" & rqchord.DisplayString)

        'initialize the bubble
        If rqchord.action And lorvitroComm_Chord.eChordAction.a_Reset Then
            ' The blank image is sized from _pb1rect, and pb1 goes back to the top.
            Dim _fresh_bitmap As New Bitmap(Me._pb1rect.Size.Width, Me._pb1rect.Size.Height)
            Dim _graphics As Graphics = Graphics.FromImage(_fresh_bitmap)
            _graphics.FillRectangle(New SolidBrush(Color.Black), 0, 0, Me.Width, Me.Height)
            _graphics.DrawImageUnscaled(_fresh_bitmap, 0, 0)

            pb1.Image = _fresh_bitmap
            pb1.Top = 0

        End If


        'stop scrolling if a_Stop is requested
        If rqchord.action = lorvitroComm_Chord.eChordAction.a_Stop Then Timer_Scroll.Enabled = False : n_stoppedat = Now


        'draw
        If rqchord.action And lorvitroComm_Chord.eChordAction.a_Load Then

            '[scalar for solid chord] + 2 seconds added for premargine and postmargin. interpretation change
            _length = rqchord.Length + 2D

            'tries to draw in picturebox only works once - doogh!
            Me.logit("pb init width:" & pb1.Width.ToString & " height:" & pb1.Height.ToString)
            Me.logit("length:" & rqchord.Length.ToString)

            'entry and chord
            Dim textfont As Font = New Font("Courier New", 14, FontStyle.Regular)
            Dim textfont2 As Font = New Font("Courier New", 10, FontStyle.Regular)
            Dim chordfont As Font = New Font("Courier New", 16, FontStyle.Regular)
            ' Height gives 20 px per row and four rows per second for _length seconds. Example:
            ' Length 10 gives _length 12, so 12*4*20 = 960 px. Pre is at y 0, the 41
            ' quarter-second rows run from 20 to 820, and Post is at 840.
            Dim _bitmap As New Bitmap(400, CInt(_length * 4 * 20))
            Dim _graphics As Graphics = Graphics.FromImage(_bitmap)
            _graphics.FillRectangle(New SolidBrush(Color.Black), 0, 0, Me.Width, Me.Height)
            _graphics.DrawImageUnscaled(_bitmap, 0, 0)

            'print pre
            Dim _currenty As Decimal = 0
            Dim _chord As String
            Dim _entry As String
            ' The entry keyed -2 supplies the Pre row.
            If rqchord.Entries.ContainsKey(-2D) Then
                With rqchord.Entries.Item(-2D)
                    _entry = .Notes
                    _chord = .Chord
                End With
            Else
                _entry = ""
                _chord = ""
            End If
            ' Columns are the label at 0-100, the chord from 90 and the notes from 120-380, inside
            ' the 400 px bitmap. The 160 px layout height lets text run past its 20 px row.
            _graphics.DrawString("Pre", textfont, Brushes.DarkGray, New RectangleF(0, _currenty * 20, 100, 160))
            _graphics.DrawString(_chord, Font:=chordfont, Brush:=Brushes.Pink, layoutRectangle:=New RectangleF(90, _currenty * 20, 50, 160))
            _graphics.DrawString(_entry, Font:=textfont2, Brush:=Brushes.LightGreen, layoutRectangle:=New RectangleF(120, _currenty * 20, 260, 160))


            'print to end
            'save separate- better and more control
            Dim _second As Decimal = rqchord.Length
            ' Decimal keeps the 0.25 steps exact, so ContainsKey matches keys such as 1.75.
            ' Entries at other offsets, or beyond Length, are never drawn. Length itself gets a
            ' row only when it is a multiple of 0.25.
            For x As Decimal = 0D To _second Step 0.25D
                _currenty = _currenty + 1
                If rqchord.Entries.ContainsKey(x) Then
                    With rqchord.Entries.Item(x)
                        _entry = .Notes
                        _chord = .Chord
                    End With
                Else
                    _entry = ""
                    _chord = ""
                End If
                _graphics.DrawString(Format(x, "000.00"), Font:=textfont, Brush:=Brushes.DarkGray, layoutRectangle:=New RectangleF(0, _currenty * 20, 100, 160))

                _graphics.DrawString(_chord, Font:=chordfont, Brush:=Brushes.Pink, layoutRectangle:=New RectangleF(90, _currenty * 20, 50, 160))
                _graphics.DrawString(_entry, Font:=textfont2, Brush:=Brushes.LightGreen, layoutRectangle:=New RectangleF(120, _currenty * 20, 260, 160))
                Me.logit("writing " & x.ToString & " at " & (_currenty * 4 * 20).ToString)
            Next

            'print post
            _currenty = _currenty + 1
            ' The entry keyed 32768 supplies the Post row.
            If rqchord.Entries.ContainsKey(32768D) Then
                With rqchord.Entries.Item(32768D)
                    _entry = .Notes
                    _chord = .Chord
                End With
            Else
                _entry = ""
                _chord = ""
            End If
            _graphics.DrawString("Post", Font:=textfont, Brush:=Brushes.DarkGray, layoutRectangle:=New RectangleF(0, _currenty * 20, 100, 160))

            _graphics.DrawString(_chord, Font:=chordfont, Brush:=Brushes.Pink, layoutRectangle:=New RectangleF(90, _currenty * 20, 50, 160))
            _graphics.DrawString(_entry, Font:=textfont2, Brush:=Brushes.LightGreen, layoutRectangle:=New RectangleF(120, _currenty * 20, 260, 160))

            pb1.Image = _bitmap

            Me.logit("pb end width:" & pb1.Width.ToString & " height:" & pb1.Height.ToString)
        End If


        'scrolling is a timed repetitive task so it needs its own task
        If (rqchord.action And lorvitroComm_Chord.eChordAction.a_Play) Or (rqchord.action And lorvitroComm_Chord.eChordAction.a_Restart) Then Scroll(True)

        '-------------------------------------------------------
        '   its been at least a second since we left draw 
        '-------------------------------------------------------
        If rqchord.action = lorvitroComm_Chord.eChordAction.a_Resume Then n_endtime = n_endtime.Add(Now - n_stoppedat) : Timer_Scroll.Enabled = True

    End Sub

    Dim n_endtime As Date 'end of scroll action as indicate by rqchord
    Dim n_stoppedat As Date 'when a_Stop stopped the scroll
    Dim n_picmax As Integer 'picture length less picture box length
    Dim n_start As Integer 'last location bottom of picture box was associated with
    Dim n_rate As Integer '# distance (pixels) & # ticks - always zero if no ticks remain
    Dim n_currentpic As Integer 'location of bottom of picture box wrt picbox

    ''' <summary>
    ''' Moves pb1 up so the bitmap slides past at a steady speed and stops at n_endtime. Each tick
    ''' first places pb1 using the step worked out on the previous tick. It then takes that step off
    ''' the remaining distance n_start and spreads what is left over the ticks still to come
    ''' (milliseconds left / 25 ms interval), so a late tick is made up by later ones. Example: a
    ''' 960 px image in a 386 px box gives n_picmax 574; over 12 s that is 480 ticks, about 1.2 px
    ''' per tick. n_rate is Integer, so each step is rounded to whole pixels, and n_start only
    ''' shrinks by the rounded step, so the leftover is picked up on later ticks.
    ''' </summary>
    Private Sub Scroll(ByVal init As Boolean)
        If init Then
            ' _length is set only by a draw, so a scroll with no draw before it reuses the last
            ' length. It includes the 2 extra seconds for the Pre and Post rows.
            n_endtime = Now().AddSeconds(_length) 'possible change 10/19 (was .05)
            n_currentpic = 0
            ' pb1.Image must already be set by a clear or draw request, or this line throws. The
            ' value is negative when the image is shorter than the box, and the picture then moves
            ' down instead of up.
            n_picmax = pb1.Image.Height - Me._pb1rect.Size.Height
            n_start = n_picmax
            n_rate = 0
            Timer_Scroll.Enabled = True
        End If

        '-----------------------------------------
        '   we are done scrolling
        '-----------------------------------------
        If Now >= n_endtime Then
            Me.logit("timer off")
            Timer_Scroll.Enabled = False
            Exit Sub '--\/
        End If

        '-----------------------------------------------
        '   scroll (proper locations at thread time)
        '-----------------------------------------------
        pb1.Invoke(Sub()
                                 ' Update UI elements safely
                                 pb1.Top = -n_currentpic
                                 ' Repaints now instead of waiting for a later paint, so each step
                                 ' shows on its own tick.
                                 pb1.Update()
                             End Sub)

        '-----------------------------------------------
        '   change rate so to end at constant speed
        '-----------------------------------------------
        ' remains
        n_start = n_start - n_rate

        ' time remains
        Dim t_remains As Decimal = (n_endtime - Now()).TotalMilliseconds / Timer_Scroll.Interval

        ' rate
        n_rate = n_start / t_remains

        ' location
        n_currentpic = n_currentpic + n_rate

    End Sub
    Private Sub Timer_Scroll_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_Scroll.Tick
        Scroll(False)
    End Sub

#End Region

End Class
