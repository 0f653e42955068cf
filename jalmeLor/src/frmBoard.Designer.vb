<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmBoard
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
        Me.gb01 = New System.Windows.Forms.GroupBox()
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.vsb01 = New System.Windows.Forms.VScrollBar()
        Me.gb02 = New System.Windows.Forms.GroupBox()
        Me.lbl02 = New System.Windows.Forms.Label()
        Me.vsb02 = New System.Windows.Forms.VScrollBar()
        Me.gb03 = New System.Windows.Forms.GroupBox()
        Me.lbl03 = New System.Windows.Forms.Label()
        Me.vsb03 = New System.Windows.Forms.VScrollBar()
        Me.gb04 = New System.Windows.Forms.GroupBox()
        Me.lbl04 = New System.Windows.Forms.Label()
        Me.vsb04 = New System.Windows.Forms.VScrollBar()
        Me.gb05 = New System.Windows.Forms.GroupBox()
        Me.lbl05 = New System.Windows.Forms.Label()
        Me.vsb05 = New System.Windows.Forms.VScrollBar()
        Me.gb06 = New System.Windows.Forms.GroupBox()
        Me.lbl06 = New System.Windows.Forms.Label()
        Me.vsb06 = New System.Windows.Forms.VScrollBar()
        Me.gb07 = New System.Windows.Forms.GroupBox()
        Me.lbl07 = New System.Windows.Forms.Label()
        Me.vsb07 = New System.Windows.Forms.VScrollBar()
        Me.gb08 = New System.Windows.Forms.GroupBox()
        Me.lbl08 = New System.Windows.Forms.Label()
        Me.vsb08 = New System.Windows.Forms.VScrollBar()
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
        Me.lbactive = New System.Windows.Forms.Label()
        Me.lbdescription = New System.Windows.Forms.ListBox()
        Me.lblchannel = New System.Windows.Forms.Label()
        Me.lblfunction = New System.Windows.Forms.Label()
        Me.lbladdress = New System.Windows.Forms.Label()
        Me.lblDMXDevice = New System.Windows.Forms.Label()
        Me.GroupBoxPresets = New System.Windows.Forms.GroupBox()
        Me.Labelsetting = New System.Windows.Forms.Label()
        Me.LabelPreseth = New System.Windows.Forms.Label()
        Me.ButtonLoadsetting = New System.Windows.Forms.Button()
        Me.ButtonSavesetting = New System.Windows.Forms.Button()
        Me.GroupBoxBoard = New System.Windows.Forms.GroupBox()
        Me.Labelboard = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.bLoadboard = New System.Windows.Forms.Button()
        Me.bSaveboard = New System.Windows.Forms.Button()
        Me.GroupBoxIlda = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Labelilda = New System.Windows.Forms.Label()
        Me.LabelILDAh = New System.Windows.Forms.Label()
        Me.ButtonSelectIlda = New System.Windows.Forms.Button()
        Me.gb01.SuspendLayout()
        Me.gb02.SuspendLayout()
        Me.gb03.SuspendLayout()
        Me.gb04.SuspendLayout()
        Me.gb05.SuspendLayout()
        Me.gb06.SuspendLayout()
        Me.gb07.SuspendLayout()
        Me.gb08.SuspendLayout()
        Me.gb16.SuspendLayout()
        Me.gb15.SuspendLayout()
        Me.gb14.SuspendLayout()
        Me.gb13.SuspendLayout()
        Me.gb12.SuspendLayout()
        Me.gb11.SuspendLayout()
        Me.gb10.SuspendLayout()
        Me.gb09.SuspendLayout()
        Me.GroupBoxPresets.SuspendLayout()
        Me.GroupBoxBoard.SuspendLayout()
        Me.GroupBoxIlda.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gb01
        '
        Me.gb01.BackColor = System.Drawing.Color.DarkCyan
        Me.gb01.Controls.Add(Me.lbl01)
        Me.gb01.Controls.Add(Me.vsb01)
        Me.gb01.Enabled = False
        Me.gb01.Location = New System.Drawing.Point(14, 52)
        Me.gb01.Name = "gb01"
        Me.gb01.Size = New System.Drawing.Size(45, 214)
        Me.gb01.TabIndex = 6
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
        'gb02
        '
        Me.gb02.BackColor = System.Drawing.Color.DarkCyan
        Me.gb02.Controls.Add(Me.lbl02)
        Me.gb02.Controls.Add(Me.vsb02)
        Me.gb02.Enabled = False
        Me.gb02.Location = New System.Drawing.Point(59, 52)
        Me.gb02.Name = "gb02"
        Me.gb02.Size = New System.Drawing.Size(45, 214)
        Me.gb02.TabIndex = 7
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
        'gb03
        '
        Me.gb03.BackColor = System.Drawing.Color.DarkCyan
        Me.gb03.Controls.Add(Me.lbl03)
        Me.gb03.Controls.Add(Me.vsb03)
        Me.gb03.Enabled = False
        Me.gb03.Location = New System.Drawing.Point(104, 52)
        Me.gb03.Name = "gb03"
        Me.gb03.Size = New System.Drawing.Size(45, 214)
        Me.gb03.TabIndex = 8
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
        'gb04
        '
        Me.gb04.BackColor = System.Drawing.Color.DarkCyan
        Me.gb04.Controls.Add(Me.lbl04)
        Me.gb04.Controls.Add(Me.vsb04)
        Me.gb04.Enabled = False
        Me.gb04.Location = New System.Drawing.Point(149, 52)
        Me.gb04.Name = "gb04"
        Me.gb04.Size = New System.Drawing.Size(45, 214)
        Me.gb04.TabIndex = 9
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
        'gb05
        '
        Me.gb05.BackColor = System.Drawing.Color.DarkCyan
        Me.gb05.Controls.Add(Me.lbl05)
        Me.gb05.Controls.Add(Me.vsb05)
        Me.gb05.Enabled = False
        Me.gb05.Location = New System.Drawing.Point(194, 52)
        Me.gb05.Name = "gb05"
        Me.gb05.Size = New System.Drawing.Size(45, 214)
        Me.gb05.TabIndex = 10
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
        'gb06
        '
        Me.gb06.BackColor = System.Drawing.Color.DarkCyan
        Me.gb06.Controls.Add(Me.lbl06)
        Me.gb06.Controls.Add(Me.vsb06)
        Me.gb06.Enabled = False
        Me.gb06.Location = New System.Drawing.Point(239, 52)
        Me.gb06.Name = "gb06"
        Me.gb06.Size = New System.Drawing.Size(45, 214)
        Me.gb06.TabIndex = 11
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
        'gb07
        '
        Me.gb07.BackColor = System.Drawing.Color.DarkCyan
        Me.gb07.Controls.Add(Me.lbl07)
        Me.gb07.Controls.Add(Me.vsb07)
        Me.gb07.Enabled = False
        Me.gb07.Location = New System.Drawing.Point(284, 52)
        Me.gb07.Name = "gb07"
        Me.gb07.Size = New System.Drawing.Size(45, 214)
        Me.gb07.TabIndex = 12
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
        'gb08
        '
        Me.gb08.BackColor = System.Drawing.Color.DarkCyan
        Me.gb08.Controls.Add(Me.lbl08)
        Me.gb08.Controls.Add(Me.vsb08)
        Me.gb08.Enabled = False
        Me.gb08.Location = New System.Drawing.Point(329, 52)
        Me.gb08.Name = "gb08"
        Me.gb08.Size = New System.Drawing.Size(45, 214)
        Me.gb08.TabIndex = 13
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
        'gb16
        '
        Me.gb16.BackColor = System.Drawing.Color.DarkCyan
        Me.gb16.Controls.Add(Me.lbl16)
        Me.gb16.Controls.Add(Me.vsb16)
        Me.gb16.Enabled = False
        Me.gb16.Location = New System.Drawing.Point(329, 272)
        Me.gb16.Name = "gb16"
        Me.gb16.Size = New System.Drawing.Size(45, 214)
        Me.gb16.TabIndex = 22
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
        Me.gb15.Location = New System.Drawing.Point(284, 272)
        Me.gb15.Name = "gb15"
        Me.gb15.Size = New System.Drawing.Size(45, 214)
        Me.gb15.TabIndex = 21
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
        Me.gb14.Location = New System.Drawing.Point(239, 272)
        Me.gb14.Name = "gb14"
        Me.gb14.Size = New System.Drawing.Size(45, 214)
        Me.gb14.TabIndex = 20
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
        Me.gb13.Location = New System.Drawing.Point(194, 272)
        Me.gb13.Name = "gb13"
        Me.gb13.Size = New System.Drawing.Size(45, 214)
        Me.gb13.TabIndex = 19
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
        Me.gb12.Location = New System.Drawing.Point(149, 272)
        Me.gb12.Name = "gb12"
        Me.gb12.Size = New System.Drawing.Size(45, 214)
        Me.gb12.TabIndex = 18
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
        Me.gb11.Location = New System.Drawing.Point(104, 272)
        Me.gb11.Name = "gb11"
        Me.gb11.Size = New System.Drawing.Size(45, 214)
        Me.gb11.TabIndex = 17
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
        Me.gb10.Location = New System.Drawing.Point(59, 272)
        Me.gb10.Name = "gb10"
        Me.gb10.Size = New System.Drawing.Size(45, 214)
        Me.gb10.TabIndex = 16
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
        Me.gb09.Location = New System.Drawing.Point(14, 272)
        Me.gb09.Name = "gb09"
        Me.gb09.Size = New System.Drawing.Size(45, 214)
        Me.gb09.TabIndex = 15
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
        'lbactive
        '
        Me.lbactive.AutoSize = True
        Me.lbactive.Location = New System.Drawing.Point(14, 5)
        Me.lbactive.Name = "lbactive"
        Me.lbactive.Size = New System.Drawing.Size(0, 15)
        Me.lbactive.TabIndex = 0
        '
        'lbdescription
        '
        Me.lbdescription.FormattingEnabled = True
        Me.lbdescription.ItemHeight = 15
        Me.lbdescription.Location = New System.Drawing.Point(379, 50)
        Me.lbdescription.Name = "lbdescription"
        Me.lbdescription.Size = New System.Drawing.Size(239, 439)
        Me.lbdescription.TabIndex = 23
        '
        'lblchannel
        '
        Me.lblchannel.AutoSize = True
        Me.lblchannel.Location = New System.Drawing.Point(379, 5)
        Me.lblchannel.Name = "lblchannel"
        Me.lblchannel.Size = New System.Drawing.Size(78, 15)
        Me.lblchannel.TabIndex = 1
        Me.lblchannel.Text = "Channel : n/a"
        '
        'lblfunction
        '
        Me.lblfunction.AutoSize = True
        Me.lblfunction.Location = New System.Drawing.Point(379, 28)
        Me.lblfunction.Name = "lblfunction"
        Me.lblfunction.Size = New System.Drawing.Size(81, 15)
        Me.lblfunction.TabIndex = 4
        Me.lblfunction.Text = "Function : n/a"
        '
        'lbladdress
        '
        Me.lbladdress.AutoSize = True
        Me.lbladdress.Location = New System.Drawing.Point(14, 28)
        Me.lbladdress.Name = "lbladdress"
        Me.lbladdress.Size = New System.Drawing.Size(190, 15)
        Me.lbladdress.TabIndex = 3
        Me.lbladdress.Text = "Device Address : n/a Channels: n/a"
        '
        'lblDMXDevice
        '
        Me.lblDMXDevice.AutoSize = True
        Me.lblDMXDevice.Location = New System.Drawing.Point(12, 9)
        Me.lblDMXDevice.Name = "lblDMXDevice"
        Me.lblDMXDevice.Size = New System.Drawing.Size(151, 15)
        Me.lblDMXDevice.TabIndex = 2
        Me.lblDMXDevice.Text = "DMX Device: click to assign"
        '
        'GroupBoxPresets
        '
        Me.GroupBoxPresets.Controls.Add(Me.Labelsetting)
        Me.GroupBoxPresets.Controls.Add(Me.LabelPreseth)
        Me.GroupBoxPresets.Controls.Add(Me.ButtonLoadsetting)
        Me.GroupBoxPresets.Controls.Add(Me.ButtonSavesetting)
        Me.GroupBoxPresets.Location = New System.Drawing.Point(623, 50)
        Me.GroupBoxPresets.Name = "GroupBoxPresets"
        Me.GroupBoxPresets.Size = New System.Drawing.Size(281, 94)
        Me.GroupBoxPresets.TabIndex = 5
        Me.GroupBoxPresets.TabStop = False
        Me.GroupBoxPresets.Tag = "0"
        Me.GroupBoxPresets.Text = "Device Settings"
        '
        'Labelsetting
        '
        Me.Labelsetting.AutoSize = True
        Me.Labelsetting.Location = New System.Drawing.Point(5, 62)
        Me.Labelsetting.Name = "Labelsetting"
        Me.Labelsetting.Size = New System.Drawing.Size(30, 15)
        Me.Labelsetting.TabIndex = 3
        Me.Labelsetting.Text = "-na-"
        '
        'LabelPreseth
        '
        Me.LabelPreseth.AutoSize = True
        Me.LabelPreseth.Location = New System.Drawing.Point(8, 47)
        Me.LabelPreseth.Name = "LabelPreseth"
        Me.LabelPreseth.Size = New System.Drawing.Size(44, 15)
        Me.LabelPreseth.TabIndex = 2
        Me.LabelPreseth.Text = "Setting"
        '
        'ButtonLoadsetting
        '
        Me.ButtonLoadsetting.Location = New System.Drawing.Point(135, 25)
        Me.ButtonLoadsetting.Name = "ButtonLoadsetting"
        Me.ButtonLoadsetting.Size = New System.Drawing.Size(86, 22)
        Me.ButtonLoadsetting.TabIndex = 1
        Me.ButtonLoadsetting.Text = "Load Setting"
        Me.ButtonLoadsetting.UseVisualStyleBackColor = True
        '
        'ButtonSavesetting
        '
        Me.ButtonSavesetting.Location = New System.Drawing.Point(39, 25)
        Me.ButtonSavesetting.Name = "ButtonSavesetting"
        Me.ButtonSavesetting.Size = New System.Drawing.Size(91, 22)
        Me.ButtonSavesetting.TabIndex = 0
        Me.ButtonSavesetting.Text = "Save Setting"
        Me.ButtonSavesetting.UseVisualStyleBackColor = True
        '
        'GroupBoxBoard
        '
        Me.GroupBoxBoard.Controls.Add(Me.Labelboard)
        Me.GroupBoxBoard.Controls.Add(Me.Label1)
        Me.GroupBoxBoard.Controls.Add(Me.bLoadboard)
        Me.GroupBoxBoard.Controls.Add(Me.bSaveboard)
        Me.GroupBoxBoard.Location = New System.Drawing.Point(623, 150)
        Me.GroupBoxBoard.Name = "GroupBoxBoard"
        Me.GroupBoxBoard.Size = New System.Drawing.Size(281, 93)
        Me.GroupBoxBoard.TabIndex = 14
        Me.GroupBoxBoard.TabStop = False
        Me.GroupBoxBoard.Tag = "0"
        Me.GroupBoxBoard.Text = "Board Settings"
        '
        'Labelboard
        '
        Me.Labelboard.AutoSize = True
        Me.Labelboard.Location = New System.Drawing.Point(6, 67)
        Me.Labelboard.Name = "Labelboard"
        Me.Labelboard.Size = New System.Drawing.Size(30, 15)
        Me.Labelboard.TabIndex = 3
        Me.Labelboard.Text = "-na-"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Board"
        '
        'bLoadboard
        '
        Me.bLoadboard.Location = New System.Drawing.Point(140, 22)
        Me.bLoadboard.Name = "bLoadboard"
        Me.bLoadboard.Size = New System.Drawing.Size(78, 20)
        Me.bLoadboard.TabIndex = 1
        Me.bLoadboard.Text = "Load Board"
        Me.bLoadboard.UseVisualStyleBackColor = True
        '
        'bSaveboard
        '
        Me.bSaveboard.Location = New System.Drawing.Point(56, 22)
        Me.bSaveboard.Name = "bSaveboard"
        Me.bSaveboard.Size = New System.Drawing.Size(78, 20)
        Me.bSaveboard.TabIndex = 0
        Me.bSaveboard.Text = "Save Board"
        Me.bSaveboard.UseVisualStyleBackColor = True
        '
        'GroupBoxIlda
        '
        Me.GroupBoxIlda.Controls.Add(Me.PictureBox1)
        Me.GroupBoxIlda.Controls.Add(Me.Labelilda)
        Me.GroupBoxIlda.Controls.Add(Me.LabelILDAh)
        Me.GroupBoxIlda.Controls.Add(Me.ButtonSelectIlda)
        Me.GroupBoxIlda.Location = New System.Drawing.Point(623, 249)
        Me.GroupBoxIlda.Name = "GroupBoxIlda"
        Me.GroupBoxIlda.Size = New System.Drawing.Size(281, 240)
        Me.GroupBoxIlda.TabIndex = 24
        Me.GroupBoxIlda.TabStop = False
        Me.GroupBoxIlda.Tag = "0"
        Me.GroupBoxIlda.Text = "Ilda"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(20, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(255, 155)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'Labelilda
        '
        Me.Labelilda.AutoSize = True
        Me.Labelilda.Location = New System.Drawing.Point(9, 219)
        Me.Labelilda.Name = "Labelilda"
        Me.Labelilda.Size = New System.Drawing.Size(30, 15)
        Me.Labelilda.TabIndex = 2
        Me.Labelilda.Text = "-na-"
        '
        'LabelILDAh
        '
        Me.LabelILDAh.AutoSize = True
        Me.LabelILDAh.Location = New System.Drawing.Point(7, 205)
        Me.LabelILDAh.Name = "LabelILDAh"
        Me.LabelILDAh.Size = New System.Drawing.Size(32, 15)
        Me.LabelILDAh.TabIndex = 1
        Me.LabelILDAh.Text = "ILDA"
        '
        'ButtonSelectIlda
        '
        Me.ButtonSelectIlda.Location = New System.Drawing.Point(9, 180)
        Me.ButtonSelectIlda.Name = "ButtonSelectIlda"
        Me.ButtonSelectIlda.Size = New System.Drawing.Size(74, 22)
        Me.ButtonSelectIlda.TabIndex = 0
        Me.ButtonSelectIlda.Text = "Select"
        Me.ButtonSelectIlda.UseVisualStyleBackColor = True
        '
        'frmBoard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(909, 561)
        Me.Controls.Add(Me.GroupBoxIlda)
        Me.Controls.Add(Me.GroupBoxBoard)
        Me.Controls.Add(Me.GroupBoxPresets)
        Me.Controls.Add(Me.lblDMXDevice)
        Me.Controls.Add(Me.lbladdress)
        Me.Controls.Add(Me.lblfunction)
        Me.Controls.Add(Me.lblchannel)
        Me.Controls.Add(Me.lbdescription)
        Me.Controls.Add(Me.lbactive)
        Me.Controls.Add(Me.gb16)
        Me.Controls.Add(Me.gb15)
        Me.Controls.Add(Me.gb14)
        Me.Controls.Add(Me.gb13)
        Me.Controls.Add(Me.gb12)
        Me.Controls.Add(Me.gb11)
        Me.Controls.Add(Me.gb10)
        Me.Controls.Add(Me.gb09)
        Me.Controls.Add(Me.gb08)
        Me.Controls.Add(Me.gb07)
        Me.Controls.Add(Me.gb06)
        Me.Controls.Add(Me.gb05)
        Me.Controls.Add(Me.gb04)
        Me.Controls.Add(Me.gb03)
        Me.Controls.Add(Me.gb02)
        Me.Controls.Add(Me.gb01)
        Me.Name = "frmdjslBoard"
        Me.Text = "frmdjslcontrol"
        Me.gb01.ResumeLayout(False)
        Me.gb01.PerformLayout()
        Me.gb02.ResumeLayout(False)
        Me.gb02.PerformLayout()
        Me.gb03.ResumeLayout(False)
        Me.gb03.PerformLayout()
        Me.gb04.ResumeLayout(False)
        Me.gb04.PerformLayout()
        Me.gb05.ResumeLayout(False)
        Me.gb05.PerformLayout()
        Me.gb06.ResumeLayout(False)
        Me.gb06.PerformLayout()
        Me.gb07.ResumeLayout(False)
        Me.gb07.PerformLayout()
        Me.gb08.ResumeLayout(False)
        Me.gb08.PerformLayout()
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
        Me.GroupBoxPresets.ResumeLayout(False)
        Me.GroupBoxPresets.PerformLayout()
        Me.GroupBoxBoard.ResumeLayout(False)
        Me.GroupBoxBoard.PerformLayout()
        Me.GroupBoxIlda.ResumeLayout(False)
        Me.GroupBoxIlda.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents gb01 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents vsb01 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb02 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl02 As System.Windows.Forms.Label
    Friend WithEvents vsb02 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb03 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl03 As System.Windows.Forms.Label
    Friend WithEvents vsb03 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb04 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl04 As System.Windows.Forms.Label
    Friend WithEvents vsb04 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb05 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl05 As System.Windows.Forms.Label
    Friend WithEvents vsb05 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb06 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl06 As System.Windows.Forms.Label
    Friend WithEvents vsb06 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb07 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl07 As System.Windows.Forms.Label
    Friend WithEvents vsb07 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb08 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl08 As System.Windows.Forms.Label
    Friend WithEvents vsb08 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb16 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl16 As System.Windows.Forms.Label
    Friend WithEvents vsb16 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb15 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl15 As System.Windows.Forms.Label
    Friend WithEvents vsb15 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb14 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl14 As System.Windows.Forms.Label
    Friend WithEvents vsb14 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb13 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl13 As System.Windows.Forms.Label
    Friend WithEvents vsb13 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb12 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl12 As System.Windows.Forms.Label
    Friend WithEvents vsb12 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb11 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl11 As System.Windows.Forms.Label
    Friend WithEvents vsb11 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb10 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl10 As System.Windows.Forms.Label
    Friend WithEvents vsb10 As System.Windows.Forms.VScrollBar
    Friend WithEvents gb09 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl09 As System.Windows.Forms.Label
    Friend WithEvents vsb09 As System.Windows.Forms.VScrollBar
    Friend WithEvents lbactive As System.Windows.Forms.Label
    Friend WithEvents lbdescription As System.Windows.Forms.ListBox
    Friend WithEvents lblchannel As System.Windows.Forms.Label
    Friend WithEvents lblfunction As System.Windows.Forms.Label
    Friend WithEvents lbladdress As System.Windows.Forms.Label
    Friend WithEvents lblDMXDevice As System.Windows.Forms.Label
    Friend WithEvents GroupBoxPresets As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonLoadsetting As Button
    Friend WithEvents ButtonSavesetting As Button
    Friend WithEvents GroupBoxBoard As GroupBox
    Friend WithEvents bLoadboard As Button
    Friend WithEvents bSaveboard As Button
    Friend WithEvents GroupBoxIlda As GroupBox
    Friend WithEvents ButtonSelectIlda As Button
    Friend WithEvents Labelilda As Label
    Friend WithEvents LabelILDAh As Label
    Friend WithEvents Labelsetting As Label
    Friend WithEvents LabelPreseth As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Labelboard As Label
    Friend WithEvents Label1 As Label
End Class
