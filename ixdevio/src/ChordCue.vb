' Models a cue that holds a chord name and a notes string. It converts between the object and text
' of the form Action|chord,notes. The string constructor parses that text, CommandString writes it
' back for every action, and DisplayString shows the chord and notes only for Show. Validate
' extends the base device check by requiring at least one of the two fields.
Imports System.Xml.Serialization

<XmlRoot("ChordCue")>
Public Class ChordCue
    Inherits ShowCue

    Public Const XMLHEADER As String = "ChordCue"

    <XmlElement("Chord", Order:=1)> Public Property Chord As String
    <XmlElement("Notes", Order:=2)> Public Property Notes As String

    Public Sub New()
        MyBase.New()
        Chord = ""
        Notes = ""
        DeviceName = "Chord"
    End Sub

    ''' <summary>
    ''' Chord and Notes are set only when the part after the bar contains a comma. For example,
    ''' "Show|C,C-E-G" gives chord "C" and notes "C-E-G", and a third field would be ignored.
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
                        Me.Chord = subparts(0)
                        Me.Notes = subparts(1)
                    End If
                End If
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property CommandString As String
        Get
            ' No action is treated differently, so even None with empty fields gives "None|,".
            Return Action.ToString & "|" & Chord & "," & Notes
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim str As String = String.Empty
            Select Case Action
                Case eCueAction.Show
                    ' For example, chord "G7" with notes "G-B-D-F" shows as "G7:G-B-D-F". Every
                    ' other action displays an empty string.
                    str = Chord & ":" & Notes
            End Select
            Return str
        End Get
    End Property

    <XmlIgnore()>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs As lorvitroMessages = MyBase.Status
            If Not String.IsNullOrEmpty(Chord) Then msgs.StoreTitled("Chord", Chord)
            If Not String.IsNullOrEmpty(Notes) Then msgs.StoreTitled("Notes", Notes)
            Return msgs
        End Get
    End Property

    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim msgs As lorvitroMessages = ValidationMessages(Me.GetType.Name)

        Dim valid As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                valid = True
                If Not MyBase.Validate(eValidateType.Shallow) Then
                    valid = False
                    msgs.Store(lorvitroMessages)
                End If
                ' Either field on its own is enough to pass.
                If String.IsNullOrEmpty(Chord) AndAlso String.IsNullOrEmpty(Notes) Then
                    valid = False
                    msgs.Store($"ChordCue failed shallow validation, Chord and Notes are both empty.", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                End If

            Case eValidateType.Deep
                ' Deep validation does not reach the base device check.
                valid = True

        End Select
        If Not valid Then
            lorvitroMessages.Clear()
            lorvitroMessages.Store(msgs)
        End If
        Return valid
    End Function

End Class
