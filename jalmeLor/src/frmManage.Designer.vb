<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManage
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
        GroupBox1 = New GroupBox()
        btngenerate = New Button()
        Buttonclose = New Button()
        tbregistered = New TextBox()
        Label5 = New Label()
        tbprodser = New TextBox()
        Label2 = New Label()
        tbWinser = New TextBox()
        Label1 = New Label()
        tbpro = New TextBox()
        lblpro = New Label()
        GroupBox1.SuspendLayout()
        SuspendLayout()
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(btngenerate)
        GroupBox1.Controls.Add(Buttonclose)
        GroupBox1.Location = New Point(91, 104)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(195, 45)
        GroupBox1.TabIndex = 8
        GroupBox1.TabStop = False
        ' 
        ' btngenerate
        ' 
        btngenerate.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        btngenerate.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        btngenerate.Location = New Point(1, 16)
        btngenerate.Name = "btngenerate"
        btngenerate.Size = New Size(43, 22)
        btngenerate.TabIndex = 0
        btngenerate.Text = "generate"
        btngenerate.UseVisualStyleBackColor = True
        ' 
        ' Buttonclose
        ' 
        Buttonclose.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Buttonclose.Location = New Point(134, 16)
        Buttonclose.Name = "Buttonclose"
        Buttonclose.Size = New Size(41, 21)
        Buttonclose.TabIndex = 1
        Buttonclose.Text = "end"
        Buttonclose.UseVisualStyleBackColor = True
        ' 
        ' tbregistered
        ' 
        tbregistered.Location = New Point(153, 57)
        tbregistered.Name = "tbregistered"
        tbregistered.Size = New Size(292, 23)
        tbregistered.TabIndex = 5
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(12, 61)
        Label5.Name = "Label5"
        Label5.Size = New Size(62, 15)
        Label5.TabIndex = 4
        Label5.Text = "Registered"
        ' 
        ' tbprodser
        ' 
        tbprodser.Location = New Point(153, 28)
        tbprodser.Name = "tbprodser"
        tbprodser.Size = New Size(292, 23)
        tbprodser.TabIndex = 3
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(12, 32)
        Label2.Name = "Label2"
        Label2.Size = New Size(127, 15)
        Label2.TabIndex = 2
        Label2.Text = "Product Serial Number"
        ' 
        ' tbWinser
        ' 
        tbWinser.Location = New Point(153, 5)
        tbWinser.Name = "tbWinser"
        tbWinser.Size = New Size(292, 23)
        tbWinser.TabIndex = 1
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(12, 9)
        Label1.Name = "Label1"
        Label1.Size = New Size(134, 15)
        Label1.TabIndex = 0
        Label1.Text = "Windows Serial Number"
        ' 
        ' tbpro
        ' 
        tbpro.Location = New Point(153, 85)
        tbpro.Name = "tbpro"
        tbpro.Size = New Size(292, 23)
        tbpro.TabIndex = 7
        ' 
        ' lblpro
        ' 
        lblpro.AutoSize = True
        lblpro.Location = New Point(12, 89)
        lblpro.Name = "lblpro"
        lblpro.Size = New Size(71, 15)
        lblpro.TabIndex = 6
        lblpro.Text = "Professional"
        ' 
        ' frmManage
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(450, 161)
        Controls.Add(tbpro)
        Controls.Add(lblpro)
        Controls.Add(GroupBox1)
        Controls.Add(tbregistered)
        Controls.Add(Label5)
        Controls.Add(tbprodser)
        Controls.Add(Label2)
        Controls.Add(tbWinser)
        Controls.Add(Label1)
        Name = "frmManage"
        Text = "frmManage"
        GroupBox1.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btngenerate As Button
    Friend WithEvents Buttonclose As Button
    Friend WithEvents tbregistered As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents tbprodser As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents tbWinser As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents tbpro As TextBox
    Friend WithEvents lblpro As Label
End Class
