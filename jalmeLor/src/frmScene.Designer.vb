<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScene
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
        Me.tbTitle = New System.Windows.Forms.TextBox()
        Me.tbNote = New System.Windows.Forms.TextBox()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.LabelNote = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbfile = New System.Windows.Forms.TextBox()
        Me.Buttons = New System.Windows.Forms.Button()
        Me.Buttonv = New System.Windows.Forms.Button()
        Me.dgvScenes = New System.Windows.Forms.DataGridView()
        Me.lblength = New System.Windows.Forms.Label()
        Me.tblength = New System.Windows.Forms.TextBox()
        Me.gbshow = New System.Windows.Forms.GroupBox()
        Me.cbhelios = New System.Windows.Forms.CheckBox()
        Me.gbc = New System.Windows.Forms.GroupBox()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnSaveAs = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnEnd = New System.Windows.Forms.Button()
        CType(Me.dgvScenes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbshow.SuspendLayout()
        Me.gbc.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbTitle
        '
        Me.tbTitle.Location = New System.Drawing.Point(7, 26)
        Me.tbTitle.Name = "tbTitle"
        Me.tbTitle.ReadOnly = True
        Me.tbTitle.Size = New System.Drawing.Size(209, 23)
        Me.tbTitle.TabIndex = 6
        Me.tbTitle.Text = "Title"
        '
        'tbNote
        '
        Me.tbNote.Location = New System.Drawing.Point(7, 67)
        Me.tbNote.Multiline = True
        Me.tbNote.Name = "tbNote"
        Me.tbNote.Size = New System.Drawing.Size(652, 72)
        Me.tbNote.TabIndex = 10
        Me.tbNote.Text = "Note"
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Location = New System.Drawing.Point(7, 8)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(30, 15)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "Title"
        '
        'LabelNote
        '
        Me.LabelNote.AutoSize = True
        Me.LabelNote.Location = New System.Drawing.Point(7, 52)
        Me.LabelNote.Name = "LabelNote"
        Me.LabelNote.Size = New System.Drawing.Size(33, 15)
        Me.LabelNote.TabIndex = 8
        Me.LabelNote.Text = "Note"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(222, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "File"
        '
        'tbfile
        '
        Me.tbfile.Location = New System.Drawing.Point(225, 28)
        Me.tbfile.Name = "tbfile"
        Me.tbfile.ReadOnly = True
        Me.tbfile.Size = New System.Drawing.Size(319, 23)
        Me.tbfile.TabIndex = 7
        Me.tbfile.Text = "File"
        '
        'Buttons
        '
        Me.Buttons.Location = New System.Drawing.Point(962, 12)
        Me.Buttons.Name = "Buttons"
        Me.Buttons.Size = New System.Drawing.Size(21, 23)
        Me.Buttons.TabIndex = 5
        Me.Buttons.Text = "s"
        Me.Buttons.UseVisualStyleBackColor = True
        '
        'Buttonv
        '
        Me.Buttonv.Location = New System.Drawing.Point(962, 44)
        Me.Buttonv.Name = "Buttonv"
        Me.Buttonv.Size = New System.Drawing.Size(21, 23)
        Me.Buttonv.TabIndex = 9
        Me.Buttonv.Text = "v"
        Me.Buttonv.UseVisualStyleBackColor = True
        '
        'dgvScenes
        '
        Me.dgvScenes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvScenes.Location = New System.Drawing.Point(7, 144)
        Me.dgvScenes.Name = "dgvScenes"
        Me.dgvScenes.Size = New System.Drawing.Size(320, 308)
        Me.dgvScenes.TabIndex = 11
        '
        'lblength
        '
        Me.lblength.AutoSize = True
        Me.lblength.Location = New System.Drawing.Point(553, 11)
        Me.lblength.Name = "lblength"
        Me.lblength.Size = New System.Drawing.Size(44, 15)
        Me.lblength.TabIndex = 1
        Me.lblength.Text = "Length"
        Me.lblength.Visible = False
        '
        'tblength
        '
        Me.tblength.Location = New System.Drawing.Point(553, 28)
        Me.tblength.Name = "tblength"
        Me.tblength.ReadOnly = True
        Me.tblength.Size = New System.Drawing.Size(106, 23)
        Me.tblength.TabIndex = 3
        Me.tblength.Visible = False
        '
        'gbshow
        '
        Me.gbshow.Controls.Add(Me.cbhelios)
        Me.gbshow.Location = New System.Drawing.Point(666, 101)
        Me.gbshow.Name = "gbshow"
        Me.gbshow.Size = New System.Drawing.Size(290, 99)
        Me.gbshow.TabIndex = 12
        Me.gbshow.TabStop = False
        Me.gbshow.Text = "Helios Support"
        Me.gbshow.Visible = False
        '
        'cbhelios
        '
        Me.cbhelios.AutoSize = True
        Me.cbhelios.Location = New System.Drawing.Point(6, 22)
        Me.cbhelios.Name = "cbhelios"
        Me.cbhelios.Size = New System.Drawing.Size(68, 19)
        Me.cbhelios.TabIndex = 0
        Me.cbhelios.Text = "Enabled"
        Me.cbhelios.UseVisualStyleBackColor = True
        '
        'gbc
        '
        Me.gbc.Controls.Add(Me.btnHelp)
        Me.gbc.Controls.Add(Me.btnSaveAs)
        Me.gbc.Controls.Add(Me.btnSave)
        Me.gbc.Controls.Add(Me.btnEnd)
        Me.gbc.Location = New System.Drawing.Point(740, 451)
        Me.gbc.Name = "gbc"
        Me.gbc.Size = New System.Drawing.Size(243, 48)
        Me.gbc.TabIndex = 13
        Me.gbc.TabStop = False
        '
        'btnHelp
        '
        Me.btnHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnHelp.Location = New System.Drawing.Point(6, 18)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(43, 22)
        Me.btnHelp.TabIndex = 0
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnSaveAs
        '
        Me.btnSaveAs.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnSaveAs.Location = New System.Drawing.Point(68, 18)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.Size = New System.Drawing.Size(43, 22)
        Me.btnSaveAs.TabIndex = 1
        Me.btnSaveAs.Text = "Save As"
        Me.btnSaveAs.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnSave.Location = New System.Drawing.Point(128, 18)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(43, 22)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnEnd
        '
        Me.btnEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnEnd.Location = New System.Drawing.Point(187, 18)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(43, 22)
        Me.btnEnd.TabIndex = 3
        Me.btnEnd.Text = "End"
        Me.btnEnd.UseVisualStyleBackColor = True
        '
        'frmScene
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(994, 511)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbc)
        Me.Controls.Add(Me.gbshow)
        Me.Controls.Add(Me.tblength)
        Me.Controls.Add(Me.lblength)
        Me.Controls.Add(Me.dgvScenes)
        Me.Controls.Add(Me.Buttonv)
        Me.Controls.Add(Me.Buttons)
        Me.Controls.Add(Me.tbfile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelNote)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.tbNote)
        Me.Controls.Add(Me.tbTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximumSize = New System.Drawing.Size(1010, 550)
        Me.MinimumSize = New System.Drawing.Size(1010, 550)
        Me.Name = "frmScene"
        Me.Text = "Song Editor"
        CType(Me.dgvScenes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbshow.ResumeLayout(False)
        Me.gbshow.PerformLayout()
        Me.gbc.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbTitle As TextBox
    Friend WithEvents tbNote As TextBox
    Friend WithEvents LabelTitle As Label
    Friend WithEvents LabelNote As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents tbfile As TextBox
    Friend WithEvents Buttons As Button
    Friend WithEvents Buttonv As Button
    Friend WithEvents dgvScenes As DataGridView
    Friend WithEvents lblength As Label
    Friend WithEvents tblength As TextBox
    Friend WithEvents gbshow As GroupBox
    Friend WithEvents cbhelios As CheckBox
    Friend WithEvents gbc As GroupBox
    Friend WithEvents btnHelp As Button
    Friend WithEvents btnSaveAs As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnEnd As Button
End Class
