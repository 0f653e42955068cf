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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        tbTitle = New TextBox()
        tbNote = New TextBox()
        LabelTitle = New Label()
        LabelNote = New Label()
        Label1 = New Label()
        tbfile = New TextBox()
        Buttons = New Button()
        Buttonv = New Button()
        dgvScenes = New DataGridView()
        lblength = New Label()
        tblength = New TextBox()
        gbdmx = New GroupBox()
        tbilda = New TextBox()
        lbilda = New Label()
        tbdmx = New TextBox()
        LabelOpenDMX = New Label()
        tbUniverse = New TextBox()
        LabelUniverseh = New Label()
        gbshow = New GroupBox()
        cbhelios = New CheckBox()
        gbc = New GroupBox()
        Buttonhelp = New Button()
        Buttonsaveas = New Button()
        btnSaveXML = New Button()
        ButtonEnd = New Button()
        CType(dgvScenes, ComponentModel.ISupportInitialize).BeginInit()
        gbdmx.SuspendLayout()
        gbshow.SuspendLayout()
        gbc.SuspendLayout()
        SuspendLayout()
        ' 
        ' tbTitle
        ' 
        tbTitle.Location = New Point(7, 26)
        tbTitle.Name = "tbTitle"
        tbTitle.ReadOnly = True
        tbTitle.Size = New Size(209, 23)
        tbTitle.TabIndex = 6
        tbTitle.Text = "Title"
        ' 
        ' tbNote
        ' 
        tbNote.Location = New Point(7, 67)
        tbNote.Multiline = True
        tbNote.Name = "tbNote"
        tbNote.Size = New Size(652, 72)
        tbNote.TabIndex = 10
        tbNote.Text = "Note"
        ' 
        ' LabelTitle
        ' 
        LabelTitle.AutoSize = True
        LabelTitle.Location = New Point(7, 8)
        LabelTitle.Name = "LabelTitle"
        LabelTitle.Size = New Size(30, 15)
        LabelTitle.TabIndex = 0
        LabelTitle.Text = "Title"
        ' 
        ' LabelNote
        ' 
        LabelNote.AutoSize = True
        LabelNote.Location = New Point(7, 52)
        LabelNote.Name = "LabelNote"
        LabelNote.Size = New Size(33, 15)
        LabelNote.TabIndex = 8
        LabelNote.Text = "Note"
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(222, 12)
        Label1.Name = "Label1"
        Label1.Size = New Size(25, 15)
        Label1.TabIndex = 2
        Label1.Text = "File"
        ' 
        ' tbfile
        ' 
        tbfile.Location = New Point(225, 28)
        tbfile.Name = "tbfile"
        tbfile.ReadOnly = True
        tbfile.Size = New Size(319, 23)
        tbfile.TabIndex = 7
        tbfile.Text = "File"
        ' 
        ' Buttons
        ' 
        Buttons.Location = New Point(962, 12)
        Buttons.Name = "Buttons"
        Buttons.Size = New Size(21, 23)
        Buttons.TabIndex = 5
        Buttons.Text = "s"
        Buttons.UseVisualStyleBackColor = True
        ' 
        ' Buttonv
        ' 
        Buttonv.Location = New Point(962, 44)
        Buttonv.Name = "Buttonv"
        Buttonv.Size = New Size(21, 23)
        Buttonv.TabIndex = 9
        Buttonv.Text = "v"
        Buttonv.UseVisualStyleBackColor = True
        ' 
        ' dgvScenes
        ' 
        dgvScenes.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvScenes.Location = New Point(7, 144)
        dgvScenes.Name = "dgvScenes"
        dgvScenes.Size = New Size(320, 308)
        dgvScenes.TabIndex = 11
        ' 
        ' lblength
        ' 
        lblength.AutoSize = True
        lblength.Location = New Point(553, 11)
        lblength.Name = "lblength"
        lblength.Size = New Size(44, 15)
        lblength.TabIndex = 1
        lblength.Text = "Length"
        lblength.Visible = False
        ' 
        ' tblength
        ' 
        tblength.Location = New Point(553, 28)
        tblength.Name = "tblength"
        tblength.ReadOnly = True
        tblength.Size = New Size(106, 23)
        tblength.TabIndex = 3
        tblength.Visible = False
        ' 
        ' gbdmx
        ' 
        gbdmx.Controls.Add(tbilda)
        gbdmx.Controls.Add(lbilda)
        gbdmx.Controls.Add(tbdmx)
        gbdmx.Controls.Add(LabelOpenDMX)
        gbdmx.Controls.Add(tbUniverse)
        gbdmx.Controls.Add(LabelUniverseh)
        gbdmx.Location = New Point(665, 10)
        gbdmx.Name = "gbdmx"
        gbdmx.Size = New Size(291, 129)
        gbdmx.TabIndex = 4
        gbdmx.TabStop = False
        gbdmx.Text = "DMX Configuration"
        gbdmx.Visible = False
        ' 
        ' tbilda
        ' 
        tbilda.Location = New Point(121, 77)
        tbilda.Name = "tbilda"
        tbilda.ReadOnly = True
        tbilda.Size = New Size(165, 23)
        tbilda.TabIndex = 5
        tbilda.Text = "tbilda"
        ' 
        ' lbilda
        ' 
        lbilda.AutoSize = True
        lbilda.Location = New Point(5, 81)
        lbilda.Name = "lbilda"
        lbilda.Size = New Size(114, 15)
        lbilda.TabIndex = 4
        lbilda.Text = "Default ILDA Device:"
        ' 
        ' tbdmx
        ' 
        tbdmx.Location = New Point(75, 48)
        tbdmx.Name = "tbdmx"
        tbdmx.ReadOnly = True
        tbdmx.Size = New Size(212, 23)
        tbdmx.TabIndex = 3
        tbdmx.Text = "tbdmx"
        ' 
        ' LabelOpenDMX
        ' 
        LabelOpenDMX.AutoSize = True
        LabelOpenDMX.Location = New Point(5, 52)
        LabelOpenDMX.Name = "LabelOpenDMX"
        LabelOpenDMX.Size = New Size(65, 15)
        LabelOpenDMX.TabIndex = 2
        LabelOpenDMX.Text = "OpenDMX:"
        ' 
        ' tbUniverse
        ' 
        tbUniverse.Location = New Point(66, 19)
        tbUniverse.Name = "tbUniverse"
        tbUniverse.ReadOnly = True
        tbUniverse.Size = New Size(221, 23)
        tbUniverse.TabIndex = 1
        tbUniverse.Text = "tbUniverse"
        ' 
        ' LabelUniverseh
        ' 
        LabelUniverseh.AutoSize = True
        LabelUniverseh.Location = New Point(5, 23)
        LabelUniverseh.Name = "LabelUniverseh"
        LabelUniverseh.Size = New Size(55, 15)
        LabelUniverseh.TabIndex = 0
        LabelUniverseh.Text = "Universe:"
        ' 
        ' gbshow
        ' 
        gbshow.Controls.Add(cbhelios)
        gbshow.Location = New Point(667, 149)
        gbshow.Name = "gbshow"
        gbshow.Size = New Size(290, 99)
        gbshow.TabIndex = 12
        gbshow.TabStop = False
        gbshow.Text = "Helios Support"
        gbshow.Visible = False
        ' 
        ' cbhelios
        ' 
        cbhelios.AutoSize = True
        cbhelios.Location = New Point(6, 22)
        cbhelios.Name = "cbhelios"
        cbhelios.Size = New Size(68, 19)
        cbhelios.TabIndex = 0
        cbhelios.Text = "Enabled"
        cbhelios.UseVisualStyleBackColor = True
        ' 
        ' gbc
        ' 
        gbc.Controls.Add(Buttonhelp)
        gbc.Controls.Add(Buttonsaveas)
        gbc.Controls.Add(btnSaveXML)
        gbc.Controls.Add(ButtonEnd)
        gbc.Location = New Point(740, 451)
        gbc.Name = "gbc"
        gbc.Size = New Size(243, 48)
        gbc.TabIndex = 13
        gbc.TabStop = False
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonhelp.Location = New Point(6, 18)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(43, 22)
        Buttonhelp.TabIndex = 0
        Buttonhelp.Text = "Help"
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' Buttonsaveas
        ' 
        Buttonsaveas.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonsaveas.Location = New Point(68, 18)
        Buttonsaveas.Name = "Buttonsaveas"
        Buttonsaveas.Size = New Size(43, 22)
        Buttonsaveas.TabIndex = 1
        Buttonsaveas.Text = "Save As"
        Buttonsaveas.UseVisualStyleBackColor = True
        ' 
        ' btnSaveXML
        ' 
        btnSaveXML.Font = New Font("Microsoft Sans Serif", 6F)
        btnSaveXML.Location = New Point(128, 18)
        btnSaveXML.Name = "btnSaveXML"
        btnSaveXML.Size = New Size(43, 22)
        btnSaveXML.TabIndex = 2
        btnSaveXML.Text = "Save"
        btnSaveXML.UseVisualStyleBackColor = True
        ' 
        ' ButtonEnd
        ' 
        ButtonEnd.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonEnd.Location = New Point(187, 18)
        ButtonEnd.Name = "ButtonEnd"
        ButtonEnd.Size = New Size(43, 22)
        ButtonEnd.TabIndex = 3
        ButtonEnd.Text = "End"
        ButtonEnd.UseVisualStyleBackColor = True
        ' 
        ' frmScene
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(994, 511)
        ControlBox = False
        Controls.Add(gbc)
        Controls.Add(gbshow)
        Controls.Add(gbdmx)
        Controls.Add(tblength)
        Controls.Add(lblength)
        Controls.Add(dgvScenes)
        Controls.Add(Buttonv)
        Controls.Add(Buttons)
        Controls.Add(tbfile)
        Controls.Add(Label1)
        Controls.Add(LabelNote)
        Controls.Add(LabelTitle)
        Controls.Add(tbNote)
        Controls.Add(tbTitle)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximumSize = New Size(1010, 550)
        MinimumSize = New Size(1010, 550)
        Name = "frmScene"
        Text = "Song Editor"
        CType(dgvScenes, ComponentModel.ISupportInitialize).EndInit()
        gbdmx.ResumeLayout(False)
        gbdmx.PerformLayout()
        gbshow.ResumeLayout(False)
        gbshow.PerformLayout()
        gbc.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents gbdmx As GroupBox
    Friend WithEvents LabelUniverseh As Label
    Friend WithEvents tbUniverse As TextBox
    Friend WithEvents tbdmx As TextBox
    Friend WithEvents LabelOpenDMX As Label
    Friend WithEvents lbilda As Label
    Friend WithEvents tbilda As TextBox
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents Buttonsaveas As Button
    Friend WithEvents btnSaveXML As Button
    Friend WithEvents ButtonEnd As Button
End Class
