Partial Class frmShow
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmShow))
        btnscenesload = New Button()
        btnscenesnext = New Button()
        Labelstate = New Label()
        btnscenesprev = New Button()
        btnsongload = New Button()
        Timer_Song = New Timer(components)
        GroupBoxScenes = New GroupBox()
        UcSceneList1 = New syviFen.ucSceneList()
        sceneslabel = New Label()
        GroupBoxSong = New GroupBox()
        btnsongStop = New Button()
        btnsongRestart = New Button()
        btnsongResume = New Button()
        btnsongPlay = New Button()
        songinfo = New Label()
        songlength = New Label()
        songlabel = New Label()
        GroupBoxSetList = New GroupBox()
        UcSet1 = New syviFen.ucSet()
        VScrollBar = New VScrollBar()
        songslabel = New Label()
        btnsetnext = New Button()
        btnsetprev = New Button()
        btnsetload = New Button()
        LabelElapsedh = New Label()
        LabelElapsed = New Label()
        GroupBoxScene = New GroupBox()
        lblscenefile = New Label()
        btnsceneload = New Button()
        Timer_SetList_Delay = New Timer(components)
        Timer_Elapsed = New Timer(components)
        ButtonOff = New Button()
        Timer_Song_PostDelay = New Timer(components)
        ToolTip1 = New ToolTip(components)
        Buttonsupport = New Button()
        btnupdates = New Button()
        Buttonhelp = New Button()
        Timer_Song_StartDelay = New Timer(components)
        PictureBox = New syviFen.custompicturebox()
        gbverbose = New GroupBox()
        Label7 = New Label()
        Label6 = New Label()
        Label5 = New Label()
        Label4 = New Label()
        Label3 = New Label()
        Label2 = New Label()
        Label1 = New Label()
        LabelLog = New Label()
        Buttonheliosv = New Button()
        Buttondmxv = New Button()
        Buttonchordv = New Button()
        Buttonsheetv = New Button()
        Buttoncountdownv = New Button()
        Buttonswitchv = New Button()
        Buttonavv = New Button()
        Buttonlogv = New Button()
        Label8 = New Label()
        gbscenes = New GroupBox()
        Buttonconfigload = New Button()
        Buttonscene8 = New Button()
        Buttonscene7 = New Button()
        Buttonscene6 = New Button()
        Buttonscene5 = New Button()
        Buttonscene4 = New Button()
        Buttonscene3 = New Button()
        Buttonscene2 = New Button()
        Buttonscene1 = New Button()
        UcSplash1 = New syviFen.ucSplash()
        gbc = New GroupBox()
        ButtonEnd = New Button()
        GroupBoxScenes.SuspendLayout()
        GroupBoxSong.SuspendLayout()
        GroupBoxSetList.SuspendLayout()
        GroupBoxScene.SuspendLayout()
        CType(PictureBox, ComponentModel.ISupportInitialize).BeginInit()
        gbverbose.SuspendLayout()
        gbscenes.SuspendLayout()
        gbc.SuspendLayout()
        SuspendLayout()
        ' 
        ' btnscenesload
        ' 
        btnscenesload.Location = New Point(9, 17)
        btnscenesload.Margin = New Padding(4, 3, 4, 3)
        btnscenesload.Name = "btnscenesload"
        btnscenesload.Size = New Size(59, 27)
        btnscenesload.TabIndex = 0
        btnscenesload.Text = "Load"
        ToolTip1.SetToolTip(btnscenesload, "Load new scene list")
        btnscenesload.UseVisualStyleBackColor = True
        ' 
        ' btnscenesnext
        ' 
        btnscenesnext.Enabled = False
        btnscenesnext.Location = New Point(184, 17)
        btnscenesnext.Margin = New Padding(4, 3, 4, 3)
        btnscenesnext.Name = "btnscenesnext"
        btnscenesnext.Size = New Size(23, 25)
        btnscenesnext.TabIndex = 2
        btnscenesnext.Text = ">"
        ToolTip1.SetToolTip(btnscenesnext, "Next scene")
        btnscenesnext.UseVisualStyleBackColor = True
        ' 
        ' Labelstate
        ' 
        Labelstate.AutoSize = True
        Labelstate.Location = New Point(909, 12)
        Labelstate.Margin = New Padding(4, 0, 4, 0)
        Labelstate.Name = "Labelstate"
        Labelstate.Size = New Size(88, 15)
        Labelstate.TabIndex = 6
        Labelstate.Text = "none --:--/--:--"
        ' 
        ' btnscenesprev
        ' 
        btnscenesprev.Enabled = False
        btnscenesprev.Location = New Point(154, 17)
        btnscenesprev.Margin = New Padding(4, 3, 4, 3)
        btnscenesprev.Name = "btnscenesprev"
        btnscenesprev.Size = New Size(23, 25)
        btnscenesprev.TabIndex = 1
        btnscenesprev.Text = "<"
        ToolTip1.SetToolTip(btnscenesprev, "Previous scene")
        btnscenesprev.UseVisualStyleBackColor = True
        ' 
        ' btnsongload
        ' 
        btnsongload.Location = New Point(6, 18)
        btnsongload.Margin = New Padding(4, 3, 4, 3)
        btnsongload.Name = "btnsongload"
        btnsongload.Size = New Size(49, 25)
        btnsongload.TabIndex = 0
        btnsongload.Text = "Load"
        ToolTip1.SetToolTip(btnsongload, "Load new song")
        btnsongload.UseVisualStyleBackColor = True
        ' 
        ' Timer_Song
        ' 
        Timer_Song.Interval = 250
        ' 
        ' GroupBoxScenes
        ' 
        GroupBoxScenes.Controls.Add(UcSceneList1)
        GroupBoxScenes.Controls.Add(sceneslabel)
        GroupBoxScenes.Controls.Add(btnscenesprev)
        GroupBoxScenes.Controls.Add(btnscenesnext)
        GroupBoxScenes.Controls.Add(btnscenesload)
        GroupBoxScenes.Location = New Point(6, 114)
        GroupBoxScenes.Margin = New Padding(4, 3, 4, 3)
        GroupBoxScenes.Name = "GroupBoxScenes"
        GroupBoxScenes.Padding = New Padding(4, 3, 4, 3)
        GroupBoxScenes.Size = New Size(215, 400)
        GroupBoxScenes.TabIndex = 7
        GroupBoxScenes.TabStop = False
        GroupBoxScenes.Text = "Scenes"
        ' 
        ' UcSceneList1
        ' 
        UcSceneList1.BorderStyle = BorderStyle.FixedSingle
        UcSceneList1.Location = New Point(5, 50)
        UcSceneList1.Margin = New Padding(5, 3, 5, 3)
        UcSceneList1.Name = "UcSceneList1"
        UcSceneList1.Size = New Size(202, 337)
        UcSceneList1.TabIndex = 3
        ' 
        ' sceneslabel
        ' 
        sceneslabel.AutoSize = True
        sceneslabel.Location = New Point(9, 50)
        sceneslabel.Margin = New Padding(4, 0, 4, 0)
        sceneslabel.Name = "sceneslabel"
        sceneslabel.Size = New Size(0, 15)
        sceneslabel.TabIndex = 4
        ' 
        ' GroupBoxSong
        ' 
        GroupBoxSong.Controls.Add(btnsongStop)
        GroupBoxSong.Controls.Add(btnsongRestart)
        GroupBoxSong.Controls.Add(btnsongResume)
        GroupBoxSong.Controls.Add(btnsongPlay)
        GroupBoxSong.Controls.Add(songinfo)
        GroupBoxSong.Controls.Add(songlength)
        GroupBoxSong.Controls.Add(songlabel)
        GroupBoxSong.Controls.Add(btnsongload)
        GroupBoxSong.Location = New Point(220, 3)
        GroupBoxSong.Margin = New Padding(4, 3, 4, 3)
        GroupBoxSong.Name = "GroupBoxSong"
        GroupBoxSong.Padding = New Padding(4, 3, 4, 3)
        GroupBoxSong.Size = New Size(328, 102)
        GroupBoxSong.TabIndex = 0
        GroupBoxSong.TabStop = False
        GroupBoxSong.Text = "Song"
        ' 
        ' btnsongStop
        ' 
        btnsongStop.Location = New Point(198, 18)
        btnsongStop.Margin = New Padding(4, 3, 4, 3)
        btnsongStop.Name = "btnsongStop"
        btnsongStop.Size = New Size(57, 25)
        btnsongStop.TabIndex = 3
        btnsongStop.Text = "Stop"
        ToolTip1.SetToolTip(btnsongStop, "Stop song")
        btnsongStop.UseVisualStyleBackColor = True
        btnsongStop.Visible = False
        ' 
        ' btnsongRestart
        ' 
        btnsongRestart.Location = New Point(252, 18)
        btnsongRestart.Margin = New Padding(4, 3, 4, 3)
        btnsongRestart.Name = "btnsongRestart"
        btnsongRestart.Size = New Size(66, 25)
        btnsongRestart.TabIndex = 4
        btnsongRestart.Text = "Restart"
        ToolTip1.SetToolTip(btnsongRestart, "Restart song")
        btnsongRestart.UseVisualStyleBackColor = True
        btnsongRestart.Visible = False
        ' 
        ' btnsongResume
        ' 
        btnsongResume.Location = New Point(76, 18)
        btnsongResume.Margin = New Padding(4, 3, 4, 3)
        btnsongResume.Name = "btnsongResume"
        btnsongResume.Size = New Size(66, 25)
        btnsongResume.TabIndex = 1
        btnsongResume.Text = "Resume"
        ToolTip1.SetToolTip(btnsongResume, "Resume song after stop")
        btnsongResume.UseVisualStyleBackColor = True
        btnsongResume.Visible = False
        ' 
        ' btnsongPlay
        ' 
        btnsongPlay.Location = New Point(142, 18)
        btnsongPlay.Margin = New Padding(4, 3, 4, 3)
        btnsongPlay.Name = "btnsongPlay"
        btnsongPlay.Size = New Size(49, 25)
        btnsongPlay.TabIndex = 2
        btnsongPlay.Text = "Play"
        ToolTip1.SetToolTip(btnsongPlay, "Play song from beginning")
        btnsongPlay.UseVisualStyleBackColor = True
        btnsongPlay.Visible = False
        ' 
        ' songinfo
        ' 
        songinfo.AutoSize = True
        songinfo.Location = New Point(6, 47)
        songinfo.Margin = New Padding(4, 0, 4, 0)
        songinfo.Name = "songinfo"
        songinfo.Size = New Size(31, 15)
        songinfo.TabIndex = 5
        songinfo.Text = "info:"
        ' 
        ' songlength
        ' 
        songlength.AutoSize = True
        songlength.Location = New Point(4, 82)
        songlength.Margin = New Padding(4, 0, 4, 0)
        songlength.Name = "songlength"
        songlength.Size = New Size(44, 15)
        songlength.TabIndex = 7
        songlength.Text = "length:"
        ' 
        ' songlabel
        ' 
        songlabel.AutoSize = True
        songlabel.Location = New Point(4, 67)
        songlabel.Margin = New Padding(4, 0, 4, 0)
        songlabel.Name = "songlabel"
        songlabel.Size = New Size(26, 15)
        songlabel.TabIndex = 6
        songlabel.Text = "file:"
        ' 
        ' GroupBoxSetList
        ' 
        GroupBoxSetList.Controls.Add(UcSet1)
        GroupBoxSetList.Controls.Add(VScrollBar)
        GroupBoxSetList.Controls.Add(songslabel)
        GroupBoxSetList.Controls.Add(btnsetnext)
        GroupBoxSetList.Controls.Add(btnsetprev)
        GroupBoxSetList.Controls.Add(btnsetload)
        GroupBoxSetList.Location = New Point(220, 114)
        GroupBoxSetList.Margin = New Padding(4, 3, 4, 3)
        GroupBoxSetList.Name = "GroupBoxSetList"
        GroupBoxSetList.Padding = New Padding(4, 3, 4, 3)
        GroupBoxSetList.Size = New Size(328, 400)
        GroupBoxSetList.TabIndex = 8
        GroupBoxSetList.TabStop = False
        GroupBoxSetList.Text = "SetList"
        ' 
        ' UcSet1
        ' 
        UcSet1.Location = New Point(6, 53)
        UcSet1.Margin = New Padding(4, 3, 4, 3)
        UcSet1.Name = "UcSet1"
        UcSet1.Size = New Size(294, 320)
        UcSet1.TabIndex = 4
        ' 
        ' VScrollBar
        ' 
        VScrollBar.Location = New Point(306, 69)
        VScrollBar.Name = "VScrollBar"
        VScrollBar.Size = New Size(19, 318)
        VScrollBar.TabIndex = 5
        ' 
        ' songslabel
        ' 
        songslabel.AutoSize = True
        songslabel.Location = New Point(6, 48)
        songslabel.Margin = New Padding(4, 0, 4, 0)
        songslabel.Name = "songslabel"
        songslabel.Size = New Size(0, 15)
        songslabel.TabIndex = 3
        ' 
        ' btnsetnext
        ' 
        btnsetnext.Location = New Point(231, 18)
        btnsetnext.Margin = New Padding(4, 3, 4, 3)
        btnsetnext.Name = "btnsetnext"
        btnsetnext.Size = New Size(23, 25)
        btnsetnext.TabIndex = 2
        btnsetnext.Text = ">"
        ToolTip1.SetToolTip(btnsetnext, "Next song")
        btnsetnext.UseVisualStyleBackColor = True
        ' 
        ' btnsetprev
        ' 
        btnsetprev.Location = New Point(201, 18)
        btnsetprev.Margin = New Padding(4, 3, 4, 3)
        btnsetprev.Name = "btnsetprev"
        btnsetprev.Size = New Size(23, 25)
        btnsetprev.TabIndex = 1
        btnsetprev.Text = "<"
        ToolTip1.SetToolTip(btnsetprev, "Previous song")
        btnsetprev.UseVisualStyleBackColor = True
        ' 
        ' btnsetload
        ' 
        btnsetload.Location = New Point(7, 17)
        btnsetload.Margin = New Padding(4, 3, 4, 3)
        btnsetload.Name = "btnsetload"
        btnsetload.Size = New Size(50, 25)
        btnsetload.TabIndex = 0
        btnsetload.Text = "Load"
        ToolTip1.SetToolTip(btnsetload, "Load new set list")
        btnsetload.UseVisualStyleBackColor = True
        ' 
        ' LabelElapsedh
        ' 
        LabelElapsedh.AutoSize = True
        LabelElapsedh.Location = New Point(572, 12)
        LabelElapsedh.Margin = New Padding(4, 0, 4, 0)
        LabelElapsedh.Name = "LabelElapsedh"
        LabelElapsedh.Size = New Size(50, 15)
        LabelElapsedh.TabIndex = 3
        LabelElapsedh.Text = "Elapsed:"
        ' 
        ' LabelElapsed
        ' 
        LabelElapsed.AutoSize = True
        LabelElapsed.Location = New Point(628, 12)
        LabelElapsed.Margin = New Padding(4, 0, 4, 0)
        LabelElapsed.Name = "LabelElapsed"
        LabelElapsed.Size = New Size(58, 15)
        LabelElapsed.TabIndex = 4
        LabelElapsed.Text = "--:--/--:--"
        ' 
        ' GroupBoxScene
        ' 
        GroupBoxScene.Controls.Add(lblscenefile)
        GroupBoxScene.Controls.Add(btnsceneload)
        GroupBoxScene.Location = New Point(6, 6)
        GroupBoxScene.Margin = New Padding(4, 3, 4, 3)
        GroupBoxScene.Name = "GroupBoxScene"
        GroupBoxScene.Padding = New Padding(4, 3, 4, 3)
        GroupBoxScene.Size = New Size(215, 102)
        GroupBoxScene.TabIndex = 2
        GroupBoxScene.TabStop = False
        GroupBoxScene.Text = "Scene"
        ' 
        ' lblscenefile
        ' 
        lblscenefile.AutoSize = True
        lblscenefile.Location = New Point(9, 50)
        lblscenefile.Margin = New Padding(4, 0, 4, 0)
        lblscenefile.Name = "lblscenefile"
        lblscenefile.Size = New Size(26, 15)
        lblscenefile.TabIndex = 1
        lblscenefile.Text = "file:"
        ' 
        ' btnsceneload
        ' 
        btnsceneload.Location = New Point(7, 17)
        btnsceneload.Margin = New Padding(4, 3, 4, 3)
        btnsceneload.Name = "btnsceneload"
        btnsceneload.Size = New Size(47, 25)
        btnsceneload.TabIndex = 0
        btnsceneload.Text = "Load"
        ToolTip1.SetToolTip(btnsceneload, "Load new scene")
        btnsceneload.UseVisualStyleBackColor = True
        ' 
        ' Timer_Elapsed
        ' 
        Timer_Elapsed.Interval = 250
        ' 
        ' ButtonOff
        ' 
        ButtonOff.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        ButtonOff.Location = New Point(463, 3)
        ButtonOff.Margin = New Padding(4, 3, 4, 3)
        ButtonOff.Name = "ButtonOff"
        ButtonOff.Size = New Size(37, 25)
        ButtonOff.TabIndex = 1
        ButtonOff.Text = "off"
        ToolTip1.SetToolTip(ButtonOff, "Turn all devices off")
        ButtonOff.UseVisualStyleBackColor = True
        ' 
        ' Buttonsupport
        ' 
        Buttonsupport.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonsupport.Location = New Point(79, 14)
        Buttonsupport.Margin = New Padding(4, 3, 4, 3)
        Buttonsupport.Name = "Buttonsupport"
        Buttonsupport.Size = New Size(43, 22)
        Buttonsupport.TabIndex = 0
        Buttonsupport.Text = "Support"
        ToolTip1.SetToolTip(Buttonsupport, "Display support form")
        Buttonsupport.UseVisualStyleBackColor = True
        ' 
        ' btnupdates
        ' 
        btnupdates.Font = New Font("Microsoft Sans Serif", 6F)
        btnupdates.Location = New Point(152, 14)
        btnupdates.Margin = New Padding(4, 3, 4, 3)
        btnupdates.Name = "btnupdates"
        btnupdates.Size = New Size(43, 22)
        btnupdates.TabIndex = 1
        btnupdates.Text = "Updates"
        ToolTip1.SetToolTip(btnupdates, "Display support form")
        btnupdates.UseVisualStyleBackColor = True
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonhelp.Location = New Point(6, 15)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(43, 22)
        Buttonhelp.TabIndex = 3
        Buttonhelp.Text = "Help"
        ToolTip1.SetToolTip(Buttonhelp, "Help")
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' PictureBox
        ' 
        PictureBox.Location = New Point(570, 30)
        PictureBox.Name = "PictureBox"
        PictureBox.Size = New Size(480, 484)
        PictureBox.TabIndex = 11
        PictureBox.TabStop = False
        ' 
        ' gbverbose
        ' 
        gbverbose.Controls.Add(Label7)
        gbverbose.Controls.Add(Label6)
        gbverbose.Controls.Add(Label5)
        gbverbose.Controls.Add(Label4)
        gbverbose.Controls.Add(Label3)
        gbverbose.Controls.Add(Label2)
        gbverbose.Controls.Add(Label1)
        gbverbose.Controls.Add(LabelLog)
        gbverbose.Controls.Add(Buttonheliosv)
        gbverbose.Controls.Add(Buttondmxv)
        gbverbose.Controls.Add(Buttonchordv)
        gbverbose.Controls.Add(Buttonsheetv)
        gbverbose.Controls.Add(Buttoncountdownv)
        gbverbose.Controls.Add(Buttonswitchv)
        gbverbose.Controls.Add(Buttonavv)
        gbverbose.Controls.Add(Buttonlogv)
        gbverbose.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        gbverbose.Location = New Point(355, 515)
        gbverbose.Name = "gbverbose"
        gbverbose.Size = New Size(267, 45)
        gbverbose.TabIndex = 11
        gbverbose.TabStop = False
        gbverbose.Visible = False
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Font = New Font("Microsoft Sans Serif", 6F)
        Label7.Location = New Point(233, 12)
        Label7.Name = "Label7"
        Label7.Size = New Size(25, 9)
        Label7.TabIndex = 7
        Label7.Text = "helios"
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Font = New Font("Microsoft Sans Serif", 6F)
        Label6.Location = New Point(204, 12)
        Label6.Name = "Label6"
        Label6.Size = New Size(20, 9)
        Label6.TabIndex = 6
        Label6.Text = "dmx"
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Font = New Font("Microsoft Sans Serif", 6F)
        Label5.Location = New Point(171, 12)
        Label5.Name = "Label5"
        Label5.Size = New Size(24, 9)
        Label5.TabIndex = 5
        Label5.Text = "chord"
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Font = New Font("Microsoft Sans Serif", 6F)
        Label4.Location = New Point(139, 12)
        Label4.Name = "Label4"
        Label4.Size = New Size(23, 9)
        Label4.TabIndex = 4
        Label4.Text = "sheet"
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Font = New Font("Microsoft Sans Serif", 6F)
        Label3.Location = New Point(89, 12)
        Label3.Name = "Label3"
        Label3.Size = New Size(41, 9)
        Label3.TabIndex = 3
        Label3.Text = "countdown"
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Font = New Font("Microsoft Sans Serif", 6F)
        Label2.Location = New Point(53, 12)
        Label2.Name = "Label2"
        Label2.Size = New Size(27, 9)
        Label2.TabIndex = 2
        Label2.Text = "switch"
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Font = New Font("Microsoft Sans Serif", 6F)
        Label1.Location = New Point(31, 12)
        Label1.Name = "Label1"
        Label1.Size = New Size(13, 9)
        Label1.TabIndex = 1
        Label1.Text = "av"
        ' 
        ' LabelLog
        ' 
        LabelLog.AutoSize = True
        LabelLog.Font = New Font("Microsoft Sans Serif", 6F)
        LabelLog.Location = New Point(7, 12)
        LabelLog.Name = "LabelLog"
        LabelLog.Size = New Size(15, 9)
        LabelLog.TabIndex = 0
        LabelLog.Text = "log"
        ' 
        ' Buttonheliosv
        ' 
        Buttonheliosv.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonheliosv.Location = New Point(235, 22)
        Buttonheliosv.Name = "Buttonheliosv"
        Buttonheliosv.Size = New Size(21, 19)
        Buttonheliosv.TabIndex = 15
        Buttonheliosv.Text = "V"
        Buttonheliosv.UseVisualStyleBackColor = True
        ' 
        ' Buttondmxv
        ' 
        Buttondmxv.Font = New Font("Microsoft Sans Serif", 6F)
        Buttondmxv.Location = New Point(204, 22)
        Buttondmxv.Name = "Buttondmxv"
        Buttondmxv.Size = New Size(21, 19)
        Buttondmxv.TabIndex = 14
        Buttondmxv.Text = "V"
        Buttondmxv.UseVisualStyleBackColor = True
        ' 
        ' Buttonchordv
        ' 
        Buttonchordv.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonchordv.Location = New Point(173, 22)
        Buttonchordv.Name = "Buttonchordv"
        Buttonchordv.Size = New Size(21, 19)
        Buttonchordv.TabIndex = 13
        Buttonchordv.Text = "V"
        Buttonchordv.UseVisualStyleBackColor = True
        ' 
        ' Buttonsheetv
        ' 
        Buttonsheetv.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonsheetv.Location = New Point(140, 22)
        Buttonsheetv.Name = "Buttonsheetv"
        Buttonsheetv.Size = New Size(21, 19)
        Buttonsheetv.TabIndex = 12
        Buttonsheetv.Text = "V"
        Buttonsheetv.UseVisualStyleBackColor = True
        ' 
        ' Buttoncountdownv
        ' 
        Buttoncountdownv.Font = New Font("Microsoft Sans Serif", 6F)
        Buttoncountdownv.Location = New Point(99, 22)
        Buttoncountdownv.Name = "Buttoncountdownv"
        Buttoncountdownv.Size = New Size(21, 19)
        Buttoncountdownv.TabIndex = 11
        Buttoncountdownv.Text = "V"
        Buttoncountdownv.UseVisualStyleBackColor = True
        ' 
        ' Buttonswitchv
        ' 
        Buttonswitchv.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonswitchv.Location = New Point(56, 22)
        Buttonswitchv.Name = "Buttonswitchv"
        Buttonswitchv.Size = New Size(21, 19)
        Buttonswitchv.TabIndex = 10
        Buttonswitchv.Text = "V"
        Buttonswitchv.UseVisualStyleBackColor = True
        ' 
        ' Buttonavv
        ' 
        Buttonavv.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonavv.Location = New Point(27, 22)
        Buttonavv.Name = "Buttonavv"
        Buttonavv.Size = New Size(21, 19)
        Buttonavv.TabIndex = 9
        Buttonavv.Text = "V"
        Buttonavv.UseVisualStyleBackColor = True
        ' 
        ' Buttonlogv
        ' 
        Buttonlogv.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonlogv.Location = New Point(4, 21)
        Buttonlogv.Name = "Buttonlogv"
        Buttonlogv.Size = New Size(21, 21)
        Buttonlogv.TabIndex = 8
        Buttonlogv.Text = "V"
        Buttonlogv.UseVisualStyleBackColor = True
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Location = New Point(838, 12)
        Label8.Margin = New Padding(4, 0, 4, 0)
        Label8.Name = "Label8"
        Label8.Size = New Size(71, 15)
        Label8.TabIndex = 5
        Label8.Text = "Media state:"
        ' 
        ' gbscenes
        ' 
        gbscenes.Controls.Add(Buttonconfigload)
        gbscenes.Controls.Add(Buttonscene8)
        gbscenes.Controls.Add(Buttonscene7)
        gbscenes.Controls.Add(Buttonscene6)
        gbscenes.Controls.Add(Buttonscene5)
        gbscenes.Controls.Add(Buttonscene4)
        gbscenes.Controls.Add(Buttonscene3)
        gbscenes.Controls.Add(Buttonscene2)
        gbscenes.Controls.Add(Buttonscene1)
        gbscenes.Location = New Point(6, 515)
        gbscenes.Name = "gbscenes"
        gbscenes.Size = New Size(340, 45)
        gbscenes.TabIndex = 10
        gbscenes.TabStop = False
        ' 
        ' Buttonconfigload
        ' 
        Buttonconfigload.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonconfigload.Location = New Point(4, 21)
        Buttonconfigload.Name = "Buttonconfigload"
        Buttonconfigload.Size = New Size(59, 15)
        Buttonconfigload.TabIndex = 4
        Buttonconfigload.Tag = ""
        Buttonconfigload.Text = "load"
        Buttonconfigload.UseVisualStyleBackColor = True
        ' 
        ' Buttonscene8
        ' 
        Buttonscene8.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonscene8.Location = New Point(273, 27)
        Buttonscene8.Name = "Buttonscene8"
        Buttonscene8.Size = New Size(59, 15)
        Buttonscene8.TabIndex = 8
        Buttonscene8.Tag = "8"
        Buttonscene8.Text = "preset8"
        Buttonscene8.UseVisualStyleBackColor = True
        ' 
        ' Buttonscene7
        ' 
        Buttonscene7.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonscene7.Location = New Point(273, 11)
        Buttonscene7.Name = "Buttonscene7"
        Buttonscene7.Size = New Size(59, 15)
        Buttonscene7.TabIndex = 3
        Buttonscene7.Tag = "7"
        Buttonscene7.Text = "preset7"
        Buttonscene7.UseVisualStyleBackColor = True
        ' 
        ' Buttonscene6
        ' 
        Buttonscene6.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonscene6.Location = New Point(205, 26)
        Buttonscene6.Name = "Buttonscene6"
        Buttonscene6.Size = New Size(59, 15)
        Buttonscene6.TabIndex = 5
        Buttonscene6.Tag = "6"
        Buttonscene6.Text = "preset6"
        Buttonscene6.UseVisualStyleBackColor = True
        ' 
        ' Buttonscene5
        ' 
        Buttonscene5.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonscene5.Location = New Point(205, 11)
        Buttonscene5.Name = "Buttonscene5"
        Buttonscene5.Size = New Size(59, 15)
        Buttonscene5.TabIndex = 2
        Buttonscene5.Tag = "5"
        Buttonscene5.Text = "preset5"
        Buttonscene5.UseVisualStyleBackColor = True
        ' 
        ' Buttonscene4
        ' 
        Buttonscene4.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonscene4.Location = New Point(137, 27)
        Buttonscene4.Name = "Buttonscene4"
        Buttonscene4.Size = New Size(59, 15)
        Buttonscene4.TabIndex = 7
        Buttonscene4.Tag = "4"
        Buttonscene4.Text = "preset4"
        Buttonscene4.UseVisualStyleBackColor = True
        ' 
        ' Buttonscene3
        ' 
        Buttonscene3.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonscene3.Location = New Point(137, 11)
        Buttonscene3.Name = "Buttonscene3"
        Buttonscene3.Size = New Size(59, 15)
        Buttonscene3.TabIndex = 1
        Buttonscene3.Tag = "3"
        Buttonscene3.Text = "preset3"
        Buttonscene3.UseVisualStyleBackColor = True
        ' 
        ' Buttonscene2
        ' 
        Buttonscene2.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonscene2.Location = New Point(69, 27)
        Buttonscene2.Name = "Buttonscene2"
        Buttonscene2.Size = New Size(59, 15)
        Buttonscene2.TabIndex = 6
        Buttonscene2.Tag = "2"
        Buttonscene2.Text = "preset2"
        Buttonscene2.UseVisualStyleBackColor = True
        ' 
        ' Buttonscene1
        ' 
        Buttonscene1.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonscene1.Location = New Point(69, 11)
        Buttonscene1.Name = "Buttonscene1"
        Buttonscene1.Size = New Size(59, 15)
        Buttonscene1.TabIndex = 0
        Buttonscene1.Tag = "1"
        Buttonscene1.Text = "preset1"
        Buttonscene1.UseVisualStyleBackColor = True
        ' 
        ' UcSplash1
        ' 
        UcSplash1.Location = New Point(1022, -21)
        UcSplash1.MaximumSize = New Size(480, 548)
        UcSplash1.MinimumSize = New Size(480, 548)
        UcSplash1.Name = "UcSplash1"
        UcSplash1.Size = New Size(480, 548)
        UcSplash1.TabIndex = 9
        UcSplash1.Visible = False
        ' 
        ' gbc
        ' 
        gbc.Controls.Add(Buttonhelp)
        gbc.Controls.Add(ButtonEnd)
        gbc.Controls.Add(btnupdates)
        gbc.Controls.Add(Buttonsupport)
        gbc.Location = New Point(773, 520)
        gbc.Name = "gbc"
        gbc.Size = New Size(277, 42)
        gbc.TabIndex = 12
        gbc.TabStop = False
        ' 
        ' ButtonEnd
        ' 
        ButtonEnd.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonEnd.Location = New Point(225, 14)
        ButtonEnd.Name = "ButtonEnd"
        ButtonEnd.Size = New Size(43, 22)
        ButtonEnd.TabIndex = 2
        ButtonEnd.Text = "End"
        ButtonEnd.UseVisualStyleBackColor = True
        ' 
        ' frmShow
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1062, 562)
        ControlBox = False
        Controls.Add(gbc)
        Controls.Add(UcSplash1)
        Controls.Add(gbscenes)
        Controls.Add(Label8)
        Controls.Add(gbverbose)
        Controls.Add(PictureBox)
        Controls.Add(ButtonOff)
        Controls.Add(GroupBoxScene)
        Controls.Add(LabelElapsed)
        Controls.Add(LabelElapsedh)
        Controls.Add(GroupBoxSetList)
        Controls.Add(GroupBoxSong)
        Controls.Add(GroupBoxScenes)
        Controls.Add(Labelstate)
        FormBorderStyle = FormBorderStyle.Fixed3D
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Margin = New Padding(4, 3, 4, 3)
        MaximumSize = New Size(1082, 605)
        MinimumSize = New Size(1082, 605)
        Name = "frmShow"
        Text = "Music Show"
        GroupBoxScenes.ResumeLayout(False)
        GroupBoxScenes.PerformLayout()
        GroupBoxSong.ResumeLayout(False)
        GroupBoxSong.PerformLayout()
        GroupBoxSetList.ResumeLayout(False)
        GroupBoxSetList.PerformLayout()
        GroupBoxScene.ResumeLayout(False)
        GroupBoxScene.PerformLayout()
        CType(PictureBox, ComponentModel.ISupportInitialize).EndInit()
        gbverbose.ResumeLayout(False)
        gbverbose.PerformLayout()
        gbscenes.ResumeLayout(False)
        gbc.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
