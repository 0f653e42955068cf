Imports Xunit

''' <summary>
''' The main program jalmeLor started from bin as a person starts it, on the test's X display; its
''' dialogs are answered with xdotool (Mono gives every control an X window named by its text).
''' Each run has its own HOME and TMPDIR, so its own user settings and its own IPC pipes.
''' </summary>
<Collection("renneFen")>
Public Class MainTests
    Implements IDisposable

    Private ReadOnly Home As String = IO.Path.Combine(IO.Path.GetTempPath(), "maintests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Exe As String = IO.Path.Combine(LogTests.Bin, "jalmeLor.exe")
    Private _app As Process

    ''' <summary>
    ''' Mono keeps user settings under HOME in a folder named by the SHA-1 of the exe's URL.
    ''' </summary>
    Private ReadOnly Property UserConfig As String
        Get
            Dim hash = Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("file://" & Exe))
            Dim folder = "jalmeLor.exe_Url_" & String.Concat(hash.Select(Function(b) b.ToString("x2")))
            Return IO.Path.Combine(Home, ".local/share/jalmeLor", folder, "user.config")
        End Get
    End Property

    Private Sub Start(Optional fakedate As String = Nothing)
        Dim info = If(fakedate Is Nothing, New ProcessStartInfo("mono", $"""{Exe}"""), New ProcessStartInfo("faketime", $"""{fakedate}"" mono ""{Exe}"""))
        info.UseShellExecute = False
        info.EnvironmentVariables("HOME") = Home
        info.EnvironmentVariables("TMPDIR") = IO.Directory.CreateDirectory(IO.Path.Combine(Home, "tmp")).FullName
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("FAKETIME_DONT_FAKE_MONOTONIC") = "1"
        _app = Process.Start(info)
    End Sub

    ''' <summary>
    ''' The X display xdotool works on; Nothing for the test's own.
    ''' </summary>
    Friend Shared Display As String

    Friend Shared Function Xdo(args As String, Optional tool As String = "xdotool") As String()
        Dim info As New ProcessStartInfo(tool, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        If Display IsNot Nothing Then info.EnvironmentVariables("DISPLAY") = Display
        Using p = Process.Start(info)
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out.Split({ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    Friend Shared Function Shown(title As String) As Boolean
        Return Xdo($"search --name ""^{title}$""").Any()
    End Function

    ''' <summary>
    ''' Waits for the window, then points at (x, y) in it and does the xdotool actions there.
    ''' </summary>
    Private Function Answer(title As String, actions As String, Optional x As Integer = 10, Optional y As Integer = 10) As Boolean
        If Not LogTests.WaitFor(Function() Shown(title) OrElse _app.HasExited, 30) OrElse _app.HasExited Then Return False
        Act(title, actions, x, y)
        Return True
    End Function

    ''' <summary>
    ''' Points at (x, y) in the window of that title and does the xdotool actions there. A dialog can be
    ''' named before Mono has placed it: it is let settle, and given the keyboard.
    ''' </summary>
    Friend Shared Sub Act(title As String, actions As String, Optional x As Integer = 10, Optional y As Integer = 10)
        Dim win = Xdo($"search --name ""^{title}$""")(0)
        Xdo($"sleep 0.5 windowfocus {win} mousemove --window {win} {x} {y} {actions}")
    End Sub

    <Fact>
    Public Sub FirstStartBeginsTheTrialAndOpensTheMainWindowWhichEndSavesAndCloses()
        Start()
        ' Helpers not built yet are reported one by one (OK goes on); the registration is cancelled.
        Dim registered As Boolean = False
        Assert.True(LogTests.WaitFor(Function()
                                         If Shown("Initialization Error") Then Answer("Initialization Error", "key Return")
                                         If Shown("Registration") Then registered = Answer("Registration", "key Escape")
                                         Return registered AndAlso Not Shown("Registration") AndAlso Not Shown("Build Music Show.*") AndAlso Shown("warm")
                                     End Function, 240))
        Assert.Matches("name=""FirstRun"" serializeAs=""String"">\s*<value>False</value>", IO.File.ReadAllText(UserConfig))
        Answer("End", "click 1")
        Assert.True(_app.WaitForExit(30000))
        Dim settings = IO.File.ReadAllText(UserConfig)
        Assert.Matches("name=""ShowConfig"" serializeAs=""String"">\s*<value>example</value>", settings)
    End Sub

    <Fact>
    Public Sub PastTheVersionsSunsetTheGateShowsVersionExpiredAndNoMainWindow()
        Start("2028-03-01 10:00:00")
        Assert.True(Answer("Version Expired", "key Return"))
        Assert.True(_app.WaitForExit(20000))
    End Sub

    <Fact>
    Public Sub AfterTheTrialTheGateOffersTheLicenceScreenWhichRefusesAWrongKey()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(UserConfig))
        IO.File.WriteAllText(UserConfig, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><configSections>" &
            "<sectionGroup name=""userSettings"" type=""System.Configuration.UserSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"">" &
            "<section name=""jalmeLor.My.MySettings"" type=""System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"" requirePermission=""false"" />" &
            "</sectionGroup></configSections><userSettings><jalmeLor.My.MySettings>" &
            "<setting name=""FirstRun"" serializeAs=""String""><value>False</value></setting>" &
            $"<setting name=""TrialStartDate"" serializeAs=""String""><value>{Now.AddDays(-40).ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)}</value></setting>" &
            "</jalmeLor.My.MySettings></userSettings></configuration>")
        Start()
        Assert.True(Answer("Trial Expired", "key Return"))
        Assert.True(LogTests.WaitFor(Function() Shown("Unregistered \(Trial Expired\)"), 20))
        ' The licence number box, then Enter saves.
        Assert.True(Answer("License Info.*", "click 1 type ABCDE12345ABCDE12345", 300, 88))
        Xdo("key Return")
        Assert.True(Answer("Activation Failed", "key Return"))
        Assert.True(Answer("License Info.*", "key Escape", 300, 88))
        Assert.True(_app.WaitForExit(20000))
        Assert.DoesNotContain("ABCDE", IO.File.ReadAllText(UserConfig))
    End Sub

    ''' <summary>
    ''' Ends what this test's runs started (found by their HOME) and removes that HOME.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Process.GetProcesses()
            Try
                If IO.File.ReadAllText($"/proc/{p.Id}/environ").Contains("HOME=" & Home & ChrW(0)) Then p.Kill()
            Catch
            End Try
        Next
        Threading.Thread.Sleep(500)
        If IO.Directory.Exists(Home) Then IO.Directory.Delete(Home, True)
    End Sub
End Class
