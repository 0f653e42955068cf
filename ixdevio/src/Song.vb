Imports System.Math

Imports System.Xml.Serialization
Imports System.IO

<XmlRoot("Song")>
Public Class Song
    Inherits lorvitroXMLBase

    ''' <summary>
    ''' the length of the song in seconds
    ''' </summary>
    <XmlElement("Length", Order:=1)>
    Public Property Length() As Double

    <XmlElement("Sheet", Order:=2)>
    Public Property Sheet() As String

    <XmlElement("EntityName", Order:=3)>
    Public Property EntityName() As String

    <XmlElement("Scenes", Order:=4)>
    Public Property Scenes() As New Scenes With {.origin = Scenes.eOrigin.song}

    Public Sub New()
        MyBase.New
        Sheet = String.Empty
        EntityName = String.Empty
    End Sub

    'xml file types
    Public Const XMLHEADER As String = "Song"
    Public Const XMLSUFFIX As String = ".Song.xml"

    <XmlIgnore>
    Public Property Note As String 'note associated with the song


    <XmlIgnore>
    Public Overrides ReadOnly Property Status() As lorvitroMessages
        Get
            Status = StatusMessages(Me.GetType.Name)

            Status.StoreSep(Me.GetType.Name, NameOf(Status))

            Status.StoreTitled(NameOf(EntityName), EntityName, NameOf(Status))
            Status.StoreTitled(NameOf(Length), Length.ToString, NameOf(Status))

            If Not String.IsNullOrEmpty(Sheet) Then Status.StoreTitled(NameOf(Sheet), Sheet, NameOf(Status))
            Status.Chain(MyBase.Status, NameOf(Status))

            Status.Store(Scenes.Status)
        End Get
    End Property

    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim lorvitroMessages As New lorvitroMessages(Me.GetType.Name)

        Validate = False
        Select Case validatetype
            Case eValidateType.shallow
                Validate = Scenes.Validate(eValidateType.shallow)
                If Not Validate Then
                    lorvitroMessages.Store(NameOf(Song) & " validation failed on shallow check.", NameOf(Validate))
                    lorvitroMessages.Chain(Scenes.lorvitroMessages, NameOf(Validate))
                End If

            Case eValidateType.deep
                Validate = Scenes.Validate(eValidateType.deep)
                If Not Validate Then
                    lorvitroMessages.Store(NameOf(Song) & " validation failed on deep check.", NameOf(Validate))
                    lorvitroMessages.Chain(Scenes.lorvitroMessages, NameOf(Validate))
                End If
        End Select
        ' On success the song's existing messages are left as they are.
        If Not Validate Then 'switch the song's messages with our local messages
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Chain(lorvitroMessages, NameOf(Validate))
        End If

    End Function


    ''' <summary>
    ''' create the begin and end scenes for the song
    ''' </summary>
    ''' <param name="entityname"></param>
    ''' <param name="length">optional length, default to 210 seconds</param>
    ''' <remarks>Would generally set quarterly positions as well; about every 30 seconds</remarks>
    Public Sub Create(entityname As String, Optional length As Integer = 210)
        Dim quartersec As Integer
        Me.EntityName = entityname

        'setup begin/end song
        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENESLOTS}) 'tivo


        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENEPRE}) 'paintrak
        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENESTARTDELAY, .value = 5})
        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENESTART}) 'start of scenes

        ' A zero or negative length still gets the begin and end markers, but no quarter markers.
        If length > 0 Then 'setup quarter positions
            Dim nextquarter As Scenes.ScenesEntry
            Dim dblinterval As Double

            'An idea: plot interval into halfseconds: quarters ar half-second marks
            ' every 30 seconds, plot a quarter marker
            Const QUARTERLENGTH As Double = 30.0
            'determine how many quarters to track
            quartersec = CInt(Max(1, Round(length / QUARTERLENGTH)))

            ' For example, 210 seconds gives 7 quarters of 30 seconds; 100 seconds gives 3
            ' quarters of about 33.33 seconds. Max(1, ...) keeps the divisor from being zero for
            ' short songs.
            dblinterval = length / quartersec ' seconds per quarter

            ' No marker is placed at the last quarter because the end markers cover it.
            For iter As Integer = 1 To quartersec - 1
                nextquarter = New Scenes.ScenesEntry
                Dim nextmark As Double = iter * dblinterval
                ' For example, 33.33 becomes 33.5 and 66.67 becomes 66.5.
                nextquarter.Elapsed = Round(nextmark * 2, MidpointRounding.AwayFromZero) / 2 'round to half seconds mark
                Scenes.Scene_Update(nextquarter)
            Next

        End If

        ' These marker times sit above any real elapsed time. AdjustLength_Shorten relies on this
        ' to leave them alone.
        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENEEND, .value = length}) 'length
        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENEENDDELAY, .value = 5})
        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENEPOST}) 'end of scenes

        Me.Length = length
    End Sub

    ''' <summary>
    ''' change the length of the song in scenes, and move scenes, if loosing length
    ''' </summary>
    ''' <param name="newlength"></param>
    Public Sub AdjustLength(newlength As Double)
        ' An equal length changes nothing.
        If newlength < Me.Length Then Me.AdjustLength_Shorten(newlength)
        If newlength > Me.Length Then Me.AdjustLength_Extend(newlength)
    End Sub
    Private Sub AdjustLength_Extend(newlength As Double)
        Scenes.Scene_Delete(Scenes.ScenesEntry.SCENEEND)
        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENEEND, .value = newlength}) 'length
        Me.Length = newlength
    End Sub

    ''' <summary>
    ''' moves and deletes scenes until the real song length is found
    ''' </summary>
    ''' <param name="newlength"></param>
    Private Sub AdjustLength_Shorten(newlength As Double)
        'easier just to delete those scenes that are past the new length
        Dim mark As Double
        ' Below 32766 keeps the length and end markers out of the deletion list.
        Dim deleteut = (From s In Me.Scenes.ScenesArray Where s.Elapsed >= newlength AndAlso s.Elapsed < Scenes.ScenesEntry.SCENEEND).OrderBy(Function(s) s.Elapsed).ToList

        Do
            ' Each scene past the new length needs its own quarter-second slot just before it, so
            ' the slide-back window grows with the count. For example, 3 scenes at or past 100
            ' give a mark of 99.25; any scene in [99.25, 100) joins the list and the window is
            ' recalculated.
            mark = newlength - deleteut.Count * (1 / 4) 'how far back would need to go deleting
            ' Scenes already listed are skipped, so the loop stops once no new scene falls inside
            ' the window.
            Dim another = (From s In Me.Scenes.ScenesArray Where s.Elapsed >= mark AndAlso s.Elapsed < newlength AndAlso Not deleteut.Contains(s)).ToList
            If another.Count = 0 Then Exit Do
            deleteut.AddRange(another)
            deleteut = deleteut.OrderBy(Function(s) s.Elapsed).ToList
        Loop
        ' The mark is held at 0 so moved scenes never get a negative time.
        If mark < 0 Then mark = 0


        For Each s In deleteut
            Me.Scenes.Scene_Delete(s.Elapsed)
        Next

        Scenes.Scene_Delete(Me.Length)

        'if not shortening from end, then slide the rest of the scenes back 
        Dim newmark As Double = mark

        ' Moved scenes keep their time order and sit 0.25 apart from the mark, e.g. 99.25, 99.5,
        ' 99.75, all before the new length.
        For Each s In deleteut
            s.Elapsed = newmark
            Me.Scenes.Scene_Update(s)
            newmark += (1 / 4)
        Next
        Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = Scenes.ScenesEntry.SCENEEND, .value = newlength}) 'length
        Me.Length = newlength ' update new length; the 32766 will be the last and longest running scene

    End Sub

End Class
