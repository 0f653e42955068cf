<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAVPlayer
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAVPlayer))
        Me.tmrMedia = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonF = New System.Windows.Forms.Button()
        Me.ButtonH = New System.Windows.Forms.Button()
        Me.ButtonM = New System.Windows.Forms.Button()
        Me.Buttons = New System.Windows.Forms.Button()
        Me.Buttone = New System.Windows.Forms.Button()
        Me.Buttonv = New System.Windows.Forms.Button()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.WMP = New AxWMPLib.AxWindowsMediaPlayer()
        Me.pbCameraOutput = New syviFen.custompicturebox()
        Me.imgstill = New syviFen.custompicturebox()
        Me.pbSlides = New syviFen.custompicturebox()
        CType(Me.WMP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbCameraOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgstill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbSlides, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrMedia
        '
        Me.tmrMedia.Interval = 250
        '
        'ButtonF
        '
        Me.ButtonF.BackColor = System.Drawing.Color.White
        Me.ButtonF.Location = New System.Drawing.Point(0, 73)
        Me.ButtonF.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonF.Name = "ButtonF"
        Me.ButtonF.Size = New System.Drawing.Size(21, 28)
        Me.ButtonF.TabIndex = 3
        Me.ButtonF.Text = "F"
        Me.ToolTip.SetToolTip(Me.ButtonF, "Full Screen")
        Me.ButtonF.UseVisualStyleBackColor = False
        '
        'ButtonH
        '
        Me.ButtonH.BackColor = System.Drawing.Color.White
        Me.ButtonH.Location = New System.Drawing.Point(0, 107)
        Me.ButtonH.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonH.Name = "ButtonH"
        Me.ButtonH.Size = New System.Drawing.Size(21, 28)
        Me.ButtonH.TabIndex = 5
        Me.ButtonH.Text = "H"
        Me.ToolTip.SetToolTip(Me.ButtonH, "Hide")
        Me.ButtonH.UseVisualStyleBackColor = False
        '
        'ButtonM
        '
        Me.ButtonM.BackColor = System.Drawing.Color.White
        Me.ButtonM.Location = New System.Drawing.Point(0, 143)
        Me.ButtonM.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonM.Name = "ButtonM"
        Me.ButtonM.Size = New System.Drawing.Size(21, 28)
        Me.ButtonM.TabIndex = 6
        Me.ButtonM.Text = "M"
        Me.ToolTip.SetToolTip(Me.ButtonM, "Minimize")
        Me.ButtonM.UseVisualStyleBackColor = False
        '
        'Buttons
        '
        Me.Buttons.BackColor = System.Drawing.Color.White
        Me.Buttons.Enabled = False
        Me.Buttons.Location = New System.Drawing.Point(510, 38)
        Me.Buttons.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttons.Name = "Buttons"
        Me.Buttons.Size = New System.Drawing.Size(21, 28)
        Me.Buttons.TabIndex = 2
        Me.Buttons.Text = "s"
        Me.ToolTip.SetToolTip(Me.Buttons, "Status")
        Me.Buttons.UseVisualStyleBackColor = False
        Me.Buttons.Visible = False
        '
        'Buttone
        '
        Me.Buttone.BackColor = System.Drawing.Color.White
        Me.Buttone.Enabled = False
        Me.Buttone.Location = New System.Drawing.Point(510, 3)
        Me.Buttone.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttone.Name = "Buttone"
        Me.Buttone.Size = New System.Drawing.Size(21, 28)
        Me.Buttone.TabIndex = 0
        Me.Buttone.Text = "e"
        Me.ToolTip.SetToolTip(Me.Buttone, "Exit")
        Me.Buttone.UseVisualStyleBackColor = False
        Me.Buttone.Visible = False
        '
        'Buttonv
        '
        Me.Buttonv.BackColor = System.Drawing.Color.White
        Me.Buttonv.Enabled = False
        Me.Buttonv.Location = New System.Drawing.Point(510, 73)
        Me.Buttonv.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonv.Name = "Buttonv"
        Me.Buttonv.Size = New System.Drawing.Size(21, 28)
        Me.Buttonv.TabIndex = 4
        Me.Buttonv.Text = "v"
        Me.ToolTip.SetToolTip(Me.Buttonv, "Verbose Mode")
        Me.Buttonv.UseVisualStyleBackColor = False
        Me.Buttonv.Visible = False
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonHelp.Location = New System.Drawing.Point(219, 340)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(40, 22)
        Me.ButtonHelp.TabIndex = 8
        Me.ButtonHelp.Text = "help"
        Me.ToolTip.SetToolTip(Me.ButtonHelp, "Help")
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'WMP
        '
        Me.WMP.Enabled = True
        Me.WMP.Location = New System.Drawing.Point(31, 143)
        Me.WMP.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.WMP.Name = "WMP"
        Me.WMP.OcxState = CType(resources.GetObject("WMP.OcxState"), System.Windows.Forms.AxHost.State)
        Me.WMP.Size = New System.Drawing.Size(183, 134)
        Me.WMP.TabIndex = 7
        '
        'pbCameraOutput
        '
        Me.pbCameraOutput.Location = New System.Drawing.Point(253, 143)
        Me.pbCameraOutput.Name = "pbCameraOutput"
        Me.pbCameraOutput.Size = New System.Drawing.Size(259, 177)
        Me.pbCameraOutput.TabIndex = 10
        Me.pbCameraOutput.TabStop = False
        '
        'imgstill
        '
        Me.imgstill.Image = CType(resources.GetObject("imgstill.Image"), System.Drawing.Image)
        Me.imgstill.Location = New System.Drawing.Point(196, 71)
        Me.imgstill.Name = "imgstill"
        Me.imgstill.Size = New System.Drawing.Size(100, 50)
        Me.imgstill.TabIndex = 11
        Me.imgstill.TabStop = False
        '
        'pbSlides
        '
        Me.pbSlides.Location = New System.Drawing.Point(314, 19)
        Me.pbSlides.Name = "pbSlides"
        Me.pbSlides.Size = New System.Drawing.Size(118, 69)
        Me.pbSlides.TabIndex = 12
        Me.pbSlides.TabStop = False
        '
        'frmAVPlayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(533, 366)
        Me.ControlBox = False
        Me.Controls.Add(Me.pbSlides)
        Me.Controls.Add(Me.imgstill)
        Me.Controls.Add(Me.pbCameraOutput)
        Me.Controls.Add(Me.ButtonM)
        Me.Controls.Add(Me.ButtonHelp)
        Me.Controls.Add(Me.Buttonv)
        Me.Controls.Add(Me.Buttons)
        Me.Controls.Add(Me.ButtonF)
        Me.Controls.Add(Me.Buttone)
        Me.Controls.Add(Me.ButtonH)
        Me.Controls.Add(Me.WMP)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "frmAVPlayer"
        Me.Text = "zenbeMex"
        Me.ToolTip.SetToolTip(Me, "Hide")
        CType(Me.WMP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbCameraOutput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgstill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbSlides, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
