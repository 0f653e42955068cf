''' <summary>
''' Logging client bound to a Windows Form. It initializes with the form's handle, the namespace
''' (the assembly name, plus "_" and the suffix when given) and True, and posts FlushStartupEvents
''' through BeginInvoke. It then sends Request_Config with customConfig, or, when that is Nothing, a
''' default that logs to the form and saves to MUSICSHOWLOGS with Prompt_If_Error. Any base Error
''' event shows a message box pointing to that log folder and then closes the parent form. Every
''' Logit overload ends in Request_Msg, and the stack overload sends each message separately. Term
''' logs a final line before closing.
''' </summary>
Public Class djslClient_Log
    Inherits djslComm_Log

    Private _parentForm As Form

    Public Sub New(parentForm As Form, _
                   Optional clientSuffix As String = "", _
                   Optional diagmode As djslComm.eDiagMode = eDiagMode.dmNormal, _
                   Optional realtimelogging As Boolean = False, _
                   Optional raiseTypedEvents As Boolean = False, _
                   Optional customConfig As rqConfig = Nothing)

        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
        _parentForm = parentForm

        ' Initialize client: handle, appnamespace default to assembly name + ClientSuffix
        InitializeClient(clientSuffix, customConfig)
    End Sub

    Private Sub InitializeClient(suffix As String, customConfig As rqConfig)
        'setup client namespace and connect to logger
        Dim appNamespace As String = My.Application.Info.AssemblyName
        If Not String.IsNullOrEmpty(suffix) Then
            appNamespace &= "_" & suffix
        End If

        Me.Initialize(_parentForm.Handle, appNamespace, True)

        _parentForm.BeginInvoke(New Action(Sub()
                                               Me.FlushStartupEvents()
                                           End Sub))
        Dim rq As rqConfig = customConfig
        If rq Is Nothing Then
            rq = New rqConfig(appNamespace, eLogDest.lForm, clsMusicShow.MUSICSHOWLOGS, eSaveType.Prompt_If_Error, False, False)
        End If
        Me.Request_Config(rq)


    End Sub

    Private Sub logger_Error_handler(message As djslMessage) Handles MyBase.[Error]
        MessageBox.Show("errors connecting to/using logger" & _
                        Environment.NewLine & "error message: " & message.Message(djslMessage.eMessageFormat.mfMessage) & _
                        Environment.NewLine & "check " & clsMusicShow.MUSICSHOWLOGS & " for addtl details" & _
                        Environment.NewLine, "MusicShow", MessageBoxButtons.OK)
        If _parentForm IsNot Nothing Then
            _parentForm.Close()
        End If

    End Sub

    Public Overloads Sub Logit(message As djslMessage, Optional responsereq As Boolean = False)
        Me.Request_Msg(message, responsereq)
    End Sub

    Public Overloads Sub Logit(message As String, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.msInfo, Optional responsereq As Boolean = False)
        Me.Logit(New djslMessage(message, severity, , "Logit"), responsereq)
    End Sub

    Public Overloads Sub Logit(stack As djslStack, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.msInfo)
        For Each s As djslMessage In stack(False)
            Me.Logit(s)
        Next
    End Sub
    Public Sub Term()
        Me.Logit("terminating logger")
        Me.Close()
    End Sub
End Class
