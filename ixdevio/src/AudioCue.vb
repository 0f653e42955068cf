' Models an audio cue that adds a file and a volume to the shared cue fields. It converts between
' the object and a command of the form Action|file,volume. The string constructor parses such
' text, and CommandString builds it again. DisplayString and Status give short and full views of
' the same fields. Validate adds a check that the file is a known audio entry to the device check
' done by the base class.
Imports System.IO
Imports System.Xml.Serialization

<XmlRoot("AudioCue")>
Public Class AudioCue
    Inherits ShowCue

    'Actions
    'AudioDevice|Hide
    'AudioDevice|Show,file
    'AudioDevice|Play,file,volume
    'AudioDevice|Stop
    'AudioDevice|Pause
    'AudioDevice|Resume
    'AudioDevice|Rewind
    'AudioDevice|Loop,file,volume
    'AudioDevice|Restart

    Public Const XMLHEADER As String = "AudioCue"

    <XmlElement("File", Order:=1)> Public Property File As String
    <XmlElement("Volume", Order:=2)> Public Property Volume As Integer

    ''' <summary>
    ''' The defaults are an empty file and volume 100, so a cue parsed from a bare action such as
    ''' "Stop" still reports volume 100.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        File = ""
        Volume = 100
        DeviceName = "Audio"
    End Sub

    ''' <summary>
    ''' Action names match without regard to case. For example, "play|song.mp3,80" gives Play, file
    ''' "song.mp3" and volume 80. The file and volume are set only when the text after the bar has a
    ''' comma, so "Play|song.mp3" keeps the defaults. A volume field that is not numeric makes CInt
    ''' throw.
    ''' </summary>
    Public Sub New(istr As String)
        Me.New()
        If String.IsNullOrEmpty(istr) Then
            Action = eCueAction.None
            Exit Sub
        End If

        If Not istr.Contains("|"c) Then
            If Not [Enum].TryParse(istr, True, Action) Then
                Action = eCueAction.None
            End If
        Else
            Dim parts() As String = Split(istr, "|")
            If Not [Enum].TryParse(parts(0), True, Action) Then
                Action = eCueAction.None
            End If
            If parts.Length > 1 Then
                If parts(1).Contains(",") Then
                    Dim subparts As String() = Split(parts(1), ",")
                    If subparts.Length >= 2 Then
                        Me.File = subparts(0)
                        Me.Volume = CInt(subparts(1))
                    End If
                End If
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim str As String = String.Empty
            ' Only Play and Loop carry arguments. A Play cue with file "a.wav" and volume 60 gives
            ' "Play|a.wav,60", and the string constructor reads that back to the same values.
            If Action = eCueAction.Loop OrElse Action = eCueAction.Play Then
                str = Action.ToString & "|" & File & "," & Volume.ToString
            Else
                str = Action.ToString
            End If
            Return str
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim str As String = String.Empty
            If Action = eCueAction.Loop OrElse Action = eCueAction.Play Then
                ' For example, "C:\show\chant.wav" displays as "chant".
                str = System.IO.Path.GetFileNameWithoutExtension(File)
            Else
                str = Action.ToString
            End If
            Return str
        End Get
    End Property

    Public Shared ReadOnly Property Extensions As String()
        Get
            Return New String() {".mp3", ".wav", ".wma"}
        End Get
    End Property

    <XmlIgnore()>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs As lorvitroMessages = MyBase.Status
            If Not String.IsNullOrEmpty(File) Then msgs.StoreTitled("File", File)
            ' A volume of 0 is left out of the listing.
            If Volume <> 0 Then msgs.StoreTitled("Volume", Volume.ToString)
            Return msgs
        End Get
    End Property

    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim msgs As lorvitroMessages = ValidationMessages(Me.GetType.Name)

        Dim valid As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                valid = True
                ' When the base check fails, it leaves its messages in lorvitroMessages. They are
                ' copied into msgs here, before the final clear discards them.
                If Not MyBase.Validate(eValidateType.Shallow) Then
                    valid = False
                    msgs.Store(lorvitroMessages)
                End If
                ' An empty file passes this check. With no current repository, any file that is
                ' not empty fails.
                If Not String.IsNullOrEmpty(File) AndAlso (ShowRepository.Current Is Nothing OrElse Not ShowRepository.Current.ExistsAudioEntry(File)) Then
                    valid = False
                    msgs.Store($"Audio file '{File}' failed shallow validation, does not exist.", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                End If

            ' Deep validation does not call the base class, so the device is not checked here.
            Case eValidateType.Deep
                valid = True

        End Select
        If Not valid Then
            lorvitroMessages.Clear()
            lorvitroMessages.Store(msgs)
        End If
        Return valid
    End Function

End Class
