Imports ixdevio
Imports Xunit

''' <summary>
''' The show repository writes entries into the show folder and a new repository reads them back.
''' </summary>
Public Class RepositoryTests

    <Fact>
    Public Sub SongAndSetListRoundTripThroughANewRepository()
        ' A dot in a name is part of it; only DMX cue names are device-qualified.
        Dim name As String = "test.v2_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim repo As New ShowRepository()

        ' The entry's typed object is the Song edited below; Commit writes it and returns True on
        ' success.
        Dim songEntry = repo.NewSongEntry()
        Dim song = songEntry.GetTypedObject(Of Song)()
        song.EntityName = name
        song.Length = 42.5
        Assert.True(repo.Commit(songEntry))

        Dim setEntry = repo.NewSetListEntry()
        Dim setlist = setEntry.GetTypedObject(Of SetList)()
        setlist.EntityName = name
        ' Entries are keyed by their order, and SongFile names the song by its entity name, here
        ' the song just committed.
        setlist.SetListEntries.Add(1, New SetList.SetListEntry With {.Order = 1, .SongFile = name})
        Assert.True(repo.Commit(setEntry))

        Try
            ' A second repository reads the show folder afresh, so these values must come from the
            ' committed files, not from repo's memory.
            Dim reread As New ShowRepository()
            Assert.Equal(42.5, reread.GetSong(name).Length)
            ' Single also fails unless exactly one entry came back.
            Assert.Equal(name, reread.GetSetList(name).SetListEntries.Values.Single().SongFile)
        Finally
            ' FullPath is set by the commits; deleting those files leaves the show folder as it
            ' was.
            IO.File.Delete(songEntry.FullPath)
            IO.File.Delete(setEntry.FullPath)
        End Try
    End Sub

    <Fact>
    Public Sub BuiltInDevicesOutliveARefreshAndACueGivenAnotherDeviceIsSavedUnderIt()
        Dim repo As New ShowRepository()
        ' The audio device is built in: it is listed and found although this test wrote no device
        ' file.
        Assert.Contains(ShowRepository.MUSICSHOWDEVICEAUDIO, repo.GetEntityNames(ShowRepository.eEntryType.Device))
        Assert.True(repo.ExistsDeviceEntry(ShowRepository.MUSICSHOWDEVICEAUDIO))

        Dim cueEntry = repo.NewDMXCueEntry()
        Dim cue = cueEntry.GetTypedObject(Of DMXCue)()
        cue.EntityName = "test_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        cue.DeviceName = "example_par"
        Assert.True(repo.Commit(cueEntry))
        ' Kept because the file name holds the device, so the second commit below gives FullPath a
        ' new name and both files must be removed.
        Dim first As String = cueEntry.FullPath
        Try
            cue.DeviceName = "example_spot"
            Assert.True(repo.Commit(cueEntry))
            ' The new name is device, dot, cue name, dot and the rest, e.g.
            ' example_spot.test_1a2b3c4d.…
            Assert.StartsWith($"example_spot.{cue.EntityName}.", IO.Path.GetFileName(cueEntry.FullPath))
        Finally
            IO.File.Delete(first)
            IO.File.Delete(cueEntry.FullPath)
        End Try
    End Sub

    <Fact>
    Public Sub ExtendingASongKeepsTheSceneAtItsOldLength()
        Dim song As New Song()
        song.Create("extend", 120)
        ' A scene at 120, the song's old length, so it sits at the old end.
        song.Scenes.Scene_Update(New Scenes.ScenesEntry With {.Elapsed = 120, .EntityName = "last"})
        song.AdjustLength(150)
        Assert.Equal("last", song.Scenes.ScenesEntries(120).EntityName)
        ' Key 32766 holds the entry whose Value is the length (as in ShowTests' song XML); it
        ' takes 150 while the scene at 120 keeps its key.
        Assert.Equal(150.0, song.Scenes.ScenesEntries(32766).Value)
    End Sub

    ''' <summary>What frmSupport's Validate shows for a config whose scene names no device.</summary>
    <Theory>
    <InlineData(GetType(HeliosConfig))>
    <InlineData(GetType(ShowConfig))>
    <InlineData(GetType(SwitchConfig))>
    Public Sub AConfigThatFailsValidationKeepsItsReasons(kind As Type)
        ' CreateInstance returns Object, so SceneList, Validate and lorvitroMessages below are
        ' bound late, at run time, which lets one body test all three config types.
        Dim config = Activator.CreateInstance(kind)
        Dim scene As New Scenes.ScenesEntry With {.Elapsed = 1}
        scene.ShowCues.Devicecue_Update(New AudioCue With {.DeviceName = "no such device", .Slot = 1})
        config.SceneList.Scenes.Scene_Update(scene)
        Assert.False(config.Validate(lorvitroBase.eValidateType.Shallow))
        ' Joining every message text with | lets Contains find the device name in any one of them.
        Assert.Contains("no such device", String.Join("|", DirectCast(config.lorvitroMessages, lorvitroMessages).All.Select(Function(m) m.Content.Text)))
    End Sub

End Class
