' Plays a slideshow read by clsShowSupport.Current.GetSlideShow in a PictureBox. Play resets the
' position and calls ShowSlide, which shows the current slide's still, arms the timer with that
' slide's duration and advances the index; each timer tick then calls ShowSlide again.
' _currentSlideshow, _currentIndex and _islooping are the state these steps share, so the index
' always names the slide the next tick will show. Stop and Dispose halt the timer, hide the box
' and release its image. The nested clsSlideShow and clsSlide are the XML form of a slideshow and
' its slides, with status and validation reports.
Imports System.Xml.Serialization

''' <summary>
''' Shows each still of a slideshow in the given PictureBox in turn, moving on when the timer ticks
''' and, when looping, wrapping back to the first slide after the last.
''' </summary>
Public Class clsSlideShowEngine
    Inherits djslBase
    Implements IDisposable

    ''' <summary>
    ''' WithEvents lets _timer_Tick handle its ticks, and ShowSlide sets a new Interval for every
    ''' slide.
    ''' </summary>
    Private WithEvents _timer As New Timer()
    Private _pictureBox As PictureBox
    Private _currentSlideshow As clsSlideShow
    Private _currentIndex As Integer = 0
    Private _islooping As Boolean = False
    ''' <summary>
    ''' Maps a slide's Still name to an entry whose FullPath is the image that gets loaded.
    ''' </summary>
    Private stillfiles As clsShowSupport.clsShowEntities

    Public Sub New(targetPictureBox As PictureBox, stillfiles As clsShowSupport.clsShowEntities)
        _pictureBox = targetPictureBox
        ' Me is needed because the parameter has the same name; without it the field would stay
        ' Nothing.
        Me.stillfiles = stillfiles

        _pictureBox.SizeMode = PictureBoxSizeMode.StretchImage
    End Sub

    Public Sub Play(xmlFileName As String, isLooping As Boolean)
        Try
            Dim newslideshow = clsShowSupport.Current.GetSlideShow(xmlFileName, Nothing)

            ' A show that fails to load changes nothing, so one already playing carries on.
            If newslideshow.IsLoaded Then
                _currentSlideshow = newslideshow
                _islooping = isLooping
                _currentIndex = 0
                ShowSlide()
            End If
        Catch ex As Exception
            ' Failures are reported as messages instead of being thrown, including a first still
            ' that cannot be loaded.
            Push($"Error playing slideshow '{xmlFileName}': {ex.Message}", djslMessage.eSeverity.msError)
        End Try
    End Sub

    Public Sub [Stop]()
        ' Stopping first keeps a pending tick from putting a slide back after the box is cleared.
        _timer.Stop()
        _pictureBox.Visible = False
        If _pictureBox.Image IsNot Nothing Then
            ' Image.FromFile keeps its file open until the image is disposed, so the image is
            ' disposed before the reference is dropped.
            _pictureBox.Image.Dispose()
        End If
        _pictureBox.Image = Nothing
    End Sub

    Private Sub ShowSlide()
        ' If the slide's still is not found, the previous still stays on screen for this slide's
        ' duration.
        _timer.Stop()

        If _currentSlideshow Is Nothing OrElse _currentSlideshow.Slides.Count = 0 Then
            Return
        End If

        Dim imgpath = String.Empty
        ' _currentIndex is always within range here because Play resets it to 0, and the wrap below
        ' keeps it below Slides.Count or stops the timer.
        Dim slide = _currentSlideshow.Slides(_currentIndex)

        If stillfiles.ContainsKey(slide.Still) Then
            imgpath = stillfiles(slide.Still).FullPath

            ' A missing or unreadable file throws here after the timer was stopped and before it
            ' restarts, so during a tick the show halts and _timer_Tick reports the error.
            Dim newimage = Drawing.Image.FromFile(imgpath)
            ' The old image is disposed only after the new one loads, so the box never holds a
            ' disposed image.
            If _pictureBox.Image IsNot Nothing Then _pictureBox.Image.Dispose()
            _pictureBox.Image = newimage
            _pictureBox.Visible = True
        End If

        ' Duration is in seconds: 4 gives 4000 ms, while 0 or less falls back to 3000 ms.
        _timer.Interval = If(slide.Duration > 0, slide.Duration * 1000, 3000)
        _timer.Start()

        ' With three slides, showing index 2 moves the index to 3, which equals Slides.Count and
        ' triggers the wrap or stop below.
        _currentIndex += 1
        ' After the last slide the index wraps to the first when looping; otherwise the last slide
        ' stays on screen and the timer stops.
        If _currentIndex >= _currentSlideshow.Slides.Count Then
            If _islooping Then
                _currentIndex = 0
            Else
                _timer.Stop()
            End If
        End If
    End Sub

    Private Sub _timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        Try
            ShowSlide()
        Catch ex As Exception
            Push($"Error showing slide: {ex.Message}", djslMessage.eSeverity.msError)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    ''' <summary>
    ''' Lists the loaded show's status, the position, the looping flag, the interval, the box
    ''' visibility and the path of each valid still entry.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As djslStack
        Get
            Dim result As New djslStack

            result.PushSep("current slideshow", djslStack.eSepType.maj)
            If _currentSlideshow IsNot Nothing Then result.Push(_currentSlideshow.Status, djslMessage.eSeverity.msInfo)

            result.PushStatus("index", _currentIndex.ToString, 21)
            result.PushStatus("looping", _islooping.ToString, 21)
            result.PushStatus("timer interval", _timer.Interval.ToString, 21)
            result.PushStatus("picturebox visible", _pictureBox.Visible.ToString, 21)

            If Not stillfiles Is Nothing Then
                result.PushSep("still files", djslStack.eSepType.maj)

                For Each entity In stillfiles
                    If entity.IsValid Then result.PushStatus($"still file: {entity.Display}", entity.FullPath, 21)
                Next
            End If

            Return result
        End Get
    End Property

    <XmlRoot(clsSlideShow.XMLHEADER)>
    Public Class clsSlideShow
        Inherits djslBase

        Public Const XMLHEADER As String = "SlideShow"
        Public Const XMLSUFFIX As String = ".SlideShow.xml"

        <XmlElement("Name", Order:=1)>
        Public Property Name As String

        <XmlArray("Slides", Order:=2), XmlArrayItem("Slide")>
        Public Property Slides As New List(Of clsSlide)

        Public Sub New()
            Name = String.Empty
            Slides = New List(Of clsSlide)
        End Sub

        Public Overrides ReadOnly Property ChildStatus As djslStack
            Get
                Dim result As New djslStack

                With result
                    .PushSep(clsSlideShow.XMLHEADER, djslStack.eSepType.maj)
                    .PushStatus("name", Name, 21)
                    .PushStatus("xmlfile", XMLFile, 21)
                    .PushStatus("slide count", Slides.Count.ToString, 21)

                    For Each slide In Slides
                        .Push($"Slide: {slide.Still} ({slide.Duration.ToString}s)", djslMessage.eSeverity.msInfo)
                    Next
                End With

                Return result
            End Get
        End Property

        ''' <summary>
        ''' Problems are gathered in a separate stack and copied under a SlideShow heading only when
        ''' there is at least one.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByRef validatestack As djslStack)
            Dim assertstack As New djslStack

            If Slides.Count = 0 Then
                assertstack.Push("No slides defined", djslMessage.eSeverity.msInfo)
            Else
                For Each slide In Slides
                    If Not slide.IsValid Then assertstack.Push(slide.Stack, djslMessage.eSeverity.msInfo)
                Next
            End If

            If assertstack.AddCount > 0 Then
                validatestack.PushSep(clsSlideShow.XMLHEADER, djslStack.eSepType.maj)
                validatestack.Push(assertstack, djslMessage.eSeverity.msInfo)
            End If
        End Sub

        <XmlType("Slide")>
        Public Class clsSlide
            Inherits djslBase

            Public Const XMLHEADER As String = "Slide"

            Public Sub New()
                Still = ""
                ' The default of 5 seconds becomes a 5000 ms timer interval in ShowSlide.
                Duration = 5
            End Sub

            <XmlElement("Still", Order:=1)>
            Public Property Still As String

            <XmlElement("Duration", Order:=2)>
            Public Property Duration As Integer

            <XmlIgnore()>
            Public Overrides ReadOnly Property ChildStatus As djslStack
                Get
                    Dim result As New djslStack

                    result.PushSep(XMLHEADER, djslStack.eSepType.maj)
                    result.PushStatus("file", Still, 21)
                    result.PushStatus("duration", Duration.ToString, 21)

                    Return result
                End Get
            End Property

            Protected Overrides Sub OnValidate(ByRef validatestack As djslStack)
                Dim assertstack As New djslStack

                If String.IsNullOrEmpty(Still) Then
                    assertstack.Push("File is empty", djslMessage.eSeverity.msInfo)
                Else
                    Dim assets = clsShowSupport.Current
                    ' Existence is checked against clsShowSupport.Current.StillFiles; when Current
                    ' is Nothing, only emptiness is checked.
                    If assets IsNot Nothing AndAlso Not assets.StillFiles.ContainsKey(Still) Then
                        assertstack.Push($"File '{Still}' does not exist in support files", djslMessage.eSeverity.msInfo)
                    End If
                End If

                ' ShowSlide would play such a duration as 3 seconds, yet it is still reported
                ' here.
                If Duration <= 0 Then assertstack.Push("Duration must be greater than 0", djslMessage.eSeverity.msInfo)

                If assertstack.AddCount > 0 Then
                    validatestack.PushSep(XMLHEADER, djslStack.eSepType.maj)
                    validatestack.Push(assertstack, djslMessage.eSeverity.msInfo)
                End If
            End Sub

        End Class

    End Class

End Class
