<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmelneTor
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmelneTor))
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.R1 = New System.Windows.Forms.Button()
        Me.R2 = New System.Windows.Forms.Button()
        Me.R3 = New System.Windows.Forms.Button()
        Me.R4 = New System.Windows.Forms.Button()
        Me.lblstate = New System.Windows.Forms.Label()
        Me.LblName = New System.Windows.Forms.Label()
        Me.R5 = New System.Windows.Forms.Button()
        Me.R6 = New System.Windows.Forms.Button()
        Me.R7 = New System.Windows.Forms.Button()
        Me.R8 = New System.Windows.Forms.Button()
        Me.ButtonDevice = New System.Windows.Forms.Button()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.LabelState = New System.Windows.Forms.Label()
        Me.btnDisplay = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.ButtonH = New System.Windows.Forms.Button()
        Me.Buttone = New System.Windows.Forms.Button()
        Me.Buttons = New System.Windows.Forms.Button()
        Me.Buttonv = New System.Windows.Forms.Button()
        Me.Buttonhelp = New System.Windows.Forms.Button()
        Me.Buttonm = New System.Windows.Forms.Button()
        Me.HIDConnect = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Buttonscene4 = New System.Windows.Forms.Button()
        Me.Buttonscene3 = New System.Windows.Forms.Button()
        Me.Buttonscene2 = New System.Windows.Forms.Button()
        Me.Buttonscene1 = New System.Windows.Forms.Button()
        Me.Buttonconfigload = New System.Windows.Forms.Button()
        Me.gbscenes = New System.Windows.Forms.GroupBox()
        Me.gbscenes.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConnect
        '
        Me.btnConnect.BackColor = System.Drawing.SystemColors.Control
        Me.btnConnect.Location = New System.Drawing.Point(58, 135)
        Me.btnConnect.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(64, 27)
        Me.btnConnect.TabIndex = 17
        Me.btnConnect.Text = "Connect"
        Me.ToolTip1.SetToolTip(Me.btnConnect, "Connect to USBRelay")
        Me.btnConnect.UseVisualStyleBackColor = False
        '
        'R1
        '
        Me.R1.BackColor = System.Drawing.SystemColors.Control
        Me.R1.Location = New System.Drawing.Point(130, 7)
        Me.R1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.R1.Name = "R1"
        Me.R1.Size = New System.Drawing.Size(135, 24)
        Me.R1.TabIndex = 1
        Me.R1.Tag = "1"
        Me.R1.Text = "unassigned"
        Me.R1.UseVisualStyleBackColor = False
        '
        'R2
        '
        Me.R2.Location = New System.Drawing.Point(130, 31)
        Me.R2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.R2.Name = "R2"
        Me.R2.Size = New System.Drawing.Size(135, 24)
        Me.R2.TabIndex = 4
        Me.R2.Tag = "2"
        Me.R2.Text = "unassigned"
        Me.R2.UseVisualStyleBackColor = True
        '
        'R3
        '
        Me.R3.Location = New System.Drawing.Point(130, 55)
        Me.R3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.R3.Name = "R3"
        Me.R3.Size = New System.Drawing.Size(135, 24)
        Me.R3.TabIndex = 7
        Me.R3.Tag = "3"
        Me.R3.Text = "unassigned"
        Me.R3.UseVisualStyleBackColor = True
        '
        'R4
        '
        Me.R4.Location = New System.Drawing.Point(130, 80)
        Me.R4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.R4.Name = "R4"
        Me.R4.Size = New System.Drawing.Size(135, 24)
        Me.R4.TabIndex = 11
        Me.R4.Tag = "4"
        Me.R4.Text = "unassigned"
        Me.R4.UseVisualStyleBackColor = True
        '
        'lblstate
        '
        Me.lblstate.AutoSize = True
        Me.lblstate.Location = New System.Drawing.Point(13, 66)
        Me.lblstate.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblstate.Name = "lblstate"
        Me.lblstate.Size = New System.Drawing.Size(58, 15)
        Me.lblstate.TabIndex = 8
        Me.lblstate.Text = "Unknown"
        '
        'LblName
        '
        Me.LblName.AutoSize = True
        Me.LblName.Location = New System.Drawing.Point(13, 26)
        Me.LblName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblName.Name = "LblName"
        Me.LblName.Size = New System.Drawing.Size(58, 15)
        Me.LblName.TabIndex = 3
        Me.LblName.Text = "Unknown"
        '
        'R5
        '
        Me.R5.Location = New System.Drawing.Point(130, 104)
        Me.R5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.R5.Name = "R5"
        Me.R5.Size = New System.Drawing.Size(135, 24)
        Me.R5.TabIndex = 12
        Me.R5.Tag = "5"
        Me.R5.Text = "unassigned"
        Me.R5.UseVisualStyleBackColor = True
        '
        'R6
        '
        Me.R6.Location = New System.Drawing.Point(130, 128)
        Me.R6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.R6.Name = "R6"
        Me.R6.Size = New System.Drawing.Size(135, 24)
        Me.R6.TabIndex = 15
        Me.R6.Tag = "6"
        Me.R6.Text = "unassigned"
        Me.R6.UseVisualStyleBackColor = True
        '
        'R7
        '
        Me.R7.Location = New System.Drawing.Point(130, 152)
        Me.R7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.R7.Name = "R7"
        Me.R7.Size = New System.Drawing.Size(135, 24)
        Me.R7.TabIndex = 20
        Me.R7.Tag = "7"
        Me.R7.Text = "unassigned"
        Me.R7.UseVisualStyleBackColor = True
        '
        'R8
        '
        Me.R8.Location = New System.Drawing.Point(130, 177)
        Me.R8.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.R8.Name = "R8"
        Me.R8.Size = New System.Drawing.Size(135, 24)
        Me.R8.TabIndex = 23
        Me.R8.Tag = "8"
        Me.R8.Text = "unassigned"
        Me.R8.UseVisualStyleBackColor = True
        '
        'ButtonDevice
        '
        Me.ButtonDevice.Location = New System.Drawing.Point(1, 135)
        Me.ButtonDevice.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonDevice.Name = "ButtonDevice"
        Me.ButtonDevice.Size = New System.Drawing.Size(59, 27)
        Me.ButtonDevice.TabIndex = 16
        Me.ButtonDevice.Text = "Device"
        Me.ToolTip1.SetToolTip(Me.ButtonDevice, "Load new device assigment")
        Me.ButtonDevice.UseVisualStyleBackColor = True
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(13, 7)
        Me.LabelName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(39, 15)
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "Name"
        '
        'LabelState
        '
        Me.LabelState.AutoSize = True
        Me.LabelState.Location = New System.Drawing.Point(13, 46)
        Me.LabelState.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelState.Name = "LabelState"
        Me.LabelState.Size = New System.Drawing.Size(33, 15)
        Me.LabelState.TabIndex = 5
        Me.LabelState.Text = "State"
        '
        'btnDisplay
        '
        Me.btnDisplay.AutoSize = True
        Me.btnDisplay.Location = New System.Drawing.Point(13, 110)
        Me.btnDisplay.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnDisplay.Name = "btnDisplay"
        Me.btnDisplay.Size = New System.Drawing.Size(88, 19)
        Me.btnDisplay.TabIndex = 13
        Me.btnDisplay.TabStop = True
        Me.btnDisplay.Text = "DisplayOnly"
        Me.ToolTip1.SetToolTip(Me.btnDisplay, "Display updates, don't pass to USBRelay")
        Me.btnDisplay.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 89)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 15)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Value"
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(67, 89)
        Me.lblValue.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(13, 15)
        Me.lblValue.TabIndex = 10
        Me.lblValue.Text = "0"
        '
        'ButtonH
        '
        Me.ButtonH.BackColor = System.Drawing.Color.White
        Me.ButtonH.Location = New System.Drawing.Point(268, 7)
        Me.ButtonH.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonH.Name = "ButtonH"
        Me.ButtonH.Size = New System.Drawing.Size(21, 28)
        Me.ButtonH.TabIndex = 2
        Me.ButtonH.Text = "H"
        Me.ToolTip1.SetToolTip(Me.ButtonH, "Hide")
        Me.ButtonH.UseVisualStyleBackColor = False
        '
        'Buttone
        '
        Me.Buttone.BackColor = System.Drawing.Color.White
        Me.Buttone.Enabled = False
        Me.Buttone.Location = New System.Drawing.Point(271, 102)
        Me.Buttone.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttone.Name = "Buttone"
        Me.Buttone.Size = New System.Drawing.Size(18, 27)
        Me.Buttone.TabIndex = 14
        Me.Buttone.Text = "e"
        Me.ToolTip1.SetToolTip(Me.Buttone, "Exit")
        Me.Buttone.UseVisualStyleBackColor = False
        Me.Buttone.Visible = False
        '
        'Buttons
        '
        Me.Buttons.BackColor = System.Drawing.Color.White
        Me.Buttons.Enabled = False
        Me.Buttons.Location = New System.Drawing.Point(271, 136)
        Me.Buttons.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttons.Name = "Buttons"
        Me.Buttons.Size = New System.Drawing.Size(18, 27)
        Me.Buttons.TabIndex = 18
        Me.Buttons.Text = "s"
        Me.ToolTip1.SetToolTip(Me.Buttons, "Status")
        Me.Buttons.UseVisualStyleBackColor = False
        Me.Buttons.Visible = False
        '
        'Buttonv
        '
        Me.Buttonv.BackColor = System.Drawing.Color.White
        Me.Buttonv.Enabled = False
        Me.Buttonv.Location = New System.Drawing.Point(271, 170)
        Me.Buttonv.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonv.Name = "Buttonv"
        Me.Buttonv.Size = New System.Drawing.Size(18, 27)
        Me.Buttonv.TabIndex = 22
        Me.Buttonv.Text = "v"
        Me.ToolTip1.SetToolTip(Me.Buttonv, "Verbose")
        Me.Buttonv.UseVisualStyleBackColor = False
        Me.Buttonv.Visible = False
        '
        'Buttonhelp
        '
        Me.Buttonhelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonhelp.Location = New System.Drawing.Point(29, 172)
        Me.Buttonhelp.Name = "Buttonhelp"
        Me.Buttonhelp.Size = New System.Drawing.Size(40, 22)
        Me.Buttonhelp.TabIndex = 21
        Me.Buttonhelp.Text = "Help"
        Me.ToolTip1.SetToolTip(Me.Buttonhelp, "Help")
        Me.Buttonhelp.UseVisualStyleBackColor = True
        '
        'Buttonm
        '
        Me.Buttonm.BackColor = System.Drawing.Color.White
        Me.Buttonm.Location = New System.Drawing.Point(268, 37)
        Me.Buttonm.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonm.Name = "Buttonm"
        Me.Buttonm.Size = New System.Drawing.Size(21, 28)
        Me.Buttonm.TabIndex = 6
        Me.Buttonm.Text = "M"
        Me.ToolTip1.SetToolTip(Me.Buttonm, "Minimize")
        Me.Buttonm.UseVisualStyleBackColor = False
        '
        'HIDConnect
        '
        '
        'Buttonscene4
        '
        Me.Buttonscene4.Location = New System.Drawing.Point(95, 43)
        Me.Buttonscene4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene4.Name = "Buttonscene4"
        Me.Buttonscene4.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene4.TabIndex = 3
        Me.Buttonscene4.Tag = "4"
        Me.Buttonscene4.Text = "Preset 4"
        Me.ToolTip1.SetToolTip(Me.Buttonscene4, "Preset 4 from DMX master file")
        Me.Buttonscene4.UseVisualStyleBackColor = True
        '
        'Buttonscene3
        '
        Me.Buttonscene3.Location = New System.Drawing.Point(2, 43)
        Me.Buttonscene3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene3.Name = "Buttonscene3"
        Me.Buttonscene3.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene3.TabIndex = 2
        Me.Buttonscene3.Tag = "3"
        Me.Buttonscene3.Text = "Preset 3"
        Me.ToolTip1.SetToolTip(Me.Buttonscene3, "Preset 3 from DMX master file")
        Me.Buttonscene3.UseVisualStyleBackColor = True
        '
        'Buttonscene2
        '
        Me.Buttonscene2.Location = New System.Drawing.Point(95, 10)
        Me.Buttonscene2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene2.Name = "Buttonscene2"
        Me.Buttonscene2.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene2.TabIndex = 1
        Me.Buttonscene2.Tag = "2"
        Me.Buttonscene2.Text = "Preset 2"
        Me.ToolTip1.SetToolTip(Me.Buttonscene2, "Preset 2 from DMX master file")
        Me.Buttonscene2.UseVisualStyleBackColor = True
        '
        'Buttonscene1
        '
        Me.Buttonscene1.Location = New System.Drawing.Point(2, 10)
        Me.Buttonscene1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonscene1.Name = "Buttonscene1"
        Me.Buttonscene1.Size = New System.Drawing.Size(86, 25)
        Me.Buttonscene1.TabIndex = 0
        Me.Buttonscene1.Tag = "1"
        Me.Buttonscene1.Text = "Preset 1"
        Me.ToolTip1.SetToolTip(Me.Buttonscene1, "Preset 1 from DMX master file")
        Me.Buttonscene1.UseVisualStyleBackColor = True
        '
        'Buttonconfigload
        '
        Me.Buttonconfigload.BackColor = System.Drawing.Color.White
        Me.Buttonconfigload.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonconfigload.Location = New System.Drawing.Point(20, 258)
        Me.Buttonconfigload.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonconfigload.Name = "Buttonconfigload"
        Me.Buttonconfigload.Size = New System.Drawing.Size(40, 23)
        Me.Buttonconfigload.TabIndex = 19
        Me.Buttonconfigload.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Buttonconfigload, "Load Presets")
        Me.Buttonconfigload.UseVisualStyleBackColor = False
        '
        'gbscenes
        '
        Me.gbscenes.Controls.Add(Me.Buttonscene4)
        Me.gbscenes.Controls.Add(Me.Buttonscene3)
        Me.gbscenes.Controls.Add(Me.Buttonscene2)
        Me.gbscenes.Controls.Add(Me.Buttonscene1)
        Me.gbscenes.Location = New System.Drawing.Point(84, 207)
        Me.gbscenes.Name = "gbscenes"
        Me.gbscenes.Size = New System.Drawing.Size(181, 74)
        Me.gbscenes.TabIndex = 24
        Me.gbscenes.TabStop = False
        '
        'frmelneTor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(289, 305)
        Me.ControlBox = False
        Me.Controls.Add(Me.Buttonconfigload)
        Me.Controls.Add(Me.gbscenes)
        Me.Controls.Add(Me.Buttonm)
        Me.Controls.Add(Me.Buttonhelp)
        Me.Controls.Add(Me.Buttons)
        Me.Controls.Add(Me.Buttonv)
        Me.Controls.Add(Me.Buttone)
        Me.Controls.Add(Me.ButtonH)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnDisplay)
        Me.Controls.Add(Me.LabelState)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.ButtonDevice)
        Me.Controls.Add(Me.R8)
        Me.Controls.Add(Me.R7)
        Me.Controls.Add(Me.R6)
        Me.Controls.Add(Me.R5)
        Me.Controls.Add(Me.LblName)
        Me.Controls.Add(Me.R4)
        Me.Controls.Add(Me.R3)
        Me.Controls.Add(Me.R2)
        Me.Controls.Add(Me.R1)
        Me.Controls.Add(Me.lblstate)
        Me.Controls.Add(Me.btnConnect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximumSize = New System.Drawing.Size(305, 344)
        Me.MinimumSize = New System.Drawing.Size(305, 344)
        Me.Name = "frmelneTor"
        Me.Text = "elneTor"
        Me.gbscenes.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnConnect As Button
    Friend WithEvents R1 As Button
    Friend WithEvents R2 As Button
    Friend WithEvents R3 As Button
    Friend WithEvents R4 As Button
    Friend WithEvents lblstate As Label
    Friend WithEvents LblName As Label
    Friend WithEvents R5 As Button
    Friend WithEvents R6 As Button
    Friend WithEvents R7 As Button
    Friend WithEvents R8 As Button
    Friend WithEvents ButtonDevice As Button
    Friend WithEvents LabelName As Label
    Friend WithEvents LabelState As Label
    Friend WithEvents btnDisplay As RadioButton
    Friend WithEvents Label1 As Label
    Friend WithEvents lblValue As Label
    Friend WithEvents ButtonH As Button
    Friend WithEvents Buttone As Button
    Friend WithEvents Buttons As Button
    Friend WithEvents Buttonv As Button
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents Buttonm As Button
    Friend WithEvents HIDConnect As Timer
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents gbscenes As GroupBox
    Friend WithEvents Buttonscene4 As Button
    Friend WithEvents Buttonscene3 As Button
    Friend WithEvents Buttonscene2 As Button
    Friend WithEvents Buttonscene1 As Button
    Friend WithEvents Buttonconfigload As Button
End Class
