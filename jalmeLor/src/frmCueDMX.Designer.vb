<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCueDMX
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
        lbactive = New Label()
        lbladdress = New Label()
        lblDMXDevice = New Label()
        gbIlda = New GroupBox()
        Ucilda1 = New syviFen.ucILDA()
        btndmxsd = New Button()
        rbhide = New RadioButton()
        rbDisplay = New RadioButton()
        btnildasave = New Button()
        btnIldaselect = New Button()
        Buttonv = New Button()
        Buttons = New Button()
        gbboard = New GroupBox()
        btnboardsaveascue = New Button()
        Btnboardsave = New Button()
        lbdescription = New ListBox()
        gb16 = New GroupBox()
        lbl16 = New Label()
        vsb16 = New VScrollBar()
        gb15 = New GroupBox()
        lbl15 = New Label()
        vsb15 = New VScrollBar()
        gb14 = New GroupBox()
        lbl14 = New Label()
        vsb14 = New VScrollBar()
        gb13 = New GroupBox()
        lbl13 = New Label()
        vsb13 = New VScrollBar()
        gb12 = New GroupBox()
        lbl12 = New Label()
        vsb12 = New VScrollBar()
        gb11 = New GroupBox()
        lbl11 = New Label()
        vsb11 = New VScrollBar()
        gb10 = New GroupBox()
        lbl10 = New Label()
        vsb10 = New VScrollBar()
        gb09 = New GroupBox()
        lbl09 = New Label()
        vsb09 = New VScrollBar()
        gb08 = New GroupBox()
        lbl08 = New Label()
        vsb08 = New VScrollBar()
        gb07 = New GroupBox()
        lbl07 = New Label()
        vsb07 = New VScrollBar()
        gb06 = New GroupBox()
        lbl06 = New Label()
        vsb06 = New VScrollBar()
        gb05 = New GroupBox()
        lbl05 = New Label()
        vsb05 = New VScrollBar()
        gb04 = New GroupBox()
        lbl04 = New Label()
        vsb04 = New VScrollBar()
        gb03 = New GroupBox()
        lbl03 = New Label()
        vsb03 = New VScrollBar()
        gb02 = New GroupBox()
        lbl02 = New Label()
        vsb02 = New VScrollBar()
        gb01 = New GroupBox()
        lbl01 = New Label()
        vsb01 = New VScrollBar()
        lblfunction = New Label()
        lblchannel = New Label()
        gbsetting = New GroupBox()
        lbsetting = New Label()
        lbsettingh = New Label()
        btnselectcuefile = New Button()
        btnsettingsave = New Button()
        GroupBox1 = New GroupBox()
        btnpreview = New Button()
        btncancel = New Button()
        btnclear = New Button()
        Buttonhelp = New Button()
        gbIlda.SuspendLayout()
        gbboard.SuspendLayout()
        gb16.SuspendLayout()
        gb15.SuspendLayout()
        gb14.SuspendLayout()
        gb13.SuspendLayout()
        gb12.SuspendLayout()
        gb11.SuspendLayout()
        gb10.SuspendLayout()
        gb09.SuspendLayout()
        gb08.SuspendLayout()
        gb07.SuspendLayout()
        gb06.SuspendLayout()
        gb05.SuspendLayout()
        gb04.SuspendLayout()
        gb03.SuspendLayout()
        gb02.SuspendLayout()
        gb01.SuspendLayout()
        gbsetting.SuspendLayout()
        GroupBox1.SuspendLayout()
        SuspendLayout()
        ' 
        ' lbactive
        ' 
        lbactive.AutoSize = True
        lbactive.Location = New Point(14, 5)
        lbactive.Name = "lbactive"
        lbactive.Size = New Size(0, 15)
        lbactive.TabIndex = 0
        ' 
        ' lbladdress
        ' 
        lbladdress.AutoSize = True
        lbladdress.Location = New Point(169, 9)
        lbladdress.Name = "lbladdress"
        lbladdress.Size = New Size(190, 15)
        lbladdress.TabIndex = 2
        lbladdress.Text = "Device Address : n/a Channels: n/a"
        ' 
        ' lblDMXDevice
        ' 
        lblDMXDevice.AutoSize = True
        lblDMXDevice.Location = New Point(12, 9)
        lblDMXDevice.Name = "lblDMXDevice"
        lblDMXDevice.Size = New Size(151, 15)
        lblDMXDevice.TabIndex = 1
        lblDMXDevice.Text = "DMX Device: click to assign"
        ' 
        ' gbIlda
        ' 
        gbIlda.Controls.Add(Ucilda1)
        gbIlda.Controls.Add(btndmxsd)
        gbIlda.Controls.Add(rbhide)
        gbIlda.Controls.Add(rbDisplay)
        gbIlda.Controls.Add(btnildasave)
        gbIlda.Controls.Add(btnIldaselect)
        gbIlda.Enabled = False
        gbIlda.Location = New Point(625, 27)
        gbIlda.Name = "gbIlda"
        gbIlda.Size = New Size(336, 390)
        gbIlda.TabIndex = 6
        gbIlda.TabStop = False
        gbIlda.Tag = "0"
        gbIlda.Text = "ILDA"
        ' 
        ' Ucilda1
        ' 
        Ucilda1.BorderStyle = BorderStyle.FixedSingle
        Ucilda1.Location = New Point(7, 22)
        Ucilda1.MaximumSize = New Size(320, 330)
        Ucilda1.MinimumSize = New Size(320, 330)
        Ucilda1.Name = "Ucilda1"
        Ucilda1.Size = New Size(320, 330)
        Ucilda1.TabIndex = 0
        ' 
        ' btndmxsd
        ' 
        btndmxsd.Location = New Point(194, 360)
        btndmxsd.Name = "btndmxsd"
        btndmxsd.Size = New Size(70, 23)
        btndmxsd.TabIndex = 3
        btndmxsd.Text = "Build SD"
        btndmxsd.UseVisualStyleBackColor = True
        ' 
        ' rbhide
        ' 
        rbhide.AutoSize = True
        rbhide.Location = New Point(138, 364)
        rbhide.Name = "rbhide"
        rbhide.Size = New Size(50, 19)
        rbhide.TabIndex = 2
        rbhide.TabStop = True
        rbhide.Text = "Hide"
        rbhide.UseVisualStyleBackColor = True
        ' 
        ' rbDisplay
        ' 
        rbDisplay.AutoSize = True
        rbDisplay.Location = New Point(70, 364)
        rbDisplay.Name = "rbDisplay"
        rbDisplay.Size = New Size(63, 19)
        rbDisplay.TabIndex = 1
        rbDisplay.TabStop = True
        rbDisplay.Text = "Display"
        rbDisplay.UseVisualStyleBackColor = True
        ' 
        ' btnildasave
        ' 
        btnildasave.Location = New Point(276, 362)
        btnildasave.Name = "btnildasave"
        btnildasave.Size = New Size(54, 21)
        btnildasave.TabIndex = 5
        btnildasave.Text = "Save"
        btnildasave.UseVisualStyleBackColor = True
        ' 
        ' btnIldaselect
        ' 
        btnIldaselect.Location = New Point(6, 362)
        btnIldaselect.Name = "btnIldaselect"
        btnIldaselect.Size = New Size(48, 22)
        btnIldaselect.TabIndex = 4
        btnIldaselect.Text = "Select"
        btnIldaselect.UseVisualStyleBackColor = True
        ' 
        ' Buttonv
        ' 
        Buttonv.Location = New Point(940, 5)
        Buttonv.Name = "Buttonv"
        Buttonv.Size = New Size(21, 23)
        Buttonv.TabIndex = 4
        Buttonv.Text = "v"
        Buttonv.UseVisualStyleBackColor = True
        ' 
        ' Buttons
        ' 
        Buttons.Location = New Point(913, 5)
        Buttons.Name = "Buttons"
        Buttons.Size = New Size(21, 23)
        Buttons.TabIndex = 3
        Buttons.Text = "s"
        Buttons.UseVisualStyleBackColor = True
        ' 
        ' gbboard
        ' 
        gbboard.Controls.Add(btnboardsaveascue)
        gbboard.Controls.Add(Btnboardsave)
        gbboard.Controls.Add(lbdescription)
        gbboard.Controls.Add(gb16)
        gbboard.Controls.Add(gb15)
        gbboard.Controls.Add(gb14)
        gbboard.Controls.Add(gb13)
        gbboard.Controls.Add(gb12)
        gbboard.Controls.Add(gb11)
        gbboard.Controls.Add(gb10)
        gbboard.Controls.Add(gb09)
        gbboard.Controls.Add(gb08)
        gbboard.Controls.Add(gb07)
        gbboard.Controls.Add(gb06)
        gbboard.Controls.Add(gb05)
        gbboard.Controls.Add(gb04)
        gbboard.Controls.Add(gb03)
        gbboard.Controls.Add(gb02)
        gbboard.Controls.Add(gb01)
        gbboard.Controls.Add(lblfunction)
        gbboard.Controls.Add(lblchannel)
        gbboard.Location = New Point(4, 27)
        gbboard.Name = "gbboard"
        gbboard.Size = New Size(615, 507)
        gbboard.TabIndex = 5
        gbboard.TabStop = False
        gbboard.Text = "DMX Board"
        ' 
        ' btnboardsaveascue
        ' 
        btnboardsaveascue.Location = New Point(3, 483)
        btnboardsaveascue.Name = "btnboardsaveascue"
        btnboardsaveascue.Size = New Size(104, 21)
        btnboardsaveascue.TabIndex = 19
        btnboardsaveascue.Text = "Save as CueFile"
        btnboardsaveascue.UseVisualStyleBackColor = True
        ' 
        ' Btnboardsave
        ' 
        Btnboardsave.Location = New Point(552, 483)
        Btnboardsave.Name = "Btnboardsave"
        Btnboardsave.Size = New Size(54, 21)
        Btnboardsave.TabIndex = 20
        Btnboardsave.Text = "Save"
        Btnboardsave.UseVisualStyleBackColor = True
        ' 
        ' lbdescription
        ' 
        lbdescription.FormattingEnabled = True
        lbdescription.ItemHeight = 15
        lbdescription.Location = New Point(367, 38)
        lbdescription.Name = "lbdescription"
        lbdescription.Size = New Size(239, 439)
        lbdescription.TabIndex = 18
        ' 
        ' gb16
        ' 
        gb16.BackColor = Color.DarkCyan
        gb16.Controls.Add(lbl16)
        gb16.Controls.Add(vsb16)
        gb16.Enabled = False
        gb16.Location = New Point(317, 260)
        gb16.Name = "gb16"
        gb16.Size = New Size(45, 214)
        gb16.TabIndex = 17
        gb16.TabStop = False
        gb16.Text = "   16"
        ' 
        ' lbl16
        ' 
        lbl16.AutoSize = True
        lbl16.Location = New Point(5, 196)
        lbl16.Name = "lbl16"
        lbl16.Size = New Size(29, 15)
        lbl16.TabIndex = 1
        lbl16.Text = "lb01"
        ' 
        ' vsb16
        ' 
        vsb16.Location = New Point(5, 23)
        vsb16.Name = "vsb16"
        vsb16.Size = New Size(27, 168)
        vsb16.TabIndex = 0
        ' 
        ' gb15
        ' 
        gb15.BackColor = Color.DarkCyan
        gb15.Controls.Add(lbl15)
        gb15.Controls.Add(vsb15)
        gb15.Enabled = False
        gb15.Location = New Point(272, 260)
        gb15.Name = "gb15"
        gb15.Size = New Size(45, 214)
        gb15.TabIndex = 16
        gb15.TabStop = False
        gb15.Text = "   15"
        ' 
        ' lbl15
        ' 
        lbl15.AutoSize = True
        lbl15.Location = New Point(5, 196)
        lbl15.Name = "lbl15"
        lbl15.Size = New Size(29, 15)
        lbl15.TabIndex = 1
        lbl15.Text = "lb01"
        ' 
        ' vsb15
        ' 
        vsb15.Location = New Point(5, 23)
        vsb15.Name = "vsb15"
        vsb15.Size = New Size(27, 168)
        vsb15.TabIndex = 0
        ' 
        ' gb14
        ' 
        gb14.BackColor = Color.DarkCyan
        gb14.Controls.Add(lbl14)
        gb14.Controls.Add(vsb14)
        gb14.Enabled = False
        gb14.Location = New Point(227, 260)
        gb14.Name = "gb14"
        gb14.Size = New Size(45, 214)
        gb14.TabIndex = 15
        gb14.TabStop = False
        gb14.Text = "   14"
        ' 
        ' lbl14
        ' 
        lbl14.AutoSize = True
        lbl14.Location = New Point(5, 196)
        lbl14.Name = "lbl14"
        lbl14.Size = New Size(29, 15)
        lbl14.TabIndex = 1
        lbl14.Text = "lb01"
        ' 
        ' vsb14
        ' 
        vsb14.Location = New Point(5, 23)
        vsb14.Name = "vsb14"
        vsb14.Size = New Size(27, 168)
        vsb14.TabIndex = 0
        ' 
        ' gb13
        ' 
        gb13.BackColor = Color.DarkCyan
        gb13.Controls.Add(lbl13)
        gb13.Controls.Add(vsb13)
        gb13.Enabled = False
        gb13.Location = New Point(182, 260)
        gb13.Name = "gb13"
        gb13.Size = New Size(45, 214)
        gb13.TabIndex = 14
        gb13.TabStop = False
        gb13.Text = "   13"
        ' 
        ' lbl13
        ' 
        lbl13.AutoSize = True
        lbl13.Location = New Point(5, 196)
        lbl13.Name = "lbl13"
        lbl13.Size = New Size(29, 15)
        lbl13.TabIndex = 1
        lbl13.Text = "lb01"
        ' 
        ' vsb13
        ' 
        vsb13.Location = New Point(5, 23)
        vsb13.Name = "vsb13"
        vsb13.Size = New Size(27, 168)
        vsb13.TabIndex = 0
        ' 
        ' gb12
        ' 
        gb12.BackColor = Color.DarkCyan
        gb12.Controls.Add(lbl12)
        gb12.Controls.Add(vsb12)
        gb12.Enabled = False
        gb12.Location = New Point(137, 260)
        gb12.Name = "gb12"
        gb12.Size = New Size(45, 214)
        gb12.TabIndex = 13
        gb12.TabStop = False
        gb12.Text = "   12"
        ' 
        ' lbl12
        ' 
        lbl12.AutoSize = True
        lbl12.Location = New Point(5, 196)
        lbl12.Name = "lbl12"
        lbl12.Size = New Size(29, 15)
        lbl12.TabIndex = 1
        lbl12.Text = "lb01"
        ' 
        ' vsb12
        ' 
        vsb12.Location = New Point(5, 23)
        vsb12.Name = "vsb12"
        vsb12.Size = New Size(27, 168)
        vsb12.TabIndex = 0
        ' 
        ' gb11
        ' 
        gb11.BackColor = Color.DarkCyan
        gb11.Controls.Add(lbl11)
        gb11.Controls.Add(vsb11)
        gb11.Enabled = False
        gb11.Location = New Point(92, 260)
        gb11.Name = "gb11"
        gb11.Size = New Size(45, 214)
        gb11.TabIndex = 12
        gb11.TabStop = False
        gb11.Text = "   11"
        ' 
        ' lbl11
        ' 
        lbl11.AutoSize = True
        lbl11.Location = New Point(5, 196)
        lbl11.Name = "lbl11"
        lbl11.Size = New Size(29, 15)
        lbl11.TabIndex = 1
        lbl11.Text = "lb01"
        ' 
        ' vsb11
        ' 
        vsb11.Location = New Point(5, 23)
        vsb11.Name = "vsb11"
        vsb11.Size = New Size(27, 168)
        vsb11.TabIndex = 0
        ' 
        ' gb10
        ' 
        gb10.BackColor = Color.DarkCyan
        gb10.Controls.Add(lbl10)
        gb10.Controls.Add(vsb10)
        gb10.Enabled = False
        gb10.Location = New Point(47, 260)
        gb10.Name = "gb10"
        gb10.Size = New Size(45, 214)
        gb10.TabIndex = 11
        gb10.TabStop = False
        gb10.Text = "   10"
        ' 
        ' lbl10
        ' 
        lbl10.AutoSize = True
        lbl10.Location = New Point(5, 196)
        lbl10.Name = "lbl10"
        lbl10.Size = New Size(29, 15)
        lbl10.TabIndex = 1
        lbl10.Text = "lb01"
        ' 
        ' vsb10
        ' 
        vsb10.Location = New Point(5, 23)
        vsb10.Name = "vsb10"
        vsb10.Size = New Size(27, 168)
        vsb10.TabIndex = 0
        ' 
        ' gb09
        ' 
        gb09.BackColor = Color.DarkCyan
        gb09.Controls.Add(lbl09)
        gb09.Controls.Add(vsb09)
        gb09.Enabled = False
        gb09.Location = New Point(2, 260)
        gb09.Name = "gb09"
        gb09.Size = New Size(45, 214)
        gb09.TabIndex = 10
        gb09.TabStop = False
        gb09.Text = "   09"
        ' 
        ' lbl09
        ' 
        lbl09.AutoSize = True
        lbl09.Location = New Point(5, 196)
        lbl09.Name = "lbl09"
        lbl09.Size = New Size(29, 15)
        lbl09.TabIndex = 1
        lbl09.Text = "lb01"
        ' 
        ' vsb09
        ' 
        vsb09.Location = New Point(5, 23)
        vsb09.Name = "vsb09"
        vsb09.Size = New Size(27, 168)
        vsb09.TabIndex = 0
        ' 
        ' gb08
        ' 
        gb08.BackColor = Color.DarkCyan
        gb08.Controls.Add(lbl08)
        gb08.Controls.Add(vsb08)
        gb08.Enabled = False
        gb08.Location = New Point(317, 40)
        gb08.Name = "gb08"
        gb08.Size = New Size(45, 214)
        gb08.TabIndex = 9
        gb08.TabStop = False
        gb08.Text = "   08"
        ' 
        ' lbl08
        ' 
        lbl08.AutoSize = True
        lbl08.Location = New Point(5, 196)
        lbl08.Name = "lbl08"
        lbl08.Size = New Size(29, 15)
        lbl08.TabIndex = 1
        lbl08.Text = "lb01"
        ' 
        ' vsb08
        ' 
        vsb08.Location = New Point(7, 23)
        vsb08.Name = "vsb08"
        vsb08.Size = New Size(27, 168)
        vsb08.TabIndex = 0
        ' 
        ' gb07
        ' 
        gb07.BackColor = Color.DarkCyan
        gb07.Controls.Add(lbl07)
        gb07.Controls.Add(vsb07)
        gb07.Enabled = False
        gb07.Location = New Point(272, 40)
        gb07.Name = "gb07"
        gb07.Size = New Size(45, 214)
        gb07.TabIndex = 8
        gb07.TabStop = False
        gb07.Text = "   07"
        ' 
        ' lbl07
        ' 
        lbl07.AutoSize = True
        lbl07.Location = New Point(5, 196)
        lbl07.Name = "lbl07"
        lbl07.Size = New Size(29, 15)
        lbl07.TabIndex = 1
        lbl07.Text = "lb01"
        ' 
        ' vsb07
        ' 
        vsb07.Location = New Point(7, 23)
        vsb07.Name = "vsb07"
        vsb07.Size = New Size(27, 168)
        vsb07.TabIndex = 0
        ' 
        ' gb06
        ' 
        gb06.BackColor = Color.DarkCyan
        gb06.Controls.Add(lbl06)
        gb06.Controls.Add(vsb06)
        gb06.Enabled = False
        gb06.Location = New Point(227, 40)
        gb06.Name = "gb06"
        gb06.Size = New Size(45, 214)
        gb06.TabIndex = 7
        gb06.TabStop = False
        gb06.Text = "   06"
        ' 
        ' lbl06
        ' 
        lbl06.AutoSize = True
        lbl06.Location = New Point(5, 196)
        lbl06.Name = "lbl06"
        lbl06.Size = New Size(29, 15)
        lbl06.TabIndex = 1
        lbl06.Text = "lb01"
        ' 
        ' vsb06
        ' 
        vsb06.Location = New Point(7, 23)
        vsb06.Name = "vsb06"
        vsb06.Size = New Size(27, 168)
        vsb06.TabIndex = 0
        ' 
        ' gb05
        ' 
        gb05.BackColor = Color.DarkCyan
        gb05.Controls.Add(lbl05)
        gb05.Controls.Add(vsb05)
        gb05.Enabled = False
        gb05.Location = New Point(182, 40)
        gb05.Name = "gb05"
        gb05.Size = New Size(45, 214)
        gb05.TabIndex = 6
        gb05.TabStop = False
        gb05.Text = "   05"
        ' 
        ' lbl05
        ' 
        lbl05.AutoSize = True
        lbl05.Location = New Point(5, 196)
        lbl05.Name = "lbl05"
        lbl05.Size = New Size(29, 15)
        lbl05.TabIndex = 1
        lbl05.Text = "lb01"
        ' 
        ' vsb05
        ' 
        vsb05.Location = New Point(7, 23)
        vsb05.Name = "vsb05"
        vsb05.Size = New Size(27, 168)
        vsb05.TabIndex = 0
        ' 
        ' gb04
        ' 
        gb04.BackColor = Color.DarkCyan
        gb04.Controls.Add(lbl04)
        gb04.Controls.Add(vsb04)
        gb04.Enabled = False
        gb04.Location = New Point(137, 40)
        gb04.Name = "gb04"
        gb04.Size = New Size(45, 214)
        gb04.TabIndex = 5
        gb04.TabStop = False
        gb04.Text = "   04"
        ' 
        ' lbl04
        ' 
        lbl04.AutoSize = True
        lbl04.Location = New Point(5, 196)
        lbl04.Name = "lbl04"
        lbl04.Size = New Size(29, 15)
        lbl04.TabIndex = 1
        lbl04.Text = "lb01"
        ' 
        ' vsb04
        ' 
        vsb04.Location = New Point(7, 23)
        vsb04.Name = "vsb04"
        vsb04.Size = New Size(27, 168)
        vsb04.TabIndex = 0
        ' 
        ' gb03
        ' 
        gb03.BackColor = Color.DarkCyan
        gb03.Controls.Add(lbl03)
        gb03.Controls.Add(vsb03)
        gb03.Enabled = False
        gb03.Location = New Point(92, 40)
        gb03.Name = "gb03"
        gb03.Size = New Size(45, 214)
        gb03.TabIndex = 4
        gb03.TabStop = False
        gb03.Text = "   03"
        ' 
        ' lbl03
        ' 
        lbl03.AutoSize = True
        lbl03.Location = New Point(5, 196)
        lbl03.Name = "lbl03"
        lbl03.Size = New Size(29, 15)
        lbl03.TabIndex = 1
        lbl03.Text = "lb01"
        ' 
        ' vsb03
        ' 
        vsb03.Location = New Point(8, 23)
        vsb03.Name = "vsb03"
        vsb03.Size = New Size(27, 168)
        vsb03.TabIndex = 0
        ' 
        ' gb02
        ' 
        gb02.BackColor = Color.DarkCyan
        gb02.Controls.Add(lbl02)
        gb02.Controls.Add(vsb02)
        gb02.Enabled = False
        gb02.Location = New Point(47, 40)
        gb02.Name = "gb02"
        gb02.Size = New Size(45, 214)
        gb02.TabIndex = 3
        gb02.TabStop = False
        gb02.Text = "   02"
        ' 
        ' lbl02
        ' 
        lbl02.AutoSize = True
        lbl02.Location = New Point(5, 196)
        lbl02.Name = "lbl02"
        lbl02.Size = New Size(29, 15)
        lbl02.TabIndex = 1
        lbl02.Text = "lb01"
        ' 
        ' vsb02
        ' 
        vsb02.Location = New Point(7, 23)
        vsb02.Name = "vsb02"
        vsb02.Size = New Size(27, 168)
        vsb02.TabIndex = 0
        ' 
        ' gb01
        ' 
        gb01.BackColor = Color.DarkCyan
        gb01.Controls.Add(lbl01)
        gb01.Controls.Add(vsb01)
        gb01.Enabled = False
        gb01.Location = New Point(2, 40)
        gb01.Name = "gb01"
        gb01.Size = New Size(45, 214)
        gb01.TabIndex = 2
        gb01.TabStop = False
        gb01.Text = "   01"
        ' 
        ' lbl01
        ' 
        lbl01.AutoSize = True
        lbl01.Location = New Point(5, 196)
        lbl01.Name = "lbl01"
        lbl01.Size = New Size(29, 15)
        lbl01.TabIndex = 1
        lbl01.Text = "lb01"
        ' 
        ' vsb01
        ' 
        vsb01.Location = New Point(7, 23)
        vsb01.Name = "vsb01"
        vsb01.Size = New Size(27, 168)
        vsb01.TabIndex = 0
        ' 
        ' lblfunction
        ' 
        lblfunction.AutoSize = True
        lblfunction.Location = New Point(144, 19)
        lblfunction.Name = "lblfunction"
        lblfunction.Size = New Size(81, 15)
        lblfunction.TabIndex = 1
        lblfunction.Text = "Function : n/a"
        ' 
        ' lblchannel
        ' 
        lblchannel.AutoSize = True
        lblchannel.Location = New Point(6, 19)
        lblchannel.Name = "lblchannel"
        lblchannel.Size = New Size(78, 15)
        lblchannel.TabIndex = 0
        lblchannel.Text = "Channel : n/a"
        ' 
        ' gbsetting
        ' 
        gbsetting.Controls.Add(lbsetting)
        gbsetting.Controls.Add(lbsettingh)
        gbsetting.Controls.Add(btnselectcuefile)
        gbsetting.Controls.Add(btnsettingsave)
        gbsetting.Location = New Point(625, 423)
        gbsetting.Name = "gbsetting"
        gbsetting.Size = New Size(336, 93)
        gbsetting.TabIndex = 7
        gbsetting.TabStop = False
        gbsetting.Text = "Cue File"
        ' 
        ' lbsetting
        ' 
        lbsetting.AutoSize = True
        lbsetting.Location = New Point(11, 33)
        lbsetting.Name = "lbsetting"
        lbsetting.Size = New Size(30, 15)
        lbsetting.TabIndex = 1
        lbsetting.Text = "-na-"
        ' 
        ' lbsettingh
        ' 
        lbsettingh.AutoSize = True
        lbsettingh.Location = New Point(9, 19)
        lbsettingh.Name = "lbsettingh"
        lbsettingh.Size = New Size(82, 15)
        lbsettingh.TabIndex = 0
        lbsettingh.Text = "Device Setting"
        ' 
        ' btnselectcuefile
        ' 
        btnselectcuefile.Location = New Point(7, 58)
        btnselectcuefile.Name = "btnselectcuefile"
        btnselectcuefile.Size = New Size(48, 22)
        btnselectcuefile.TabIndex = 2
        btnselectcuefile.Text = "Select"
        btnselectcuefile.UseVisualStyleBackColor = True
        ' 
        ' btnsettingsave
        ' 
        btnsettingsave.Location = New Point(274, 60)
        btnsettingsave.Name = "btnsettingsave"
        btnsettingsave.Size = New Size(54, 21)
        btnsettingsave.TabIndex = 3
        btnsettingsave.Text = "Save"
        btnsettingsave.UseVisualStyleBackColor = True
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(btnpreview)
        GroupBox1.Controls.Add(btncancel)
        GroupBox1.Controls.Add(btnclear)
        GroupBox1.Controls.Add(Buttonhelp)
        GroupBox1.Location = New Point(655, 522)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(306, 47)
        GroupBox1.TabIndex = 8
        GroupBox1.TabStop = False
        ' 
        ' btnpreview
        ' 
        btnpreview.Font = New Font("Microsoft Sans Serif", 6F)
        btnpreview.Location = New Point(166, 19)
        btnpreview.Name = "btnpreview"
        btnpreview.Size = New Size(43, 22)
        btnpreview.TabIndex = 2
        btnpreview.Text = "Preview"
        btnpreview.UseVisualStyleBackColor = True
        ' 
        ' btncancel
        ' 
        btncancel.Font = New Font("Microsoft Sans Serif", 6F)
        btncancel.Location = New Point(246, 19)
        btncancel.Name = "btncancel"
        btncancel.Size = New Size(43, 22)
        btncancel.TabIndex = 3
        btncancel.Text = "Cancel"
        btncancel.UseVisualStyleBackColor = True
        ' 
        ' btnclear
        ' 
        btnclear.Font = New Font("Microsoft Sans Serif", 6F)
        btnclear.Location = New Point(86, 19)
        btnclear.Name = "btnclear"
        btnclear.Size = New Size(43, 22)
        btnclear.TabIndex = 1
        btnclear.Text = "Clear"
        btnclear.UseVisualStyleBackColor = True
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonhelp.Location = New Point(6, 19)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(43, 22)
        Buttonhelp.TabIndex = 0
        Buttonhelp.Text = "Help"
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' frmCueDMX
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(969, 576)
        ControlBox = False
        Controls.Add(GroupBox1)
        Controls.Add(gbsetting)
        Controls.Add(gbboard)
        Controls.Add(Buttonv)
        Controls.Add(Buttons)
        Controls.Add(gbIlda)
        Controls.Add(lblDMXDevice)
        Controls.Add(lbladdress)
        Controls.Add(lbactive)
        MaximumSize = New Size(985, 615)
        MinimumSize = New Size(985, 615)
        Name = "frmCueDMX"
        Text = "DMX Cue Editor"
        gbIlda.ResumeLayout(False)
        gbIlda.PerformLayout()
        gbboard.ResumeLayout(False)
        gbboard.PerformLayout()
        gb16.ResumeLayout(False)
        gb16.PerformLayout()
        gb15.ResumeLayout(False)
        gb15.PerformLayout()
        gb14.ResumeLayout(False)
        gb14.PerformLayout()
        gb13.ResumeLayout(False)
        gb13.PerformLayout()
        gb12.ResumeLayout(False)
        gb12.PerformLayout()
        gb11.ResumeLayout(False)
        gb11.PerformLayout()
        gb10.ResumeLayout(False)
        gb10.PerformLayout()
        gb09.ResumeLayout(False)
        gb09.PerformLayout()
        gb08.ResumeLayout(False)
        gb08.PerformLayout()
        gb07.ResumeLayout(False)
        gb07.PerformLayout()
        gb06.ResumeLayout(False)
        gb06.PerformLayout()
        gb05.ResumeLayout(False)
        gb05.PerformLayout()
        gb04.ResumeLayout(False)
        gb04.PerformLayout()
        gb03.ResumeLayout(False)
        gb03.PerformLayout()
        gb02.ResumeLayout(False)
        gb02.PerformLayout()
        gb01.ResumeLayout(False)
        gb01.PerformLayout()
        gbsetting.ResumeLayout(False)
        gbsetting.PerformLayout()
        GroupBox1.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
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
    Friend WithEvents btnsettingsave As Button
    Friend WithEvents btnselectcuefile As Button
    Friend WithEvents rbhide As RadioButton
    Friend WithEvents rbDisplay As RadioButton
    Friend WithEvents lbsetting As Label
    Friend WithEvents lbsettingh As Label
    Friend WithEvents btnboardsaveascue As Button
    Friend WithEvents btndmxsd As Button
    Friend WithEvents Ucilda1 As syviFen.ucILDA
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btnpreview As Button
    Friend WithEvents btncancel As Button
    Friend WithEvents btnclear As Button
    Friend WithEvents Buttonhelp As Button
End Class
