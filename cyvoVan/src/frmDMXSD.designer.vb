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
        Me.components = New System.ComponentModel.Container()
        Me.ud2 = New System.Windows.Forms.NumericUpDown()
        Me.LabelCh2 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ud1 = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ud3 = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ud4 = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ud5 = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ud6 = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ud7 = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ud8 = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ud15 = New System.Windows.Forms.NumericUpDown()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ud13 = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ud14 = New System.Windows.Forms.NumericUpDown()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ud11 = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ud12 = New System.Windows.Forms.NumericUpDown()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.ud9 = New System.Windows.Forms.NumericUpDown()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.ud10 = New System.Windows.Forms.NumericUpDown()
        Me.btnSendtodmx = New System.Windows.Forms.Button()
        Me.btndisplayILDA = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.RadioButtonSend = New System.Windows.Forms.RadioButton()
        Me.btns = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ud16 = New System.Windows.Forms.NumericUpDown()
        Me.LabelDeviceh = New System.Windows.Forms.Label()
        Me.LblDmxsd = New System.Windows.Forms.Label()
        Me.GroupBoxDMX = New System.Windows.Forms.GroupBox()
        Me.GroupBoxILDA = New System.Windows.Forms.GroupBox()
        Me.Ucilda1 = New syviFen.ucILDA()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.lblstatus = New System.Windows.Forms.Label()
        Me.tmrprogress = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnEnd = New System.Windows.Forms.Button()
        Me.gbSingle = New System.Windows.Forms.GroupBox()
        Me.btnsingletopend = New System.Windows.Forms.Button()
        Me.btnsinglepreview = New System.Windows.Forms.Button()
        Me.gbmulti = New System.Windows.Forms.GroupBox()
        Me.btnmultitopend = New System.Windows.Forms.Button()
        Me.btnmultipreview = New System.Windows.Forms.Button()
        Me.gbPend = New System.Windows.Forms.GroupBox()
        Me.btnmovetovalid = New System.Windows.Forms.Button()
        Me.btnbuildpend = New System.Windows.Forms.Button()
        Me.btnvalidatepend = New System.Windows.Forms.Button()
        Me.btndeletepend = New System.Windows.Forms.Button()
        Me.btnlistpend = New System.Windows.Forms.Button()
        Me.btnpreviewpend = New System.Windows.Forms.Button()
        Me.gbvalidated = New System.Windows.Forms.GroupBox()
        Me.btnbuildvalid = New System.Windows.Forms.Button()
        Me.btnvalidatevalid = New System.Windows.Forms.Button()
        Me.btnlistvalid = New System.Windows.Forms.Button()
        Me.btndeletevalid = New System.Windows.Forms.Button()
        Me.btnpreviewvalid = New System.Windows.Forms.Button()
        CType(Me.ud2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud16, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxDMX.SuspendLayout()
        Me.GroupBoxILDA.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbSingle.SuspendLayout()
        Me.gbmulti.SuspendLayout()
        Me.gbPend.SuspendLayout()
        Me.gbvalidated.SuspendLayout()
        Me.SuspendLayout()
        '
        'ud2
        '
        Me.ud2.Location = New System.Drawing.Point(37, 64)
        Me.ud2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud2.Name = "ud2"
        Me.ud2.Size = New System.Drawing.Size(56, 23)
        Me.ud2.TabIndex = 7
        Me.ud2.Tag = "2"
        '
        'LabelCh2
        '
        Me.LabelCh2.AutoSize = True
        Me.LabelCh2.Location = New System.Drawing.Point(7, 68)
        Me.LabelCh2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelCh2.Name = "LabelCh2"
        Me.LabelCh2.Size = New System.Drawing.Size(26, 15)
        Me.LabelCh2.TabIndex = 6
        Me.LabelCh2.Text = "ch2"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 45)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "ch1"
        '
        'ud1
        '
        Me.ud1.Location = New System.Drawing.Point(37, 41)
        Me.ud1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud1.Name = "ud1"
        Me.ud1.Size = New System.Drawing.Size(56, 23)
        Me.ud1.TabIndex = 3
        Me.ud1.Tag = "1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 91)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(26, 15)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "ch3"
        '
        'ud3
        '
        Me.ud3.Location = New System.Drawing.Point(37, 87)
        Me.ud3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud3.Name = "ud3"
        Me.ud3.Size = New System.Drawing.Size(56, 23)
        Me.ud3.TabIndex = 11
        Me.ud3.Tag = "3"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 114)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 15)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "ch4"
        '
        'ud4
        '
        Me.ud4.Location = New System.Drawing.Point(37, 110)
        Me.ud4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud4.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud4.Name = "ud4"
        Me.ud4.Size = New System.Drawing.Size(56, 23)
        Me.ud4.TabIndex = 15
        Me.ud4.Tag = "4"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 137)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(26, 15)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "ch5"
        '
        'ud5
        '
        Me.ud5.Location = New System.Drawing.Point(37, 133)
        Me.ud5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud5.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud5.Name = "ud5"
        Me.ud5.Size = New System.Drawing.Size(56, 23)
        Me.ud5.TabIndex = 19
        Me.ud5.Tag = "5"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 160)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(26, 15)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "ch6"
        '
        'ud6
        '
        Me.ud6.Location = New System.Drawing.Point(37, 156)
        Me.ud6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud6.Name = "ud6"
        Me.ud6.Size = New System.Drawing.Size(56, 23)
        Me.ud6.TabIndex = 23
        Me.ud6.Tag = "6"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(7, 183)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(26, 15)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "ch7"
        '
        'ud7
        '
        Me.ud7.Location = New System.Drawing.Point(37, 179)
        Me.ud7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud7.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud7.Name = "ud7"
        Me.ud7.Size = New System.Drawing.Size(56, 23)
        Me.ud7.TabIndex = 27
        Me.ud7.Tag = "7"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(7, 206)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(26, 15)
        Me.Label8.TabIndex = 33
        Me.Label8.Text = "ch8"
        '
        'ud8
        '
        Me.ud8.Location = New System.Drawing.Point(37, 202)
        Me.ud8.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud8.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud8.Name = "ud8"
        Me.ud8.Size = New System.Drawing.Size(56, 23)
        Me.ud8.TabIndex = 31
        Me.ud8.Tag = "8"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(113, 183)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 15)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "ch15"
        '
        'ud15
        '
        Me.ud15.Location = New System.Drawing.Point(149, 179)
        Me.ud15.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud15.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud15.Name = "ud15"
        Me.ud15.Size = New System.Drawing.Size(56, 23)
        Me.ud15.TabIndex = 29
        Me.ud15.Tag = "15"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(113, 137)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(32, 15)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "ch13"
        '
        'ud13
        '
        Me.ud13.Location = New System.Drawing.Point(149, 133)
        Me.ud13.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud13.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud13.Name = "ud13"
        Me.ud13.Size = New System.Drawing.Size(56, 23)
        Me.ud13.TabIndex = 21
        Me.ud13.Tag = "13"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(113, 160)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(32, 15)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "ch14"
        '
        'ud14
        '
        Me.ud14.Location = New System.Drawing.Point(149, 156)
        Me.ud14.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud14.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud14.Name = "ud14"
        Me.ud14.Size = New System.Drawing.Size(56, 23)
        Me.ud14.TabIndex = 25
        Me.ud14.Tag = "14"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(113, 91)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(32, 15)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "ch11"
        '
        'ud11
        '
        Me.ud11.Location = New System.Drawing.Point(149, 87)
        Me.ud11.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud11.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud11.Name = "ud11"
        Me.ud11.Size = New System.Drawing.Size(56, 23)
        Me.ud11.TabIndex = 13
        Me.ud11.Tag = "11"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(113, 114)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(32, 15)
        Me.Label13.TabIndex = 16
        Me.Label13.Text = "ch12"
        '
        'ud12
        '
        Me.ud12.Location = New System.Drawing.Point(149, 110)
        Me.ud12.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud12.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud12.Name = "ud12"
        Me.ud12.Size = New System.Drawing.Size(56, 23)
        Me.ud12.TabIndex = 17
        Me.ud12.Tag = "12"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(113, 45)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(26, 15)
        Me.Label14.TabIndex = 4
        Me.Label14.Text = "ch9"
        '
        'ud9
        '
        Me.ud9.Location = New System.Drawing.Point(149, 41)
        Me.ud9.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud9.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud9.Name = "ud9"
        Me.ud9.Size = New System.Drawing.Size(56, 23)
        Me.ud9.TabIndex = 5
        Me.ud9.Tag = "9"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(113, 68)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(32, 15)
        Me.Label15.TabIndex = 8
        Me.Label15.Text = "ch10"
        '
        'ud10
        '
        Me.ud10.Location = New System.Drawing.Point(149, 64)
        Me.ud10.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud10.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud10.Name = "ud10"
        Me.ud10.Size = New System.Drawing.Size(56, 23)
        Me.ud10.TabIndex = 9
        Me.ud10.Tag = "10"
        '
        'btnSendtodmx
        '
        Me.btnSendtodmx.Location = New System.Drawing.Point(57, 231)
        Me.btnSendtodmx.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSendtodmx.Name = "btnSendtodmx"
        Me.btnSendtodmx.Size = New System.Drawing.Size(116, 22)
        Me.btnSendtodmx.TabIndex = 34
        Me.btnSendtodmx.Text = "send to dmx"
        Me.btnSendtodmx.UseVisualStyleBackColor = True
        '
        'btndisplayILDA
        '
        Me.btndisplayILDA.Location = New System.Drawing.Point(7, 22)
        Me.btndisplayILDA.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btndisplayILDA.Name = "btndisplayILDA"
        Me.btndisplayILDA.Size = New System.Drawing.Size(50, 25)
        Me.btndisplayILDA.TabIndex = 0
        Me.btndisplayILDA.Text = "ilda"
        Me.ToolTip.SetToolTip(Me.btndisplayILDA, "select an ILDA from SDcard to display" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.btndisplayILDA.UseVisualStyleBackColor = True
        '
        'RadioButtonSend
        '
        Me.RadioButtonSend.AutoSize = True
        Me.RadioButtonSend.Location = New System.Drawing.Point(63, 26)
        Me.RadioButtonSend.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonSend.Name = "RadioButtonSend"
        Me.RadioButtonSend.Size = New System.Drawing.Size(50, 19)
        Me.RadioButtonSend.TabIndex = 1
        Me.RadioButtonSend.TabStop = True
        Me.RadioButtonSend.Text = "send"
        Me.RadioButtonSend.UseVisualStyleBackColor = True
        '
        'btns
        '
        Me.btns.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btns.Location = New System.Drawing.Point(576, 463)
        Me.btns.Name = "btns"
        Me.btns.Size = New System.Drawing.Size(23, 27)
        Me.btns.TabIndex = 4
        Me.btns.Text = "s"
        Me.btns.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(113, 204)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(32, 15)
        Me.Label9.TabIndex = 32
        Me.Label9.Text = "ch16"
        '
        'ud16
        '
        Me.ud16.Location = New System.Drawing.Point(149, 200)
        Me.ud16.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ud16.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ud16.Name = "ud16"
        Me.ud16.Size = New System.Drawing.Size(56, 23)
        Me.ud16.TabIndex = 30
        Me.ud16.Tag = "16"
        '
        'LabelDeviceh
        '
        Me.LabelDeviceh.AutoSize = True
        Me.LabelDeviceh.Location = New System.Drawing.Point(7, 20)
        Me.LabelDeviceh.Name = "LabelDeviceh"
        Me.LabelDeviceh.Size = New System.Drawing.Size(45, 15)
        Me.LabelDeviceh.TabIndex = 0
        Me.LabelDeviceh.Text = "Device:"
        '
        'LblDmxsd
        '
        Me.LblDmxsd.AutoSize = True
        Me.LblDmxsd.Location = New System.Drawing.Point(57, 20)
        Me.LblDmxsd.Name = "LblDmxsd"
        Me.LblDmxsd.Size = New System.Drawing.Size(42, 15)
        Me.LblDmxsd.TabIndex = 1
        Me.LblDmxsd.Text = "dmxsd"
        '
        'GroupBoxDMX
        '
        Me.GroupBoxDMX.Controls.Add(Me.LabelDeviceh)
        Me.GroupBoxDMX.Controls.Add(Me.LblDmxsd)
        Me.GroupBoxDMX.Controls.Add(Me.ud2)
        Me.GroupBoxDMX.Controls.Add(Me.LabelCh2)
        Me.GroupBoxDMX.Controls.Add(Me.Label9)
        Me.GroupBoxDMX.Controls.Add(Me.ud1)
        Me.GroupBoxDMX.Controls.Add(Me.ud16)
        Me.GroupBoxDMX.Controls.Add(Me.Label2)
        Me.GroupBoxDMX.Controls.Add(Me.ud4)
        Me.GroupBoxDMX.Controls.Add(Me.Label4)
        Me.GroupBoxDMX.Controls.Add(Me.ud3)
        Me.GroupBoxDMX.Controls.Add(Me.Label3)
        Me.GroupBoxDMX.Controls.Add(Me.ud6)
        Me.GroupBoxDMX.Controls.Add(Me.Label6)
        Me.GroupBoxDMX.Controls.Add(Me.ud5)
        Me.GroupBoxDMX.Controls.Add(Me.Label5)
        Me.GroupBoxDMX.Controls.Add(Me.ud8)
        Me.GroupBoxDMX.Controls.Add(Me.Label8)
        Me.GroupBoxDMX.Controls.Add(Me.ud7)
        Me.GroupBoxDMX.Controls.Add(Me.Label7)
        Me.GroupBoxDMX.Controls.Add(Me.ud10)
        Me.GroupBoxDMX.Controls.Add(Me.Label15)
        Me.GroupBoxDMX.Controls.Add(Me.ud9)
        Me.GroupBoxDMX.Controls.Add(Me.Label14)
        Me.GroupBoxDMX.Controls.Add(Me.ud12)
        Me.GroupBoxDMX.Controls.Add(Me.btnSendtodmx)
        Me.GroupBoxDMX.Controls.Add(Me.Label13)
        Me.GroupBoxDMX.Controls.Add(Me.Label1)
        Me.GroupBoxDMX.Controls.Add(Me.ud11)
        Me.GroupBoxDMX.Controls.Add(Me.ud15)
        Me.GroupBoxDMX.Controls.Add(Me.Label12)
        Me.GroupBoxDMX.Controls.Add(Me.Label10)
        Me.GroupBoxDMX.Controls.Add(Me.ud14)
        Me.GroupBoxDMX.Controls.Add(Me.ud13)
        Me.GroupBoxDMX.Controls.Add(Me.Label11)
        Me.GroupBoxDMX.Location = New System.Drawing.Point(12, 5)
        Me.GroupBoxDMX.Name = "GroupBoxDMX"
        Me.GroupBoxDMX.Size = New System.Drawing.Size(227, 257)
        Me.GroupBoxDMX.TabIndex = 0
        Me.GroupBoxDMX.TabStop = False
        Me.GroupBoxDMX.Text = "DMX"
        '
        'GroupBoxILDA
        '
        Me.GroupBoxILDA.Controls.Add(Me.Ucilda1)
        Me.GroupBoxILDA.Controls.Add(Me.RadioButtonSend)
        Me.GroupBoxILDA.Controls.Add(Me.btndisplayILDA)
        Me.GroupBoxILDA.Location = New System.Drawing.Point(245, 5)
        Me.GroupBoxILDA.Name = "GroupBoxILDA"
        Me.GroupBoxILDA.Size = New System.Drawing.Size(450, 361)
        Me.GroupBoxILDA.TabIndex = 3
        Me.GroupBoxILDA.TabStop = False
        Me.GroupBoxILDA.Text = "ILDA"
        '
        'Ucilda1
        '
        Me.Ucilda1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Ucilda1.Location = New System.Drawing.Point(124, 26)
        Me.Ucilda1.MaximumSize = New System.Drawing.Size(320, 330)
        Me.Ucilda1.MinimumSize = New System.Drawing.Size(320, 330)
        Me.Ucilda1.Name = "Ucilda1"
        Me.Ucilda1.Size = New System.Drawing.Size(320, 330)
        Me.Ucilda1.TabIndex = 2
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(285, 392)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(357, 16)
        Me.ProgressBar.TabIndex = 7
        Me.ProgressBar.Visible = False
        '
        'lblstatus
        '
        Me.lblstatus.AutoSize = True
        Me.lblstatus.Location = New System.Drawing.Point(283, 373)
        Me.lblstatus.Name = "lblstatus"
        Me.lblstatus.Size = New System.Drawing.Size(38, 15)
        Me.lblstatus.TabIndex = 6
        Me.lblstatus.Text = "status"
        Me.lblstatus.Visible = False
        '
        'tmrprogress
        '
        Me.tmrprogress.Interval = 10000
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnEnd)
        Me.GroupBox1.Location = New System.Drawing.Point(625, 452)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(64, 46)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        '
        'btnEnd
        '
        Me.btnEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEnd.Location = New System.Drawing.Point(15, 11)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(35, 25)
        Me.btnEnd.TabIndex = 0
        Me.btnEnd.Text = "End"
        Me.btnEnd.UseVisualStyleBackColor = True
        '
        'gbSingle
        '
        Me.gbSingle.Controls.Add(Me.btnsingletopend)
        Me.gbSingle.Controls.Add(Me.btnsinglepreview)
        Me.gbSingle.Location = New System.Drawing.Point(12, 262)
        Me.gbSingle.Name = "gbSingle"
        Me.gbSingle.Size = New System.Drawing.Size(221, 37)
        Me.gbSingle.TabIndex = 1
        Me.gbSingle.TabStop = False
        Me.gbSingle.Text = "Single"
        '
        'btnsingletopend
        '
        Me.btnsingletopend.Location = New System.Drawing.Point(128, 12)
        Me.btnsingletopend.Name = "btnsingletopend"
        Me.btnsingletopend.Size = New System.Drawing.Size(88, 22)
        Me.btnsingletopend.TabIndex = 1
        Me.btnsingletopend.Text = "Copy to Pend"
        Me.btnsingletopend.UseVisualStyleBackColor = True
        '
        'btnsinglepreview
        '
        Me.btnsinglepreview.Location = New System.Drawing.Point(63, 12)
        Me.btnsinglepreview.Name = "btnsinglepreview"
        Me.btnsinglepreview.Size = New System.Drawing.Size(59, 22)
        Me.btnsinglepreview.TabIndex = 0
        Me.btnsinglepreview.Text = "Preview"
        Me.btnsinglepreview.UseVisualStyleBackColor = True
        '
        'gbmulti
        '
        Me.gbmulti.Controls.Add(Me.btnmultitopend)
        Me.gbmulti.Controls.Add(Me.btnmultipreview)
        Me.gbmulti.Enabled = False
        Me.gbmulti.Location = New System.Drawing.Point(12, 299)
        Me.gbmulti.Name = "gbmulti"
        Me.gbmulti.Size = New System.Drawing.Size(221, 37)
        Me.gbmulti.TabIndex = 2
        Me.gbmulti.TabStop = False
        Me.gbmulti.Text = "Multi"
        '
        'btnmultitopend
        '
        Me.btnmultitopend.Location = New System.Drawing.Point(128, 12)
        Me.btnmultitopend.Name = "btnmultitopend"
        Me.btnmultitopend.Size = New System.Drawing.Size(88, 22)
        Me.btnmultitopend.TabIndex = 1
        Me.btnmultitopend.Text = "Copy to Pend"
        Me.btnmultitopend.UseVisualStyleBackColor = True
        '
        'btnmultipreview
        '
        Me.btnmultipreview.Location = New System.Drawing.Point(63, 12)
        Me.btnmultipreview.Name = "btnmultipreview"
        Me.btnmultipreview.Size = New System.Drawing.Size(59, 22)
        Me.btnmultipreview.TabIndex = 0
        Me.btnmultipreview.Text = "Preview"
        Me.btnmultipreview.UseVisualStyleBackColor = True
        '
        'gbPend
        '
        Me.gbPend.Controls.Add(Me.btnmovetovalid)
        Me.gbPend.Controls.Add(Me.btnbuildpend)
        Me.gbPend.Controls.Add(Me.btnvalidatepend)
        Me.gbPend.Controls.Add(Me.btndeletepend)
        Me.gbPend.Controls.Add(Me.btnlistpend)
        Me.gbPend.Controls.Add(Me.btnpreviewpend)
        Me.gbPend.Location = New System.Drawing.Point(12, 336)
        Me.gbPend.Name = "gbPend"
        Me.gbPend.Size = New System.Drawing.Size(221, 81)
        Me.gbPend.TabIndex = 5
        Me.gbPend.TabStop = False
        Me.gbPend.Text = "Pending"
        '
        'btnmovetovalid
        '
        Me.btnmovetovalid.Location = New System.Drawing.Point(128, 56)
        Me.btnmovetovalid.Name = "btnmovetovalid"
        Me.btnmovetovalid.Size = New System.Drawing.Size(88, 22)
        Me.btnmovetovalid.TabIndex = 5
        Me.btnmovetovalid.Text = "Move to Valid"
        Me.btnmovetovalid.UseVisualStyleBackColor = True
        '
        'btnbuildpend
        '
        Me.btnbuildpend.Location = New System.Drawing.Point(63, 56)
        Me.btnbuildpend.Name = "btnbuildpend"
        Me.btnbuildpend.Size = New System.Drawing.Size(59, 22)
        Me.btnbuildpend.TabIndex = 4
        Me.btnbuildpend.Text = "Build"
        Me.btnbuildpend.UseVisualStyleBackColor = True
        '
        'btnvalidatepend
        '
        Me.btnvalidatepend.Location = New System.Drawing.Point(128, 34)
        Me.btnvalidatepend.Name = "btnvalidatepend"
        Me.btnvalidatepend.Size = New System.Drawing.Size(59, 22)
        Me.btnvalidatepend.TabIndex = 3
        Me.btnvalidatepend.Text = "Validate"
        Me.btnvalidatepend.UseVisualStyleBackColor = True
        '
        'btndeletepend
        '
        Me.btndeletepend.Location = New System.Drawing.Point(128, 12)
        Me.btndeletepend.Name = "btndeletepend"
        Me.btndeletepend.Size = New System.Drawing.Size(59, 22)
        Me.btndeletepend.TabIndex = 1
        Me.btndeletepend.Text = "Delete"
        Me.btndeletepend.UseVisualStyleBackColor = True
        '
        'btnlistpend
        '
        Me.btnlistpend.Location = New System.Drawing.Point(63, 34)
        Me.btnlistpend.Name = "btnlistpend"
        Me.btnlistpend.Size = New System.Drawing.Size(59, 22)
        Me.btnlistpend.TabIndex = 2
        Me.btnlistpend.Text = "List"
        Me.btnlistpend.UseVisualStyleBackColor = True
        '
        'btnpreviewpend
        '
        Me.btnpreviewpend.Location = New System.Drawing.Point(63, 12)
        Me.btnpreviewpend.Name = "btnpreviewpend"
        Me.btnpreviewpend.Size = New System.Drawing.Size(59, 22)
        Me.btnpreviewpend.TabIndex = 0
        Me.btnpreviewpend.Text = "Preview"
        Me.btnpreviewpend.UseVisualStyleBackColor = True
        '
        'gbvalidated
        '
        Me.gbvalidated.Controls.Add(Me.btnbuildvalid)
        Me.gbvalidated.Controls.Add(Me.btnvalidatevalid)
        Me.gbvalidated.Controls.Add(Me.btnlistvalid)
        Me.gbvalidated.Controls.Add(Me.btndeletevalid)
        Me.gbvalidated.Controls.Add(Me.btnpreviewvalid)
        Me.gbvalidated.Location = New System.Drawing.Point(12, 417)
        Me.gbvalidated.Name = "gbvalidated"
        Me.gbvalidated.Size = New System.Drawing.Size(221, 81)
        Me.gbvalidated.TabIndex = 9
        Me.gbvalidated.TabStop = False
        Me.gbvalidated.Text = "Validated"
        '
        'btnbuildvalid
        '
        Me.btnbuildvalid.Location = New System.Drawing.Point(63, 56)
        Me.btnbuildvalid.Name = "btnbuildvalid"
        Me.btnbuildvalid.Size = New System.Drawing.Size(59, 22)
        Me.btnbuildvalid.TabIndex = 4
        Me.btnbuildvalid.Text = "Build"
        Me.btnbuildvalid.UseVisualStyleBackColor = True
        '
        'btnvalidatevalid
        '
        Me.btnvalidatevalid.Location = New System.Drawing.Point(128, 34)
        Me.btnvalidatevalid.Name = "btnvalidatevalid"
        Me.btnvalidatevalid.Size = New System.Drawing.Size(59, 22)
        Me.btnvalidatevalid.TabIndex = 3
        Me.btnvalidatevalid.Text = "Validate"
        Me.btnvalidatevalid.UseVisualStyleBackColor = True
        '
        'btnlistvalid
        '
        Me.btnlistvalid.Location = New System.Drawing.Point(63, 34)
        Me.btnlistvalid.Name = "btnlistvalid"
        Me.btnlistvalid.Size = New System.Drawing.Size(59, 22)
        Me.btnlistvalid.TabIndex = 2
        Me.btnlistvalid.Text = "List"
        Me.btnlistvalid.UseVisualStyleBackColor = True
        '
        'btndeletevalid
        '
        Me.btndeletevalid.Location = New System.Drawing.Point(128, 12)
        Me.btndeletevalid.Name = "btndeletevalid"
        Me.btndeletevalid.Size = New System.Drawing.Size(59, 22)
        Me.btndeletevalid.TabIndex = 1
        Me.btndeletevalid.Text = "Delete"
        Me.btndeletevalid.UseVisualStyleBackColor = True
        '
        'btnpreviewvalid
        '
        Me.btnpreviewvalid.Location = New System.Drawing.Point(63, 12)
        Me.btnpreviewvalid.Name = "btnpreviewvalid"
        Me.btnpreviewvalid.Size = New System.Drawing.Size(59, 22)
        Me.btnpreviewvalid.TabIndex = 0
        Me.btnpreviewvalid.Text = "Preview"
        Me.btnpreviewvalid.UseVisualStyleBackColor = True
        '
        'frmDMXSD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(704, 501)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbvalidated)
        Me.Controls.Add(Me.gbPend)
        Me.Controls.Add(Me.gbmulti)
        Me.Controls.Add(Me.gbSingle)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblstatus)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.GroupBoxILDA)
        Me.Controls.Add(Me.GroupBoxDMX)
        Me.Controls.Add(Me.btns)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximumSize = New System.Drawing.Size(720, 540)
        Me.MinimumSize = New System.Drawing.Size(720, 540)
        Me.Name = "frmDMXSD"
        Me.Text = "SD management"
        CType(Me.ud2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud16, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxDMX.ResumeLayout(False)
        Me.GroupBoxDMX.PerformLayout()
        Me.GroupBoxILDA.ResumeLayout(False)
        Me.GroupBoxILDA.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.gbSingle.ResumeLayout(False)
        Me.gbmulti.ResumeLayout(False)
        Me.gbPend.ResumeLayout(False)
        Me.gbvalidated.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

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
    Friend WithEvents btnSendtodmx As Button
    Friend WithEvents btndisplayILDA As Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents RadioButtonSend As RadioButton
    Friend WithEvents btns As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents ud16 As NumericUpDown
    Friend WithEvents LabelDeviceh As Label
    Friend WithEvents LblDmxsd As Label
    Friend WithEvents GroupBoxDMX As GroupBox
    Friend WithEvents GroupBoxILDA As GroupBox
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblstatus As Label
    Friend WithEvents tmrprogress As System.Windows.Forms.Timer
    Friend WithEvents Ucilda1 As syviFen.ucILDA
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents gbSingle As GroupBox
    Friend WithEvents btnsingletopend As Button
    Friend WithEvents btnsinglepreview As Button
    Friend WithEvents gbmulti As GroupBox
    Friend WithEvents btnmultitopend As Button
    Friend WithEvents btnmultipreview As Button
    Friend WithEvents gbPend As GroupBox
    Friend WithEvents btnpreviewpend As Button
    Friend WithEvents btnmovetovalid As Button
    Friend WithEvents btnbuildpend As Button
    Friend WithEvents btnvalidatepend As Button
    Friend WithEvents btndeletepend As Button
    Friend WithEvents btnlistpend As Button
    Friend WithEvents gbvalidated As GroupBox
    Friend WithEvents btndeletevalid As Button
    Friend WithEvents btnpreviewvalid As Button
    Friend WithEvents btnbuildvalid As Button
    Friend WithEvents btnvalidatevalid As Button
    Friend WithEvents btnlistvalid As Button
    Friend WithEvents btnEnd As Button
End Class
