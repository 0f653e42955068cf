' Describes a song stored as XML: a length in seconds, a sheet, a name and a clsScenes timeline
' whose entries are addressed by their Elapsed time. Create builds the timeline with fixed entries
' from -3 to 0, intermediate entries about every 30 seconds, and terminal entries at 32766 to
' 32768, with the 32766 entry carrying the length as its Value. AdjustLength keeps that entry and
' Length in step. Shortening also moves entries at or past the new end into 0.25 second steps just
' before it.
Imports System.Xml.Serialization

<XmlRoot(clsSong.XMLHEADER)>
Public Class clsSong
    Inherits djslBase

    Public Const XMLHEADER As String = "Song"
    Public Const XMLSUFFIX As String = ".Song.xml"

    <XmlElement("Length", Order:=1)>
    Public Property Length As Double

    <XmlElement("Sheet", Order:=2)>
    Public Property Sheet As String

    <XmlElement("Name", Order:=3)>
    Public Property Name As String

    <XmlElement("Scenes", Order:=4)>
    Public Property Scenes As clsScenes

    ''' <summary>
    ''' Excluded from the XML, so a note does not survive saving and loading.
    ''' </summary>
    <XmlIgnore>
    Public Property Note As String

    Public Sub New()
        Scenes = New clsScenes With {.Origin = clsScenes.eOrigin.Song}
        Sheet = String.Empty
        Name = String.Empty

        IsLoaded = False
    End Sub

    Public Overrides ReadOnly Property ChildStatus As djslStack
        Get
            Dim result As New djslStack

            With result
                .PushSep(clsSong.XMLHEADER, djslStack.eSepType.maj)
                .PushStatus("title", Name, 21)
                .PushStatus("xmlfile", XMLFile, 21)
                .PushStatus("length", Length.ToString, 21)
                .PushStatus("isloaded", IsLoaded.ToString, 21)
                .PushStatus("isvalid", IsValid.ToString, 21)

                If Not Scenes Is Nothing Then .Push(Scenes.Status, djslMessage.eSeverity.msInfo)
            End With

            Return result
        End Get
    End Property

    ''' <summary>
    ''' With the default of 210, ratio is 7 and interval is 30, giving entries at 30 through 180;
    ''' with 100, ratio is 3 and entries land at 33.5 and 66.5.
    ''' </summary>
    Public Sub Create(Optional length As Integer = 210)
        ' initial set of scenes
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = -3})
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = -2})
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = -1, .Value = 5})
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = 0})

        ' A length of 0 or less gets only the fixed start and terminal entries.
        If length > 0 Then
            Dim sceneupdate As clsScenes.clsScenesEntry

            ' scenes will be generated every 30 seconds with rounding to the nearest .5

            Dim delta As Double = 30 ' seconds
            ' Math.Max keeps ratio at least 1, so 10 seconds gets no intermediate entries; the
            ' default rounding sends halves to even, so 75 seconds gives a ratio of 2.
            Dim ratio As Integer = CInt(Math.Max(1, Math.Round(length / delta)))
            Dim interval = length / ratio

            For i = 1 To ratio - 1
                sceneupdate = New clsScenes.clsScenesEntry
                Dim tmp = i * interval
                ' Doubling, rounding and halving snaps to the nearest half second, so 33.33
                ' becomes 33.5.
                sceneupdate.Elapsed = (Math.Round(tmp * 2, MidpointRounding.AwayFromZero)) / 2
                Scenes.Scene_Update(sceneupdate)
            Next
        End If

        ' terminal set of scenes
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = 32766, .Value = length})
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = 32767, .Value = 5})
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = 32768})

        ' Me is needed because the parameter shadows the property.
        Me.Length = length
    End Sub

    Public Sub AdjustLength(newlength As Double)
        If newlength < Length Then AdjustLength_Shorten(newlength)
        If newlength > Length Then AdjustLength_Extend(newlength)
    End Sub

    Private Sub AdjustLength_Extend(newlength As Double)
        ' Only the terminal entry is replaced; the intermediate entries stay where they are.
        Scenes.Scene_Delete(32766)
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = 32766, .Value = newlength})
        Length = newlength
    End Sub

    ''' <summary>
    ''' Example: after Create(210), shortening to 100 collects the entries at 120, 150 and 180, sets
    ''' the collection point to 99.25, and moves them to 99.25, 99.5 and 99.75.
    ''' </summary>
    Private Sub AdjustLength_Shorten(newlength As Double)
        Dim meltdown As Double = newlength

        ' collect all scenes that are at or after the meltdown
        Dim isunlisted = Scenes.ScenesArray.Where(
            Function(s) s.Elapsed >= meltdown AndAlso s.Elapsed < 32766).OrderBy(Function(s) s.Elapsed).ToList

        ' collect scenes prior to meltdown until one is found that is unlisted
        ' utilize a forced collection point of .25 seconds in the past in order to eliminate duplicates
        Dim collectionpoint As Double
        Dim preunlisted As List(Of clsScenes.clsScenesEntry)

        Do
            ' Each pass widens the window by 0.25 seconds per collected entry, so entries already
            ' just before the new end are pulled in until a pass finds no new ones.
            collectionpoint = meltdown - isunlisted.Count * 0.25
            preunlisted = Scenes.ScenesArray.Where(
                Function(s) s.Elapsed >= collectionpoint AndAlso s.Elapsed < meltdown AndAlso Not isunlisted.Contains(s)).ToList
            If preunlisted.Count = 0 Then Exit Do
            isunlisted.AddRange(preunlisted)
            isunlisted = isunlisted.OrderBy(Function(s) s.Elapsed).ToList
        Loop
        ' A new length of 0.5 with three collected entries would give -0.25, which is raised to 0.
        If collectionpoint < 0 Then collectionpoint = 0

        ' delete unlisted
        For Each unlisted In isunlisted
            Scenes.Scene_Delete(unlisted.Elapsed)
        Next

        ' delete meltdown
        Scenes.Scene_Delete(Length)

        ' re-emit unlisted - pick up at the collection point with .25 second spacing
        Dim pos = collectionpoint
        For Each unlisted In isunlisted
            ' The deleted entries are reused with new times in ascending order; unless clamped,
            ' the last one lands at the new length minus 0.25.
            unlisted.Elapsed = pos
            Scenes.Scene_Update(unlisted)
            pos += 0.25
        Next

        ' emit meltdown at the new length
        Scenes.Scene_Update(New clsScenes.clsScenesEntry With
                            {.Elapsed = 32766, .Value = meltdown})

        ' set length
        Length = meltdown
    End Sub

    ''' <summary>
    ''' Missing or invalid scenes are reported as warnings, with the scenes' own messages added
    ''' below.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef validatestack As djslStack)
        Dim assertstack As New djslStack

        If Scenes Is Nothing Then
            assertstack.Push("Scenes is not initialized.", djslMessage.eSeverity.msWarn)
        ElseIf Not Scenes.IsValid Then
            assertstack.Push("Scenes is not valid.", djslMessage.eSeverity.msWarn)
            assertstack.Push(Scenes.Stack, djslMessage.eSeverity.msInfo)
        End If

        If assertstack.AddCount > 0 Then
            validatestack.PushSep(XMLHEADER, djslStack.eSepType.maj)
            validatestack.Push(assertstack, djslMessage.eSeverity.msInfo)
        End If
    End Sub

End Class
