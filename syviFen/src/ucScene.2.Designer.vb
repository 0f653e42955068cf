Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucScene
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtWord = New System.Windows.Forms.TextBox()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.ucSwitch = New syviFen.ucEffect()
        Me.btnLast = New syviFen.ucButton()
        Me.btnAV = New syviFen.ucButton()
        Me.SuspendLayout()
        '
        'txtWord
        '
        Me.txtWord.AcceptsReturn = True
        Me.txtWord.BackColor = System.Drawing.Color.Black
        Me.txtWord.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWord.ForeColor = System.Drawing.Color.Yellow
        Me.txtWord.Location = New System.Drawing.Point(340, 2)
        Me.txtWord.MaxLength = 0
        Me.txtWord.Name = "txtWord"
        Me.txtWord.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtWord.Size = New System.Drawing.Size(400, 20)
        Me.txtWord.TabIndex = 4
        Me.txtWord.Text = "word"
        Me.txtWord.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTime
        '
        Me.lblTime.BackColor = System.Drawing.Color.Transparent
        Me.lblTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTime.ForeColor = System.Drawing.Color.Yellow
        Me.lblTime.Location = New System.Drawing.Point(32, 5)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTime.Size = New System.Drawing.Size(42, 13)
        Me.lblTime.TabIndex = 1
        Me.lblTime.Text = "999.99"
        Me.lblTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ucSwitch
        '
        Me.ucSwitch.Location = New System.Drawing.Point(80, 0)
        Me.ucSwitch.Name = "ucSwitch"
        Me.ucSwitch.Size = New System.Drawing.Size(192, 24)
        Me.ucSwitch.TabIndex = 2
        Me.ucSwitch.Value = 0
        '
        'btnLast
        '
        Me.btnLast.Caption = ""
        Me.btnLast.FontColor = System.Drawing.Color.Yellow
        Me.btnLast.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me.btnLast.Location = New System.Drawing.Point(0, 1)
        Me.btnLast.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnLast.MouseClicked = False
        Me.btnLast.Name = "btnLast"
        Me.btnLast.Power = 0
        Me.btnLast.Size = New System.Drawing.Size(24, 21)
        Me.btnLast.TabIndex = 0
        '
        'btnAV
        '
        Me.btnAV.Caption = ""
        Me.btnAV.FontColor = System.Drawing.Color.Yellow
        Me.btnAV.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me.btnAV.Location = New System.Drawing.Point(308, 1)
        Me.btnAV.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnAV.MouseClicked = False
        Me.btnAV.Name = "btnAV"
        Me.btnAV.Power = 0
        Me.btnAV.Size = New System.Drawing.Size(24, 21)
        Me.btnAV.TabIndex = 3
        '
        'ucScene
        '
        Me.BackColor = System.Drawing.Color.Black
        Me.Controls.Add(Me.btnAV)
        Me.Controls.Add(Me.btnLast)
        Me.Controls.Add(Me.ucSwitch)
        Me.Controls.Add(Me.txtWord)
        Me.Controls.Add(Me.lblTime)
        Me.Name = "SceneList"
        Me.Size = New System.Drawing.Size(740, 23)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
