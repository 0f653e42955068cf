Imports ixdevio
Imports Xunit

''' <summary>
''' jalmeLor started once from bin as a person starts it (as in MainTests: own HOME and TMPDIR, dialogs
''' answered with xdotool), on the shipped show data plus a song, a set list and a song with a cue for a
''' device that does not exist, written here. Its window is clicked at the designer's places; the DMX cues
''' are read where welroRix's Open DMX stand-in records the frames it is sent ($TMPDIR/ftd2xx-frames.txt).
''' </summary>
Public Class ShowApp
    Implements IDisposable

    Friend ReadOnly Home As String = IO.Path.Combine(IO.Path.GetTempPath(), "showtests_" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Id As String = "showtest_" & Guid.NewGuid().ToString("N").Substring(0, 6)
    Private ReadOnly _files As New List(Of String)
    Private _main As String
    Private _xvfb As Process

    Public Sub New()
        ' Entries at 0, 1, the end (3 s) and after its post pause with the par's four channels; the set
        ' list plays it, then after a 3 s Next delay example.
        Write("Songs/" & Id & ".Song.xml", SongXml(Id, "example_par", "11,12,13,14", "21,22,23,24", "31,32,33,34", "41,42,43,44"))
        Write("Songs/" & Id & "_bad.Song.xml", SongXml(Id & "_bad", Id & "_nodevice", "1", "2", "3", "4"))
        Write("SetLists/" & Id & ".SetList.xml", "<SetList><EntityName>" & Id & "</EntityName>" & SetEntry(1, Id, 3) & SetEntry(2, "example") & "</SetList>")
        ' The help opens with the first opener WinEnviron.GetDefaultBrowserPath finds on PATH: this one notes its argument.
        Dim opener = IO.Path.Combine(IO.Directory.CreateDirectory(IO.Path.Combine(Home, "bin")).FullName, "xdg-open")
        IO.File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Home & "/opened""" & vbLf)
        Process.Start("chmod", $"+x ""{opener}""").WaitForExit()

        ' Its own X screen, large enough for the main window beside the helpers' windows.
        _xvfb = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1600x1000x24 -nolisten tcp") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        MainTests.Display = ":" & _xvfb.StandardOutput.ReadLine()
        Dim info As New ProcessStartInfo("mono", $"""{IO.Path.Combine(LogTests.Bin, "jalmeLor.exe")}""") With {.UseShellExecute = False}
        info.EnvironmentVariables("HOME") = Home
        info.EnvironmentVariables("TMPDIR") = IO.Directory.CreateDirectory(IO.Path.Combine(Home, "tmp")).FullName
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("DISPLAY") = MainTests.Display
        info.EnvironmentVariables("PATH") = IO.Path.GetDirectoryName(opener) & ":" & Environment.GetEnvironmentVariable("PATH")
        Process.Start(info)
        ' Helpers not built are reported one by one (OK goes on); the registration is cancelled.
        Assert.True(LogTests.WaitFor(Function()
                                         If MainTests.Shown("Initialization Error") Then Key("Initialization Error", "Return")
                                         If MainTests.Shown("Registration") Then Key("Registration", "Escape")
                                         _main = MainTests.Xdo("search --name ""^Music Show$""").OrderByDescending(Function(w) Geometry(w).Width).FirstOrDefault()
                                         Return Not MainTests.Shown("Registration") AndAlso _main IsNot Nothing AndAlso Geometry(_main).Width > 500 AndAlso Button("warm") IsNot Nothing
                                     End Function, 240))
        ' Out of the way of the helpers' windows, which open at the top left.
        MainTests.Xdo($"windowmove --sync {_main} 520 440")
    End Sub

    Private Sub Write(file As String, xml As String)
        _files.Add("/Music Show/" & file)
        IO.File.WriteAllText("/Music Show/" & file, "<?xml version=""1.0"" encoding=""utf-8""?>" & xml)
    End Sub

    Private Shared Function SongXml(name As String, device As String, ParamArray dmx() As String) As String
        Dim entry = Function(elapsed As Integer, value As Integer, cue As String) $"<SceneEntry><EntityName /><Elapsed>{elapsed}</Elapsed><Notes /><Value>{value}</Value><ShowCues>" &
            If(cue Is Nothing, "", $"<DMXCue><Slot>1</Slot><DeviceName>{device}</DeviceName><EntityName /><Action>Play</Action><DMXString>{cue}</DMXString></DMXCue>") & "</ShowCues></SceneEntry>"
        Return $"<Song><Length>3</Length><EntityName>{name}</EntityName><Scenes><Origin>Song</Origin>" & entry(-2, 0, Nothing) & entry(0, 0, dmx(0)) & entry(1, 0, dmx(1)) &
            entry(32766, 3, dmx(2)) & entry(32767, 1, Nothing) & entry(32768, 0, dmx(3)) & "</Scenes></Song>"
    End Function

    Private Shared Function SetEntry(order As Integer, song As String, Optional nextDelay As Integer = 0) As String
        Return $"<SetListEntry><NextCommand>{If(nextDelay > 0, 1, 0)}</NextCommand><NextDelay>{nextDelay}</NextDelay><Order>{order}</Order><PlayCommand>0</PlayCommand><PlayDelay>0</PlayDelay><SongFile>{song}</SongFile></SetListEntry>"
    End Function

    Friend Shared Function Geometry(window As String) As Rectangle
        Dim shell = MainTests.Xdo($"getwindowgeometry --shell {window}").Select(Function(l) l.Split("="c)).Where(Function(p) p.Length = 2).ToDictionary(Function(p) p(0), Function(p) CInt(p(1)))
        If Not shell.ContainsKey("X") Then Return Rectangle.Empty
        Return New Rectangle(shell("X"), shell("Y"), shell("WIDTH"), shell("HEIGHT"))
    End Function

    Friend Sub Key(title As String, keys As String)
        MainTests.Act(title, $"key {keys}")
    End Sub

    ''' <summary>
    ''' The control named by its text in the main window (or in the toplevel of that title), leftmost first.
    ''' </summary>
    Friend Function Button(text As String, Optional index As Integer = 0, Optional toplevel As String = Nothing) As String
        Dim window = If(toplevel Is Nothing, _main, MainTests.Xdo($"search --name ""^{toplevel}$""").FirstOrDefault())
        If window Is Nothing Then Return Nothing
        Return MainTests.Xdo($"-tree -id {window}", "xwininfo").Where(Function(l) l.Contains($" ""{text}"": ")).Select(Function(l) l.Trim().Split(" "c)).
            OrderBy(Function(f) CInt(f.Last().Split("+"c)(1))).Select(Function(f) Convert.ToInt64(f(0), 16).ToString()).ElementAtOrDefault(index)
    End Function

    Friend Sub Click(window As String, Optional x As Integer = 8, Optional y As Integer = 6)
        MainTests.Xdo($"mousemove --window {window} {x} {y} click 1")
        Threading.Thread.Sleep(500)
    End Sub

    ''' <summary>
    ''' Clicks the main window at a designer position (a group's location plus its button's, plus a few pixels).
    ''' </summary>
    Friend Sub Click(x As Integer, y As Integer)
        Click(_main, x, y)
    End Sub

    ''' <summary>
    ''' Double-clicks the entry in PromptForSelection's list, which holds a group's names sorted; a group
    ''' of one is taken without the prompt.
    ''' </summary>
    Friend Sub Pick(type As String, folder As String, name As String)
        Dim names = IO.Directory.GetFiles("/Music Show/" & folder, "*." & type & ".xml").Select(Function(f) IO.Path.GetFileName(f).Replace("." & type & ".xml", "")).ToList()
        names.Sort(StringComparer.OrdinalIgnoreCase)
        If names.Count = 1 Then Return
        Assert.True(LogTests.WaitFor(Function() MainTests.Shown("Select " & type), 20))
        MainTests.Xdo($"mousemove --window {MainTests.Xdo($"search --name ""^Select {type}$""")(0)} 30 {33 + 14 * names.IndexOf(name)} click --repeat 2 --delay 100 1")
        Threading.Thread.Sleep(500)
    End Sub

    ''' <summary>
    ''' Waits for the DMX universe to start with these channel values.
    ''' </summary>
    Friend Function Frame(channels As String) As Boolean
        Dim record = IO.Path.Combine(Home, "tmp", "ftd2xx-frames.txt")
        Return LogTests.WaitFor(Function()
                                    Using reader As New IO.StreamReader(New IO.FileStream(record, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
                                        Dim last = reader.ReadToEnd().TrimEnd().Split(ChrW(10)).Last()
                                        Return last.Substring(last.IndexOf("ch=") + 3).StartsWith(channels & ",")
                                    End Using
                                End Function, 20)
    End Function

    Friend Function Running(exe As String) As Boolean
        Return Process.GetProcesses().Any(Function(p)
                                              Try
                                                  Return IO.File.ReadAllText($"/proc/{p.Id}/environ").Contains("HOME=" & Home & ChrW(0)) AndAlso IO.File.ReadAllText($"/proc/{p.Id}/cmdline").Contains(exe)
                                              Catch
                                                  Return False
                                              End Try
                                          End Function)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Process.GetProcesses()
            Try
                If IO.File.ReadAllText($"/proc/{p.Id}/environ").Contains("HOME=" & Home & ChrW(0)) Then p.Kill()
            Catch
            End Try
        Next
        Threading.Thread.Sleep(500)
        _xvfb.Kill()
        MainTests.Display = Nothing
        For Each f In _files
            IO.File.Delete(f)
        Next
        If IO.Directory.Exists(Home) Then IO.Directory.Delete(Home, True)
    End Sub
End Class

<Collection("renneFen")>
Public Class ShowTests
    Implements IClassFixture(Of ShowApp)

    Private ReadOnly _show As ShowApp

    Public Sub New(show As ShowApp)
        _show = show
    End Sub

    <Fact>
    Public Sub SongPlaysItsScenesOnItsTimelineAndStopsResumesRestarts()
        With _show
            .Click(240, 31)
            .Pick("Song", "Songs", .Id)
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("file: " & .Id), 20), "step 1")
            ' Load again, and OK with nothing picked: the loaded song stays.
            .Click(240, 31)
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("Select Song"), 20))
            .Key("Select Song", "Return")
            .Click(372, 31)
            Assert.True(.Frame("11,12,13,14"), "step 2")
            Assert.True(.Frame("21,22,23,24"), "step 3")
            ' Stop, then Restart: from the top, so the entry at 0 comes again.
            .Click(428, 31)
            .Click(482, 31)
            Assert.True(.Frame("11,12,13,14"), "step 4")
            Assert.True(.Frame("21,22,23,24"), "step 5")
            ' Stop, then Resume: on to the end entry.
            .Click(428, 31)
            .Click(306, 31)
            Assert.True(.Frame("31,32,33,34"), "step 6")
            ' Play inside the 1 s post pause: from the top again, and on past the pause's end.
            .Click(372, 31)
            Assert.True(.Frame("11,12,13,14"), "step 7")
            Assert.True(.Frame("21,22,23,24"), "step 8")
        End With
    End Sub

    <Fact>
    Public Sub SetListLoadsItsFirstSongPagesWithItsButtonAndAClickAndMovesOnAfterItsNextDelay()
        With _show
            .Click(237, 141)
            .Pick("SetList", "SetLists", .Id)
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("file: " & .Id), 20), "step 7")
            ' Load again, and OK with nothing picked: the loaded list stays, and Next pages it.
            .Click(237, 141)
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("Select SetList"), 20))
            .Key("Select SetList", "Return")
            .Click(459, 139)
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("file: example"), 20), "step 8")
            ' A click on the first song in the set.
            .Click(260, 185)
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("file: " & .Id), 20), "step 9")
            ' Play, and Play again inside the Next delay after the post cue: the replay reaches its end,
            ' and the list moves on only after the replay's own Next delay.
            .Click(372, 31)
            Assert.True(.Frame("31,32,33,34") AndAlso .Frame("41,42,43,44"), "step 10")
            .Click(372, 31)
            Assert.True(.Frame("11,12,13,14"), "step 11")
            Assert.True(.Frame("31,32,33,34"), "step 12")
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("file: example"), 20), "step 13")
            ' Another set list, one song long, loaded at song 2: it starts at its first song, and Play plays it.
            .Click(237, 141)
            .Pick("SetList", "SetLists", "example")
            .Click(372, 31)
            Assert.True(.Frame("255,128,0,255,128,64,200"), "step 14")
            .Click(428, 31)
        End With
    End Sub

    <Fact>
    Public Sub SceneListSendsEachStepItsButtonsReachAndStopsAtItsLast()
        With _show
            .Click(25, 141)
            .Pick("SceneList", "SceneLists", "example")
            Assert.True(.Frame("255,128,0,255,128,64,200"))
            ' Load again, and OK with nothing picked: the loaded list stays, and > steps it on.
            .Click(25, 141)
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("Select SceneList"), 20))
            .Key("Select SceneList", "Return")
            .Click(198, 139)
            Assert.True(.Frame("0,64,255,255,64,128,200"))
            .Click(198, 139)
            Assert.True(.Frame("0,0,0,0,128,128,0"))
            ' The last step: > sends nothing more.
            .Click(198, 139)
            .Click(168, 139)
            Assert.True(.Frame("0,64,255,255,64,128,200"))
        End With
    End Sub

    <Fact>
    Public Sub SingleSceneSendsItsCuesAndDmxOffDarkens()
        With _show
            .Click(.Button("dmx off"))
            Assert.True(.Frame("0,0,0,0,0,0,0"))
            .Click(23, 33)
            .Pick("Scene", "Scenes", "example")
            Assert.True(.Frame("255,128,0,255,128,64,200"))
        End With
    End Sub

    <Fact>
    Public Sub PresetsOfTheLoadedShowConfigSendTheirScenes()
        With _show
            .Click(.Button("load"))
            .Pick("ShowConfig", "", "example")
            .Click(.Button("cold"))
            Assert.True(.Frame("0,64,255,255,64,128,200"))
            .Click(.Button("warm"))
            Assert.True(.Frame("255,128,0,255,128,64,200"))
        End With
    End Sub

    <Fact>
    Public Sub SupportExitReachesTheCountdownAndValidateReportsTheSongWithAMissingDevice()
        With _show
            Dim reports = ShowRepository.MUSICSHOWSUPPORTREPORTS.Replace("\", "/")
            Dim before = If(IO.Directory.Exists(reports), IO.Directory.GetFiles(reports, "repository_*.csv"), {})
            .Click(.Button("Support"))
            Assert.True(LogTests.WaitFor(Function() .Button("Validate", toplevel:="lorvitroSupport") IsNot Nothing, 20))
            Assert.True(.Running("syraLor.exe"))
            ' The Exit buttons from the left: av, switch, countdown.
            .Click(.Button("Exit", 2, "lorvitroSupport"))
            Assert.True(LogTests.WaitFor(Function() Not .Running("syraLor.exe"), 20))
            .Click(.Button("Validate", toplevel:="lorvitroSupport"))
            Dim report As String = Nothing
            Assert.True(LogTests.WaitFor(Function()
                                             report = IO.Directory.GetFiles(reports, "repository_*.csv").Except(before).FirstOrDefault()
                                             Return report IsNot Nothing
                                         End Function, 60))
            Dim row = IO.File.ReadAllText(report).Split(ChrW(10)).First(Function(l) l.StartsWith($"""{.Id}_bad"",""Song"""))
            Assert.Matches("(Shallow|Deep)Failed", row)
            MainTests.Xdo("key Return")
            IO.File.Delete(report)
            .Click(.Button("End", toplevel:="lorvitroSupport"))
        End With
    End Sub

    <Fact>
    Public Sub SupportRePosReachesTheSheetServer()
        With _show
            Dim sheet = MainTests.Xdo("search --name ""^lanvoZo$""")(0)
            MainTests.Xdo($"windowmove --sync {sheet} 300 500")
            .Click(.Button("Support"))
            ' The RePos buttons from the left: log, av, switch, countdown, show, sheet.
            Assert.True(LogTests.WaitFor(Function() .Button("RePos", 5, "lorvitroSupport") IsNot Nothing, 20))
            .Click(.Button("RePos", 5, "lorvitroSupport"))
            Assert.True(LogTests.WaitFor(Function() ShowApp.Geometry(sheet).Location = Point.Empty, 20))
            .Click(.Button("End", toplevel:="lorvitroSupport"))
        End With
    End Sub

    <Fact>
    Public Sub UpdatesVersionSaysABuildVelopackDidNotInstallIsInDevelopment()
        With _show
            .Click(.Button("Updates"))
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("Version"), 20))
            .Click(.Button("Version", toplevel:="Updates"))
            Assert.True(LogTests.WaitFor(Function() MainTests.Shown("Development Mode"), 30))
            .Key("Development Mode", "Return")
        End With
    End Sub

    <Fact>
    Public Sub HelpOpensTheShippedPageAtItsSectionWithTheDefaultBrowser()
        With _show
            .Click(.Button("Help"))
            Dim opened = IO.Path.Combine(.Home, "opened")
            Assert.True(LogTests.WaitFor(Function() IO.File.Exists(opened), 20))
            Assert.Equal("file:///Music%20Show/Support/Documentation/music-show.html#MusicShow", IO.File.ReadAllText(opened).Trim())
        End With
    End Sub
End Class
