<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmdevice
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
        Me.tbAddress = New System.Windows.Forms.TextBox()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.dgvChannels = New System.Windows.Forms.DataGridView()
        Me.LabelType = New System.Windows.Forms.Label()
        Me.LabelAddress = New System.Windows.Forms.Label()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.txttype = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbfile = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Buttonend = New System.Windows.Forms.Button()
        Me.btnsaveas = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        CType(Me.dgvChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbAddress
        '
        Me.tbAddress.Location = New System.Drawing.Point(355, 5)
        Me.tbAddress.Name = "tbAddress"
        Me.tbAddress.Size = New System.Drawing.Size(49, 23)
        Me.tbAddress.TabIndex = 5
        Me.tbAddress.Tag = "cte"
        Me.tbAddress.Text = "Address"
        '
        'tbName
        '
        Me.tbName.Location = New System.Drawing.Point(46, 5)
        Me.tbName.Name = "tbName"
        Me.tbName.ReadOnly = True
        Me.tbName.Size = New System.Drawing.Size(136, 23)
        Me.tbName.TabIndex = 1
        Me.tbName.Text = "Name"
        '
        'dgvChannels
        '
        Me.dgvChannels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvChannels.Location = New System.Drawing.Point(7, 72)
        Me.dgvChannels.Name = "dgvChannels"
        Me.dgvChannels.Size = New System.Drawing.Size(790, 397)
        Me.dgvChannels.TabIndex = 9
        '
        'LabelType
        '
        Me.LabelType.AutoSize = True
        Me.LabelType.Location = New System.Drawing.Point(181, 9)
        Me.LabelType.Name = "LabelType"
        Me.LabelType.Size = New System.Drawing.Size(32, 15)
        Me.LabelType.TabIndex = 2
        Me.LabelType.Text = "Type"
        '
        'LabelAddress
        '
        Me.LabelAddress.AutoSize = True
        Me.LabelAddress.Location = New System.Drawing.Point(306, 9)
        Me.LabelAddress.Name = "LabelAddress"
        Me.LabelAddress.Size = New System.Drawing.Size(49, 15)
        Me.LabelAddress.TabIndex = 4
        Me.LabelAddress.Text = "Address"
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Location = New System.Drawing.Point(7, 9)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(39, 15)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "Name"
        '
        'txttype
        '
        Me.txttype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.txttype.FormattingEnabled = True
        Me.txttype.Location = New System.Drawing.Point(219, 5)
        Me.txttype.Name = "txttype"
        Me.txttype.Size = New System.Drawing.Size(81, 23)
        Me.txttype.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 15)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "File"
        '
        'tbfile
        '
        Me.tbfile.Location = New System.Drawing.Point(32, 33)
        Me.tbfile.Name = "tbfile"
        Me.tbfile.ReadOnly = True
        Me.tbfile.Size = New System.Drawing.Size(372, 23)
        Me.tbfile.TabIndex = 8
        Me.tbfile.Text = "File"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Buttonend)
        Me.GroupBox1.Controls.Add(Me.btnsaveas)
        Me.GroupBox1.Controls.Add(Me.btnSave)
        Me.GroupBox1.Controls.Add(Me.ButtonHelp)
        Me.GroupBox1.Location = New System.Drawing.Point(219, 475)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(287, 41)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        '
        'Buttonend
        '
        Me.Buttonend.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonend.Location = New System.Drawing.Point(238, 11)
        Me.Buttonend.Name = "Buttonend"
        Me.Buttonend.Size = New System.Drawing.Size(42, 26)
        Me.Buttonend.TabIndex = 3
        Me.Buttonend.Text = "End"
        Me.Buttonend.UseVisualStyleBackColor = True
        '
        'btnsaveas
        '
        Me.btnsaveas.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnsaveas.Location = New System.Drawing.Point(161, 11)
        Me.btnsaveas.Name = "btnsaveas"
        Me.btnsaveas.Size = New System.Drawing.Size(42, 26)
        Me.btnsaveas.TabIndex = 2
        Me.btnsaveas.Text = "Save As"
        Me.btnsaveas.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnSave.Location = New System.Drawing.Point(84, 11)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(42, 26)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonHelp.Location = New System.Drawing.Point(7, 11)
        Me.ButtonHelp.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(42, 26)
        Me.ButtonHelp.TabIndex = 0
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'frmdevice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(799, 521)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.tbfile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txttype)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.LabelAddress)
        Me.Controls.Add(Me.LabelType)
        Me.Controls.Add(Me.dgvChannels)
        Me.Controls.Add(Me.tbName)
        Me.Controls.Add(Me.tbAddress)
        Me.MaximumSize = New System.Drawing.Size(815, 560)
        Me.MinimumSize = New System.Drawing.Size(815, 560)
        Me.Name = "frmdevice"
        Me.Text = "Device Editor"
        CType(Me.dgvChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tbAddress As TextBox
    Friend WithEvents tbName As TextBox
    Friend WithEvents dgvChannels As DataGridView
    Friend WithEvents LabelType As Label
    Friend WithEvents LabelAddress As Label
    Friend WithEvents LabelTitle As Label
    Friend WithEvents txttype As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents tbfile As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Buttonend As Button
    Friend WithEvents btnsaveas As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents ButtonHelp As Button
End Class
