Imports System.IO
Imports System.IO.Compression
Imports ixdevio
Imports jalmeLor
Imports Xunit

''' <summary>
''' Content download and registration against the stand-in web server (stubs/ContentServer) on
''' loopback, the program's web URLs pointed at it through ShowRepository.WebHost.
''' </summary>
<Collection("web")>
Public Class WebTests
    Implements IDisposable

    ''' <summary>
    ''' The port is fixed, and tests in one xUnit collection do not run in parallel, so only one
    ''' server at a time binds it.
    ''' </summary>
    Private Const Port As Integer = 8097
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "webtest_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _server As Process

    Public Sub New()
        Directory.CreateDirectory(_folder)
        Dim exe As String = Path.Combine(LogTests.Bin, "ContentServer.exe")
        ' The server serves and writes files in this test's own folder, which Dispose deletes
        ' afterwards.
        _server = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" ""{_folder}"" {Port}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the server writes its first line of output, so no request is sent before
        ' then.
        _server.StandardOutput.ReadLine()
        ' Points the program's web URLs at the local server for the duration of the test.
        ShowRepository.WebHost = $"http://127.0.0.1:{Port}"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' One test kills the server itself, hence the HasExited check before killing it here.
        If Not _server.HasExited Then _server.Kill()
        ShowRepository.WebHost = Nothing
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Copies each folder of the show (a mount point here or in CI) to another, and removes it.
    ''' </summary>
    Private Shared Sub MoveFolders(source As String, target As String)
        For Each folder In Directory.GetDirectories(source)
            FileIO.FileSystem.CopyDirectory(folder, Path.Combine(target, Path.GetFileName(folder)))
            Directory.Delete(folder, True)
        Next
    End Sub

    <Fact>
    Public Sub FirstRunDownloadsTheNewContentUnpacksItAndTheRepositoryLoadsIt()
        ' The trailing backslash is trimmed so the path works as a plain directory for the folder
        ' moves below.
        Dim show As String = ShowRepository.MUSICSHOW.TrimEnd("\"c)
        Dim aside As String = Path.Combine(_folder, "show")
        Directory.CreateDirectory(Path.Combine(_folder, "Songs"))
        File.WriteAllText(Path.Combine(_folder, "Songs", "Arrived.Song.xml"), "<Song><Length>12</Length><EntityName>Arrived</EntityName></Song>")
        ' includeBaseDirectory True puts the file in the zip under Songs\, and the zip is served
        ' from the server's folder.
        ZipFile.CreateFromDirectory(Path.Combine(_folder, "Songs"), Path.Combine(_folder, "content_20991231.zip"), CompressionLevel.Fastest, True)
        ' The installed show folders are moved aside so the download runs against an empty show.
        MoveFolders(show, aside)
        Try
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            Using owner As New frmShow
                Dim check = New clsContentManager().Content_ManageAsync(owner, False)
                Assert.True(LogTests.WaitFor(Function() check.IsCompleted, 30))
                Assert.True(check.Result)
            End Using
            Assert.True(File.Exists(ShowRepository.MUSICSHOWSUPPORTCONTENT & "content_20991231.zip"))
            ' The song's length of 12 is read back through a fresh repository, which shows that
            ' the unpacked content is loaded.
            Assert.Equal(12, New ShowRepository().GetSong("Arrived").Length)
        Finally
            ' Whatever the download created is removed before the original folders are moved back.
            For Each folder In Directory.GetDirectories(show)
                Directory.Delete(folder, True)
            Next
            MoveFolders(aside, show)
        End Try
    End Sub

    <Fact>
    Public Sub WithTheServerDownTheCheckGoesOnWithTheInstalledShow()
        _server.Kill()
        ' Waiting for exit ensures the check runs against a server that is already gone, and it
        ' must still complete with True.
        _server.WaitForExit()
        Dim check = New clsContentManager().Content_ManageAsync(Nothing, False)
        Assert.True(LogTests.WaitFor(Function() check.IsCompleted, 30))
        Assert.True(check.Result)
    End Sub

    <Fact>
    Public Sub RegistrationPostsTheEmailToTheSubscribeServer()
        Dim product As New clsMusicShow.Product(New ApplicationServices.ApplicationBase(), "", Date.Now, False)
        Assert.True(product.RegisterEmailOnlineAsync("fan@example.org").Result)
        ' The server appends posted registrations to subscribers.txt in its folder, which is where
        ' the email is looked for.
        Assert.Contains("subscriber_email=fan@example.org", File.ReadAllText(Path.Combine(_folder, "subscribers.txt")))
    End Sub

End Class
