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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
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
        ErrorProvider1 = New ErrorProvider(components)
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
        Buttonnew = New Button()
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
        CType(ErrorProvider1, ComponentModel.ISupportInitialize).BeginInit()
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
        LabelDisplayCount.TabIndex = 4
        LabelDisplayCount.Text = "Loop"
        ' 
        ' LabelScanRate
        ' 
        LabelScanRate.AutoSize = True
        LabelScanRate.Location = New Point(203, 67)
        LabelScanRate.Name = "LabelScanRate"
        LabelScanRate.Size = New Size(55, 15)
        LabelScanRate.TabIndex = 10
        LabelScanRate.Text = "ScanRate"
        ' 
        ' LabelScale
        ' 
        LabelScale.AutoSize = True
        LabelScale.Location = New Point(15, 34)
        LabelScale.Name = "LabelScale"
        LabelScale.Size = New Size(34, 15)
        LabelScale.TabIndex = 2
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
        LabelColorChangeDwellPointCount.TabIndex = 14
        LabelColorChangeDwellPointCount.Text = "ColorChangeDwellPointCount"
        ' 
        ' LabelCornerDwellPointCount
        ' 
        LabelCornerDwellPointCount.AutoSize = True
        LabelCornerDwellPointCount.Location = New Point(252, 97)
        LabelCornerDwellPointCount.Name = "LabelCornerDwellPointCount"
        LabelCornerDwellPointCount.Size = New Size(133, 15)
        LabelCornerDwellPointCount.TabIndex = 16
        LabelCornerDwellPointCount.Text = "CornerDwellPointCount"
        ' 
        ' LabelMaxInterPointsDistance
        ' 
        LabelMaxInterPointsDistance.AutoSize = True
        LabelMaxInterPointsDistance.Location = New Point(15, 67)
        LabelMaxInterPointsDistance.Name = "LabelMaxInterPointsDistance"
        LabelMaxInterPointsDistance.Size = New Size(131, 15)
        LabelMaxInterPointsDistance.TabIndex = 8
        LabelMaxInterPointsDistance.Text = "MaxInterPointsDistance"
        ' 
        ' LabelRdpEpsilon
        ' 
        LabelRdpEpsilon.AutoSize = True
        LabelRdpEpsilon.Location = New Point(267, 135)
        LabelRdpEpsilon.Name = "LabelRdpEpsilon"
        LabelRdpEpsilon.Size = New Size(66, 15)
        LabelRdpEpsilon.TabIndex = 20
        LabelRdpEpsilon.Text = "RdpEpsilon"
        ' 
        ' tbloop
        ' 
        tbloop.Location = New Point(177, 30)
        tbloop.Name = "tbloop"
        tbloop.Size = New Size(36, 23)
        tbloop.TabIndex = 5
        tbloop.Text = "0"
        ' 
        ' tbscanrate
        ' 
        tbscanrate.Location = New Point(264, 63)
        tbscanrate.Name = "tbscanrate"
        tbscanrate.Size = New Size(89, 23)
        tbscanrate.TabIndex = 11
        ' 
        ' tbscale
        ' 
        tbscale.Location = New Point(58, 30)
        tbscale.Name = "tbscale"
        tbscale.Size = New Size(45, 23)
        tbscale.TabIndex = 3
        tbscale.Text = "100"
        ' 
        ' tbcolorchangedwellpointcount
        ' 
        tbcolorchangedwellpointcount.Location = New Point(184, 93)
        tbcolorchangedwellpointcount.Name = "tbcolorchangedwellpointcount"
        tbcolorchangedwellpointcount.Size = New Size(41, 23)
        tbcolorchangedwellpointcount.TabIndex = 15
        ' 
        ' tbcornerdwellpointcount
        ' 
        tbcornerdwellpointcount.Location = New Point(390, 93)
        tbcornerdwellpointcount.Name = "tbcornerdwellpointcount"
        tbcornerdwellpointcount.Size = New Size(56, 23)
        tbcornerdwellpointcount.TabIndex = 17
        ' 
        ' tbmaxinterpointsdistance
        ' 
        tbmaxinterpointsdistance.Location = New Point(150, 63)
        tbmaxinterpointsdistance.Name = "tbmaxinterpointsdistance"
        tbmaxinterpointsdistance.Size = New Size(32, 23)
        tbmaxinterpointsdistance.TabIndex = 9
        tbmaxinterpointsdistance.Text = "150"
        ' 
        ' tbrdpepsilon
        ' 
        tbrdpepsilon.Location = New Point(335, 131)
        tbrdpepsilon.Name = "tbrdpepsilon"
        tbrdpepsilon.Size = New Size(41, 23)
        tbrdpepsilon.TabIndex = 21
        ' 
        ' ErrorProvider1
        ' 
        ErrorProvider1.ContainerControl = Me
        ' 
        ' Labelfps
        ' 
        Labelfps.AutoSize = True
        Labelfps.Location = New Point(362, 71)
        Labelfps.Name = "Labelfps"
        Labelfps.Size = New Size(26, 15)
        Labelfps.TabIndex = 12
        Labelfps.Text = "FPS"
        ' 
        ' tbfps
        ' 
        tbfps.Location = New Point(394, 67)
        tbfps.Name = "tbfps"
        tbfps.Size = New Size(35, 23)
        tbfps.TabIndex = 13
        ' 
        ' LabelLongJumpThreshold
        ' 
        LabelLongJumpThreshold.AutoSize = True
        LabelLongJumpThreshold.Location = New Point(23, 164)
        LabelLongJumpThreshold.Name = "LabelLongJumpThreshold"
        LabelLongJumpThreshold.Size = New Size(116, 15)
        LabelLongJumpThreshold.TabIndex = 23
        LabelLongJumpThreshold.Text = "LongJumpThreshold"
        ' 
        ' tbljt
        ' 
        tbljt.Location = New Point(136, 160)
        tbljt.Name = "tbljt"
        tbljt.Size = New Size(56, 23)
        tbljt.TabIndex = 22
        ' 
        ' LabelLongJumpDwell
        ' 
        LabelLongJumpDwell.AutoSize = True
        LabelLongJumpDwell.Location = New Point(192, 164)
        LabelLongJumpDwell.Name = "LabelLongJumpDwell"
        LabelLongJumpDwell.Size = New Size(98, 15)
        LabelLongJumpDwell.TabIndex = 24
        LabelLongJumpDwell.Text = "LongJumpDepart"
        ' 
        ' tbljd
        ' 
        tbljd.Location = New Point(290, 160)
        tbljd.Name = "tbljd"
        tbljd.Size = New Size(53, 23)
        tbljd.TabIndex = 25
        ' 
        ' LabelLongJumpArrive
        ' 
        LabelLongJumpArrive.AutoSize = True
        LabelLongJumpArrive.Location = New Point(343, 164)
        LabelLongJumpArrive.Name = "LabelLongJumpArrive"
        LabelLongJumpArrive.Size = New Size(94, 15)
        LabelLongJumpArrive.TabIndex = 27
        LabelLongJumpArrive.Text = "LongJumpArrive"
        ' 
        ' tblja
        ' 
        tblja.Location = New Point(435, 160)
        tblja.Name = "tblja"
        tblja.Size = New Size(53, 23)
        tblja.TabIndex = 26
        ' 
        ' tbminangle
        ' 
        tbminangle.Location = New Point(207, 127)
        tbminangle.Name = "tbminangle"
        tbminangle.Size = New Size(48, 23)
        tbminangle.TabIndex = 19
        ' 
        ' LabelMinAngleForCornerDwellDegrees
        ' 
        LabelMinAngleForCornerDwellDegrees.AutoSize = True
        LabelMinAngleForCornerDwellDegrees.Location = New Point(15, 131)
        LabelMinAngleForCornerDwellDegrees.Name = "LabelMinAngleForCornerDwellDegrees"
        LabelMinAngleForCornerDwellDegrees.Size = New Size(183, 15)
        LabelMinAngleForCornerDwellDegrees.TabIndex = 18
        LabelMinAngleForCornerDwellDegrees.Text = "MinAngleForCornerDwellDegrees"
        ' 
        ' Labelintensity
        ' 
        Labelintensity.AutoSize = True
        Labelintensity.Location = New Point(268, 34)
        Labelintensity.Name = "Labelintensity"
        Labelintensity.Size = New Size(52, 15)
        Labelintensity.TabIndex = 6
        Labelintensity.Text = "Intensity"
        ' 
        ' tbintensity
        ' 
        tbintensity.Location = New Point(329, 33)
        tbintensity.Name = "tbintensity"
        tbintensity.Size = New Size(65, 23)
        tbintensity.TabIndex = 7
        ' 
        ' Buttonnew
        ' 
        Buttonnew.Location = New Point(15, 196)
        Buttonnew.Name = "Buttonnew"
        Buttonnew.Size = New Size(73, 22)
        Buttonnew.TabIndex = 28
        Buttonnew.Text = "Select New"
        Buttonnew.UseVisualStyleBackColor = True
        ' 
        ' Buttonexist
        ' 
        Buttonexist.Location = New Point(96, 196)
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
        Buttond.TabIndex = 35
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
        GroupBox2.Controls.Add(Buttonhelp)
        GroupBox2.Controls.Add(ButtonExit)
        GroupBox2.Controls.Add(ButtonSave)
        GroupBox2.Location = New Point(337, 684)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(154, 48)
        GroupBox2.TabIndex = 37
        GroupBox2.TabStop = False
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Buttonhelp.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonhelp.Location = New Point(5, 22)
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
        ButtonExit.Location = New Point(105, 22)
        ButtonExit.Name = "ButtonExit"
        ButtonExit.Size = New Size(43, 20)
        ButtonExit.TabIndex = 2
        ButtonExit.Text = "End"
        ButtonExit.UseVisualStyleBackColor = True
        ' 
        ' ButtonSave
        ' 
        ButtonSave.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonSave.Location = New Point(55, 22)
        ButtonSave.Name = "ButtonSave"
        ButtonSave.Size = New Size(43, 20)
        ButtonSave.TabIndex = 1
        ButtonSave.Text = "Save"
        ButtonSave.UseVisualStyleBackColor = True
        ' 
        ' btnTest
        ' 
        btnTest.Font = New Font("Microsoft Sans Serif", 6F)
        btnTest.Location = New Point(445, 659)
        btnTest.Name = "btnTest"
        btnTest.Size = New Size(43, 20)
        btnTest.TabIndex = 36
        btnTest.Text = "Test"
        btnTest.UseVisualStyleBackColor = True
        ' 
        ' frmHeliosConfig
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(504, 740)
        ControlBox = False
        Controls.Add(btnTest)
        Controls.Add(GroupBox2)
        Controls.Add(Ucilda1)
        Controls.Add(GroupBox1)
        Controls.Add(lblconfigfile)
        Controls.Add(lblConfigFileh)
        Controls.Add(Buttond)
        Controls.Add(Buttonexist)
        Controls.Add(Buttonnew)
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
        CType(ErrorProvider1, ComponentModel.ISupportInitialize).EndInit()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        GroupBox2.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents ErrorProvider1 As ErrorProvider
    Friend WithEvents Buttonnew As Button

End Class
