<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucSplash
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSplash))
        ProgressBar = New ProgressBar()
        PictureBox1 = New PictureBox()
        lbllictype = New Label()
        lbllicensenumber = New Label()
        lblproductname = New Label()
        lblversion = New Label()
        lblsernum = New Label()
        lblcopyright = New Label()
        lblcomment = New Label()
        lblbuild = New Label()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' ProgressBar
        ' 
        ProgressBar.Location = New Point(0, 0)
        ProgressBar.Name = "ProgressBar"
        ProgressBar.Size = New Size(479, 24)
        ProgressBar.TabIndex = 0
        ' 
        ' PictureBox1
        ' 
        PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), Image)
        PictureBox1.Location = New Point(3, 30)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(474, 515)
        PictureBox1.SizeMode = PictureBoxSizeMode.CenterImage
        PictureBox1.TabIndex = 3
        PictureBox1.TabStop = False
        ' 
        ' lbllictype
        ' 
        lbllictype.AutoSize = True
        lbllictype.BackColor = Color.Transparent
        lbllictype.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold)
        lbllictype.ForeColor = Color.White
        lbllictype.Location = New Point(181, 237)
        lbllictype.Name = "lbllictype"
        lbllictype.Size = New Size(49, 17)
        lbllictype.TabIndex = 1
        lbllictype.Text = "lictype"
        ' 
        ' lbllicensenumber
        ' 
        lbllicensenumber.AutoSize = True
        lbllicensenumber.BackColor = Color.Transparent
        lbllicensenumber.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold)
        lbllicensenumber.ForeColor = Color.White
        lbllicensenumber.Location = New Point(181, 258)
        lbllicensenumber.Name = "lbllicensenumber"
        lbllicensenumber.Size = New Size(70, 17)
        lbllicensenumber.TabIndex = 2
        lbllicensenumber.Text = "licnumber"
        ' 
        ' lblproductname
        ' 
        lblproductname.AutoSize = True
        lblproductname.BackColor = Color.Transparent
        lblproductname.Font = New Font("Segoe UI", 14.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblproductname.ForeColor = Color.White
        lblproductname.Location = New Point(181, 102)
        lblproductname.Name = "lblproductname"
        lblproductname.Size = New Size(152, 25)
        lblproductname.TabIndex = 3
        lblproductname.Text = "licproductname"
        ' 
        ' lblversion
        ' 
        lblversion.AutoSize = True
        lblversion.BackColor = Color.Transparent
        lblversion.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold)
        lblversion.ForeColor = Color.White
        lblversion.Location = New Point(181, 279)
        lblversion.Name = "lblversion"
        lblversion.Size = New Size(53, 17)
        lblversion.TabIndex = 4
        lblversion.Text = "version"
        ' 
        ' lblsernum
        ' 
        lblsernum.AutoSize = True
        lblsernum.BackColor = Color.Transparent
        lblsernum.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold)
        lblsernum.ForeColor = Color.White
        lblsernum.Location = New Point(181, 304)
        lblsernum.Name = "lblsernum"
        lblsernum.Size = New Size(54, 17)
        lblsernum.TabIndex = 5
        lblsernum.Text = "sernum"
        ' 
        ' lblcopyright
        ' 
        lblcopyright.AutoSize = True
        lblcopyright.BackColor = Color.Transparent
        lblcopyright.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblcopyright.ForeColor = Color.White
        lblcopyright.Location = New Point(98, 494)
        lblcopyright.Name = "lblcopyright"
        lblcopyright.Size = New Size(57, 13)
        lblcopyright.TabIndex = 6
        lblcopyright.Text = "copyright"
        ' 
        ' lblcomment
        ' 
        lblcomment.AutoSize = True
        lblcomment.BackColor = Color.Transparent
        lblcomment.Font = New Font("Segoe UI", 9.75F, FontStyle.Bold)
        lblcomment.ForeColor = Color.White
        lblcomment.Location = New Point(181, 157)
        lblcomment.Name = "lblcomment"
        lblcomment.Size = New Size(66, 17)
        lblcomment.TabIndex = 7
        lblcomment.Text = "comment"
        ' 
        ' lblbuild
        ' 
        lblbuild.AutoSize = True
        lblbuild.BackColor = Color.Transparent
        lblbuild.Font = New Font("Segoe UI", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblbuild.ForeColor = Color.White
        lblbuild.Location = New Point(98, 466)
        lblbuild.Name = "lblbuild"
        lblbuild.Size = New Size(34, 13)
        lblbuild.TabIndex = 8
        lblbuild.Text = "build"
        ' 
        ' ucSplash
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(lblbuild)
        Controls.Add(lblcomment)
        Controls.Add(lblcopyright)
        Controls.Add(lblsernum)
        Controls.Add(lblversion)
        Controls.Add(lblproductname)
        Controls.Add(lbllicensenumber)
        Controls.Add(lbllictype)
        Controls.Add(PictureBox1)
        Controls.Add(ProgressBar)
        MaximumSize = New Size(480, 548)
        MinimumSize = New Size(480, 548)
        Name = "ucSplash"
        Size = New Size(480, 548)
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents ProgressBar As ProgressBar
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents lbllictype As Label
    Friend WithEvents lbllicensenumber As Label
    Friend WithEvents lblproductname As Label
    Friend WithEvents lblversion As Label
    Friend WithEvents lblsernum As Label
    Friend WithEvents lblcopyright As Label
    Friend WithEvents lblcomment As Label
    Friend WithEvents lblbuild As Label
End Class
