<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetList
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
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.tbTitle = New System.Windows.Forms.TextBox()
        Me.Buttonv = New System.Windows.Forms.Button()
        Me.Buttons = New System.Windows.Forms.Button()
        Me.dgvSongs = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ButtonEnd = New System.Windows.Forms.Button()
        Me.Btnsaveas = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.Buttonhelp = New System.Windows.Forms.Button()
        CType(Me.dgvSongs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Location = New System.Drawing.Point(16, 8)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(30, 15)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "Title"
        '
        'tbTitle
        '
        Me.tbTitle.Location = New System.Drawing.Point(16, 26)
        Me.tbTitle.Name = "tbTitle"
        Me.tbTitle.Size = New System.Drawing.Size(209, 23)
        Me.tbTitle.TabIndex = 2
        Me.tbTitle.Text = "Title"
        '
        'Buttonv
        '
        Me.Buttonv.Location = New System.Drawing.Point(618, 12)
        Me.Buttonv.Name = "Buttonv"
        Me.Buttonv.Size = New System.Drawing.Size(21, 23)
        Me.Buttonv.TabIndex = 1
        Me.Buttonv.Text = "v"
        Me.Buttonv.UseVisualStyleBackColor = True
        '
        'Buttons
        '
        Me.Buttons.Location = New System.Drawing.Point(618, 36)
        Me.Buttons.Name = "Buttons"
        Me.Buttons.Size = New System.Drawing.Size(21, 23)
        Me.Buttons.TabIndex = 3
        Me.Buttons.Text = "s"
        Me.Buttons.UseVisualStyleBackColor = True
        '
        'dgvSongs
        '
        Me.dgvSongs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSongs.Location = New System.Drawing.Point(16, 57)
        Me.dgvSongs.Name = "dgvSongs"
        Me.dgvSongs.Size = New System.Drawing.Size(356, 354)
        Me.dgvSongs.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ButtonEnd)
        Me.GroupBox1.Controls.Add(Me.Btnsaveas)
        Me.GroupBox1.Controls.Add(Me.btnSave)
        Me.GroupBox1.Controls.Add(Me.Buttonhelp)
        Me.GroupBox1.Location = New System.Drawing.Point(335, 429)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(312, 44)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        'ButtonEnd
        '
        Me.ButtonEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonEnd.Location = New System.Drawing.Point(261, 16)
        Me.ButtonEnd.Name = "ButtonEnd"
        Me.ButtonEnd.Size = New System.Drawing.Size(43, 22)
        Me.ButtonEnd.TabIndex = 3
        Me.ButtonEnd.Text = "End"
        Me.ButtonEnd.UseVisualStyleBackColor = True
        '
        'Btnsaveas
        '
        Me.Btnsaveas.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Btnsaveas.Location = New System.Drawing.Point(176, 16)
        Me.Btnsaveas.Name = "Btnsaveas"
        Me.Btnsaveas.Size = New System.Drawing.Size(43, 22)
        Me.Btnsaveas.TabIndex = 2
        Me.Btnsaveas.Text = "Save As"
        Me.Btnsaveas.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnSave.Location = New System.Drawing.Point(91, 16)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(43, 22)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Buttonhelp
        '
        Me.Buttonhelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonhelp.Location = New System.Drawing.Point(6, 16)
        Me.Buttonhelp.Name = "Buttonhelp"
        Me.Buttonhelp.Size = New System.Drawing.Size(43, 22)
        Me.Buttonhelp.TabIndex = 0
        Me.Buttonhelp.Text = "Help"
        Me.Buttonhelp.UseVisualStyleBackColor = True
        '
        'frmSetList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(654, 481)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.dgvSongs)
        Me.Controls.Add(Me.Buttonv)
        Me.Controls.Add(Me.Buttons)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.tbTitle)
        Me.MaximumSize = New System.Drawing.Size(670, 520)
        Me.MinimumSize = New System.Drawing.Size(670, 520)
        Me.Name = "frmSetList"
        Me.Text = "frmSetList"
        CType(Me.dgvSongs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelTitle As Label
    Friend WithEvents tbTitle As TextBox
    Friend WithEvents Buttonv As Button
    Friend WithEvents Buttons As Button
    Friend WithEvents dgvSongs As DataGridView
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ButtonEnd As Button
    Friend WithEvents Btnsaveas As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents Buttonhelp As Button
End Class
