<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCue
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        gbcamera = New GroupBox()
        rbcamera4 = New RadioButton()
        rbcamera3 = New RadioButton()
        rbcamera2 = New RadioButton()
        rbcamera1 = New RadioButton()
        Panelvolume = New Panel()
        lbvolume = New Label()
        lbVolumeh = New Label()
        vsvolume = New VScrollBar()
        GroupBox1 = New GroupBox()
        rbready = New RadioButton()
        rbnone = New RadioButton()
        rbstop = New RadioButton()
        rbLoop = New RadioButton()
        rbplay = New RadioButton()
        rbhide = New RadioButton()
        rbshow = New RadioButton()
        gbfile = New GroupBox()
        btnSelect = New Button()
        lbfile = New Label()
        lblfile = New Label()
        gbchord = New GroupBox()
        tbnote = New TextBox()
        lblNote = New Label()
        tbChord = New TextBox()
        lblchord = New Label()
        gbdisplay = New GroupBox()
        gbzorder = New GroupBox()
        tbzorder = New TextBox()
        lblzorder = New Label()
        gbdrift = New GroupBox()
        tbdrift = New TextBox()
        lblspeed = New Label()
        GroupBox4 = New GroupBox()
        tbhsize = New TextBox()
        tbwsize = New TextBox()
        lblh = New Label()
        Lblw = New Label()
        GroupBox3 = New GroupBox()
        tbypos = New TextBox()
        tbxpos = New TextBox()
        Lbly = New Label()
        lblx = New Label()
        gbusbio = New GroupBox()
        gbsw8 = New GroupBox()
        rb8off = New RadioButton()
        rb8on = New RadioButton()
        gbsw7 = New GroupBox()
        rb7off = New RadioButton()
        rb7on = New RadioButton()
        gbsw6 = New GroupBox()
        rb6off = New RadioButton()
        rb6on = New RadioButton()
        gbsw5 = New GroupBox()
        rb5off = New RadioButton()
        rb5on = New RadioButton()
        gbsw4 = New GroupBox()
        rb4off = New RadioButton()
        rb4on = New RadioButton()
        gbsw3 = New GroupBox()
        rb3off = New RadioButton()
        rb3on = New RadioButton()
        gbsw2 = New GroupBox()
        rb2off = New RadioButton()
        rb2on = New RadioButton()
        gbsw1 = New GroupBox()
        rb1off = New RadioButton()
        rb1on = New RadioButton()
        btnheliosconfig = New Button()
        GroupBox2 = New GroupBox()
        btnsave = New Button()
        btncancel = New Button()
        btnpreview = New Button()
        btnclear = New Button()
        Buttonhelp = New Button()
        gbcamera.SuspendLayout()
        Panelvolume.SuspendLayout()
        GroupBox1.SuspendLayout()
        gbfile.SuspendLayout()
        gbchord.SuspendLayout()
        gbdisplay.SuspendLayout()
        gbzorder.SuspendLayout()
        gbdrift.SuspendLayout()
        GroupBox4.SuspendLayout()
        GroupBox3.SuspendLayout()
        gbusbio.SuspendLayout()
        gbsw8.SuspendLayout()
        gbsw7.SuspendLayout()
        gbsw6.SuspendLayout()
        gbsw5.SuspendLayout()
        gbsw4.SuspendLayout()
        gbsw3.SuspendLayout()
        gbsw2.SuspendLayout()
        gbsw1.SuspendLayout()
        GroupBox2.SuspendLayout()
        SuspendLayout()
        ' 
        ' gbcamera
        ' 
        gbcamera.Controls.Add(rbcamera4)
        gbcamera.Controls.Add(rbcamera3)
        gbcamera.Controls.Add(rbcamera2)
        gbcamera.Controls.Add(rbcamera1)
        gbcamera.Location = New Point(136, 5)
        gbcamera.Name = "gbcamera"
        gbcamera.Size = New Size(125, 127)
        gbcamera.TabIndex = 1
        gbcamera.TabStop = False
        gbcamera.Text = "Camera"
        ' 
        ' rbcamera4
        ' 
        rbcamera4.AutoSize = True
        rbcamera4.Location = New Point(6, 95)
        rbcamera4.Name = "rbcamera4"
        rbcamera4.Size = New Size(70, 19)
        rbcamera4.TabIndex = 3
        rbcamera4.TabStop = True
        rbcamera4.Text = "camera4"
        rbcamera4.UseVisualStyleBackColor = True
        ' 
        ' rbcamera3
        ' 
        rbcamera3.AutoSize = True
        rbcamera3.Location = New Point(6, 72)
        rbcamera3.Name = "rbcamera3"
        rbcamera3.Size = New Size(70, 19)
        rbcamera3.TabIndex = 2
        rbcamera3.TabStop = True
        rbcamera3.Text = "camera3"
        rbcamera3.UseVisualStyleBackColor = True
        ' 
        ' rbcamera2
        ' 
        rbcamera2.AutoSize = True
        rbcamera2.Location = New Point(6, 47)
        rbcamera2.Name = "rbcamera2"
        rbcamera2.Size = New Size(70, 19)
        rbcamera2.TabIndex = 1
        rbcamera2.TabStop = True
        rbcamera2.Text = "camera2"
        rbcamera2.UseVisualStyleBackColor = True
        ' 
        ' rbcamera1
        ' 
        rbcamera1.AutoSize = True
        rbcamera1.Location = New Point(6, 22)
        rbcamera1.Name = "rbcamera1"
        rbcamera1.Size = New Size(70, 19)
        rbcamera1.TabIndex = 0
        rbcamera1.TabStop = True
        rbcamera1.Text = "camera1"
        rbcamera1.UseVisualStyleBackColor = True
        ' 
        ' Panelvolume
        ' 
        Panelvolume.BackColor = SystemColors.ControlDark
        Panelvolume.Controls.Add(lbvolume)
        Panelvolume.Controls.Add(lbVolumeh)
        Panelvolume.Controls.Add(vsvolume)
        Panelvolume.Location = New Point(616, 8)
        Panelvolume.Name = "Panelvolume"
        Panelvolume.Size = New Size(54, 160)
        Panelvolume.TabIndex = 5
        ' 
        ' lbvolume
        ' 
        lbvolume.AutoSize = True
        lbvolume.Location = New Point(21, 141)
        lbvolume.Name = "lbvolume"
        lbvolume.Size = New Size(13, 15)
        lbvolume.TabIndex = 2
        lbvolume.Text = "0"
        ' 
        ' lbVolumeh
        ' 
        lbVolumeh.AutoSize = True
        lbVolumeh.Location = New Point(3, 4)
        lbVolumeh.Name = "lbVolumeh"
        lbVolumeh.Size = New Size(47, 15)
        lbVolumeh.TabIndex = 0
        lbVolumeh.Text = "Volume"
        ' 
        ' vsvolume
        ' 
        vsvolume.Location = New Point(3, 24)
        vsvolume.Maximum = 109
        vsvolume.Name = "vsvolume"
        vsvolume.Size = New Size(47, 117)
        vsvolume.TabIndex = 1
        vsvolume.Value = 109
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(rbready)
        GroupBox1.Controls.Add(rbnone)
        GroupBox1.Controls.Add(rbstop)
        GroupBox1.Controls.Add(rbLoop)
        GroupBox1.Controls.Add(rbplay)
        GroupBox1.Controls.Add(rbhide)
        GroupBox1.Controls.Add(rbshow)
        GroupBox1.Location = New Point(12, 5)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(109, 211)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        GroupBox1.Text = "Action"
        ' 
        ' rbready
        ' 
        rbready.AutoSize = True
        rbready.Location = New Point(13, 120)
        rbready.Name = "rbready"
        rbready.Size = New Size(57, 19)
        rbready.TabIndex = 4
        rbready.TabStop = True
        rbready.Text = "Ready"
        rbready.UseVisualStyleBackColor = True
        ' 
        ' rbnone
        ' 
        rbnone.AutoSize = True
        rbnone.Location = New Point(13, 168)
        rbnone.Name = "rbnone"
        rbnone.Size = New Size(54, 19)
        rbnone.TabIndex = 6
        rbnone.TabStop = True
        rbnone.Text = "None"
        rbnone.UseVisualStyleBackColor = True
        ' 
        ' rbstop
        ' 
        rbstop.AutoSize = True
        rbstop.Location = New Point(13, 144)
        rbstop.Name = "rbstop"
        rbstop.Size = New Size(49, 19)
        rbstop.TabIndex = 5
        rbstop.TabStop = True
        rbstop.Text = "Stop"
        rbstop.UseVisualStyleBackColor = True
        ' 
        ' rbLoop
        ' 
        rbLoop.AutoSize = True
        rbLoop.Location = New Point(13, 96)
        rbLoop.Name = "rbLoop"
        rbLoop.Size = New Size(52, 19)
        rbLoop.TabIndex = 3
        rbLoop.TabStop = True
        rbLoop.Text = "Loop"
        rbLoop.UseVisualStyleBackColor = True
        ' 
        ' rbplay
        ' 
        rbplay.AutoSize = True
        rbplay.Location = New Point(13, 72)
        rbplay.Name = "rbplay"
        rbplay.Size = New Size(47, 19)
        rbplay.TabIndex = 2
        rbplay.TabStop = True
        rbplay.Text = "Play"
        rbplay.UseVisualStyleBackColor = True
        ' 
        ' rbhide
        ' 
        rbhide.AutoSize = True
        rbhide.Location = New Point(13, 48)
        rbhide.Name = "rbhide"
        rbhide.Size = New Size(50, 19)
        rbhide.TabIndex = 1
        rbhide.TabStop = True
        rbhide.Text = "Hide"
        rbhide.UseVisualStyleBackColor = True
        ' 
        ' rbshow
        ' 
        rbshow.AutoSize = True
        rbshow.Location = New Point(13, 24)
        rbshow.Name = "rbshow"
        rbshow.Size = New Size(54, 19)
        rbshow.TabIndex = 0
        rbshow.TabStop = True
        rbshow.Text = "Show"
        rbshow.UseVisualStyleBackColor = True
        ' 
        ' gbfile
        ' 
        gbfile.Controls.Add(btnSelect)
        gbfile.Controls.Add(lbfile)
        gbfile.Controls.Add(lblfile)
        gbfile.Location = New Point(138, 145)
        gbfile.Name = "gbfile"
        gbfile.Size = New Size(274, 71)
        gbfile.TabIndex = 4
        gbfile.TabStop = False
        gbfile.Text = "file"
        ' 
        ' btnSelect
        ' 
        btnSelect.Location = New Point(90, 44)
        btnSelect.Name = "btnSelect"
        btnSelect.Size = New Size(54, 23)
        btnSelect.TabIndex = 2
        btnSelect.Text = "Select"
        btnSelect.UseVisualStyleBackColor = True
        ' 
        ' lbfile
        ' 
        lbfile.AutoSize = True
        lbfile.Location = New Point(42, 19)
        lbfile.Name = "lbfile"
        lbfile.Size = New Size(41, 15)
        lbfile.TabIndex = 1
        lbfile.Text = "Label2"
        ' 
        ' lblfile
        ' 
        lblfile.AutoSize = True
        lblfile.Location = New Point(9, 19)
        lblfile.Name = "lblfile"
        lblfile.Size = New Size(28, 15)
        lblfile.TabIndex = 0
        lblfile.Text = "File:"
        ' 
        ' gbchord
        ' 
        gbchord.Controls.Add(tbnote)
        gbchord.Controls.Add(lblNote)
        gbchord.Controls.Add(tbChord)
        gbchord.Controls.Add(lblchord)
        gbchord.Location = New Point(276, 5)
        gbchord.Name = "gbchord"
        gbchord.Size = New Size(144, 101)
        gbchord.TabIndex = 2
        gbchord.TabStop = False
        gbchord.Text = "Chord"
        ' 
        ' tbnote
        ' 
        tbnote.Location = New Point(6, 68)
        tbnote.Multiline = True
        tbnote.Name = "tbnote"
        tbnote.Size = New Size(132, 23)
        tbnote.TabIndex = 3
        ' 
        ' lblNote
        ' 
        lblNote.AutoSize = True
        lblNote.Location = New Point(6, 53)
        lblNote.Name = "lblNote"
        lblNote.Size = New Size(33, 15)
        lblNote.TabIndex = 2
        lblNote.Text = "Note"
        ' 
        ' tbChord
        ' 
        tbChord.Location = New Point(6, 30)
        tbChord.Name = "tbChord"
        tbChord.Size = New Size(132, 23)
        tbChord.TabIndex = 1
        tbChord.Text = "chord"
        ' 
        ' lblchord
        ' 
        lblchord.AutoSize = True
        lblchord.Location = New Point(5, 15)
        lblchord.Name = "lblchord"
        lblchord.Size = New Size(40, 15)
        lblchord.TabIndex = 0
        lblchord.Text = "Chord"
        ' 
        ' gbdisplay
        ' 
        gbdisplay.Controls.Add(gbzorder)
        gbdisplay.Controls.Add(gbdrift)
        gbdisplay.Controls.Add(GroupBox4)
        gbdisplay.Controls.Add(GroupBox3)
        gbdisplay.Location = New Point(423, 8)
        gbdisplay.Name = "gbdisplay"
        gbdisplay.Size = New Size(187, 257)
        gbdisplay.TabIndex = 10
        gbdisplay.TabStop = False
        gbdisplay.Text = "Display"
        ' 
        ' gbzorder
        ' 
        gbzorder.Controls.Add(tbzorder)
        gbzorder.Controls.Add(lblzorder)
        gbzorder.Location = New Point(8, 199)
        gbzorder.Name = "gbzorder"
        gbzorder.Size = New Size(173, 48)
        gbzorder.TabIndex = 3
        gbzorder.TabStop = False
        gbzorder.Text = "ZOrder"
        ' 
        ' tbzorder
        ' 
        tbzorder.Location = New Point(128, 13)
        tbzorder.Name = "tbzorder"
        tbzorder.Size = New Size(39, 23)
        tbzorder.TabIndex = 1
        tbzorder.Text = "0"
        tbzorder.TextAlign = HorizontalAlignment.Right
        ' 
        ' lblzorder
        ' 
        lblzorder.AutoSize = True
        lblzorder.Location = New Point(83, 16)
        lblzorder.Name = "lblzorder"
        lblzorder.Size = New Size(37, 15)
        lblzorder.TabIndex = 0
        lblzorder.Text = "Order"
        ' 
        ' gbdrift
        ' 
        gbdrift.Controls.Add(tbdrift)
        gbdrift.Controls.Add(lblspeed)
        gbdrift.Location = New Point(6, 17)
        gbdrift.Name = "gbdrift"
        gbdrift.Size = New Size(173, 48)
        gbdrift.TabIndex = 0
        gbdrift.TabStop = False
        gbdrift.Text = "Drift"
        ' 
        ' tbdrift
        ' 
        tbdrift.Location = New Point(128, 13)
        tbdrift.Name = "tbdrift"
        tbdrift.Size = New Size(39, 23)
        tbdrift.TabIndex = 1
        tbdrift.Text = "0"
        tbdrift.TextAlign = HorizontalAlignment.Right
        ' 
        ' lblspeed
        ' 
        lblspeed.AutoSize = True
        lblspeed.Location = New Point(83, 16)
        lblspeed.Name = "lblspeed"
        lblspeed.Size = New Size(39, 15)
        lblspeed.TabIndex = 0
        lblspeed.Text = "Speed"
        ' 
        ' GroupBox4
        ' 
        GroupBox4.Controls.Add(tbhsize)
        GroupBox4.Controls.Add(tbwsize)
        GroupBox4.Controls.Add(lblh)
        GroupBox4.Controls.Add(Lblw)
        GroupBox4.Location = New Point(6, 132)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Size = New Size(173, 67)
        GroupBox4.TabIndex = 2
        GroupBox4.TabStop = False
        GroupBox4.Text = "Size"
        ' 
        ' tbhsize
        ' 
        tbhsize.Location = New Point(128, 38)
        tbhsize.Name = "tbhsize"
        tbhsize.Size = New Size(39, 23)
        tbhsize.TabIndex = 3
        tbhsize.Text = "0"
        tbhsize.TextAlign = HorizontalAlignment.Right
        ' 
        ' tbwsize
        ' 
        tbwsize.Location = New Point(128, 12)
        tbwsize.Name = "tbwsize"
        tbwsize.Size = New Size(39, 23)
        tbwsize.TabIndex = 1
        tbwsize.Text = "0"
        tbwsize.TextAlign = HorizontalAlignment.Right
        ' 
        ' lblh
        ' 
        lblh.AutoSize = True
        lblh.Location = New Point(46, 42)
        lblh.Name = "lblh"
        lblh.Size = New Size(78, 15)
        lblh.TabIndex = 2
        lblh.Text = "H (relative %)"
        ' 
        ' Lblw
        ' 
        Lblw.AutoSize = True
        Lblw.Location = New Point(46, 16)
        Lblw.Name = "Lblw"
        Lblw.Size = New Size(80, 15)
        Lblw.TabIndex = 0
        Lblw.Text = "W (relative %)"
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(tbypos)
        GroupBox3.Controls.Add(tbxpos)
        GroupBox3.Controls.Add(Lbly)
        GroupBox3.Controls.Add(lblx)
        GroupBox3.Location = New Point(6, 65)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Size = New Size(173, 67)
        GroupBox3.TabIndex = 1
        GroupBox3.TabStop = False
        GroupBox3.Text = "Position"
        ' 
        ' tbypos
        ' 
        tbypos.Location = New Point(128, 39)
        tbypos.Name = "tbypos"
        tbypos.Size = New Size(39, 23)
        tbypos.TabIndex = 3
        tbypos.Text = "0"
        tbypos.TextAlign = HorizontalAlignment.Right
        ' 
        ' tbxpos
        ' 
        tbxpos.Location = New Point(128, 13)
        tbxpos.Name = "tbxpos"
        tbxpos.Size = New Size(39, 23)
        tbxpos.TabIndex = 1
        tbxpos.Text = "0"
        tbxpos.TextAlign = HorizontalAlignment.Right
        ' 
        ' Lbly
        ' 
        Lbly.AutoSize = True
        Lbly.Location = New Point(46, 43)
        Lbly.Name = "Lbly"
        Lbly.Size = New Size(76, 15)
        Lbly.TabIndex = 2
        Lbly.Text = "Y (relative %)"
        ' 
        ' lblx
        ' 
        lblx.AutoSize = True
        lblx.Location = New Point(46, 17)
        lblx.Name = "lblx"
        lblx.Size = New Size(76, 15)
        lblx.TabIndex = 0
        lblx.Text = "X (relative %)"
        ' 
        ' gbusbio
        ' 
        gbusbio.Controls.Add(gbsw8)
        gbusbio.Controls.Add(gbsw7)
        gbusbio.Controls.Add(gbsw6)
        gbusbio.Controls.Add(gbsw5)
        gbusbio.Controls.Add(gbsw4)
        gbusbio.Controls.Add(gbsw3)
        gbusbio.Controls.Add(gbsw2)
        gbusbio.Controls.Add(gbsw1)
        gbusbio.Location = New Point(697, 8)
        gbusbio.Name = "gbusbio"
        gbusbio.Size = New Size(210, 160)
        gbusbio.TabIndex = 3
        gbusbio.TabStop = False
        gbusbio.Text = "USBIO"
        ' 
        ' gbsw8
        ' 
        gbsw8.Controls.Add(rb8off)
        gbsw8.Controls.Add(rb8on)
        gbsw8.Location = New Point(107, 116)
        gbsw8.Name = "gbsw8"
        gbsw8.Size = New Size(95, 34)
        gbsw8.TabIndex = 7
        gbsw8.TabStop = False
        gbsw8.Text = "Switch8"
        ' 
        ' rb8off
        ' 
        rb8off.AutoSize = True
        rb8off.Location = New Point(44, 13)
        rb8off.Name = "rb8off"
        rb8off.Size = New Size(42, 19)
        rb8off.TabIndex = 1
        rb8off.TabStop = True
        rb8off.Text = "Off"
        rb8off.UseVisualStyleBackColor = True
        ' 
        ' rb8on
        ' 
        rb8on.AutoSize = True
        rb8on.Location = New Point(6, 13)
        rb8on.Name = "rb8on"
        rb8on.Size = New Size(41, 19)
        rb8on.TabIndex = 0
        rb8on.TabStop = True
        rb8on.Text = "On"
        rb8on.UseVisualStyleBackColor = True
        ' 
        ' gbsw7
        ' 
        gbsw7.Controls.Add(rb7off)
        gbsw7.Controls.Add(rb7on)
        gbsw7.Location = New Point(107, 82)
        gbsw7.Name = "gbsw7"
        gbsw7.Size = New Size(95, 34)
        gbsw7.TabIndex = 5
        gbsw7.TabStop = False
        gbsw7.Text = "Switch7"
        ' 
        ' rb7off
        ' 
        rb7off.AutoSize = True
        rb7off.Location = New Point(44, 13)
        rb7off.Name = "rb7off"
        rb7off.Size = New Size(42, 19)
        rb7off.TabIndex = 1
        rb7off.TabStop = True
        rb7off.Text = "Off"
        rb7off.UseVisualStyleBackColor = True
        ' 
        ' rb7on
        ' 
        rb7on.AutoSize = True
        rb7on.Location = New Point(6, 13)
        rb7on.Name = "rb7on"
        rb7on.Size = New Size(41, 19)
        rb7on.TabIndex = 0
        rb7on.TabStop = True
        rb7on.Text = "On"
        rb7on.UseVisualStyleBackColor = True
        ' 
        ' gbsw6
        ' 
        gbsw6.Controls.Add(rb6off)
        gbsw6.Controls.Add(rb6on)
        gbsw6.Location = New Point(107, 48)
        gbsw6.Name = "gbsw6"
        gbsw6.Size = New Size(95, 34)
        gbsw6.TabIndex = 3
        gbsw6.TabStop = False
        gbsw6.Text = "Switch6"
        ' 
        ' rb6off
        ' 
        rb6off.AutoSize = True
        rb6off.Location = New Point(44, 13)
        rb6off.Name = "rb6off"
        rb6off.Size = New Size(42, 19)
        rb6off.TabIndex = 1
        rb6off.TabStop = True
        rb6off.Text = "Off"
        rb6off.UseVisualStyleBackColor = True
        ' 
        ' rb6on
        ' 
        rb6on.AutoSize = True
        rb6on.Location = New Point(6, 13)
        rb6on.Name = "rb6on"
        rb6on.Size = New Size(41, 19)
        rb6on.TabIndex = 0
        rb6on.TabStop = True
        rb6on.Text = "On"
        rb6on.UseVisualStyleBackColor = True
        ' 
        ' gbsw5
        ' 
        gbsw5.Controls.Add(rb5off)
        gbsw5.Controls.Add(rb5on)
        gbsw5.Location = New Point(107, 14)
        gbsw5.Name = "gbsw5"
        gbsw5.Size = New Size(95, 34)
        gbsw5.TabIndex = 1
        gbsw5.TabStop = False
        gbsw5.Text = "Switch5"
        ' 
        ' rb5off
        ' 
        rb5off.AutoSize = True
        rb5off.Location = New Point(44, 13)
        rb5off.Name = "rb5off"
        rb5off.Size = New Size(42, 19)
        rb5off.TabIndex = 1
        rb5off.TabStop = True
        rb5off.Text = "Off"
        rb5off.UseVisualStyleBackColor = True
        ' 
        ' rb5on
        ' 
        rb5on.AutoSize = True
        rb5on.Location = New Point(6, 13)
        rb5on.Name = "rb5on"
        rb5on.Size = New Size(41, 19)
        rb5on.TabIndex = 0
        rb5on.TabStop = True
        rb5on.Text = "On"
        rb5on.UseVisualStyleBackColor = True
        ' 
        ' gbsw4
        ' 
        gbsw4.Controls.Add(rb4off)
        gbsw4.Controls.Add(rb4on)
        gbsw4.Location = New Point(6, 116)
        gbsw4.Name = "gbsw4"
        gbsw4.Size = New Size(95, 34)
        gbsw4.TabIndex = 6
        gbsw4.TabStop = False
        gbsw4.Text = "Switch4"
        ' 
        ' rb4off
        ' 
        rb4off.AutoSize = True
        rb4off.Location = New Point(44, 12)
        rb4off.Name = "rb4off"
        rb4off.Size = New Size(42, 19)
        rb4off.TabIndex = 0
        rb4off.TabStop = True
        rb4off.Text = "Off"
        rb4off.UseVisualStyleBackColor = True
        ' 
        ' rb4on
        ' 
        rb4on.AutoSize = True
        rb4on.Location = New Point(6, 13)
        rb4on.Name = "rb4on"
        rb4on.Size = New Size(41, 19)
        rb4on.TabIndex = 1
        rb4on.TabStop = True
        rb4on.Text = "On"
        rb4on.UseVisualStyleBackColor = True
        ' 
        ' gbsw3
        ' 
        gbsw3.Controls.Add(rb3off)
        gbsw3.Controls.Add(rb3on)
        gbsw3.Location = New Point(6, 82)
        gbsw3.Name = "gbsw3"
        gbsw3.Size = New Size(95, 34)
        gbsw3.TabIndex = 4
        gbsw3.TabStop = False
        gbsw3.Text = "Switch3"
        ' 
        ' rb3off
        ' 
        rb3off.AutoSize = True
        rb3off.Location = New Point(44, 13)
        rb3off.Name = "rb3off"
        rb3off.Size = New Size(42, 19)
        rb3off.TabIndex = 1
        rb3off.TabStop = True
        rb3off.Text = "Off"
        rb3off.UseVisualStyleBackColor = True
        ' 
        ' rb3on
        ' 
        rb3on.AutoSize = True
        rb3on.Location = New Point(6, 13)
        rb3on.Name = "rb3on"
        rb3on.Size = New Size(41, 19)
        rb3on.TabIndex = 0
        rb3on.TabStop = True
        rb3on.Text = "On"
        rb3on.UseVisualStyleBackColor = True
        ' 
        ' gbsw2
        ' 
        gbsw2.Controls.Add(rb2off)
        gbsw2.Controls.Add(rb2on)
        gbsw2.Location = New Point(6, 48)
        gbsw2.Name = "gbsw2"
        gbsw2.Size = New Size(95, 34)
        gbsw2.TabIndex = 2
        gbsw2.TabStop = False
        gbsw2.Text = "Switch2"
        ' 
        ' rb2off
        ' 
        rb2off.AutoSize = True
        rb2off.Location = New Point(44, 13)
        rb2off.Name = "rb2off"
        rb2off.Size = New Size(42, 19)
        rb2off.TabIndex = 1
        rb2off.TabStop = True
        rb2off.Text = "Off"
        rb2off.UseVisualStyleBackColor = True
        ' 
        ' rb2on
        ' 
        rb2on.AutoSize = True
        rb2on.Location = New Point(6, 13)
        rb2on.Name = "rb2on"
        rb2on.Size = New Size(41, 19)
        rb2on.TabIndex = 0
        rb2on.TabStop = True
        rb2on.Text = "On"
        rb2on.UseVisualStyleBackColor = True
        ' 
        ' gbsw1
        ' 
        gbsw1.Controls.Add(rb1off)
        gbsw1.Controls.Add(rb1on)
        gbsw1.Location = New Point(6, 14)
        gbsw1.Name = "gbsw1"
        gbsw1.Size = New Size(95, 34)
        gbsw1.TabIndex = 0
        gbsw1.TabStop = False
        gbsw1.Text = "Switch1"
        ' 
        ' rb1off
        ' 
        rb1off.AutoSize = True
        rb1off.Location = New Point(44, 13)
        rb1off.Name = "rb1off"
        rb1off.Size = New Size(42, 19)
        rb1off.TabIndex = 1
        rb1off.TabStop = True
        rb1off.Text = "Off"
        rb1off.UseVisualStyleBackColor = True
        ' 
        ' rb1on
        ' 
        rb1on.AutoSize = True
        rb1on.Location = New Point(6, 13)
        rb1on.Name = "rb1on"
        rb1on.Size = New Size(41, 19)
        rb1on.TabIndex = 0
        rb1on.TabStop = True
        rb1on.Text = "On"
        rb1on.UseVisualStyleBackColor = True
        ' 
        ' btnheliosconfig
        ' 
        btnheliosconfig.Location = New Point(721, 179)
        btnheliosconfig.Name = "btnheliosconfig"
        btnheliosconfig.Size = New Size(121, 43)
        btnheliosconfig.TabIndex = 6
        btnheliosconfig.Text = "Helios Config Builder"
        btnheliosconfig.UseVisualStyleBackColor = True
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(btnsave)
        GroupBox2.Controls.Add(btncancel)
        GroupBox2.Controls.Add(btnpreview)
        GroupBox2.Controls.Add(btnclear)
        GroupBox2.Controls.Add(Buttonhelp)
        GroupBox2.Location = New Point(645, 228)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(262, 49)
        GroupBox2.TabIndex = 13
        GroupBox2.TabStop = False
        ' 
        ' btnsave
        ' 
        btnsave.Font = New Font("Microsoft Sans Serif", 6F)
        btnsave.Location = New Point(203, 21)
        btnsave.Name = "btnsave"
        btnsave.Size = New Size(43, 22)
        btnsave.TabIndex = 14
        btnsave.Text = "Save"
        btnsave.UseVisualStyleBackColor = True
        ' 
        ' btncancel
        ' 
        btncancel.Font = New Font("Microsoft Sans Serif", 6F)
        btncancel.Location = New Point(154, 21)
        btncancel.Name = "btncancel"
        btncancel.Size = New Size(43, 22)
        btncancel.TabIndex = 13
        btncancel.Text = "Cancel"
        btncancel.UseVisualStyleBackColor = True
        ' 
        ' btnpreview
        ' 
        btnpreview.Enabled = False
        btnpreview.Font = New Font("Microsoft Sans Serif", 6F)
        btnpreview.Location = New Point(105, 21)
        btnpreview.Name = "btnpreview"
        btnpreview.Size = New Size(43, 22)
        btnpreview.TabIndex = 12
        btnpreview.Text = "Preview"
        btnpreview.UseVisualStyleBackColor = True
        ' 
        ' btnclear
        ' 
        btnclear.Font = New Font("Microsoft Sans Serif", 6F)
        btnclear.Location = New Point(54, 22)
        btnclear.Name = "btnclear"
        btnclear.Size = New Size(43, 22)
        btnclear.TabIndex = 11
        btnclear.Text = "Clear"
        btnclear.UseVisualStyleBackColor = True
        ' 
        ' Buttonhelp
        ' 
        Buttonhelp.Font = New Font("Microsoft Sans Serif", 6F)
        Buttonhelp.Location = New Point(5, 21)
        Buttonhelp.Name = "Buttonhelp"
        Buttonhelp.Size = New Size(43, 22)
        Buttonhelp.TabIndex = 10
        Buttonhelp.Text = "Help"
        Buttonhelp.UseVisualStyleBackColor = True
        ' 
        ' frmCue
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(919, 281)
        ControlBox = False
        Controls.Add(GroupBox2)
        Controls.Add(btnheliosconfig)
        Controls.Add(gbusbio)
        Controls.Add(gbdisplay)
        Controls.Add(gbchord)
        Controls.Add(gbfile)
        Controls.Add(GroupBox1)
        Controls.Add(Panelvolume)
        Controls.Add(gbcamera)
        MaximumSize = New Size(935, 320)
        MinimumSize = New Size(935, 320)
        Name = "frmCue"
        Text = "Cue Editor"
        gbcamera.ResumeLayout(False)
        gbcamera.PerformLayout()
        Panelvolume.ResumeLayout(False)
        Panelvolume.PerformLayout()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        gbfile.ResumeLayout(False)
        gbfile.PerformLayout()
        gbchord.ResumeLayout(False)
        gbchord.PerformLayout()
        gbdisplay.ResumeLayout(False)
        gbzorder.ResumeLayout(False)
        gbzorder.PerformLayout()
        gbdrift.ResumeLayout(False)
        gbdrift.PerformLayout()
        GroupBox4.ResumeLayout(False)
        GroupBox4.PerformLayout()
        GroupBox3.ResumeLayout(False)
        GroupBox3.PerformLayout()
        gbusbio.ResumeLayout(False)
        gbsw8.ResumeLayout(False)
        gbsw8.PerformLayout()
        gbsw7.ResumeLayout(False)
        gbsw7.PerformLayout()
        gbsw6.ResumeLayout(False)
        gbsw6.PerformLayout()
        gbsw5.ResumeLayout(False)
        gbsw5.PerformLayout()
        gbsw4.ResumeLayout(False)
        gbsw4.PerformLayout()
        gbsw3.ResumeLayout(False)
        gbsw3.PerformLayout()
        gbsw2.ResumeLayout(False)
        gbsw2.PerformLayout()
        gbsw1.ResumeLayout(False)
        gbsw1.PerformLayout()
        GroupBox2.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
