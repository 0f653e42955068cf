<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucILDA
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblilda = New System.Windows.Forms.Label()
        Me.lblframe = New System.Windows.Forms.Label()
        Me.rbanimate = New System.Windows.Forms.RadioButton()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.DimGray
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(3, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(313, 286)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Timer1
        '
        '
        'lblilda
        '
        Me.lblilda.AutoSize = True
        Me.lblilda.Location = New System.Drawing.Point(2, 292)
        Me.lblilda.Name = "lblilda"
        Me.lblilda.Size = New System.Drawing.Size(41, 15)
        Me.lblilda.TabIndex = 0
        Me.lblilda.Text = "Label1"
        '
        'lblframe
        '
        Me.lblframe.AutoSize = True
        Me.lblframe.Location = New System.Drawing.Point(2, 312)
        Me.lblframe.Name = "lblframe"
        Me.lblframe.Size = New System.Drawing.Size(41, 15)
        Me.lblframe.TabIndex = 2
        Me.lblframe.Text = "Label1"
        '
        'rbanimate
        '
        Me.rbanimate.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbanimate.AutoCheck = False
        Me.rbanimate.AutoSize = True
        Me.rbanimate.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbanimate.Location = New System.Drawing.Point(253, 310)
        Me.rbanimate.Name = "rbanimate"
        Me.rbanimate.Size = New System.Drawing.Size(43, 19)
        Me.rbanimate.TabIndex = 1
        Me.rbanimate.TabStop = True
        Me.rbanimate.Text = "Animate"
        Me.rbanimate.UseVisualStyleBackColor = True
        '
        'ucILDA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.rbanimate)
        Me.Controls.Add(Me.lblframe)
        Me.Controls.Add(Me.lblilda)
        Me.Controls.Add(Me.PictureBox1)
        Me.MaximumSize = New System.Drawing.Size(320, 330)
        Me.MinimumSize = New System.Drawing.Size(320, 330)
        Me.Name = "ucILDA"
        Me.Size = New System.Drawing.Size(318, 328)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
