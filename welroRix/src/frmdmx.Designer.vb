<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmdmx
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
        Me.lblSerH = New System.Windows.Forms.Label()
        Me.ButtonH = New System.Windows.Forms.Button()
        Me.LabelStatusH = New System.Windows.Forms.Label()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.LabelSerialNumber = New System.Windows.Forms.Label()
        Me.LabelDesch = New System.Windows.Forms.Label()
        Me.LabelDescripton = New System.Windows.Forms.Label()
        Me.Buttonoff = New System.Windows.Forms.Button()
        Me.Buttonconfigload = New System.Windows.Forms.Button()
        Me.Buttons = New System.Windows.Forms.Button()
        Me.Buttone = New System.Windows.Forms.Button()
        Me.ButtonILDA = New System.Windows.Forms.Button()
        Me.labelnotes = New System.Windows.Forms.Label()
        Me.Buttonv = New System.Windows.Forms.Button()
        Me.Buttonm = New System.Windows.Forms.Button()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Buttonscene8 = New System.Windows.Forms.Button()
        Me.Buttonscene7 = New System.Windows.Forms.Button()
        Me.Buttonscene6 = New System.Windows.Forms.Button()
        Me.Buttonscene5 = New System.Windows.Forms.Button()
        Me.Buttonscene4 = New System.Windows.Forms.Button()
        Me.Buttonscene3 = New System.Windows.Forms.Button()
        Me.Buttonscene2 = New System.Windows.Forms.Button()
        Me.Buttonscene1 = New System.Windows.Forms.Button()
        Me.gbscenes = New System.Windows.Forms.GroupBox()
        Me.btnboard = New System.Windows.Forms.Button()
        Me.gbscenes.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSerH
        '
        Me.lblSerH.AutoSize = True
        Me.lblSerH.Location = New System.Drawing.Point(33, 21)
        Me.lblSerH.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSerH.Name = "lblSerH"
        Me.lblSerH.Size = New System.Drawing.Size(33, 15)
        Me.lblSerH.TabIndex = 4
        Me.lblSerH.Text = "Ser#:"
        '
        'ButtonH
        '
        Me.ButtonH.BackColor = System.Drawing.Color.White
        Me.ButtonH.Location = New System.Drawing.Point(0, 0)
        Me.ButtonH.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonH.Name = "ButtonH"
        Me.ButtonH.Size = New System.Drawing.Size(21, 28)
        Me.ButtonH.TabIndex = 0
        Me.ButtonH.Text = "H"
        Me.ToolTip1.SetToolTip(Me.ButtonH, "Hide")
        Me.ButtonH.UseVisualStyleBackColor = False
        '
        'LabelStatusH
        '
        Me.LabelStatusH.AutoSize = True
        Me.LabelStatusH.Location = New System.Drawing.Point(33, 6)
        Me.LabelStatusH.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelStatusH.Name = "LabelStatusH"
        Me.LabelStatusH.Size = New System.Drawing.Size(42, 15)
        Me.LabelStatusH.TabIndex = 1
        Me.LabelStatusH.Text = "Status:"
        '
        'LabelStatus
        '
        Me.LabelStatus.AutoSize = True
        Me.LabelStatus.Location = New System.Drawing.Point(79, 6)
        Me.LabelStatus.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(41, 15)
        Me.LabelStatus.TabIndex = 2
        Me.LabelStatus.Text = "Label1"
        '
        'LabelSerialNumber
        '
        Me.LabelSerialNumber.AutoSize = True
        Me.LabelSerialNumber.Location = New System.Drawing.Point(79, 21)
        Me.LabelSerialNumber.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelSerialNumber.Name = "LabelSerialNumber"
        Me.LabelSerialNumber.Size = New System.Drawing.Size(79, 15)
        Me.LabelSerialNumber.TabIndex = 5
        Me.LabelSerialNumber.Text = "serial number"
        '
        'LabelDesch
        '
        Me.LabelDesch.AutoSize = True
        Me.LabelDesch.Location = New System.Drawing.Point(33, 36)
        Me.LabelDesch.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelDesch.Name = "LabelDesch"
        Me.LabelDesch.Size = New System.Drawing.Size(35, 15)
        Me.LabelDesch.TabIndex = 8
        Me.LabelDesch.Text = "Desc:"
        '
        'LabelDescripton
        '
        Me.LabelDescripton.AutoSize = True
        Me.LabelDescripton.Location = New System.Drawing.Point(79, 36)
        Me.LabelDescripton.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelDescripton.Name = "LabelDescripton"
        Me.LabelDescripton.Size = New System.Drawing.Size(63, 15)
        Me.LabelDescripton.TabIndex = 9
        Me.LabelDescripton.Text = "descripton"
        '
        'Buttonoff
        '
        Me.Buttonoff.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonoff.Location = New System.Drawing.Point(175, 194)
        Me.Buttonoff.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonoff.Name = "Buttonoff"
        Me.Buttonoff.Size = New System.Drawing.Size(35, 17)
        Me.Buttonoff.TabIndex = 16
        Me.Buttonoff.Tag = "0"
        Me.Buttonoff.Text = "Off"
        Me.ToolTip1.SetToolTip(Me.Buttonoff, "Turn all DMX Off")
        Me.Buttonoff.UseVisualStyleBackColor = True
        '
        'Buttonconfigload
        '
        Me.Buttonconfigload.BackColor = System.Drawing.Color.White
        Me.Buttonconfigload.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonconfigload.Location = New System.Drawing.Point(0, 194)
        Me.Buttonconfigload.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonconfigload.Name = "Buttonconfigload"
        Me.Buttonconfigload.Size = New System.Drawing.Size(35, 17)
        Me.Buttonconfigload.TabIndex = 13
        Me.Buttonconfigload.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Buttonconfigload, "Load Presets")
        Me.Buttonconfigload.UseVisualStyleBackColor = False
        '
        'Buttons
        '
        Me.Buttons.BackColor = System.Drawing.Color.White
        Me.Buttons.Enabled = False
        Me.Buttons.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Buttons.Location = New System.Drawing.Point(195, 23)
        Me.Buttons.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttons.Name = "Buttons"
        Me.Buttons.Size = New System.Drawing.Size(21, 23)
        Me.Buttons.TabIndex = 6
        Me.Buttons.Text = "s"
        Me.ToolTip1.SetToolTip(Me.Buttons, "Status")
        Me.Buttons.UseVisualStyleBackColor = False
        Me.Buttons.Visible = False
        '
        'Buttone
        '
        Me.Buttone.BackColor = System.Drawing.Color.White
        Me.Buttone.Enabled = False
        Me.Buttone.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Buttone.Location = New System.Drawing.Point(195, 0)
        Me.Buttone.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttone.Name = "Buttone"
        Me.Buttone.Size = New System.Drawing.Size(21, 23)
        Me.Buttone.TabIndex = 3
        Me.Buttone.Text = "e"
        Me.ToolTip1.SetToolTip(Me.Buttone, "Exit")
        Me.Buttone.UseVisualStyleBackColor = False
        Me.Buttone.Visible = False
        '
        'ButtonILDA
        '
        Me.ButtonILDA.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonILDA.Location = New System.Drawing.Point(35, 194)
        Me.ButtonILDA.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonILDA.Name = "ButtonILDA"
        Me.ButtonILDA.Size = New System.Drawing.Size(35, 17)
        Me.ButtonILDA.TabIndex = 14
        Me.ButtonILDA.Text = "ILDA"
        Me.ToolTip1.SetToolTip(Me.ButtonILDA, "Display DMXSD ILDA")
        Me.ButtonILDA.UseVisualStyleBackColor = True
        '
        'labelnotes
        '
        Me.labelnotes.AutoSize = True
        Me.labelnotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.labelnotes.Location = New System.Drawing.Point(-4, 180)
        Me.labelnotes.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labelnotes.Name = "labelnotes"
        Me.labelnotes.Size = New System.Drawing.Size(19, 9)
        Me.labelnotes.TabIndex = 12
        Me.labelnotes.Text = "-na-"
        '
        'Buttonv
        '
        Me.Buttonv.BackColor = System.Drawing.Color.White
        Me.Buttonv.Enabled = False
        Me.Buttonv.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Buttonv.Location = New System.Drawing.Point(195, 46)
        Me.Buttonv.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonv.Name = "Buttonv"
        Me.Buttonv.Size = New System.Drawing.Size(21, 23)
        Me.Buttonv.TabIndex = 10
        Me.Buttonv.Text = "v"
        Me.ToolTip1.SetToolTip(Me.Buttonv, "Verbose")
        Me.Buttonv.UseVisualStyleBackColor = False
        Me.Buttonv.Visible = False
        '
        'Buttonm
        '
        Me.Buttonm.BackColor = System.Drawing.Color.White
        Me.Buttonm.Location = New System.Drawing.Point(0, 29)
        Me.Buttonm.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonm.Name = "Buttonm"
        Me.Buttonm.Size = New System.Drawing.Size(21, 28)
        Me.Buttonm.TabIndex = 7
        Me.Buttonm.Text = "M"
        Me.ToolTip1.SetToolTip(Me.Buttonm, "Minimize")
        Me.Buttonm.UseVisualStyleBackColor = False
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonHelp.Location = New System.Drawing.Point(140, 194)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(35, 17)
        Me.ButtonHelp.TabIndex = 15
        Me.ButtonHelp.Text = "Help"
        Me.ToolTip1.SetToolTip(Me.ButtonHelp, "Help")
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'Buttonscene8
        '
        Me.Buttonscene8.Location = New System.Drawing.Point(86, 108)
        Me.Buttonscene8.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene8.Name = "Buttonscene8"
        Me.Buttonscene8.Size = New System.Drawing.Size(73, 25)
        Me.Buttonscene8.TabIndex = 7
        Me.Buttonscene8.Tag = "8"
        Me.Buttonscene8.Text = "Preset 8"
        Me.ToolTip1.SetToolTip(Me.Buttonscene8, "Preset 8 from DMX master file")
        Me.Buttonscene8.UseVisualStyleBackColor = True
        '
        'Buttonscene7
        '
        Me.Buttonscene7.Location = New System.Drawing.Point(6, 108)
        Me.Buttonscene7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene7.Name = "Buttonscene7"
        Me.Buttonscene7.Size = New System.Drawing.Size(73, 25)
        Me.Buttonscene7.TabIndex = 6
        Me.Buttonscene7.Tag = "7"
        Me.Buttonscene7.Text = "Preset 7"
        Me.ToolTip1.SetToolTip(Me.Buttonscene7, "Preset 7 from DMX master file")
        Me.Buttonscene7.UseVisualStyleBackColor = True
        '
        'Buttonscene6
        '
        Me.Buttonscene6.Location = New System.Drawing.Point(86, 76)
        Me.Buttonscene6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene6.Name = "Buttonscene6"
        Me.Buttonscene6.Size = New System.Drawing.Size(73, 25)
        Me.Buttonscene6.TabIndex = 5
        Me.Buttonscene6.Tag = "6"
        Me.Buttonscene6.Text = "Preset 6"
        Me.ToolTip1.SetToolTip(Me.Buttonscene6, "Preset 6 from DMX master file")
        Me.Buttonscene6.UseVisualStyleBackColor = True
        '
        'Buttonscene5
        '
        Me.Buttonscene5.Location = New System.Drawing.Point(6, 76)
        Me.Buttonscene5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene5.Name = "Buttonscene5"
        Me.Buttonscene5.Size = New System.Drawing.Size(73, 25)
        Me.Buttonscene5.TabIndex = 4
        Me.Buttonscene5.Tag = "5"
        Me.Buttonscene5.Text = "Preset 5"
        Me.ToolTip1.SetToolTip(Me.Buttonscene5, "Preset 5 from DMX master file")
        Me.Buttonscene5.UseVisualStyleBackColor = True
        '
        'Buttonscene4
        '
        Me.Buttonscene4.Location = New System.Drawing.Point(86, 44)
        Me.Buttonscene4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene4.Name = "Buttonscene4"
        Me.Buttonscene4.Size = New System.Drawing.Size(73, 25)
        Me.Buttonscene4.TabIndex = 3
        Me.Buttonscene4.Tag = "4"
        Me.Buttonscene4.Text = "Preset 4"
        Me.ToolTip1.SetToolTip(Me.Buttonscene4, "Preset 4 from DMX master file")
        Me.Buttonscene4.UseVisualStyleBackColor = True
        '
        'Buttonscene3
        '
        Me.Buttonscene3.Location = New System.Drawing.Point(6, 44)
        Me.Buttonscene3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene3.Name = "Buttonscene3"
        Me.Buttonscene3.Size = New System.Drawing.Size(73, 25)
        Me.Buttonscene3.TabIndex = 2
        Me.Buttonscene3.Tag = "3"
        Me.Buttonscene3.Text = "Preset 3"
        Me.ToolTip1.SetToolTip(Me.Buttonscene3, "Preset 3 from DMX master file")
        Me.Buttonscene3.UseVisualStyleBackColor = True
        '
        'Buttonscene2
        '
        Me.Buttonscene2.Location = New System.Drawing.Point(86, 11)
        Me.Buttonscene2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene2.Name = "Buttonscene2"
        Me.Buttonscene2.Size = New System.Drawing.Size(73, 25)
        Me.Buttonscene2.TabIndex = 1
        Me.Buttonscene2.Tag = "2"
        Me.Buttonscene2.Text = "Preset 2"
        Me.ToolTip1.SetToolTip(Me.Buttonscene2, "Preset 2 from DMX master file")
        Me.Buttonscene2.UseVisualStyleBackColor = True
        '
        'Buttonscene1
        '
        Me.Buttonscene1.Location = New System.Drawing.Point(6, 11)
        Me.Buttonscene1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene1.Name = "Buttonscene1"
        Me.Buttonscene1.Size = New System.Drawing.Size(73, 25)
        Me.Buttonscene1.TabIndex = 0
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
        Me.gbscenes.Location = New System.Drawing.Point(22, 51)
        Me.gbscenes.Name = "gbscenes"
        Me.gbscenes.Size = New System.Drawing.Size(166, 133)
        Me.gbscenes.TabIndex = 11
        Me.gbscenes.TabStop = False
        '
        'btnboard
        '
        Me.btnboard.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnboard.Location = New System.Drawing.Point(85, 194)
        Me.btnboard.Name = "btnboard"
        Me.btnboard.Size = New System.Drawing.Size(35, 17)
        Me.btnboard.TabIndex = 18
        Me.btnboard.Text = "Board"
        Me.btnboard.UseVisualStyleBackColor = True
        '
        'frmdmx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(214, 216)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnboard)
        Me.Controls.Add(Me.gbscenes)
        Me.Controls.Add(Me.ButtonHelp)
        Me.Controls.Add(Me.Buttonm)
        Me.Controls.Add(Me.Buttonv)
        Me.Controls.Add(Me.labelnotes)
        Me.Controls.Add(Me.ButtonILDA)
        Me.Controls.Add(Me.Buttone)
        Me.Controls.Add(Me.Buttons)
        Me.Controls.Add(Me.Buttonconfigload)
        Me.Controls.Add(Me.Buttonoff)
        Me.Controls.Add(Me.LabelDescripton)
        Me.Controls.Add(Me.LabelDesch)
        Me.Controls.Add(Me.LabelSerialNumber)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.LabelStatusH)
        Me.Controls.Add(Me.ButtonH)
        Me.Controls.Add(Me.lblSerH)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(230, 255)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(230, 255)
        Me.Name = "frmdmx"
        Me.Text = "welroRix"
        Me.gbscenes.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblSerH As Windows.Forms.Label
    Friend WithEvents ButtonH As Windows.Forms.Button
    Friend WithEvents LabelStatusH As Windows.Forms.Label
    Friend WithEvents LabelStatus As Windows.Forms.Label
    Friend WithEvents LabelSerialNumber As Windows.Forms.Label
    Friend WithEvents LabelDesch As Windows.Forms.Label
    Friend WithEvents LabelDescripton As Windows.Forms.Label
    Friend WithEvents Buttonoff As Windows.Forms.Button
    Friend WithEvents Buttonconfigload As Windows.Forms.Button
    Friend WithEvents Buttons As Windows.Forms.Button
    Friend WithEvents Buttone As Windows.Forms.Button
    Friend WithEvents ButtonILDA As Windows.Forms.Button
    Friend WithEvents labelnotes As Windows.Forms.Label
    Friend WithEvents Buttonv As Windows.Forms.Button
    Friend WithEvents Buttonm As Windows.Forms.Button
    Friend WithEvents ButtonHelp As Windows.Forms.Button
    Friend WithEvents ToolTip1 As Windows.Forms.ToolTip
    Friend WithEvents gbscenes As Windows.Forms.GroupBox
    Friend WithEvents Buttonscene8 As Windows.Forms.Button
    Friend WithEvents Buttonscene7 As Windows.Forms.Button
    Friend WithEvents Buttonscene6 As Windows.Forms.Button
    Friend WithEvents Buttonscene5 As Windows.Forms.Button
    Friend WithEvents Buttonscene4 As Windows.Forms.Button
    Friend WithEvents Buttonscene3 As Windows.Forms.Button
    Friend WithEvents Buttonscene2 As Windows.Forms.Button
    Friend WithEvents Buttonscene1 As Windows.Forms.Button
    Friend WithEvents btnboard As Windows.Forms.Button
End Class
