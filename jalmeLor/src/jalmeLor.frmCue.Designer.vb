<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCue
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbcamera = New System.Windows.Forms.GroupBox()
        Me.rbcamera0 = New System.Windows.Forms.RadioButton()
        Me.rbcamera4 = New System.Windows.Forms.RadioButton()
        Me.rbcamera3 = New System.Windows.Forms.RadioButton()
        Me.rbcamera2 = New System.Windows.Forms.RadioButton()
        Me.rbcamera1 = New System.Windows.Forms.RadioButton()
        Me.Panelvolume = New System.Windows.Forms.Panel()
        Me.lbvolume = New System.Windows.Forms.Label()
        Me.lbVolumeh = New System.Windows.Forms.Label()
        Me.vsvolume = New System.Windows.Forms.VScrollBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbready = New System.Windows.Forms.RadioButton()
        Me.rbnone = New System.Windows.Forms.RadioButton()
        Me.rbstop = New System.Windows.Forms.RadioButton()
        Me.rbLoop = New System.Windows.Forms.RadioButton()
        Me.rbplay = New System.Windows.Forms.RadioButton()
        Me.rbhide = New System.Windows.Forms.RadioButton()
        Me.rbshow = New System.Windows.Forms.RadioButton()
        Me.gbfile = New System.Windows.Forms.GroupBox()
        Me.UcPreview1 = New syviFen.ucPreview()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.lbfile = New System.Windows.Forms.Label()
        Me.lblfile = New System.Windows.Forms.Label()
        Me.gbchord = New System.Windows.Forms.GroupBox()
        Me.tbnote = New System.Windows.Forms.TextBox()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.tbChord = New System.Windows.Forms.TextBox()
        Me.lblchord = New System.Windows.Forms.Label()
        Me.gbdisplay = New System.Windows.Forms.GroupBox()
        Me.gbzorder = New System.Windows.Forms.GroupBox()
        Me.tbzorder = New System.Windows.Forms.TextBox()
        Me.lblzorder = New System.Windows.Forms.Label()
        Me.gbdrift = New System.Windows.Forms.GroupBox()
        Me.tbdrift = New System.Windows.Forms.TextBox()
        Me.lblspeed = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.tbhsize = New System.Windows.Forms.TextBox()
        Me.tbwsize = New System.Windows.Forms.TextBox()
        Me.lblh = New System.Windows.Forms.Label()
        Me.Lblw = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.tbypos = New System.Windows.Forms.TextBox()
        Me.tbxpos = New System.Windows.Forms.TextBox()
        Me.Lbly = New System.Windows.Forms.Label()
        Me.lblx = New System.Windows.Forms.Label()
        Me.gbusbio = New System.Windows.Forms.GroupBox()
        Me.gbsw8 = New System.Windows.Forms.GroupBox()
        Me.rb8off = New System.Windows.Forms.RadioButton()
        Me.rb8on = New System.Windows.Forms.RadioButton()
        Me.gbsw7 = New System.Windows.Forms.GroupBox()
        Me.rb7off = New System.Windows.Forms.RadioButton()
        Me.rb7on = New System.Windows.Forms.RadioButton()
        Me.gbsw6 = New System.Windows.Forms.GroupBox()
        Me.rb6off = New System.Windows.Forms.RadioButton()
        Me.rb6on = New System.Windows.Forms.RadioButton()
        Me.gbsw5 = New System.Windows.Forms.GroupBox()
        Me.rb5off = New System.Windows.Forms.RadioButton()
        Me.rb5on = New System.Windows.Forms.RadioButton()
        Me.gbsw4 = New System.Windows.Forms.GroupBox()
        Me.rb4off = New System.Windows.Forms.RadioButton()
        Me.rb4on = New System.Windows.Forms.RadioButton()
        Me.gbsw3 = New System.Windows.Forms.GroupBox()
        Me.rb3off = New System.Windows.Forms.RadioButton()
        Me.rb3on = New System.Windows.Forms.RadioButton()
        Me.gbsw2 = New System.Windows.Forms.GroupBox()
        Me.rb2off = New System.Windows.Forms.RadioButton()
        Me.rb2on = New System.Windows.Forms.RadioButton()
        Me.gbsw1 = New System.Windows.Forms.GroupBox()
        Me.rb1off = New System.Windows.Forms.RadioButton()
        Me.rb1on = New System.Windows.Forms.RadioButton()
        Me.btnheliosconfig = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnsave = New System.Windows.Forms.Button()
        Me.btncancel = New System.Windows.Forms.Button()
        Me.btnpreview = New System.Windows.Forms.Button()
        Me.btnclear = New System.Windows.Forms.Button()
        Me.Buttonhelp = New System.Windows.Forms.Button()
        Me.gbcamera.SuspendLayout()
        Me.Panelvolume.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbfile.SuspendLayout()
        Me.gbchord.SuspendLayout()
        Me.gbdisplay.SuspendLayout()
        Me.gbzorder.SuspendLayout()
        Me.gbdrift.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.gbusbio.SuspendLayout()
        Me.gbsw8.SuspendLayout()
        Me.gbsw7.SuspendLayout()
        Me.gbsw6.SuspendLayout()
        Me.gbsw5.SuspendLayout()
        Me.gbsw4.SuspendLayout()
        Me.gbsw3.SuspendLayout()
        Me.gbsw2.SuspendLayout()
        Me.gbsw1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbcamera
        '
        Me.gbcamera.Controls.Add(Me.rbcamera0)
        Me.gbcamera.Controls.Add(Me.rbcamera4)
        Me.gbcamera.Controls.Add(Me.rbcamera3)
        Me.gbcamera.Controls.Add(Me.rbcamera2)
        Me.gbcamera.Controls.Add(Me.rbcamera1)
        Me.gbcamera.Location = New System.Drawing.Point(136, 5)
        Me.gbcamera.Name = "gbcamera"
        Me.gbcamera.Size = New System.Drawing.Size(97, 127)
        Me.gbcamera.TabIndex = 1
        Me.gbcamera.TabStop = False
        Me.gbcamera.Text = "Camera"
        '
        'rbcamera0
        '
        Me.rbcamera0.AutoSize = True
        Me.rbcamera0.Location = New System.Drawing.Point(6, 96)
        Me.rbcamera0.Name = "rbcamera0"
        Me.rbcamera0.Size = New System.Drawing.Size(84, 19)
        Me.rbcamera0.TabIndex = 4
        Me.rbcamera0.TabStop = True
        Me.rbcamera0.Text = "all cameras"
        Me.rbcamera0.UseVisualStyleBackColor = True
        '
        'rbcamera4
        '
        Me.rbcamera4.AutoSize = True
        Me.rbcamera4.Location = New System.Drawing.Point(6, 74)
        Me.rbcamera4.Name = "rbcamera4"
        Me.rbcamera4.Size = New System.Drawing.Size(70, 19)
        Me.rbcamera4.TabIndex = 3
        Me.rbcamera4.TabStop = True
        Me.rbcamera4.Text = "camera4"
        Me.rbcamera4.UseVisualStyleBackColor = True
        '
        'rbcamera3
        '
        Me.rbcamera3.AutoSize = True
        Me.rbcamera3.Location = New System.Drawing.Point(6, 55)
        Me.rbcamera3.Name = "rbcamera3"
        Me.rbcamera3.Size = New System.Drawing.Size(70, 19)
        Me.rbcamera3.TabIndex = 2
        Me.rbcamera3.TabStop = True
        Me.rbcamera3.Text = "camera3"
        Me.rbcamera3.UseVisualStyleBackColor = True
        '
        'rbcamera2
        '
        Me.rbcamera2.AutoSize = True
        Me.rbcamera2.Location = New System.Drawing.Point(6, 36)
        Me.rbcamera2.Name = "rbcamera2"
        Me.rbcamera2.Size = New System.Drawing.Size(70, 19)
        Me.rbcamera2.TabIndex = 1
        Me.rbcamera2.TabStop = True
        Me.rbcamera2.Text = "camera2"
        Me.rbcamera2.UseVisualStyleBackColor = True
        '
        'rbcamera1
        '
        Me.rbcamera1.AutoSize = True
        Me.rbcamera1.Location = New System.Drawing.Point(6, 17)
        Me.rbcamera1.Name = "rbcamera1"
        Me.rbcamera1.Size = New System.Drawing.Size(70, 19)
        Me.rbcamera1.TabIndex = 0
        Me.rbcamera1.TabStop = True
        Me.rbcamera1.Text = "camera1"
        Me.rbcamera1.UseVisualStyleBackColor = True
        '
        'Panelvolume
        '
        Me.Panelvolume.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Panelvolume.Controls.Add(Me.lbvolume)
        Me.Panelvolume.Controls.Add(Me.lbVolumeh)
        Me.Panelvolume.Controls.Add(Me.vsvolume)
        Me.Panelvolume.Location = New System.Drawing.Point(616, 8)
        Me.Panelvolume.Name = "Panelvolume"
        Me.Panelvolume.Size = New System.Drawing.Size(54, 160)
        Me.Panelvolume.TabIndex = 3
        '
        'lbvolume
        '
        Me.lbvolume.AutoSize = True
        Me.lbvolume.Location = New System.Drawing.Point(21, 141)
        Me.lbvolume.Name = "lbvolume"
        Me.lbvolume.Size = New System.Drawing.Size(13, 15)
        Me.lbvolume.TabIndex = 2
        Me.lbvolume.Text = "0"
        '
        'lbVolumeh
        '
        Me.lbVolumeh.AutoSize = True
        Me.lbVolumeh.Location = New System.Drawing.Point(3, 4)
        Me.lbVolumeh.Name = "lbVolumeh"
        Me.lbVolumeh.Size = New System.Drawing.Size(47, 15)
        Me.lbVolumeh.TabIndex = 0
        Me.lbVolumeh.Text = "Volume"
        '
        'vsvolume
        '
        Me.vsvolume.Location = New System.Drawing.Point(3, 24)
        Me.vsvolume.Maximum = 109
        Me.vsvolume.Name = "vsvolume"
        Me.vsvolume.Size = New System.Drawing.Size(47, 117)
        Me.vsvolume.TabIndex = 1
        Me.vsvolume.Value = 109
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbready)
        Me.GroupBox1.Controls.Add(Me.rbnone)
        Me.GroupBox1.Controls.Add(Me.rbstop)
        Me.GroupBox1.Controls.Add(Me.rbLoop)
        Me.GroupBox1.Controls.Add(Me.rbplay)
        Me.GroupBox1.Controls.Add(Me.rbhide)
        Me.GroupBox1.Controls.Add(Me.rbshow)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(109, 211)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Action"
        '
        'rbready
        '
        Me.rbready.AutoSize = True
        Me.rbready.Location = New System.Drawing.Point(13, 120)
        Me.rbready.Name = "rbready"
        Me.rbready.Size = New System.Drawing.Size(57, 19)
        Me.rbready.TabIndex = 4
        Me.rbready.TabStop = True
        Me.rbready.Text = "Ready"
        Me.rbready.UseVisualStyleBackColor = True
        '
        'rbnone
        '
        Me.rbnone.AutoSize = True
        Me.rbnone.Location = New System.Drawing.Point(13, 168)
        Me.rbnone.Name = "rbnone"
        Me.rbnone.Size = New System.Drawing.Size(54, 19)
        Me.rbnone.TabIndex = 6
        Me.rbnone.TabStop = True
        Me.rbnone.Text = "None"
        Me.rbnone.UseVisualStyleBackColor = True
        '
        'rbstop
        '
        Me.rbstop.AutoSize = True
        Me.rbstop.Location = New System.Drawing.Point(13, 144)
        Me.rbstop.Name = "rbstop"
        Me.rbstop.Size = New System.Drawing.Size(49, 19)
        Me.rbstop.TabIndex = 5
        Me.rbstop.TabStop = True
        Me.rbstop.Text = "Stop"
        Me.rbstop.UseVisualStyleBackColor = True
        '
        'rbLoop
        '
        Me.rbLoop.AutoSize = True
        Me.rbLoop.Location = New System.Drawing.Point(13, 96)
        Me.rbLoop.Name = "rbLoop"
        Me.rbLoop.Size = New System.Drawing.Size(52, 19)
        Me.rbLoop.TabIndex = 3
        Me.rbLoop.TabStop = True
        Me.rbLoop.Text = "Loop"
        Me.rbLoop.UseVisualStyleBackColor = True
        '
        'rbplay
        '
        Me.rbplay.AutoSize = True
        Me.rbplay.Location = New System.Drawing.Point(13, 72)
        Me.rbplay.Name = "rbplay"
        Me.rbplay.Size = New System.Drawing.Size(47, 19)
        Me.rbplay.TabIndex = 2
        Me.rbplay.TabStop = True
        Me.rbplay.Text = "Play"
        Me.rbplay.UseVisualStyleBackColor = True
        '
        'rbhide
        '
        Me.rbhide.AutoSize = True
        Me.rbhide.Location = New System.Drawing.Point(13, 48)
        Me.rbhide.Name = "rbhide"
        Me.rbhide.Size = New System.Drawing.Size(50, 19)
        Me.rbhide.TabIndex = 1
        Me.rbhide.TabStop = True
        Me.rbhide.Text = "Hide"
        Me.rbhide.UseVisualStyleBackColor = True
        '
        'rbshow
        '
        Me.rbshow.AutoSize = True
        Me.rbshow.Location = New System.Drawing.Point(13, 24)
        Me.rbshow.Name = "rbshow"
        Me.rbshow.Size = New System.Drawing.Size(54, 19)
        Me.rbshow.TabIndex = 0
        Me.rbshow.TabStop = True
        Me.rbshow.Text = "Show"
        Me.rbshow.UseVisualStyleBackColor = True
        '
        'gbfile
        '
        Me.gbfile.Controls.Add(Me.UcPreview1)
        Me.gbfile.Controls.Add(Me.btnSelect)
        Me.gbfile.Controls.Add(Me.lbfile)
        Me.gbfile.Controls.Add(Me.lblfile)
        Me.gbfile.Location = New System.Drawing.Point(249, 12)
        Me.gbfile.Name = "gbfile"
        Me.gbfile.Size = New System.Drawing.Size(142, 195)
        Me.gbfile.TabIndex = 6
        Me.gbfile.TabStop = False
        Me.gbfile.Text = "file"
        '
        'UcPreview1
        '
        Me.UcPreview1.Location = New System.Drawing.Point(7, 72)
        Me.UcPreview1.Name = "UcPreview1"
        Me.UcPreview1.Size = New System.Drawing.Size(129, 115)
        Me.UcPreview1.TabIndex = 3
        '
        'btnSelect
        '
        Me.btnSelect.Location = New System.Drawing.Point(42, 42)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(54, 23)
        Me.btnSelect.TabIndex = 2
        Me.btnSelect.Text = "Select"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'lbfile
        '
        Me.lbfile.AutoSize = True
        Me.lbfile.Location = New System.Drawing.Point(42, 19)
        Me.lbfile.Name = "lbfile"
        Me.lbfile.Size = New System.Drawing.Size(41, 15)
        Me.lbfile.TabIndex = 1
        Me.lbfile.Text = "Label2"
        '
        'lblfile
        '
        Me.lblfile.AutoSize = True
        Me.lblfile.Location = New System.Drawing.Point(9, 19)
        Me.lblfile.Name = "lblfile"
        Me.lblfile.Size = New System.Drawing.Size(28, 15)
        Me.lblfile.TabIndex = 0
        Me.lblfile.Text = "File:"
        '
        'gbchord
        '
        Me.gbchord.Controls.Add(Me.tbnote)
        Me.gbchord.Controls.Add(Me.lblNote)
        Me.gbchord.Controls.Add(Me.tbChord)
        Me.gbchord.Controls.Add(Me.lblchord)
        Me.gbchord.Location = New System.Drawing.Point(136, 136)
        Me.gbchord.Name = "gbchord"
        Me.gbchord.Size = New System.Drawing.Size(97, 101)
        Me.gbchord.TabIndex = 5
        Me.gbchord.TabStop = False
        Me.gbchord.Text = "Chord"
        '
        'tbnote
        '
        Me.tbnote.Location = New System.Drawing.Point(6, 68)
        Me.tbnote.Multiline = True
        Me.tbnote.Name = "tbnote"
        Me.tbnote.Size = New System.Drawing.Size(70, 23)
        Me.tbnote.TabIndex = 3
        Me.tbnote.Tag = "cte"
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.Location = New System.Drawing.Point(6, 53)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(33, 15)
        Me.lblNote.TabIndex = 2
        Me.lblNote.Text = "Note"
        '
        'tbChord
        '
        Me.tbChord.Location = New System.Drawing.Point(6, 30)
        Me.tbChord.Name = "tbChord"
        Me.tbChord.Size = New System.Drawing.Size(70, 23)
        Me.tbChord.TabIndex = 1
        Me.tbChord.Tag = "cte"
        Me.tbChord.Text = "chord"
        '
        'lblchord
        '
        Me.lblchord.AutoSize = True
        Me.lblchord.Location = New System.Drawing.Point(5, 15)
        Me.lblchord.Name = "lblchord"
        Me.lblchord.Size = New System.Drawing.Size(40, 15)
        Me.lblchord.TabIndex = 0
        Me.lblchord.Text = "Chord"
        '
        'gbdisplay
        '
        Me.gbdisplay.Controls.Add(Me.gbzorder)
        Me.gbdisplay.Controls.Add(Me.gbdrift)
        Me.gbdisplay.Controls.Add(Me.GroupBox4)
        Me.gbdisplay.Controls.Add(Me.GroupBox3)
        Me.gbdisplay.Location = New System.Drawing.Point(423, 8)
        Me.gbdisplay.Name = "gbdisplay"
        Me.gbdisplay.Size = New System.Drawing.Size(187, 257)
        Me.gbdisplay.TabIndex = 2
        Me.gbdisplay.TabStop = False
        Me.gbdisplay.Text = "Display"
        '
        'gbzorder
        '
        Me.gbzorder.Controls.Add(Me.tbzorder)
        Me.gbzorder.Controls.Add(Me.lblzorder)
        Me.gbzorder.Location = New System.Drawing.Point(8, 199)
        Me.gbzorder.Name = "gbzorder"
        Me.gbzorder.Size = New System.Drawing.Size(173, 48)
        Me.gbzorder.TabIndex = 3
        Me.gbzorder.TabStop = False
        Me.gbzorder.Text = "ZOrder"
        '
        'tbzorder
        '
        Me.tbzorder.Location = New System.Drawing.Point(128, 13)
        Me.tbzorder.Name = "tbzorder"
        Me.tbzorder.Size = New System.Drawing.Size(39, 23)
        Me.tbzorder.TabIndex = 1
        Me.tbzorder.Tag = "cte"
        Me.tbzorder.Text = "0"
        Me.tbzorder.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblzorder
        '
        Me.lblzorder.AutoSize = True
        Me.lblzorder.Location = New System.Drawing.Point(83, 16)
        Me.lblzorder.Name = "lblzorder"
        Me.lblzorder.Size = New System.Drawing.Size(37, 15)
        Me.lblzorder.TabIndex = 0
        Me.lblzorder.Text = "Order"
        '
        'gbdrift
        '
        Me.gbdrift.Controls.Add(Me.tbdrift)
        Me.gbdrift.Controls.Add(Me.lblspeed)
        Me.gbdrift.Location = New System.Drawing.Point(6, 17)
        Me.gbdrift.Name = "gbdrift"
        Me.gbdrift.Size = New System.Drawing.Size(173, 48)
        Me.gbdrift.TabIndex = 0
        Me.gbdrift.TabStop = False
        Me.gbdrift.Text = "Drift"
        '
        'tbdrift
        '
        Me.tbdrift.Location = New System.Drawing.Point(128, 13)
        Me.tbdrift.Name = "tbdrift"
        Me.tbdrift.Size = New System.Drawing.Size(39, 23)
        Me.tbdrift.TabIndex = 1
        Me.tbdrift.Tag = "cte"
        Me.tbdrift.Text = "0"
        Me.tbdrift.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblspeed
        '
        Me.lblspeed.AutoSize = True
        Me.lblspeed.Location = New System.Drawing.Point(83, 16)
        Me.lblspeed.Name = "lblspeed"
        Me.lblspeed.Size = New System.Drawing.Size(39, 15)
        Me.lblspeed.TabIndex = 0
        Me.lblspeed.Text = "Speed"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.tbhsize)
        Me.GroupBox4.Controls.Add(Me.tbwsize)
        Me.GroupBox4.Controls.Add(Me.lblh)
        Me.GroupBox4.Controls.Add(Me.Lblw)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 132)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(173, 67)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Size"
        '
        'tbhsize
        '
        Me.tbhsize.Location = New System.Drawing.Point(128, 38)
        Me.tbhsize.Name = "tbhsize"
        Me.tbhsize.Size = New System.Drawing.Size(39, 23)
        Me.tbhsize.TabIndex = 3
        Me.tbhsize.Tag = "cte"
        Me.tbhsize.Text = "0"
        Me.tbhsize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tbwsize
        '
        Me.tbwsize.Location = New System.Drawing.Point(128, 12)
        Me.tbwsize.Name = "tbwsize"
        Me.tbwsize.Size = New System.Drawing.Size(39, 23)
        Me.tbwsize.TabIndex = 1
        Me.tbwsize.Tag = "cte"
        Me.tbwsize.Text = "0"
        Me.tbwsize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblh
        '
        Me.lblh.AutoSize = True
        Me.lblh.Location = New System.Drawing.Point(46, 42)
        Me.lblh.Name = "lblh"
        Me.lblh.Size = New System.Drawing.Size(78, 15)
        Me.lblh.TabIndex = 2
        Me.lblh.Text = "H (relative %)"
        '
        'Lblw
        '
        Me.Lblw.AutoSize = True
        Me.Lblw.Location = New System.Drawing.Point(46, 16)
        Me.Lblw.Name = "Lblw"
        Me.Lblw.Size = New System.Drawing.Size(80, 15)
        Me.Lblw.TabIndex = 0
        Me.Lblw.Text = "W (relative %)"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.tbypos)
        Me.GroupBox3.Controls.Add(Me.tbxpos)
        Me.GroupBox3.Controls.Add(Me.Lbly)
        Me.GroupBox3.Controls.Add(Me.lblx)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 65)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(173, 67)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Position"
        '
        'tbypos
        '
        Me.tbypos.Location = New System.Drawing.Point(128, 39)
        Me.tbypos.Name = "tbypos"
        Me.tbypos.Size = New System.Drawing.Size(39, 23)
        Me.tbypos.TabIndex = 3
        Me.tbypos.Tag = "cte"
        Me.tbypos.Text = "0"
        Me.tbypos.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tbxpos
        '
        Me.tbxpos.Location = New System.Drawing.Point(128, 13)
        Me.tbxpos.Name = "tbxpos"
        Me.tbxpos.Size = New System.Drawing.Size(39, 23)
        Me.tbxpos.TabIndex = 1
        Me.tbxpos.Tag = "cte"
        Me.tbxpos.Text = "0"
        Me.tbxpos.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Lbly
        '
        Me.Lbly.AutoSize = True
        Me.Lbly.Location = New System.Drawing.Point(46, 43)
        Me.Lbly.Name = "Lbly"
        Me.Lbly.Size = New System.Drawing.Size(76, 15)
        Me.Lbly.TabIndex = 2
        Me.Lbly.Text = "Y (relative %)"
        '
        'lblx
        '
        Me.lblx.AutoSize = True
        Me.lblx.Location = New System.Drawing.Point(46, 17)
        Me.lblx.Name = "lblx"
        Me.lblx.Size = New System.Drawing.Size(76, 15)
        Me.lblx.TabIndex = 0
        Me.lblx.Text = "X (relative %)"
        '
        'gbusbio
        '
        Me.gbusbio.Controls.Add(Me.gbsw8)
        Me.gbusbio.Controls.Add(Me.gbsw7)
        Me.gbusbio.Controls.Add(Me.gbsw6)
        Me.gbusbio.Controls.Add(Me.gbsw5)
        Me.gbusbio.Controls.Add(Me.gbsw4)
        Me.gbusbio.Controls.Add(Me.gbsw3)
        Me.gbusbio.Controls.Add(Me.gbsw2)
        Me.gbusbio.Controls.Add(Me.gbsw1)
        Me.gbusbio.Location = New System.Drawing.Point(697, 8)
        Me.gbusbio.Name = "gbusbio"
        Me.gbusbio.Size = New System.Drawing.Size(210, 160)
        Me.gbusbio.TabIndex = 4
        Me.gbusbio.TabStop = False
        Me.gbusbio.Text = "USBIO"
        '
        'gbsw8
        '
        Me.gbsw8.Controls.Add(Me.rb8off)
        Me.gbsw8.Controls.Add(Me.rb8on)
        Me.gbsw8.Location = New System.Drawing.Point(107, 116)
        Me.gbsw8.Name = "gbsw8"
        Me.gbsw8.Size = New System.Drawing.Size(95, 34)
        Me.gbsw8.TabIndex = 7
        Me.gbsw8.TabStop = False
        Me.gbsw8.Text = "Switch8"
        '
        'rb8off
        '
        Me.rb8off.AutoSize = True
        Me.rb8off.Location = New System.Drawing.Point(44, 13)
        Me.rb8off.Name = "rb8off"
        Me.rb8off.Size = New System.Drawing.Size(42, 19)
        Me.rb8off.TabIndex = 1
        Me.rb8off.TabStop = True
        Me.rb8off.Text = "Off"
        Me.rb8off.UseVisualStyleBackColor = True
        '
        'rb8on
        '
        Me.rb8on.AutoSize = True
        Me.rb8on.Location = New System.Drawing.Point(6, 13)
        Me.rb8on.Name = "rb8on"
        Me.rb8on.Size = New System.Drawing.Size(41, 19)
        Me.rb8on.TabIndex = 0
        Me.rb8on.TabStop = True
        Me.rb8on.Text = "On"
        Me.rb8on.UseVisualStyleBackColor = True
        '
        'gbsw7
        '
        Me.gbsw7.Controls.Add(Me.rb7off)
        Me.gbsw7.Controls.Add(Me.rb7on)
        Me.gbsw7.Location = New System.Drawing.Point(107, 82)
        Me.gbsw7.Name = "gbsw7"
        Me.gbsw7.Size = New System.Drawing.Size(95, 34)
        Me.gbsw7.TabIndex = 5
        Me.gbsw7.TabStop = False
        Me.gbsw7.Text = "Switch7"
        '
        'rb7off
        '
        Me.rb7off.AutoSize = True
        Me.rb7off.Location = New System.Drawing.Point(44, 13)
        Me.rb7off.Name = "rb7off"
        Me.rb7off.Size = New System.Drawing.Size(42, 19)
        Me.rb7off.TabIndex = 1
        Me.rb7off.TabStop = True
        Me.rb7off.Text = "Off"
        Me.rb7off.UseVisualStyleBackColor = True
        '
        'rb7on
        '
        Me.rb7on.AutoSize = True
        Me.rb7on.Location = New System.Drawing.Point(6, 13)
        Me.rb7on.Name = "rb7on"
        Me.rb7on.Size = New System.Drawing.Size(41, 19)
        Me.rb7on.TabIndex = 0
        Me.rb7on.TabStop = True
        Me.rb7on.Text = "On"
        Me.rb7on.UseVisualStyleBackColor = True
        '
        'gbsw6
        '
        Me.gbsw6.Controls.Add(Me.rb6off)
        Me.gbsw6.Controls.Add(Me.rb6on)
        Me.gbsw6.Location = New System.Drawing.Point(107, 48)
        Me.gbsw6.Name = "gbsw6"
        Me.gbsw6.Size = New System.Drawing.Size(95, 34)
        Me.gbsw6.TabIndex = 3
        Me.gbsw6.TabStop = False
        Me.gbsw6.Text = "Switch6"
        '
        'rb6off
        '
        Me.rb6off.AutoSize = True
        Me.rb6off.Location = New System.Drawing.Point(44, 13)
        Me.rb6off.Name = "rb6off"
        Me.rb6off.Size = New System.Drawing.Size(42, 19)
        Me.rb6off.TabIndex = 1
        Me.rb6off.TabStop = True
        Me.rb6off.Text = "Off"
        Me.rb6off.UseVisualStyleBackColor = True
        '
        'rb6on
        '
        Me.rb6on.AutoSize = True
        Me.rb6on.Location = New System.Drawing.Point(6, 13)
        Me.rb6on.Name = "rb6on"
        Me.rb6on.Size = New System.Drawing.Size(41, 19)
        Me.rb6on.TabIndex = 0
        Me.rb6on.TabStop = True
        Me.rb6on.Text = "On"
        Me.rb6on.UseVisualStyleBackColor = True
        '
        'gbsw5
        '
        Me.gbsw5.Controls.Add(Me.rb5off)
        Me.gbsw5.Controls.Add(Me.rb5on)
        Me.gbsw5.Location = New System.Drawing.Point(107, 14)
        Me.gbsw5.Name = "gbsw5"
        Me.gbsw5.Size = New System.Drawing.Size(95, 34)
        Me.gbsw5.TabIndex = 1
        Me.gbsw5.TabStop = False
        Me.gbsw5.Text = "Switch5"
        '
        'rb5off
        '
        Me.rb5off.AutoSize = True
        Me.rb5off.Location = New System.Drawing.Point(44, 13)
        Me.rb5off.Name = "rb5off"
        Me.rb5off.Size = New System.Drawing.Size(42, 19)
        Me.rb5off.TabIndex = 1
        Me.rb5off.TabStop = True
        Me.rb5off.Text = "Off"
        Me.rb5off.UseVisualStyleBackColor = True
        '
        'rb5on
        '
        Me.rb5on.AutoSize = True
        Me.rb5on.Location = New System.Drawing.Point(6, 13)
        Me.rb5on.Name = "rb5on"
        Me.rb5on.Size = New System.Drawing.Size(41, 19)
        Me.rb5on.TabIndex = 0
        Me.rb5on.TabStop = True
        Me.rb5on.Text = "On"
        Me.rb5on.UseVisualStyleBackColor = True
        '
        'gbsw4
        '
        Me.gbsw4.Controls.Add(Me.rb4off)
        Me.gbsw4.Controls.Add(Me.rb4on)
        Me.gbsw4.Location = New System.Drawing.Point(6, 116)
        Me.gbsw4.Name = "gbsw4"
        Me.gbsw4.Size = New System.Drawing.Size(95, 34)
        Me.gbsw4.TabIndex = 6
        Me.gbsw4.TabStop = False
        Me.gbsw4.Text = "Switch4"
        '
        'rb4off
        '
        Me.rb4off.AutoSize = True
        Me.rb4off.Location = New System.Drawing.Point(44, 12)
        Me.rb4off.Name = "rb4off"
        Me.rb4off.Size = New System.Drawing.Size(42, 19)
        Me.rb4off.TabIndex = 0
        Me.rb4off.TabStop = True
        Me.rb4off.Text = "Off"
        Me.rb4off.UseVisualStyleBackColor = True
        '
        'rb4on
        '
        Me.rb4on.AutoSize = True
        Me.rb4on.Location = New System.Drawing.Point(6, 13)
        Me.rb4on.Name = "rb4on"
        Me.rb4on.Size = New System.Drawing.Size(41, 19)
        Me.rb4on.TabIndex = 1
        Me.rb4on.TabStop = True
        Me.rb4on.Text = "On"
        Me.rb4on.UseVisualStyleBackColor = True
        '
        'gbsw3
        '
        Me.gbsw3.Controls.Add(Me.rb3off)
        Me.gbsw3.Controls.Add(Me.rb3on)
        Me.gbsw3.Location = New System.Drawing.Point(6, 82)
        Me.gbsw3.Name = "gbsw3"
        Me.gbsw3.Size = New System.Drawing.Size(95, 34)
        Me.gbsw3.TabIndex = 4
        Me.gbsw3.TabStop = False
        Me.gbsw3.Text = "Switch3"
        '
        'rb3off
        '
        Me.rb3off.AutoSize = True
        Me.rb3off.Location = New System.Drawing.Point(44, 13)
        Me.rb3off.Name = "rb3off"
        Me.rb3off.Size = New System.Drawing.Size(42, 19)
        Me.rb3off.TabIndex = 1
        Me.rb3off.TabStop = True
        Me.rb3off.Text = "Off"
        Me.rb3off.UseVisualStyleBackColor = True
        '
        'rb3on
        '
        Me.rb3on.AutoSize = True
        Me.rb3on.Location = New System.Drawing.Point(6, 13)
        Me.rb3on.Name = "rb3on"
        Me.rb3on.Size = New System.Drawing.Size(41, 19)
        Me.rb3on.TabIndex = 0
        Me.rb3on.TabStop = True
        Me.rb3on.Text = "On"
        Me.rb3on.UseVisualStyleBackColor = True
        '
        'gbsw2
        '
        Me.gbsw2.Controls.Add(Me.rb2off)
        Me.gbsw2.Controls.Add(Me.rb2on)
        Me.gbsw2.Location = New System.Drawing.Point(6, 48)
        Me.gbsw2.Name = "gbsw2"
        Me.gbsw2.Size = New System.Drawing.Size(95, 34)
        Me.gbsw2.TabIndex = 2
        Me.gbsw2.TabStop = False
        Me.gbsw2.Text = "Switch2"
        '
        'rb2off
        '
        Me.rb2off.AutoSize = True
        Me.rb2off.Location = New System.Drawing.Point(44, 13)
        Me.rb2off.Name = "rb2off"
        Me.rb2off.Size = New System.Drawing.Size(42, 19)
        Me.rb2off.TabIndex = 1
        Me.rb2off.TabStop = True
        Me.rb2off.Text = "Off"
        Me.rb2off.UseVisualStyleBackColor = True
        '
        'rb2on
        '
        Me.rb2on.AutoSize = True
        Me.rb2on.Location = New System.Drawing.Point(6, 13)
        Me.rb2on.Name = "rb2on"
        Me.rb2on.Size = New System.Drawing.Size(41, 19)
        Me.rb2on.TabIndex = 0
        Me.rb2on.TabStop = True
        Me.rb2on.Text = "On"
        Me.rb2on.UseVisualStyleBackColor = True
        '
        'gbsw1
        '
        Me.gbsw1.Controls.Add(Me.rb1off)
        Me.gbsw1.Controls.Add(Me.rb1on)
        Me.gbsw1.Location = New System.Drawing.Point(6, 14)
        Me.gbsw1.Name = "gbsw1"
        Me.gbsw1.Size = New System.Drawing.Size(95, 34)
        Me.gbsw1.TabIndex = 0
        Me.gbsw1.TabStop = False
        Me.gbsw1.Text = "Switch1"
        '
        'rb1off
        '
        Me.rb1off.AutoSize = True
        Me.rb1off.Location = New System.Drawing.Point(44, 13)
        Me.rb1off.Name = "rb1off"
        Me.rb1off.Size = New System.Drawing.Size(42, 19)
        Me.rb1off.TabIndex = 1
        Me.rb1off.TabStop = True
        Me.rb1off.Text = "Off"
        Me.rb1off.UseVisualStyleBackColor = True
        '
        'rb1on
        '
        Me.rb1on.AutoSize = True
        Me.rb1on.Location = New System.Drawing.Point(6, 13)
        Me.rb1on.Name = "rb1on"
        Me.rb1on.Size = New System.Drawing.Size(41, 19)
        Me.rb1on.TabIndex = 0
        Me.rb1on.TabStop = True
        Me.rb1on.Text = "On"
        Me.rb1on.UseVisualStyleBackColor = True
        '
        'btnheliosconfig
        '
        Me.btnheliosconfig.Location = New System.Drawing.Point(721, 179)
        Me.btnheliosconfig.Name = "btnheliosconfig"
        Me.btnheliosconfig.Size = New System.Drawing.Size(121, 43)
        Me.btnheliosconfig.TabIndex = 7
        Me.btnheliosconfig.Text = "Helios Config Builder"
        Me.btnheliosconfig.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnsave)
        Me.GroupBox2.Controls.Add(Me.btncancel)
        Me.GroupBox2.Controls.Add(Me.btnpreview)
        Me.GroupBox2.Controls.Add(Me.btnclear)
        Me.GroupBox2.Controls.Add(Me.Buttonhelp)
        Me.GroupBox2.Location = New System.Drawing.Point(645, 228)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(262, 49)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        '
        'btnsave
        '
        Me.btnsave.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnsave.Location = New System.Drawing.Point(203, 21)
        Me.btnsave.Name = "btnsave"
        Me.btnsave.Size = New System.Drawing.Size(43, 22)
        Me.btnsave.TabIndex = 3
        Me.btnsave.Text = "Save"
        Me.btnsave.UseVisualStyleBackColor = True
        '
        'btncancel
        '
        Me.btncancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btncancel.Location = New System.Drawing.Point(154, 21)
        Me.btncancel.Name = "btncancel"
        Me.btncancel.Size = New System.Drawing.Size(43, 22)
        Me.btncancel.TabIndex = 2
        Me.btncancel.Text = "Cancel"
        Me.btncancel.UseVisualStyleBackColor = True
        '
        'btnpreview
        '
        Me.btnpreview.Enabled = False
        Me.btnpreview.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnpreview.Location = New System.Drawing.Point(105, 21)
        Me.btnpreview.Name = "btnpreview"
        Me.btnpreview.Size = New System.Drawing.Size(43, 22)
        Me.btnpreview.TabIndex = 1
        Me.btnpreview.Text = "Preview"
        Me.btnpreview.UseVisualStyleBackColor = True
        '
        'btnclear
        '
        Me.btnclear.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnclear.Location = New System.Drawing.Point(54, 22)
        Me.btnclear.Name = "btnclear"
        Me.btnclear.Size = New System.Drawing.Size(43, 22)
        Me.btnclear.TabIndex = 4
        Me.btnclear.Text = "Clear"
        Me.btnclear.UseVisualStyleBackColor = True
        '
        'Buttonhelp
        '
        Me.Buttonhelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonhelp.Location = New System.Drawing.Point(5, 21)
        Me.Buttonhelp.Name = "Buttonhelp"
        Me.Buttonhelp.Size = New System.Drawing.Size(43, 22)
        Me.Buttonhelp.TabIndex = 0
        Me.Buttonhelp.Text = "Help"
        Me.Buttonhelp.UseVisualStyleBackColor = True
        '
        'frmCue
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(919, 281)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnheliosconfig)
        Me.Controls.Add(Me.gbusbio)
        Me.Controls.Add(Me.gbdisplay)
        Me.Controls.Add(Me.gbchord)
        Me.Controls.Add(Me.gbfile)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panelvolume)
        Me.Controls.Add(Me.gbcamera)
        Me.MaximumSize = New System.Drawing.Size(935, 320)
        Me.MinimumSize = New System.Drawing.Size(935, 320)
        Me.Name = "frmCue"
        Me.Text = "Cue Editor"
        Me.gbcamera.ResumeLayout(False)
        Me.gbcamera.PerformLayout()
        Me.Panelvolume.ResumeLayout(False)
        Me.Panelvolume.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbfile.ResumeLayout(False)
        Me.gbfile.PerformLayout()
        Me.gbchord.ResumeLayout(False)
        Me.gbchord.PerformLayout()
        Me.gbdisplay.ResumeLayout(False)
        Me.gbzorder.ResumeLayout(False)
        Me.gbzorder.PerformLayout()
        Me.gbdrift.ResumeLayout(False)
        Me.gbdrift.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.gbusbio.ResumeLayout(False)
        Me.gbsw8.ResumeLayout(False)
        Me.gbsw8.PerformLayout()
        Me.gbsw7.ResumeLayout(False)
        Me.gbsw7.PerformLayout()
        Me.gbsw6.ResumeLayout(False)
        Me.gbsw6.PerformLayout()
        Me.gbsw5.ResumeLayout(False)
        Me.gbsw5.PerformLayout()
        Me.gbsw4.ResumeLayout(False)
        Me.gbsw4.PerformLayout()
        Me.gbsw3.ResumeLayout(False)
        Me.gbsw3.PerformLayout()
        Me.gbsw2.ResumeLayout(False)
        Me.gbsw2.PerformLayout()
        Me.gbsw1.ResumeLayout(False)
        Me.gbsw1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbcamera As GroupBox
    Friend WithEvents rbcamera4 As RadioButton
    Friend WithEvents rbcamera3 As RadioButton
    Friend WithEvents rbcamera2 As RadioButton
    Friend WithEvents rbcamera1 As RadioButton
    Friend WithEvents Panelvolume As Panel
    Friend WithEvents lbvolume As Label
    Friend WithEvents lbVolumeh As Label
    Friend WithEvents vsvolume As VScrollBar
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents rbnone As RadioButton
    Friend WithEvents rbstop As RadioButton
    Friend WithEvents rbLoop As RadioButton
    Friend WithEvents rbplay As RadioButton
    Friend WithEvents rbhide As RadioButton
    Friend WithEvents rbshow As RadioButton
    Friend WithEvents gbfile As GroupBox
    Friend WithEvents btnSelect As Button
    Friend WithEvents lbfile As Label
    Friend WithEvents lblfile As Label
    Friend WithEvents rbready As RadioButton
    Friend WithEvents gbchord As GroupBox
    Friend WithEvents tbnote As TextBox
    Friend WithEvents lblNote As Label
    Friend WithEvents tbChord As TextBox
    Friend WithEvents lblchord As Label
    Friend WithEvents gbdisplay As GroupBox
    Friend WithEvents gbdrift As GroupBox
    Friend WithEvents tbdrift As TextBox
    Friend WithEvents lblspeed As Label
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents tbhsize As TextBox
    Friend WithEvents tbwsize As TextBox
    Friend WithEvents lblh As Label
    Friend WithEvents Lblw As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents tbypos As TextBox
    Friend WithEvents tbxpos As TextBox
    Friend WithEvents Lbly As Label
    Friend WithEvents lblx As Label
    Friend WithEvents gbusbio As GroupBox
    Friend WithEvents gbsw1 As GroupBox
    Friend WithEvents rb1off As RadioButton
    Friend WithEvents rb1on As RadioButton
    Friend WithEvents gbsw2 As GroupBox
    Friend WithEvents rb2off As RadioButton
    Friend WithEvents rb2on As RadioButton
    Friend WithEvents gbsw3 As GroupBox
    Friend WithEvents rb3off As RadioButton
    Friend WithEvents rb3on As RadioButton
    Friend WithEvents gbsw4 As GroupBox
    Friend WithEvents rb4off As RadioButton
    Friend WithEvents rb4on As RadioButton
    Friend WithEvents gbsw5 As GroupBox
    Friend WithEvents rb5off As RadioButton
    Friend WithEvents rb5on As RadioButton
    Friend WithEvents gbsw6 As GroupBox
    Friend WithEvents rb6off As RadioButton
    Friend WithEvents rb6on As RadioButton
    Friend WithEvents gbsw7 As GroupBox
    Friend WithEvents rb7off As RadioButton
    Friend WithEvents rb7on As RadioButton
    Friend WithEvents gbsw8 As GroupBox
    Friend WithEvents rb8off As RadioButton
    Friend WithEvents rb8on As RadioButton
    Friend WithEvents gbzorder As GroupBox
    Friend WithEvents tbzorder As TextBox
    Friend WithEvents lblzorder As Label
    Friend WithEvents btnheliosconfig As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents btnsave As Button
    Friend WithEvents btncancel As Button
    Friend WithEvents btnpreview As Button
    Friend WithEvents btnclear As Button
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents rbcamera0 As RadioButton
    Friend WithEvents UcPreview1 As syviFen.ucPreview
End Class
