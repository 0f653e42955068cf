' Stand-in for the Windows Media Player ActiveX control (AxWMPLib.AxWindowsMediaPlayer and the
' WMPLib types it uses), which is not available here. It decodes no video: it opens the file,
' reads an AVI's length from its header (other files have length 0 and run until stopped), keeps
' the player's state as the calls set it, runs the position on a clock while playing, ends or
' loops at the end, and draws the media name, state and position.

Namespace WMPLib
    ' Numbered as WMPLib's: zenbeMex hands the number on as lorvitroComm.eMediaState.
    Public Enum WMPPlayState
        wmppsUndefined
        wmppsStopped
        wmppsPaused
        wmppsPlaying
        wmppsMediaEnded = 8
        wmppsReady = 10
    End Enum

    Public Interface IWMPMedia
        ReadOnly Property name As String
        ReadOnly Property sourceURL As String
        ReadOnly Property duration As Double
        ReadOnly Property durationString As String
    End Interface

    Public Interface IWMPErrorItem
        ReadOnly Property errorCode As Integer
        ReadOnly Property errorDescription As String
        ReadOnly Property remedy As Integer
    End Interface
End Namespace

Namespace AxWMPLib
    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements ComponentModel.ISupportInitialize

        Public Event ErrorEvent As EventHandler
        Public Event StatusChange As EventHandler
        ''' <summary>
        ''' Stored but never applied here, unlike AxHost, which restores the control's saved state
        ''' from it.
        ''' </summary>
        Public Property OcxState As AxHost.State
        ''' <summary>
        ''' uiMode and stretchToFit are kept but change nothing in the drawing here, while Windows
        ''' Media Player shows or hides its controls and scales the video by them.
        ''' </summary>
        Public Property uiMode As String = "full"
        Public Property stretchToFit As Boolean
        Public ReadOnly Property settings As New PlayerSettings
        Public ReadOnly Property Ctlcontrols As PlayerControls
        Public ReadOnly Property [Error] As New PlayerErrors
        Public ReadOnly Property versionInfo As String = "stand-in " & GetType(AxWindowsMediaPlayer).Assembly.GetName().Version.ToString()
        Private _media As Media
        Private _state As WMPLib.WMPPlayState = WMPLib.WMPPlayState.wmppsUndefined
        Private _status As String = ""
        Private ReadOnly clock As New Diagnostics.Stopwatch
        Private startPosition As Double
        Private WithEvents tick As New Timer With {.Interval = 250}

        Public Sub New()
            Ctlcontrols = New PlayerControls(Me)
            BackColor = Color.Black
            ForeColor = Color.White
        End Sub

        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property playState As WMPLib.WMPPlayState
            Get
                Return _state
            End Get
        End Property

        Public ReadOnly Property status As String
            Get
                Return _status
            End Get
        End Property

        Public Function newMedia(url As String) As WMPLib.IWMPMedia
            Return New Media(url)
        End Function

        Public Property currentMedia As WMPLib.IWMPMedia
            Get
                Return _media
            End Get
            Set(value As WMPLib.IWMPMedia)
                Open(value.sourceURL)
            End Set
        End Property

        Public Property URL As String
            Get
                Return If(_media Is Nothing, "", _media.sourceURL)
            End Get
            Set(value As String)
                Open(value)
                If _media IsNot Nothing AndAlso settings.autoStart Then Ctlcontrols.play()
            End Set
        End Property

        Private Sub Open(path As String)
            Ctlcontrols.stop()
            ' Only an existing local file opens; any other URL is reported as an error here,
            ' whereas Windows Media Player also opens network streams.
            If IO.File.Exists(path) Then
                _media = New Media(path)
                SetState(WMPLib.WMPPlayState.wmppsReady, "Ready")
            Else
                _media = Nothing
                [Error].Add(New ErrorItem With {.errorCode = &HC00D1197, .errorDescription = "cannot find the file: " & path})
                RaiseEvent ErrorEvent(Me, EventArgs.Empty)
            End If
        End Sub

        Private Function Position() As Double
            Return startPosition + If(_state = WMPLib.WMPPlayState.wmppsPlaying, clock.Elapsed.TotalSeconds, 0)
        End Function

        Private Sub SetState(state As WMPLib.WMPPlayState, text As String)
            _state = state
            _status = text
            tick.Enabled = state = WMPLib.WMPPlayState.wmppsPlaying
            clock.Restart()
            Invalidate()
            RaiseEvent StatusChange(Me, EventArgs.Empty)
        End Sub

        Private Sub tick_Tick(sender As Object, e As EventArgs) Handles tick.Tick
            If _media IsNot Nothing AndAlso _media.duration > 0 AndAlso Position() >= _media.duration Then
                startPosition = 0
                If settings.getMode("loop") Then
                    SetState(WMPLib.WMPPlayState.wmppsPlaying, "Playing")
                Else
                    SetState(WMPLib.WMPPlayState.wmppsMediaEnded, "Finished")
                    SetState(WMPLib.WMPPlayState.wmppsStopped, "Stopped")
                End If
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _media Is Nothing Then Return
            Dim text As String = $"{_media.name}{vbCrLf}{_status}  {TimeSpan.FromSeconds(Math.Floor(Position())):mm\:ss} / {_media.durationString}{vbCrLf}volume {settings.volume}"
            TextRenderer.DrawText(e.Graphics, text, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub

        Public Class PlayerControls
            Private ReadOnly player As AxWindowsMediaPlayer
            Friend Sub New(player As AxWindowsMediaPlayer)
                Me.player = player
            End Sub
            ''' <summary>
            ''' Read-only here, so there is no seeking, while Windows Media Player lets
            ''' currentPosition be set to seek.
            ''' </summary>
            Public ReadOnly Property currentPosition As Double
                Get
                    Return player.Position()
                End Get
            End Property
            Public Sub play()
                If player._media Is Nothing OrElse player._state = WMPLib.WMPPlayState.wmppsPlaying Then Return
                player.SetState(WMPLib.WMPPlayState.wmppsPlaying, "Playing")
            End Sub
            Public Sub pause()
                If player._state <> WMPLib.WMPPlayState.wmppsPlaying Then Return
                player.startPosition = player.Position()
                player.SetState(WMPLib.WMPPlayState.wmppsPaused, "Paused")
            End Sub
            Public Sub [stop]()
                If player._media Is Nothing Then Return
                player.startPosition = 0
                player.SetState(WMPLib.WMPPlayState.wmppsStopped, "Stopped")
            End Sub
        End Class

        Public Class PlayerSettings
            Private ReadOnly modes As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
            Public Property autoStart As Boolean = True
            Public Property volume As Integer = 50
            Public Sub setMode(name As String, value As Boolean)
                modes(name) = value
            End Sub
            Public Function getMode(name As String) As Boolean
                Return modes.ContainsKey(name) AndAlso modes(name)
            End Function
        End Class

        Public Class PlayerErrors
            Inherits List(Of WMPLib.IWMPErrorItem)
            Public ReadOnly Property errorCount As Integer
                Get
                    Return Count
                End Get
            End Property
        End Class

        Private Class ErrorItem
            Implements WMPLib.IWMPErrorItem
            Public Property errorCode As Integer Implements WMPLib.IWMPErrorItem.errorCode
            Public Property errorDescription As String Implements WMPLib.IWMPErrorItem.errorDescription
            Public Property remedy As Integer Implements WMPLib.IWMPErrorItem.remedy
        End Class

        Private Class Media
            Implements WMPLib.IWMPMedia
            Public ReadOnly Property sourceURL As String Implements WMPLib.IWMPMedia.sourceURL
            Public ReadOnly Property duration As Double Implements WMPLib.IWMPMedia.duration

            ''' <summary>
            ''' Only an AVI gets a length, read from its header; every other file has duration 0,
            ''' while Windows Media Player reports the length of any media it can play.
            ''' </summary>
            Public Sub New(path As String)
                sourceURL = path
                ' An AVI's main header: microseconds per frame at byte 32, total frames at byte 48.
                If IO.Path.GetExtension(path).ToLowerInvariant() = ".avi" AndAlso IO.File.Exists(path) Then
                    Using r As New IO.BinaryReader(IO.File.OpenRead(path))
                        If r.BaseStream.Length >= 52 Then
                            r.BaseStream.Position = 32
                            Dim usPerFrame As Integer = r.ReadInt32()
                            r.BaseStream.Position = 48
                            duration = usPerFrame / 1000000.0 * r.ReadInt32()
                        End If
                    End Using
                End If
            End Sub

            Public ReadOnly Property name As String Implements WMPLib.IWMPMedia.name
                Get
                    Return IO.Path.GetFileNameWithoutExtension(sourceURL)
                End Get
            End Property

            Public ReadOnly Property durationString As String Implements WMPLib.IWMPMedia.durationString
                Get
                    Return TimeSpan.FromSeconds(Math.Round(duration)).ToString("mm\:ss")
                End Get
            End Property
        End Class
    End Class
End Namespace
