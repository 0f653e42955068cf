' Connects a form to the logging service and forwards messages to it. Construction registers under
' the assembly name, queues FlushStartupEvents on the form's thread, and then sends a logging
' configuration. The three Logit overloads stamp each message with the form's name and the calling
' member before calling Request_Msg. When the base class raises Messages with any error in it, the
' handler shows up to five errors, offers a CSV dump, and then shuts the form or the process down.
Imports System.Text
Imports ixdevio.lorvitroMessages
Imports ixdevio.lorvitroMessages.lorvitroMessage

Public Class lorvitroClient_Log
    Inherits lorvitroComm_Log

    Private _parentForm As Form

    Public Sub New(parentForm As Form, Optional clientSuffix As String = "", Optional diagmode As eDiagMode = eDiagMode.dmNormal,
                   Optional realtimelogging As Boolean = False,
                   Optional customConfig As rqConfig = Nothing)

        MyBase.New(diagmode, realtimelogging)

        _parentForm = parentForm
        InitializeClient(clientSuffix, customConfig)

    End Sub

    Private Sub InitializeClient(suffix As String, customConfig As rqConfig)
        Dim name = My.Application.Info.AssemblyName

        If Not String.IsNullOrEmpty(suffix) Then
            name = $"{name}_{suffix}"
        End If

        Initialize(_parentForm.Handle, name, True)

        _parentForm.BeginInvoke(Sub() FlushStartupEvents())

        ' If returns customConfig whenever it is not Nothing. Only otherwise does it build a
        ' default from the client name and the support-reports folder.
        Dim logConfig As rqConfig = If(customConfig, New rqConfig(name, eLogDest.lForm,
                                                 ShowRepository.MUSICSHOWSUPPORTREPORTS, eSaveType.Prompt_If_Error, False, False))

        Request_Config(logConfig)

    End Sub

    Private Sub logger_Messages_handler(stack As lorvitroMessages) Handles MyBase.Messages

        Dim error_stack = stack.GetMessagesBySeverity(lorvitroMessages.lorvitroMessage.eSeverity.msError)

        If error_stack.Count > 0 Then
            Dim msg As New StringBuilder()
            msg.AppendLine("Errors connecting to/using logger:")

            Dim errorCount As Integer = 0
            For Each message In error_stack
                ' Caps the list at five: with eight errors, the first five are shown and the other
                ' three appear only in a saved CSV.
                If errorCount >= 5 Then
                    Exit For
                End If

                msg.AppendLine($"- {message.Content.ToFormat(lorvitroMessages.lorvitroMessage.ePresentationFormat.pfMessage, 0)}")
                errorCount += 1
            Next

            msg.AppendLine($"{Environment.NewLine}Would you like to save the diagnostic stack to a CSV file?")

            Dim response = MessageBox.Show(msg.ToString(), "MusicShow Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error)

            If response = DialogResult.Yes Then
                Dim fn As String = $"{ShowRepository.MUSICSHOWSUPPORTREPORTS}error_dump_{Now.ToString("yyMMddHHmmss")}.csv"
                ' If SaveAsCSV throws, the confirmation box and the shutdown below are not
                ' reached.
                stack.SaveAsCSV(fn)
                MessageBox.Show($"Saved to: {fn}", "Save Successful")
            End If

            ' Shutdown happens whatever the answer. The form is closed through BeginInvoke once
            ' its handle exists; otherwise Environment.Exit(1) ends the process. A Nothing form
            ' leaves the application running.
            If _parentForm IsNot Nothing Then
                If _parentForm.IsHandleCreated Then
                    _parentForm.BeginInvoke(Sub()
                                                _parentForm.Close()
                                            End Sub)
                Else
                    Environment.Exit(1)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Overwrites Source and Procedure on the passed message itself, so the caller's object keeps
    ''' the form name and the calling member.
    ''' </summary>
    Public Sub Logit(message As lorvitroMessages.lorvitroMessage, <Runtime.CompilerServices.CallerMemberName> Optional member As String = "")
        message.Origin.Source = _parentForm.Name
        message.Origin.Procedure = member
        Request_Msg(message)
    End Sub

    Public Sub Logit(text As String, Optional severity As eSeverity = eSeverity.msInfo, <Runtime.CompilerServices.CallerMemberName> Optional member As String = "")
        Dim content As New MessageContent(text, "", eMessageFormat.mfNone)
        Dim route As New MessageRoute(eMessageType.Log, severity, eMessageTarget.mtNA)
        Dim origin As New MessageOrigin(_parentForm.Name, member)

        Request_Msg(New lorvitroMessages.lorvitroMessage(content, route, origin))

    End Sub

    ''' <summary>
    ''' Every message gets the given severity, which defaults to msInfo, so an error in the stack is
    ''' sent as info unless a severity is passed. An empty stack sends nothing.
    ''' </summary>
    Public Sub Logit(stack As lorvitroMessages, Optional severity As eSeverity = eSeverity.msInfo, <Runtime.CompilerServices.CallerMemberName> Optional member As String = "")
        For Each message In stack
            message.Route.Severity = severity
            message.Origin.Source = _parentForm.Name
            message.Origin.Procedure = member
            Request_Msg(message)
        Next
    End Sub

    Public Sub Term()
        ' Logged before Close, so the message is sent while the client is still open.
        Logit("terminating logger", member:="Term")
        Close()
    End Sub

    Public Overloads ReadOnly Property Status As lorvitroMessages
        Get
            Dim status_msg_stack = StatusMessages()
            status_msg_stack.Source = Me.GetType.Name

            status_msg_stack.StoreSep(Me.GetType.Name, "Status")
            status_msg_stack.StoreTitled("ParentForm", _parentForm.Name, "Status")

            status_msg_stack.Store(MyBase.Status)

            Return status_msg_stack

        End Get
    End Property

End Class
