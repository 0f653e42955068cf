<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSetList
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
        LabelTitle = New Label()
        tbTitle = New TextBox()
        Buttonv = New Button()
        Buttons = New Button()
        dgvSongs = New DataGridView()
        GroupBox1 = New GroupBox()
        ButtonEnd = New Button()
        Btnsaveas = New Button()
        btnSaveXML = New Button()
        Buttonhelp = New Button()
        CType(dgvSongs, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox1.SuspendLayout()
        SuspendLayout()
        ' 
        ' LabelTitle
        ' 
        LabelTitle.AutoSize = True
        LabelTitle.Location = New Point(16, 8)
        LabelTitle.Name = "LabelTitle"
        LabelTitle.Size = New Size(30, 15)
        LabelTitle.TabIndex = 0
        LabelTitle.Text = "Title"
        ' 
        ' tbTitle
        ' 
        tbTitle.Location = New Point(16, 26)
        tbTitle.Name = "tbTitle"
        tbTitle.Size = New Size(209, 23)
        tbTitle.TabIndex = 2
        tbTitle.Text = "Title"
        ' 
        ' Buttonv
        ' 
        Buttonv.Location = New Point(618, 12)
        Buttonv.Name = "Buttonv"
        Buttonv.Size = New Size(21, 23)
        Buttonv.TabIndex = 1
        Buttonv.Text = "v"
        Buttonv.UseVisualStyleBackColor = True
        ' 
        ' Buttons
        ' 
        Buttons.Location = New Point(618, 36)
        Buttons.Name = "Buttons"
        Buttons.Size = New Size(21, 23)
        Buttons.TabIndex = 3
        Buttons.Text = "s"
        Buttons.UseVisualStyleBackColor = True
        ' 
        ' dgvSongs
        ' 
        dgvSongs.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvSongs.Location = New Point(16, 57)
        dgvSongs.Name = "dgvSongs"
        dgvSongs.Size = New Size(356, 354)
        dgvSongs.TabIndex = 4
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(ButtonEnd)
        GroupBox1.Controls.Add(Btnsaveas)
        GroupBox1.Controls.Add(btnSaveXML)
        GroupBox1.Controls.Add(Buttonhelp)
        GroupBox1.Location = New Point(335, 429)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(312, 44)
        GroupBox1.TabIndex = 5
        GroupBox1.TabStop = False
        ' 
        ' ButtonEnd
        ' 
        ButtonEnd.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonEnd.Location = New Point(261, 16)
        ButtonEnd.Name = "ButtonEnd"
        ButtonEnd.Size = New Size(43, 22)
        ButtonEnd.TabIndex = 3
        ButtonEnd.Text = "End"
        ButtonEnd.UseVisualStyleBackColor = True
        ' 
        ' Btnsaveas
        ' 
        Btnsaveas.Font = New Font("Microsoft Sans Serif", 6F)
        Btnsaveas.Location = New Point(176, 16)
        Btnsaveas.Name = "Btnsaveas"
        Btnsaveas.Size = New Size(43, 22)
        Btnsaveas.TabIndex = 2
        Btnsaveas.Text = "Save As"
        Btnsaveas.UseVisualStyleBackColor = True
        ' 
        ' btnSaveXML
        ' 
        btnSaveXML.Font = New Font("Microsoft Sans Serif", 6F)
        btnSaveXML.Location = New Point(91, 16)
        btnSaveXML.Name = "btnSaveXML"
        btnSaveXML.Size = New Size(43, 22)
        btnSaveXML.TabIndex = 1
        btnSaveXML.Text = "Save"
        btnSaveXML.UseVisualStyleBackColor = True
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonhelp.Location = New Point(6, 16)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(43, 22)
        Buttonhelp.TabIndex = 0
        Buttonhelp.Text = "Help"
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' frmSetList
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(654, 481)
        ControlBox = False
        Controls.Add(GroupBox1)
        Controls.Add(dgvSongs)
        Controls.Add(Buttonv)
        Controls.Add(Buttons)
        Controls.Add(LabelTitle)
        Controls.Add(tbTitle)
        MaximumSize = New Size(670, 520)
        MinimumSize = New Size(670, 520)
        Name = "frmSetList"
        Text = "frmSetList"
        CType(dgvSongs, ComponentModel.ISupportInitialize).EndInit()
        GroupBox1.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents btnSaveXML As Button
End Class
