Imports System.Reflection
Imports System.Windows.Forms
Imports ixdevio
Imports Xunit
Imports SA = ixdevio.lorvitroComm_Sheet.eSheetAction
Imports CA = ixdevio.lorvitroComm_Chord.eChordAction

''' <summary>
''' The sheet (lanvoZo) and chord (lorvitroChord) windows, driven through the handlers their comm
''' raises, with requests that went through the XML the pipe carries, built from the shipped demo
''' song as the main program builds them. The logger is left out (it needs the log server).
''' </summary>
Public Class SheetChordTests

    ''' <summary>
    ''' One folder up from the test binaries, then jalmeLor/Music Show, where the shipped demo song
    ''' and its sheet image are read.
    ''' </summary>
    Private Shared ReadOnly ShowData As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "jalmeLor", "Music Show")

    Private Shared Function DemoSong() As Song
        Dim song As New Song
        song.LoadFromXmlFile(IO.Path.Combine(ShowData, "Songs", "SheetChord Demo.Song.xml"))
        ' Set after loading, so the image comes from the sheets folder whatever path the XML
        ' holds.
        song.Sheet = IO.Path.Combine(ShowData, "SheetMusic", "sheets", "SheetChord Demo.png")
        Return song
    End Function

    ''' <summary>
    ''' Serialising and parsing into a fresh T means the handler gets only what survives the XML, as
    ''' over the pipe; the New constraint lets T be constructed.
    ''' </summary>
    Private Shared Function Wire(Of T As {lorvitroXMLBase, New})(rq As T) As T
        Dim back As New T
        back.FromXmlString(rq.ToXmlString())
        Return back
    End Function

    Private Shared Sub Call_(frm As Object, name As String, ParamArray args() As Object)
        ' The handlers are private instance methods, hence reflection with NonPublic and Instance.
        frm.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, args)
    End Sub

    ''' <summary>Window handles made and sizes captured (Form_Settings), as at load.</summary>
    Private Shared Function Open(Of F As {Form, New})() As F
        Dim frm As New F
        ' Reading Handle creates the picture box's window handle without showing the form; h is
        ' not used further.
        Dim h = frm.Controls("pb1").Handle
        Call_(frm, "Form_Settings")
        Return frm
    End Function

    ''' <summary>
    ''' Runs the message loop for at least ms milliseconds so the form's timers fire on this thread;
    ''' the 5 ms sleep keeps it from spinning.
    ''' </summary>
    Private Shared Sub Pump(ms As Integer)
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub

    Private Shared Sub Sheet(frm As Form, action As SA, Optional song As Song = Nothing)
        ' Load and Play carry the song; the other actions send only the action.
        Dim rq = If(song Is Nothing, New lorvitroComm_Sheet.rqSheet(action), New lorvitroComm_Sheet.rqSheet(song, action))
        Call_(frm, "comm_sheet_request", Wire(rq), "jalmeLor")
    End Sub

    Private Shared Sub Chord(frm As Form, action As CA, Optional song As Song = Nothing)
        ' rqChord takes the action first and the song second, the reverse of rqSheet.
        Dim rq = If(song Is Nothing, New lorvitroComm_Chord.rqChord(action), New lorvitroComm_Chord.rqChord(action, song))
        Call_(frm, "comm_chord_request", Wire(rq), "jalmeLor")
    End Sub

    ''' <summary>Moves while playing, holds on stop, moves again on resume, its end moved on by the stop.</summary>
    Private Shared Sub PlayStopResume(frm As Form, play As Action, [stop] As Action, [resume] As Action, endField As String)
        ' The end time is read from the form's private field on each call, so it reflects the
        ' latest value.
        Dim endtime = Function() CDate(frm.GetType().GetField(endField, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm))
        Dim pb = frm.Controls("pb1")
        play()
        Pump(600)
        ' A negative Top means the picture has moved up, i.e. the sheet scrolled during the 600
        ' ms.
        Assert.True(pb.Top < 0, "scrolled up while playing")
        [stop]()
        Dim held = pb.Top
        Dim ends = endtime()
        Pump(300)
        ' Stopped, the picture keeps its place for 300 ms.
        Assert.Equal(held, pb.Top)
        [resume]()
        ' The 300 ms spent stopped is added to the end: an end at T before the stop must be at
        ' least T + 300 ms after the resume.
        Assert.True(endtime() >= ends.AddMilliseconds(300), "the stop moves the end on")
        Pump(300)
        Assert.True(pb.Top < held, "scrolls on after resume")
        ' Stops again so the timer is not running when the form is disposed.
        [stop]()
    End Sub

    Private Shared Sub ReadyAndControlMode(frm As Form)
        Dim pb = frm.Controls("pb1")
        ' Saved before Ready so the bounds can be compared after ControlMode.
        Dim rect = pb.Bounds
        Call_(frm, "comm_command_request", Wire(New lorvitroComm.rqCommand(lorvitroComm.eStdCommand.cReady)), "jalmeLor")
        Assert.Equal(FormBorderStyle.FixedDialog, frm.FormBorderStyle)
        ' Ready makes the picture fill the whole form from its top left corner.
        Assert.Equal(New Rectangle(0, 0, frm.Width, frm.Height), pb.Bounds)
        Call_(frm, "comm_command_request", Wire(New lorvitroComm.rqCommand(lorvitroComm.eStdCommand.cControlMode)), "jalmeLor")
        Assert.Equal(FormBorderStyle.FixedToolWindow, frm.FormBorderStyle)
        ' ControlMode puts the picture back where it was before Ready.
        Assert.Equal(rect, pb.Bounds)
    End Sub

    <Fact>
    Public Sub SheetLoadShowsTheSongsSheet()
        Using frm = Open(Of lanvoZo.frmSheet)()
            Sheet(frm, SA.a_Load, DemoSong())
            ' The size of the demo sheet image, showing the song's Sheet path was loaded.
            Assert.Equal(New Size(877, 1400), CType(frm.Controls("pb1"), PictureBox).Image.Size)
        End Using
    End Sub

    <Fact>
    Public Sub SheetPlayScrollsStopHoldsResumeGoesOn()
        Using frm = Open(Of lanvoZo.frmSheet)()
            Dim song = DemoSong()
            Sheet(frm, SA.a_Load, song)
            PlayStopResume(frm, Sub() Sheet(frm, SA.a_Play, song), Sub() Sheet(frm, SA.a_Stop), Sub() Sheet(frm, SA.a_Resume), "_finaltime")
        End Using
    End Sub

    <Fact>
    Public Sub SheetResetClearsToTheTop()
        Using frm = Open(Of lanvoZo.frmSheet)()
            Dim pb = CType(frm.Controls("pb1"), PictureBox)
            ' Captured before loading: after Reset the image is the picture box's opened size, not
            ' the sheet's 877x1400.
            Dim field = pb.Size
            Sheet(frm, SA.a_Load, DemoSong())
            Sheet(frm, SA.a_Reset)
            Assert.Equal(0, pb.Top)
            Assert.Equal(field, pb.Image.Size)
        End Using
    End Sub

    <Fact>
    Public Sub SheetReadyAndControlMode()
        Using frm = Open(Of lanvoZo.frmSheet)()
            ReadyAndControlMode(frm)
        End Using
    End Sub

    <Fact>
    Public Sub ChordLoadDrawsTheSongsChartAtItsTimes()
        Using frm = Open(Of djslChord.frmChord)()
            Chord(frm, CA.a_Load, DemoSong())
            Dim bmp = CType(CType(frm.Controls("pb1"), PictureBox).Image, Bitmap)
            ' (20 s + 2) * 4 rows a second * 20 px; G at 2.5 s is row 1 + 2.5 * 4 = 11, chord column from x 90.
            Assert.Equal(22 * 4 * 20, bmp.Height)
            ' Looks inside one 20 px row, 16 rows from y0 + 2 and 40 columns from x 90, for a
            ' pinkish pixel (red above 200, blue above 150).
            Dim pink = Function(y0 As Integer) Enumerable.Range(90, 40).Any(Function(x) Enumerable.Range(y0 + 2, 16).Any(Function(y) bmp.GetPixel(x, y).R > 200 AndAlso bmp.GetPixel(x, y).B > 150))
            ' Row 11 starts at y 220, where the G is drawn.
            Assert.True(pink(11 * 20))
            ' Row 12 (y 240) must be clear, so the chord fills only its own row.
            Assert.False(pink(12 * 20))
        End Using
    End Sub

    <Fact>
    Public Sub ChordPlayScrollsStopHoldsResumeGoesOn()
        Using frm = Open(Of djslChord.frmChord)()
            Dim song = DemoSong()
            Chord(frm, CA.a_Load, song)
            ' Each form keeps its end time in a differently named field: _finaltime in the sheet
            ' window, n_endtime here.
            PlayStopResume(frm, Sub() Chord(frm, CA.a_Play, song), Sub() Chord(frm, CA.a_Stop), Sub() Chord(frm, CA.a_Resume), "n_endtime")
        End Using
    End Sub

    <Fact>
    Public Sub ChordResetClearsToTheTop()
        Using frm = Open(Of djslChord.frmChord)()
            Dim pb = CType(frm.Controls("pb1"), PictureBox)
            Dim field = pb.Size
            Chord(frm, CA.a_Load, DemoSong())
            Chord(frm, CA.a_Reset)
            Assert.Equal(0, pb.Top)
            Assert.Equal(field, pb.Image.Size)
        End Using
    End Sub

    <Fact>
    Public Sub ChordReadyAndControlMode()
        Using frm = Open(Of djslChord.frmChord)()
            ReadyAndControlMode(frm)
        End Using
    End Sub

End Class
