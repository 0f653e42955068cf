Imports System.IO
Imports System.Reflection
Imports ixdevio
Imports ixdevio.HeliosDac
Imports Xunit

''' <summary>
''' The laser server's form takes Helios cues as its IPC handlers do and draws them to the Helios
''' DAC stand-in, whose record (HeliosController.RecordFile) is read back.
''' </summary>
Public Class HeliosTests
    Implements IDisposable

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private ReadOnly form As New solnoVik.frmHelios
    Private ReadOnly cleanup As New List(Of String)

    Public Sub New()
        ' As Form_Load does, without the IPC clients: open the DAC and make the shared ILDA config.
        Run("Helios_Init", False)
        SetField("ildaconfig", New clsILDA.Helios)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("Helios_Term")
        form.Dispose()
        For Each f In cleanup : File.Delete(f) : Next
        File.Delete(HeliosController.RecordFile)
    End Sub

    Private Function Run(name As String, ParamArray args As Object()) As Object
        Return GetType(solnoVik.frmHelios).GetMethod(name, Flags).Invoke(form, args)
    End Function
    Private Sub SetField(name As String, value As Object)
        GetType(solnoVik.frmHelios).GetField(name, Flags).SetValue(form, value)
    End Sub
    Private Function GetField(name As String) As Object
        Return GetType(solnoVik.frmHelios).GetField(name, Flags).GetValue(form)
    End Function

    Private Sub Cue(action As ShowCue.eCueAction)
        Dim rq As New lorvitroComm.rqDeviceCues
        rq.DeviceCues.Devicecue_Update(New HeliosCue With {.Action = action})
        Run("comm_devicecues_request", rq, "tests")
    End Sub

    ''' <summary>The record's rows split into fields, the time stamp dropped.</summary>
    Private Shared Function Record() As List(Of String())
        Using reader As New StreamReader(New FileStream(HeliosController.RecordFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.TrimEnd(vbCr).Split(","c).Skip(1).ToArray).ToList
        End Using
    End Function
    Private Shared Function Frames() As List(Of String())
        Return Record().Where(Function(r) r(0) = "frame").ToList
    End Function
    ''' <summary>Runs the form's message loop (its awaits continue there) until condition holds.</summary>
    Private Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Double = 10, Optional fail As Boolean = True)
        Dim sw = Stopwatch.StartNew
        Do Until condition()
            If sw.Elapsed.TotalSeconds >= seconds Then Assert.False(fail, "timed out waiting for the DAC record") : Exit Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub
    ''' <summary>X,Y,Red,Green,Blue,Intensity of point i in a frame row.</summary>
    Private Shared Function Point(row As String(), i As Integer) As Integer()
        Return row.Skip(5 + i * 6).Take(6).Select(Function(v) CInt(v)).ToArray
    End Function
    Private Shared Function Closed(rows As List(Of String())) As Boolean
        Return rows.Count >= 2 AndAlso rows(rows.Count - 2)(0) = "shutter" AndAlso rows(rows.Count - 2)(2) = "True" AndAlso rows.Last()(0) = "stop"
    End Function

    <Fact>
    Public Sub TestCueDrawsThirtyLineFramesAt20000Pps()
        Cue(ShowCue.eCueAction.Test)
        WaitFor(Function() Frames.Count >= 3)
        Dim first = Frames()(0)
        Assert.Equal({"0", "20000", "0", "1000"}, first.Skip(1).Take(4).ToArray)
        Assert.Equal({4086, 0, 208, 255, 208, 136}, Point(first, 499))
        Assert.Equal({4095, 0, 208, 255, 208, 136}, Point(first, 500))
        WaitFor(Function() Frames.Any(Function(f) Point(f, 0)(1) = (1 * 4095) \ 30))
        Assert.Equal({"shutter", "0", "False"}, Record().First(Function(r) r(0) = "shutter"))
    End Sub

    <Fact>
    Public Sub OffCueDrawsTheColourSweepWithBlankedRetrace()
        Cue(ShowCue.eCueAction.Gradient)
        WaitFor(Function() Frames.Count >= 2)
        Dim first = Frames()(0)
        Assert.Equal("1003", first(4))
        Assert.Equal({0, 0, 255, 0, 0, 255}, Point(first, 0))
        Assert.Equal({0, 0, 0, 0, 0, 0}, Point(first, 1002))
        WaitFor(Function() Frames.Any(Function(f) Point(f, 0)(1) = 141))
        Assert.Equal({4095, 141, 237, 18, 0, 255}, Point(Frames.First(Function(f) Point(f, 0)(1) = 141), 499))
    End Sub

    <Fact>
    Public Sub EndCueStopsTheDisplayAndClosesTheShutter()
        Cue(ShowCue.eCueAction.Test)
        WaitFor(Function() Frames.Count >= 2)
        Cue(ShowCue.eCueAction.Stop)
        ' A frame already on its way to the DAC may still land just after the stop.
        WaitFor(Function() Record().Any(Function(r) r(0) = "stop"))
        WaitFor(Function() False, 0.3, False)
        Dim count = Frames.Count
        WaitFor(Function() False, 0.3, False)
        Assert.Equal(count, Frames.Count)
        Assert.Equal({"shutter", "0", "True"}, Record().Last(Function(r) r(0) = "shutter"))
    End Sub

    <Fact>
    Public Sub DisplayGivesUpWhenTheDacIsNotReady()
        Cue(ShowCue.eCueAction.Test)
        WaitFor(Function() Frames.Count >= 2)
        DirectCast(GetField("HeliosController"), HeliosController).CloseDevices()
        WaitFor(Function() CType(GetField("HeliosTask"), Task).IsCompleted, 5)
        Dim rows = Record()
        Assert.True(Closed(rows))
        Assert.DoesNotContain(rows.SkipWhile(Function(r) r(0) <> "close"), Function(r) r(0) = "frame")
    End Sub

    <Fact>
    Public Sub OffButtonStopsTheDisplay()
        Cue(ShowCue.eCueAction.Test)
        WaitFor(Function() Frames.Count >= 2)
        Run("ButtonOff_Click", GetField("_Buttonoff"), EventArgs.Empty)
        WaitFor(Function() GetField("HeliosTask") Is Nothing AndAlso Record().Any(Function(r) r(0) = "stop"))
        Assert.Equal({"shutter", "0", "True"}, Record().Last(Function(r) r(0) = "shutter"))
    End Sub

    <Fact>
    Public Sub SceneWithHeliosConfigDrawsItsIldaFile()
        Dim name = NewHeliosConfig()
        Scene(name)
        WaitFor(Function() Closed(Record()))
        Dim frames = HeliosTests.Frames().GroupBy(Function(f) String.Join(",", f.Skip(4))).Select(Function(g) g.First).ToList
        Assert.Equal(2, frames.Count)
        Assert.All(frames, Sub(f) Assert.Equal("12000", f(2)))
        ' Scale 50 maps -32767..32767 onto 0..2048: the blanked start point is dark at X 524, the
        ' line reaches X -20000 at 399, and the second frame ends with its one lit point at the
        ' centre, after blanked jump dwells.
        Assert.Equal({524, 1024, 0, 0, 0, 0}, Point(frames(0), 0))
        Assert.All(Enumerable.Range(0, CInt(frames(0)(4))).Select(Function(i) Point(frames(0), i)), Sub(p) Assert.InRange(p(0), 0, 2048))
        Assert.Contains(399, Enumerable.Range(0, CInt(frames(0)(4))).Select(Function(i) Point(frames(0), i)(0)))
        Dim last = Point(frames(1), CInt(frames(1)(4)) - 1)
        Assert.Equal({1024, 1024, 255}, {last(0), last(1), last(5)})
        Assert.Equal({0, 0, 0, 0}, Point(frames(1), 0).Skip(2))
        Assert.Equal("ILDA: " & name, DirectCast(GetField("_Labelilda"), Label).Text)
    End Sub

    ''' <summary>A sweep after a config leaves the config's own rate for its next showing.</summary>
    <Fact>
    Public Sub ConfigKeepsItsRateAfterASweep()
        Dim name = NewHeliosConfig()
        Scene(name)
        WaitFor(Function() Closed(Record()))
        Cue(ShowCue.eCueAction.Gradient)
        WaitFor(Function() Frames.Any(Function(f) f(4) = "1003"))
        Scene(name)
        WaitFor(Function() Closed(Record()) AndAlso Frames.Last()(4) <> "1003")
        Assert.Equal("12000", Frames.Last()(2))
    End Sub

    Private Sub Scene(config As String)
        Dim rq As New lorvitroComm.rqScene
        rq.Scene.ShowCues.Devicecue_Update(New HeliosCue With {.Action = ShowCue.eCueAction.Show, .ConfigFile = config})
        Run("comm_scene_request", rq, "tests")
    End Sub

    ''' <summary>
    ''' A Helios config in the show repository on a new two-frame ILDA file: a blanked start point
    ''' and a red line that turns back across more than half the ILDA range (to X -20000), then
    ''' one green point; scale 50, 12000 points a second, 20 fps, played once.
    ''' </summary>
    Private Function NewHeliosConfig() As String
        Dim name = "heliostest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim folder = ShowRepository.MUSICSHOWILDASINGLE.Replace("\"c, Path.DirectorySeparatorChar)
        Directory.CreateDirectory(folder)
        Dim ild = Path.Combine(folder, name & ".ild")
        File.WriteAllBytes(ild, IldaFile({({-16000, 0, &H40, 0, 0, 0}), ({16000, 0, 0, 0, 0, 255}), ({16000, 16000, 0, 0, 0, 255}), ({-20000, 16000, &H80, 0, 0, 255})},
                                         {({0, 0, &H80, 0, 255, 0})}))
        cleanup.Add(ild)
        Dim repo As New ShowRepository
        Dim entry = repo.NewHeliosEntry()
        Dim helios = entry.GetTypedObject(Of clsILDA.Helios)()
        helios.EntityName = name
        helios.ILDATarget = New clsILDA.ILDATarget With {.ILDAFile = name, .ILDAType = clsILDA.ILDATarget.eILDAType.Single}
        helios.Scale = 50 : helios.TargetScannerPpsRate = 12000 : helios.FPS = 20 : helios.Loop = 1
        Assert.True(repo.Commit(entry))
        cleanup.Add(entry.FullPath)
        Return name
    End Function

    ''' <summary>An ILDA format 5 file: per point X, Y, status, blue, green, red; then the end header.</summary>
    Private Shared Function IldaFile(ParamArray frames As Integer()()()) As Byte()
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            Dim be16 = Sub(v As Integer) w.Write({CByte((v >> 8) And &HFF), CByte(v And &HFF)})
            For f = 0 To frames.Length
                Dim pts = If(f < frames.Length, frames(f), New Integer()() {})
                w.Write(Text.Encoding.ASCII.GetBytes("ILDA")) : w.Write({0, 0, 0, CByte(5)})
                w.Write(Text.Encoding.ASCII.GetBytes("test    tests   "))
                be16(pts.Length) : be16(f) : be16(frames.Length) : w.Write({CByte(0), CByte(0)})
                For Each p In pts
                    be16(p(0)) : be16(p(1))
                    w.Write({CByte(p(2)), CByte(p(3)), CByte(p(4)), CByte(p(5))})
                Next
            Next
            Return ms.ToArray
        End Using
    End Function

End Class
