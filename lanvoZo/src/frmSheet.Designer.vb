<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSheet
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
        timer_scroll = New Timer(components)
        Buttons = New Button()
        Buttonv = New Button()
        Buttone = New Button()
        Buttonhelp = New Button()
        Buttonm = New Button()
        ToolTip1 = New ToolTip(components)
        CType(pb1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' ButtonH
        ' 
        ButtonH.BackColor = Color.White
        ButtonH.Location = New Point(5, 3)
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
        pb1.Location = New Point(29, -8)
        pb1.Margin = New Padding(4, 3, 4, 3)
        pb1.Name = "pb1"
        pb1.Size = New Size(877, 175)
        pb1.TabIndex = 6
        pb1.TabStop = False
        ' 
        ' timer_scroll
        ' 
        timer_scroll.Enabled = True
        timer_scroll.Interval = 25
        ' 
        ' Buttons
        ' 
        Buttons.BackColor = Color.White
        Buttons.Enabled = False
        Buttons.Location = New Point(5, 114)
        Buttons.Margin = New Padding(4, 3, 4, 3)
        Buttons.Name = "Buttons"
        Buttons.Size = New Size(18, 27)
        Buttons.TabIndex = 2
        Buttons.Text = "s"
        ToolTip1.SetToolTip(Buttons, "Status")
        Buttons.UseVisualStyleBackColor = False
        Buttons.Visible = False
        ' 
        ' Buttonv
        ' 
        Buttonv.BackColor = Color.White
        Buttonv.Enabled = False
        Buttonv.Location = New Point(3, 147)
        Buttonv.Margin = New Padding(4, 3, 4, 3)
        Buttonv.Name = "Buttonv"
        Buttonv.Size = New Size(18, 27)
        Buttonv.TabIndex = 3
        Buttonv.Text = "v"
        ToolTip1.SetToolTip(Buttonv, "Verbose")
        Buttonv.UseVisualStyleBackColor = False
        Buttonv.Visible = False
        ' 
        ' Buttone
        ' 
        Buttone.BackColor = Color.White
        Buttone.Enabled = False
        Buttone.Location = New Point(5, 81)
        Buttone.Margin = New Padding(4, 3, 4, 3)
        Buttone.Name = "Buttone"
        Buttone.Size = New Size(18, 27)
        Buttone.TabIndex = 1
        Buttone.Text = "e"
        ToolTip1.SetToolTip(Buttone, "Exit")
        Buttone.UseVisualStyleBackColor = False
        Buttone.Visible = False
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Location = New Point(421, 169)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(40, 22)
        Buttonhelp.TabIndex = 7
        Buttonhelp.Text = "Help"
        ToolTip1.SetToolTip(Buttonhelp, "Help")
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' Buttonm
        ' 
        Buttonm.BackColor = Color.White
        Buttonm.Location = New Point(5, 36)
        Buttonm.Margin = New Padding(4, 3, 4, 3)
        Buttonm.Name = "Buttonm"
        Buttonm.Size = New Size(18, 27)
        Buttonm.TabIndex = 8
        Buttonm.Text = "M"
        ToolTip1.SetToolTip(Buttonm, "Minimize")
        Buttonm.UseVisualStyleBackColor = False
        ' 
        ' frmSheet
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.None
        ClientSize = New Size(915, 186)
        ControlBox = False
        Controls.Add(Buttonm)
        Controls.Add(Buttonhelp)
        Controls.Add(Buttons)
        Controls.Add(Buttonv)
        Controls.Add(Buttone)
        Controls.Add(pb1)
        Controls.Add(ButtonH)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Margin = New Padding(4, 3, 4, 3)
        MaximumSize = New Size(931, 225)
        MinimumSize = New Size(931, 225)
        Name = "frmSheet"
        Text = "lanvoZo"
        CType(pb1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents ButtonH As Button
    Friend WithEvents pb1 As PictureBox
    Public WithEvents timer_scroll As Timer
    Friend WithEvents Buttons As Button
    Friend WithEvents Buttonv As Button
    Friend WithEvents Buttone As Button
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents Buttonm As Button
    Friend WithEvents ToolTip1 As ToolTip
End Class
