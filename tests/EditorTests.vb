Imports ixdevio
Imports Xunit

''' <summary>
''' The show editors of jalmeLor and cyvoVan, created and opened as frmSupport opens them; their
''' modal prompts and message boxes are answered by a timer, as a person would.
''' </summary>
<Collection("renneFen")>
Public Class EditorTests
    Implements IDisposable

    ''' <summary>
    ''' Answers each new modal form with the first waiting step whose key is in its caption; a step
    ''' acts on the form (picks a list item, types, presses a button). A form no step fits is
    ''' cancelled. Seen notes every caption.
    ''' </summary>
    Friend Class Script
        Implements IDisposable
        ''' <summary>
        ''' Captions of every modal form the timer takes up, whether answered or cancelled, in the
        ''' order they came. Tests compare this list with the prompts they expect.
        ''' </summary>
        Public ReadOnly Seen As New List(Of String)
        ''' <summary>
        ''' Steps are kept in the order On added them. FindIndex hands a caption to the first
        ''' waiting step whose key it contains, and a used step is removed. A key of "" fits every
        ''' caption, and a key that is part of another, such as "Select" within "Select Device",
        ''' must come after it, or it would take that prompt.
        ''' </summary>
        Private ReadOnly steps As New List(Of KeyValuePair(Of String, Action(Of Form)))
        ''' <summary>
        ''' Each form is answered at most once, even if it stays open for several ticks.
        ''' </summary>
        Private ReadOnly handled As New HashSet(Of Form)
        Private WithEvents timer As New Timer With {.Interval = 100}
        Public Sub New()
            ' Forms already open when the script is made count as handled, so they are never
            ' answered.
            For Each f As Form In Application.OpenForms : handled.Add(f) : Next
            timer.Start()
        End Sub
        Public Function [On](key As String, a As Action(Of Form)) As Script
            steps.Add(New KeyValuePair(Of String, Action(Of Form))(key, a))
            Return Me
        End Function
        Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
            ' Only visible modal forms count, and the last such form in OpenForms is taken as the
            ' top.
            Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.Modal)
            If top Is Nothing OrElse handled.Contains(top) Then Exit Sub
            handled.Add(top)
            Seen.Add(top.Text)
            Dim i As Integer = steps.FindIndex(Function(st) top.Text.Contains(st.Key))
            ' A caption that no step fits is cancelled but still noted in Seen, so an unexpected
            ' prompt shows up in the compared list.
            If i < 0 Then top.DialogResult = DialogResult.Cancel : Exit Sub
            Dim a = steps(i).Value
            ' The step is removed before its action runs. If the action starts a modal loop in
            ' which the timer ticks again, the same step cannot be used twice.
            steps.RemoveAt(i)
            a(top)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposing the timer stops the ticks. RunEditor and the Using blocks dispose the
            ' script once the window under test has closed.
            timer.Dispose()
        End Sub
    End Class

    ''' <summary>Picks the list item that starts with text and presses OK.</summary>
    Friend Shared Function Pick(text As String) As Action(Of Form)
        Return Sub(f)
                   ' All also searches nested controls, and First throws when the form has no list
                   ' box.
                   Dim list = All(Of ListBox)(f).First()
                   ' The first item whose text starts with text is selected, so Pick("") takes the
                   ' first item. When nothing matches, the selection is left empty and OK is still
                   ' pressed.
                   list.SelectedItem = list.Items.Cast(Of Object).FirstOrDefault(Function(i) i.ToString.StartsWith(text))
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>Types text in the prompt's box and presses OK.</summary>
    Friend Shared Function Type(text As String) As Action(Of Form)
        Return Sub(f)
                   ' A number box wins over a text box. CDec reads the text in the current
                   ' culture.
                   Dim number = All(Of NumericUpDown)(f).FirstOrDefault()
                   If number IsNot Nothing Then number.Value = CDec(text) Else All(Of TextBox)(f).First().Text = text
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>Closes the dialog (a message box) with the given answer.</summary>
    Friend Shared Function Press(answer As DialogResult) As Action(Of Form)
        ' Setting DialogResult on a modal form closes it with that answer.
        Return Sub(f) f.DialogResult = answer
    End Function

    Friend Shared Function All(Of T As Control)(root As Control) As IEnumerable(Of T)
        ' Depth-first: each child's descendants come before the child itself, so First returns the
        ' deepest match in the first branch that has one. root itself is never included.
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) All(Of T)(c).Concat(If(TypeOf c Is T, {DirectCast(c, T)}, {})))
    End Function

    ''' <summary>
    ''' Shared so that the Shared helpers, such as WriteIlda, can register files. Each test's files
    ''' are deleted, and the list is cleared, in Dispose.
    ''' </summary>
    Private Shared ReadOnly made As New List(Of String)

    Public Sub New()
        ' Each test sets a Windows Forms context on its own thread, so work posted back during the
        ' test returns to this thread.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' As modMain.Main and frmSupport_Load start them: the product (trial, no key), then the
        ' repositories.
        If clsMusicShow.Product.Current Is Nothing Then jalmeLor.modMain.product = New clsMusicShow.Product(New ApplicationServices.ApplicationBase(), "", Date.Today, False)
        ' The repositories are likewise made only once and then shared by every later test in the
        ' run.
        If jalmeLor.modMain.ShowRepository Is Nothing Then
            jalmeLor.modMain.ShowRepository = New ShowRepository()
            jalmeLor.modMain.InitDMXRepository(Nothing)
            ' Without a shipped DMX config the editors get a new one, as frmShow would have one.
            If jalmeLor.modMain.DMXRepository Is Nothing Then jalmeLor.modMain.DMXRepository = New DMXRepository(ShowRepository.Current.NewDMXConfigEntry())
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In made
            ' A file is skipped when its test failed before creating it.
            If IO.File.Exists(f) Then IO.File.Delete(f)
        Next
        made.Clear()
        ' Any renneFen process started by an editor is ended after every test.
        LogTests.Kill("renneFen.exe")
    End Sub

    ''' <summary>
    ''' Opens frmScene as frmSupport does for the kind, and runs shown once it is up.
    ''' </summary>
    Private Shared Sub RunEditor(kind As ShowRepository.eEntryType, script As Script, Optional shown As Action(Of jalmeLor.frmScene) = Nothing)
        ' The script is disposed with the editor, so its timer stops once the editor has closed.
        Using editor As New jalmeLor.frmScene(), s As Script = script
            editor.SetupEditor(kind, "")
            ' shown runs from the Shown event, inside the modal loop, where the script's timer can
            ' answer the prompts opened by shown's clicks.
            AddHandler editor.Shown, Sub() If shown IsNot Nothing Then shown(editor)
            editor.ShowDialog()
        End Using
    End Sub

    <Theory>
    <InlineData(ShowRepository.eEntryType.Song)>
    <InlineData(ShowRepository.eEntryType.SceneList)>
    <InlineData(ShowRepository.eEntryType.Scene)>
    <InlineData(ShowRepository.eEntryType.AVConfig)>
    <InlineData(ShowRepository.eEntryType.ShowConfig)>
    <InlineData(ShowRepository.eEntryType.SwitchConfig)>
    <InlineData(ShowRepository.eEntryType.HeliosConfig)>
    <InlineData(ShowRepository.eEntryType.DMXConfig)>
    Public Sub SceneEditorMakesNewEntrySavesAndLoadsIt(kind As ShowRepository.eEntryType)
        Dim title As String = "edtest " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The steps answer the start prompt with New, give the title and a length of 2:00, press
        ' OK on the next other window, and say Yes on leaving. Because the "" step sits before
        ' "Confirm Exit" in the list, it would also take a Confirm Exit prompt that arrives while
        ' it is still waiting.
        RunEditor(kind, New Script().On("Music Show", Pick("New")).On("Title", Type(title)).On("Length", Type("2:00")).On("", Press(DialogResult.OK)).On("Confirm Exit", Press(DialogResult.Yes)),
                  Sub(editor)
                      editor.btnSave.PerformClick()
                      editor.btnEnd.PerformClick()
                  End Sub)
        ' The entry is looked up by kind, then by title.
        Dim saved As ShowRepository.ShowEntry = ShowRepository.Current(kind)(title)
        ' The path is recorded before the asserts, so the file is deleted even if one of them
        ' fails.
        made.Add(saved.FullPath)
        Assert.True(IO.File.Exists(saved.FullPath), saved.FullPath)
        ' A new scene holds the entry its Load sends.
        If kind = ShowRepository.eEntryType.Scene Then Assert.NotNull(saved.GetTypedObject(Of Scene)().Scenes.Entry(0))
        ' Found by a scan, loaded and saved over itself: the old file goes to the backups first,
        ' and the entry stays listed once. Save As then lists the copy beside it,
        ' and the editor names the copy's file.
        ShowRepository.Current.RefreshGroup(kind)
        RunEditor(kind, New Script().On("Music Show", Pick("Load")).On("Select", Pick(title)).On("", Press(DialogResult.OK)).On("Title", Type(title & "b")).On("", Press(DialogResult.OK)).On("Confirm Exit", Press(DialogResult.Yes)),
                  Sub(editor)
                      ' The loaded entry carries the random title made by the first run.
                      Assert.Equal(title, editor.tbTitle.Text)
                      editor.btnSave.PerformClick()
                      ' Save As takes its title, title & "b", from the script, and the editor then
                      ' shows a file name containing title & "b.".
                      editor.btnSaveAs.PerformClick()
                      Assert.Contains(title & "b.", editor.tbfile.Text)
                      editor.btnEnd.PerformClick()
                  End Sub)
        ' Backups of the original are found with title & ".*", a pattern that cannot match the
        ' copy's names because those have "b" before the dot.
        Dim backups = IO.Directory.GetFiles(ShowRepository.MUSICSHOWSUPPORTBACKUPS.Replace("\", "/"), title & ".*")
        made.AddRange(backups)
        made.Add(ShowRepository.Current(kind)(title & "b").FullPath)
        ' At least one backup shows that the file which was saved over was kept.
        Assert.NotEmpty(backups)
        Assert.Single(ShowRepository.Current(kind).Where(Function(e) e.EntityName = title))
        Assert.Single(ShowRepository.Current(kind).Where(Function(e) e.EntityName = title & "b"))
    End Sub
    ''' <summary>
    ''' Right-clicks a grid cell of the editor (row -1 is the header, whose click Mono raises as a
    ''' column header click) and clicks an item of the menu that opens.
    ''' </summary>
    Private Shared Sub CellMenu(editor As jalmeLor.frmScene, row As Integer, col As Integer, menu As String, Optional item As Integer = 0)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' Both handlers are protected members of the grid, reached by reflection. The event args
        ' carry the column, the row and a right button.
        Invoke(editor.dgvScenes, If(row = -1, "OnColumnHeaderMouseClick", "OnCellMouseClick"), New DataGridViewCellMouseEventArgs(col, row, 1, 1, New MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0)))
        ' The editor's menus are held in private fields named "_" plus the menu's name.
        Dim strip = DirectCast(GetType(jalmeLor.frmScene).GetField("_" & menu, flags).GetValue(editor), ContextMenuStrip)
        strip.Close()
        ' Items are chosen by index, the first one by default.
        strip.Items(item).PerformClick()
    End Sub

    <Fact>
    Public Sub SongCellOpensCueEditorAndItsCueLandsInTheGridAndTheFile()
        Dim title As String = "edtest " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim cell As String = Nothing
        ' New entry, title and length; the camera in the device prompt; the cue editor set to Show
        ' and saved; OK on any other window; Yes on leaving.
        Dim script = New Script().On("Music Show", Pick("New")).On("Title", Type(title)).On("Length", Type("2:00")).On("Select Device", Pick(ShowRepository.MUSICSHOWDEVICECAMERA)).
            On("Cue Editor", Sub(f)
                                 Dim cue = DirectCast(f, jalmeLor.frmCue)
                                 cue.rbshow.Checked = True
                                 cue.btnsave.PerformClick()
                             End Sub).On("", Press(DialogResult.OK)).On("Confirm Exit", Press(DialogResult.Yes))
        RunEditor(ShowRepository.eEntryType.Song, script,
                  Sub(editor)
                      ' Right-clicking the header of column 2 and taking the first item lets the
                      ' device prompt set that column to the camera.
                      CellMenu(editor, -1, 2, "cmsDeviceHeader")
                      Assert.Equal(ShowRepository.MUSICSHOWDEVICECAMERA, editor.dgvScenes.Columns(2).HeaderText)
                      ' The START row is found by the text of its first cell, not by a fixed
                      ' index.
                      Dim start As Integer = editor.dgvScenes.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value).StartsWith("START (")).Index
                      ' The first item of the cell menu opens the cue editor for that row and
                      ' column.
                      CellMenu(editor, start, 2, "cmsDeviceCell")
                      ' Captured inside shown, before the editor is disposed.
                      cell = CStr(editor.dgvScenes.Rows(start).Cells(2).Value)
                      editor.btnSave.PerformClick()
                      editor.btnEnd.PerformClick()
                  End Sub)
        Dim saved As ShowRepository.ShowEntry = ShowRepository.Current(ShowRepository.eEntryType.Song)(title)
        made.Add(saved.FullPath)
        Assert.Equal("S-Cam1", cell)
        Dim song As String = IO.File.ReadAllText(saved.FullPath)
        ' The saved XML names the cue type and the Show action.
        Assert.Contains("CameraCue", song)
        Assert.Contains("<Action>Show</Action>", song)
    End Sub

    <Fact>
    Public Sub AudioCueEditorShowsTheStoredVolumeAndSavesTheOneSet()
        Using editor As New jalmeLor.frmCue(New AudioCue With {.DeviceName = "Audio", .Slot = 1, .Volume = 80, .Action = ShowCue.eCueAction.Play}, Nothing), script = New Script()
            AddHandler editor.Shown, Sub()
                                         ' The label shows the stored volume before anything
                                         ' moves.
                                         Assert.Equal("80", editor.lbvolume.Text)
                                         ' One step up from where the stored volume put the thumb.
                                         editor.vsvolume.Value -= 1
                                         ' Setting Value in code raises no Scroll event, so the
                                         ' handler is called by reflection with the new value. It
                                         ' then shows 81, one above 80, even though Value went
                                         ' down.
                                         Invoke(editor, "vsvolume_Scroll", editor.vsvolume, New ScrollEventArgs(ScrollEventType.EndScroll, editor.vsvolume.Value))
                                         Assert.Equal("81", editor.lbvolume.Text)
                                         editor.btnsave.PerformClick()
                                     End Sub
            editor.ShowDialog()
            ' ResultCue, read after the dialog has closed, holds the volume that was set (81), not
            ' the stored 80.
            Assert.Equal(81, DirectCast(editor.ResultCue, AudioCue).Volume)
        End Using
    End Sub

    <Fact>
    Public Sub CameraCueForAllCamerasIsSavedAsCamera0AndReopensOnAllCameras()
        Dim cameras As New Device
        ' Four channels, cam1 to cam4, for the editor to offer.
        For i = 1 To 4 : cameras.Channels.AddChannel(New Device.clsChannels.clsChannel(i, "cam" & i)) : Next
        Dim allChecked As Boolean
        Using editor As New jalmeLor.frmCue(New CameraCue With {.DeviceName = "Cameras", .Slot = 1, .Action = ShowCue.eCueAction.Hide, .CameraName = "Camera0"}, cameras), script = New Script()
            AddHandler editor.Shown, Sub()
                                         ' Read in Shown, where the stored Camera0 cue has already
                                         ' been applied to the editor's buttons.
                                         allChecked = editor.rbcamera0.Checked
                                         editor.btnsave.PerformClick()
                                     End Sub
            editor.ShowDialog()
            Assert.True(allChecked)
            ' Saved with all cameras checked, the name comes back as Camera0.
            Assert.Equal("Camera0", DirectCast(editor.ResultCue, CameraCue).CameraName)
        End Using
    End Sub

    <Fact>
    Public Sub DMXCueEditorSetsABarSavesAsCueFileSelectsItPreviewsAndSaves()
        Dim dev As New Device
        ' A four-channel device at address 1, so the cue's string holds four values.
        dev.Create("edtest dmx " & Guid.NewGuid().ToString("N").Substring(0, 6), 4, Device.eDeviceType.dmx, 1)
        Dim cuename As String = "edtest cue " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' "Cue Name" gets the name used to save the board as a cue, and "Select" picks that same
        ' cue when Select Cue is pressed.
        Using script = New Script().On("Cue Name", Type(cuename)).On("Select", Pick(cuename)),
              editor As New cyvoVan.frmCueDMX(New DMXCue With {.DeviceName = dev.EntityName, .Slot = 3}, dev)
            AddHandler editor.Shown, Sub()
                                         ' Channel 2 to 200: its bar is inverted.
                                         editor.vsb02.Value = 255 - 200
                                         ' The handler is called by reflection because setting
                                         ' Value raises no Scroll event. 55 is the value it is
                                         ' told the bar now holds.
                                         GetType(cyvoVan.frmCueDMX).GetMethod("VSB_Scroll_Handler", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {editor.vsb02, New ScrollEventArgs(ScrollEventType.EndScroll, 55)})
                                         editor.btnboardsaveascue.PerformClick()
                                         ' The saved cue is looked up by device and name so its
                                         ' file is deleted later.
                                         made.Add(ShowRepository.Current(ShowRepository.eEntryType.DMXCue, dev.EntityName)(cuename).FullPath)
                                         ' 255 on the inverted bar puts channel 2 at 0, so the
                                         ' select that follows has to bring back 55.
                                         editor.vsb02.Value = 255
                                         editor.btncueselect.PerformClick()
                                         Assert.Equal(55, editor.vsb02.Value)
                                         editor.btnpreview.PerformClick()
                                         editor.Btnboardsave.PerformClick()
                                     End Sub
            ' After the preview, the board save closes the editor, and ShowDialog has to return
            ' OK.
            Assert.Equal(DialogResult.OK, editor.ShowDialog())
            Dim result = Assert.IsType(Of DMXCue)(editor.ResultCue)
            Assert.Equal(ShowCue.eCueAction.Play, result.Action)
            ' Four values: channel 2 at 200 and the rest at 0.
            Assert.Equal("0,200,0,0", result.DMXString)
        End Using
    End Sub

    Private Shared Sub Click(form As Form, grid As DataGridView, handler As String, row As Integer, col As Integer)
        ' A left button on the given row and column, passed to the handler as a real click would
        ' pass it.
        form.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {grid, New DataGridViewCellMouseEventArgs(col, row, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
    End Sub

    <Fact>
    Public Sub SetListEditorPicksSongCommandAndDelaySavesAndAsksBeforeLosingChanges()
        Dim songtitle As String = "edtest song " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' A song is committed first so the set list's song prompt has it to pick.
        Dim song As ShowRepository.ShowEntry = ShowRepository.Current.NewSongEntry()
        song.GetTypedObject(Of Song)().Create(songtitle, 120)
        Assert.True(ShowRepository.Current.Commit(song))
        made.Add(song.FullPath)
        Dim title As String = "edtest " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The two "Save Changes" steps are kept in order: the first prompt gets Cancel, the second
        ' gets No.
        Using script = New Script().On("Music Show", Pick("New")).On("Title", Type(title)).On("Length", Type("2")).On("Select Song", Pick(songtitle)).
                           On("Edit Command", Pick("Timed")).On("Edit Delay", Type("0:05")).On("Save Changes", Press(DialogResult.Cancel)).On("Save Changes", Press(DialogResult.No)).On("", Press(DialogResult.OK)),
              editor As New jalmeLor.frmSetList()
            AddHandler editor.Shown, Sub()
                                         Click(editor, editor.dgvSongs, "dgvSongs_CellMouseClick", 0, 3)
                                         Click(editor, editor.dgvSongs, "dgvSongs_CellMouseClick", 0, 1)
                                         Click(editor, editor.dgvSongs, "dgvSongs_CellMouseClick", 0, 2)
                                         editor.btnSave.PerformClick()
                                         ' Saved under the typed title, and the path is recorded
                                         ' for cleanup.
                                         made.Add(ShowRepository.Current(ShowRepository.eEntryType.SetList)(title).FullPath)
                                         ' A change not saved: closing asks, Cancel keeps the editor open, No leaves.
                                         Click(editor, editor.dgvSongs, "dgvSongs_CellMouseClick", 1, 1)
                                         editor.ButtonEnd.PerformClick()
                                         Assert.True(editor.Visible)
                                         editor.ButtonEnd.PerformClick()
                                     End Sub
            editor.ShowDialog()
            ' Seen follows from the step rules. The blank caption takes the "" step, so the second
            ' "Edit Command" finds no step and is cancelled. The two Save Changes prompts then
            ' take Cancel and No.
            Assert.Equal({"Music Show", "SetList Title", "SetList Length", "Select Song", "Edit Command", "Edit Delay", "", "Edit Command", "Save Changes", "Save Changes"}, script.Seen)
        End Using
        Dim saved = ShowRepository.Current(ShowRepository.eEntryType.SetList)(title).GetTypedObject(Of SetList)().EntriesArray
        ' Row 0 keeps the picked song and the Timed command, and the delay typed as 0:05 is saved
        ' as 5.
        Assert.Equal(songtitle, saved(0).SongFile)
        Assert.Equal(SetList.SetListEntry.eSetListAction.Timed, saved(0).PlayCommand)
        Assert.Equal(5D, saved(0).PlayDelay)
    End Sub

    Private Shared Sub Invoke(target As Object, method As String, ParamArray args As Object())
        ' Only non-public instance members are looked up, so protected handlers such as OnClick
        ' are found and a public name gives Nothing.
        target.GetType().GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, args)
    End Sub

    <Fact>
    Public Sub DeviceEditorMakesADeviceEditsChannelFunctionAndRangePicksAnAddressAndSaves()
        Dim title As String = "edtest dev " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Ten above what DMXAvailableAddress(40) returns. The address step clicks the board label
        ' whose Tag holds this number.
        Dim address As Integer = DMXRepository.Current.DMXAvailableAddress(40) + 10
        Dim right = New MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0)
        Using script = New Script().On("Music Show", Pick("New")).On("Title", Type(title)).On("Length", Type("2")).On("Edit Channel", Type("dimmer")).
                           On("Channel(1)", Sub(f) f.BeginInvoke(Sub()
                                                                     Invoke(f, "dgvranges_CellMouseClick", DirectCast(f, jalmeLor.frmRange).dgvranges, New DataGridViewCellMouseEventArgs(1, 0, 1, 1, right))
                                                                     DirectCast(f, jalmeLor.frmRange).btnSave.PerformClick()
                                                                 End Sub)).On("Edit Range", Type("100")).
                           On("Select DMX Address", Sub(f)
                                                        Dim board = DirectCast(f, cyvoVan.frmDMXBoard)
                                                        ' Tag holds a boxed Integer, so Equals compares the
                                                        ' values.
                                                        Dim label = EditorTests.All(Of Label)(board).First(Function(l) Equals(l.Tag, address))
                                                        ' A left click on that label chooses the address
                                                        ' before the board is saved.
                                                        Invoke(board, "ChannelLabel_MouseClick", label, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
                                                        board.btnsave.PerformClick()
                                                    End Sub).On("", Press(DialogResult.OK)),
              editor As New jalmeLor.frmdevice()
            AddHandler editor.Shown, Sub()
                                         ' A right-click on the row header opens nothing.
                                         Invoke(editor, "dgvChannels_CellMouseClick", editor.dgvChannels, New DataGridViewCellMouseEventArgs(-1, 0, 1, 1, right))
                                         Invoke(editor, "dgvChannels_CellMouseClick", editor.dgvChannels, New DataGridViewCellMouseEventArgs(1, 0, 1, 1, right))
                                         Invoke(editor, "dgvChannels_CellMouseClick", editor.dgvChannels, New DataGridViewCellMouseEventArgs(2, 0, 1, 1, right))
                                         ' OnClick is protected and is reached by reflection. The
                                         ' click opens the address prompt.
                                         Invoke(editor.tbAddress, "OnClick", EventArgs.Empty)
                                         editor.btnSave.PerformClick()
                                         editor.Buttonend.PerformClick()
                                     End Sub
            editor.ShowDialog()
        End Using
        Dim saved As ShowRepository.ShowEntry = ShowRepository.Current(ShowRepository.eEntryType.Device)(title)
        made.Add(saved.FullPath)
        Dim dev As Device = saved.GetTypedObject(Of Device)()
        Assert.Equal(address, dev.DeviceAddress)
        Assert.Equal("dimmer", dev.Channels.Channel(1).ChannelFunction)
        ' Range 0 of channel 1 ends at the 100 that was typed.
        Assert.Equal(100, dev.Channels.Channel(1).Ranges(0).End)
    End Sub

    <Fact>
    Public Sub ValidateReportsABrokenEntry()
        ' The XML breaks off after Length and has no closing tag.
        Dim broken As String = IO.Path.Combine(ShowRepository.MUSICSHOWSONGS.Replace("\", "/"), "edtest broken " & Guid.NewGuid().ToString("N").Substring(0, 6) & ".Song.xml")
        IO.File.WriteAllText(broken, "<Song><Length>not a number</Length>")
        made.Add(broken)
        ' The show layout's Reports folder, where the report goes.
        IO.Directory.CreateDirectory(ShowRepository.MUSICSHOWSUPPORTREPORTS.Replace("\", "/"))
        ' Made after the broken file is written. The Finally hands it to modMain whether or not
        ' the asserts pass.
        Dim repository As New ShowRepository()
        Try
            ' What frmSupport's Validate button shows (its form cannot load here: the licence reads
            ' the version of the test host, the entry assembly).
            Dim report As String = ShowRepository.Current.Validate(lorvitroBase.eValidateType.Deep)
            made.Add(report)
            ' Some line of the report names the broken file and says Failed.
            Assert.Contains(IO.File.ReadAllLines(report), Function(l) l.Contains(IO.Path.GetFileName(broken)) AndAlso l.Contains("Failed"))
        Finally
            jalmeLor.modMain.ShowRepository = repository
        End Try
    End Sub

    <Fact>
    Public Sub PatchMapShowsEachPatchedDeviceOnItsChannels()
        ' The first patched device among the DMX maps, whose start channel the board should mark.
        Dim patch = DMXRepository.Current.DMXMaps().First()
        Using board As New cyvoVan.frmDMXBoard(Nothing, 0), script = New Script()
            ' The board is ended as soon as it is shown, so only its controls as loaded are
            ' checked.
            AddHandler board.Shown, Sub() board.ButtonEnd.PerformClick()
            board.ShowDialog()
            Assert.Equal("DMX Universe Patch Map (512 Channels)", board.Text)
            ' The label whose Tag is the patch's start address has a colour other than light gray.
            Dim label = All(Of Label)(board).First(Function(l) Equals(l.Tag, patch.StartAddress))
            Assert.NotEqual(Drawing.Color.LightGray, label.BackColor)
            ' Some control on the board carries the device's name.
            Assert.Contains(All(Of Control)(board), Function(c) c.Text.Contains(patch.DeviceName))
        End Using
    End Sub

    <Fact>
    Public Sub DMXSDValidatesPendingAndValidatedLists()
        ' Pick("") takes the first device listed, and the message from each validate button is
        ' answered with OK.
        Using script = New Script().On("Select Device", Pick("")).On("Validate Pending", Press(DialogResult.OK)).On("Validate Validated", Press(DialogResult.OK)),
              sd As New cyvoVan.frmDMXSD()
            AddHandler sd.Shown, Sub()
                                     sd.btnvalidatepend.PerformClick()
                                     sd.btnvalidatevalid.PerformClick()
                                     sd.btnEnd.PerformClick()
                                 End Sub
            sd.ShowDialog()
            ' Exactly these three windows appear, in this order, and no other modal form.
            Assert.Equal({"Select Device", "Validate Pending", "Validate Validated"}, script.Seen)
        End Using
    End Sub

    ''' <summary>
    ''' Writes a one-frame ILDA file (format 5, two points, then the closing header).
    ''' </summary>
    Private Shared Function WriteIlda(folder As String) As String
        ' A random name under the given folder, with slashes as separators.
        Dim path As String = IO.Path.Combine(folder.Replace("\", "/"), "ed" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".ild")
        ' header(n) builds the header for n records. header(2) opens the frame of two points, and
        ' header(0) closes the file.
        Dim header = Function(records As Integer) Text.Encoding.ASCII.GetBytes("ILDA").Concat({0, 0, 0, 5}.Select(Function(b) CByte(b))).Concat(Text.Encoding.ASCII.GetBytes("edtest  edtest  ")).Concat({0, CByte(records), 0, 0, 0, 1, 0, 0}.Select(Function(b) CByte(b)))
        ' Sixteen bytes: the two points' records.
        Dim points As Byte() = {&HD1, &H20, &HD1, &H20, 0, 0, &HFF, 0, &H2E, &HE0, &H2E, &HE0, &H80, 0, &HFF, 0}
        ' Header, points and closing header are written in that order.
        IO.File.WriteAllBytes(path, header(2).Concat(points).Concat(header(0)).ToArray())
        made.Add(path)
        Return path
    End Function

    <Fact>
    Public Sub DMXSDTakesASingleFrameThroughPendingAndValidatedThenDeletesIt()
        Dim ilda As String = WriteIlda(ShowRepository.MUSICSHOWILDASINGLE)
        Dim name As String = IO.Path.GetFileName(ilda)
        Dim pending As String = IO.Path.Combine(ShowRepository.MUSICSHOWDMXSDPENDING.Replace("\", "/"), name)
        Dim validated As String = IO.Path.Combine(ShowRepository.MUSICSHOWDMXSDVALIDATED.Replace("\", "/"), name)
        ' Both target paths are recorded before they exist, so whichever one is left behind is
        ' deleted.
        made.Add(pending)
        made.Add(validated)
        ' The show layout's Pending and Validated folders.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(pending))
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(validated))
        ' "Select Device" is first in the list, so its prompt cannot take a "Select" step. The
        ' three "Select" steps each choose this file, one per file prompt, in order.
        Using script = New Script().On("Select Device", Pick("")).On("Select", Pick(IO.Path.GetFileNameWithoutExtension(name))).On("Select", Pick(IO.Path.GetFileNameWithoutExtension(name))).
                           On("Select", Pick(IO.Path.GetFileNameWithoutExtension(name))).On("Confirm Delete", Press(DialogResult.Yes)).
                           On("Target SD Card Required", Press(DialogResult.Cancel)).On("Invalid DMX SD Configuration", Press(DialogResult.OK)),
              sd As New cyvoVan.frmDMXSD()
            AddHandler sd.Shown, Sub()
                                     sd.btnsinglepreview.PerformClick()
                                     sd.btnsingletopend.PerformClick()
                                     ' Sending the file to pending puts a copy in the Pending
                                     ' folder.
                                     Assert.True(IO.File.Exists(pending), pending)
                                     sd.btnpreviewpend.PerformClick()
                                     sd.btnmovetovalid.PerformClick()
                                     ' Moving it to validated leaves no copy in Pending.
                                     Assert.True(IO.File.Exists(validated) AndAlso Not IO.File.Exists(pending), validated)
                                     ' Build SD: with no card labelled for the show in a drive, it asks for one.
                                     sd.btnbuildvalid.PerformClick()
                                     sd.btnpreviewvalid.PerformClick()
                                     ' The delete confirmation gets Yes, so the validated file is
                                     ' gone when the form closes.
                                     sd.btndeletevalid.PerformClick()
                                     sd.btnEnd.PerformClick()
                                 End Sub
            sd.ShowDialog()
            ' Seen shows that the card prompt appeared.
            Assert.Contains("Target SD Card Required", script.Seen)
        End Using
        Assert.False(IO.File.Exists(validated), validated)
    End Sub

    <Fact>
    Public Sub HeliosConfigMakesAConfigForAnIldaFileEditsItSavesAndHandsBackItsCue()
        Dim ilda As String = WriteIlda(ShowRepository.MUSICSHOWILDASINGLE)
        Dim name As String = IO.Path.GetFileNameWithoutExtension(ilda)
        ' The Name of the FPS setting is the caption key of the prompt that sets it.
        Dim fps = clsILDA.IldaDefaultSettings.FPS
        Dim saved As String = Nothing
        Dim beforeFile As String = Nothing
        ' In a culture with a decimal comma the boxes still save the values they show.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' The German culture uses a decimal comma. The previous culture is restored in the
        ' Finally.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' The ILDA file is picked by name, the FPS prompt gets 25, and the Helios ILDA message
            ' is answered with OK.
            Using script = New Script().On("Select", Pick(name)).On(fps.Name, Type("25")).On("Helios ILDA", Press(DialogResult.OK)),
                  editor As New jalmeLor.frmHeliosConfig(New HeliosCue With {.DeviceName = ShowRepository.MUSICSHOWDEVICEHELIOS, .Slot = 2})
                AddHandler editor.Shown, Sub()
                                             ' Analyze before an ILDA file is chosen says so, and the form stays.
                                             editor.ButtonAnalyze.PerformClick()
                                             ' Kept so that, after the dialog, the test can check
                                             ' what Analyze said with no file chosen.
                                             beforeFile = editor.tbrecommend.Text
                                             ' New single opens the file prompt that the "Select"
                                             ' step answers.
                                             editor.btnnewsingle.PerformClick()
                                             ' OnClick on the FPS box opens its prompt.
                                             Invoke(editor.tbfps, "OnClick", EventArgs.Empty)
                                             ' d on: Save also writes the diagnostic reports.
                                             editor.Buttond.PerformClick()
                                             editor.ButtonSave.PerformClick()
                                             ' The label holds the saved config's path. Its
                                             ' backslashes are replaced before the path is
                                             ' recorded or read.
                                             saved = editor.lblconfigfile.Text
                                             made.Add(saved.Replace("\", "/"))
                                             editor.ButtonExit.PerformClick()
                                         End Sub
                Assert.Equal(DialogResult.OK, editor.ShowDialog())
                ' ResultCue is read through the IDeviceCueEditor interface.
                Dim cue = Assert.IsType(Of HeliosCue)(DirectCast(editor, IDeviceCueEditor).ResultCue)
                Assert.Equal(2, cue.Slot)
                ' Slot 2 is kept from the cue passed in, and the config file's name contains the
                ' ILDA file's name.
                Assert.Contains(name, cue.ConfigFile)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Contains("no ILDA file", beforeFile)
        Assert.Contains("<FPS>25</FPS>", IO.File.ReadAllText(saved.Replace("\", "/")))
        ' The saved XML writes 1.5 with a point, even though the culture's separator is a comma.
        Assert.Contains("<RdpEpsilon>1.5</RdpEpsilon>", IO.File.ReadAllText(saved.Replace("\", "/")))
        ' The reports for this file are named after it and are found in the Reports folder.
        Dim reports = IO.Directory.GetFiles(ShowRepository.MUSICSHOWSUPPORTREPORTS.Replace("\", "/"), name & "_*report_*.txt")
        made.AddRange(reports)
        ' The diagnostic analysis holds every report section.
        Dim analysis As String = IO.File.ReadAllText(reports.Single(Function(r) r.Contains("_analysisreport_")))
        Assert.Contains("TotalFramesInFile", analysis)
        Assert.Contains("RecommendedScanRate", analysis)
    End Sub
End Class
