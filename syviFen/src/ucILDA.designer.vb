<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucILDA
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
        components = New ComponentModel.Container()
        PictureBox1 = New PictureBox()
        Timer1 = New Timer(components)
        lblilda = New Label()
        lblframe = New Label()
        rbanimate = New RadioButton()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' PictureBox1
        ' 
        PictureBox1.BackColor = Color.DimGray
        PictureBox1.BorderStyle = BorderStyle.FixedSingle
        PictureBox1.Location = New Point(3, 2)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(313, 286)
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox1.TabIndex = 0
        PictureBox1.TabStop = False
        ' 
        ' lblilda
        ' 
        lblilda.AutoSize = True
        lblilda.Location = New Point(2, 292)
        lblilda.Name = "lblilda"
        lblilda.Size = New Size(41, 15)
        lblilda.TabIndex = 0
        lblilda.Text = "Label1"
        ' 
        ' lblframe
        ' 
        lblframe.AutoSize = True
        lblframe.Location = New Point(2, 312)
        lblframe.Name = "lblframe"
        lblframe.Size = New Size(41, 15)
        lblframe.TabIndex = 2
        lblframe.Text = "Label1"
        ' 
        ' rbanimate
        ' 
        rbanimate.Appearance = Appearance.Button
        rbanimate.AutoCheck = False
        rbanimate.AutoSize = True
        rbanimate.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        rbanimate.Location = New Point(253, 310)
        rbanimate.Name = "rbanimate"
        rbanimate.Size = New Size(43, 19)
        rbanimate.TabIndex = 1
        rbanimate.TabStop = True
        rbanimate.Text = "Animate"
        rbanimate.UseVisualStyleBackColor = True
        ' 
        ' ucILDA
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BorderStyle = BorderStyle.FixedSingle
        Controls.Add(rbanimate)
        Controls.Add(lblframe)
        Controls.Add(lblilda)
        Controls.Add(PictureBox1)
        MaximumSize = New Size(320, 330)
        MinimumSize = New Size(320, 330)
        Name = "ucILDA"
        Size = New Size(318, 328)
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents lblilda As Label
    Friend WithEvents lblframe As Label
    Friend WithEvents rbanimate As RadioButton
End Class
