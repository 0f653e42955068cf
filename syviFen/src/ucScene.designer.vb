<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucScene
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTipMain As System.Windows.Forms.ToolTip

    Friend WithEvents txtWord As System.Windows.Forms.TextBox
    Friend WithEvents lblTime As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        ToolTipMain = New ToolTip(components)
        txtWord = New TextBox()
        lblTime = New Label()
        ucSwitch = New ucEffect()
        btnLast = New ucButton()
        btnAV = New ucButton()
        SuspendLayout()
        ' 
        ' txtWord
        ' 
        txtWord.AcceptsReturn = True
        txtWord.BackColor = Color.Black
        txtWord.Cursor = Cursors.IBeam
        txtWord.ForeColor = Color.Yellow
        txtWord.Location = New Point(340, 2)
        txtWord.MaxLength = 0
        txtWord.Name = "txtWord"
        txtWord.RightToLeft = RightToLeft.No
        txtWord.Size = New Size(400, 20)
        txtWord.TabIndex = 4
        txtWord.Text = "word"
        txtWord.TextAlign = HorizontalAlignment.Right
        ' 
        ' lblTime
        ' 
        lblTime.BackColor = Color.Transparent
        lblTime.Cursor = Cursors.Default
        lblTime.ForeColor = Color.Yellow
        lblTime.Location = New Point(32, 5)
        lblTime.Name = "lblTime"
        lblTime.RightToLeft = RightToLeft.No
        lblTime.Size = New Size(42, 13)
        lblTime.TabIndex = 1
        lblTime.Text = "999.99"
        lblTime.TextAlign = ContentAlignment.TopRight
        ' 
        ' ucSwitch
        ' 
        ucSwitch.Location = New Point(80, 0)
        ucSwitch.Name = "ucSwitch"
        ucSwitch.Size = New Size(192, 24)
        ucSwitch.TabIndex = 2
        ucSwitch.Value = 0
        ' 
        ' btnLast
        ' 
        btnLast.Caption = ""
        btnLast.FontColor = Color.Yellow
        btnLast.Font = New Font("Verdana", 12F)
        btnLast.Location = New Point(0, 1)
        btnLast.Margin = New Padding(5, 4, 5, 4)
        btnLast.MouseClicked = False
        btnLast.Name = "btnLast"
        btnLast.Power = 0
        btnLast.Size = New Size(24, 21)
        btnLast.TabIndex = 0
        ' 
        ' btnAV
        ' 
        btnAV.Caption = ""
        btnAV.FontColor = Color.Yellow
        btnAV.Font = New Font("Verdana", 12F)
        btnAV.Location = New Point(308, 1)
        btnAV.Margin = New Padding(5, 4, 5, 4)
        btnAV.MouseClicked = False
        btnAV.Name = "btnAV"
        btnAV.Power = 0
        btnAV.Size = New Size(24, 21)
        btnAV.TabIndex = 3
        ' 
        ' ucScene
        ' 
        BackColor = Color.Black
        Controls.Add(btnAV)
        Controls.Add(btnLast)
        Controls.Add(ucSwitch)
        Controls.Add(txtWord)
        Controls.Add(lblTime)
        Name = "SceneList"
        Size = New Size(740, 23)
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents ucSwitch As ucEffect
    Friend WithEvents btnLast As ucButton
    Friend WithEvents btnAV As ucButton

End Class
