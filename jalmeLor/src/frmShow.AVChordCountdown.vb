' Manages the form's optional AV, chord and countdown device clients, and also declares a DMX
' client field. Each of the three clients is created in its init routine only when the product
' licenses that feature (AV also needs device support from the show repository), registered in the
' shared servers map under a fixed key, and cleared to Nothing in its Term routine. Every public
' wrapper first checks its client field for Nothing, so callers can use it whether or not the
' client exists. Client events are passed to logit, except AV media responses, which go to
' Service_rsMedia. Each Status routine builds a message stack, appends the client's status or a
' placeholder, sends a fresh status request to the client and then logs the stack.
Option Explicit On
Imports ixdevio
Imports ixdevio.lorvitroComm
Imports lorvitroMessages = ixdevio.lorvitroMessages
Imports lorvitroUC
Imports Velopack

Imports System.Threading.Thread
Imports System.Media

Partial Public Class frmShow
    Inherits System.Windows.Forms.Form


#Region "Supporting Devices"

#Region "AV Device Services"

    ''' <summary>
    ''' The stack is filled from av_AppendStatus before the status request is sent, so the logged
    ''' text is what the client held at call time. When AV is inactive the stack gets the
    ''' placeholder entry and the request call returns without doing anything.
    ''' </summary>
    Public Sub av_Status()
        Dim theStack As New lorvitroMessages(Name, lorvitroMessages.lorvitroMessage.eMessageType.Status)
        theStack.StoreBox("AV Client Status", NameOf(av_Status))
        av_AppendStatus(theStack)
        av_Request_Command_Status()

        logit(theStack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    End Sub

#Region "AV Initialize / Terminatate"

    ''' <summary>
    ''' Nothing here means AV is unlicensed, has no supporting devices, or has been terminated;
    ''' every AV wrapper below depends on this check.
    ''' </summary>
    Public WithEvents av As lorvitroClient_AV

    ''' <summary>
    ''' Licensing is checked before device support, so an unlicensed product never queries the
    ''' repository. The servers entry is written only on the path that creates a client. For
    ''' example, a licensed product whose repository reports no AV support logs a warning and leaves
    ''' av as Nothing.
    ''' </summary>
    Private Sub av_init(Optional clientname As String = "", Optional diagmode As eDiagMode = eDiagMode.dmNormal)

        'client can be initiated even if it is still terminating
        If clsMusicShow.Product.Current.FeatureSupported(clsMusicShow.Product.eFeature.av) = False Then
            av = Nothing
            logit("AV feature not licensed", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            InitializeMessage("av (not licensed)", 5, True)
            Return
        End If

        If ShowRepository.Current.SupportAV() = True Then
            av = New lorvitroClient_AV(Me, clientname, diagmode, False)
            servers("av") = av
            InitializeMessage("av initialized", 5, True)
        Else
            av = Nothing
            logit("AV not supported by devices, AV client not initialized", lorvitroMessages.lorvitroMessage.eSeverity.msWarn, False)
            InitializeMessage("av (no devices)", 5, True)
        End If

    End Sub
    ''' <summary>
    ''' Media responses are forwarded without using senderName.
    ''' </summary>
    Private Sub av_media_response(media As rsMedia, senderName As String) Handles av.comm_media_response
        Service_rsMedia(media)
    End Sub
    ''' <summary>
    ''' Every stack raised by the client is logged at info severity, whatever it contains.
    ''' </summary>
    Private Sub av_messages_handler(stack As lorvitroMessages) Handles av.Messages
        logit(stack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub
    ''' <summary>
    ''' Returns at once when no client exists, so repeat calls do nothing. The Finally block clears
    ''' av even when Term throws, so AvIsActive turns False and the wrappers become no-ops
    ''' afterwards.
    ''' </summary>
    Private Sub av_Term()
        If av Is Nothing Then
            'AV either did not start because it is not licensed or because there are no devices
            Return
        End If

        logit("terminating av", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        Try
            av.Term()
        Catch ex As Exception
            logit($"Error during AV teardown: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
        Finally
            av = Nothing
        End Try

    End Sub

#End Region
    ''' <summary>
    ''' True only while an AV client object is held, which is between a successful av_init and
    ''' av_Term.
    ''' </summary>
    Public ReadOnly Property AvIsActive As Boolean
        Get
            If av Is Nothing Then
                Return False
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Does nothing when either the client or the button is missing, so the button's state is left
    ''' unchanged in those cases.
    ''' </summary>
    Public Sub av_SetVerbose(btn As Button, Optional toggle As Boolean = False)
        If av Is Nothing Then
            Return
        End If
        If btn Is Nothing Then
            Return
        End If
        av.SetVerboseButtonState(btn, toggle)


    End Sub
    ''' <summary>
    ''' A null target is ignored. An inactive client adds a titled placeholder instead of status, so
    ''' combined status reports still show an "av" line.
    ''' </summary>
    Public Sub av_AppendStatus(targetStack As lorvitroMessages)
        If targetStack Is Nothing Then
            Return
        End If
        If av Is Nothing Then
            targetStack.StoreTitled("av", "not active / not licensed", NameOf(av_AppendStatus))
        Else
            targetStack.Chain(av.Status, NameOf(av_AppendStatus))
        End If


    End Sub

    Public Sub av_Request_Command_Status()
        If av Is Nothing Then
            Return
        End If
        av.Request_Command_Status(False)
    End Sub
    Public Sub av_Request_Command_Reposition()
        If av Is Nothing Then
            Return
        End If
        av.Request_Command_Reposition(False)
    End Sub
    Public Sub av_Request_Command_ControlMode()
        If av Is Nothing Then
            Return
        End If
        av.Request_Command_ControlMode(False)
    End Sub
    Public Sub av_Request_Command_Ready()
        If av Is Nothing Then
            Return
        End If
        av.Request_Command_Ready(False)
    End Sub
    ''' <summary>
    ''' The request is sent only if at least one of the five AV cue types is present. For example, a
    ''' ShowCues holding a single StillCue is sent, while one holding none of these five types is
    ''' not.
    ''' </summary>
    Public Sub av_Request_DeviceCues(showcues As ShowCues)
        If av Is Nothing Then
            Return
        End If
        If showcues Is Nothing Then
            Return
        End If

        'only proceed if there are cues to send
        If showcues.DevicecueExists(Of AudioCue) = True _
            OrElse showcues.DevicecueExists(Of CameraCue) = True _
            OrElse showcues.DevicecueExists(Of SlideCue) = True _
            OrElse showcues.DevicecueExists(Of StillCue) = True _
            OrElse showcues.DevicecueExists(Of WMPCue) = True Then
            av.Request_DeviceCues(showcues, False)
        End If


    End Sub
#End Region

#Region "Chord suppport"

#Region "Chord Initialize / Terminate"

    ''' <summary>
    ''' Nothing when the chord feature is unlicensed or the client has been terminated.
    ''' </summary>
    Public WithEvents chord As lorvitroClient_Chord

    ''' <summary>
    ''' Follows the same steps as av_Status: a header, then status or a placeholder, then a status
    ''' request, then the log.
    ''' </summary>
    Public Sub chord_Status()
        Dim theStack As New lorvitroMessages(Name, lorvitroMessages.lorvitroMessage.eMessageType.Status)
        theStack.StoreBox("Chord Client Status", NameOf(chord_Status))
        chord_AppendStatus(theStack)
        chord_Request_Command_Status()

        logit(theStack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    End Sub

    'call to load the score (check for errors)
    'called before forward movement
    Public Sub chord_Song_Load(song As Song, ByRef infoText As String)
        ' When the client or song is missing, infoText is left unchanged. Otherwise one marker is
        ' appended. For example, "Song A" becomes "Song A chord(y)" and a load request is sent, or
        ' "Song A chord(n)" together with a stop request.
        If chord Is Nothing Then
            Return
        End If

        If song Is Nothing Then
            Return
        End If
        If song.Scenes.ContainsChord = True Then
            infoText &= " chord(y)"
            chord.Request_Chord(lorvitroComm_Chord.eChordAction.a_Load, song, False)
        Else
            infoText &= " chord(n)"
            chord.Request_Chord(lorvitroComm_Chord.eChordAction.a_Stop, False) 'make sure that chord is NOT playing
        End If

    End Sub
    ''' <summary>
    ''' A song without chord scenes sends a stop instead of a play, so a chord score left over from
    ''' an earlier song does not keep playing.
    ''' </summary>
    Public Sub chord_Song_Play(song As Song)
        If chord Is Nothing Then
            Return
        End If

        If song Is Nothing Then
            Return
        End If
        If song.Scenes.ContainsChord = True Then
            chord.Request_Chord(lorvitroComm_Chord.eChordAction.a_Play, song, False)
        Else
            chord.Request_Chord(lorvitroComm_Chord.eChordAction.a_Stop, False) 'make sure that chord is NOT playing
        End If


    End Sub
    ''' <summary>
    ''' Sends a stop whatever is currently playing, using the song-less request.
    ''' </summary>
    Public Sub chord_Song_Stop()
        If chord Is Nothing Then
            Return
        End If

        chord.Request_Chord(lorvitroComm_Chord.eChordAction.a_Stop, False)

    End Sub
    ''' <summary>
    ''' Unlike av_init, this checks only licensing; no device support check is made before creating
    ''' the client.
    ''' </summary>
    Private Sub chord_init(Optional clientname As String = "", Optional diagmode As eDiagMode = eDiagMode.dmNormal)

        'client can be initiated even if it is still terminating
        'create chord client
        If clsMusicShow.Product.Current.FeatureSupported(clsMusicShow.Product.eFeature.chord) = True Then
            chord = New lorvitroClient_Chord(Me, clientname, diagmode, False)
            servers("chord") = chord
            InitializeMessage("chord initialized", 2, True)
        Else
            chord = Nothing
            logit("Chord feature not licensed", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            InitializeMessage("chord (not licensed)", 2, True)
        End If

    End Sub
    Private Sub chord_messages_handler(stack As lorvitroMessages) Handles chord.Messages
        logit(stack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub
    ''' <summary>
    ''' Only the message text is logged; senderName is not used.
    ''' </summary>
    Private Sub chord_message_response(message As rsMessage, senderName As String) Handles chord.comm_message_response
        logit("chord message: " & message.Message, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)

    End Sub
    ''' <summary>
    ''' Clears chord in Finally, so ChordIsActive reports False even if teardown throws.
    ''' </summary>
    Private Sub chord_Term()
        If chord Is Nothing Then
            'chord did not start because it is not licensed
            Return
        End If

        logit("terminating chord", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        Try
            chord.Term()
        Catch ex As Exception
            logit($"Error during Chord teardown: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
        Finally
            chord = Nothing
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' True only while a chord client object is held.
    ''' </summary>
    Public ReadOnly Property ChordIsActive As Boolean
        Get
            If chord Is Nothing Then
                Return False
            End If
            Return True
        End Get
    End Property
    Public Sub chord_SetVerbose(btn As Button, Optional toggle As Boolean = False)
        If chord Is Nothing Then
            Return
        End If
        If btn Is Nothing Then
            Return
        End If
        chord.SetVerboseButtonState(btn, toggle)

    End Sub
    ''' <summary>
    ''' Writes a "chord" placeholder when inactive, so status reports always carry a chord line.
    ''' </summary>
    Public Sub chord_AppendStatus(targetStack As lorvitroMessages)
        If targetStack Is Nothing Then
            Return
        End If
        If chord Is Nothing Then
            targetStack.StoreTitled("chord", "not active / not licensed", NameOf(chord_AppendStatus))
        Else
            targetStack.Chain(chord.Status, NameOf(chord_AppendStatus))
        End If


    End Sub

    Public Sub chord_Request_Command_Status()
        If chord Is Nothing Then
            Return
        End If
        chord.Request_Command_Status(False)
    End Sub
    Public Sub chord_Request_Command_Reposition()
        If chord Is Nothing Then
            Return
        End If
        chord.Request_Command_Reposition(False)
    End Sub
    Public Sub chord_Request_Command_ControlMode()
        If chord Is Nothing Then
            Return
        End If
        chord.Request_Command_ControlMode(False)
    End Sub
    Public Sub chord_Request_Command_Ready()
        If chord Is Nothing Then
            Return
        End If
        chord.Request_Command_Ready(False)
    End Sub
    ''' <summary>
    ''' The song is optional because some actions, such as stop, carry no song. Without a song
    ''' the song-less request is sent (the song's request reads its length and chords).
    ''' </summary>
    Public Sub chord_Request_Chord(action As lorvitroComm_Chord.eChordAction, Optional song As Song = Nothing)
        If chord Is Nothing Then
            Return
        End If
        ' Picks the song-less overload when no song is given; otherwise the song is passed along
        ' with the action.
        If song Is Nothing Then chord.Request_Chord(action, False) Else chord.Request_Chord(action, song, False)
    End Sub

#End Region

#Region "Countdown suppport"
    ''' <summary>
    ''' Nothing when the countdown feature is unlicensed or the client has been terminated.
    ''' </summary>
    Public WithEvents countdown As lorvitroClient_CountDown
    ''' <summary>
    ''' Like chord_init, this is gated only by licensing and registers the client under the
    ''' "countdown" key.
    ''' </summary>
    Private Sub countdown_init(Optional clientname As String = "", Optional diagmode As eDiagMode = eDiagMode.dmNormal)

        'client can be initiated even if it is still terminating
        'create countdown client
        If clsMusicShow.Product.Current.FeatureSupported(clsMusicShow.Product.eFeature.countdown) = True Then
            countdown = New lorvitroClient_CountDown(Me, clientname, diagmode, False)
            servers("countdown") = countdown
            InitializeMessage("countdown initialized", 2, True)
        Else
            countdown = Nothing
            logit("Countdown feature not licensed", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            InitializeMessage("countdown (not licensed)", 2, True)
        End If

    End Sub
    Private Sub countdown_messages_handler(stack As lorvitroMessages) Handles countdown.Messages
        logit(stack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    End Sub
    Private Sub countdown_message_response(message As rsMessage, senderName As String) Handles countdown.comm_message_response
        logit("countdown message: " & message.Message, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
    End Sub

    ''' <summary>
    ''' Returns when no client exists. Finally clears countdown even when Term throws.
    ''' </summary>
    Private Sub countdown_Term()
        If countdown Is Nothing Then
            Return
        End If

        logit("terminating countdown", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
        Try
            countdown.Term()
        Catch ex As Exception
            logit($"Error during Countdown teardown: {ex.Message}", lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
        Finally
            countdown = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' True only while a countdown client object is held.
    ''' </summary>
    Public ReadOnly Property CountdownIsActive As Boolean
        Get
            If countdown Is Nothing Then
                Return False
            End If
            Return True
        End Get
    End Property
    Public Sub countdown_SetVerbose(btn As Button, Optional toggle As Boolean = False)
        If countdown Is Nothing Then
            Return
        End If
        If btn Is Nothing Then
            Return
        End If
        countdown.SetVerboseButtonState(btn, toggle)

    End Sub
    ''' <summary>
    ''' Writes a "countdown" placeholder when inactive, matching the AV and chord status routines.
    ''' </summary>
    Public Sub countdown_AppendStatus(targetStack As lorvitroMessages)
        If targetStack Is Nothing Then
            Return
        End If
        If countdown Is Nothing Then
            targetStack.StoreTitled("countdown", "not active / not licensed", NameOf(countdown_AppendStatus))
        Else
            targetStack.Chain(countdown.Status, NameOf(countdown_AppendStatus))
        End If

    End Sub
    ''' <summary>
    ''' Has the same order as the other Status routines, except that its header line is added with a
    ''' different caption.
    ''' </summary>
    Public Sub countdown_Status()
        Dim theStack As New lorvitroMessages(Name, lorvitroMessages.lorvitroMessage.eMessageType.Status)
        theStack.StoreBox("CountDown Client Status", NameOf(countdown_Status))
        countdown_AppendStatus(theStack)
        countdown_Request_Command_Status()

        logit(theStack, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    End Sub
    Public Sub countdown_Request_Command_Status()
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_Status(False)
    End Sub
    Public Sub countdown_Request_Command_Reposition()
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_Reposition(False)
    End Sub
    ''' <summary>
    ''' The elapsed seconds are passed on as a Decimal without rounding, unlike the app countdown
    ''' target below.
    ''' </summary>
    Public Sub countdown_Request_Command_Synchronize(elapsedSeconds As Decimal)
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_Synchronize(elapsedSeconds, False)
    End Sub
    Public Sub countdown_Request_Command_ControlMode()
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_ControlMode(False)
    End Sub
    Public Sub countdown_Request_Command_Ready()
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_Ready(False)
    End Sub
    ''' <summary>
    ''' CInt rounds to the nearest integer, with ties going to the even number. So 12.5 becomes 12,
    ''' 13.5 becomes 14, and 12.7 becomes 13. A value outside the Int32 range throws
    ''' OverflowException before any request is sent.
    ''' </summary>
    Public Sub countdown_Request_Command_AppCountDown(targetSeconds As Decimal)
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_AppCountDown(CInt(targetSeconds), False)
    End Sub
    Public Sub countdown_Request_Command_AppCountUp()
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_AppCountUp(False)
    End Sub
    ''' <summary>
    ''' Like the other app commands here, this does nothing when the countdown client is absent.
    ''' </summary>
    Public Sub countdown_Request_Command_AppReset()
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_AppReset(False)
    End Sub
    Public Sub countdown_Request_Command_AppStop()
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_AppStop(False)
    End Sub
    Public Sub countdown_Request_Command_AppResume()
        If countdown Is Nothing Then
            Return
        End If
        countdown.Request_Command_AppResume(False)
    End Sub
#End Region


#Region "DMX Device Services"
    ''' <summary>
    ''' Declared WithEvents, so any Handles clauses for dmx events bind whenever a client object is
    ''' assigned to this field.
    ''' </summary>
    Public WithEvents dmx As lorvitroClient_DMX

#End Region
#End Region


#Region "Show Form Designer Code"

#End Region

#Region "fields"

#End Region

End Class
