<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmrenneFen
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
    Private components As ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmrenneFen))
        applog = New RichTextBox()
        Buttons = New Button()
        btnSave = New Button()
        SaveFileDialog = New SaveFileDialog()
        Buttonv = New Button()
        ButtonIfilt = New Button()
        ButtonWfilt = New Button()
        ButtonEfilt = New Button()
        ButtonPause = New Button()
        Buttonclear = New Button()
        ButtonH = New Button()
        Timerwndproc = New Timer(components)
        LabelFilter = New Label()
        TextBoxFilter = New TextBox()
        ButtonE = New Button()
        Buttonhelp = New Button()
        ButtonM = New Button()
        ToolTip1 = New ToolTip(components)
        ButtonVfilt = New Button()
        vscrollLog = New VScrollBar()
        SuspendLayout()
        ' 
        ' applog
        ' 
        applog.BackColor = Color.Black
        applog.Font = New Font("Courier New", 8.25F)
        applog.ForeColor = Color.White
        applog.Location = New Point(4, 33)
        applog.Margin = New Padding(4, 3, 4, 3)
        applog.Name = "applog"
        applog.ScrollBars = RichTextBoxScrollBars.None
        applog.Size = New Size(1118, 352)
        applog.TabIndex = 7
        applog.Text = ""
        ' 
        ' Buttons
        ' 
        Buttons.Enabled = False
        Buttons.Location = New Point(1097, 388)
        Buttons.Margin = New Padding(4, 3, 4, 3)
        Buttons.Name = "Buttons"
        Buttons.Size = New Size(16, 27)
        Buttons.TabIndex = 12
        Buttons.Text = "s"
        ToolTip1.SetToolTip(Buttons, "Status")
        Buttons.UseVisualStyleBackColor = True
        Buttons.Visible = False
        ' 
        ' btnSave
        ' 
        btnSave.Font = New Font("Microsoft Sans Serif", 6F)
        btnSave.Location = New Point(4, 396)
        btnSave.Margin = New Padding(4, 3, 4, 3)
        btnSave.Name = "btnSave"
        btnSave.Size = New Size(40, 22)
        btnSave.TabIndex = 14
        btnSave.Text = "Save"
        ToolTip1.SetToolTip(btnSave, "Save log contents")
        btnSave.UseVisualStyleBackColor = True
        ' 
        ' SaveFileDialog
        ' 
        ' 
        ' Buttonv
        ' 
        Buttonv.Enabled = False
        Buttonv.Location = New Point(1121, 388)
        Buttonv.Margin = New Padding(4, 3, 4, 3)
        Buttonv.Name = "Buttonv"
        Buttonv.Size = New Size(16, 27)
        Buttonv.TabIndex = 13
        Buttonv.Text = "v"
        ToolTip1.SetToolTip(Buttonv, "Verbose")
        Buttonv.UseVisualStyleBackColor = True
        Buttonv.Visible = False
        ' 
        ' ButtonIfilt
        ' 
        ButtonIfilt.BackColor = Color.FromArgb(CByte(0), CByte(192), CByte(0))
        ButtonIfilt.Location = New Point(1051, 6)
        ButtonIfilt.Margin = New Padding(4, 3, 4, 3)
        ButtonIfilt.Name = "ButtonIfilt"
        ButtonIfilt.Size = New Size(23, 27)
        ButtonIfilt.TabIndex = 3
        ButtonIfilt.Text = "I"
        ToolTip1.SetToolTip(ButtonIfilt, "Filter by info status")
        ButtonIfilt.UseVisualStyleBackColor = False
        ' 
        ' ButtonWfilt
        ' 
        ButtonWfilt.BackColor = Color.Yellow
        ButtonWfilt.Location = New Point(1081, 6)
        ButtonWfilt.Margin = New Padding(4, 3, 4, 3)
        ButtonWfilt.Name = "ButtonWfilt"
        ButtonWfilt.Size = New Size(23, 27)
        ButtonWfilt.TabIndex = 4
        ButtonWfilt.Text = "W"
        ToolTip1.SetToolTip(ButtonWfilt, "Filter by warn status")
        ButtonWfilt.UseVisualStyleBackColor = False
        ' 
        ' ButtonEfilt
        ' 
        ButtonEfilt.BackColor = Color.Red
        ButtonEfilt.Location = New Point(1111, 6)
        ButtonEfilt.Margin = New Padding(4, 3, 4, 3)
        ButtonEfilt.Name = "ButtonEfilt"
        ButtonEfilt.Size = New Size(23, 27)
        ButtonEfilt.TabIndex = 5
        ButtonEfilt.Text = "E"
        ToolTip1.SetToolTip(ButtonEfilt, "Filter by error status")
        ButtonEfilt.UseVisualStyleBackColor = False
        ' 
        ' ButtonPause
        ' 
        ButtonPause.Location = New Point(913, 7)
        ButtonPause.Margin = New Padding(4, 3, 4, 3)
        ButtonPause.Name = "ButtonPause"
        ButtonPause.Size = New Size(61, 27)
        ButtonPause.TabIndex = 6
        ButtonPause.Text = "Pause"
        ToolTip1.SetToolTip(ButtonPause, "Pause log updates")
        ButtonPause.UseVisualStyleBackColor = True
        ' 
        ' Buttonclear
        ' 
        Buttonclear.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonclear.Location = New Point(58, 396)
        Buttonclear.Margin = New Padding(4, 3, 4, 3)
        Buttonclear.Name = "Buttonclear"
        Buttonclear.Size = New Size(40, 22)
        Buttonclear.TabIndex = 15
        Buttonclear.Text = "Clear"
        ToolTip1.SetToolTip(Buttonclear, "Clean log contents")
        Buttonclear.UseVisualStyleBackColor = True
        ' 
        ' ButtonH
        ' 
        ButtonH.BackColor = Color.White
        ButtonH.Location = New Point(4, 33)
        ButtonH.Margin = New Padding(4, 3, 4, 3)
        ButtonH.Name = "ButtonH"
        ButtonH.Size = New Size(21, 28)
        ButtonH.TabIndex = 8
        ButtonH.Text = "H"
        ToolTip1.SetToolTip(ButtonH, "Hide")
        ButtonH.UseVisualStyleBackColor = False
        ' 
        ' Timerwndproc
        ' 
        Timerwndproc.Interval = 5000
        ' 
        ' LabelFilter
        ' 
        LabelFilter.AutoSize = True
        LabelFilter.Location = New Point(612, 12)
        LabelFilter.Margin = New Padding(4, 0, 4, 0)
        LabelFilter.Name = "LabelFilter"
        LabelFilter.Size = New Size(75, 15)
        LabelFilter.TabIndex = 0
        LabelFilter.Text = "Source Filter:"
        ' 
        ' TextBoxFilter
        ' 
        TextBoxFilter.Location = New Point(693, 7)
        TextBoxFilter.Margin = New Padding(4, 3, 4, 3)
        TextBoxFilter.Name = "TextBoxFilter"
        TextBoxFilter.Size = New Size(213, 23)
        TextBoxFilter.TabIndex = 1
        TextBoxFilter.Text = "*"
        ToolTip1.SetToolTip(TextBoxFilter, "Filter log by source")
        ' 
        ' ButtonE
        ' 
        ButtonE.Enabled = False
        ButtonE.Location = New Point(1073, 388)
        ButtonE.Margin = New Padding(4, 3, 4, 3)
        ButtonE.Name = "ButtonE"
        ButtonE.Size = New Size(16, 27)
        ButtonE.TabIndex = 11
        ButtonE.Text = "e"
        ToolTip1.SetToolTip(ButtonE, "Exit")
        ButtonE.UseVisualStyleBackColor = True
        ButtonE.Visible = False
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonhelp.Location = New Point(526, 396)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(40, 22)
        Buttonhelp.TabIndex = 16
        Buttonhelp.Text = "Help"
        ToolTip1.SetToolTip(Buttonhelp, "Help")
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' ButtonM
        ' 
        ButtonM.BackColor = Color.White
        ButtonM.Location = New Point(4, 67)
        ButtonM.Margin = New Padding(4, 3, 4, 3)
        ButtonM.Name = "ButtonM"
        ButtonM.Size = New Size(21, 28)
        ButtonM.TabIndex = 9
        ButtonM.Text = "M"
        ToolTip1.SetToolTip(ButtonM, "Minimize")
        ButtonM.UseVisualStyleBackColor = False
        ' 
        ' ButtonVfilt
        ' 
        ButtonVfilt.BackColor = Color.Salmon
        ButtonVfilt.Location = New Point(1021, 6)
        ButtonVfilt.Margin = New Padding(4, 3, 4, 3)
        ButtonVfilt.Name = "ButtonVfilt"
        ButtonVfilt.Size = New Size(23, 27)
        ButtonVfilt.TabIndex = 2
        ButtonVfilt.Text = "V"
        ToolTip1.SetToolTip(ButtonVfilt, "Filter by info status")
        ButtonVfilt.UseVisualStyleBackColor = False
        ' 
        ' vscrollLog
        ' 
        vscrollLog.Location = New Point(1137, 33)
        vscrollLog.Name = "vscrollLog"
        vscrollLog.Size = New Size(11, 352)
        vscrollLog.TabIndex = 10
        ' 
        ' frmrenneFen
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1162, 428)
        ControlBox = False
        Controls.Add(vscrollLog)
        Controls.Add(ButtonVfilt)
        Controls.Add(ButtonM)
        Controls.Add(Buttonhelp)
        Controls.Add(ButtonE)
        Controls.Add(TextBoxFilter)
        Controls.Add(LabelFilter)
        Controls.Add(ButtonH)
        Controls.Add(Buttonclear)
        Controls.Add(ButtonPause)
        Controls.Add(ButtonEfilt)
        Controls.Add(ButtonWfilt)
        Controls.Add(ButtonIfilt)
        Controls.Add(Buttonv)
        Controls.Add(btnSave)
        Controls.Add(Buttons)
        Controls.Add(applog)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Margin = New Padding(4, 3, 4, 3)
        MaximumSize = New Size(1178, 467)
        MinimumSize = New Size(1178, 467)
        Name = "frmrenneFen"
        Text = "renneFen"
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents applog As RichTextBox
    Friend WithEvents Buttons As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents SaveFileDialog As SaveFileDialog
    Friend WithEvents Buttonv As Button
    Friend WithEvents ButtonIfilt As Button
    Friend WithEvents ButtonWfilt As Button
    Friend WithEvents ButtonEfilt As Button
    Friend WithEvents ButtonPause As Button
    Friend WithEvents Buttonclear As Button
    Friend WithEvents ButtonH As Button
    Friend WithEvents Timerwndproc As Timer
    Friend WithEvents LabelFilter As Label
    Friend WithEvents TextBoxFilter As TextBox
    Friend WithEvents ButtonE As Button
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents ButtonM As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ButtonVfilt As Button
    Friend WithEvents vscrollLog As VScrollBar
End Class
