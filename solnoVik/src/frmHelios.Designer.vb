<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmHelios
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Buttone = New System.Windows.Forms.Button()
        Me.ButtonH = New System.Windows.Forms.Button()
        Me.Buttons = New System.Windows.Forms.Button()
        Me.Buttonv = New System.Windows.Forms.Button()
        Me.Buttonoff = New System.Windows.Forms.Button()
        Me.LabelDescripton = New System.Windows.Forms.Label()
        Me.LabelDesch = New System.Windows.Forms.Label()
        Me.LabelSerialNumber = New System.Windows.Forms.Label()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.LabelStatusH = New System.Windows.Forms.Label()
        Me.lblSerH = New System.Windows.Forms.Label()
        Me.Labelilda = New System.Windows.Forms.Label()
        Me.LabelFPS = New System.Windows.Forms.Label()
        Me.LabelScreenRate = New System.Windows.Forms.Label()
        Me.LabelDisplayCount = New System.Windows.Forms.Label()
        Me.LabelScale = New System.Windows.Forms.Label()
        Me.btnilda = New System.Windows.Forms.Button()
        Me.Buttonhelp = New System.Windows.Forms.Button()
        Me.ButtonM = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Buttonconfigload = New System.Windows.Forms.Button()
        Me.Buttonscene8 = New System.Windows.Forms.Button()
        Me.Buttonscene7 = New System.Windows.Forms.Button()
        Me.Buttonscene6 = New System.Windows.Forms.Button()
        Me.Buttonscene5 = New System.Windows.Forms.Button()
        Me.Buttonscene4 = New System.Windows.Forms.Button()
        Me.Buttonscene3 = New System.Windows.Forms.Button()
        Me.Buttonscene2 = New System.Windows.Forms.Button()
        Me.Buttonscene1 = New System.Windows.Forms.Button()
        Me.gbscenes = New System.Windows.Forms.GroupBox()
        Me.gbscenes.SuspendLayout()
        Me.SuspendLayout()
        '
        'Buttone
        '
        Me.Buttone.BackColor = System.Drawing.Color.White
        Me.Buttone.Enabled = False
        Me.Buttone.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Buttone.Location = New System.Drawing.Point(226, 27)
        Me.Buttone.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttone.Name = "Buttone"
        Me.Buttone.Size = New System.Drawing.Size(21, 23)
        Me.Buttone.TabIndex = 8
        Me.Buttone.Text = "e"
        Me.ToolTip1.SetToolTip(Me.Buttone, "Exit application")
        Me.Buttone.UseVisualStyleBackColor = False
        Me.Buttone.Visible = False
        '
        'ButtonH
        '
        Me.ButtonH.BackColor = System.Drawing.Color.White
        Me.ButtonH.Location = New System.Drawing.Point(1, 3)
        Me.ButtonH.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonH.Name = "ButtonH"
        Me.ButtonH.Size = New System.Drawing.Size(21, 28)
        Me.ButtonH.TabIndex = 0
        Me.ButtonH.Text = "H"
        Me.ToolTip1.SetToolTip(Me.ButtonH, "Hide this application")
        Me.ButtonH.UseVisualStyleBackColor = False
        '
        'Buttons
        '
        Me.Buttons.BackColor = System.Drawing.Color.White
        Me.Buttons.Enabled = False
        Me.Buttons.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Buttons.Location = New System.Drawing.Point(226, 52)
        Me.Buttons.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttons.Name = "Buttons"
        Me.Buttons.Size = New System.Drawing.Size(21, 23)
        Me.Buttons.TabIndex = 10
        Me.Buttons.Text = "s"
        Me.ToolTip1.SetToolTip(Me.Buttons, "Generate status information")
        Me.Buttons.UseVisualStyleBackColor = False
        Me.Buttons.Visible = False
        '
        'Buttonv
        '
        Me.Buttonv.BackColor = System.Drawing.Color.White
        Me.Buttonv.Enabled = False
        Me.Buttonv.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Buttonv.Location = New System.Drawing.Point(226, 77)
        Me.Buttonv.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonv.Name = "Buttonv"
        Me.Buttonv.Size = New System.Drawing.Size(21, 23)
        Me.Buttonv.TabIndex = 13
        Me.Buttonv.Text = "v"
        Me.ToolTip1.SetToolTip(Me.Buttonv, "Verbose mode")
        Me.Buttonv.UseVisualStyleBackColor = False
        Me.Buttonv.Visible = False
        '
        'Buttonoff
        '
        Me.Buttonoff.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonoff.Location = New System.Drawing.Point(220, 3)
        Me.Buttonoff.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonoff.Name = "Buttonoff"
        Me.Buttonoff.Size = New System.Drawing.Size(27, 23)
        Me.Buttonoff.TabIndex = 3
        Me.Buttonoff.Tag = "0"
        Me.Buttonoff.Text = "Off"
        Me.ToolTip1.SetToolTip(Me.Buttonoff, "Stop Display")
        Me.Buttonoff.UseVisualStyleBackColor = True
        '
        'LabelDescripton
        '
        Me.LabelDescripton.AutoSize = True
        Me.LabelDescripton.Location = New System.Drawing.Point(76, 20)
        Me.LabelDescripton.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelDescripton.Name = "LabelDescripton"
        Me.LabelDescripton.Size = New System.Drawing.Size(63, 15)
        Me.LabelDescripton.TabIndex = 5
        Me.LabelDescripton.Text = "descripton"
        '
        'LabelDesch
        '
        Me.LabelDesch.AutoSize = True
        Me.LabelDesch.Location = New System.Drawing.Point(30, 20)
        Me.LabelDesch.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelDesch.Name = "LabelDesch"
        Me.LabelDesch.Size = New System.Drawing.Size(35, 15)
        Me.LabelDesch.TabIndex = 4
        Me.LabelDesch.Text = "Desc:"
        '
        'LabelSerialNumber
        '
        Me.LabelSerialNumber.AutoSize = True
        Me.LabelSerialNumber.Location = New System.Drawing.Point(76, 35)
        Me.LabelSerialNumber.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelSerialNumber.Name = "LabelSerialNumber"
        Me.LabelSerialNumber.Size = New System.Drawing.Size(79, 15)
        Me.LabelSerialNumber.TabIndex = 7
        Me.LabelSerialNumber.Text = "serial number"
        '
        'LabelStatus
        '
        Me.LabelStatus.AutoSize = True
        Me.LabelStatus.Location = New System.Drawing.Point(76, 5)
        Me.LabelStatus.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(41, 15)
        Me.LabelStatus.TabIndex = 2
        Me.LabelStatus.Text = "Label1"
        '
        'LabelStatusH
        '
        Me.LabelStatusH.AutoSize = True
        Me.LabelStatusH.Location = New System.Drawing.Point(30, 5)
        Me.LabelStatusH.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelStatusH.Name = "LabelStatusH"
        Me.LabelStatusH.Size = New System.Drawing.Size(42, 15)
        Me.LabelStatusH.TabIndex = 1
        Me.LabelStatusH.Text = "Status:"
        '
        'lblSerH
        '
        Me.lblSerH.AutoSize = True
        Me.lblSerH.Location = New System.Drawing.Point(30, 35)
        Me.lblSerH.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSerH.Name = "lblSerH"
        Me.lblSerH.Size = New System.Drawing.Size(33, 15)
        Me.lblSerH.TabIndex = 6
        Me.lblSerH.Text = "Ser#:"
        '
        'Labelilda
        '
        Me.Labelilda.AutoSize = True
        Me.Labelilda.Location = New System.Drawing.Point(1, 198)
        Me.Labelilda.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Labelilda.Name = "Labelilda"
        Me.Labelilda.Size = New System.Drawing.Size(35, 15)
        Me.Labelilda.TabIndex = 20
        Me.Labelilda.Text = "ILDA:"
        '
        'LabelFPS
        '
        Me.LabelFPS.AutoSize = True
        Me.LabelFPS.Location = New System.Drawing.Point(1, 213)
        Me.LabelFPS.Name = "LabelFPS"
        Me.LabelFPS.Size = New System.Drawing.Size(26, 15)
        Me.LabelFPS.TabIndex = 21
        Me.LabelFPS.Text = "FPS"
        '
        'LabelScreenRate
        '
        Me.LabelScreenRate.AutoSize = True
        Me.LabelScreenRate.Location = New System.Drawing.Point(113, 213)
        Me.LabelScreenRate.Name = "LabelScreenRate"
        Me.LabelScreenRate.Size = New System.Drawing.Size(55, 15)
        Me.LabelScreenRate.TabIndex = 22
        Me.LabelScreenRate.Text = "ScanRate"
        '
        'LabelDisplayCount
        '
        Me.LabelDisplayCount.AutoSize = True
        Me.LabelDisplayCount.Location = New System.Drawing.Point(1, 228)
        Me.LabelDisplayCount.Name = "LabelDisplayCount"
        Me.LabelDisplayCount.Size = New System.Drawing.Size(34, 15)
        Me.LabelDisplayCount.TabIndex = 23
        Me.LabelDisplayCount.Text = "Loop"
        '
        'LabelScale
        '
        Me.LabelScale.AutoSize = True
        Me.LabelScale.Location = New System.Drawing.Point(113, 228)
        Me.LabelScale.Name = "LabelScale"
        Me.LabelScale.Size = New System.Drawing.Size(34, 15)
        Me.LabelScale.TabIndex = 24
        Me.LabelScale.Text = "Scale"
        '
        'btnilda
        '
        Me.btnilda.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnilda.Location = New System.Drawing.Point(198, 253)
        Me.btnilda.Name = "btnilda"
        Me.btnilda.Size = New System.Drawing.Size(40, 23)
        Me.btnilda.TabIndex = 27
        Me.btnilda.Text = "ILDA"
        Me.ToolTip1.SetToolTip(Me.btnilda, "Display ILDA")
        Me.btnilda.UseVisualStyleBackColor = True
        '
        'Buttonhelp
        '
        Me.Buttonhelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonhelp.Location = New System.Drawing.Point(104, 252)
        Me.Buttonhelp.Name = "Buttonhelp"
        Me.Buttonhelp.Size = New System.Drawing.Size(43, 24)
        Me.Buttonhelp.TabIndex = 25
        Me.Buttonhelp.Text = "Help"
        Me.ToolTip1.SetToolTip(Me.Buttonhelp, "Help")
        Me.Buttonhelp.UseVisualStyleBackColor = True
        '
        'ButtonM
        '
        Me.ButtonM.BackColor = System.Drawing.Color.White
        Me.ButtonM.Location = New System.Drawing.Point(0, 37)
        Me.ButtonM.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonM.Name = "ButtonM"
        Me.ButtonM.Size = New System.Drawing.Size(21, 28)
        Me.ButtonM.TabIndex = 9
        Me.ButtonM.Text = "M"
        Me.ToolTip1.SetToolTip(Me.ButtonM, "Minimize")
        Me.ButtonM.UseVisualStyleBackColor = False
        '
        'Buttonconfigload
        '
        Me.Buttonconfigload.BackColor = System.Drawing.Color.White
        Me.Buttonconfigload.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonconfigload.Location = New System.Drawing.Point(13, 253)
        Me.Buttonconfigload.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonconfigload.Name = "Buttonconfigload"
        Me.Buttonconfigload.Size = New System.Drawing.Size(40, 23)
        Me.Buttonconfigload.TabIndex = 28
        Me.Buttonconfigload.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Buttonconfigload, "Load Presets")
        Me.Buttonconfigload.UseVisualStyleBackColor = False
        '
        'Buttonscene8
        '
        Me.Buttonscene8.Location = New System.Drawing.Point(96, 102)
        Me.Buttonscene8.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene8.Name = "Buttonscene8"
        Me.Buttonscene8.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene8.TabIndex = 27
        Me.Buttonscene8.Tag = "8"
        Me.Buttonscene8.Text = "Preset 8"
        Me.ToolTip1.SetToolTip(Me.Buttonscene8, "Preset 8 from DMX master file")
        Me.Buttonscene8.UseVisualStyleBackColor = True
        '
        'Buttonscene7
        '
        Me.Buttonscene7.Location = New System.Drawing.Point(7, 102)
        Me.Buttonscene7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene7.Name = "Buttonscene7"
        Me.Buttonscene7.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene7.TabIndex = 26
        Me.Buttonscene7.Tag = "7"
        Me.Buttonscene7.Text = "Preset 7"
        Me.ToolTip1.SetToolTip(Me.Buttonscene7, "Preset 7 from DMX master file")
        Me.Buttonscene7.UseVisualStyleBackColor = True
        '
        'Buttonscene6
        '
        Me.Buttonscene6.Location = New System.Drawing.Point(96, 72)
        Me.Buttonscene6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene6.Name = "Buttonscene6"
        Me.Buttonscene6.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene6.TabIndex = 25
        Me.Buttonscene6.Tag = "6"
        Me.Buttonscene6.Text = "Preset 6"
        Me.ToolTip1.SetToolTip(Me.Buttonscene6, "Preset 6 from DMX master file")
        Me.Buttonscene6.UseVisualStyleBackColor = True
        '
        'Buttonscene5
        '
        Me.Buttonscene5.Location = New System.Drawing.Point(7, 72)
        Me.Buttonscene5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene5.Name = "Buttonscene5"
        Me.Buttonscene5.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene5.TabIndex = 24
        Me.Buttonscene5.Tag = "5"
        Me.Buttonscene5.Text = "Preset 5"
        Me.ToolTip1.SetToolTip(Me.Buttonscene5, "Preset 5 from DMX master file")
        Me.Buttonscene5.UseVisualStyleBackColor = True
        '
        'Buttonscene4
        '
        Me.Buttonscene4.Location = New System.Drawing.Point(96, 41)
        Me.Buttonscene4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene4.Name = "Buttonscene4"
        Me.Buttonscene4.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene4.TabIndex = 23
        Me.Buttonscene4.Tag = "4"
        Me.Buttonscene4.Text = "Preset 4"
        Me.ToolTip1.SetToolTip(Me.Buttonscene4, "Preset 4 from DMX master file")
        Me.Buttonscene4.UseVisualStyleBackColor = True
        '
        'Buttonscene3
        '
        Me.Buttonscene3.Location = New System.Drawing.Point(7, 41)
        Me.Buttonscene3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene3.Name = "Buttonscene3"
        Me.Buttonscene3.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene3.TabIndex = 22
        Me.Buttonscene3.Tag = "3"
        Me.Buttonscene3.Text = "Preset 3"
        Me.ToolTip1.SetToolTip(Me.Buttonscene3, "Preset 3 from DMX master file")
        Me.Buttonscene3.UseVisualStyleBackColor = True
        '
        'Buttonscene2
        '
        Me.Buttonscene2.Location = New System.Drawing.Point(96, 10)
        Me.Buttonscene2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene2.Name = "Buttonscene2"
        Me.Buttonscene2.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene2.TabIndex = 21
        Me.Buttonscene2.Tag = "2"
        Me.Buttonscene2.Text = "Preset 2"
        Me.ToolTip1.SetToolTip(Me.Buttonscene2, "Preset 2 from DMX master file")
        Me.Buttonscene2.UseVisualStyleBackColor = True
        '
        'Buttonscene1
        '
        Me.Buttonscene1.Location = New System.Drawing.Point(10, 10)
        Me.Buttonscene1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene1.Name = "Buttonscene1"
        Me.Buttonscene1.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene1.TabIndex = 20
        Me.Buttonscene1.Tag = "1"
        Me.Buttonscene1.Text = "Preset 1"
        Me.ToolTip1.SetToolTip(Me.Buttonscene1, "Preset 1 from DMX master file")
        Me.Buttonscene1.UseVisualStyleBackColor = True
        '
        'gbscenes
        '
        Me.gbscenes.Controls.Add(Me.Buttonscene8)
        Me.gbscenes.Controls.Add(Me.Buttonscene7)
        Me.gbscenes.Controls.Add(Me.Buttonscene6)
        Me.gbscenes.Controls.Add(Me.Buttonscene5)
        Me.gbscenes.Controls.Add(Me.Buttonscene4)
        Me.gbscenes.Controls.Add(Me.Buttonscene3)
        Me.gbscenes.Controls.Add(Me.Buttonscene2)
        Me.gbscenes.Controls.Add(Me.Buttonscene1)
        Me.gbscenes.Location = New System.Drawing.Point(30, 58)
        Me.gbscenes.Name = "gbscenes"
        Me.gbscenes.Size = New System.Drawing.Size(189, 133)
        Me.gbscenes.TabIndex = 29
        Me.gbscenes.TabStop = False
        '
        'frmHelios
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(254, 287)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbscenes)
        Me.Controls.Add(Me.Buttonconfigload)
        Me.Controls.Add(Me.ButtonM)
        Me.Controls.Add(Me.Buttonhelp)
        Me.Controls.Add(Me.btnilda)
        Me.Controls.Add(Me.LabelScale)
        Me.Controls.Add(Me.LabelDisplayCount)
        Me.Controls.Add(Me.LabelScreenRate)
        Me.Controls.Add(Me.LabelFPS)
        Me.Controls.Add(Me.Labelilda)
        Me.Controls.Add(Me.LabelDescripton)
        Me.Controls.Add(Me.LabelDesch)
        Me.Controls.Add(Me.LabelSerialNumber)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.LabelStatusH)
        Me.Controls.Add(Me.lblSerH)
        Me.Controls.Add(Me.Buttonoff)
        Me.Controls.Add(Me.Buttonv)
        Me.Controls.Add(Me.Buttons)
        Me.Controls.Add(Me.ButtonH)
        Me.Controls.Add(Me.Buttone)
        Me.Location = New System.Drawing.Point(10, 0)
        Me.MaximumSize = New System.Drawing.Size(270, 326)
        Me.MinimumSize = New System.Drawing.Size(270, 326)
        Me.Name = "frmHelios"
        Me.Text = "solnoVik"
        Me.gbscenes.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Buttone As Button
    Friend WithEvents ButtonH As Button
    Friend WithEvents Buttons As Button
    Friend WithEvents Buttonv As Button
    Friend WithEvents Buttonoff As Button
    Friend WithEvents LabelDescripton As Label
    Friend WithEvents LabelDesch As Label
    Friend WithEvents LabelSerialNumber As Label
    Friend WithEvents LabelStatus As Label
    Friend WithEvents LabelStatusH As Label
    Friend WithEvents lblSerH As Label
    Friend WithEvents Labelilda As Label
    Friend WithEvents LabelFPS As Label
    Friend WithEvents LabelScreenRate As Label
    Friend WithEvents LabelDisplayCount As Label
    Friend WithEvents LabelScale As Label
    Friend WithEvents Buttont As Button
    Friend WithEvents btnilda As Button
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents ButtonM As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Buttonconfigload As Button
    Friend WithEvents gbscenes As GroupBox
    Friend WithEvents Buttonscene8 As Button
    Friend WithEvents Buttonscene7 As Button
    Friend WithEvents Buttonscene6 As Button
    Friend WithEvents Buttonscene5 As Button
    Friend WithEvents Buttonscene4 As Button
    Friend WithEvents Buttonscene3 As Button
    Friend WithEvents Buttonscene2 As Button
    Friend WithEvents Buttonscene1 As Button
End Class
