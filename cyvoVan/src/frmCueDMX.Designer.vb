<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCueDMX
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lbactive = New System.Windows.Forms.Label()
        Me.lbladdress = New System.Windows.Forms.Label()
        Me.lblDMXDevice = New System.Windows.Forms.Label()
        Me.gbIlda = New System.Windows.Forms.GroupBox()
        Me.Ucilda = New syviFen.ucILDA()
        Me.btnildabuildsd = New System.Windows.Forms.Button()
        Me.rbildahide = New System.Windows.Forms.RadioButton()
        Me.rbildaDisplay = New System.Windows.Forms.RadioButton()
        Me.btnildasave = New System.Windows.Forms.Button()
        Me.btnIldaselect = New System.Windows.Forms.Button()
        Me.Buttonv = New System.Windows.Forms.Button()
        Me.Buttons = New System.Windows.Forms.Button()
        Me.gbboard = New System.Windows.Forms.GroupBox()
        Me.btnboardsaveascue = New System.Windows.Forms.Button()
        Me.Btnboardsave = New System.Windows.Forms.Button()
        Me.lbdescription = New System.Windows.Forms.ListBox()
        Me.gb16 = New System.Windows.Forms.GroupBox()
        Me.lbl16 = New System.Windows.Forms.Label()
        Me.vsb16 = New System.Windows.Forms.VScrollBar()
        Me.gb15 = New System.Windows.Forms.GroupBox()
        Me.lbl15 = New System.Windows.Forms.Label()
        Me.vsb15 = New System.Windows.Forms.VScrollBar()
        Me.gb14 = New System.Windows.Forms.GroupBox()
        Me.lbl14 = New System.Windows.Forms.Label()
        Me.vsb14 = New System.Windows.Forms.VScrollBar()
        Me.gb13 = New System.Windows.Forms.GroupBox()
        Me.lbl13 = New System.Windows.Forms.Label()
        Me.vsb13 = New System.Windows.Forms.VScrollBar()
        Me.gb12 = New System.Windows.Forms.GroupBox()
        Me.lbl12 = New System.Windows.Forms.Label()
        Me.vsb12 = New System.Windows.Forms.VScrollBar()
        Me.gb11 = New System.Windows.Forms.GroupBox()
        Me.lbl11 = New System.Windows.Forms.Label()
        Me.vsb11 = New System.Windows.Forms.VScrollBar()
        Me.gb10 = New System.Windows.Forms.GroupBox()
        Me.lbl10 = New System.Windows.Forms.Label()
        Me.vsb10 = New System.Windows.Forms.VScrollBar()
        Me.gb09 = New System.Windows.Forms.GroupBox()
        Me.lbl09 = New System.Windows.Forms.Label()
        Me.vsb09 = New System.Windows.Forms.VScrollBar()
        Me.gb08 = New System.Windows.Forms.GroupBox()
        Me.lbl08 = New System.Windows.Forms.Label()
        Me.vsb08 = New System.Windows.Forms.VScrollBar()
        Me.gb07 = New System.Windows.Forms.GroupBox()
        Me.lbl07 = New System.Windows.Forms.Label()
        Me.vsb07 = New System.Windows.Forms.VScrollBar()
        Me.gb06 = New System.Windows.Forms.GroupBox()
        Me.lbl06 = New System.Windows.Forms.Label()
        Me.vsb06 = New System.Windows.Forms.VScrollBar()
        Me.gb05 = New System.Windows.Forms.GroupBox()
        Me.lbl05 = New System.Windows.Forms.Label()
        Me.vsb05 = New System.Windows.Forms.VScrollBar()
        Me.gb04 = New System.Windows.Forms.GroupBox()
        Me.lbl04 = New System.Windows.Forms.Label()
        Me.vsb04 = New System.Windows.Forms.VScrollBar()
        Me.gb03 = New System.Windows.Forms.GroupBox()
        Me.lbl03 = New System.Windows.Forms.Label()
        Me.vsb03 = New System.Windows.Forms.VScrollBar()
        Me.gb02 = New System.Windows.Forms.GroupBox()
        Me.lbl02 = New System.Windows.Forms.Label()
        Me.vsb02 = New System.Windows.Forms.VScrollBar()
        Me.gb01 = New System.Windows.Forms.GroupBox()
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.vsb01 = New System.Windows.Forms.VScrollBar()
        Me.lblfunction = New System.Windows.Forms.Label()
        Me.lblchannel = New System.Windows.Forms.Label()
        Me.gbsetting = New System.Windows.Forms.GroupBox()
        Me.lbcuesetting = New System.Windows.Forms.Label()
        Me.lbcuesettingh = New System.Windows.Forms.Label()
        Me.btncueselect = New System.Windows.Forms.Button()
        Me.btncuesave = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnpreview = New System.Windows.Forms.Button()
        Me.btncancel = New System.Windows.Forms.Button()
        Me.btnclear = New System.Windows.Forms.Button()
        Me.Buttonhelp = New System.Windows.Forms.Button()
        Me.gbIlda.SuspendLayout()
        Me.gbboard.SuspendLayout()
        Me.gb16.SuspendLayout()
        Me.gb15.SuspendLayout()
        Me.gb14.SuspendLayout()
        Me.gb13.SuspendLayout()
        Me.gb12.SuspendLayout()
        Me.gb11.SuspendLayout()
        Me.gb10.SuspendLayout()
        Me.gb09.SuspendLayout()
        Me.gb08.SuspendLayout()
        Me.gb07.SuspendLayout()
        Me.gb06.SuspendLayout()
        Me.gb05.SuspendLayout()
        Me.gb04.SuspendLayout()
        Me.gb03.SuspendLayout()
        Me.gb02.SuspendLayout()
        Me.gb01.SuspendLayout()
        Me.gbsetting.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbactive
        '
        Me.lbactive.AutoSize = True
        Me.lbactive.Location = New System.Drawing.Point(14, 5)
        Me.lbactive.Name = "lbactive"
        Me.lbactive.Size = New System.Drawing.Size(0, 15)
        Me.lbactive.TabIndex = 0
        '
        'lbladdress
        '
        Me.lbladdress.AutoSize = True
        Me.lbladdress.Location = New System.Drawing.Point(169, 9)
        Me.lbladdress.Name = "lbladdress"
        Me.lbladdress.Size = New System.Drawing.Size(190, 15)
        Me.lbladdress.TabIndex = 2
        Me.lbladdress.Text = "Device Address : n/a Channels: n/a"
        '
        'lblDMXDevice
        '
        Me.lblDMXDevice.AutoSize = True
        Me.lblDMXDevice.Location = New System.Drawing.Point(12, 9)
        Me.lblDMXDevice.Name = "lblDMXDevice"
        Me.lblDMXDevice.Size = New System.Drawing.Size(151, 15)
        Me.lblDMXDevice.TabIndex = 1
        Me.lblDMXDevice.Text = "DMX Device: click to assign"
        '
        'gbIlda
        '
        Me.gbIlda.Controls.Add(Me.Ucilda)
        Me.gbIlda.Controls.Add(Me.btnildabuildsd)
        Me.gbIlda.Controls.Add(Me.rbildahide)
        Me.gbIlda.Controls.Add(Me.rbildaDisplay)
        Me.gbIlda.Controls.Add(Me.btnildasave)
        Me.gbIlda.Controls.Add(Me.btnIldaselect)
        Me.gbIlda.Enabled = False
        Me.gbIlda.Location = New System.Drawing.Point(625, 27)
        Me.gbIlda.Name = "gbIlda"
        Me.gbIlda.Size = New System.Drawing.Size(336, 390)
        Me.gbIlda.TabIndex = 6
        Me.gbIlda.TabStop = False
        Me.gbIlda.Tag = "0"
        Me.gbIlda.Text = "ILDA"
        '
        'Ucilda
        '
        Me.Ucilda.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Ucilda.Location = New System.Drawing.Point(7, 22)
        Me.Ucilda.MaximumSize = New System.Drawing.Size(320, 330)
        Me.Ucilda.MinimumSize = New System.Drawing.Size(320, 330)
        Me.Ucilda.Name = "Ucilda"
        Me.Ucilda.Size = New System.Drawing.Size(320, 330)
        Me.Ucilda.TabIndex = 0
        '
        'btnildabuildsd
        '
        Me.btnildabuildsd.Location = New System.Drawing.Point(194, 360)
        Me.btnildabuildsd.Name = "btnildabuildsd"
        Me.btnildabuildsd.Size = New System.Drawing.Size(70, 23)
        Me.btnildabuildsd.TabIndex = 3
        Me.btnildabuildsd.Text = "Build SD"
        Me.btnildabuildsd.UseVisualStyleBackColor = True
        '
        'rbildahide
        '
        Me.rbildahide.AutoSize = True
        Me.rbildahide.Location = New System.Drawing.Point(138, 364)
        Me.rbildahide.Name = "rbildahide"
        Me.rbildahide.Size = New System.Drawing.Size(50, 19)
        Me.rbildahide.TabIndex = 2
        Me.rbildahide.TabStop = True
        Me.rbildahide.Text = "Hide"
        Me.rbildahide.UseVisualStyleBackColor = True
        '
        'rbildaDisplay
        '
        Me.rbildaDisplay.AutoSize = True
        Me.rbildaDisplay.Location = New System.Drawing.Point(70, 364)
        Me.rbildaDisplay.Name = "rbildaDisplay"
        Me.rbildaDisplay.Size = New System.Drawing.Size(63, 19)
        Me.rbildaDisplay.TabIndex = 1
        Me.rbildaDisplay.TabStop = True
        Me.rbildaDisplay.Text = "Display"
        Me.rbildaDisplay.UseVisualStyleBackColor = True
        '
        'btnildasave
        '
        Me.btnildasave.Location = New System.Drawing.Point(276, 362)
        Me.btnildasave.Name = "btnildasave"
        Me.btnildasave.Size = New System.Drawing.Size(54, 22)
        Me.btnildasave.TabIndex = 5
        Me.btnildasave.Text = "Save"
        Me.btnildasave.UseVisualStyleBackColor = True
        '
        'btnIldaselect
        '
        Me.btnIldaselect.Location = New System.Drawing.Point(6, 362)
        Me.btnIldaselect.Name = "btnIldaselect"
        Me.btnIldaselect.Size = New System.Drawing.Size(48, 22)
        Me.btnIldaselect.TabIndex = 4
        Me.btnIldaselect.Text = "Select"
        Me.btnIldaselect.UseVisualStyleBackColor = True
        '
        'Buttonv
        '
        Me.Buttonv.Location = New System.Drawing.Point(940, 5)
        Me.Buttonv.Name = "Buttonv"
        Me.Buttonv.Size = New System.Drawing.Size(21, 23)
        Me.Buttonv.TabIndex = 4
        Me.Buttonv.Text = "v"
        Me.Buttonv.UseVisualStyleBackColor = True
        '
        'Buttons
        '
        Me.Buttons.Location = New System.Drawing.Point(913, 5)
        Me.Buttons.Name = "Buttons"
        Me.Buttons.Size = New System.Drawing.Size(21, 23)
        Me.Buttons.TabIndex = 3
        Me.Buttons.Text = "s"
        Me.Buttons.UseVisualStyleBackColor = True
        '
        'gbboard
        '
        Me.gbboard.Controls.Add(Me.btnboardsaveascue)
        Me.gbboard.Controls.Add(Me.Btnboardsave)
        Me.gbboard.Controls.Add(Me.lbdescription)
        Me.gbboard.Controls.Add(Me.gb16)
        Me.gbboard.Controls.Add(Me.gb15)
        Me.gbboard.Controls.Add(Me.gb14)
        Me.gbboard.Controls.Add(Me.gb13)
        Me.gbboard.Controls.Add(Me.gb12)
        Me.gbboard.Controls.Add(Me.gb11)
        Me.gbboard.Controls.Add(Me.gb10)
        Me.gbboard.Controls.Add(Me.gb09)
        Me.gbboard.Controls.Add(Me.gb08)
        Me.gbboard.Controls.Add(Me.gb07)
        Me.gbboard.Controls.Add(Me.gb06)
        Me.gbboard.Controls.Add(Me.gb05)
        Me.gbboard.Controls.Add(Me.gb04)
        Me.gbboard.Controls.Add(Me.gb03)
        Me.gbboard.Controls.Add(Me.gb02)
        Me.gbboard.Controls.Add(Me.gb01)
        Me.gbboard.Controls.Add(Me.lblfunction)
        Me.gbboard.Controls.Add(Me.lblchannel)
        Me.gbboard.Location = New System.Drawing.Point(4, 27)
        Me.gbboard.Name = "gbboard"
        Me.gbboard.Size = New System.Drawing.Size(615, 507)
        Me.gbboard.TabIndex = 5
        Me.gbboard.TabStop = False
        Me.gbboard.Text = "DMX Board"
        '
        'btnboardsaveascue
        '
        Me.btnboardsaveascue.Location = New System.Drawing.Point(3, 483)
        Me.btnboardsaveascue.Name = "btnboardsaveascue"
        Me.btnboardsaveascue.Size = New System.Drawing.Size(104, 22)
        Me.btnboardsaveascue.TabIndex = 19
        Me.btnboardsaveascue.Text = "Save as CueFile"
        Me.btnboardsaveascue.UseVisualStyleBackColor = True
        '
        'Btnboardsave
        '
        Me.Btnboardsave.Location = New System.Drawing.Point(552, 483)
        Me.Btnboardsave.Name = "Btnboardsave"
        Me.Btnboardsave.Size = New System.Drawing.Size(54, 22)
        Me.Btnboardsave.TabIndex = 20
        Me.Btnboardsave.Text = "Save"
        Me.Btnboardsave.UseVisualStyleBackColor = True
        '
        'lbdescription
        '
        Me.lbdescription.FormattingEnabled = True
        Me.lbdescription.ItemHeight = 15
        Me.lbdescription.Location = New System.Drawing.Point(367, 38)
        Me.lbdescription.Name = "lbdescription"
        Me.lbdescription.Size = New System.Drawing.Size(239, 439)
        Me.lbdescription.TabIndex = 18
        '
        'gb16
        '
        Me.gb16.BackColor = System.Drawing.Color.DarkCyan
        Me.gb16.Controls.Add(Me.lbl16)
        Me.gb16.Controls.Add(Me.vsb16)
        Me.gb16.Enabled = False
        Me.gb16.Location = New System.Drawing.Point(317, 260)
        Me.gb16.Name = "gb16"
        Me.gb16.Size = New System.Drawing.Size(45, 214)
        Me.gb16.TabIndex = 17
        Me.gb16.TabStop = False
        Me.gb16.Text = "   16"
        '
        'lbl16
        '
        Me.lbl16.AutoSize = True
        Me.lbl16.Location = New System.Drawing.Point(5, 196)
        Me.lbl16.Name = "lbl16"
        Me.lbl16.Size = New System.Drawing.Size(29, 15)
        Me.lbl16.TabIndex = 1
        Me.lbl16.Text = "lb01"
        '
        'vsb16
        '
        Me.vsb16.Location = New System.Drawing.Point(5, 23)
        Me.vsb16.Name = "vsb16"
        Me.vsb16.Size = New System.Drawing.Size(27, 168)
        Me.vsb16.TabIndex = 0
        '
        'gb15
        '
        Me.gb15.BackColor = System.Drawing.Color.DarkCyan
        Me.gb15.Controls.Add(Me.lbl15)
        Me.gb15.Controls.Add(Me.vsb15)
        Me.gb15.Enabled = False
        Me.gb15.Location = New System.Drawing.Point(272, 260)
        Me.gb15.Name = "gb15"
        Me.gb15.Size = New System.Drawing.Size(45, 214)
        Me.gb15.TabIndex = 16
        Me.gb15.TabStop = False
        Me.gb15.Text = "   15"
        '
        'lbl15
        '
        Me.lbl15.AutoSize = True
        Me.lbl15.Location = New System.Drawing.Point(5, 196)
        Me.lbl15.Name = "lbl15"
        Me.lbl15.Size = New System.Drawing.Size(29, 15)
        Me.lbl15.TabIndex = 1
        Me.lbl15.Text = "lb01"
        '
        'vsb15
        '
        Me.vsb15.Location = New System.Drawing.Point(5, 23)
        Me.vsb15.Name = "vsb15"
        Me.vsb15.Size = New System.Drawing.Size(27, 168)
        Me.vsb15.TabIndex = 0
        '
        'gb14
        '
        Me.gb14.BackColor = System.Drawing.Color.DarkCyan
        Me.gb14.Controls.Add(Me.lbl14)
        Me.gb14.Controls.Add(Me.vsb14)
        Me.gb14.Enabled = False
        Me.gb14.Location = New System.Drawing.Point(227, 260)
        Me.gb14.Name = "gb14"
        Me.gb14.Size = New System.Drawing.Size(45, 214)
        Me.gb14.TabIndex = 15
        Me.gb14.TabStop = False
        Me.gb14.Text = "   14"
        '
        'lbl14
        '
        Me.lbl14.AutoSize = True
        Me.lbl14.Location = New System.Drawing.Point(5, 196)
        Me.lbl14.Name = "lbl14"
        Me.lbl14.Size = New System.Drawing.Size(29, 15)
        Me.lbl14.TabIndex = 1
        Me.lbl14.Text = "lb01"
        '
        'vsb14
        '
        Me.vsb14.Location = New System.Drawing.Point(5, 23)
        Me.vsb14.Name = "vsb14"
        Me.vsb14.Size = New System.Drawing.Size(27, 168)
        Me.vsb14.TabIndex = 0
        '
        'gb13
        '
        Me.gb13.BackColor = System.Drawing.Color.DarkCyan
        Me.gb13.Controls.Add(Me.lbl13)
        Me.gb13.Controls.Add(Me.vsb13)
        Me.gb13.Enabled = False
        Me.gb13.Location = New System.Drawing.Point(182, 260)
        Me.gb13.Name = "gb13"
        Me.gb13.Size = New System.Drawing.Size(45, 214)
        Me.gb13.TabIndex = 14
        Me.gb13.TabStop = False
        Me.gb13.Text = "   13"
        '
        'lbl13
        '
        Me.lbl13.AutoSize = True
        Me.lbl13.Location = New System.Drawing.Point(5, 196)
        Me.lbl13.Name = "lbl13"
        Me.lbl13.Size = New System.Drawing.Size(29, 15)
        Me.lbl13.TabIndex = 1
        Me.lbl13.Text = "lb01"
        '
        'vsb13
        '
        Me.vsb13.Location = New System.Drawing.Point(5, 23)
        Me.vsb13.Name = "vsb13"
        Me.vsb13.Size = New System.Drawing.Size(27, 168)
        Me.vsb13.TabIndex = 0
        '
        'gb12
        '
        Me.gb12.BackColor = System.Drawing.Color.DarkCyan
        Me.gb12.Controls.Add(Me.lbl12)
        Me.gb12.Controls.Add(Me.vsb12)
        Me.gb12.Enabled = False
        Me.gb12.Location = New System.Drawing.Point(137, 260)
        Me.gb12.Name = "gb12"
        Me.gb12.Size = New System.Drawing.Size(45, 214)
        Me.gb12.TabIndex = 13
        Me.gb12.TabStop = False
        Me.gb12.Text = "   12"
        '
        'lbl12
        '
        Me.lbl12.AutoSize = True
        Me.lbl12.Location = New System.Drawing.Point(5, 196)
        Me.lbl12.Name = "lbl12"
        Me.lbl12.Size = New System.Drawing.Size(29, 15)
        Me.lbl12.TabIndex = 1
        Me.lbl12.Text = "lb01"
        '
        'vsb12
        '
        Me.vsb12.Location = New System.Drawing.Point(5, 23)
        Me.vsb12.Name = "vsb12"
        Me.vsb12.Size = New System.Drawing.Size(27, 168)
        Me.vsb12.TabIndex = 0
        '
        'gb11
        '
        Me.gb11.BackColor = System.Drawing.Color.DarkCyan
        Me.gb11.Controls.Add(Me.lbl11)
        Me.gb11.Controls.Add(Me.vsb11)
        Me.gb11.Enabled = False
        Me.gb11.Location = New System.Drawing.Point(92, 260)
        Me.gb11.Name = "gb11"
        Me.gb11.Size = New System.Drawing.Size(45, 214)
        Me.gb11.TabIndex = 12
        Me.gb11.TabStop = False
        Me.gb11.Text = "   11"
        '
        'lbl11
        '
        Me.lbl11.AutoSize = True
        Me.lbl11.Location = New System.Drawing.Point(5, 196)
        Me.lbl11.Name = "lbl11"
        Me.lbl11.Size = New System.Drawing.Size(29, 15)
        Me.lbl11.TabIndex = 1
        Me.lbl11.Text = "lb01"
        '
        'vsb11
        '
        Me.vsb11.Location = New System.Drawing.Point(5, 23)
        Me.vsb11.Name = "vsb11"
        Me.vsb11.Size = New System.Drawing.Size(27, 168)
        Me.vsb11.TabIndex = 0
        '
        'gb10
        '
        Me.gb10.BackColor = System.Drawing.Color.DarkCyan
        Me.gb10.Controls.Add(Me.lbl10)
        Me.gb10.Controls.Add(Me.vsb10)
        Me.gb10.Enabled = False
        Me.gb10.Location = New System.Drawing.Point(47, 260)
        Me.gb10.Name = "gb10"
        Me.gb10.Size = New System.Drawing.Size(45, 214)
        Me.gb10.TabIndex = 11
        Me.gb10.TabStop = False
        Me.gb10.Text = "   10"
        '
        'lbl10
        '
        Me.lbl10.AutoSize = True
        Me.lbl10.Location = New System.Drawing.Point(5, 196)
        Me.lbl10.Name = "lbl10"
        Me.lbl10.Size = New System.Drawing.Size(29, 15)
        Me.lbl10.TabIndex = 1
        Me.lbl10.Text = "lb01"
        '
        'vsb10
        '
        Me.vsb10.Location = New System.Drawing.Point(5, 23)
        Me.vsb10.Name = "vsb10"
        Me.vsb10.Size = New System.Drawing.Size(27, 168)
        Me.vsb10.TabIndex = 0
        '
        'gb09
        '
        Me.gb09.BackColor = System.Drawing.Color.DarkCyan
        Me.gb09.Controls.Add(Me.lbl09)
        Me.gb09.Controls.Add(Me.vsb09)
        Me.gb09.Enabled = False
        Me.gb09.Location = New System.Drawing.Point(2, 260)
        Me.gb09.Name = "gb09"
        Me.gb09.Size = New System.Drawing.Size(45, 214)
        Me.gb09.TabIndex = 10
        Me.gb09.TabStop = False
        Me.gb09.Text = "   09"
        '
        'lbl09
        '
        Me.lbl09.AutoSize = True
        Me.lbl09.Location = New System.Drawing.Point(5, 196)
        Me.lbl09.Name = "lbl09"
        Me.lbl09.Size = New System.Drawing.Size(29, 15)
        Me.lbl09.TabIndex = 1
        Me.lbl09.Text = "lb01"
        '
        'vsb09
        '
        Me.vsb09.Location = New System.Drawing.Point(5, 23)
        Me.vsb09.Name = "vsb09"
        Me.vsb09.Size = New System.Drawing.Size(27, 168)
        Me.vsb09.TabIndex = 0
        '
        'gb08
        '
        Me.gb08.BackColor = System.Drawing.Color.DarkCyan
        Me.gb08.Controls.Add(Me.lbl08)
        Me.gb08.Controls.Add(Me.vsb08)
        Me.gb08.Enabled = False
        Me.gb08.Location = New System.Drawing.Point(317, 40)
        Me.gb08.Name = "gb08"
        Me.gb08.Size = New System.Drawing.Size(45, 214)
        Me.gb08.TabIndex = 9
        Me.gb08.TabStop = False
        Me.gb08.Text = "   08"
        '
        'lbl08
        '
        Me.lbl08.AutoSize = True
        Me.lbl08.Location = New System.Drawing.Point(5, 196)
        Me.lbl08.Name = "lbl08"
        Me.lbl08.Size = New System.Drawing.Size(29, 15)
        Me.lbl08.TabIndex = 1
        Me.lbl08.Text = "lb01"
        '
        'vsb08
        '
        Me.vsb08.Location = New System.Drawing.Point(7, 23)
        Me.vsb08.Name = "vsb08"
        Me.vsb08.Size = New System.Drawing.Size(27, 168)
        Me.vsb08.TabIndex = 0
        '
        'gb07
        '
        Me.gb07.BackColor = System.Drawing.Color.DarkCyan
        Me.gb07.Controls.Add(Me.lbl07)
        Me.gb07.Controls.Add(Me.vsb07)
        Me.gb07.Enabled = False
        Me.gb07.Location = New System.Drawing.Point(272, 40)
        Me.gb07.Name = "gb07"
        Me.gb07.Size = New System.Drawing.Size(45, 214)
        Me.gb07.TabIndex = 8
        Me.gb07.TabStop = False
        Me.gb07.Text = "   07"
        '
        'lbl07
        '
        Me.lbl07.AutoSize = True
        Me.lbl07.Location = New System.Drawing.Point(5, 196)
        Me.lbl07.Name = "lbl07"
        Me.lbl07.Size = New System.Drawing.Size(29, 15)
        Me.lbl07.TabIndex = 1
        Me.lbl07.Text = "lb01"
        '
        'vsb07
        '
        Me.vsb07.Location = New System.Drawing.Point(7, 23)
        Me.vsb07.Name = "vsb07"
        Me.vsb07.Size = New System.Drawing.Size(27, 168)
        Me.vsb07.TabIndex = 0
        '
        'gb06
        '
        Me.gb06.BackColor = System.Drawing.Color.DarkCyan
        Me.gb06.Controls.Add(Me.lbl06)
        Me.gb06.Controls.Add(Me.vsb06)
        Me.gb06.Enabled = False
        Me.gb06.Location = New System.Drawing.Point(227, 40)
        Me.gb06.Name = "gb06"
        Me.gb06.Size = New System.Drawing.Size(45, 214)
        Me.gb06.TabIndex = 7
        Me.gb06.TabStop = False
        Me.gb06.Text = "   06"
        '
        'lbl06
        '
        Me.lbl06.AutoSize = True
        Me.lbl06.Location = New System.Drawing.Point(5, 196)
        Me.lbl06.Name = "lbl06"
        Me.lbl06.Size = New System.Drawing.Size(29, 15)
        Me.lbl06.TabIndex = 1
        Me.lbl06.Text = "lb01"
        '
        'vsb06
        '
        Me.vsb06.Location = New System.Drawing.Point(7, 23)
        Me.vsb06.Name = "vsb06"
        Me.vsb06.Size = New System.Drawing.Size(27, 168)
        Me.vsb06.TabIndex = 0
        '
        'gb05
        '
        Me.gb05.BackColor = System.Drawing.Color.DarkCyan
        Me.gb05.Controls.Add(Me.lbl05)
        Me.gb05.Controls.Add(Me.vsb05)
        Me.gb05.Enabled = False
        Me.gb05.Location = New System.Drawing.Point(182, 40)
        Me.gb05.Name = "gb05"
        Me.gb05.Size = New System.Drawing.Size(45, 214)
        Me.gb05.TabIndex = 6
        Me.gb05.TabStop = False
        Me.gb05.Text = "   05"
        '
        'lbl05
        '
        Me.lbl05.AutoSize = True
        Me.lbl05.Location = New System.Drawing.Point(5, 196)
        Me.lbl05.Name = "lbl05"
        Me.lbl05.Size = New System.Drawing.Size(29, 15)
        Me.lbl05.TabIndex = 1
        Me.lbl05.Text = "lb01"
        '
        'vsb05
        '
        Me.vsb05.Location = New System.Drawing.Point(7, 23)
        Me.vsb05.Name = "vsb05"
        Me.vsb05.Size = New System.Drawing.Size(27, 168)
        Me.vsb05.TabIndex = 0
        '
        'gb04
        '
        Me.gb04.BackColor = System.Drawing.Color.DarkCyan
        Me.gb04.Controls.Add(Me.lbl04)
        Me.gb04.Controls.Add(Me.vsb04)
        Me.gb04.Enabled = False
        Me.gb04.Location = New System.Drawing.Point(137, 40)
        Me.gb04.Name = "gb04"
        Me.gb04.Size = New System.Drawing.Size(45, 214)
        Me.gb04.TabIndex = 5
        Me.gb04.TabStop = False
        Me.gb04.Text = "   04"
        '
        'lbl04
        '
        Me.lbl04.AutoSize = True
        Me.lbl04.Location = New System.Drawing.Point(5, 196)
        Me.lbl04.Name = "lbl04"
        Me.lbl04.Size = New System.Drawing.Size(29, 15)
        Me.lbl04.TabIndex = 1
        Me.lbl04.Text = "lb01"
        '
        'vsb04
        '
        Me.vsb04.Location = New System.Drawing.Point(7, 23)
        Me.vsb04.Name = "vsb04"
        Me.vsb04.Size = New System.Drawing.Size(27, 168)
        Me.vsb04.TabIndex = 0
        '
        'gb03
        '
        Me.gb03.BackColor = System.Drawing.Color.DarkCyan
        Me.gb03.Controls.Add(Me.lbl03)
        Me.gb03.Controls.Add(Me.vsb03)
        Me.gb03.Enabled = False
        Me.gb03.Location = New System.Drawing.Point(92, 40)
        Me.gb03.Name = "gb03"
        Me.gb03.Size = New System.Drawing.Size(45, 214)
        Me.gb03.TabIndex = 4
        Me.gb03.TabStop = False
        Me.gb03.Text = "   03"
        '
        'lbl03
        '
        Me.lbl03.AutoSize = True
        Me.lbl03.Location = New System.Drawing.Point(5, 196)
        Me.lbl03.Name = "lbl03"
        Me.lbl03.Size = New System.Drawing.Size(29, 15)
        Me.lbl03.TabIndex = 1
        Me.lbl03.Text = "lb01"
        '
        'vsb03
        '
        Me.vsb03.Location = New System.Drawing.Point(8, 23)
        Me.vsb03.Name = "vsb03"
        Me.vsb03.Size = New System.Drawing.Size(27, 168)
        Me.vsb03.TabIndex = 0
        '
        'gb02
        '
        Me.gb02.BackColor = System.Drawing.Color.DarkCyan
        Me.gb02.Controls.Add(Me.lbl02)
        Me.gb02.Controls.Add(Me.vsb02)
        Me.gb02.Enabled = False
        Me.gb02.Location = New System.Drawing.Point(47, 40)
        Me.gb02.Name = "gb02"
        Me.gb02.Size = New System.Drawing.Size(45, 214)
        Me.gb02.TabIndex = 3
        Me.gb02.TabStop = False
        Me.gb02.Text = "   02"
        '
        'lbl02
        '
        Me.lbl02.AutoSize = True
        Me.lbl02.Location = New System.Drawing.Point(5, 196)
        Me.lbl02.Name = "lbl02"
        Me.lbl02.Size = New System.Drawing.Size(29, 15)
        Me.lbl02.TabIndex = 1
        Me.lbl02.Text = "lb01"
        '
        'vsb02
        '
        Me.vsb02.Location = New System.Drawing.Point(7, 23)
        Me.vsb02.Name = "vsb02"
        Me.vsb02.Size = New System.Drawing.Size(27, 168)
        Me.vsb02.TabIndex = 0
        '
        'gb01
        '
        Me.gb01.BackColor = System.Drawing.Color.DarkCyan
        Me.gb01.Controls.Add(Me.lbl01)
        Me.gb01.Controls.Add(Me.vsb01)
        Me.gb01.Enabled = False
        Me.gb01.Location = New System.Drawing.Point(2, 40)
        Me.gb01.Name = "gb01"
        Me.gb01.Size = New System.Drawing.Size(45, 214)
        Me.gb01.TabIndex = 2
        Me.gb01.TabStop = False
        Me.gb01.Text = "   01"
        '
        'lbl01
        '
        Me.lbl01.AutoSize = True
        Me.lbl01.Location = New System.Drawing.Point(5, 196)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(29, 15)
        Me.lbl01.TabIndex = 1
        Me.lbl01.Text = "lb01"
        '
        'vsb01
        '
        Me.vsb01.Location = New System.Drawing.Point(7, 23)
        Me.vsb01.Name = "vsb01"
        Me.vsb01.Size = New System.Drawing.Size(27, 168)
        Me.vsb01.TabIndex = 0
        '
        'lblfunction
        '
        Me.lblfunction.AutoSize = True
        Me.lblfunction.Location = New System.Drawing.Point(367, 19)
        Me.lblfunction.Name = "lblfunction"
        Me.lblfunction.Size = New System.Drawing.Size(81, 15)
        Me.lblfunction.TabIndex = 1
        Me.lblfunction.Text = "Function : n/a"
        '
        'lblchannel
        '
        Me.lblchannel.AutoSize = True
        Me.lblchannel.Location = New System.Drawing.Point(6, 19)
        Me.lblchannel.Name = "lblchannel"
        Me.lblchannel.Size = New System.Drawing.Size(78, 15)
        Me.lblchannel.TabIndex = 0
        Me.lblchannel.Text = "Channel : n/a"
        '
        'gbsetting
        '
        Me.gbsetting.Controls.Add(Me.lbcuesetting)
        Me.gbsetting.Controls.Add(Me.lbcuesettingh)
        Me.gbsetting.Controls.Add(Me.btncueselect)
        Me.gbsetting.Controls.Add(Me.btncuesave)
        Me.gbsetting.Location = New System.Drawing.Point(625, 423)
        Me.gbsetting.Name = "gbsetting"
        Me.gbsetting.Size = New System.Drawing.Size(336, 93)
        Me.gbsetting.TabIndex = 7
        Me.gbsetting.TabStop = False
        Me.gbsetting.Text = " "
        '
        'lbcuesetting
        '
        Me.lbcuesetting.AutoSize = True
        Me.lbcuesetting.Location = New System.Drawing.Point(11, 33)
        Me.lbcuesetting.Name = "lbcuesetting"
        Me.lbcuesetting.Size = New System.Drawing.Size(30, 15)
        Me.lbcuesetting.TabIndex = 1
        Me.lbcuesetting.Text = "-na-"
        '
        'lbcuesettingh
        '
        Me.lbcuesettingh.AutoSize = True
        Me.lbcuesettingh.Location = New System.Drawing.Point(9, 19)
        Me.lbcuesettingh.Name = "lbcuesettingh"
        Me.lbcuesettingh.Size = New System.Drawing.Size(82, 15)
        Me.lbcuesettingh.TabIndex = 0
        Me.lbcuesettingh.Text = "Device Setting"
        '
        'btncueselect
        '
        Me.btncueselect.Location = New System.Drawing.Point(7, 58)
        Me.btncueselect.Name = "btncueselect"
        Me.btncueselect.Size = New System.Drawing.Size(48, 22)
        Me.btncueselect.TabIndex = 2
        Me.btncueselect.Text = "Select"
        Me.btncueselect.UseVisualStyleBackColor = True
        '
        'btncuesave
        '
        Me.btncuesave.Location = New System.Drawing.Point(274, 60)
        Me.btncuesave.Name = "btncuesave"
        Me.btncuesave.Size = New System.Drawing.Size(54, 22)
        Me.btncuesave.TabIndex = 3
        Me.btncuesave.Text = "Save"
        Me.btncuesave.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnpreview)
        Me.GroupBox1.Controls.Add(Me.btncancel)
        Me.GroupBox1.Controls.Add(Me.btnclear)
        Me.GroupBox1.Controls.Add(Me.Buttonhelp)
        Me.GroupBox1.Location = New System.Drawing.Point(655, 522)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(306, 47)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        '
        'btnpreview
        '
        Me.btnpreview.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnpreview.Location = New System.Drawing.Point(166, 19)
        Me.btnpreview.Name = "btnpreview"
        Me.btnpreview.Size = New System.Drawing.Size(43, 22)
        Me.btnpreview.TabIndex = 2
        Me.btnpreview.Text = "Preview"
        Me.btnpreview.UseVisualStyleBackColor = True
        '
        'btncancel
        '
        Me.btncancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btncancel.Location = New System.Drawing.Point(246, 19)
        Me.btncancel.Name = "btncancel"
        Me.btncancel.Size = New System.Drawing.Size(43, 22)
        Me.btncancel.TabIndex = 3
        Me.btncancel.Text = "Cancel"
        Me.btncancel.UseVisualStyleBackColor = True
        '
        'btnclear
        '
        Me.btnclear.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnclear.Location = New System.Drawing.Point(86, 19)
        Me.btnclear.Name = "btnclear"
        Me.btnclear.Size = New System.Drawing.Size(43, 22)
        Me.btnclear.TabIndex = 1
        Me.btnclear.Text = "Clear"
        Me.btnclear.UseVisualStyleBackColor = True
        '
        'Buttonhelp
        '
        Me.Buttonhelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonhelp.Location = New System.Drawing.Point(6, 19)
        Me.Buttonhelp.Name = "Buttonhelp"
        Me.Buttonhelp.Size = New System.Drawing.Size(43, 22)
        Me.Buttonhelp.TabIndex = 0
        Me.Buttonhelp.Text = "Help"
        Me.Buttonhelp.UseVisualStyleBackColor = True
        '
        'frmCueDMX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(969, 576)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbsetting)
        Me.Controls.Add(Me.gbboard)
        Me.Controls.Add(Me.Buttonv)
        Me.Controls.Add(Me.Buttons)
        Me.Controls.Add(Me.gbIlda)
        Me.Controls.Add(Me.lblDMXDevice)
        Me.Controls.Add(Me.lbladdress)
        Me.Controls.Add(Me.lbactive)
        Me.MaximumSize = New System.Drawing.Size(985, 615)
        Me.MinimumSize = New System.Drawing.Size(985, 615)
        Me.Name = "frmCueDMX"
        Me.Text = "DMX Cue Editor"
        Me.gbIlda.ResumeLayout(False)
        Me.gbIlda.PerformLayout()
        Me.gbboard.ResumeLayout(False)
        Me.gbboard.PerformLayout()
        Me.gb16.ResumeLayout(False)
        Me.gb16.PerformLayout()
        Me.gb15.ResumeLayout(False)
        Me.gb15.PerformLayout()
        Me.gb14.ResumeLayout(False)
        Me.gb14.PerformLayout()
        Me.gb13.ResumeLayout(False)
        Me.gb13.PerformLayout()
        Me.gb12.ResumeLayout(False)
        Me.gb12.PerformLayout()
        Me.gb11.ResumeLayout(False)
        Me.gb11.PerformLayout()
        Me.gb10.ResumeLayout(False)
        Me.gb10.PerformLayout()
        Me.gb09.ResumeLayout(False)
        Me.gb09.PerformLayout()
        Me.gb08.ResumeLayout(False)
        Me.gb08.PerformLayout()
        Me.gb07.ResumeLayout(False)
        Me.gb07.PerformLayout()
        Me.gb06.ResumeLayout(False)
        Me.gb06.PerformLayout()
        Me.gb05.ResumeLayout(False)
        Me.gb05.PerformLayout()
        Me.gb04.ResumeLayout(False)
        Me.gb04.PerformLayout()
        Me.gb03.ResumeLayout(False)
        Me.gb03.PerformLayout()
        Me.gb02.ResumeLayout(False)
        Me.gb02.PerformLayout()
        Me.gb01.ResumeLayout(False)
        Me.gb01.PerformLayout()
        Me.gbsetting.ResumeLayout(False)
        Me.gbsetting.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbactive As Label
    Friend WithEvents lbladdress As Label
    Friend WithEvents lblDMXDevice As Label
    Friend WithEvents gbIlda As GroupBox
    Friend WithEvents btnIldaselect As Button
    Friend WithEvents Buttonv As Button
    Friend WithEvents Buttons As Button
    Friend WithEvents gbboard As GroupBox
    Friend WithEvents lbdescription As ListBox
    Friend WithEvents gb16 As GroupBox
    Friend WithEvents lbl16 As Label
    Friend WithEvents vsb16 As VScrollBar
    Friend WithEvents gb15 As GroupBox
    Friend WithEvents lbl15 As Label
    Friend WithEvents vsb15 As VScrollBar
    Friend WithEvents gb14 As GroupBox
    Friend WithEvents lbl14 As Label
    Friend WithEvents vsb14 As VScrollBar
    Friend WithEvents gb13 As GroupBox
    Friend WithEvents lbl13 As Label
    Friend WithEvents vsb13 As VScrollBar
    Friend WithEvents gb12 As GroupBox
    Friend WithEvents lbl12 As Label
    Friend WithEvents vsb12 As VScrollBar
    Friend WithEvents gb11 As GroupBox
    Friend WithEvents lbl11 As Label
    Friend WithEvents vsb11 As VScrollBar
    Friend WithEvents gb10 As GroupBox
    Friend WithEvents lbl10 As Label
    Friend WithEvents vsb10 As VScrollBar
    Friend WithEvents gb09 As GroupBox
    Friend WithEvents lbl09 As Label
    Friend WithEvents vsb09 As VScrollBar
    Friend WithEvents gb08 As GroupBox
    Friend WithEvents lbl08 As Label
    Friend WithEvents vsb08 As VScrollBar
    Friend WithEvents gb07 As GroupBox
    Friend WithEvents lbl07 As Label
    Friend WithEvents vsb07 As VScrollBar
    Friend WithEvents gb06 As GroupBox
    Friend WithEvents lbl06 As Label
    Friend WithEvents vsb06 As VScrollBar
    Friend WithEvents gb05 As GroupBox
    Friend WithEvents lbl05 As Label
    Friend WithEvents vsb05 As VScrollBar
    Friend WithEvents gb04 As GroupBox
    Friend WithEvents lbl04 As Label
    Friend WithEvents vsb04 As VScrollBar
    Friend WithEvents gb03 As GroupBox
    Friend WithEvents lbl03 As Label
    Friend WithEvents vsb03 As VScrollBar
    Friend WithEvents gb02 As GroupBox
    Friend WithEvents lbl02 As Label
    Friend WithEvents vsb02 As VScrollBar
    Friend WithEvents gb01 As GroupBox
    Friend WithEvents lbl01 As Label
    Friend WithEvents vsb01 As VScrollBar
    Friend WithEvents lblfunction As Label
    Friend WithEvents lblchannel As Label
    Friend WithEvents btnildasave As Button
    Friend WithEvents Btnboardsave As Button
    Friend WithEvents gbsetting As GroupBox
    Friend WithEvents btncuesave As Button
    Friend WithEvents btncueselect As Button
    Friend WithEvents rbildahide As RadioButton
    Friend WithEvents rbildaDisplay As RadioButton
    Friend WithEvents lbcuesetting As Label
    Friend WithEvents lbcuesettingh As Label
    Friend WithEvents btnboardsaveascue As Button
    Friend WithEvents btnildabuildsd As Button
    Friend WithEvents Ucilda As syviFen.ucILDA
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btnpreview As Button
    Friend WithEvents btncancel As Button
    Friend WithEvents btnclear As Button
    Friend WithEvents Buttonhelp As Button
End Class
