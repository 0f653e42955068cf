<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
        Me.lblSerNum = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblproductname = New System.Windows.Forms.Label()
        Me.lblcomment = New System.Windows.Forms.Label()
        Me.lblCopyRight = New System.Windows.Forms.Label()
        Me.lbllicensenumber = New System.Windows.Forms.Label()
        Me.lbllictype = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblSerNum
        '
        Me.lblSerNum.BackColor = System.Drawing.Color.Transparent
        Me.lblSerNum.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.6!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSerNum.ForeColor = System.Drawing.Color.White
        Me.lblSerNum.Location = New System.Drawing.Point(191, 323)
        Me.lblSerNum.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSerNum.Name = "lblSerNum"
        Me.lblSerNum.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSerNum.Size = New System.Drawing.Size(197, 20)
        Me.lblSerNum.TabIndex = 2
        Me.lblSerNum.Text = "lblsernum"
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.6!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.White
        Me.lblVersion.Location = New System.Drawing.Point(191, 299)
        Me.lblVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(197, 20)
        Me.lblVersion.TabIndex = 1
        Me.lblVersion.Text = "lblversion"
        '
        'lblproductname
        '
        Me.lblproductname.BackColor = System.Drawing.Color.Transparent
        Me.lblproductname.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblproductname.ForeColor = System.Drawing.Color.White
        Me.lblproductname.Location = New System.Drawing.Point(61, 242)
        Me.lblproductname.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblproductname.Name = "lblproductname"
        Me.lblproductname.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblproductname.Size = New System.Drawing.Size(318, 57)
        Me.lblproductname.TabIndex = 0
        Me.lblproductname.Text = "lblproductname"
        '
        'lblcomment
        '
        Me.lblcomment.BackColor = System.Drawing.Color.Transparent
        Me.lblcomment.ForeColor = System.Drawing.Color.White
        Me.lblcomment.Location = New System.Drawing.Point(61, 510)
        Me.lblcomment.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblcomment.Name = "lblcomment"
        Me.lblcomment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblcomment.Size = New System.Drawing.Size(272, 20)
        Me.lblcomment.TabIndex = 6
        Me.lblcomment.Text = "lblcomment"
        '
        'lblCopyRight
        '
        Me.lblCopyRight.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyRight.ForeColor = System.Drawing.Color.White
        Me.lblCopyRight.Location = New System.Drawing.Point(61, 453)
        Me.lblCopyRight.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCopyRight.Name = "lblCopyRight"
        Me.lblCopyRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyRight.Size = New System.Drawing.Size(234, 38)
        Me.lblCopyRight.TabIndex = 5
        Me.lblCopyRight.Text = "lblcopyright"
        Me.lblCopyRight.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbllicensenumber
        '
        Me.lbllicensenumber.AutoSize = True
        Me.lbllicensenumber.BackColor = System.Drawing.Color.Transparent
        Me.lbllicensenumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbllicensenumber.ForeColor = System.Drawing.Color.White
        Me.lbllicensenumber.Location = New System.Drawing.Point(191, 347)
        Me.lbllicensenumber.Name = "lbllicensenumber"
        Me.lbllicensenumber.Size = New System.Drawing.Size(101, 15)
        Me.lbllicensenumber.TabIndex = 3
        Me.lbllicensenumber.Text = "lbllicsencnumber"
        '
        'lbllictype
        '
        Me.lbllictype.AutoSize = True
        Me.lbllictype.BackColor = System.Drawing.Color.Transparent
        Me.lbllictype.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbllictype.ForeColor = System.Drawing.Color.White
        Me.lbllictype.Location = New System.Drawing.Point(191, 366)
        Me.lbllictype.Name = "lbllictype"
        Me.lbllictype.Size = New System.Drawing.Size(54, 15)
        Me.lbllictype.TabIndex = 4
        Me.lbllictype.Text = "lbllictype"
        '
        'frmSplash
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(449, 591)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbllictype)
        Me.Controls.Add(Me.lbllicensenumber)
        Me.Controls.Add(Me.lblcomment)
        Me.Controls.Add(Me.lblCopyRight)
        Me.Controls.Add(Me.lblSerNum)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblproductname)
        Me.Name = "frmSplash"
        Me.Text = "MusicShow loading....."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblSerNum As System.Windows.Forms.Label
    Public WithEvents lblVersion As System.Windows.Forms.Label
    Public WithEvents lblproductname As System.Windows.Forms.Label
    Public WithEvents lblcomment As System.Windows.Forms.Label
    Public WithEvents lblCopyRight As System.Windows.Forms.Label
    Friend WithEvents lbllicensenumber As System.Windows.Forms.Label
    Friend WithEvents lbllictype As System.Windows.Forms.Label

End Class
