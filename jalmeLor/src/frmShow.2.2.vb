' Builds, wires and tears down the form's helper clients (AV, Chord, CountDown, DMX, Helios and
' the log client), and routes their traffic into one logging path. Each *_init method creates a
' client with the form as owner. AV and DMX are created only when the show's device files support
' them, so those fields can remain Nothing. Events from the clients reach this class through
' Handles clauses and are either forwarded to Service_rsMedia or turned into log entries through
' logit, which reaches the log client only after logger_init has run. logger_init also installs
' process-wide exception handlers that log, save and then end the process.
Imports ixdevio

Partial Public Class frmShow
    Inherits Form

    ''' <summary>
    ''' Creates the AV client only if SupportAV accepts the show's device files. Otherwise av is
    ''' left untouched and a warning is logged, so any code that uses av must allow for Nothing.
    ''' </summary>
    Private Sub av_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.diagnormal)
        If SupportAV(showcontrol.showsupport.DeviceFiles) Then
            av = New lorvitroClient_AV(Me, clientname, diagmode, False, True)
        Else
            logit("AV not supported by devices, AV client not initialized", lorvitroMessage.eSeverity.warning)
        End If
    End Sub

    ''' <summary>
    ''' Media responses from the AV client are passed unchanged to Service_rsMedia; the sender name
    ''' is ignored.
    ''' </summary>
    Private Sub av_media_response(rsmedia As lorvitroComm.rsMedia, senderName As String) Handles av.comm_media_response
        Service_rsMedia(rsmedia)
    End Sub

    Private Sub av_message_handler(message As lorvitroMessage) Handles av.Message
        logit(message)
    End Sub

    ''' <summary>
    ''' Does nothing if av is Nothing, for example when AV support was missing at init. An exception
    ''' from Term is logged as an error rather than propagated, so the caller's remaining teardown
    ''' steps can still run.
    ''' </summary>
    Private Sub av_Term()
        If av IsNot Nothing Then
            logit("terminating av", lorvitroMessage.eSeverity.diagnostic)
            Try
                av.Term()
            Catch ex As Exception
                logit(New lorvitroMessage(String.Format("Error during AV teardown: {0}", ex.Message), lorvitroMessage.eSeverity.error))
            End Try
        End If
    End Sub

    Private Sub chord_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.diagnormal)
        ' Unlike AV and DMX, the Chord client is created without any device-support check.
        chord = New lorvitroClient_Chord(Me, clientname, diagmode, False, True)
    End Sub

    Private Sub chord_message_handler(message As lorvitroMessage) Handles chord.Message
        logit(message)
    End Sub
    ''' <summary>
    ''' Typed message responses are logged at diagnostic severity with a "chord message: " prefix.
    ''' </summary>
    Private Sub chord_message_response(msg As lorvitroComm.rsMessage, senderName As String) Handles chord.comm_message_response
        logit("chord message: " & msg.Message, lorvitroMessage.eSeverity.diagnostic)
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.", False)>
    Private Sub chord_Response_handler(ByVal packet As lorvitroIPC.Packet) Handles chord.Response
        ' Select Case True runs the first Case whose condition is True. A packet for which
        ' XCheck("rsMessage") is True has its AppXML deserialized and is logged the same way as
        ' the typed handler. Any other packet is logged as an error that names its source partner.
        Select Case True
            Case packet.XCheck("rsMessage")
                Dim rs = DeserializeFromString(Of lorvitroComm.rsMessage)(packet.AppXML)
                logit("chord message: " & rs.Message, lorvitroMessage.eSeverity.diagnostic)

            Case Else
                logit(packet.SourcePartner.Name & " unsupported response received:" & packet.DisplayString, lorvitroMessage.eSeverity.error)
        End Select
    End Sub

    ''' <summary>
    ''' Follows the same pattern as av_Term: a Nothing check, a diagnostic line before Term, and
    ''' errors logged rather than rethrown.
    ''' </summary>
    Private Sub chord_Term()
        If chord IsNot Nothing Then
            logit("terminating chord", lorvitroMessage.eSeverity.diagnostic)
            Try
                chord.Term()
            Catch ex As Exception
                logit(New lorvitroMessage(String.Format("Error during Chord teardown: {0}", ex.Message), lorvitroMessage.eSeverity.error))
            End Try
        End If
    End Sub

    Private Sub countdown_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.diagnormal)
        ' Like Chord, CountDown is created without any device-support check.
        countdown = New lorvitroClient_CountDown(Me, clientname, diagmode, False, True)
    End Sub

    Private Sub countdown_message_handler(message As lorvitroMessage) Handles countdown.Message
        logit(message)
    End Sub
    Private Sub countdown_message_response(msg As lorvitroComm.rsMessage, senderName As String) Handles countdown.comm_message_response
        logit("countdown message: " & msg.Message, lorvitroMessage.eSeverity.diagnostic)
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.", False)>
    Private Sub countdown_Response_handler(ByVal packet As lorvitroIPC.Packet) Handles countdown.Response
        ' Uses the same dispatch as the chord handler; only the log prefix differs.
        Select Case True
            Case packet.XCheck("rsMessage")
                Dim rs = DeserializeFromString(Of lorvitroComm.rsMessage)(packet.AppXML)
                logit("countdown message: " & rs.Message, lorvitroMessage.eSeverity.diagnostic)

            Case Else
                logit(packet.SourcePartner.Name & " unsupported response received:" & packet.DisplayString, lorvitroMessage.eSeverity.error)
        End Select
    End Sub

    Private Sub countdown_Term()
        If countdown IsNot Nothing Then
            logit("terminating countdown", lorvitroMessage.eSeverity.diagnostic)
            Try
                countdown.Term()
            Catch ex As Exception
                logit(New lorvitroMessage(String.Format("Error during Countdown teardown: {0}", ex.Message), lorvitroMessage.eSeverity.error))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Public, unlike the AV and Chord initializers. It uses the same device-support gate as
    ''' av_init, through SupportDMX, and leaves dmx untouched when support is missing.
    ''' </summary>
    Public Sub dmx_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.diagnormal)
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
        logit("message " & msg.Message, lorvitroMessage.eSeverity.diagnostic)
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.", False)>
    Private Sub dmx_Response_handler(ByVal packet As lorvitroIPC.Packet) Handles dmx.Response
        Select Case True
            Case packet.XCheck("rsMessage")
                Dim rs = DeserializeFromString(Of lorvitroComm.rsMessage)(packet.AppXML)
                logit("message " & rs.Message, lorvitroMessage.eSeverity.diagnostic)

            Case Else
                logit(packet.SourcePartner.Name & " unsupported response received:" & packet.DisplayString, lorvitroMessage.eSeverity.error)
        End Select
    End Sub

    ''' <summary>
    ''' Unlike the AV, Chord and CountDown teardowns, this method logs no "terminating" diagnostic
    ''' before calling Term.
    ''' </summary>
    Private Sub dmx_term()
        If dmx IsNot Nothing Then
            Try
                dmx.Term()
            Catch ex As Exception
                logit(New lorvitroMessage(String.Format("Error during DMX teardown: {0}", ex.Message), lorvitroMessage.eSeverity.error))
            End Try
        End If
    End Sub

    Public Sub helios_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.diagnormal)
        ' Public, and it creates the Helios client without any device-support check.
        helios = New lorvitroClient_Helios(Me, clientname, diagmode, False, True)
    End Sub

    Private Sub helios_message_handler(message As lorvitroMessage) Handles helios.Message
        logit(message)
    End Sub

    Private Sub helios_message_response(msg As lorvitroComm.rsMessage, senderName As String) Handles helios.comm_message_response
        logit("message " & msg.Message, lorvitroMessage.eSeverity.diagnostic)
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response when raiseTypedEvents is True.", False)>
    Private Sub helios_Response_handler(ByVal packet As lorvitroIPC.Packet) Handles helios.Response
        Select Case True
            Case packet.XCheck("rsMessage")
                Dim rs = DeserializeFromString(Of lorvitroComm.rsMessage)(packet.AppXML)
                logit("message " & rs.Message, lorvitroMessage.eSeverity.diagnostic)

            Case Else
                logit(packet.SourcePartner.Name & " unsupported response received:" & packet.DisplayString, lorvitroMessage.eSeverity.error)
        End Select
    End Sub

    Private Sub helios_term()
        If helios IsNot Nothing Then
            Try
                helios.Term()
            Catch ex As Exception
                logit(New lorvitroMessage(String.Format("Error during Helios teardown: {0}", ex.Message), lorvitroMessage.eSeverity.error))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Windows Forms raises Application.ThreadException for exceptions on the UI thread. They are
    ''' sent to the shared processing path with a UI context label.
    ''' </summary>
    Private Sub Global_ThreadException_Handler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Process_Global_Exception(ex, "UI Thread Exception")
    End Sub

    ' Handler for Non-UI Threads (Background Threads, Async/Await)
    Private Sub Global_UnhandledException_Handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' ExceptionObject is typed Object and may hold a value that does not derive from
        ' Exception. A placeholder Exception is created so that Process_Global_Exception always
        ' receives one.
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
        If ex Is Nothing Then
            ex = New Exception("An unknown non-CLS unhandled exception occurred.")
        End If
        Process_Global_Exception(ex, "Background Thread/Task Exception")
    End Sub

    ' Common Processing Method
    Private Sub Process_Global_Exception(ByVal ex As Exception, ByVal context As String)
        ' Writes the message and the stack trace as two separate error entries, then ends the
        ' process with exit code 1. Because of this, none of the *_Term methods run on this path.
        Dim msgText As String = String.Format("Unhandled Exception ({0}): {1}", context, ex.Message)
        logit(New lorvitroMessage(msgText, lorvitroMessage.eSeverity.error))
        logit(New lorvitroMessage(String.Format("Global Exception Stack Trace: {0}", ex.StackTrace), lorvitroMessage.eSeverity.error))
        ' The null-conditional call skips saving when logger was never created. The call must come
        ' before Environment.Exit, since no code after Exit runs.
        logger?.Save_Messages()
        System.Environment.Exit(1)
    End Sub

    Private Sub logger_init(Optional clientname As String = "", Optional diagmode As lorvitroComm.eDiagMode = lorvitroComm.eDiagMode.diagnormal, Optional realtimelogging As Boolean = False)
        ' The handlers are attached before the log client is created, so an exception thrown while
        ' creating it still reaches Process_Global_Exception. In that case its logit calls do
        ' nothing if logger is still Nothing.
        AddHandler Application.ThreadException, AddressOf Global_ThreadException_Handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Global_UnhandledException_Handler

        logger = New lorvitroClient_Log(Me, clientname, diagmode, realtimelogging, True, Nothing)
        logger.FlushStartupEvents()
    End Sub

    <Obsolete("Legacy raw response handler. Transition to comm_message_response or comm_command_response when raiseTypedEvents is True.", False)>
    Private Sub logger_Response_handler(ByVal packet As lorvitroIPC.Packet) Handles logger.Response

    End Sub

    Private Sub logger_Term()
        ' The diagnostic is sent before Term so that it still goes through the active logger.
        ' Exceptions from Term are caught and discarded here.
        logit("terminating logger", lorvitroMessage.eSeverity.diagnostic)
        Try
            If logger IsNot Nothing Then logger.Term()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every log call in this class ends in this overload. When logger is Nothing, either before
    ''' logger_init or after its construction failed, the message is dropped without any notice.
    ''' </summary>
    Public Sub logit(ByVal message As lorvitroMessage, Optional ByVal responsereq As Boolean = False)
        If logger IsNot Nothing Then logger.Logit(message, responsereq)
    End Sub

    ''' <summary>
    ''' The string overload defaults to diagnostic severity and wraps the text in a lorvitroMessage
    ''' before passing it to the overload above.
    ''' </summary>
    Public Sub logit(ByVal message As String, Optional ByVal severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.diagnostic, Optional ByVal responsereq As Boolean = False)
        logit(New lorvitroMessage(message, severity), responsereq)
    End Sub

End Class
