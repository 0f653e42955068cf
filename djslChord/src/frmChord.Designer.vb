<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChord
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
        components = New ComponentModel.Container()
        ButtonH = New Button()
        pb1 = New PictureBox()
        Timer_Scroll = New Timer(components)
        Buttone = New Button()
        Buttonv = New Button()
        Buttons = New Button()
        Buttonhelp = New Button()
        ButtonM = New Button()
        ToolTip1 = New ToolTip(components)
        CType(pb1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' ButtonH
        ' 
        ButtonH.BackColor = Color.White
        ButtonH.Location = New Point(0, 0)
        ButtonH.Margin = New Padding(4, 3, 4, 3)
        ButtonH.Name = "ButtonH"
        ButtonH.Size = New Size(18, 27)
        ButtonH.TabIndex = 0
        ButtonH.Text = "H"
        ToolTip1.SetToolTip(ButtonH, "Hide")
        ButtonH.UseVisualStyleBackColor = False
        ' 
        ' pb1
        ' 
        pb1.Location = New Point(24, 0)
        pb1.Margin = New Padding(4, 3, 4, 3)
        pb1.Name = "pb1"
        pb1.Size = New Size(410, 386)
        pb1.TabIndex = 1
        pb1.TabStop = False
        ' 
        ' Timer_Scroll
        ' 
        Timer_Scroll.Interval = 25
        ' 
        ' Buttone
        ' 
        Buttone.BackColor = Color.White
        Buttone.Enabled = False
        Buttone.Location = New Point(429, 41)
        Buttone.Margin = New Padding(4, 3, 4, 3)
        Buttone.Name = "Buttone"
        Buttone.Size = New Size(18, 27)
        Buttone.TabIndex = 1
        Buttone.Text = "e"
        ToolTip1.SetToolTip(Buttone, "Exit")
        Buttone.UseVisualStyleBackColor = False
        Buttone.Visible = False
        ' 
        ' Buttonv
        ' 
        Buttonv.BackColor = Color.White
        Buttonv.Enabled = False
        Buttonv.Location = New Point(429, 108)
        Buttonv.Margin = New Padding(4, 3, 4, 3)
        Buttonv.Name = "Buttonv"
        Buttonv.Size = New Size(18, 27)
        Buttonv.TabIndex = 3
        Buttonv.Text = "v"
        ToolTip1.SetToolTip(Buttonv, "Verbose")
        Buttonv.UseVisualStyleBackColor = False
        Buttonv.Visible = False
        ' 
        ' Buttons
        ' 
        Buttons.BackColor = Color.White
        Buttons.Enabled = False
        Buttons.Location = New Point(429, 74)
        Buttons.Margin = New Padding(4, 3, 4, 3)
        Buttons.Name = "Buttons"
        Buttons.Size = New Size(18, 27)
        Buttons.TabIndex = 2
        Buttons.Text = "s"
        ToolTip1.SetToolTip(Buttons, "Status")
        Buttons.UseVisualStyleBackColor = False
        Buttons.Visible = False
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Location = New Point(201, 392)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(40, 22)
        Buttonhelp.TabIndex = 4
        Buttonhelp.Text = "help"
        ToolTip1.SetToolTip(Buttonhelp, "Help")
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' ButtonM
        ' 
        ButtonM.BackColor = Color.White
        ButtonM.Location = New Point(0, 41)
        ButtonM.Margin = New Padding(4, 3, 4, 3)
        ButtonM.Name = "ButtonM"
        ButtonM.Size = New Size(18, 27)
        ButtonM.TabIndex = 5
        ButtonM.Text = "M"
        ToolTip1.SetToolTip(ButtonM, "Minimize")
        ButtonM.UseVisualStyleBackColor = False
        ' 
        ' frmChord
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.None
        BackColor = Color.Black
        ClientSize = New Size(448, 417)
        ControlBox = False
        Controls.Add(ButtonM)
        Controls.Add(Buttonhelp)
        Controls.Add(Buttons)
        Controls.Add(Buttonv)
        Controls.Add(Buttone)
        Controls.Add(pb1)
        Controls.Add(ButtonH)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Margin = New Padding(4, 3, 4, 3)
        MaximumSize = New Size(464, 456)
        MinimumSize = New Size(464, 456)
        Name = "frmChord"
        Text = "djslChord"
        CType(pb1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents ButtonH As Button
    Friend WithEvents pb1 As PictureBox
    Friend WithEvents Timer_Scroll As Timer
    Friend WithEvents Buttone As Button
    Friend WithEvents Buttonv As Button
    Friend WithEvents Buttons As Button
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents ButtonM As Button
    Friend WithEvents ToolTip1 As ToolTip
End Class
