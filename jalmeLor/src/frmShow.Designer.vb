Partial Class frmShow
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShow))
        Me.btnscenesload = New System.Windows.Forms.Button()
        Me.btnscenesnext = New System.Windows.Forms.Button()
        Me.Labelstate = New System.Windows.Forms.Label()
        Me.btnscenesprev = New System.Windows.Forms.Button()
        Me.btnsongload = New System.Windows.Forms.Button()
        Me.Timer_Song = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBoxScenes = New System.Windows.Forms.GroupBox()
        Me.UcSceneList1 = New syviFen.ucSceneList()
        Me.sceneslabel = New System.Windows.Forms.Label()
        Me.GroupBoxSong = New System.Windows.Forms.GroupBox()
        Me.btnsongStop = New System.Windows.Forms.Button()
        Me.btnsongRestart = New System.Windows.Forms.Button()
        Me.btnsongResume = New System.Windows.Forms.Button()
        Me.btnsongPlay = New System.Windows.Forms.Button()
        Me.songinfo = New System.Windows.Forms.Label()
        Me.songlength = New System.Windows.Forms.Label()
        Me.songlabel = New System.Windows.Forms.Label()
        Me.GroupBoxSetList = New System.Windows.Forms.GroupBox()
        Me.UcSet1 = New syviFen.ucSet()
        Me.VScrollBar = New System.Windows.Forms.VScrollBar()
        Me.songslabel = New System.Windows.Forms.Label()
        Me.btnsetnext = New System.Windows.Forms.Button()
        Me.btnsetprev = New System.Windows.Forms.Button()
        Me.btnsetload = New System.Windows.Forms.Button()
        Me.LabelElapsedh = New System.Windows.Forms.Label()
        Me.LabelElapsed = New System.Windows.Forms.Label()
        Me.GroupBoxScene = New System.Windows.Forms.GroupBox()
        Me.lblscenefile = New System.Windows.Forms.Label()
        Me.btnsceneload = New System.Windows.Forms.Button()
        Me.Timer_SetList_Delay = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_Elapsed = New System.Windows.Forms.Timer(Me.components)
        Me.btndmxoff = New System.Windows.Forms.Button()
        Me.Timer_Song_PostDelay = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Buttonsupport = New System.Windows.Forms.Button()
        Me.btnupdates = New System.Windows.Forms.Button()
        Me.Buttonhelp = New System.Windows.Forms.Button()
        Me.Timer_Song_StartDelay = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBox = New syviFen.custompicturebox()
        Me.gbverbose = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelLog = New System.Windows.Forms.Label()
        Me.Buttonheliosv = New System.Windows.Forms.Button()
        Me.Buttondmxv = New System.Windows.Forms.Button()
        Me.Buttonchordv = New System.Windows.Forms.Button()
        Me.Buttonsheetv = New System.Windows.Forms.Button()
        Me.Buttoncountdownv = New System.Windows.Forms.Button()
        Me.Buttonswitchv = New System.Windows.Forms.Button()
        Me.Buttonavv = New System.Windows.Forms.Button()
        Me.Buttonlogv = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.gbscenes = New System.Windows.Forms.GroupBox()
        Me.Buttonconfigload = New System.Windows.Forms.Button()
        Me.Buttonscene8 = New System.Windows.Forms.Button()
        Me.Buttonscene7 = New System.Windows.Forms.Button()
        Me.Buttonscene6 = New System.Windows.Forms.Button()
        Me.Buttonscene5 = New System.Windows.Forms.Button()
        Me.Buttonscene4 = New System.Windows.Forms.Button()
        Me.Buttonscene3 = New System.Windows.Forms.Button()
        Me.Buttonscene2 = New System.Windows.Forms.Button()
        Me.Buttonscene1 = New System.Windows.Forms.Button()
        Me.UcSplash1 = New syviFen.ucSplash()
        Me.gbc = New System.Windows.Forms.GroupBox()
        Me.ButtonEnd = New System.Windows.Forms.Button()
        Me.btntest = New System.Windows.Forms.Button()
        Me.GroupBoxScenes.SuspendLayout()
        Me.GroupBoxSong.SuspendLayout()
        Me.GroupBoxSetList.SuspendLayout()
        Me.GroupBoxScene.SuspendLayout()
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbverbose.SuspendLayout()
        Me.gbscenes.SuspendLayout()
        Me.gbc.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnscenesload
        '
        Me.btnscenesload.Location = New System.Drawing.Point(9, 17)
        Me.btnscenesload.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnscenesload.Name = "btnscenesload"
        Me.btnscenesload.Size = New System.Drawing.Size(59, 27)
        Me.btnscenesload.TabIndex = 0
        Me.btnscenesload.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.btnscenesload, "Load new scene list")
        Me.btnscenesload.UseVisualStyleBackColor = True
        '
        'btnscenesnext
        '
        Me.btnscenesnext.Enabled = False
        Me.btnscenesnext.Location = New System.Drawing.Point(184, 17)
        Me.btnscenesnext.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnscenesnext.Name = "btnscenesnext"
        Me.btnscenesnext.Size = New System.Drawing.Size(23, 25)
        Me.btnscenesnext.TabIndex = 2
        Me.btnscenesnext.Text = ">"
        Me.ToolTip1.SetToolTip(Me.btnscenesnext, "Next scene")
        Me.btnscenesnext.UseVisualStyleBackColor = True
        '
        'Labelstate
        '
        Me.Labelstate.AutoSize = True
        Me.Labelstate.Location = New System.Drawing.Point(909, 12)
        Me.Labelstate.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Labelstate.Name = "Labelstate"
        Me.Labelstate.Size = New System.Drawing.Size(88, 15)
        Me.Labelstate.TabIndex = 5
        Me.Labelstate.Text = "none --:--/--:--"
        '
        'btnscenesprev
        '
        Me.btnscenesprev.Enabled = False
        Me.btnscenesprev.Location = New System.Drawing.Point(154, 17)
        Me.btnscenesprev.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnscenesprev.Name = "btnscenesprev"
        Me.btnscenesprev.Size = New System.Drawing.Size(23, 25)
        Me.btnscenesprev.TabIndex = 1
        Me.btnscenesprev.Text = "<"
        Me.ToolTip1.SetToolTip(Me.btnscenesprev, "Previous scene")
        Me.btnscenesprev.UseVisualStyleBackColor = True
        '
        'btnsongload
        '
        Me.btnsongload.Location = New System.Drawing.Point(6, 18)
        Me.btnsongload.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsongload.Name = "btnsongload"
        Me.btnsongload.Size = New System.Drawing.Size(49, 25)
        Me.btnsongload.TabIndex = 0
        Me.btnsongload.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.btnsongload, "Load new song")
        Me.btnsongload.UseVisualStyleBackColor = True
        '
        'Timer_Song
        '
        Me.Timer_Song.Interval = 250
        '
        'GroupBoxScenes
        '
        Me.GroupBoxScenes.Controls.Add(Me.UcSceneList1)
        Me.GroupBoxScenes.Controls.Add(Me.sceneslabel)
        Me.GroupBoxScenes.Controls.Add(Me.btnscenesprev)
        Me.GroupBoxScenes.Controls.Add(Me.btnscenesnext)
        Me.GroupBoxScenes.Controls.Add(Me.btnscenesload)
        Me.GroupBoxScenes.Location = New System.Drawing.Point(6, 114)
        Me.GroupBoxScenes.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxScenes.Name = "GroupBoxScenes"
        Me.GroupBoxScenes.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxScenes.Size = New System.Drawing.Size(215, 400)
        Me.GroupBoxScenes.TabIndex = 6
        Me.GroupBoxScenes.TabStop = False
        Me.GroupBoxScenes.Text = "Scenes"
        '
        'UcSceneList1
        '
        Me.UcSceneList1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UcSceneList1.Location = New System.Drawing.Point(5, 50)
        Me.UcSceneList1.Margin = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.UcSceneList1.Name = "UcSceneList1"
        Me.UcSceneList1.Size = New System.Drawing.Size(202, 337)
        Me.UcSceneList1.TabIndex = 3
        '
        'sceneslabel
        '
        Me.sceneslabel.AutoSize = True
        Me.sceneslabel.Location = New System.Drawing.Point(9, 50)
        Me.sceneslabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.sceneslabel.Name = "sceneslabel"
        Me.sceneslabel.Size = New System.Drawing.Size(0, 15)
        Me.sceneslabel.TabIndex = 4
        '
        'GroupBoxSong
        '
        Me.GroupBoxSong.Controls.Add(Me.btnsongStop)
        Me.GroupBoxSong.Controls.Add(Me.btnsongRestart)
        Me.GroupBoxSong.Controls.Add(Me.btnsongResume)
        Me.GroupBoxSong.Controls.Add(Me.btnsongPlay)
        Me.GroupBoxSong.Controls.Add(Me.songinfo)
        Me.GroupBoxSong.Controls.Add(Me.songlength)
        Me.GroupBoxSong.Controls.Add(Me.songlabel)
        Me.GroupBoxSong.Controls.Add(Me.btnsongload)
        Me.GroupBoxSong.Location = New System.Drawing.Point(220, 3)
        Me.GroupBoxSong.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxSong.Name = "GroupBoxSong"
        Me.GroupBoxSong.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxSong.Size = New System.Drawing.Size(328, 102)
        Me.GroupBoxSong.TabIndex = 0
        Me.GroupBoxSong.TabStop = False
        Me.GroupBoxSong.Text = "Song"
        '
        'btnsongStop
        '
        Me.btnsongStop.Location = New System.Drawing.Point(198, 18)
        Me.btnsongStop.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsongStop.Name = "btnsongStop"
        Me.btnsongStop.Size = New System.Drawing.Size(57, 25)
        Me.btnsongStop.TabIndex = 3
        Me.btnsongStop.Text = "Stop"
        Me.ToolTip1.SetToolTip(Me.btnsongStop, "Stop song")
        Me.btnsongStop.UseVisualStyleBackColor = True
        Me.btnsongStop.Visible = False
        '
        'btnsongRestart
        '
        Me.btnsongRestart.Location = New System.Drawing.Point(252, 18)
        Me.btnsongRestart.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsongRestart.Name = "btnsongRestart"
        Me.btnsongRestart.Size = New System.Drawing.Size(66, 25)
        Me.btnsongRestart.TabIndex = 4
        Me.btnsongRestart.Text = "Restart"
        Me.ToolTip1.SetToolTip(Me.btnsongRestart, "Restart song")
        Me.btnsongRestart.UseVisualStyleBackColor = True
        Me.btnsongRestart.Visible = False
        '
        'btnsongResume
        '
        Me.btnsongResume.Location = New System.Drawing.Point(76, 18)
        Me.btnsongResume.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsongResume.Name = "btnsongResume"
        Me.btnsongResume.Size = New System.Drawing.Size(66, 25)
        Me.btnsongResume.TabIndex = 1
        Me.btnsongResume.Text = "Resume"
        Me.ToolTip1.SetToolTip(Me.btnsongResume, "Resume song after stop")
        Me.btnsongResume.UseVisualStyleBackColor = True
        Me.btnsongResume.Visible = False
        '
        'btnsongPlay
        '
        Me.btnsongPlay.Location = New System.Drawing.Point(142, 18)
        Me.btnsongPlay.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsongPlay.Name = "btnsongPlay"
        Me.btnsongPlay.Size = New System.Drawing.Size(49, 25)
        Me.btnsongPlay.TabIndex = 2
        Me.btnsongPlay.Text = "Play"
        Me.ToolTip1.SetToolTip(Me.btnsongPlay, "Play song from beginning")
        Me.btnsongPlay.UseVisualStyleBackColor = True
        Me.btnsongPlay.Visible = False
        '
        'songinfo
        '
        Me.songinfo.AutoSize = True
        Me.songinfo.Location = New System.Drawing.Point(6, 47)
        Me.songinfo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.songinfo.Name = "songinfo"
        Me.songinfo.Size = New System.Drawing.Size(31, 15)
        Me.songinfo.TabIndex = 5
        Me.songinfo.Text = "info:"
        '
        'songlength
        '
        Me.songlength.AutoSize = True
        Me.songlength.Location = New System.Drawing.Point(4, 82)
        Me.songlength.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.songlength.Name = "songlength"
        Me.songlength.Size = New System.Drawing.Size(44, 15)
        Me.songlength.TabIndex = 7
        Me.songlength.Text = "length:"
        '
        'songlabel
        '
        Me.songlabel.AutoSize = True
        Me.songlabel.Location = New System.Drawing.Point(4, 67)
        Me.songlabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.songlabel.Name = "songlabel"
        Me.songlabel.Size = New System.Drawing.Size(26, 15)
        Me.songlabel.TabIndex = 6
        Me.songlabel.Text = "file:"
        '
        'GroupBoxSetList
        '
        Me.GroupBoxSetList.Controls.Add(Me.UcSet1)
        Me.GroupBoxSetList.Controls.Add(Me.VScrollBar)
        Me.GroupBoxSetList.Controls.Add(Me.songslabel)
        Me.GroupBoxSetList.Controls.Add(Me.btnsetnext)
        Me.GroupBoxSetList.Controls.Add(Me.btnsetprev)
        Me.GroupBoxSetList.Controls.Add(Me.btnsetload)
        Me.GroupBoxSetList.Location = New System.Drawing.Point(220, 114)
        Me.GroupBoxSetList.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxSetList.Name = "GroupBoxSetList"
        Me.GroupBoxSetList.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxSetList.Size = New System.Drawing.Size(328, 400)
        Me.GroupBoxSetList.TabIndex = 7
        Me.GroupBoxSetList.TabStop = False
        Me.GroupBoxSetList.Text = "SetList"
        '
        'UcSet1
        '
        Me.UcSet1.Location = New System.Drawing.Point(6, 53)
        Me.UcSet1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.UcSet1.Name = "UcSet1"
        Me.UcSet1.Size = New System.Drawing.Size(294, 320)
        Me.UcSet1.TabIndex = 4
        '
        'VScrollBar
        '
        Me.VScrollBar.Location = New System.Drawing.Point(306, 69)
        Me.VScrollBar.Name = "VScrollBar"
        Me.VScrollBar.Size = New System.Drawing.Size(19, 318)
        Me.VScrollBar.TabIndex = 5
        '
        'songslabel
        '
        Me.songslabel.AutoSize = True
        Me.songslabel.Location = New System.Drawing.Point(6, 48)
        Me.songslabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.songslabel.Name = "songslabel"
        Me.songslabel.Size = New System.Drawing.Size(0, 15)
        Me.songslabel.TabIndex = 3
        '
        'btnsetnext
        '
        Me.btnsetnext.Location = New System.Drawing.Point(231, 18)
        Me.btnsetnext.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsetnext.Name = "btnsetnext"
        Me.btnsetnext.Size = New System.Drawing.Size(23, 25)
        Me.btnsetnext.TabIndex = 2
        Me.btnsetnext.Text = ">"
        Me.ToolTip1.SetToolTip(Me.btnsetnext, "Next song")
        Me.btnsetnext.UseVisualStyleBackColor = True
        '
        'btnsetprev
        '
        Me.btnsetprev.Location = New System.Drawing.Point(201, 18)
        Me.btnsetprev.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsetprev.Name = "btnsetprev"
        Me.btnsetprev.Size = New System.Drawing.Size(23, 25)
        Me.btnsetprev.TabIndex = 1
        Me.btnsetprev.Text = "<"
        Me.ToolTip1.SetToolTip(Me.btnsetprev, "Previous song")
        Me.btnsetprev.UseVisualStyleBackColor = True
        '
        'btnsetload
        '
        Me.btnsetload.Location = New System.Drawing.Point(7, 17)
        Me.btnsetload.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsetload.Name = "btnsetload"
        Me.btnsetload.Size = New System.Drawing.Size(50, 25)
        Me.btnsetload.TabIndex = 0
        Me.btnsetload.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.btnsetload, "Load new set list")
        Me.btnsetload.UseVisualStyleBackColor = True
        '
        'LabelElapsedh
        '
        Me.LabelElapsedh.AutoSize = True
        Me.LabelElapsedh.Location = New System.Drawing.Point(572, 12)
        Me.LabelElapsedh.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelElapsedh.Name = "LabelElapsedh"
        Me.LabelElapsedh.Size = New System.Drawing.Size(50, 15)
        Me.LabelElapsedh.TabIndex = 2
        Me.LabelElapsedh.Text = "Elapsed:"
        '
        'LabelElapsed
        '
        Me.LabelElapsed.AutoSize = True
        Me.LabelElapsed.Location = New System.Drawing.Point(628, 12)
        Me.LabelElapsed.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelElapsed.Name = "LabelElapsed"
        Me.LabelElapsed.Size = New System.Drawing.Size(58, 15)
        Me.LabelElapsed.TabIndex = 3
        Me.LabelElapsed.Text = "--:--/--:--"
        '
        'GroupBoxScene
        '
        Me.GroupBoxScene.Controls.Add(Me.lblscenefile)
        Me.GroupBoxScene.Controls.Add(Me.btnsceneload)
        Me.GroupBoxScene.Location = New System.Drawing.Point(6, 6)
        Me.GroupBoxScene.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxScene.Name = "GroupBoxScene"
        Me.GroupBoxScene.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxScene.Size = New System.Drawing.Size(215, 102)
        Me.GroupBoxScene.TabIndex = 1
        Me.GroupBoxScene.TabStop = False
        Me.GroupBoxScene.Text = "Scene"
        '
        'lblscenefile
        '
        Me.lblscenefile.AutoSize = True
        Me.lblscenefile.Location = New System.Drawing.Point(9, 50)
        Me.lblscenefile.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblscenefile.Name = "lblscenefile"
        Me.lblscenefile.Size = New System.Drawing.Size(26, 15)
        Me.lblscenefile.TabIndex = 1
        Me.lblscenefile.Text = "file:"
        '
        'btnsceneload
        '
        Me.btnsceneload.Location = New System.Drawing.Point(7, 17)
        Me.btnsceneload.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsceneload.Name = "btnsceneload"
        Me.btnsceneload.Size = New System.Drawing.Size(47, 25)
        Me.btnsceneload.TabIndex = 0
        Me.btnsceneload.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.btnsceneload, "Load new scene")
        Me.btnsceneload.UseVisualStyleBackColor = True
        '
        'Timer_Elapsed
        '
        Me.Timer_Elapsed.Interval = 250
        '
        'btndmxoff
        '
        Me.btndmxoff.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btndmxoff.Location = New System.Drawing.Point(629, 531)
        Me.btndmxoff.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btndmxoff.Name = "btndmxoff"
        Me.btndmxoff.Size = New System.Drawing.Size(62, 25)
        Me.btndmxoff.TabIndex = 11
        Me.btndmxoff.Text = "dmx off"
        Me.ToolTip1.SetToolTip(Me.btndmxoff, "Turn all devices off")
        Me.btndmxoff.UseVisualStyleBackColor = True
        '
        'Buttonsupport
        '
        Me.Buttonsupport.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonsupport.Location = New System.Drawing.Point(79, 14)
        Me.Buttonsupport.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonsupport.Name = "Buttonsupport"
        Me.Buttonsupport.Size = New System.Drawing.Size(43, 22)
        Me.Buttonsupport.TabIndex = 0
        Me.Buttonsupport.Text = "Support"
        Me.ToolTip1.SetToolTip(Me.Buttonsupport, "Display support form")
        Me.Buttonsupport.UseVisualStyleBackColor = True
        '
        'btnupdates
        '
        Me.btnupdates.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnupdates.Location = New System.Drawing.Point(152, 14)
        Me.btnupdates.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnupdates.Name = "btnupdates"
        Me.btnupdates.Size = New System.Drawing.Size(43, 22)
        Me.btnupdates.TabIndex = 1
        Me.btnupdates.Text = "Updates"
        Me.ToolTip1.SetToolTip(Me.btnupdates, "Display support form")
        Me.btnupdates.UseVisualStyleBackColor = True
        '
        'Buttonhelp
        '
        Me.Buttonhelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonhelp.Location = New System.Drawing.Point(6, 15)
        Me.Buttonhelp.Name = "Buttonhelp"
        Me.Buttonhelp.Size = New System.Drawing.Size(43, 22)
        Me.Buttonhelp.TabIndex = 3
        Me.Buttonhelp.Text = "Help"
        Me.ToolTip1.SetToolTip(Me.Buttonhelp, "Help")
        Me.Buttonhelp.UseVisualStyleBackColor = True
        '
        'PictureBox
        '
        Me.PictureBox.Location = New System.Drawing.Point(570, 30)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(480, 484)
        Me.PictureBox.TabIndex = 11
        Me.PictureBox.TabStop = False
        '
        'gbverbose
        '
        Me.gbverbose.Controls.Add(Me.Label7)
        Me.gbverbose.Controls.Add(Me.Label6)
        Me.gbverbose.Controls.Add(Me.Label5)
        Me.gbverbose.Controls.Add(Me.Label4)
        Me.gbverbose.Controls.Add(Me.Label3)
        Me.gbverbose.Controls.Add(Me.Label2)
        Me.gbverbose.Controls.Add(Me.Label1)
        Me.gbverbose.Controls.Add(Me.LabelLog)
        Me.gbverbose.Controls.Add(Me.Buttonheliosv)
        Me.gbverbose.Controls.Add(Me.Buttondmxv)
        Me.gbverbose.Controls.Add(Me.Buttonchordv)
        Me.gbverbose.Controls.Add(Me.Buttonsheetv)
        Me.gbverbose.Controls.Add(Me.Buttoncountdownv)
        Me.gbverbose.Controls.Add(Me.Buttonswitchv)
        Me.gbverbose.Controls.Add(Me.Buttonavv)
        Me.gbverbose.Controls.Add(Me.Buttonlogv)
        Me.gbverbose.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbverbose.Location = New System.Drawing.Point(355, 515)
        Me.gbverbose.Name = "gbverbose"
        Me.gbverbose.Size = New System.Drawing.Size(267, 45)
        Me.gbverbose.TabIndex = 10
        Me.gbverbose.TabStop = False
        Me.gbverbose.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Label7.Location = New System.Drawing.Point(233, 12)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(25, 9)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "helios"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Label6.Location = New System.Drawing.Point(204, 12)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(20, 9)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "dmx"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Label5.Location = New System.Drawing.Point(171, 12)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 9)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "chord"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Label4.Location = New System.Drawing.Point(139, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(23, 9)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "sheet"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Label3.Location = New System.Drawing.Point(89, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 9)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "countdown"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Label2.Location = New System.Drawing.Point(53, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 9)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "switch"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Label1.Location = New System.Drawing.Point(31, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(13, 9)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "av"
        '
        'LabelLog
        '
        Me.LabelLog.AutoSize = True
        Me.LabelLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.LabelLog.Location = New System.Drawing.Point(7, 12)
        Me.LabelLog.Name = "LabelLog"
        Me.LabelLog.Size = New System.Drawing.Size(15, 9)
        Me.LabelLog.TabIndex = 0
        Me.LabelLog.Text = "log"
        '
        'Buttonheliosv
        '
        Me.Buttonheliosv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonheliosv.Location = New System.Drawing.Point(235, 22)
        Me.Buttonheliosv.Name = "Buttonheliosv"
        Me.Buttonheliosv.Size = New System.Drawing.Size(21, 19)
        Me.Buttonheliosv.TabIndex = 15
        Me.Buttonheliosv.Text = "V"
        Me.Buttonheliosv.UseVisualStyleBackColor = True
        '
        'Buttondmxv
        '
        Me.Buttondmxv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttondmxv.Location = New System.Drawing.Point(204, 22)
        Me.Buttondmxv.Name = "Buttondmxv"
        Me.Buttondmxv.Size = New System.Drawing.Size(21, 19)
        Me.Buttondmxv.TabIndex = 14
        Me.Buttondmxv.Text = "V"
        Me.Buttondmxv.UseVisualStyleBackColor = True
        '
        'Buttonchordv
        '
        Me.Buttonchordv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonchordv.Location = New System.Drawing.Point(173, 22)
        Me.Buttonchordv.Name = "Buttonchordv"
        Me.Buttonchordv.Size = New System.Drawing.Size(21, 19)
        Me.Buttonchordv.TabIndex = 13
        Me.Buttonchordv.Text = "V"
        Me.Buttonchordv.UseVisualStyleBackColor = True
        '
        'Buttonsheetv
        '
        Me.Buttonsheetv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonsheetv.Location = New System.Drawing.Point(140, 22)
        Me.Buttonsheetv.Name = "Buttonsheetv"
        Me.Buttonsheetv.Size = New System.Drawing.Size(21, 19)
        Me.Buttonsheetv.TabIndex = 12
        Me.Buttonsheetv.Text = "V"
        Me.Buttonsheetv.UseVisualStyleBackColor = True
        '
        'Buttoncountdownv
        '
        Me.Buttoncountdownv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttoncountdownv.Location = New System.Drawing.Point(99, 22)
        Me.Buttoncountdownv.Name = "Buttoncountdownv"
        Me.Buttoncountdownv.Size = New System.Drawing.Size(21, 19)
        Me.Buttoncountdownv.TabIndex = 11
        Me.Buttoncountdownv.Text = "V"
        Me.Buttoncountdownv.UseVisualStyleBackColor = True
        '
        'Buttonswitchv
        '
        Me.Buttonswitchv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonswitchv.Location = New System.Drawing.Point(56, 22)
        Me.Buttonswitchv.Name = "Buttonswitchv"
        Me.Buttonswitchv.Size = New System.Drawing.Size(21, 19)
        Me.Buttonswitchv.TabIndex = 10
        Me.Buttonswitchv.Text = "V"
        Me.Buttonswitchv.UseVisualStyleBackColor = True
        '
        'Buttonavv
        '
        Me.Buttonavv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonavv.Location = New System.Drawing.Point(27, 22)
        Me.Buttonavv.Name = "Buttonavv"
        Me.Buttonavv.Size = New System.Drawing.Size(21, 19)
        Me.Buttonavv.TabIndex = 9
        Me.Buttonavv.Text = "V"
        Me.Buttonavv.UseVisualStyleBackColor = True
        '
        'Buttonlogv
        '
        Me.Buttonlogv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonlogv.Location = New System.Drawing.Point(4, 21)
        Me.Buttonlogv.Name = "Buttonlogv"
        Me.Buttonlogv.Size = New System.Drawing.Size(21, 21)
        Me.Buttonlogv.TabIndex = 8
        Me.Buttonlogv.Text = "V"
        Me.Buttonlogv.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(838, 12)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(71, 15)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Media state:"
        '
        'gbscenes
        '
        Me.gbscenes.Controls.Add(Me.Buttonconfigload)
        Me.gbscenes.Controls.Add(Me.Buttonscene8)
        Me.gbscenes.Controls.Add(Me.Buttonscene7)
        Me.gbscenes.Controls.Add(Me.Buttonscene6)
        Me.gbscenes.Controls.Add(Me.Buttonscene5)
        Me.gbscenes.Controls.Add(Me.Buttonscene4)
        Me.gbscenes.Controls.Add(Me.Buttonscene3)
        Me.gbscenes.Controls.Add(Me.Buttonscene2)
        Me.gbscenes.Controls.Add(Me.Buttonscene1)
        Me.gbscenes.Location = New System.Drawing.Point(6, 515)
        Me.gbscenes.Name = "gbscenes"
        Me.gbscenes.Size = New System.Drawing.Size(340, 45)
        Me.gbscenes.TabIndex = 9
        Me.gbscenes.TabStop = False
        '
        'Buttonconfigload
        '
        Me.Buttonconfigload.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonconfigload.Location = New System.Drawing.Point(4, 21)
        Me.Buttonconfigload.Name = "Buttonconfigload"
        Me.Buttonconfigload.Size = New System.Drawing.Size(59, 15)
        Me.Buttonconfigload.TabIndex = 4
        Me.Buttonconfigload.Tag = ""
        Me.Buttonconfigload.Text = "load"
        Me.Buttonconfigload.UseVisualStyleBackColor = True
        '
        'Buttonscene8
        '
        Me.Buttonscene8.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonscene8.Location = New System.Drawing.Point(273, 27)
        Me.Buttonscene8.Name = "Buttonscene8"
        Me.Buttonscene8.Size = New System.Drawing.Size(59, 15)
        Me.Buttonscene8.TabIndex = 8
        Me.Buttonscene8.Tag = "8"
        Me.Buttonscene8.Text = "preset8"
        Me.Buttonscene8.UseVisualStyleBackColor = True
        '
        'Buttonscene7
        '
        Me.Buttonscene7.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonscene7.Location = New System.Drawing.Point(273, 11)
        Me.Buttonscene7.Name = "Buttonscene7"
        Me.Buttonscene7.Size = New System.Drawing.Size(59, 15)
        Me.Buttonscene7.TabIndex = 3
        Me.Buttonscene7.Tag = "7"
        Me.Buttonscene7.Text = "preset7"
        Me.Buttonscene7.UseVisualStyleBackColor = True
        '
        'Buttonscene6
        '
        Me.Buttonscene6.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonscene6.Location = New System.Drawing.Point(205, 26)
        Me.Buttonscene6.Name = "Buttonscene6"
        Me.Buttonscene6.Size = New System.Drawing.Size(59, 15)
        Me.Buttonscene6.TabIndex = 5
        Me.Buttonscene6.Tag = "6"
        Me.Buttonscene6.Text = "preset6"
        Me.Buttonscene6.UseVisualStyleBackColor = True
        '
        'Buttonscene5
        '
        Me.Buttonscene5.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonscene5.Location = New System.Drawing.Point(205, 11)
        Me.Buttonscene5.Name = "Buttonscene5"
        Me.Buttonscene5.Size = New System.Drawing.Size(59, 15)
        Me.Buttonscene5.TabIndex = 2
        Me.Buttonscene5.Tag = "5"
        Me.Buttonscene5.Text = "preset5"
        Me.Buttonscene5.UseVisualStyleBackColor = True
        '
        'Buttonscene4
        '
        Me.Buttonscene4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonscene4.Location = New System.Drawing.Point(137, 27)
        Me.Buttonscene4.Name = "Buttonscene4"
        Me.Buttonscene4.Size = New System.Drawing.Size(59, 15)
        Me.Buttonscene4.TabIndex = 7
        Me.Buttonscene4.Tag = "4"
        Me.Buttonscene4.Text = "preset4"
        Me.Buttonscene4.UseVisualStyleBackColor = True
        '
        'Buttonscene3
        '
        Me.Buttonscene3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonscene3.Location = New System.Drawing.Point(137, 11)
        Me.Buttonscene3.Name = "Buttonscene3"
        Me.Buttonscene3.Size = New System.Drawing.Size(59, 15)
        Me.Buttonscene3.TabIndex = 1
        Me.Buttonscene3.Tag = "3"
        Me.Buttonscene3.Text = "preset3"
        Me.Buttonscene3.UseVisualStyleBackColor = True
        '
        'Buttonscene2
        '
        Me.Buttonscene2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonscene2.Location = New System.Drawing.Point(69, 27)
        Me.Buttonscene2.Name = "Buttonscene2"
        Me.Buttonscene2.Size = New System.Drawing.Size(59, 15)
        Me.Buttonscene2.TabIndex = 6
        Me.Buttonscene2.Tag = "2"
        Me.Buttonscene2.Text = "preset2"
        Me.Buttonscene2.UseVisualStyleBackColor = True
        '
        'Buttonscene1
        '
        Me.Buttonscene1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonscene1.Location = New System.Drawing.Point(69, 11)
        Me.Buttonscene1.Name = "Buttonscene1"
        Me.Buttonscene1.Size = New System.Drawing.Size(59, 15)
        Me.Buttonscene1.TabIndex = 0
        Me.Buttonscene1.Tag = "1"
        Me.Buttonscene1.Text = "preset1"
        Me.Buttonscene1.UseVisualStyleBackColor = True
        '
        'UcSplash1
        '
        Me.UcSplash1.Location = New System.Drawing.Point(1022, -21)
        Me.UcSplash1.MaximumSize = New System.Drawing.Size(480, 548)
        Me.UcSplash1.MinimumSize = New System.Drawing.Size(480, 548)
        Me.UcSplash1.Name = "UcSplash1"
        Me.UcSplash1.Size = New System.Drawing.Size(480, 548)
        Me.UcSplash1.TabIndex = 8
        Me.UcSplash1.Visible = False
        '
        'gbc
        '
        Me.gbc.Controls.Add(Me.Buttonhelp)
        Me.gbc.Controls.Add(Me.ButtonEnd)
        Me.gbc.Controls.Add(Me.btnupdates)
        Me.gbc.Controls.Add(Me.Buttonsupport)
        Me.gbc.Location = New System.Drawing.Point(773, 520)
        Me.gbc.Name = "gbc"
        Me.gbc.Size = New System.Drawing.Size(277, 42)
        Me.gbc.TabIndex = 12
        Me.gbc.TabStop = False
        '
        'ButtonEnd
        '
        Me.ButtonEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonEnd.Location = New System.Drawing.Point(225, 14)
        Me.ButtonEnd.Name = "ButtonEnd"
        Me.ButtonEnd.Size = New System.Drawing.Size(43, 22)
        Me.ButtonEnd.TabIndex = 2
        Me.ButtonEnd.Text = "End"
        Me.ButtonEnd.UseVisualStyleBackColor = True
        '
        'btntest
        '
        Me.btntest.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btntest.Location = New System.Drawing.Point(716, 531)
        Me.btntest.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btntest.Name = "btntest"
        Me.btntest.Size = New System.Drawing.Size(45, 25)
        Me.btntest.TabIndex = 13
        Me.btntest.Text = "stress"
        Me.ToolTip1.SetToolTip(Me.btntest, "Turn all devices off")
        Me.btntest.UseVisualStyleBackColor = True
        '
        'frmShow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1062, 562)
        Me.ControlBox = False
        Me.Controls.Add(Me.btntest)
        Me.Controls.Add(Me.gbc)
        Me.Controls.Add(Me.UcSplash1)
        Me.Controls.Add(Me.gbscenes)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.gbverbose)
        Me.Controls.Add(Me.PictureBox)
        Me.Controls.Add(Me.btndmxoff)
        Me.Controls.Add(Me.GroupBoxScene)
        Me.Controls.Add(Me.LabelElapsed)
        Me.Controls.Add(Me.LabelElapsedh)
        Me.Controls.Add(Me.GroupBoxSetList)
        Me.Controls.Add(Me.GroupBoxSong)
        Me.Controls.Add(Me.GroupBoxScenes)
        Me.Controls.Add(Me.Labelstate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximumSize = New System.Drawing.Size(1082, 605)
        Me.MinimumSize = New System.Drawing.Size(1082, 605)
        Me.Name = "frmShow"
        Me.Text = "Music Show"
        Me.GroupBoxScenes.ResumeLayout(False)
        Me.GroupBoxScenes.PerformLayout()
        Me.GroupBoxSong.ResumeLayout(False)
        Me.GroupBoxSong.PerformLayout()
        Me.GroupBoxSetList.ResumeLayout(False)
        Me.GroupBoxSetList.PerformLayout()
        Me.GroupBoxScene.ResumeLayout(False)
        Me.GroupBoxScene.PerformLayout()
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbverbose.ResumeLayout(False)
        Me.gbverbose.PerformLayout()
        Me.gbscenes.ResumeLayout(False)
        Me.gbc.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
