''' <summary>
''' Connects djslComm_Chord to a Windows Form. The base constructor receives the diagnostic, logging
''' and event flags, then Initialize gets the form's handle and a namespace of the assembly name,
''' with "_" and the suffix appended only when a suffix is given. FlushStartupEvents is queued
''' through the form's BeginInvoke, so it runs afterward on the UI thread. Term does nothing beyond
''' Close.
''' </summary>
Public Class djslClient_Chord
    Inherits djslComm_Chord

    Private _parentForm As Form

    Public Sub New(parentForm As Form, _
                   Optional clientSuffix As String = "", _
                   Optional diagmode As djslComm.eDiagMode = eDiagMode.dmNormal, _
                   Optional realtimelogging As Boolean = False, _
                   Optional raiseTypedEvents As Boolean = False)

        MyBase.New(diagmode, realtimelogging, raiseTypedEvents)
        _parentForm = parentForm

        ' Initialize client: handle, appnamespace default to assembly name + ClientSuffix
        InitializeClient(clientSuffix)
    End Sub
    Private Sub InitializeClient(suffix As String)
        'setup client namespace and connect to logger
        Dim appNamespace As String = My.Application.Info.AssemblyName
        If Not String.IsNullOrEmpty(suffix) Then
            appNamespace &= "_" & suffix
        End If

        Me.Initialize(_parentForm.Handle, appNamespace)

        _parentForm.BeginInvoke(New Action(Sub()
                                               Me.FlushStartupEvents()
                                           End Sub))

    End Sub


    Public Sub Term()
        Close()
    End Sub
End Class
