<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDMXSD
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
        components = New ComponentModel.Container()
        ud2 = New NumericUpDown()
        LabelCh2 = New Label()
        Label2 = New Label()
        ud1 = New NumericUpDown()
        Label3 = New Label()
        ud3 = New NumericUpDown()
        Label4 = New Label()
        ud4 = New NumericUpDown()
        Label5 = New Label()
        ud5 = New NumericUpDown()
        Label6 = New Label()
        ud6 = New NumericUpDown()
        Label7 = New Label()
        ud7 = New NumericUpDown()
        Label8 = New Label()
        ud8 = New NumericUpDown()
        Label1 = New Label()
        ud15 = New NumericUpDown()
        Label10 = New Label()
        ud13 = New NumericUpDown()
        Label11 = New Label()
        ud14 = New NumericUpDown()
        Label12 = New Label()
        ud11 = New NumericUpDown()
        Label13 = New Label()
        ud12 = New NumericUpDown()
        Label14 = New Label()
        ud9 = New NumericUpDown()
        Label15 = New Label()
        ud10 = New NumericUpDown()
        ButtonSendtodmx = New Button()
        ButtonILDA = New Button()
        Buttonvalidated = New Button()
        Buttonpending = New Button()
        ButtonMove = New Button()
        Buttondel = New Button()
        Buttoncheck = New Button()
        ToolTip = New ToolTip(components)
        RadioButtonSend = New RadioButton()
        Buttoncopy = New Button()
        Buttons = New Button()
        Label9 = New Label()
        ud16 = New NumericUpDown()
        LabelDeviceh = New Label()
        LblDmxsd = New Label()
        GroupBoxDMX = New GroupBox()
        GroupBoxILDA = New GroupBox()
        Ucilda1 = New syviFen.ucILDA()
        ProgressBar = New ProgressBar()
        lblstatus = New Label()
        tmrprogress = New Timer(components)
        GroupBox1 = New GroupBox()
        ButtonEnd = New Button()
        CType(ud2, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud1, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud3, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud4, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud5, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud6, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud7, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud8, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud15, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud13, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud14, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud11, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud12, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud9, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud10, ComponentModel.ISupportInitialize).BeginInit()
        CType(ud16, ComponentModel.ISupportInitialize).BeginInit()
        GroupBoxDMX.SuspendLayout()
        GroupBoxILDA.SuspendLayout()
        GroupBox1.SuspendLayout()
        SuspendLayout()
        ' 
        ' ud2
        ' 
        ud2.Location = New Point(37, 64)
        ud2.Margin = New Padding(4, 3, 4, 3)
        ud2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud2.Name = "ud2"
        ud2.Size = New Size(56, 23)
        ud2.TabIndex = 7
        ud2.Tag = "2"
        ' 
        ' LabelCh2
        ' 
        LabelCh2.AutoSize = True
        LabelCh2.Location = New Point(7, 68)
        LabelCh2.Margin = New Padding(4, 0, 4, 0)
        LabelCh2.Name = "LabelCh2"
        LabelCh2.Size = New Size(26, 15)
        LabelCh2.TabIndex = 6
        LabelCh2.Text = "ch2"
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(7, 45)
        Label2.Margin = New Padding(4, 0, 4, 0)
        Label2.Name = "Label2"
        Label2.Size = New Size(26, 15)
        Label2.TabIndex = 2
        Label2.Text = "ch1"
        ' 
        ' ud1
        ' 
        ud1.Location = New Point(37, 41)
        ud1.Margin = New Padding(4, 3, 4, 3)
        ud1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud1.Name = "ud1"
        ud1.Size = New Size(56, 23)
        ud1.TabIndex = 3
        ud1.Tag = "1"
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(7, 91)
        Label3.Margin = New Padding(4, 0, 4, 0)
        Label3.Name = "Label3"
        Label3.Size = New Size(26, 15)
        Label3.TabIndex = 10
        Label3.Text = "ch3"
        ' 
        ' ud3
        ' 
        ud3.Location = New Point(37, 87)
        ud3.Margin = New Padding(4, 3, 4, 3)
        ud3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud3.Name = "ud3"
        ud3.Size = New Size(56, 23)
        ud3.TabIndex = 11
        ud3.Tag = "3"
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(7, 114)
        Label4.Margin = New Padding(4, 0, 4, 0)
        Label4.Name = "Label4"
        Label4.Size = New Size(26, 15)
        Label4.TabIndex = 14
        Label4.Text = "ch4"
        ' 
        ' ud4
        ' 
        ud4.Location = New Point(37, 110)
        ud4.Margin = New Padding(4, 3, 4, 3)
        ud4.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud4.Name = "ud4"
        ud4.Size = New Size(56, 23)
        ud4.TabIndex = 15
        ud4.Tag = "4"
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(7, 137)
        Label5.Margin = New Padding(4, 0, 4, 0)
        Label5.Name = "Label5"
        Label5.Size = New Size(26, 15)
        Label5.TabIndex = 18
        Label5.Text = "ch5"
        ' 
        ' ud5
        ' 
        ud5.Location = New Point(37, 133)
        ud5.Margin = New Padding(4, 3, 4, 3)
        ud5.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud5.Name = "ud5"
        ud5.Size = New Size(56, 23)
        ud5.TabIndex = 19
        ud5.Tag = "5"
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Location = New Point(7, 160)
        Label6.Margin = New Padding(4, 0, 4, 0)
        Label6.Name = "Label6"
        Label6.Size = New Size(26, 15)
        Label6.TabIndex = 22
        Label6.Text = "ch6"
        ' 
        ' ud6
        ' 
        ud6.Location = New Point(37, 156)
        ud6.Margin = New Padding(4, 3, 4, 3)
        ud6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud6.Name = "ud6"
        ud6.Size = New Size(56, 23)
        ud6.TabIndex = 23
        ud6.Tag = "6"
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Location = New Point(7, 183)
        Label7.Margin = New Padding(4, 0, 4, 0)
        Label7.Name = "Label7"
        Label7.Size = New Size(26, 15)
        Label7.TabIndex = 26
        Label7.Text = "ch7"
        ' 
        ' ud7
        ' 
        ud7.Location = New Point(37, 179)
        ud7.Margin = New Padding(4, 3, 4, 3)
        ud7.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud7.Name = "ud7"
        ud7.Size = New Size(56, 23)
        ud7.TabIndex = 27
        ud7.Tag = "7"
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Location = New Point(7, 206)
        Label8.Margin = New Padding(4, 0, 4, 0)
        Label8.Name = "Label8"
        Label8.Size = New Size(26, 15)
        Label8.TabIndex = 33
        Label8.Text = "ch8"
        ' 
        ' ud8
        ' 
        ud8.Location = New Point(37, 202)
        ud8.Margin = New Padding(4, 3, 4, 3)
        ud8.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud8.Name = "ud8"
        ud8.Size = New Size(56, 23)
        ud8.TabIndex = 31
        ud8.Tag = "8"
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(113, 183)
        Label1.Margin = New Padding(4, 0, 4, 0)
        Label1.Name = "Label1"
        Label1.Size = New Size(32, 15)
        Label1.TabIndex = 28
        Label1.Text = "ch15"
        ' 
        ' ud15
        ' 
        ud15.Location = New Point(149, 179)
        ud15.Margin = New Padding(4, 3, 4, 3)
        ud15.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud15.Name = "ud15"
        ud15.Size = New Size(56, 23)
        ud15.TabIndex = 29
        ud15.Tag = "15"
        ' 
        ' Label10
        ' 
        Label10.AutoSize = True
        Label10.Location = New Point(113, 137)
        Label10.Margin = New Padding(4, 0, 4, 0)
        Label10.Name = "Label10"
        Label10.Size = New Size(32, 15)
        Label10.TabIndex = 20
        Label10.Text = "ch13"
        ' 
        ' ud13
        ' 
        ud13.Location = New Point(149, 133)
        ud13.Margin = New Padding(4, 3, 4, 3)
        ud13.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud13.Name = "ud13"
        ud13.Size = New Size(56, 23)
        ud13.TabIndex = 21
        ud13.Tag = "13"
        ' 
        ' Label11
        ' 
        Label11.AutoSize = True
        Label11.Location = New Point(113, 160)
        Label11.Margin = New Padding(4, 0, 4, 0)
        Label11.Name = "Label11"
        Label11.Size = New Size(32, 15)
        Label11.TabIndex = 24
        Label11.Text = "ch14"
        ' 
        ' ud14
        ' 
        ud14.Location = New Point(149, 156)
        ud14.Margin = New Padding(4, 3, 4, 3)
        ud14.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud14.Name = "ud14"
        ud14.Size = New Size(56, 23)
        ud14.TabIndex = 25
        ud14.Tag = "14"
        ' 
        ' Label12
        ' 
        Label12.AutoSize = True
        Label12.Location = New Point(113, 91)
        Label12.Margin = New Padding(4, 0, 4, 0)
        Label12.Name = "Label12"
        Label12.Size = New Size(32, 15)
        Label12.TabIndex = 12
        Label12.Text = "ch11"
        ' 
        ' ud11
        ' 
        ud11.Location = New Point(149, 87)
        ud11.Margin = New Padding(4, 3, 4, 3)
        ud11.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud11.Name = "ud11"
        ud11.Size = New Size(56, 23)
        ud11.TabIndex = 13
        ud11.Tag = "11"
        ' 
        ' Label13
        ' 
        Label13.AutoSize = True
        Label13.Location = New Point(113, 114)
        Label13.Margin = New Padding(4, 0, 4, 0)
        Label13.Name = "Label13"
        Label13.Size = New Size(32, 15)
        Label13.TabIndex = 16
        Label13.Text = "ch12"
        ' 
        ' ud12
        ' 
        ud12.Location = New Point(149, 110)
        ud12.Margin = New Padding(4, 3, 4, 3)
        ud12.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud12.Name = "ud12"
        ud12.Size = New Size(56, 23)
        ud12.TabIndex = 17
        ud12.Tag = "12"
        ' 
        ' Label14
        ' 
        Label14.AutoSize = True
        Label14.Location = New Point(113, 45)
        Label14.Margin = New Padding(4, 0, 4, 0)
        Label14.Name = "Label14"
        Label14.Size = New Size(26, 15)
        Label14.TabIndex = 4
        Label14.Text = "ch9"
        ' 
        ' ud9
        ' 
        ud9.Location = New Point(149, 41)
        ud9.Margin = New Padding(4, 3, 4, 3)
        ud9.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud9.Name = "ud9"
        ud9.Size = New Size(56, 23)
        ud9.TabIndex = 5
        ud9.Tag = "9"
        ' 
        ' Label15
        ' 
        Label15.AutoSize = True
        Label15.Location = New Point(113, 68)
        Label15.Margin = New Padding(4, 0, 4, 0)
        Label15.Name = "Label15"
        Label15.Size = New Size(32, 15)
        Label15.TabIndex = 8
        Label15.Text = "ch10"
        ' 
        ' ud10
        ' 
        ud10.Location = New Point(149, 64)
        ud10.Margin = New Padding(4, 3, 4, 3)
        ud10.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud10.Name = "ud10"
        ud10.Size = New Size(56, 23)
        ud10.TabIndex = 9
        ud10.Tag = "10"
        ' 
        ' ButtonSendtodmx
        ' 
        ButtonSendtodmx.Location = New Point(57, 231)
        ButtonSendtodmx.Margin = New Padding(4, 3, 4, 3)
        ButtonSendtodmx.Name = "ButtonSendtodmx"
        ButtonSendtodmx.Size = New Size(116, 20)
        ButtonSendtodmx.TabIndex = 34
        ButtonSendtodmx.Text = "send to dmx"
        ButtonSendtodmx.UseVisualStyleBackColor = True
        ' 
        ' ButtonILDA
        ' 
        ButtonILDA.Location = New Point(7, 22)
        ButtonILDA.Margin = New Padding(4, 3, 4, 3)
        ButtonILDA.Name = "ButtonILDA"
        ButtonILDA.Size = New Size(50, 25)
        ButtonILDA.TabIndex = 0
        ButtonILDA.Text = "ilda"
        ToolTip.SetToolTip(ButtonILDA, "select an ILDA from SDcard to display" & vbCrLf)
        ButtonILDA.UseVisualStyleBackColor = True
        ' 
        ' Buttonvalidated
        ' 
        Buttonvalidated.Location = New Point(124, 391)
        Buttonvalidated.Margin = New Padding(4, 3, 4, 3)
        Buttonvalidated.Name = "Buttonvalidated"
        Buttonvalidated.Size = New Size(104, 45)
        Buttonvalidated.TabIndex = 7
        Buttonvalidated.Text = "build from validated"
        Buttonvalidated.UseVisualStyleBackColor = True
        ' 
        ' Buttonpending
        ' 
        Buttonpending.Location = New Point(125, 319)
        Buttonpending.Margin = New Padding(4, 3, 4, 3)
        Buttonpending.Name = "Buttonpending"
        Buttonpending.Size = New Size(104, 45)
        Buttonpending.TabIndex = 4
        Buttonpending.Text = "build from pending"
        Buttonpending.UseVisualStyleBackColor = True
        ' 
        ' ButtonMove
        ' 
        ButtonMove.Location = New Point(12, 391)
        ButtonMove.Margin = New Padding(4, 3, 4, 3)
        ButtonMove.Name = "ButtonMove"
        ButtonMove.Size = New Size(104, 45)
        ButtonMove.TabIndex = 6
        ButtonMove.Text = "move to validated"
        ButtonMove.UseVisualStyleBackColor = True
        ' 
        ' Buttondel
        ' 
        Buttondel.Location = New Point(125, 268)
        Buttondel.Margin = New Padding(4, 3, 4, 3)
        Buttondel.Name = "Buttondel"
        Buttondel.Size = New Size(104, 45)
        Buttondel.TabIndex = 2
        Buttondel.Text = "delete from pending"
        Buttondel.UseVisualStyleBackColor = True
        ' 
        ' Buttoncheck
        ' 
        Buttoncheck.Location = New Point(12, 319)
        Buttoncheck.Margin = New Padding(4, 3, 4, 3)
        Buttoncheck.Name = "Buttoncheck"
        Buttoncheck.Size = New Size(104, 45)
        Buttoncheck.TabIndex = 3
        Buttoncheck.Text = "check pending contents"
        Buttoncheck.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonSend
        ' 
        RadioButtonSend.AutoSize = True
        RadioButtonSend.Location = New Point(63, 26)
        RadioButtonSend.Margin = New Padding(4, 3, 4, 3)
        RadioButtonSend.Name = "RadioButtonSend"
        RadioButtonSend.Size = New Size(50, 19)
        RadioButtonSend.TabIndex = 1
        RadioButtonSend.TabStop = True
        RadioButtonSend.Text = "send"
        RadioButtonSend.UseVisualStyleBackColor = True
        ' 
        ' Buttoncopy
        ' 
        Buttoncopy.Location = New Point(12, 268)
        Buttoncopy.Margin = New Padding(4, 3, 4, 3)
        Buttoncopy.Name = "Buttoncopy"
        Buttoncopy.Size = New Size(104, 45)
        Buttoncopy.TabIndex = 1
        Buttoncopy.Text = "copy to pending"
        Buttoncopy.UseVisualStyleBackColor = True
        ' 
        ' Buttons
        ' 
        Buttons.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Buttons.Location = New Point(569, 379)
        Buttons.Name = "Buttons"
        Buttons.Size = New Size(23, 27)
        Buttons.TabIndex = 11
        Buttons.Text = "s"
        Buttons.UseVisualStyleBackColor = True
        ' 
        ' Label9
        ' 
        Label9.AutoSize = True
        Label9.Location = New Point(113, 204)
        Label9.Margin = New Padding(4, 0, 4, 0)
        Label9.Name = "Label9"
        Label9.Size = New Size(32, 15)
        Label9.TabIndex = 32
        Label9.Text = "ch16"
        ' 
        ' ud16
        ' 
        ud16.Location = New Point(149, 200)
        ud16.Margin = New Padding(4, 3, 4, 3)
        ud16.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        ud16.Name = "ud16"
        ud16.Size = New Size(56, 23)
        ud16.TabIndex = 30
        ud16.Tag = "16"
        ' 
        ' LabelDeviceh
        ' 
        LabelDeviceh.AutoSize = True
        LabelDeviceh.Location = New Point(7, 20)
        LabelDeviceh.Name = "LabelDeviceh"
        LabelDeviceh.Size = New Size(45, 15)
        LabelDeviceh.TabIndex = 0
        LabelDeviceh.Text = "Device:"
        ' 
        ' LblDmxsd
        ' 
        LblDmxsd.AutoSize = True
        LblDmxsd.Location = New Point(57, 20)
        LblDmxsd.Name = "LblDmxsd"
        LblDmxsd.Size = New Size(42, 15)
        LblDmxsd.TabIndex = 1
        LblDmxsd.Text = "dmxsd"
        ' 
        ' GroupBoxDMX
        ' 
        GroupBoxDMX.Controls.Add(LabelDeviceh)
        GroupBoxDMX.Controls.Add(LblDmxsd)
        GroupBoxDMX.Controls.Add(ud2)
        GroupBoxDMX.Controls.Add(LabelCh2)
        GroupBoxDMX.Controls.Add(Label9)
        GroupBoxDMX.Controls.Add(ud1)
        GroupBoxDMX.Controls.Add(ud16)
        GroupBoxDMX.Controls.Add(Label2)
        GroupBoxDMX.Controls.Add(ud4)
        GroupBoxDMX.Controls.Add(Label4)
        GroupBoxDMX.Controls.Add(ud3)
        GroupBoxDMX.Controls.Add(Label3)
        GroupBoxDMX.Controls.Add(ud6)
        GroupBoxDMX.Controls.Add(Label6)
        GroupBoxDMX.Controls.Add(ud5)
        GroupBoxDMX.Controls.Add(Label5)
        GroupBoxDMX.Controls.Add(ud8)
        GroupBoxDMX.Controls.Add(Label8)
        GroupBoxDMX.Controls.Add(ud7)
        GroupBoxDMX.Controls.Add(Label7)
        GroupBoxDMX.Controls.Add(ud10)
        GroupBoxDMX.Controls.Add(Label15)
        GroupBoxDMX.Controls.Add(ud9)
        GroupBoxDMX.Controls.Add(Label14)
        GroupBoxDMX.Controls.Add(ud12)
        GroupBoxDMX.Controls.Add(ButtonSendtodmx)
        GroupBoxDMX.Controls.Add(Label13)
        GroupBoxDMX.Controls.Add(Label1)
        GroupBoxDMX.Controls.Add(ud11)
        GroupBoxDMX.Controls.Add(ud15)
        GroupBoxDMX.Controls.Add(Label12)
        GroupBoxDMX.Controls.Add(Label10)
        GroupBoxDMX.Controls.Add(ud14)
        GroupBoxDMX.Controls.Add(ud13)
        GroupBoxDMX.Controls.Add(Label11)
        GroupBoxDMX.Location = New Point(12, 5)
        GroupBoxDMX.Name = "GroupBoxDMX"
        GroupBoxDMX.Size = New Size(227, 257)
        GroupBoxDMX.TabIndex = 0
        GroupBoxDMX.TabStop = False
        GroupBoxDMX.Text = "DMX"
        ' 
        ' GroupBoxILDA
        ' 
        GroupBoxILDA.Controls.Add(Ucilda1)
        GroupBoxILDA.Controls.Add(RadioButtonSend)
        GroupBoxILDA.Controls.Add(ButtonILDA)
        GroupBoxILDA.Location = New Point(245, 12)
        GroupBoxILDA.Name = "GroupBoxILDA"
        GroupBoxILDA.Size = New Size(450, 361)
        GroupBoxILDA.TabIndex = 5
        GroupBoxILDA.TabStop = False
        GroupBoxILDA.Text = "ILDA"
        ' 
        ' Ucilda1
        ' 
        Ucilda1.BorderStyle = BorderStyle.FixedSingle
        Ucilda1.Location = New Point(124, 26)
        Ucilda1.MaximumSize = New Size(320, 330)
        Ucilda1.MinimumSize = New Size(320, 330)
        Ucilda1.Name = "Ucilda1"
        Ucilda1.Size = New Size(320, 330)
        Ucilda1.TabIndex = 2
        ' 
        ' ProgressBar
        ' 
        ProgressBar.Location = New Point(235, 413)
        ProgressBar.Name = "ProgressBar"
        ProgressBar.Size = New Size(357, 16)
        ProgressBar.TabIndex = 9
        ProgressBar.Visible = False
        ' 
        ' lblstatus
        ' 
        lblstatus.AutoSize = True
        lblstatus.Location = New Point(233, 394)
        lblstatus.Name = "lblstatus"
        lblstatus.Size = New Size(38, 15)
        lblstatus.TabIndex = 8
        lblstatus.Text = "status"
        lblstatus.Visible = False
        ' 
        ' tmrprogress
        ' 
        tmrprogress.Interval = 10000
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(ButtonEnd)
        GroupBox1.Location = New Point(621, 391)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(64, 46)
        GroupBox1.TabIndex = 12
        GroupBox1.TabStop = False
        ' 
        ' ButtonEnd
        ' 
        ButtonEnd.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        ButtonEnd.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        ButtonEnd.Location = New Point(13, 15)
        ButtonEnd.Name = "ButtonEnd"
        ButtonEnd.Size = New Size(35, 25)
        ButtonEnd.TabIndex = 11
        ButtonEnd.Text = "End"
        ButtonEnd.UseVisualStyleBackColor = True
        ' 
        ' frmDMXSD
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(724, 441)
        ControlBox = False
        Controls.Add(GroupBox1)
        Controls.Add(lblstatus)
        Controls.Add(ProgressBar)
        Controls.Add(GroupBoxILDA)
        Controls.Add(GroupBoxDMX)
        Controls.Add(Buttons)
        Controls.Add(Buttoncopy)
        Controls.Add(Buttoncheck)
        Controls.Add(Buttondel)
        Controls.Add(ButtonMove)
        Controls.Add(Buttonpending)
        Controls.Add(Buttonvalidated)
        Margin = New Padding(4, 3, 4, 3)
        MaximumSize = New Size(740, 480)
        MinimumSize = New Size(740, 480)
        Name = "frmDMXSD"
        Text = "SD management"
        CType(ud2, ComponentModel.ISupportInitialize).EndInit()
        CType(ud1, ComponentModel.ISupportInitialize).EndInit()
        CType(ud3, ComponentModel.ISupportInitialize).EndInit()
        CType(ud4, ComponentModel.ISupportInitialize).EndInit()
        CType(ud5, ComponentModel.ISupportInitialize).EndInit()
        CType(ud6, ComponentModel.ISupportInitialize).EndInit()
        CType(ud7, ComponentModel.ISupportInitialize).EndInit()
        CType(ud8, ComponentModel.ISupportInitialize).EndInit()
        CType(ud15, ComponentModel.ISupportInitialize).EndInit()
        CType(ud13, ComponentModel.ISupportInitialize).EndInit()
        CType(ud14, ComponentModel.ISupportInitialize).EndInit()
        CType(ud11, ComponentModel.ISupportInitialize).EndInit()
        CType(ud12, ComponentModel.ISupportInitialize).EndInit()
        CType(ud9, ComponentModel.ISupportInitialize).EndInit()
        CType(ud10, ComponentModel.ISupportInitialize).EndInit()
        CType(ud16, ComponentModel.ISupportInitialize).EndInit()
        GroupBoxDMX.ResumeLayout(False)
        GroupBoxDMX.PerformLayout()
        GroupBoxILDA.ResumeLayout(False)
        GroupBoxILDA.PerformLayout()
        GroupBox1.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents ud2 As NumericUpDown
    Friend WithEvents LabelCh2 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents ud1 As NumericUpDown
    Friend WithEvents Label3 As Label
    Friend WithEvents ud3 As NumericUpDown
    Friend WithEvents Label4 As Label
    Friend WithEvents ud4 As NumericUpDown
    Friend WithEvents Label5 As Label
    Friend WithEvents ud5 As NumericUpDown
    Friend WithEvents Label6 As Label
    Friend WithEvents ud6 As NumericUpDown
    Friend WithEvents Label7 As Label
    Friend WithEvents ud7 As NumericUpDown
    Friend WithEvents Label8 As Label
    Friend WithEvents ud8 As NumericUpDown
    Friend WithEvents Label1 As Label
    Friend WithEvents ud15 As NumericUpDown
    Friend WithEvents Label10 As Label
    Friend WithEvents ud13 As NumericUpDown
    Friend WithEvents Label11 As Label
    Friend WithEvents ud14 As NumericUpDown
    Friend WithEvents Label12 As Label
    Friend WithEvents ud11 As NumericUpDown
    Friend WithEvents Label13 As Label
    Friend WithEvents ud12 As NumericUpDown
    Friend WithEvents Label14 As Label
    Friend WithEvents ud9 As NumericUpDown
    Friend WithEvents Label15 As Label
    Friend WithEvents ud10 As NumericUpDown
    Friend WithEvents ButtonSendtodmx As Button
    Friend WithEvents ButtonILDA As Button
    Friend WithEvents Buttonvalidated As Button
    Friend WithEvents Buttonpending As Button
    Friend WithEvents ButtonMove As Button
    Friend WithEvents Buttondel As Button
    Friend WithEvents Buttoncheck As Button
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents RadioButtonSend As RadioButton
    Friend WithEvents Buttoncopy As Button
    Friend WithEvents Buttons As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents ud16 As NumericUpDown
    Friend WithEvents LabelDeviceh As Label
    Friend WithEvents LblDmxsd As Label
    Friend WithEvents GroupBoxDMX As GroupBox
    Friend WithEvents GroupBoxILDA As GroupBox
    Friend WithEvents ProgressBar As ProgressBar
    Friend WithEvents lblstatus As Label
    Friend WithEvents tmrprogress As Timer
    Friend WithEvents Ucilda1 As syviFen.ucILDA
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ButtonEnd As Button
End Class
