<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ByteLED
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTipMain As ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend shpLED() As ucButton
    Friend WithEvents _shpled0 As ucButton
    Friend WithEvents _shpled1 As ucButton
    Friend WithEvents _shpled2 As ucButton
    Friend WithEvents _shpled3 As ucButton
    Friend WithEvents _shpled4 As ucButton
    Friend WithEvents _shpled5 As ucButton
    Friend WithEvents _shpled6 As ucButton
    Friend WithEvents _shpled7 As ucButton
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblValue = New System.Windows.Forms.Label()
        Me._shpled0 = New syviFen.ucButton()
        Me._shpled1 = New syviFen.ucButton()
        Me._shpled2 = New syviFen.ucButton()
        Me._shpled3 = New syviFen.ucButton()
        Me._shpled4 = New syviFen.ucButton()
        Me._shpled5 = New syviFen.ucButton()
        Me._shpled6 = New syviFen.ucButton()
        Me._shpled7 = New syviFen.ucButton()
        Me.SuspendLayout()
        '
        'lblValue
        '
        Me.lblValue.BackColor = System.Drawing.Color.Transparent
        Me.lblValue.Font = New System.Drawing.Font("Arial", 6.6!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValue.ForeColor = System.Drawing.Color.Red
        Me.lblValue.Location = New System.Drawing.Point(11, 129)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblValue.Size = New System.Drawing.Size(15, 17)
        Me.lblValue.TabIndex = 0
        Me.lblValue.Text = "0"
        Me.lblValue.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_shpled0
        '
        Me._shpled0.BorderColor = System.Drawing.Color.White
        Me._shpled0.BorderWidth = 0
        Me._shpled0.Caption = ""
        Me._shpled0.FillOffColor = System.Drawing.Color.Black
        Me._shpled0.FillOnColor = System.Drawing.Color.LimeGreen
        Me._shpled0.FillTypeStyle = syviFen.ucButton.FillType.Solid
        Me._shpled0.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me._shpled0.FontColor = System.Drawing.Color.Yellow
        Me._shpled0.Location = New System.Drawing.Point(10, 5)
        Me._shpled0.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me._shpled0.MouseClicked = False
        Me._shpled0.Name = "_shpled0"
        Me._shpled0.Power = 0
        Me._shpled0.Size = New System.Drawing.Size(16, 15)
        Me._shpled0.TabIndex = 1
        '
        '_shpled1
        '
        Me._shpled1.BorderColor = System.Drawing.Color.White
        Me._shpled1.BorderWidth = 0
        Me._shpled1.Caption = ""
        Me._shpled1.FillOffColor = System.Drawing.Color.Black
        Me._shpled1.FillOnColor = System.Drawing.Color.LimeGreen
        Me._shpled1.FillTypeStyle = syviFen.ucButton.FillType.Solid
        Me._shpled1.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me._shpled1.FontColor = System.Drawing.Color.Yellow
        Me._shpled1.Location = New System.Drawing.Point(10, 20)
        Me._shpled1.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me._shpled1.MouseClicked = False
        Me._shpled1.Name = "_shpled1"
        Me._shpled1.Power = 1
        Me._shpled1.Size = New System.Drawing.Size(16, 15)
        Me._shpled1.TabIndex = 2
        '
        '_shpled2
        '
        Me._shpled2.BorderColor = System.Drawing.Color.White
        Me._shpled2.BorderWidth = 0
        Me._shpled2.Caption = ""
        Me._shpled2.FillOffColor = System.Drawing.Color.Black
        Me._shpled2.FillOnColor = System.Drawing.Color.LimeGreen
        Me._shpled2.FillTypeStyle = syviFen.ucButton.FillType.Solid
        Me._shpled2.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me._shpled2.FontColor = System.Drawing.Color.Yellow
        Me._shpled2.Location = New System.Drawing.Point(10, 35)
        Me._shpled2.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me._shpled2.MouseClicked = False
        Me._shpled2.Name = "_shpled2"
        Me._shpled2.Power = 2
        Me._shpled2.Size = New System.Drawing.Size(16, 15)
        Me._shpled2.TabIndex = 3
        '
        '_shpled3
        '
        Me._shpled3.BorderColor = System.Drawing.Color.White
        Me._shpled3.BorderWidth = 0
        Me._shpled3.Caption = ""
        Me._shpled3.FillOffColor = System.Drawing.Color.Black
        Me._shpled3.FillOnColor = System.Drawing.Color.LimeGreen
        Me._shpled3.FillTypeStyle = syviFen.ucButton.FillType.Solid
        Me._shpled3.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me._shpled3.FontColor = System.Drawing.Color.Yellow
        Me._shpled3.Location = New System.Drawing.Point(10, 50)
        Me._shpled3.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me._shpled3.MouseClicked = False
        Me._shpled3.Name = "_shpled3"
        Me._shpled3.Power = 3
        Me._shpled3.Size = New System.Drawing.Size(16, 15)
        Me._shpled3.TabIndex = 4
        '
        '_shpled4
        '
        Me._shpled4.BorderColor = System.Drawing.Color.White
        Me._shpled4.BorderWidth = 0
        Me._shpled4.Caption = ""
        Me._shpled4.FillOffColor = System.Drawing.Color.Black
        Me._shpled4.FillOnColor = System.Drawing.Color.LimeGreen
        Me._shpled4.FillTypeStyle = syviFen.ucButton.FillType.Solid
        Me._shpled4.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me._shpled4.FontColor = System.Drawing.Color.Yellow
        Me._shpled4.Location = New System.Drawing.Point(10, 65)
        Me._shpled4.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me._shpled4.MouseClicked = False
        Me._shpled4.Name = "_shpled4"
        Me._shpled4.Power = 4
        Me._shpled4.Size = New System.Drawing.Size(16, 15)
        Me._shpled4.TabIndex = 5
        '
        '_shpled5
        '
        Me._shpled5.BorderColor = System.Drawing.Color.White
        Me._shpled5.BorderWidth = 0
        Me._shpled5.Caption = ""
        Me._shpled5.FillOffColor = System.Drawing.Color.Black
        Me._shpled5.FillOnColor = System.Drawing.Color.LimeGreen
        Me._shpled5.FillTypeStyle = syviFen.ucButton.FillType.Solid
        Me._shpled5.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me._shpled5.FontColor = System.Drawing.Color.Yellow
        Me._shpled5.Location = New System.Drawing.Point(10, 80)
        Me._shpled5.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me._shpled5.MouseClicked = False
        Me._shpled5.Name = "_shpled5"
        Me._shpled5.Power = 5
        Me._shpled5.Size = New System.Drawing.Size(16, 15)
        Me._shpled5.TabIndex = 6
        '
        '_shpled6
        '
        Me._shpled6.BorderColor = System.Drawing.Color.White
        Me._shpled6.BorderWidth = 0
        Me._shpled6.Caption = ""
        Me._shpled6.FillOffColor = System.Drawing.Color.Black
        Me._shpled6.FillOnColor = System.Drawing.Color.LimeGreen
        Me._shpled6.FillTypeStyle = syviFen.ucButton.FillType.Solid
        Me._shpled6.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me._shpled6.FontColor = System.Drawing.Color.Yellow
        Me._shpled6.Location = New System.Drawing.Point(10, 95)
        Me._shpled6.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me._shpled6.MouseClicked = False
        Me._shpled6.Name = "_shpled6"
        Me._shpled6.Power = 6
        Me._shpled6.Size = New System.Drawing.Size(16, 15)
        Me._shpled6.TabIndex = 7
        '
        '_shpled7
        '
        Me._shpled7.BorderColor = System.Drawing.Color.White
        Me._shpled7.BorderWidth = 0
        Me._shpled7.Caption = ""
        Me._shpled7.FillOffColor = System.Drawing.Color.Black
        Me._shpled7.FillOnColor = System.Drawing.Color.LimeGreen
        Me._shpled7.FillTypeStyle = syviFen.ucButton.FillType.Solid
        Me._shpled7.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me._shpled7.FontColor = System.Drawing.Color.Yellow
        Me._shpled7.Location = New System.Drawing.Point(10, 110)
        Me._shpled7.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me._shpled7.MouseClicked = False
        Me._shpled7.Name = "_shpled7"
        Me._shpled7.Power = 7
        Me._shpled7.Size = New System.Drawing.Size(16, 15)
        Me._shpled7.TabIndex = 8
        '
        'ByteLED
        '
        Me.BackColor = System.Drawing.Color.Black
        Me.Controls.Add(Me._shpled7)
        Me.Controls.Add(Me._shpled6)
        Me.Controls.Add(Me._shpled5)
        Me.Controls.Add(Me._shpled4)
        Me.Controls.Add(Me._shpled3)
        Me.Controls.Add(Me._shpled2)
        Me.Controls.Add(Me._shpled1)
        Me.Controls.Add(Me._shpled0)
        Me.Controls.Add(Me.lblValue)
        Me.Name = "ByteLED"
        Me.Size = New System.Drawing.Size(43, 143)
        Me.Tag = "uc default tag"
        Me.ResumeLayout(False)

    End Sub
End Class
