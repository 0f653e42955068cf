' Plays a slideshow in a PictureBox by showing each slide's still image for that slide's duration,
' driven by a timer. Play loads a show from ShowRepository.Current and shows the first slide; each
' timer tick calls ShowSlide, which stops the timer, swaps in the next image, restarts the timer
' with that slide's duration and advances the index, wrapping or stopping at the end. Stop and
' Dispose release the image on display, and errors in Play and in ticks are pushed as messages
' instead of propagating. The nested SlideShow and clsSlide types are the XML-serialisable show
' definition, with Status and Validate reporting through the shared message collections.
Imports System.Xml
Imports System.Xml.Serialization

Public Class clsSlideShowEngine
    Inherits lorvitroBase
    Implements IDisposable

    Public Sub New(ByVal targetPictureBox As PictureBox)
        _pictureBox = targetPictureBox
        ' StretchImage makes every slide fill the box whatever its pixel size.
        _pictureBox.SizeMode = PictureBoxSizeMode.StretchImage
    End Sub

    ' Public interface
    Public Sub Play(ByVal xmlFileName As String, ByVal isLooping As Boolean)
        Try
            ' If the repository returns Nothing, the current show, index and looping flag are left
            ' as they were.
            Dim show = ShowRepository.Current.GetSlideShow(xmlFileName)

            If show IsNot Nothing Then
                _currentSlideshow = show
                _islooping = isLooping
                _currentIndex = 0
                ' Shows the first slide at once and starts the timer; later slides come from timer
                ' ticks.
                ShowSlide()
            End If

        Catch ex As Exception
            Push(String.Format("Error playing slideshow '{0}': {1}", xmlFileName, ex.Message), ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, ixdevio.lorvitroMessages.lorvitroMessage.eMessageType.General, "Play")
        End Try
    End Sub

    Public Sub [Stop]()
        ' Stopping the timer first prevents a tick from loading a new image after this one is
        ' released.
        _timer.Stop()
        _pictureBox.Visible = False
        ' The image is detached from the box before it is disposed, so the box never holds a
        ' disposed image.
        Dim oldImage = _pictureBox.Image
        _pictureBox.Image = Nothing
        If oldImage IsNot Nothing Then
            oldImage.Dispose()
        End If
    End Sub

    Private Sub ShowSlide()
        ' The timer stays stopped on every early exit or exception below, so a failed slide ends
        ' playback instead of retrying.
        _timer.Stop()
        If _currentSlideshow Is Nothing OrElse _currentSlideshow.Slides.Count = 0 Then
            Return
        End If
        Dim stillpath As String = String.Empty
        ' _currentIndex is always a valid position here, because it is reset or the timer stopped
        ' as soon as it reaches Slides.Count.
        Dim currentslide = _currentSlideshow.Slides(_currentIndex)
        ' If the still is not registered, nothing new is shown and the previous slide stays on
        ' screen for this slide's duration, while the index still advances.
        If ShowRepository.Current.ExistsStillImageEntry(currentslide.Still) Then
            stillpath = ShowRepository.Current.GetStillImageEntry(currentslide.Still).FullPath

            Dim newImage As Image = Nothing

            ' The file is read into a copy so the stream can be closed at once; an Image from
            ' FromStream needs its stream kept open, while the Bitmap copy does not.
            Using fs As New IO.FileStream(stillpath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                Using img As Image = Image.FromStream(fs)
                    newImage = New Bitmap(img)
                End Using
            End Using

            ' Swapping before disposing keeps the box from ever displaying a disposed image.
            Dim oldImage = _pictureBox.Image
            _pictureBox.Image = newImage
            _pictureBox.Visible = True
            If oldImage IsNot Nothing Then
                oldImage.Dispose()
            End If
        End If
        ' Duration is in seconds: 5 gives 5000 ms, and zero or a negative duration falls back to
        ' 3000 ms.
        _timer.Interval = If(currentslide.Duration > 0, currentslide.Duration * 1000, 3000)
        _timer.Start()
        _currentIndex += 1
        If _currentIndex >= _currentSlideshow.Slides.Count Then
            If _islooping Then
                _currentIndex = 0
            Else
                ' When not looping, the timer is stopped right after it started, so the last slide
                ' stays visible until Stop is called.
                _timer.Stop()
            End If
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stop releases the image on display before the timer itself is disposed.
        [Stop]()
        _timer.Dispose()
    End Sub

    ' Private components
    Private WithEvents _timer As New Timer
    Private _pictureBox As PictureBox
    Private _currentSlideshow As SlideShow
    Private _currentIndex As Integer = 0
    Private _islooping As Boolean = False

    Private Sub _timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        ' Exceptions from ShowSlide, such as an unreadable image file, are pushed as messages;
        ' since ShowSlide stopped the timer first, playback then halts.
        Try
            ShowSlide()
        Catch ex As Exception
            Push(String.Format("Error showing slide: {0}", ex.Message), ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, ixdevio.lorvitroMessages.lorvitroMessage.eMessageType.General, "ShowSlide")
        End Try
    End Sub

    Public Overloads ReadOnly Property Status As lorvitroMessages
        Get
            ' Lists the current show's status first, then the engine's playback state.
            Dim result = StatusMessages("Status")
            result.StoreSep("current slideshow", "Status")
            If _currentSlideshow IsNot Nothing Then
                result.Chain(_currentSlideshow.Status, "Status")
            End If
            With result
                .StoreTitled("index", _currentIndex.ToString, "Status")
                .StoreTitled("looping", _islooping.ToString, "Status")
                .StoreTitled("timer interval", _timer.Interval.ToString, "Status")
                .StoreTitled("picturebox visible", _pictureBox.Visible.ToString, "Status")
            End With

            Return result
        End Get
    End Property

    <XmlRoot("SlideShow")>
    Public Class SlideShow
        Inherits lorvitroXMLBase

        ''' <summary>
        ''' New shows start with no slides and an empty name rather than Nothing.
        ''' </summary>
        Public Sub New()
            _Slides = New List(Of clsSlide)
            _EntityName = String.Empty
            _Slides = New List(Of clsSlide)
        End Sub

        Public Const XMLHEADER As String = "SlideShow"
        Public Const XMLSUFFIX As String = ".SlideShow.xml"
        Private _EntityName As String
        <Serialization.XmlElement("EntityName", Order:=1)>
        Public Property EntityName As String
            Get
                Return _EntityName
            End Get
            Set(ByVal value As String)
                _EntityName = value
            End Set
        End Property
        Private _Slides As List(Of clsSlide)
        <Serialization.XmlArray("Slides", Order:=2), Serialization.XmlArrayItem("Slide")>
        Public Property Slides As List(Of clsSlide)
            Get
                Return _Slides
            End Get
            Set(ByVal value As List(Of clsSlide))
                _Slides = value
            End Set
        End Property

        <Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property Status As lorvitroMessages
            Get
                ' Adds the base status, then one block per slide, or a single "none defined" line
                ' when the list is missing or empty.
                Dim result As lorvitroMessages = Me.lorvitroMessages.StatusMessages(MyBase.GetType.Name, "Status")
                With result
                    .StoreSep(String.Format("{0} {1}", MyBase.GetType.Name, Me.EntityName), "Status")
                    .StoreTitled("EntityName", Me.EntityName, "Status")
                    .Store(MyBase.Status)
                    If Me.Slides Is Nothing OrElse Me.Slides.Count = 0 Then
                        .StoreTitled("Slides", "none defined", "Status")
                    Else
                        .StoreSep2("Slides", "Status")
                        For Each slide In Me.Slides
                            .Store(slide.Status)
                        Next
                    End If
                End With
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Both levels check the base class and then every slide at that level, collecting each
        ''' failing part's messages; any other validatetype value returns False.
        ''' </summary>
        Public Overrides Function Validate(ByVal validatetype As eValidateType) As Boolean
            Dim V_messages As lorvitroMessages = ValidationMessages(MyBase.GetType.Name)
            Dim v_Validate As Boolean = False
            Select Case validatetype
                Case eValidateType.Shallow
                    v_Validate = True
                    If Not MyBase.Validate(eValidateType.Shallow) Then
                        v_Validate = False
                        V_messages.Store(Me.lorvitroMessages)
                    End If
                    For Each slide In Me.Slides
                        If Not slide.Validate(eValidateType.Shallow) Then
                            v_Validate = False
                            V_messages.Store(slide.lorvitroMessages)
                        End If
                    Next
                Case eValidateType.Deep
                    v_Validate = True
                    If Not MyBase.Validate(eValidateType.Deep) Then
                        v_Validate = False
                        V_messages.Store(Me.lorvitroMessages)
                    End If
                    For Each slide In Me.Slides
                        If Not slide.Validate(eValidateType.Deep) Then
                            v_Validate = False
                            V_messages.Store(slide.lorvitroMessages)
                        End If
                    Next
            End Select
            ' On failure the show's messages are replaced by the collected ones, so they hold only
            ' this run's findings.
            If Not v_Validate Then
                Me.lorvitroMessages.Clear()
                Me.lorvitroMessages.Store(V_messages)
            End If
            Return v_Validate
        End Function

        <XmlRoot("Slide")>
        Public Class clsSlide
            Inherits lorvitroXMLBase

            ''' <summary>
            ''' A new slide has no still and a five-second duration.
            ''' </summary>
            Public Sub New()
                Still = ""
                Duration = 5
            End Sub
            Public Const XMLHEADER As String = "Slide"
            <Serialization.XmlElement("Still", Order:=1)>
            Public Property Still As String
            <Serialization.XmlElement("Duration", Order:=2)>
            Public Property Duration As Integer

            <Serialization.XmlIgnore()>
            Public Overrides ReadOnly Property Status As lorvitroMessages
                Get
                    Dim result = StatusMessages(MyBase.GetType.Name)
                    ' Reports both values on one line, for example "intro/5".
                    result.StoreTitled("Still/Duration", String.Format("{0}/{1}", Me.Still, Me.Duration), "Status")
                    Return result
                End Get
            End Property

            Public Overrides Function Validate(ByVal validatetype As eValidateType) As Boolean
                Dim V_messages As lorvitroMessages = ValidationMessages(MyBase.GetType.Name)
                Dim v_Validate As Boolean = False
                Select Case validatetype
                    Case eValidateType.Shallow
                        v_Validate = True
                        If Not MyBase.Validate(eValidateType.Shallow) Then
                            v_Validate = False
                            V_messages.Store(Me.lorvitroMessages)
                        End If
                        ' Shallow validation requires the still to be registered in
                        ' ShowRepository.Current; Deep validation always passes.
                        If Not ShowRepository.Current.ExistsStillImageEntry(Me.Still) Then
                            v_Validate = False
                            V_messages.Store(String.Format("Still image '{0}' does not exist.", Me.Still), ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, "Validate")
                        End If
                    Case eValidateType.Deep
                        v_Validate = True
                End Select
                If Not v_Validate Then
                    Me.lorvitroMessages.Clear()
                    Me.lorvitroMessages.Store(V_messages)
                End If
                Return v_Validate
            End Function

        End Class
    End Class

End Class
