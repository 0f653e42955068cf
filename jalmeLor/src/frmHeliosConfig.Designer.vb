<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHeliosConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        LabelILDA = New Label()
        LabelDisplayCount = New Label()
        LabelScanRate = New Label()
        LabelScale = New Label()
        tbrecommend = New TextBox()
        LabelColorChangeDwellPointCount = New Label()
        LabelCornerDwellPointCount = New Label()
        LabelMaxInterPointsDistance = New Label()
        LabelRdpEpsilon = New Label()
        tbloop = New TextBox()
        tbscanrate = New TextBox()
        tbscale = New TextBox()
        tbcolorchangedwellpointcount = New TextBox()
        tbcornerdwellpointcount = New TextBox()
        tbmaxinterpointsdistance = New TextBox()
        tbrdpepsilon = New TextBox()
        Labelfps = New Label()
        tbfps = New TextBox()
        LabelLongJumpThreshold = New Label()
        tbljt = New TextBox()
        LabelLongJumpDwell = New Label()
        tbljd = New TextBox()
        LabelLongJumpArrive = New Label()
        tblja = New TextBox()
        tbminangle = New TextBox()
        LabelMinAngleForCornerDwellDegrees = New Label()
        Labelintensity = New Label()
        tbintensity = New TextBox()
        btnnewmulti = New Button()
        Buttonexist = New Button()
        Buttond = New Button()
        lblConfigFileh = New Label()
        lblconfigfile = New Label()
        GroupBox1 = New GroupBox()
        cbapply = New CheckBox()
        cbrecommends = New CheckBox()
        cball = New CheckBox()
        cbnotes = New CheckBox()
        cbfilesummary = New CheckBox()
        ButtonAnalyze = New Button()
        cbframesummary = New CheckBox()
        Ucilda1 = New syviFen.ucILDA()
        GroupBox2 = New GroupBox()
        Buttonhelp = New Button()
        ButtonExit = New Button()
        ButtonSave = New Button()
        btnTest = New Button()
        btnnewsingle = New Button()
        btncancel = New Button()
        GroupBox1.SuspendLayout()
        GroupBox2.SuspendLayout()
        SuspendLayout()
        ' 
        ' LabelILDA
        ' 
        LabelILDA.AutoSize = True
        LabelILDA.Location = New Point(8, 9)
        LabelILDA.Name = "LabelILDA"
        LabelILDA.Size = New Size(35, 15)
        LabelILDA.TabIndex = 0
        LabelILDA.Text = "ILDA:"
        ' 
        ' LabelDisplayCount
        ' 
        LabelDisplayCount.AutoSize = True
        LabelDisplayCount.Location = New Point(137, 34)
        LabelDisplayCount.Name = "LabelDisplayCount"
        LabelDisplayCount.Size = New Size(34, 15)
        LabelDisplayCount.TabIndex = 3
        LabelDisplayCount.Text = "Loop"
        ' 
        ' LabelScanRate
        ' 
        LabelScanRate.AutoSize = True
        LabelScanRate.Location = New Point(203, 67)
        LabelScanRate.Name = "LabelScanRate"
        LabelScanRate.Size = New Size(55, 15)
        LabelScanRate.TabIndex = 9
        LabelScanRate.Text = "ScanRate"
        ' 
        ' LabelScale
        ' 
        LabelScale.AutoSize = True
        LabelScale.Location = New Point(15, 34)
        LabelScale.Name = "LabelScale"
        LabelScale.Size = New Size(34, 15)
        LabelScale.TabIndex = 1
        LabelScale.Text = "Scale"
        ' 
        ' tbrecommend
        ' 
        tbrecommend.Location = New Point(8, 244)
        tbrecommend.Multiline = True
        tbrecommend.Name = "tbrecommend"
        tbrecommend.ScrollBars = ScrollBars.Vertical
        tbrecommend.Size = New Size(491, 153)
        tbrecommend.TabIndex = 32
        ' 
        ' LabelColorChangeDwellPointCount
        ' 
        LabelColorChangeDwellPointCount.AutoSize = True
        LabelColorChangeDwellPointCount.Location = New Point(15, 97)
        LabelColorChangeDwellPointCount.Name = "LabelColorChangeDwellPointCount"
        LabelColorChangeDwellPointCount.Size = New Size(167, 15)
        LabelColorChangeDwellPointCount.TabIndex = 13
        LabelColorChangeDwellPointCount.Text = "ColorChangeDwellPointCount"
        ' 
        ' LabelCornerDwellPointCount
        ' 
        LabelCornerDwellPointCount.AutoSize = True
        LabelCornerDwellPointCount.Location = New Point(252, 97)
        LabelCornerDwellPointCount.Name = "LabelCornerDwellPointCount"
        LabelCornerDwellPointCount.Size = New Size(133, 15)
        LabelCornerDwellPointCount.TabIndex = 15
        LabelCornerDwellPointCount.Text = "CornerDwellPointCount"
        ' 
        ' LabelMaxInterPointsDistance
        ' 
        LabelMaxInterPointsDistance.AutoSize = True
        LabelMaxInterPointsDistance.Location = New Point(15, 67)
        LabelMaxInterPointsDistance.Name = "LabelMaxInterPointsDistance"
        LabelMaxInterPointsDistance.Size = New Size(131, 15)
        LabelMaxInterPointsDistance.TabIndex = 7
        LabelMaxInterPointsDistance.Text = "MaxInterPointsDistance"
        ' 
        ' LabelRdpEpsilon
        ' 
        LabelRdpEpsilon.AutoSize = True
        LabelRdpEpsilon.Location = New Point(267, 135)
        LabelRdpEpsilon.Name = "LabelRdpEpsilon"
        LabelRdpEpsilon.Size = New Size(66, 15)
        LabelRdpEpsilon.TabIndex = 19
        LabelRdpEpsilon.Text = "RdpEpsilon"
        ' 
        ' tbloop
        ' 
        tbloop.Location = New Point(177, 30)
        tbloop.Name = "tbloop"
        tbloop.Size = New Size(36, 23)
        tbloop.TabIndex = 4
        tbloop.Tag = "cte"
        ' 
        ' tbscanrate
        ' 
        tbscanrate.Location = New Point(264, 63)
        tbscanrate.Name = "tbscanrate"
        tbscanrate.Size = New Size(89, 23)
        tbscanrate.TabIndex = 10
        tbscanrate.Tag = "cte"
        ' 
        ' tbscale
        ' 
        tbscale.Location = New Point(58, 30)
        tbscale.Name = "tbscale"
        tbscale.Size = New Size(45, 23)
        tbscale.TabIndex = 2
        tbscale.Tag = "cte"
        ' 
        ' tbcolorchangedwellpointcount
        ' 
        tbcolorchangedwellpointcount.Location = New Point(184, 93)
        tbcolorchangedwellpointcount.Name = "tbcolorchangedwellpointcount"
        tbcolorchangedwellpointcount.Size = New Size(41, 23)
        tbcolorchangedwellpointcount.TabIndex = 14
        tbcolorchangedwellpointcount.Tag = "cte"
        ' 
        ' tbcornerdwellpointcount
        ' 
        tbcornerdwellpointcount.Location = New Point(390, 93)
        tbcornerdwellpointcount.Name = "tbcornerdwellpointcount"
        tbcornerdwellpointcount.Size = New Size(56, 23)
        tbcornerdwellpointcount.TabIndex = 16
        tbcornerdwellpointcount.Tag = "cte"
        ' 
        ' tbmaxinterpointsdistance
        ' 
        tbmaxinterpointsdistance.Location = New Point(150, 63)
        tbmaxinterpointsdistance.Name = "tbmaxinterpointsdistance"
        tbmaxinterpointsdistance.Size = New Size(32, 23)
        tbmaxinterpointsdistance.TabIndex = 8
        tbmaxinterpointsdistance.Tag = "cte"
        ' 
        ' tbrdpepsilon
        ' 
        tbrdpepsilon.Location = New Point(335, 131)
        tbrdpepsilon.Name = "tbrdpepsilon"
        tbrdpepsilon.Size = New Size(41, 23)
        tbrdpepsilon.TabIndex = 20
        tbrdpepsilon.Tag = "cte"
        ' 
        ' Labelfps
        ' 
        Labelfps.AutoSize = True
        Labelfps.Location = New Point(362, 71)
        Labelfps.Name = "Labelfps"
        Labelfps.Size = New Size(26, 15)
        Labelfps.TabIndex = 11
        Labelfps.Text = "FPS"
        ' 
        ' tbfps
        ' 
        tbfps.Location = New Point(394, 67)
        tbfps.Name = "tbfps"
        tbfps.Size = New Size(35, 23)
        tbfps.TabIndex = 12
        tbfps.Tag = "cte"
        ' 
        ' LabelLongJumpThreshold
        ' 
        LabelLongJumpThreshold.AutoSize = True
        LabelLongJumpThreshold.Location = New Point(23, 164)
        LabelLongJumpThreshold.Name = "LabelLongJumpThreshold"
        LabelLongJumpThreshold.Size = New Size(116, 15)
        LabelLongJumpThreshold.TabIndex = 22
        LabelLongJumpThreshold.Text = "LongJumpThreshold"
        ' 
        ' tbljt
        ' 
        tbljt.Location = New Point(136, 160)
        tbljt.Name = "tbljt"
        tbljt.Size = New Size(56, 23)
        tbljt.TabIndex = 21
        tbljt.Tag = "cte"
        ' 
        ' LabelLongJumpDwell
        ' 
        LabelLongJumpDwell.AutoSize = True
        LabelLongJumpDwell.Location = New Point(192, 164)
        LabelLongJumpDwell.Name = "LabelLongJumpDwell"
        LabelLongJumpDwell.Size = New Size(98, 15)
        LabelLongJumpDwell.TabIndex = 23
        LabelLongJumpDwell.Text = "LongJumpDepart"
        ' 
        ' tbljd
        ' 
        tbljd.Location = New Point(290, 160)
        tbljd.Name = "tbljd"
        tbljd.Size = New Size(53, 23)
        tbljd.TabIndex = 24
        tbljd.Tag = "cte"
        ' 
        ' LabelLongJumpArrive
        ' 
        LabelLongJumpArrive.AutoSize = True
        LabelLongJumpArrive.Location = New Point(343, 164)
        LabelLongJumpArrive.Name = "LabelLongJumpArrive"
        LabelLongJumpArrive.Size = New Size(94, 15)
        LabelLongJumpArrive.TabIndex = 26
        LabelLongJumpArrive.Text = "LongJumpArrive"
        ' 
        ' tblja
        ' 
        tblja.Location = New Point(435, 160)
        tblja.Name = "tblja"
        tblja.Size = New Size(53, 23)
        tblja.TabIndex = 25
        tblja.Tag = "cte"
        ' 
        ' tbminangle
        ' 
        tbminangle.Location = New Point(207, 127)
        tbminangle.Name = "tbminangle"
        tbminangle.Size = New Size(48, 23)
        tbminangle.TabIndex = 18
        tbminangle.Tag = "cte"
        ' 
        ' LabelMinAngleForCornerDwellDegrees
        ' 
        LabelMinAngleForCornerDwellDegrees.AutoSize = True
        LabelMinAngleForCornerDwellDegrees.Location = New Point(15, 131)
        LabelMinAngleForCornerDwellDegrees.Name = "LabelMinAngleForCornerDwellDegrees"
        LabelMinAngleForCornerDwellDegrees.Size = New Size(183, 15)
        LabelMinAngleForCornerDwellDegrees.TabIndex = 17
        LabelMinAngleForCornerDwellDegrees.Text = "MinAngleForCornerDwellDegrees"
        ' 
        ' Labelintensity
        ' 
        Labelintensity.AutoSize = True
        Labelintensity.Location = New Point(268, 34)
        Labelintensity.Name = "Labelintensity"
        Labelintensity.Size = New Size(52, 15)
        Labelintensity.TabIndex = 5
        Labelintensity.Text = "Intensity"
        ' 
        ' tbintensity
        ' 
        tbintensity.Location = New Point(329, 33)
        tbintensity.Name = "tbintensity"
        tbintensity.Size = New Size(65, 23)
        tbintensity.TabIndex = 6
        tbintensity.Tag = "cte"
        ' 
        ' btnnewmulti
        ' 
        btnnewmulti.Location = New Point(15, 196)
        btnnewmulti.Name = "btnnewmulti"
        btnnewmulti.Size = New Size(124, 22)
        btnnewmulti.TabIndex = 27
        btnnewmulti.Text = "Select New Multi"
        btnnewmulti.UseVisualStyleBackColor = True
        ' 
        ' Buttonexist
        ' 
        Buttonexist.Location = New Point(410, 196)
        Buttonexist.Name = "Buttonexist"
        Buttonexist.Size = New Size(75, 22)
        Buttonexist.TabIndex = 29
        Buttonexist.Text = "Select Exist"
        Buttonexist.UseVisualStyleBackColor = True
        ' 
        ' Buttond
        ' 
        Buttond.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Buttond.Location = New Point(468, 631)
        Buttond.Name = "Buttond"
        Buttond.Size = New Size(20, 22)
        Buttond.TabIndex = 36
        Buttond.Text = "d"
        Buttond.UseVisualStyleBackColor = True
        ' 
        ' lblConfigFileh
        ' 
        lblConfigFileh.AutoSize = True
        lblConfigFileh.Location = New Point(8, 223)
        lblConfigFileh.Name = "lblConfigFileh"
        lblConfigFileh.Size = New Size(67, 15)
        lblConfigFileh.TabIndex = 30
        lblConfigFileh.Text = "Config File:"
        ' 
        ' lblconfigfile
        ' 
        lblconfigfile.AutoSize = True
        lblconfigfile.Location = New Point(80, 223)
        lblconfigfile.Name = "lblconfigfile"
        lblconfigfile.Size = New Size(0, 15)
        lblconfigfile.TabIndex = 31
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(cbapply)
        GroupBox1.Controls.Add(cbrecommends)
        GroupBox1.Controls.Add(cball)
        GroupBox1.Controls.Add(cbnotes)
        GroupBox1.Controls.Add(cbfilesummary)
        GroupBox1.Controls.Add(ButtonAnalyze)
        GroupBox1.Controls.Add(cbframesummary)
        GroupBox1.Location = New Point(372, 404)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(125, 208)
        GroupBox1.TabIndex = 34
        GroupBox1.TabStop = False
        GroupBox1.Text = "Analysis Details"
        ' 
        ' cbapply
        ' 
        cbapply.AutoSize = True
        cbapply.Location = New Point(6, 177)
        cbapply.Name = "cbapply"
        cbapply.Size = New Size(57, 19)
        cbapply.TabIndex = 6
        cbapply.Text = "Apply"
        cbapply.UseVisualStyleBackColor = True
        ' 
        ' cbrecommends
        ' 
        cbrecommends.AutoSize = True
        cbrecommends.Location = New Point(8, 96)
        cbrecommends.Name = "cbrecommends"
        cbrecommends.Size = New Size(99, 19)
        cbrecommends.TabIndex = 3
        cbrecommends.Text = "Recommends"
        cbrecommends.UseVisualStyleBackColor = True
        ' 
        ' cball
        ' 
        cball.AutoSize = True
        cball.Location = New Point(6, 124)
        cball.Name = "cball"
        cball.Size = New Size(40, 19)
        cball.TabIndex = 4
        cball.Text = "All"
        cball.UseVisualStyleBackColor = True
        ' 
        ' cbnotes
        ' 
        cbnotes.AutoSize = True
        cbnotes.Location = New Point(8, 71)
        cbnotes.Name = "cbnotes"
        cbnotes.Size = New Size(57, 19)
        cbnotes.TabIndex = 2
        cbnotes.Text = "Notes"
        cbnotes.UseVisualStyleBackColor = True
        ' 
        ' cbfilesummary
        ' 
        cbfilesummary.AutoSize = True
        cbfilesummary.Location = New Point(8, 46)
        cbfilesummary.Name = "cbfilesummary"
        cbfilesummary.Size = New Size(98, 19)
        cbfilesummary.TabIndex = 1
        cbfilesummary.Text = "File Summary"
        cbfilesummary.UseVisualStyleBackColor = True
        ' 
        ' ButtonAnalyze
        ' 
        ButtonAnalyze.Location = New Point(18, 149)
        ButtonAnalyze.Name = "ButtonAnalyze"
        ButtonAnalyze.Size = New Size(74, 22)
        ButtonAnalyze.TabIndex = 5
        ButtonAnalyze.Text = "Analyze"
        ButtonAnalyze.UseVisualStyleBackColor = True
        ' 
        ' cbframesummary
        ' 
        cbframesummary.AutoSize = True
        cbframesummary.Location = New Point(8, 21)
        cbframesummary.Name = "cbframesummary"
        cbframesummary.Size = New Size(113, 19)
        cbframesummary.TabIndex = 0
        cbframesummary.Text = "Frame Summary"
        cbframesummary.UseVisualStyleBackColor = True
        ' 
        ' Ucilda1
        ' 
        Ucilda1.BorderStyle = BorderStyle.FixedSingle
        Ucilda1.Location = New Point(11, 403)
        Ucilda1.MaximumSize = New Size(320, 330)
        Ucilda1.MinimumSize = New Size(320, 330)
        Ucilda1.Name = "Ucilda1"
        Ucilda1.Size = New Size(320, 330)
        Ucilda1.TabIndex = 33
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(btncancel)
        GroupBox2.Controls.Add(Buttonhelp)
        GroupBox2.Controls.Add(ButtonExit)
        GroupBox2.Controls.Add(ButtonSave)
        GroupBox2.Location = New Point(337, 650)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(154, 82)
        GroupBox2.TabIndex = 37
        GroupBox2.TabStop = False
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Buttonhelp.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonhelp.Location = New Point(55, 22)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(43, 20)
        Buttonhelp.TabIndex = 0
        Buttonhelp.Text = "Help"
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' ButtonExit
        ' 
        ButtonExit.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        ButtonExit.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonExit.Location = New Point(106, 48)
        ButtonExit.Name = "ButtonExit"
        ButtonExit.Size = New Size(43, 20)
        ButtonExit.TabIndex = 2
        ButtonExit.Text = "End"
        ButtonExit.UseVisualStyleBackColor = True
        ' 
        ' ButtonSave
        ' 
        ButtonSave.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonSave.Location = New Point(57, 48)
        ButtonSave.Name = "ButtonSave"
        ButtonSave.Size = New Size(43, 20)
        ButtonSave.TabIndex = 1
        ButtonSave.Text = "Save"
        ButtonSave.UseVisualStyleBackColor = True
        ' 
        ' btnTest
        ' 
        btnTest.Font = New Font("Microsoft Sans Serif", 6F)
        btnTest.Location = New Point(372, 631)
        btnTest.Name = "btnTest"
        btnTest.Size = New Size(43, 20)
        btnTest.TabIndex = 35
        btnTest.Text = "Test"
        btnTest.UseVisualStyleBackColor = True
        ' 
        ' btnnewsingle
        ' 
        btnnewsingle.Location = New Point(196, 196)
        btnnewsingle.Name = "btnnewsingle"
        btnnewsingle.Size = New Size(124, 22)
        btnnewsingle.TabIndex = 28
        btnnewsingle.Text = "Select New Single"
        btnnewsingle.UseVisualStyleBackColor = True
        ' 
        ' btncancel
        ' 
        btncancel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        btncancel.Font = New Font("Microsoft Sans Serif", 6F)
        btncancel.Location = New Point(8, 48)
        btncancel.Name = "btncancel"
        btncancel.Size = New Size(43, 20)
        btncancel.TabIndex = 3
        btncancel.Text = "Cancel"
        btncancel.UseVisualStyleBackColor = True
        ' 
        ' frmHeliosConfig
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.None
        ClientSize = New Size(504, 740)
        ControlBox = False
        Controls.Add(btnnewsingle)
        Controls.Add(btnTest)
        Controls.Add(GroupBox2)
        Controls.Add(Ucilda1)
        Controls.Add(GroupBox1)
        Controls.Add(lblconfigfile)
        Controls.Add(lblConfigFileh)
        Controls.Add(Buttond)
        Controls.Add(Buttonexist)
        Controls.Add(btnnewmulti)
        Controls.Add(tbintensity)
        Controls.Add(Labelintensity)
        Controls.Add(LabelMinAngleForCornerDwellDegrees)
        Controls.Add(tbminangle)
        Controls.Add(tblja)
        Controls.Add(LabelLongJumpArrive)
        Controls.Add(tbljd)
        Controls.Add(LabelLongJumpDwell)
        Controls.Add(tbljt)
        Controls.Add(LabelLongJumpThreshold)
        Controls.Add(tbfps)
        Controls.Add(Labelfps)
        Controls.Add(tbrdpepsilon)
        Controls.Add(tbmaxinterpointsdistance)
        Controls.Add(tbcornerdwellpointcount)
        Controls.Add(tbcolorchangedwellpointcount)
        Controls.Add(tbscale)
        Controls.Add(tbscanrate)
        Controls.Add(tbloop)
        Controls.Add(LabelRdpEpsilon)
        Controls.Add(LabelMaxInterPointsDistance)
        Controls.Add(LabelCornerDwellPointCount)
        Controls.Add(LabelColorChangeDwellPointCount)
        Controls.Add(tbrecommend)
        Controls.Add(LabelScale)
        Controls.Add(LabelScanRate)
        Controls.Add(LabelDisplayCount)
        Controls.Add(LabelILDA)
        Name = "frmHeliosConfig"
        Text = "Helios Configuration"
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        GroupBox2.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()

    End Sub

    Friend WithEvents LabelILDA As Label
    Friend WithEvents LabelDisplayCount As Label
    Friend WithEvents LabelScanRate As Label
    Friend WithEvents LabelScale As Label
    Friend WithEvents tbrecommend As TextBox
    Friend WithEvents LabelColorChangeDwellPointCount As Label
    Friend WithEvents LabelCornerDwellPointCount As Label
    Friend WithEvents LabelMaxInterPointsDistance As Label
    Friend WithEvents LabelRdpEpsilon As Label
    Friend WithEvents tbloop As TextBox
    Friend WithEvents tbscanrate As TextBox
    Friend WithEvents tbscale As TextBox
    Friend WithEvents tbcolorchangedwellpointcount As TextBox
    Friend WithEvents tbcornerdwellpointcount As TextBox
    Friend WithEvents tbmaxinterpointsdistance As TextBox
    Friend WithEvents tbrdpepsilon As TextBox
    Friend WithEvents tbfps As TextBox
    Friend WithEvents Labelfps As Label
    Friend WithEvents LabelLongJumpThreshold As Label
    Friend WithEvents tbljd As TextBox
    Friend WithEvents LabelLongJumpDwell As Label
    Friend WithEvents tbljt As TextBox
    Friend WithEvents tblja As TextBox
    Friend WithEvents LabelLongJumpArrive As Label
    Friend WithEvents LabelMinAngleForCornerDwellDegrees As Label
    Friend WithEvents tbminangle As TextBox
    Friend WithEvents tbintensity As TextBox
    Friend WithEvents Labelintensity As Label
    Friend WithEvents btnnewmulti As Button
    Friend WithEvents Buttonexist As Button
    Friend WithEvents Buttond As Button
    Friend WithEvents lblconfigfile As Label
    Friend WithEvents lblConfigFileh As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cball As CheckBox
    Friend WithEvents cbnotes As CheckBox
    Friend WithEvents cbfilesummary As CheckBox
    Friend WithEvents ButtonAnalyze As Button
    Friend WithEvents cbframesummary As CheckBox
    Friend WithEvents cbrecommends As CheckBox
    Friend WithEvents cbapply As CheckBox
    Friend WithEvents Ucilda1 As syviFen.ucILDA
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents ButtonExit As Button
    Friend WithEvents ButtonSave As Button
    Friend WithEvents btnTest As Button
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents btnnewsingle As Button
    Friend WithEvents btncancel As Button
End Class
