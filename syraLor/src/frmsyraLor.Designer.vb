<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmsyraLor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmsyraLor))
        Me.lblTimer = New System.Windows.Forms.Label()
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.ButtonH = New System.Windows.Forms.Button()
        Me.Buttons = New System.Windows.Forms.Button()
        Me.Buttonv = New System.Windows.Forms.Button()
        Me.Buttone = New System.Windows.Forms.Button()
        Me.Buttonhelp = New System.Windows.Forms.Button()
        Me.ButtonM = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lblTimer
        '
        Me.lblTimer.AutoSize = True
        Me.lblTimer.Font = New System.Drawing.Font("Courier New", 35.0!)
        Me.lblTimer.ForeColor = System.Drawing.Color.White
        Me.lblTimer.Location = New System.Drawing.Point(-1, 10)
        Me.lblTimer.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTimer.Name = "lblTimer"
        Me.lblTimer.Size = New System.Drawing.Size(218, 50)
        Me.lblTimer.TabIndex = 2
        Me.lblTimer.Text = "0:00.99"
        '
        'Timer
        '
        Me.Timer.Interval = 250
        '
        'ButtonH
        '
        Me.ButtonH.BackColor = System.Drawing.Color.White
        Me.ButtonH.Location = New System.Drawing.Point(-2, -2)
        Me.ButtonH.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonH.Name = "ButtonH"
        Me.ButtonH.Size = New System.Drawing.Size(21, 28)
        Me.ButtonH.TabIndex = 0
        Me.ButtonH.Text = "H"
        Me.ToolTip1.SetToolTip(Me.ButtonH, "Hide")
        Me.ButtonH.UseVisualStyleBackColor = False
        '
        'Buttons
        '
        Me.Buttons.BackColor = System.Drawing.Color.White
        Me.Buttons.Enabled = False
        Me.Buttons.Location = New System.Drawing.Point(187, 46)
        Me.Buttons.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttons.Name = "Buttons"
        Me.Buttons.Size = New System.Drawing.Size(18, 24)
        Me.Buttons.TabIndex = 4
        Me.Buttons.Text = "s"
        Me.ToolTip1.SetToolTip(Me.Buttons, "Status")
        Me.Buttons.UseVisualStyleBackColor = False
        Me.Buttons.Visible = False
        '
        'Buttonv
        '
        Me.Buttonv.BackColor = System.Drawing.Color.White
        Me.Buttonv.Enabled = False
        Me.Buttonv.Location = New System.Drawing.Point(187, 22)
        Me.Buttonv.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonv.Name = "Buttonv"
        Me.Buttonv.Size = New System.Drawing.Size(18, 24)
        Me.Buttonv.TabIndex = 3
        Me.Buttonv.Text = "v"
        Me.ToolTip1.SetToolTip(Me.Buttonv, "Verbose")
        Me.Buttonv.UseVisualStyleBackColor = False
        Me.Buttonv.Visible = False
        '
        'Buttone
        '
        Me.Buttone.BackColor = System.Drawing.Color.White
        Me.Buttone.Enabled = False
        Me.Buttone.Location = New System.Drawing.Point(187, -2)
        Me.Buttone.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttone.Name = "Buttone"
        Me.Buttone.Size = New System.Drawing.Size(18, 24)
        Me.Buttone.TabIndex = 1
        Me.Buttone.Text = "e"
        Me.ToolTip1.SetToolTip(Me.Buttone, "Exit")
        Me.Buttone.UseVisualStyleBackColor = False
        Me.Buttone.Visible = False
        '
        'Buttonhelp
        '
        Me.Buttonhelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buttonhelp.Location = New System.Drawing.Point(90, 51)
        Me.Buttonhelp.Name = "Buttonhelp"
        Me.Buttonhelp.Size = New System.Drawing.Size(40, 22)
        Me.Buttonhelp.TabIndex = 5
        Me.Buttonhelp.Text = "help"
        Me.ToolTip1.SetToolTip(Me.Buttonhelp, "Help")
        Me.Buttonhelp.UseVisualStyleBackColor = True
        '
        'ButtonM
        '
        Me.ButtonM.BackColor = System.Drawing.Color.White
        Me.ButtonM.Location = New System.Drawing.Point(-1, 28)
        Me.ButtonM.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonM.Name = "ButtonM"
        Me.ButtonM.Size = New System.Drawing.Size(21, 28)
        Me.ButtonM.TabIndex = 6
        Me.ButtonM.Text = "M"
        Me.ToolTip1.SetToolTip(Me.ButtonM, "Minimize")
        Me.ButtonM.UseVisualStyleBackColor = False
        '
        'frmsyraLor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(213, 70)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonM)
        Me.Controls.Add(Me.Buttonhelp)
        Me.Controls.Add(Me.Buttons)
        Me.Controls.Add(Me.Buttonv)
        Me.Controls.Add(Me.Buttone)
        Me.Controls.Add(Me.ButtonH)
        Me.Controls.Add(Me.lblTimer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximumSize = New System.Drawing.Size(229, 109)
        Me.MinimumSize = New System.Drawing.Size(229, 109)
        Me.Name = "frmsyraLor"
        Me.Text = "syraLor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTimer As System.Windows.Forms.Label
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents ButtonH As System.Windows.Forms.Button
    Friend WithEvents Buttons As System.Windows.Forms.Button
    Friend WithEvents Buttonv As System.Windows.Forms.Button
    Friend WithEvents Buttone As System.Windows.Forms.Button
    Friend WithEvents Buttonhelp As System.Windows.Forms.Button
    Friend WithEvents ButtonM As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As ToolTip
End Class
