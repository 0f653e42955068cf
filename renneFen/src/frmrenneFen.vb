Imports System.Runtime.InteropServices
Imports System.Text
Imports ixdevio
Imports ixdevio.lorvitroComm_Log
Imports ixdevio.WinEnviron

Friend Class frmrenneFen

    Private Const WM_SETREDRAW As Integer = &HB
    Private Const EM_LINESCROLL As Integer = &HB6
    Private Const SB_VERT As Integer = 1
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Function ShowScrollBar Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal wBar As Integer, ByVal bShow As Boolean) As Boolean

    Private Const APILOGMAXLEN As Integer = 122
    Private _Any As Boolean
    Private _clearTimestampFilter As Date = Nothing
    Private _config As rqConfig
    Private _console As Console
    Private _containserror As Boolean
    Private _containsverbose As Boolean
    Private _inspecting As Boolean = False
    Private _isDraggingSelection As Boolean = False
    Private ReadOnly _lineIndexToMessageMap As New List(Of lorvitroMessage)
    ''' <summary>
    ''' Holds every received message up to 10000. The counts and Truncated appear in the status
    ''' output.
    ''' </summary>
    Private _messages As New lorvitroStack("renneFen") With {.MaxSize = 10000}
    Private _originalsize As Size = Nothing
    Private _pause As Boolean = False
    Private _ready As Boolean = False
    Private _selectionEndMsgIndex As Integer = -1       ' Stores the actual index in the currently filtered list (_messages.Messages(False))
    Private _selectionStartMsgIndex As Integer = -1     ' Stores the actual index in the currently filtered list (_messages.Messages(False))
    ''' <summary>
    ''' Starts with the low five bits set. The filter buttons subtract and add one severity each, so
    ''' this stays a valid bit set only while each button's Static state matches whether its bit is
    ''' present.
    ''' </summary>
    Private _severityfilter As lorvitroMessage.eSeverity = 31

    Private Sub Buttone_Click(sender As Object, e As EventArgs) Handles ButtonE.Click
        [Exit]()
    End Sub
    Private Sub Buttonhelp_Click(sender As Object, e As EventArgs) Handles Buttonhelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.TroubleShooting)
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
        djslcomm_log.SetVerboseButtonState(CType(sender, Button), True)
    End Sub
    Private Sub Common_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Control AndAlso e.KeyCode = Keys.V Then
            Service_Command_ControlMode()
        End If
    End Sub
    Private Sub applog_KeyDown(sender As Object, e As KeyEventArgs) Handles applog.KeyDown
        If e.Control AndAlso e.KeyCode = Keys.C Then
            ' Selections here are message ranges, not text. The box's own text selection is reset
            ' on every rebuild.
            If applog.SelectionLength = 0 Then
                ' Prevent the default copy behavior (which copies nothing)
                e.SuppressKeyPress = True
                CopyAllInScopeToClipboard()
            End If
        End If
    End Sub
    Private Sub applog_MouseDown(sender As Object, e As MouseEventArgs) Handles applog.MouseDown
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Return
        End If

        ' 1. Get the character index from the mouse position, then the visual line number
        Dim charIndex As Integer = applog.GetCharIndexFromPosition(e.Location)
        Dim clickedVisualLineIndex As Integer = applog.GetLineFromCharIndex(charIndex)

        ' 2. Use the reliable line-to-message map to get the correct message object
        If clickedVisualLineIndex >= 0 AndAlso clickedVisualLineIndex < _lineIndexToMessageMap.Count Then

            ' This is the message object the user actually clicked on, regardless of wrapping.
            Dim selectedMessageObject As lorvitroMessage = _lineIndexToMessageMap(clickedVisualLineIndex)

            ' 3. Find this message's true index in the current filtered list to use as an anchor for range selection
            Dim filteredMessages = _messages.Messages(False).Where(Function(m) appLog_Message(m)).ToList()
            ' Gives -1 when the message is not in the current filtered list, which leaves no
            ' selection.
            Dim messageActualIndex As Integer = filteredMessages.IndexOf(selectedMessageObject)

            ' 4. Set the selection range start and end based on the message index
            _selectionStartMsgIndex = messageActualIndex
            _selectionEndMsgIndex = messageActualIndex

            _isDraggingSelection = True
        End If
    End Sub
    Private Sub applog_MouseMove(sender As Object, e As MouseEventArgs) Handles applog.MouseMove
        If _isDraggingSelection AndAlso e.Button = System.Windows.Forms.MouseButtons.Left Then
            Dim scrolled As Boolean = False

            ' --- Auto-scrolling logic ---
            If e.Y > applog.Height Then
                ' With the cursor below or above the box, the view scrolls one message per
                ' mouse-move event. The upper limit is the scrollbar's highest reachable Value.
                If vscrollLog.Enabled AndAlso vscrollLog.Value < vscrollLog.Maximum - vscrollLog.LargeChange + 1 Then
                    vscrollLog.Value += 1
                    scrolled = True
                End If
            ElseIf e.Y < 0 Then
                If vscrollLog.Enabled AndAlso vscrollLog.Value > vscrollLog.Minimum Then
                    vscrollLog.Value -= 1
                    scrolled = True
                End If
            End If

            ' --- Hit-testing logic to find the message under the cursor ---
            Dim charIndex As Integer = applog.GetCharIndexFromPosition(e.Location)
            Dim clickedVisualLineIndex As Integer = applog.GetLineFromCharIndex(charIndex)

            If clickedVisualLineIndex >= 0 AndAlso clickedVisualLineIndex < _lineIndexToMessageMap.Count Then
                Dim selectedMessageObject As lorvitroMessage = _lineIndexToMessageMap(clickedVisualLineIndex)
                Dim filteredMessages = _messages.Messages(False).Where(Function(m) appLog_Message(m)).ToList()
                Dim messageActualIndex As Integer = filteredMessages.IndexOf(selectedMessageObject)
                ' Keeps the last valid end while the cursor is over a line that maps to no
                ' filtered message.
                If messageActualIndex >= 0 Then
                    _selectionEndMsgIndex = messageActualIndex
                End If
            End If
            ' --- END HIT-TESTING ---

            ' Redraw only if the selection range changes or if we scrolled
            If scrolled OrElse _selectionEndMsgIndex <> _selectionStartMsgIndex Then
                UpdateScrollButtonState()
                UpdateVirtualLog()
            End If
        End If
    End Sub
    Private Sub applog_MouseUp(sender As Object, e As MouseEventArgs) Handles applog.MouseUp
        If e.Button = MouseButtons.Left Then
            _isDraggingSelection = False
        End If
    End Sub
    ''' <summary>
    ''' Copies the selected range, or every filtered message when nothing is selected, in full
    ''' format (time, source, text). Failures, including a busy clipboard, are logged rather than thrown.
    ''' </summary>
    Private Sub CopyAllInScopeToClipboard()
        Try
            ' Always get the current filtered list from the main store
            Dim filteredMessages = _messages.Messages(False).Where(Function(m) appLog_Message(m)).ToList()

            If filteredMessages.Count = 0 Then
                Return
            End If

            ' --- Determine the range to copy ---
            Dim startIndex As Integer = 0
            Dim endIndex As Integer = filteredMessages.Count - 1

            ' If a selection exists, use it. The indices stored are actual indices
            ' into the filtered list, making the selection robust against scrolling.
            If _selectionStartMsgIndex >= 0 AndAlso _selectionEndMsgIndex >= 0 Then
                startIndex = Math.Min(_selectionStartMsgIndex, _selectionEndMsgIndex)
                endIndex = Math.Max(_selectionStartMsgIndex, _selectionEndMsgIndex)
            End If

            ' --- Build the string ---
            Dim sb As New StringBuilder
            For i = startIndex To endIndex
                sb.AppendLine(filteredMessages(i).Message(lorvitroMessage.eMessageFormat.mfFull))
            Next

            Clipboard.SetText(sb.ToString())

            Logit($"Success: Copied {(endIndex - startIndex + 1).ToString} log messages to clipboard.", lorvitroMessage.eSeverity.msInfo)

        Catch ex As Exception
            Logit($"Failed copying logs to clipboard: {ex.Message}", lorvitroMessage.eSeverity.msError)
        End Try
    End Sub
    Private Sub MenuCopyAll_Click(sender As Object, e As EventArgs)
        CopyAllInScopeToClipboard()
    End Sub
    ' Inter-Comm_Log object variables and constants
    Private WithEvents djslcomm_log As lorvitroComm_Log
    Private Sub comm_error(message As ixdevio.lorvitroMessages.lorvitroMessage)
        Logit("comm error: " & message.Content.Text, lorvitroMessage.eSeverity.msError)
    End Sub
    Private Sub comm_Init(Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.dmNormal,
                   Optional realtime As Boolean = False)
        djslcomm_log = New lorvitroComm_Log(diagmode, realtime)
        djslcomm_log.Initialize()
    End Sub
    ''' <summary>
    ''' The comm raises its errors and its other messages together, as one stack.
    ''' </summary>
    Private Sub comm_Message(stack As ixdevio.lorvitroMessages) Handles djslcomm_log.Messages
        For Each message In stack
            If message.Route.Severity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError Then comm_error(message) Else Service_Message(ToMessage(message))
        Next
    End Sub
    ''' <summary>
    ''' The comm classes carry ixdevio.lorvitroMessages.lorvitroMessage; the viewer keeps lorvitroMessage.
    ''' Verbose and Trace types take those severities, the rest map msError/msWarn/msInfo (0, 1, 2)
    ''' to 1, 2, 4. Separators and titles keep their log text, a flower box its title.
    ''' </summary>
    Private Function ToMessage(m As ixdevio.lorvitroMessages.lorvitroMessage) As lorvitroMessage
        Dim severity As lorvitroMessage.eSeverity = If(m.Route.MessageType = ixdevio.lorvitroMessages.lorvitroMessage.eMessageType.Trace, lorvitroMessage.eSeverity.msTrace,
            If(m.Route.MessageType = ixdevio.lorvitroMessages.lorvitroMessage.eMessageType.Verbose, lorvitroMessage.eSeverity.msVerbose, CType(1 << m.Route.Severity, lorvitroMessage.eSeverity)))
        Return New lorvitroMessage(If(m.AsFlowerBox, m.Content.Title, m.Content.ToFormat(ixdevio.lorvitroMessages.lorvitroMessage.ePresentationFormat.pfLog)), m.Origin.Source, m.Origin.Procedure, severity) With {
            .AsFlowerBox = m.AsFlowerBox,
            .Application = My.Application.Info.AssemblyName,
            .TimeStampString = m.Content.TimeStamp.ToString("yyyy-MM-dd HH:mm:ss.fff"),
            .Chain = m.Origin.Chain.Select(Function(c) New lorvitroMsgChain(c.Source, c.Procedure)).ToList()}
    End Function
    Private Sub comm_NoClients() Handles djslcomm_log.NoClients
        Logit("no clients")
        Me.Close()
    End Sub
    Private Sub comm_Term()
        If djslcomm_log IsNot Nothing Then
            Logit("shutting down server comm")
            ' Server status lines are copied into the log before the link closes, so a save at
            ' close still includes them.
            For Each m In djslcomm_log.Status
                Logit(m.Content.ToFormat(ixdevio.lorvitroMessages.lorvitroMessage.ePresentationFormat.pfLog))
            Next
            djslcomm_log.Close()
            djslcomm_log = Nothing
        End If
    End Sub
    Private Sub comm_command_request(cmd As lorvitroComm.rqCommand, senderName As String) Handles djslcomm_log.comm_command_request
        Dim respText As String = ""
        ' Empty text means no reply. SendResponse replies only when text is set, and only after
        ' the command has run.
        If cmd.RespReq Then respText = "request command " & cmd.Command.ToString & " received"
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
                Logit("unsupported standard command received from:" & senderName,
                      lorvitroMessage.eSeverity.msWarn)
                Logit("unsupported command:" & cmd.Command.ToString,
                      lorvitroMessage.eSeverity.msWarn)
        End Select
        SendResponse(respText, senderName)
    End Sub
    Private Sub comm_config_request(config As rqConfig, senderName As String) Handles djslcomm_log.comm_config_request
        config.RequestSource = senderName
        Service_Config(config)
        Dim respText As String = If(config.RespReq, "rqconfig received", "")
        SendResponse(respText, senderName)
    End Sub
    Private Sub comm_message_request(msg As rqMessage, senderName As String) Handles djslcomm_log.comm_message_request
        If msg.Message IsNot Nothing Then
            ' The Application is replaced by the sender's link name, so the source filter matches
            ' on who sent the message. An rqMessage asks for no response.
            Dim message As lorvitroMessage = ToMessage(msg.Message)
            message.Application = senderName
            Service_Message(message)
        End If
    End Sub
    Private Sub SendResponse(responseText As String, senderName As String)
        If Not String.IsNullOrEmpty(responseText) AndAlso djslcomm_log IsNot Nothing Then
            Logit("response requested from:" & senderName)
            djslcomm_log.Respond_Message(New lorvitroComm.rsMessage(responseText), senderName)
        End If
    End Sub

    ' Possible lorvitroComm_Log commands received via the Interface
    Private Sub Service_Command_ControlMode()

        Logit("controlmode enabled")
        With ButtonE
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

        ' False, so entering control mode sends no activate response.
        Service_Command_Reposition(False)

    End Sub
    Private Sub Service_Command_Exit()

        [Exit]()

    End Sub
    Private Sub Service_Command_Minimize()

        Me.WindowState = FormWindowState.Minimized

    End Sub
    Private Sub Service_Command_Ready()

        Logit("before ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")

        ButtonH.Hide()
        ButtonM.Hide()
        ButtonE.Hide()
        Buttons.Hide()
        Buttonv.Hide()
        Buttonhelp.Hide()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Text = ""

        Service_Command_Ready_special()

        Logit("after ready: position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")")
    End Sub
    Private Sub Service_Command_Reposition(Optional notify As Boolean = True)
        ButtonH.Show()
        ButtonH.BringToFront()
        ButtonM.Show()
        ButtonM.BringToFront()
        Buttonhelp.Show()
        Buttonhelp.BringToFront()

        Me.WindowState = FormWindowState.Normal
        Me.FormBorderStyle = FormBorderStyle.Sizable

        Me.Size = _originalsize
        Me.Text = My.Application.Info.AssemblyName
        Me.Top = SystemInformation.WorkingArea.Top
        Me.Left = SystemInformation.WorkingArea.Left

        Service_Command_Reposition_special()

        If notify Then
            Logit("responding with activate")
            ' The activate reply carries the window text, which is the assembly name at this
            ' point.
            djslcomm_log.Respond_Command_Activate(Text, "")
        End If
    End Sub
    Private Sub Service_Command_Status()
        ' log status information
        Logit("--Status--", , True)

        Dim s As New lorvitroStack
        s.PushStatus("version", My.Application.Info.Version.ToString, 21)
        s.PushStatus("build", My.Resources.BuildData.Replace(vbCr, "").Replace(vbLf, "").Trim, 21)
        s.PushStatus("form", "position(" & Me.Location.ToString & ") current size(" & Me.Size.ToString & ")", 21)
        s.PushStatus("runtime", "framework description: " & System.Runtime.InteropServices.RuntimeInformation.FrameworkDescription, 21)

        Service_Command_Status_special(s)

        For Each m In s.Messages(False)
            Logit(m.Message(lorvitroMessage.eMessageFormat.mfMessage))
        Next
    End Sub
    Private Sub [Exit]()
        Logit("exit")
        Me.Close()
    End Sub
    Private Sub Service_Command_Ready_special()

    End Sub
    Private Sub Service_Command_Reposition_special()

    End Sub
    Private Sub Service_Command_Status_special(stack As lorvitroStack)

        stack.PushSep("messages", lorvitroStack.eSepType.min)
        stack.PushStatus("total messages", _messages.AddCount.ToString(), 21)
        stack.PushStatus("current size", _messages.QueuedCount.ToString, 21)
        stack.PushStatus("max size", _messages.MaxSize.ToString, 21)
        stack.PushStatus("truncated", _messages.Truncated.ToString, 21)

        stack.Push(_config.Status.All.Select(AddressOf ToMessage).ToList(), lorvitroMessage.eSeverity.msInfo)

        stack.Push(djslcomm_log.Status.All.Select(AddressOf ToMessage).ToList(), lorvitroMessage.eSeverity.msInfo)

    End Sub
    Private Sub AppendPrefixColumns(msg As lorvitroMessage, isSelected As Boolean)

        ' --- Part 1: The Fixed-Width Prefix ---
        ' Source name (18 chars, left-aligned)
        Dim sourceStr As String = (If(msg.Application, "")).PadRight(18)
        applog.SelectionColor = If(isSelected, SystemColors.HighlightText, Color.White)
        applog.SelectionBackColor = If(isSelected, SystemColors.Highlight, Color.Black)
        applog.AppendText(Format(msg.TimeStamp, "HH:mm:ss.fff") & " " & sourceStr & " " & msg.MessageAttr.mchar & " ")

    End Sub
    Private _redrawQueued As Boolean
    Private Sub AppLog_Add(message As lorvitroMessage)

        ' Only triggers a full redraw, since the message is already in _messages. While paused
        ' nothing redraws, so the view stays put. One redraw is queued behind the messages already
        ' waiting, so a busy client's burst costs one rebuild, not one each.
        If Not _pause AndAlso Not _redrawQueued Then
            _redrawQueued = True
            BeginInvoke(Sub()
                            _redrawQueued = False
                            UpdateVirtualLog()
                        End Sub)
        End If

    End Sub
    Private Sub applog_append(msg As lorvitroMessage, isSelected As Boolean)
        Try
            ' refresh ref variable so .Text works properly
            Dim alog = applog
            If msg.AsFlowerBox Then

                Dim msgText = ""
                Dim msgStr As String = msg.Message(lorvitroMessage.eMessageFormat.mfMessage)
                Dim msgLen As Integer = msgStr.Length

                Dim multiplier As Integer = 3
                If msgLen > 12 Then multiplier = 2

                ' The border is made of "* " pairs: three per body character up to 12 characters,
                ' two beyond that. A 10-character body gives 30 pairs, which is 60 characters.
                Dim flower As String = String.Join("", Enumerable.Repeat("* ", msgLen * multiplier))
                Dim padlen As Integer = (flower.Length - msgLen) \ 2 - 1

                ' For even lengths the padding lines the closing star up with the last star of the
                ' border. Length 10 gives padlen 24, so 25 + 10 + 24 = 59 characters, ending under
                ' the border's last star.
                If msgLen Mod 2 = 0 Then
                    msgText = "*".PadRight(padlen + 1) & msgStr & "*".PadLeft(padlen)
                Else
                    msgText = "*".PadRight(padlen) & msgStr & "*".PadLeft(padlen)
                End If

                AppendPrefixColumns(msg, isSelected)
                alog.SelectionColor = If(isSelected, SystemColors.HighlightText, msg.MessageAttr.fcol)
                alog.SelectionBackColor = If(isSelected, SystemColors.Highlight, msg.MessageAttr.bcol)
                ' Each appended text line needs exactly one map entry, added in the same order. A
                ' flower box takes three.
                _lineIndexToMessageMap.Add(msg)
                alog.AppendText(flower & Environment.NewLine)

                AppendPrefixColumns(msg, isSelected)
                alog.SelectionColor = If(isSelected, SystemColors.HighlightText, msg.MessageAttr.fcol)
                alog.SelectionBackColor = If(isSelected, SystemColors.Highlight, msg.MessageAttr.bcol)
                _lineIndexToMessageMap.Add(msg)
                alog.AppendText(msgText & Environment.NewLine)

                AppendPrefixColumns(msg, isSelected)
                alog.SelectionColor = If(isSelected, SystemColors.HighlightText, msg.MessageAttr.fcol)
                alog.SelectionBackColor = If(isSelected, SystemColors.Highlight, msg.MessageAttr.bcol)
                _lineIndexToMessageMap.Add(msg)
                alog.AppendText(flower & Environment.NewLine)

            Else

                Dim hasextracontent = Me.HasExtraContent(msg)
                Dim displayText As String = If(msg.Message(lorvitroMessage.eMessageFormat.mfMessage), "")
                ' Every message shows on one line, as each line has one map entry. Messages with
                ' extra content are cut to APILOGMAXLEN: a 200-character body shows as 122
                ' characters plus "...", and a double-click opens the full message.
                displayText = displayText.Replace(vbCr, " ").Replace(vbLf, " ")
                If hasextracontent Then
                    If displayText.Length > APILOGMAXLEN Then
                        displayText = displayText.Substring(0, APILOGMAXLEN) & "..."
                    End If
                End If

                _lineIndexToMessageMap.Add(msg)

                AppendPrefixColumns(msg, isSelected)
                alog.SelectionColor = If(isSelected, SystemColors.HighlightText, msg.MessageAttr.fcol)
                alog.SelectionBackColor = If(isSelected, SystemColors.Highlight, msg.MessageAttr.bcol)
                alog.AppendText(displayText & Environment.NewLine)

            End If

            alog = Nothing

        Catch ex As Exception
            MessageBox.Show($"Exception caught in applog_append: {Environment.NewLine}{ex.ToString()}",
                            "Diagnostics Error")
        End Try
    End Sub
    ''' <summary>
    ''' Decides whether a message is in the filtered list; every selection index and the scrollbar
    ''' range are positions in that list. It reads the filter box text on each call.
    ''' </summary>
    Private Function appLog_Message(message As lorvitroMessage) As Boolean

        ' skip messages from before the last clear
        If message.TimeStamp < _clearTimestampFilter Then Return False

        ' 1. Get filter values from the UI
        Dim filterText As String = TextBoxFilter.Text.Trim()

        ' If filter is empty or wildcard, pass through messages matching current severity filter
        If String.IsNullOrEmpty(filterText) OrElse filterText = "*" Then
            ' HasFlag is true only when every bit of the message severity is in the filter.
            Return _severityfilter.HasFlag(message.Severity)
        End If

        ' --- Wildcard Filter Logic ---
        Dim filterMatch As Boolean = False
        Dim sourceName As String = If(message.Source, "")
        Dim appName As String = If(message.Application, "")

        ' The star is special only at the end. "abc*" matches a Source or Application that starts
        ' with "abc" in any case, "abc" matches either one containing it, and a star anywhere else
        ' is matched literally.
        If filterText.EndsWith("*") Then
            ' Case 1: Simple "starts-with" wildcard filter (e.g., "djs*")
            Dim prefix As String = filterText.Substring(0, filterText.Length - 1)
            If sourceName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) OrElse
               appName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                filterMatch = True
            End If
        Else
            ' Case 2: Simple "contains" filter (no wildcard at the end)
            If sourceName.IndexOf(filterText, StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               appName.IndexOf(filterText, StringComparison.OrdinalIgnoreCase) >= 0 Then
                filterMatch = True
            End If
        End If

        ' --- End Wildcard Filter Logic ---

        ' Both severity and text filters must match
        Return _severityfilter.HasFlag(message.Severity) AndAlso filterMatch
    End Function
    ''' <summary>
    ''' Runs after MouseUp. A press without a drag leaves start equal to end, so only a dragged
    ''' range of two or more messages survives the click.
    ''' </summary>
    Private Sub applog_MouseClick(sender As Object, e As MouseEventArgs) Handles applog.MouseClick
        ' This event only handles left single-clicks.
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Return
        End If

        ' SINGLE-CLICK (no range was defined on MouseDown): deselect all.
        If _selectionStartMsgIndex = _selectionEndMsgIndex Then
            ' When selection is a single point, it might be an empty space click.
            ' If MouseDown didn't find a message, the indices will be -1.
            ' A single click is treated as a deselection.
            _selectionStartMsgIndex = -1
            _selectionEndMsgIndex = -1
            UpdateVirtualLog()
        End If
    End Sub
    Private Sub applog_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles applog.MouseDoubleClick

        ' Prevent re-entry while inspecting
        If _inspecting Then Exit Sub
        _inspecting = True

        Try
            Dim charIndex As Integer = applog.GetCharIndexFromPosition(e.Location)
            Dim lineIndex As Integer = applog.GetLineFromCharIndex(charIndex)

            ' Use our robust map to get the message object
            If lineIndex >= 0 AndAlso lineIndex < _lineIndexToMessageMap.Count Then

                Dim msg = _lineIndexToMessageMap(lineIndex)

                ' Pauses so the page stays put under the dialog. It stays paused afterwards until
                ' the user resumes.
                _pause = True
                ButtonPause.Text = "Resume"
                ButtonPause.BackColor = Color.LightPink
                ButtonPause.ForeColor = Color.Black

                Using frm As New frmLogDetail(msg)
                    frm.ShowDialog(Me)
                End Using

                UpdateScrollButtonState()
            End If

        Finally
            _inspecting = False
        End Try

    End Sub
    Private Sub applog_MouseWheel(sender As Object, e As MouseEventArgs) Handles applog.MouseWheel

        Dim mouseEventArgs As HandledMouseEventArgs = TryCast(e, HandledMouseEventArgs)
        If mouseEventArgs IsNot Nothing Then
            ' Handled stops the box from scrolling its own text, which holds only the visible
            ' page.
            mouseEventArgs.Handled = True
        End If

        If vscrollLog Is Nothing OrElse vscrollLog.Enabled = False Then
            Exit Sub
        End If

        ' Determine how many lines to scroll.
        ' Delta is a multiple of 120 (typically)
        Dim delta As Integer = e.Delta \ 120
        ' One message per notch of 120, so a delta of 240 moves two messages up. Partial notches
        ' from fine-grained wheels round toward zero and are dropped.
        If delta = 0 Then Return

        ' Calculate new scroll position based on number of lines to scroll
        ' Negative delta means scrolling down (increasing value)
        Dim newValue As Integer = vscrollLog.Value - delta

        ' Clamp the value to valid range
        Dim maxScroll As Integer = Math.Max(0, vscrollLog.Maximum - vscrollLog.LargeChange + 1)
        ' The highest reachable Value is Maximum - LargeChange + 1, so 100 messages with a 23-line
        ' page give 78.
        If newValue < vscrollLog.Minimum Then newValue = vscrollLog.Minimum
        If newValue > maxScroll Then newValue = maxScroll

        ' Update the scrollbar value and refresh the display
        If vscrollLog.Value <> newValue Then
            vscrollLog.Value = newValue
            UpdateScrollButtonState()
            UpdateVirtualLog()
        End If

    End Sub
    ''' <summary>
    ''' Called when a filter changes. The selection is reset, as its positions are in the old
    ''' filtered list.
    ''' </summary>
    Private Sub applog_Refresh()
        _selectionStartMsgIndex = -1
        _selectionEndMsgIndex = -1
        UpdateVirtualLog()
    End Sub
    Private Sub applog_VScroll(sender As Object, e As EventArgs) Handles applog.VScroll
        ' While paused, the button keeps showing Resume.
        If _pause Then Exit Sub

        If IsScrolledToBottom() Then
            ButtonPause.Text = "Pause"
            ButtonPause.BackColor = btnSave.BackColor
            ButtonPause.ForeColor = SystemColors.ControlText
        Else
            ButtonPause.Text = "Scroll"
            ButtonPause.BackColor = Color.LightYellow
            ButtonPause.ForeColor = Color.Black
        End If
    End Sub
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Save_Log()
    End Sub
    Private Sub Buttonclear_Click(sender As Object, e As EventArgs) Handles Buttonclear.Click
        ' Earlier messages are hidden by time, not deleted, so a save still includes them. The
        ' selection is reset because positions in the filtered list shift.
        _clearTimestampFilter = Date.Now
        _selectionStartMsgIndex = -1
        _selectionEndMsgIndex = -1
        applog.Clear()
        _containserror = False
        applog_Refresh()
    End Sub
    Private Sub ButtonEfilt_Click(sender As Object, e As EventArgs) Handles ButtonEfilt.Click
        ' True means the Error bit is currently in _severityfilter; it starts True to match the
        ' initial value. The I, V and W handlers follow the same rule for their own bits.
        Static state As Boolean = True
        Dim thisButton As Button = DirectCast(sender, Button)

        If state = True Then
            state = False
            thisButton.ForeColor = Color.White
            _severityfilter -= lorvitroMessage.eSeverity.msError
        Else
            state = True
            thisButton.ForeColor = Color.Black
            _severityfilter += lorvitroMessage.eSeverity.msError
        End If

        applog_Refresh()
    End Sub
    Private Sub ButtonIfilt_Click(sender As Object, e As EventArgs) Handles ButtonIfilt.Click
        Static state As Boolean = True
        Dim thisButton As Button = DirectCast(sender, Button)

        If state = True Then
            state = False
            thisButton.ForeColor = Color.White
            _severityfilter -= lorvitroMessage.eSeverity.msInfo
        Else
            state = True
            thisButton.ForeColor = Color.Black
            _severityfilter += lorvitroMessage.eSeverity.msInfo
        End If

        applog_Refresh()
    End Sub
    Private Sub ButtonPause_Click(sender As Object, e As EventArgs) Handles ButtonPause.Click
        ' "Scroll" jumps to the newest page without changing the pause state. Otherwise the button
        ' toggles pause, and resuming redraws to catch up.
        If ButtonPause.Text = "Scroll" Then
            If vscrollLog IsNot Nothing AndAlso vscrollLog.Enabled = True Then
                vscrollLog.Value = vscrollLog.Maximum - vscrollLog.LargeChange + 1
            End If
            UpdateScrollButtonState()
            UpdateVirtualLog()
        Else
            If _pause = True Then
                _pause = False
                ButtonPause.Text = "Pause"
                ButtonPause.BackColor = btnSave.BackColor
                ButtonPause.ForeColor = SystemColors.ControlText
                UpdateVirtualLog()
            Else
                _pause = True
                ButtonPause.Text = "Resume"
                ButtonPause.BackColor = Color.LightPink
                ButtonPause.ForeColor = Color.Black
            End If
        End If
    End Sub
    Private Sub ButtonVfilt_Click(sender As Object, e As EventArgs) Handles ButtonVfilt.Click
        Static state As Boolean = True
        Dim thisButton As Button = DirectCast(sender, Button)

        If state = True Then
            state = False
            thisButton.ForeColor = Color.White
            _severityfilter -= lorvitroMessage.eSeverity.msVerbose
        Else
            state = True
            thisButton.ForeColor = Color.Black
            _severityfilter += lorvitroMessage.eSeverity.msVerbose
        End If

        applog_Refresh()
    End Sub
    Private Sub ButtonWfilt_Click(sender As Object, e As EventArgs) Handles ButtonWfilt.Click
        Static state As Boolean = True
        Dim thisButton As Button = DirectCast(sender, Button)

        If state = True Then
            state = False
            thisButton.ForeColor = Color.White
            _severityfilter -= lorvitroMessage.eSeverity.msWarn
        Else
            state = True
            thisButton.ForeColor = Color.Black
            _severityfilter += lorvitroMessage.eSeverity.msWarn
        End If

        applog_Refresh()
    End Sub
    Private Function ContainsXML(message As lorvitroMessage) As Boolean
        If message Is Nothing OrElse
            String.IsNullOrEmpty(message.Message(lorvitroMessage.eMessageFormat.mfMessage)) Then
            Return False
        End If

        Return message.Message(lorvitroMessage.eMessageFormat.mfMessage).IndexOf("<?xml", StringComparison.OrdinalIgnoreCase) >= 0
    End Function
    Private Sub Display_ToWinConsole(message As lorvitroMessage)
        ' Send the message to the child console.
        ' We create the console wrapper lazily, only when the first message arrives.
        If (_console Is Nothing) Then
            _console = New Console("renneFen")
        End If

        _console.WriteLine(New Console.ConsoleMessage(message))

    End Sub
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Static guard so the comm shutdown, settings save and save prompt run only once. Any
        ' later close request is cancelled.
        Static flgClosed As Boolean
        Dim bsave As Boolean = False

        If flgClosed Then e.Cancel = True
        If flgClosed = False Then

            ' set state so form is not terminated again when close() is called
            flgClosed = True

            ' terminate the server
            comm_Term()

            My.Settings.FormPoint = Me.Location
            My.Settings.Save()

            ' determine if logs need to be saved
            With _config
                Dim result As DialogResult

                ' AndAlso binds tighter than OrElse. This prompts on Prompt_If_Error with an error, on
                ' Prompt_If_Any with any message, or on any verbose message whatever the save type.
                If .SaveType = eSaveType.Prompt_If_Error AndAlso _containserror OrElse
                   (.SaveType = eSaveType.Prompt_If_Any AndAlso _Any OrElse _containsverbose) Then
                    Using New clsCenteredMsgBox(Me)
                        result = MessageBox.Show("Save log contents?",
                                        My.Application.Info.ProductName,
                                        MessageBoxButtons.OKCancel)
                    End Using
                    If result = Windows.Forms.DialogResult.OK Then bsave = True
                ' These two cases save without asking.
                ElseIf .SaveType = eSaveType.Force_If_Error AndAlso _containserror OrElse
                       .SaveType = eSaveType.Force_If_Any AndAlso _Any Then
                    bsave = True
                End If

            End With

            ' save the log
            If bsave Then
                Save_Log()
            End If

            ' dispose the child console window if one was created
            If _console IsNot Nothing Then
                _console.Dispose()
                _console = Nothing
            End If

        End If

    End Sub
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Created before comm_Init, because incoming messages read _config.LogDest in
        ' Service_Message.
        _config = New rqConfig

        ' establish the comm link
        comm_Init(lorvitroComm.eDiagMode.dmNormal, realtime:=False)

        ' hide the built-in scrollbars of the log
        applog.ScrollBars = RichTextBoxScrollBars.None
        ' set the cursor to indicate a hand
        applog.Cursor = Cursors.Hand

        ' setup formatting
        applog.WordWrap = False
        Dim smenu As New ContextMenuStrip()
        Dim smenucopy, smenusave, smenuclear As ToolStripMenuItem
        smenucopy = New ToolStripMenuItem("Copy All Filtered Logs (Ctrl+C)", Nothing, AddressOf MenuCopyAll_Click)
        smenusave = New ToolStripMenuItem("Save Log to File...", Nothing, AddressOf btnSave_Click)
        smenuclear = New ToolStripMenuItem("Clear Screen", Nothing, AddressOf Buttonclear_Click)
        smenu.Items.AddRange({smenucopy, smenusave, New ToolStripSeparator(), smenuclear})
        applog.ContextMenuStrip = smenu
        If isWindows() Then ShowScrollBar(applog.Handle, SB_VERT, False)

        Form_Settings()

        Me.KeyPreview = True

        ' With no launching client the viewer runs on its own. The control buttons are shown, and
        ' the config sends everything to the display and asks before saving at close.
        If Not djslcomm_log.Client_Launched Then
            ' command to display the "controlmode"
            Service_Command_ControlMode()
            ' launch all messages by default
            _config = New rqConfig With {.LogDest = eLogDest.lForm,
                                        .SaveType = eSaveType.Prompt_If_Any,
                                        .Source = "local",
                                        .Speech = False,
                                        .RespReq = False}
        End If

        ' establish verbose button state based on diagmode
        djslcomm_log.SetVerboseButtonState(Me.Buttonv, False)

    End Sub
    Private Sub Form_Settings()

        Dim cw As New WinEnviron

        If Not My.Settings.FormPoint.IsEmpty Then
            Me.Location = cw.FormLocation(My.Settings.FormPoint, Me.Size)
        End If
        ' The size that Reposition restores.
        _originalsize = Me.Size
        Me.Location = New Point(0, 0)

    End Sub
    ''' <summary>
    ''' True for XML bodies, for a MessageText longer than APILOGMAXLEN, or for a non-empty Chain.
    ''' Flower boxes never count.
    ''' </summary>
    Private Function HasExtraContent(msg As lorvitroMessage) As Boolean
        ' THEORY (polymorphism): the answer to this logic should be
        ' answered by overriding this function in subclasses (types) of msgs
        ' that have more data.

        If msg Is Nothing Then Return False

        If msg.AsFlowerBox Then Return False

        Dim version As String = If(msg.MessageText, "")

        ' Determine if "extra content" exists (e.g., error details, sub-messages, etc.)
        Return ContainsXML(msg) OrElse
                    version.Length > APILOGMAXLEN OrElse
                    (msg.Chain IsNot Nothing AndAlso msg.Chain.Count > 0)

    End Function
    Private Function IsScrolledToBottom() As Boolean
        ' A disabled bar means everything fits. That counts as the bottom, so new messages keep
        ' being followed.
        If vscrollLog Is Nothing OrElse vscrollLog.Enabled = False Then Return True
        Return (vscrollLog.Value + vscrollLog.LargeChange) >= vscrollLog.Maximum
    End Function
    Private Sub Logit(imsg As String,
                Optional isev As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.msInfo,
                Optional asflowerbox As Boolean = False,
                Optional source As String = "",
                <System.Runtime.CompilerServices.CallerFilePath> Optional callerPath As String = "",
                <System.Runtime.CompilerServices.CallerMemberName> Optional callerMember As String = "")

        Dim resolvedSource As String = source

        If String.IsNullOrEmpty(resolvedSource) Then
            ' Without an explicit source, the caller's file name is used; for example, calls in
            ' this file give frmrenneFen.
            resolvedSource = System.IO.Path.GetFileNameWithoutExtension(callerPath)
        End If

        ' The viewer's own lines carry the assembly name as Application, so the source filter can
        ' select them.
        Dim msg As New lorvitroMessage(imsg, resolvedSource, callerMember, isev) With {
            .AsFlowerBox = asflowerbox,
            .Application = My.Application.Info.AssemblyName
        }

        Service_Message(msg)

    End Sub
    Private Sub Save_Log()
        Dim filespec As String = _messages.SaveAsCSV(clsMusicShow.MUSICSHOWLOGS & "log_" & Now().ToString("yyyyMMdd_HHmmss") & ".csv")
        MessageBox.Show("log saved to " & filespec, "Log Saved")
    End Sub
    ''' <summary>
    ''' Merges requests from all clients. The first non-empty Source stays, Speech can only be
    ''' turned on, LogDest flags accumulate and are never removed, and SaveType keeps the lowest
    ''' numeric value seen.
    ''' </summary>
    Private Sub Service_Config(rqconfig As rqConfig)

        Logit("config request received from source/packet: " & rqconfig.Source & "/" & rqconfig.RequestSource,
              lorvitroMessage.eSeverity.msInfo, , "Service_Config")

        ' Update the source only if not already set
        If _config.Source = "" Then
            _config.Source = rqconfig.Source
        End If

        ' Update speech only if requested
        If rqconfig.Speech Then
            Logit("config speech request received",
                  lorvitroMessage.eSeverity.msInfo, , "Service_Config")
            _config.Speech = rqconfig.Speech
        End If

        ' Log to current log set (set is what is supported)
        _config.LogDest = _config.LogDest Or rqconfig.LogDest

        ' The save type is set to always save whatever is or was previously requested
        ' (language is flexible here since Save type values are not ordinal)
        If rqconfig.SaveType < _config.SaveType Then _config.SaveType = rqconfig.SaveType

    End Sub
    Private Sub Service_Message(message As lorvitroMessage)
        ' Set for every message, including the viewer's own Logit lines, which also come through
        ' here.
        _Any = True
        ' check for verbose or error state
        With message
            Select Case .Severity
                Case lorvitroMessage.eSeverity.msError
                    _containserror = True
                Case lorvitroMessage.eSeverity.msVerbose, lorvitroMessage.eSeverity.msTrace
                    _containsverbose = True
            End Select
        End With

        ' acceptable syntax for adding to the stack
        _messages.Push(message)

        ' The message was stored above regardless of pause or filters, so it still appears later
        ' when the filters change or the view resumes. The checks here only decide whether to
        ' redraw now.
        If _config.LogDest.HasFlag(eLogDest.lForm) Then
            If appLog_Message(message) Then
                AppLog_Add(message)
            End If
        End If

    End Sub
    Private Sub TextBoxFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxFilter.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Return Then
            e.SuppressKeyPress = True
            Logit("apply filter:" & TextBoxFilter.Text)
            applog_Refresh()
        End If
    End Sub
    Private Sub TextBoxFilter_TextChanged(sender As Object, e As EventArgs) Handles TextBoxFilter.TextChanged
        applog_Refresh()
    End Sub
    Private Sub UpdateScrollButtonState()
        If Not IsScrolledToBottom() Then
            ButtonPause.Text = "Scroll"
            ButtonPause.BackColor = Color.LightYellow
            ButtonPause.ForeColor = Color.Black
            Return
        End If

        ' When at the bottom, set state based on whether pause is active.
        If _pause Then
            ButtonPause.Text = "Resume"
            ButtonPause.BackColor = Color.LightPink
            ButtonPause.ForeColor = Color.Black
        Else
            ButtonPause.Text = "Pause"
            ButtonPause.BackColor = btnSave.BackColor
            ButtonPause.ForeColor = SystemColors.ControlText
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the box from scratch with only the page of filtered messages at the scrollbar
    ''' position. The RichTextBox never holds more than one page, and vscrollLog, not the box, holds
    ''' the scroll state. Every rebuild refilters the whole stack.
    ''' </summary>
    Private Sub UpdateVirtualLog()
        If applog Is Nothing OrElse vscrollLog Is Nothing Then Exit Sub

        ' filter the messages and size the scrollbar
        Dim filteredMessages As List(Of lorvitroMessage) = _messages.Messages(False).Where(Function(m) appLog_Message(m)).ToList()
        ' Rows that fit in the box, less two as a margin, never below one. A client height of 350
        ' with a 14-pixel font gives 25 - 2 = 23 messages per page.
        Dim visibleLines As Integer = Math.Max(1, applog.ClientSize.Height \ applog.Font.Height - 2)
        ' Read before the scrollbar is resized. Once Maximum grows by the new message, Value +
        ' LargeChange would fall one short, and the view would stop following new lines.
        Dim isAtBottom As Boolean = IsScrolledToBottom()

        If filteredMessages.Count <= visibleLines Then
            vscrollLog.Enabled = False
            vscrollLog.Minimum = 0
            vscrollLog.Maximum = 0
            vscrollLog.Value = 0
        Else
            vscrollLog.Enabled = True
            vscrollLog.Minimum = 0
            ' Maximum is the message count and LargeChange is the page, so Value counts messages,
            ' not text lines. The bottom is Value = Count - visibleLines.
            vscrollLog.Maximum = filteredMessages.Count
            vscrollLog.LargeChange = visibleLines
            vscrollLog.SmallChange = 1
            ' While paused, the scrollbar range still grows but the position is not moved to the
            ' end.
            If Not _pause Then
                If isAtBottom Then vscrollLog.Value = Math.Max(0, filteredMessages.Count - visibleLines)
            End If
        End If

        ' Clamping to Count - visibleLines matters because the scrollbar can reach Maximum -
        ' LargeChange + 1, one past the last full page. With 100 messages and a 23-line page, the
        ' Scroll button sets Value to 78, but the slice still starts at 77, so the last page stays
        ' full.
        Dim startIdx As Integer = Math.Min(vscrollLog.Value, Math.Max(0, filteredMessages.Count - visibleLines))
        Dim visibleMessages As IEnumerable(Of lorvitroMessage) = filteredMessages.Skip(startIdx).Take(visibleLines)

        ' Redraw is off during the rebuild so the clear and the per-line appends don't flicker.
        ' The Finally turns it back on even if an append throws.
        If isWindows() Then SendMessage(applog.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
        Try
            ' Reset selection to a safe state before clearing
            applog.SelectionStart = 0
            applog.SelectionLength = 0

            applog.Clear()
            ' The map is rebuilt together with the text. Its index must equal the box's line
            ' index, which holds because WordWrap is off.
            _lineIndexToMessageMap.Clear()

            ' Counts from startIdx so that selection comparisons use positions in the whole
            ' filtered list, not in the page.
            Dim messageAbsoluteIndex As Integer = startIdx
            For Each msg In visibleMessages
                Dim isMessageSelected As Boolean = False
                If _selectionStartMsgIndex >= 0 AndAlso _selectionEndMsgIndex >= 0 Then
                    Dim minSelIdx As Integer = Math.Min(_selectionStartMsgIndex, _selectionEndMsgIndex)
                    Dim maxSelIdx As Integer = Math.Max(_selectionStartMsgIndex, _selectionEndMsgIndex)
                    If messageAbsoluteIndex >= minSelIdx AndAlso messageAbsoluteIndex <= maxSelIdx Then
                        isMessageSelected = True
                    End If
                End If
                applog_append(msg, isMessageSelected)
                messageAbsoluteIndex += 1
            Next

            If isWindows() Then SendMessage(applog.Handle, EM_LINESCROLL, IntPtr.Zero, New IntPtr(-1000))
            applog.SelectionStart = 0
            applog.SelectionLength = 0
        Finally
            ' Hidden again after every rebuild so that vscrollLog stays the only vertical bar.
            If isWindows() Then ShowScrollBar(applog.Handle, SB_VERT, False)
            If isWindows() Then SendMessage(applog.Handle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
            ' Re-enabling redraw does not repaint by itself, so the invalidate forces the new text
            ' to show.
            applog.Invalidate()
        End Try
    End Sub
    Private Sub vscrollLog_Scroll(sender As Object, e As ScrollEventArgs) Handles vscrollLog.Scroll
        ' Scroll fires before the bar updates Value, so Value is set here for UpdateVirtualLog to
        ' read the new position.
        vscrollLog.Value = e.NewValue
        UpdateScrollButtonState()
        UpdateVirtualLog()
    End Sub

End Class
