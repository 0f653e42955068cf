' Represents a video playback cue that carries a file name, a volume and a layout. It reads and
' writes the same action|settings text form as the other cues, and it serializes File, Volume and
' Layout as XML elements in that order. The string constructor sets all three only when at least
' eight comma-separated settings follow the pipe, passing the array from index 2 onward to
' clsLayout. CommandString writes them back for Load, Loop and Play. Validate checks the base cue,
' whether the file exists in the current ShowRepository, and the layout.
Imports System.Xml.Serialization
<XmlRoot(WMPCue.XMLHEADER)>
Public Class WMPCue
    Inherits ShowCue
    Implements ShowCues.ILayOut


    Public Const XMLHEADER As String = "WMPCue"

    <XmlElement("File", Order:=1)> Public Property File() As String

    <XmlElement("Volume", Order:=2)> Public Property Volume() As Integer

    <XmlElement("Layout", Order:=3)> Public Property Layout() As clsLayout Implements ShowCues.ILayOut.Layout

    ''' <summary>
    ''' These defaults remain whenever the string constructor finds an incomplete settings list.
    ''' </summary>
    Public Sub New()
        Me.File = ""
        Me.Volume = 100 'default volume
        Me.Layout = New clsLayout
        Me.DeviceName = "WMP"
    End Sub

    Public Sub New(istr As String)
        Me.New()
        If String.IsNullOrEmpty(istr) Then
            Me.Action = ShowCue.eCueAction.None
            Exit Sub
        End If
        If Not istr.Contains("|"c) Then
            If Not System.Enum.TryParse(Of ShowCue.eCueAction)(istr, True, Me.Action) Then
                Me.Action = ShowCue.eCueAction.None
            End If
            Exit Sub
        End If
        Dim parts() As String = Split(istr, "|")
        If Not System.Enum.TryParse(Of ShowCue.eCueAction)(parts(0), True, Me.Action) Then
            Me.Action = ShowCue.eCueAction.None
        End If
        If parts.Length <= 1 Then Exit Sub
        ' Only the part after the first pipe is read. With fewer than eight settings nothing is
        ' applied, so "Play|clip.wmv,80" keeps File empty and Volume at 100.
        If Not parts(1).Contains(",") Then Exit Sub
        Dim settings() As String = Split(parts(1), ",")
        'Param1 = File name
        'Param2 = Volume
        If settings.Length >= 8 Then
            'file, volume, and layout properties must be present:
            Me.File = settings(0)
            ' CInt raises an exception on a non-numeric volume instead of falling back to the
            ' default.
            Me.Volume = CInt(settings(1))
            Me.Layout = New clsLayout(settings, 2)
        End If
    End Sub

    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim cmdstr As String = String.Empty
            ' Load, Loop and Play write File, Volume and the layout text after the pipe. Any other
            ' action writes just its name, which the constructor's no-pipe branch reads back.
            If (Me.Action = ShowCue.eCueAction.Load) OrElse (Me.Action = ShowCue.eCueAction.Loop) OrElse (Me.Action = ShowCue.eCueAction.Play) Then
                cmdstr = Me.Action.ToString() & "|" & Me.File & "," & Me.Volume.ToString() & "," & Me.Layout.CommandString()
            Else
                cmdstr = Me.Action.ToString()
            End If
            Return cmdstr
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim dstr As String = String.Empty
            If (Me.Action = ShowCue.eCueAction.Load) OrElse (Me.Action = ShowCue.eCueAction.Loop) OrElse (Me.Action = ShowCue.eCueAction.Play) Then
                ' Shows only the bare file name, so a path ending in intro.wmv displays as intro.
                dstr = System.IO.Path.GetFileNameWithoutExtension(Me.File)
            Else
                dstr = Me.Action.ToString()
            End If
            Return dstr
        End Get
    End Property

    Public Shared ReadOnly Property Extensions() As String()
        Get
            ' Builds a new array on each read, so a caller that edits the result does not change
            ' what later callers receive.
            Return {".wmv", ".mp4", ".avi"}
        End Get
    End Property

    <XmlIgnore()> Public Overrides ReadOnly Property Status() As lorvitroMessages
        Get
            Dim m As lorvitroMessages = MyBase.Status
            If Not String.IsNullOrEmpty(Me.File) Then m.StoreTitled("File", Me.File, "Status")
            ' An empty file name and a volume of 0 are left out of the status, while the layout's
            ' status is always appended.
            If Me.Volume <> 0 Then m.StoreTitled("Volume", Me.Volume.ToString(), "Status")
            m.Store(Me.Layout.Status)
            Return m
        End Get
    End Property

    Public Overrides Function Validate(ByVal validatetype As eValidateType) As Boolean
        Dim msgs As lorvitroMessages = Me.ValidationMessages(Me.GetType.Name)
        Dim result As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                result = True
                If Not MyBase.Validate(eValidateType.Shallow) Then
                    result = False
                    msgs.Store(Me.lorvitroMessages)
                End If
                If Not String.IsNullOrEmpty(Me.File) Then
                    ' The file counts as missing when there is no current repository as well as
                    ' when the repository has no WMP entry for it. An empty file name skips this
                    ' check.
                    If ShowRepository.Current Is Nothing OrElse Not ShowRepository.Current.ExistsWMPVideoEntry(Me.File) Then
                        result = False
                        msgs.Store($"WMP video file '{Me.File}' failed shallow validation, does not exist.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, "Validate")
                    End If
                End If
                ' Layout failures also fail the cue, and the layout's messages are added to the
                ' collected set.
                If Not Me.Layout.Validate(eValidateType.Shallow) Then
                    result = False
                    msgs.Store(Me.Layout.lorvitroMessages)
                End If
            Case eValidateType.Deep
                result = True
            Case Else
        End Select
        ' On failure the cue's messages are replaced by everything gathered above.
        If Not result Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Store(msgs)
        End If
        Return result
    End Function

End Class
