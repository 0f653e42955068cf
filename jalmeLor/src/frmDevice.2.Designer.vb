<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmdevice
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.dgvChannels = New System.Windows.Forms.DataGridView()
        Me.txtDescriptionDetail = New System.Windows.Forms.TextBox()
        Me.LabelType = New System.Windows.Forms.Label()
        Me.LabelAddress = New System.Windows.Forms.Label()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.txttype = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxfile = New System.Windows.Forms.TextBox()
        Me.gbsd = New System.Windows.Forms.GroupBox()
        Me.tbfilech = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbfolderch = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbildaval = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbildach = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnmap = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Buttonend = New System.Windows.Forms.Button()
        Me.Buttonsaveas = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        CType(Me.dgvChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbsd.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(355, 5)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(49, 23)
        Me.txtAddress.TabIndex = 5
        Me.txtAddress.Text = "Address"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(46, 5)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(136, 23)
        Me.txtName.TabIndex = 1
        Me.txtName.Text = "Name"
        '
        'dgvChannels
        '
        Me.dgvChannels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvChannels.Location = New System.Drawing.Point(7, 72)
        Me.dgvChannels.Name = "dgvChannels"
        Me.dgvChannels.Size = New System.Drawing.Size(790, 397)
        Me.dgvChannels.TabIndex = 10
        '
        'txtDescriptionDetail
        '
        Me.txtDescriptionDetail.AcceptsReturn = True
        Me.txtDescriptionDetail.Location = New System.Drawing.Point(7, 475)
        Me.txtDescriptionDetail.Multiline = True
        Me.txtDescriptionDetail.Name = "txtDescriptionDetail"
        Me.txtDescriptionDetail.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescriptionDetail.Size = New System.Drawing.Size(795, 71)
        Me.txtDescriptionDetail.TabIndex = 11
        Me.txtDescriptionDetail.Text = "DescriptionDetail"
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
        'TextBoxfile
        '
        Me.TextBoxfile.Location = New System.Drawing.Point(32, 33)
        Me.TextBoxfile.Name = "TextBoxfile"
        Me.TextBoxfile.Size = New System.Drawing.Size(372, 23)
        Me.TextBoxfile.TabIndex = 8
        Me.TextBoxfile.Text = "File"
        '
        'gbsd
        '
        Me.gbsd.Controls.Add(Me.tbfilech)
        Me.gbsd.Controls.Add(Me.Label5)
        Me.gbsd.Controls.Add(Me.tbfolderch)
        Me.gbsd.Controls.Add(Me.Label4)
        Me.gbsd.Controls.Add(Me.tbildaval)
        Me.gbsd.Controls.Add(Me.Label3)
        Me.gbsd.Controls.Add(Me.tbildach)
        Me.gbsd.Controls.Add(Me.Label2)
        Me.gbsd.Location = New System.Drawing.Point(484, 5)
        Me.gbsd.Name = "gbsd"
        Me.gbsd.Size = New System.Drawing.Size(313, 61)
        Me.gbsd.TabIndex = 9
        Me.gbsd.TabStop = False
        Me.gbsd.Text = "SD Config"
        Me.gbsd.Visible = False
        '
        'tbfilech
        '
        Me.tbfilech.Location = New System.Drawing.Point(246, 32)
        Me.tbfilech.Name = "tbfilech"
        Me.tbfilech.Size = New System.Drawing.Size(58, 23)
        Me.tbfilech.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(246, 17)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(43, 15)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "File Ch"
        '
        'tbfolderch
        '
        Me.tbfolderch.Location = New System.Drawing.Point(182, 32)
        Me.tbfolderch.Name = "tbfolderch"
        Me.tbfolderch.Size = New System.Drawing.Size(58, 23)
        Me.tbfolderch.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(182, 17)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(58, 15)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Folder Ch"
        '
        'tbildaval
        '
        Me.tbildaval.Location = New System.Drawing.Point(96, 32)
        Me.tbildaval.Name = "tbildaval"
        Me.tbildaval.Size = New System.Drawing.Size(83, 23)
        Me.tbildaval.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(96, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 15)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "ILDA Mode Val"
        '
        'tbildach
        '
        Me.tbildach.Location = New System.Drawing.Point(6, 32)
        Me.tbildach.Name = "tbildach"
        Me.tbildach.Size = New System.Drawing.Size(83, 23)
        Me.tbildach.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "ILDA Mode Ch"
        '
        'btnmap
        '
        Me.btnmap.Location = New System.Drawing.Point(423, 7)
        Me.btnmap.Name = "btnmap"
        Me.btnmap.Size = New System.Drawing.Size(40, 30)
        Me.btnmap.TabIndex = 6
        Me.btnmap.Text = "Map"
        Me.btnmap.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Buttonend)
        Me.GroupBox1.Controls.Add(Me.Buttonsaveas)
        Me.GroupBox1.Controls.Add(Me.btnSave)
        Me.GroupBox1.Controls.Add(Me.ButtonHelp)
        Me.GroupBox1.Location = New System.Drawing.Point(500, 552)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(287, 41)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        '
        'Buttonend
        '
        Me.Buttonend.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonend.Location = New System.Drawing.Point(238, 11)
        Me.Buttonend.Name = "Buttonend"
        Me.Buttonend.Size = New System.Drawing.Size(42, 26)
        Me.Buttonend.TabIndex = 16
        Me.Buttonend.Text = "End"
        Me.Buttonend.UseVisualStyleBackColor = True
        '
        'Buttonsaveas
        '
        Me.Buttonsaveas.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonsaveas.Location = New System.Drawing.Point(161, 11)
        Me.Buttonsaveas.Name = "Buttonsaveas"
        Me.Buttonsaveas.Size = New System.Drawing.Size(42, 26)
        Me.Buttonsaveas.TabIndex = 15
        Me.Buttonsaveas.Text = "Save As"
        Me.Buttonsaveas.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnSave.Location = New System.Drawing.Point(84, 11)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(42, 26)
        Me.btnSave.TabIndex = 14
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
        Me.ButtonHelp.TabIndex = 13
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'frmdevice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(799, 601)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnmap)
        Me.Controls.Add(Me.gbsd)
        Me.Controls.Add(Me.TextBoxfile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txttype)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.LabelAddress)
        Me.Controls.Add(Me.LabelType)
        Me.Controls.Add(Me.txtDescriptionDetail)
        Me.Controls.Add(Me.dgvChannels)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.txtAddress)
        Me.MaximumSize = New System.Drawing.Size(815, 640)
        Me.MinimumSize = New System.Drawing.Size(815, 640)
        Me.Name = "frmdevice"
        Me.Text = "Device Editor"
        CType(Me.dgvChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbsd.ResumeLayout(False)
        Me.gbsd.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtAddress As TextBox
    Friend WithEvents txtName As TextBox
    Friend WithEvents txtDescriptionDetail As TextBox
    Friend WithEvents TextBoxfile As TextBox
    Friend WithEvents gbsd As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents tbfilech As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents tbfolderch As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents tbildaval As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents tbildach As TextBox
    Friend WithEvents btnmap As Button
    Friend WithEvents Buttonsaveas As Button
End Class
