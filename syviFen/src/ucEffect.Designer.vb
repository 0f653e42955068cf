<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucEffect
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        ucButton1 = New ucButton()
        ucButton2 = New ucButton()
        ucButton3 = New ucButton()
        ucButton4 = New ucButton()
        ucButton5 = New ucButton()
        ucButton6 = New ucButton()
        ucButton7 = New ucButton()
        ucButton8 = New ucButton()
        SuspendLayout()
        ' 
        ' ucButton1
        ' 
        ucButton1.Caption = ""
        ucButton1.FontColor = Color.Yellow
        ucButton1.Font = New Font("Verdana", 12F)
        ucButton1.Location = New Point(168, 0)
        ucButton1.Margin = New Padding(5, 4, 5, 4)
        ucButton1.Name = "ucButton1"
        ucButton1.Power = 0
        ucButton1.Size = New Size(24, 24)
        ucButton1.TabIndex = 7
        ' 
        ' ucButton2
        ' 
        ucButton2.Caption = ""
        ucButton2.FontColor = Color.Yellow
        ucButton2.Font = New Font("Verdana", 12F)
        ucButton2.Location = New Point(144, 0)
        ucButton2.Margin = New Padding(5, 4, 5, 4)
        ucButton2.Name = "ucButton2"
        ucButton2.Power = 1
        ucButton2.Size = New Size(24, 24)
        ucButton2.TabIndex = 6
        ' 
        ' ucButton3
        ' 
        ucButton3.Caption = ""
        ucButton3.FontColor = Color.Yellow
        ucButton3.Font = New Font("Verdana", 12F)
        ucButton3.Location = New Point(120, 0)
        ucButton3.Margin = New Padding(5, 4, 5, 4)
        ucButton3.Name = "ucButton3"
        ucButton3.Power = 2
        ucButton3.Size = New Size(24, 24)
        ucButton3.TabIndex = 5
        ' 
        ' ucButton4
        ' 
        ucButton4.Caption = ""
        ucButton4.FontColor = Color.Yellow
        ucButton4.Font = New Font("Verdana", 12F)
        ucButton4.Location = New Point(96, 0)
        ucButton4.Margin = New Padding(5, 4, 5, 4)
        ucButton4.Name = "ucButton4"
        ucButton4.Power = 3
        ucButton4.Size = New Size(24, 24)
        ucButton4.TabIndex = 4
        ' 
        ' ucButton5
        ' 
        ucButton5.Caption = ""
        ucButton5.FontColor = Color.Yellow
        ucButton5.Font = New Font("Verdana", 12F)
        ucButton5.Location = New Point(72, 0)
        ucButton5.Margin = New Padding(5, 4, 5, 4)
        ucButton5.Name = "ucButton5"
        ucButton5.Power = 4
        ucButton5.Size = New Size(24, 24)
        ucButton5.TabIndex = 3
        ' 
        ' ucButton6
        ' 
        ucButton6.Caption = ""
        ucButton6.FontColor = Color.Yellow
        ucButton6.Font = New Font("Verdana", 12F)
        ucButton6.Location = New Point(48, 0)
        ucButton6.Margin = New Padding(5, 4, 5, 4)
        ucButton6.Name = "ucButton6"
        ucButton6.Power = 5
        ucButton6.Size = New Size(24, 24)
        ucButton6.TabIndex = 2
        ' 
        ' ucButton7
        ' 
        ucButton7.Caption = ""
        ucButton7.FontColor = Color.Yellow
        ucButton7.Font = New Font("Verdana", 12F)
        ucButton7.Location = New Point(24, 0)
        ucButton7.Margin = New Padding(5, 4, 5, 4)
        ucButton7.Name = "ucButton7"
        ucButton7.Power = 6
        ucButton7.Size = New Size(24, 24)
        ucButton7.TabIndex = 1
        ' 
        ' ucButton8
        ' 
        ucButton8.Caption = ""
        ucButton8.FontColor = Color.Yellow
        ucButton8.Font = New Font("Verdana", 12F)
        ucButton8.Location = New Point(0, 0)
        ucButton8.Margin = New Padding(5, 4, 5, 4)
        ucButton8.Name = "ucButton8"
        ucButton8.Power = 7
        ucButton8.Size = New Size(24, 24)
        ucButton8.TabIndex = 0
        ' 
        ' lorvitroSceneLEDH
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(ucButton1)
        Controls.Add(ucButton2)
        Controls.Add(ucButton3)
        Controls.Add(ucButton4)
        Controls.Add(ucButton5)
        Controls.Add(ucButton6)
        Controls.Add(ucButton7)
        Controls.Add(ucButton8)
        Name = "lorvitroSceneLEDH"
        Size = New Size(192, 24)
        ResumeLayout(False)
    End Sub

    Friend WithEvents ucButton8 As ucButton
    Friend WithEvents ucButton7 As ucButton
    Friend WithEvents ucButton6 As ucButton
    Friend WithEvents ucButton5 As ucButton
    Friend WithEvents ucButton4 As ucButton
    Friend WithEvents ucButton3 As ucButton
    Friend WithEvents ucButton2 As ucButton
    Friend WithEvents ucButton1 As ucButton

End Class
