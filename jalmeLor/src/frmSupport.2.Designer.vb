<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSupport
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
        Me.components = New System.ComponentModel.Container()
        Me.GroupBoxLog = New System.Windows.Forms.GroupBox()
        Me.Buttonlogcontrol = New System.Windows.Forms.Button()
        Me.Buttonlogready = New System.Windows.Forms.Button()
        Me.Buttonlogrepos = New System.Windows.Forms.Button()
        Me.ButtonLogStatus = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Buttonavexit = New System.Windows.Forms.Button()
        Me.Buttonavready = New System.Windows.Forms.Button()
        Me.Buttonavrepos = New System.Windows.Forms.Button()
        Me.Buttonavcontrol = New System.Windows.Forms.Button()
        Me.Buttonavstatus = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Buttonswitchexit = New System.Windows.Forms.Button()
        Me.Buttonswitchready = New System.Windows.Forms.Button()
        Me.Buttonswitchrepos = New System.Windows.Forms.Button()
        Me.Buttonswitchcontrol = New System.Windows.Forms.Button()
        Me.Buttonswitchstatus = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Buttoncountdownexit = New System.Windows.Forms.Button()
        Me.Buttoncountdownready = New System.Windows.Forms.Button()
        Me.Buttoncountdownrepos = New System.Windows.Forms.Button()
        Me.Buttoncountdowncontrol = New System.Windows.Forms.Button()
        Me.Buttoncountdownstatus = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Buttonshowcontrol = New System.Windows.Forms.Button()
        Me.Buttonshowready = New System.Windows.Forms.Button()
        Me.Buttonshowrepos = New System.Windows.Forms.Button()
        Me.Buttonshowstatus = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Buttonsheetexit = New System.Windows.Forms.Button()
        Me.Buttonsheetready = New System.Windows.Forms.Button()
        Me.Buttonsheetrepos = New System.Windows.Forms.Button()
        Me.Buttonsheetcontrol = New System.Windows.Forms.Button()
        Me.Buttonsheetstatus = New System.Windows.Forms.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Buttonchordexit = New System.Windows.Forms.Button()
        Me.Buttonchordready = New System.Windows.Forms.Button()
        Me.Buttonchordrepos = New System.Windows.Forms.Button()
        Me.Buttonchordcontrol = New System.Windows.Forms.Button()
        Me.Buttonchordstatus = New System.Windows.Forms.Button()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Buttondmxexit = New System.Windows.Forms.Button()
        Me.Buttondmxready = New System.Windows.Forms.Button()
        Me.Buttondmxrepos = New System.Windows.Forms.Button()
        Me.Buttondmxcontrol = New System.Windows.Forms.Button()
        Me.Buttondmxstatus = New System.Windows.Forms.Button()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Buttonheliosexit = New System.Windows.Forms.Button()
        Me.Buttonheliosready = New System.Windows.Forms.Button()
        Me.Buttonheliosrepos = New System.Windows.Forms.Button()
        Me.Buttonhelioscontrol = New System.Windows.Forms.Button()
        Me.Buttonheliosstatus = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.Buttonsetlist = New System.Windows.Forms.Button()
        Me.Buttonsong = New System.Windows.Forms.Button()
        Me.Buttonscenelist = New System.Windows.Forms.Button()
        Me.Buttonscene = New System.Windows.Forms.Button()
        Me.GroupBoxBuild = New System.Windows.Forms.GroupBox()
        Me.Buttonav = New System.Windows.Forms.Button()
        Me.Buttonshow = New System.Windows.Forms.Button()
        Me.Buttonswitch = New System.Windows.Forms.Button()
        Me.Buttonhelios = New System.Windows.Forms.Button()
        Me.Buttondmx = New System.Windows.Forms.Button()
        Me.BtnValidate = New System.Windows.Forms.Button()
        Me.Buttondevice = New System.Windows.Forms.Button()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.ButtonEnd = New System.Windows.Forms.Button()
        Me.ButtonLicense = New System.Windows.Forms.Button()
        Me.GroupBoxLog.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBoxBuild.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxLog
        '
        Me.GroupBoxLog.Controls.Add(Me.Buttonlogcontrol)
        Me.GroupBoxLog.Controls.Add(Me.Buttonlogready)
        Me.GroupBoxLog.Controls.Add(Me.Buttonlogrepos)
        Me.GroupBoxLog.Controls.Add(Me.ButtonLogStatus)
        Me.GroupBoxLog.Location = New System.Drawing.Point(4, 9)
        Me.GroupBoxLog.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxLog.Name = "GroupBoxLog"
        Me.GroupBoxLog.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxLog.Size = New System.Drawing.Size(82, 135)
        Me.GroupBoxLog.TabIndex = 0
        Me.GroupBoxLog.TabStop = False
        Me.GroupBoxLog.Text = "Log"
        '
        'Buttonlogcontrol
        '
        Me.Buttonlogcontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttonlogcontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonlogcontrol.Name = "Buttonlogcontrol"
        Me.Buttonlogcontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttonlogcontrol.TabIndex = 1
        Me.Buttonlogcontrol.Tag = "log"
        Me.Buttonlogcontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttonlogcontrol, "Verbose mode")
        Me.Buttonlogcontrol.UseVisualStyleBackColor = True
        '
        'Buttonlogready
        '
        Me.Buttonlogready.Location = New System.Drawing.Point(7, 98)
        Me.Buttonlogready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonlogready.Name = "Buttonlogready"
        Me.Buttonlogready.Size = New System.Drawing.Size(62, 22)
        Me.Buttonlogready.TabIndex = 3
        Me.Buttonlogready.Tag = "log"
        Me.Buttonlogready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttonlogready, "Ready form (minimize)")
        Me.Buttonlogready.UseVisualStyleBackColor = True
        '
        'Buttonlogrepos
        '
        Me.Buttonlogrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttonlogrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonlogrepos.Name = "Buttonlogrepos"
        Me.Buttonlogrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttonlogrepos.TabIndex = 2
        Me.Buttonlogrepos.Tag = "log"
        Me.Buttonlogrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttonlogrepos, "Reposition form")
        Me.Buttonlogrepos.UseVisualStyleBackColor = True
        '
        'ButtonLogStatus
        '
        Me.ButtonLogStatus.Location = New System.Drawing.Point(7, 22)
        Me.ButtonLogStatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonLogStatus.Name = "ButtonLogStatus"
        Me.ButtonLogStatus.Size = New System.Drawing.Size(62, 22)
        Me.ButtonLogStatus.TabIndex = 0
        Me.ButtonLogStatus.Tag = "log"
        Me.ButtonLogStatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.ButtonLogStatus, "Generate current status")
        Me.ButtonLogStatus.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Buttonavexit)
        Me.GroupBox1.Controls.Add(Me.Buttonavready)
        Me.GroupBox1.Controls.Add(Me.Buttonavrepos)
        Me.GroupBox1.Controls.Add(Me.Buttonavcontrol)
        Me.GroupBox1.Controls.Add(Me.Buttonavstatus)
        Me.GroupBox1.Location = New System.Drawing.Point(94, 9)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(84, 156)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "AV"
        '
        'Buttonavexit
        '
        Me.Buttonavexit.Location = New System.Drawing.Point(7, 127)
        Me.Buttonavexit.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonavexit.Name = "Buttonavexit"
        Me.Buttonavexit.Size = New System.Drawing.Size(62, 22)
        Me.Buttonavexit.TabIndex = 4
        Me.Buttonavexit.Tag = "av"
        Me.Buttonavexit.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.Buttonavexit, "Exit form")
        Me.Buttonavexit.UseVisualStyleBackColor = True
        '
        'Buttonavready
        '
        Me.Buttonavready.Location = New System.Drawing.Point(7, 98)
        Me.Buttonavready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonavready.Name = "Buttonavready"
        Me.Buttonavready.Size = New System.Drawing.Size(62, 22)
        Me.Buttonavready.TabIndex = 3
        Me.Buttonavready.Tag = "av"
        Me.Buttonavready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttonavready, "Ready form (minimize)")
        Me.Buttonavready.UseVisualStyleBackColor = True
        '
        'Buttonavrepos
        '
        Me.Buttonavrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttonavrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonavrepos.Name = "Buttonavrepos"
        Me.Buttonavrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttonavrepos.TabIndex = 2
        Me.Buttonavrepos.Tag = "av"
        Me.Buttonavrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttonavrepos, "Reposition form")
        Me.Buttonavrepos.UseVisualStyleBackColor = True
        '
        'Buttonavcontrol
        '
        Me.Buttonavcontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttonavcontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonavcontrol.Name = "Buttonavcontrol"
        Me.Buttonavcontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttonavcontrol.TabIndex = 1
        Me.Buttonavcontrol.Tag = "av"
        Me.Buttonavcontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttonavcontrol, "Verbose mode")
        Me.Buttonavcontrol.UseVisualStyleBackColor = True
        '
        'Buttonavstatus
        '
        Me.Buttonavstatus.Location = New System.Drawing.Point(7, 22)
        Me.Buttonavstatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonavstatus.Name = "Buttonavstatus"
        Me.Buttonavstatus.Size = New System.Drawing.Size(62, 22)
        Me.Buttonavstatus.TabIndex = 0
        Me.Buttonavstatus.Tag = "av"
        Me.Buttonavstatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.Buttonavstatus, "Generate current status")
        Me.Buttonavstatus.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Buttonswitchexit)
        Me.GroupBox2.Controls.Add(Me.Buttonswitchready)
        Me.GroupBox2.Controls.Add(Me.Buttonswitchrepos)
        Me.GroupBox2.Controls.Add(Me.Buttonswitchcontrol)
        Me.GroupBox2.Controls.Add(Me.Buttonswitchstatus)
        Me.GroupBox2.Location = New System.Drawing.Point(183, 9)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox2.Size = New System.Drawing.Size(84, 156)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Switch"
        '
        'Buttonswitchexit
        '
        Me.Buttonswitchexit.Location = New System.Drawing.Point(7, 127)
        Me.Buttonswitchexit.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonswitchexit.Name = "Buttonswitchexit"
        Me.Buttonswitchexit.Size = New System.Drawing.Size(62, 22)
        Me.Buttonswitchexit.TabIndex = 4
        Me.Buttonswitchexit.Tag = "switch"
        Me.Buttonswitchexit.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.Buttonswitchexit, "Exit form")
        Me.Buttonswitchexit.UseVisualStyleBackColor = True
        '
        'Buttonswitchready
        '
        Me.Buttonswitchready.Location = New System.Drawing.Point(7, 98)
        Me.Buttonswitchready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonswitchready.Name = "Buttonswitchready"
        Me.Buttonswitchready.Size = New System.Drawing.Size(62, 22)
        Me.Buttonswitchready.TabIndex = 3
        Me.Buttonswitchready.Tag = "switch"
        Me.Buttonswitchready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttonswitchready, "Ready form (minimize)")
        Me.Buttonswitchready.UseVisualStyleBackColor = True
        '
        'Buttonswitchrepos
        '
        Me.Buttonswitchrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttonswitchrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonswitchrepos.Name = "Buttonswitchrepos"
        Me.Buttonswitchrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttonswitchrepos.TabIndex = 2
        Me.Buttonswitchrepos.Tag = "switch"
        Me.Buttonswitchrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttonswitchrepos, "Reposition form")
        Me.Buttonswitchrepos.UseVisualStyleBackColor = True
        '
        'Buttonswitchcontrol
        '
        Me.Buttonswitchcontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttonswitchcontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonswitchcontrol.Name = "Buttonswitchcontrol"
        Me.Buttonswitchcontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttonswitchcontrol.TabIndex = 1
        Me.Buttonswitchcontrol.Tag = "switch"
        Me.Buttonswitchcontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttonswitchcontrol, "Verbose mode")
        Me.Buttonswitchcontrol.UseVisualStyleBackColor = True
        '
        'Buttonswitchstatus
        '
        Me.Buttonswitchstatus.Location = New System.Drawing.Point(7, 22)
        Me.Buttonswitchstatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonswitchstatus.Name = "Buttonswitchstatus"
        Me.Buttonswitchstatus.Size = New System.Drawing.Size(62, 22)
        Me.Buttonswitchstatus.TabIndex = 0
        Me.Buttonswitchstatus.Tag = "switch"
        Me.Buttonswitchstatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.Buttonswitchstatus, "Generate current status")
        Me.Buttonswitchstatus.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Buttoncountdownexit)
        Me.GroupBox3.Controls.Add(Me.Buttoncountdownready)
        Me.GroupBox3.Controls.Add(Me.Buttoncountdownrepos)
        Me.GroupBox3.Controls.Add(Me.Buttoncountdowncontrol)
        Me.GroupBox3.Controls.Add(Me.Buttoncountdownstatus)
        Me.GroupBox3.Location = New System.Drawing.Point(272, 9)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox3.Size = New System.Drawing.Size(103, 156)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "CountDown"
        '
        'Buttoncountdownexit
        '
        Me.Buttoncountdownexit.Location = New System.Drawing.Point(7, 127)
        Me.Buttoncountdownexit.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttoncountdownexit.Name = "Buttoncountdownexit"
        Me.Buttoncountdownexit.Size = New System.Drawing.Size(62, 22)
        Me.Buttoncountdownexit.TabIndex = 4
        Me.Buttoncountdownexit.Tag = "countdown"
        Me.Buttoncountdownexit.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.Buttoncountdownexit, "Exit form")
        Me.Buttoncountdownexit.UseVisualStyleBackColor = True
        '
        'Buttoncountdownready
        '
        Me.Buttoncountdownready.Location = New System.Drawing.Point(7, 98)
        Me.Buttoncountdownready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttoncountdownready.Name = "Buttoncountdownready"
        Me.Buttoncountdownready.Size = New System.Drawing.Size(62, 22)
        Me.Buttoncountdownready.TabIndex = 3
        Me.Buttoncountdownready.Tag = "countdown"
        Me.Buttoncountdownready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttoncountdownready, "Ready form (minimize)")
        Me.Buttoncountdownready.UseVisualStyleBackColor = True
        '
        'Buttoncountdownrepos
        '
        Me.Buttoncountdownrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttoncountdownrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttoncountdownrepos.Name = "Buttoncountdownrepos"
        Me.Buttoncountdownrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttoncountdownrepos.TabIndex = 2
        Me.Buttoncountdownrepos.Tag = "countdown"
        Me.Buttoncountdownrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttoncountdownrepos, "Reposition form")
        Me.Buttoncountdownrepos.UseVisualStyleBackColor = True
        '
        'Buttoncountdowncontrol
        '
        Me.Buttoncountdowncontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttoncountdowncontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttoncountdowncontrol.Name = "Buttoncountdowncontrol"
        Me.Buttoncountdowncontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttoncountdowncontrol.TabIndex = 1
        Me.Buttoncountdowncontrol.Tag = "countdown"
        Me.Buttoncountdowncontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttoncountdowncontrol, "Verbose mode")
        Me.Buttoncountdowncontrol.UseVisualStyleBackColor = True
        '
        'Buttoncountdownstatus
        '
        Me.Buttoncountdownstatus.Location = New System.Drawing.Point(7, 22)
        Me.Buttoncountdownstatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttoncountdownstatus.Name = "Buttoncountdownstatus"
        Me.Buttoncountdownstatus.Size = New System.Drawing.Size(62, 22)
        Me.Buttoncountdownstatus.TabIndex = 0
        Me.Buttoncountdownstatus.Tag = "countdown"
        Me.Buttoncountdownstatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.Buttoncountdownstatus, "Generate current status")
        Me.Buttoncountdownstatus.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Buttonshowcontrol)
        Me.GroupBox4.Controls.Add(Me.Buttonshowready)
        Me.GroupBox4.Controls.Add(Me.Buttonshowrepos)
        Me.GroupBox4.Controls.Add(Me.Buttonshowstatus)
        Me.GroupBox4.Location = New System.Drawing.Point(382, 9)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox4.Size = New System.Drawing.Size(84, 135)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Show"
        '
        'Buttonshowcontrol
        '
        Me.Buttonshowcontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttonshowcontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonshowcontrol.Name = "Buttonshowcontrol"
        Me.Buttonshowcontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttonshowcontrol.TabIndex = 1
        Me.Buttonshowcontrol.Tag = "show"
        Me.Buttonshowcontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttonshowcontrol, "Verbose mode")
        Me.Buttonshowcontrol.UseVisualStyleBackColor = True
        '
        'Buttonshowready
        '
        Me.Buttonshowready.Location = New System.Drawing.Point(7, 98)
        Me.Buttonshowready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonshowready.Name = "Buttonshowready"
        Me.Buttonshowready.Size = New System.Drawing.Size(62, 22)
        Me.Buttonshowready.TabIndex = 3
        Me.Buttonshowready.Tag = "show"
        Me.Buttonshowready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttonshowready, "Ready form (minimize)")
        Me.Buttonshowready.UseVisualStyleBackColor = True
        '
        'Buttonshowrepos
        '
        Me.Buttonshowrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttonshowrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonshowrepos.Name = "Buttonshowrepos"
        Me.Buttonshowrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttonshowrepos.TabIndex = 2
        Me.Buttonshowrepos.Tag = "show"
        Me.Buttonshowrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttonshowrepos, "Reposition form")
        Me.Buttonshowrepos.UseVisualStyleBackColor = True
        '
        'Buttonshowstatus
        '
        Me.Buttonshowstatus.Location = New System.Drawing.Point(7, 22)
        Me.Buttonshowstatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonshowstatus.Name = "Buttonshowstatus"
        Me.Buttonshowstatus.Size = New System.Drawing.Size(62, 22)
        Me.Buttonshowstatus.TabIndex = 0
        Me.Buttonshowstatus.Tag = "show"
        Me.Buttonshowstatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.Buttonshowstatus, "Generate current status")
        Me.Buttonshowstatus.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Buttonsheetexit)
        Me.GroupBox5.Controls.Add(Me.Buttonsheetready)
        Me.GroupBox5.Controls.Add(Me.Buttonsheetrepos)
        Me.GroupBox5.Controls.Add(Me.Buttonsheetcontrol)
        Me.GroupBox5.Controls.Add(Me.Buttonsheetstatus)
        Me.GroupBox5.Location = New System.Drawing.Point(472, 9)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox5.Size = New System.Drawing.Size(84, 156)
        Me.GroupBox5.TabIndex = 5
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Sheet"
        '
        'Buttonsheetexit
        '
        Me.Buttonsheetexit.Location = New System.Drawing.Point(7, 127)
        Me.Buttonsheetexit.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonsheetexit.Name = "Buttonsheetexit"
        Me.Buttonsheetexit.Size = New System.Drawing.Size(62, 22)
        Me.Buttonsheetexit.TabIndex = 4
        Me.Buttonsheetexit.Tag = "sheet"
        Me.Buttonsheetexit.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.Buttonsheetexit, "Exit form")
        Me.Buttonsheetexit.UseVisualStyleBackColor = True
        '
        'Buttonsheetready
        '
        Me.Buttonsheetready.Location = New System.Drawing.Point(7, 98)
        Me.Buttonsheetready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonsheetready.Name = "Buttonsheetready"
        Me.Buttonsheetready.Size = New System.Drawing.Size(62, 22)
        Me.Buttonsheetready.TabIndex = 3
        Me.Buttonsheetready.Tag = "sheet"
        Me.Buttonsheetready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttonsheetready, "Ready form (minimize)")
        Me.Buttonsheetready.UseVisualStyleBackColor = True
        '
        'Buttonsheetrepos
        '
        Me.Buttonsheetrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttonsheetrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonsheetrepos.Name = "Buttonsheetrepos"
        Me.Buttonsheetrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttonsheetrepos.TabIndex = 2
        Me.Buttonsheetrepos.Tag = "sheet"
        Me.Buttonsheetrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttonsheetrepos, "Reposition form")
        Me.Buttonsheetrepos.UseVisualStyleBackColor = True
        '
        'Buttonsheetcontrol
        '
        Me.Buttonsheetcontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttonsheetcontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonsheetcontrol.Name = "Buttonsheetcontrol"
        Me.Buttonsheetcontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttonsheetcontrol.TabIndex = 1
        Me.Buttonsheetcontrol.Tag = "sheet"
        Me.Buttonsheetcontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttonsheetcontrol, "Verbose mode")
        Me.Buttonsheetcontrol.UseVisualStyleBackColor = True
        '
        'Buttonsheetstatus
        '
        Me.Buttonsheetstatus.Location = New System.Drawing.Point(7, 22)
        Me.Buttonsheetstatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonsheetstatus.Name = "Buttonsheetstatus"
        Me.Buttonsheetstatus.Size = New System.Drawing.Size(62, 22)
        Me.Buttonsheetstatus.TabIndex = 0
        Me.Buttonsheetstatus.Tag = "sheet"
        Me.Buttonsheetstatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.Buttonsheetstatus, "Generate current status")
        Me.Buttonsheetstatus.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Buttonchordexit)
        Me.GroupBox6.Controls.Add(Me.Buttonchordready)
        Me.GroupBox6.Controls.Add(Me.Buttonchordrepos)
        Me.GroupBox6.Controls.Add(Me.Buttonchordcontrol)
        Me.GroupBox6.Controls.Add(Me.Buttonchordstatus)
        Me.GroupBox6.Location = New System.Drawing.Point(564, 9)
        Me.GroupBox6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox6.Size = New System.Drawing.Size(84, 156)
        Me.GroupBox6.TabIndex = 6
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Chord"
        '
        'Buttonchordexit
        '
        Me.Buttonchordexit.Location = New System.Drawing.Point(7, 127)
        Me.Buttonchordexit.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonchordexit.Name = "Buttonchordexit"
        Me.Buttonchordexit.Size = New System.Drawing.Size(62, 22)
        Me.Buttonchordexit.TabIndex = 4
        Me.Buttonchordexit.Tag = "chord"
        Me.Buttonchordexit.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.Buttonchordexit, "Exit form")
        Me.Buttonchordexit.UseVisualStyleBackColor = True
        '
        'Buttonchordready
        '
        Me.Buttonchordready.Location = New System.Drawing.Point(7, 98)
        Me.Buttonchordready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonchordready.Name = "Buttonchordready"
        Me.Buttonchordready.Size = New System.Drawing.Size(62, 22)
        Me.Buttonchordready.TabIndex = 3
        Me.Buttonchordready.Tag = "chord"
        Me.Buttonchordready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttonchordready, "Ready form (minimize)")
        Me.Buttonchordready.UseVisualStyleBackColor = True
        '
        'Buttonchordrepos
        '
        Me.Buttonchordrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttonchordrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonchordrepos.Name = "Buttonchordrepos"
        Me.Buttonchordrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttonchordrepos.TabIndex = 2
        Me.Buttonchordrepos.Tag = "chord"
        Me.Buttonchordrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttonchordrepos, "Reposition form")
        Me.Buttonchordrepos.UseVisualStyleBackColor = True
        '
        'Buttonchordcontrol
        '
        Me.Buttonchordcontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttonchordcontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonchordcontrol.Name = "Buttonchordcontrol"
        Me.Buttonchordcontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttonchordcontrol.TabIndex = 1
        Me.Buttonchordcontrol.Tag = "chord"
        Me.Buttonchordcontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttonchordcontrol, "Verbose mode")
        Me.Buttonchordcontrol.UseVisualStyleBackColor = True
        '
        'Buttonchordstatus
        '
        Me.Buttonchordstatus.Location = New System.Drawing.Point(7, 22)
        Me.Buttonchordstatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonchordstatus.Name = "Buttonchordstatus"
        Me.Buttonchordstatus.Size = New System.Drawing.Size(62, 22)
        Me.Buttonchordstatus.TabIndex = 0
        Me.Buttonchordstatus.Tag = "chord"
        Me.Buttonchordstatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.Buttonchordstatus, "Generate current status")
        Me.Buttonchordstatus.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Buttondmxexit)
        Me.GroupBox7.Controls.Add(Me.Buttondmxready)
        Me.GroupBox7.Controls.Add(Me.Buttondmxrepos)
        Me.GroupBox7.Controls.Add(Me.Buttondmxcontrol)
        Me.GroupBox7.Controls.Add(Me.Buttondmxstatus)
        Me.GroupBox7.Location = New System.Drawing.Point(654, 9)
        Me.GroupBox7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox7.Size = New System.Drawing.Size(84, 156)
        Me.GroupBox7.TabIndex = 7
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "DMX"
        '
        'Buttondmxexit
        '
        Me.Buttondmxexit.Location = New System.Drawing.Point(7, 127)
        Me.Buttondmxexit.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttondmxexit.Name = "Buttondmxexit"
        Me.Buttondmxexit.Size = New System.Drawing.Size(62, 22)
        Me.Buttondmxexit.TabIndex = 4
        Me.Buttondmxexit.Tag = "dmx"
        Me.Buttondmxexit.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.Buttondmxexit, "Exit form")
        Me.Buttondmxexit.UseVisualStyleBackColor = True
        '
        'Buttondmxready
        '
        Me.Buttondmxready.Location = New System.Drawing.Point(7, 98)
        Me.Buttondmxready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttondmxready.Name = "Buttondmxready"
        Me.Buttondmxready.Size = New System.Drawing.Size(62, 22)
        Me.Buttondmxready.TabIndex = 3
        Me.Buttondmxready.Tag = "dmx"
        Me.Buttondmxready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttondmxready, "Ready form (minimize)")
        Me.Buttondmxready.UseVisualStyleBackColor = True
        '
        'Buttondmxrepos
        '
        Me.Buttondmxrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttondmxrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttondmxrepos.Name = "Buttondmxrepos"
        Me.Buttondmxrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttondmxrepos.TabIndex = 2
        Me.Buttondmxrepos.Tag = "dmx"
        Me.Buttondmxrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttondmxrepos, "Reposition form")
        Me.Buttondmxrepos.UseVisualStyleBackColor = True
        '
        'Buttondmxcontrol
        '
        Me.Buttondmxcontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttondmxcontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttondmxcontrol.Name = "Buttondmxcontrol"
        Me.Buttondmxcontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttondmxcontrol.TabIndex = 1
        Me.Buttondmxcontrol.Tag = "dmx"
        Me.Buttondmxcontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttondmxcontrol, "Verbose mode")
        Me.Buttondmxcontrol.UseVisualStyleBackColor = True
        '
        'Buttondmxstatus
        '
        Me.Buttondmxstatus.Location = New System.Drawing.Point(7, 22)
        Me.Buttondmxstatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttondmxstatus.Name = "Buttondmxstatus"
        Me.Buttondmxstatus.Size = New System.Drawing.Size(62, 22)
        Me.Buttondmxstatus.TabIndex = 0
        Me.Buttondmxstatus.Tag = "dmx"
        Me.Buttondmxstatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.Buttondmxstatus, "Generate current status")
        Me.Buttondmxstatus.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Buttonheliosexit)
        Me.GroupBox8.Controls.Add(Me.Buttonheliosready)
        Me.GroupBox8.Controls.Add(Me.Buttonheliosrepos)
        Me.GroupBox8.Controls.Add(Me.Buttonhelioscontrol)
        Me.GroupBox8.Controls.Add(Me.Buttonheliosstatus)
        Me.GroupBox8.Location = New System.Drawing.Point(752, 9)
        Me.GroupBox8.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox8.Size = New System.Drawing.Size(84, 156)
        Me.GroupBox8.TabIndex = 8
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Helios"
        '
        'Buttonheliosexit
        '
        Me.Buttonheliosexit.Location = New System.Drawing.Point(7, 127)
        Me.Buttonheliosexit.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonheliosexit.Name = "Buttonheliosexit"
        Me.Buttonheliosexit.Size = New System.Drawing.Size(62, 22)
        Me.Buttonheliosexit.TabIndex = 4
        Me.Buttonheliosexit.Tag = "helios"
        Me.Buttonheliosexit.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.Buttonheliosexit, "Exit form")
        Me.Buttonheliosexit.UseVisualStyleBackColor = True
        '
        'Buttonheliosready
        '
        Me.Buttonheliosready.Location = New System.Drawing.Point(7, 98)
        Me.Buttonheliosready.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonheliosready.Name = "Buttonheliosready"
        Me.Buttonheliosready.Size = New System.Drawing.Size(62, 22)
        Me.Buttonheliosready.TabIndex = 3
        Me.Buttonheliosready.Tag = "helios"
        Me.Buttonheliosready.Text = "Ready"
        Me.ToolTip1.SetToolTip(Me.Buttonheliosready, "Ready form (minimize)")
        Me.Buttonheliosready.UseVisualStyleBackColor = True
        '
        'Buttonheliosrepos
        '
        Me.Buttonheliosrepos.Location = New System.Drawing.Point(7, 73)
        Me.Buttonheliosrepos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonheliosrepos.Name = "Buttonheliosrepos"
        Me.Buttonheliosrepos.Size = New System.Drawing.Size(62, 22)
        Me.Buttonheliosrepos.TabIndex = 2
        Me.Buttonheliosrepos.Tag = "helios"
        Me.Buttonheliosrepos.Text = "RePos"
        Me.ToolTip1.SetToolTip(Me.Buttonheliosrepos, "Reposition form")
        Me.Buttonheliosrepos.UseVisualStyleBackColor = True
        '
        'Buttonhelioscontrol
        '
        Me.Buttonhelioscontrol.Location = New System.Drawing.Point(7, 47)
        Me.Buttonhelioscontrol.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonhelioscontrol.Name = "Buttonhelioscontrol"
        Me.Buttonhelioscontrol.Size = New System.Drawing.Size(70, 22)
        Me.Buttonhelioscontrol.TabIndex = 1
        Me.Buttonhelioscontrol.Tag = "helios"
        Me.Buttonhelioscontrol.Text = "Control"
        Me.ToolTip1.SetToolTip(Me.Buttonhelioscontrol, "Verbose mode")
        Me.Buttonhelioscontrol.UseVisualStyleBackColor = True
        '
        'Buttonheliosstatus
        '
        Me.Buttonheliosstatus.Location = New System.Drawing.Point(7, 22)
        Me.Buttonheliosstatus.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Buttonheliosstatus.Name = "Buttonheliosstatus"
        Me.Buttonheliosstatus.Size = New System.Drawing.Size(62, 22)
        Me.Buttonheliosstatus.TabIndex = 0
        Me.Buttonheliosstatus.Tag = "helios"
        Me.Buttonheliosstatus.Text = "Status"
        Me.ToolTip1.SetToolTip(Me.Buttonheliosstatus, "Generate current status")
        Me.Buttonheliosstatus.UseVisualStyleBackColor = True
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonHelp.Location = New System.Drawing.Point(16, 14)
        Me.ButtonHelp.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(42, 26)
        Me.ButtonHelp.TabIndex = 13
        Me.ButtonHelp.Text = "Help"
        Me.ToolTip1.SetToolTip(Me.ButtonHelp, "Help")
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'Buttonsetlist
        '
        Me.Buttonsetlist.Location = New System.Drawing.Point(368, 19)
        Me.Buttonsetlist.Name = "Buttonsetlist"
        Me.Buttonsetlist.Size = New System.Drawing.Size(54, 26)
        Me.Buttonsetlist.TabIndex = 4
        Me.Buttonsetlist.Text = "SetList"
        Me.Buttonsetlist.UseVisualStyleBackColor = True
        '
        'Buttonsong
        '
        Me.Buttonsong.Location = New System.Drawing.Point(285, 19)
        Me.Buttonsong.Name = "Buttonsong"
        Me.Buttonsong.Size = New System.Drawing.Size(55, 26)
        Me.Buttonsong.TabIndex = 3
        Me.Buttonsong.Text = "Song"
        Me.Buttonsong.UseVisualStyleBackColor = True
        '
        'Buttonscenelist
        '
        Me.Buttonscenelist.Location = New System.Drawing.Point(186, 19)
        Me.Buttonscenelist.Name = "Buttonscenelist"
        Me.Buttonscenelist.Size = New System.Drawing.Size(71, 26)
        Me.Buttonscenelist.TabIndex = 2
        Me.Buttonscenelist.Text = "SceneList"
        Me.Buttonscenelist.UseVisualStyleBackColor = True
        '
        'Buttonscene
        '
        Me.Buttonscene.Location = New System.Drawing.Point(107, 19)
        Me.Buttonscene.Name = "Buttonscene"
        Me.Buttonscene.Size = New System.Drawing.Size(51, 26)
        Me.Buttonscene.TabIndex = 1
        Me.Buttonscene.Text = "Scene"
        Me.Buttonscene.UseVisualStyleBackColor = True
        '
        'GroupBoxBuild
        '
        Me.GroupBoxBuild.Controls.Add(Me.Buttonav)
        Me.GroupBoxBuild.Controls.Add(Me.Buttonshow)
        Me.GroupBoxBuild.Controls.Add(Me.Buttonswitch)
        Me.GroupBoxBuild.Controls.Add(Me.Buttonhelios)
        Me.GroupBoxBuild.Controls.Add(Me.Buttondmx)
        Me.GroupBoxBuild.Controls.Add(Me.BtnValidate)
        Me.GroupBoxBuild.Controls.Add(Me.Buttondevice)
        Me.GroupBoxBuild.Controls.Add(Me.Buttonsetlist)
        Me.GroupBoxBuild.Controls.Add(Me.Buttonsong)
        Me.GroupBoxBuild.Controls.Add(Me.Buttonscenelist)
        Me.GroupBoxBuild.Controls.Add(Me.Buttonscene)
        Me.GroupBoxBuild.Location = New System.Drawing.Point(4, 171)
        Me.GroupBoxBuild.Name = "GroupBoxBuild"
        Me.GroupBoxBuild.Size = New System.Drawing.Size(540, 93)
        Me.GroupBoxBuild.TabIndex = 9
        Me.GroupBoxBuild.TabStop = False
        Me.GroupBoxBuild.Text = "Editors"
        '
        'Buttonav
        '
        Me.Buttonav.Location = New System.Drawing.Point(115, 52)
        Me.Buttonav.Name = "Buttonav"
        Me.Buttonav.Size = New System.Drawing.Size(95, 24)
        Me.Buttonav.TabIndex = 10
        Me.Buttonav.Text = "AV Config"
        Me.Buttonav.UseVisualStyleBackColor = True
        '
        'Buttonshow
        '
        Me.Buttonshow.Location = New System.Drawing.Point(7, 52)
        Me.Buttonshow.Name = "Buttonshow"
        Me.Buttonshow.Size = New System.Drawing.Size(95, 24)
        Me.Buttonshow.TabIndex = 9
        Me.Buttonshow.Text = "Show Config"
        Me.Buttonshow.UseVisualStyleBackColor = True
        '
        'Buttonswitch
        '
        Me.Buttonswitch.Location = New System.Drawing.Point(439, 52)
        Me.Buttonswitch.Name = "Buttonswitch"
        Me.Buttonswitch.Size = New System.Drawing.Size(95, 24)
        Me.Buttonswitch.TabIndex = 8
        Me.Buttonswitch.Text = "Switch Config"
        Me.Buttonswitch.UseVisualStyleBackColor = True
        '
        'Buttonhelios
        '
        Me.Buttonhelios.Location = New System.Drawing.Point(331, 52)
        Me.Buttonhelios.Name = "Buttonhelios"
        Me.Buttonhelios.Size = New System.Drawing.Size(95, 24)
        Me.Buttonhelios.TabIndex = 7
        Me.Buttonhelios.Text = "Helios Config"
        Me.Buttonhelios.UseVisualStyleBackColor = True
        '
        'Buttondmx
        '
        Me.Buttondmx.Location = New System.Drawing.Point(223, 52)
        Me.Buttondmx.Name = "Buttondmx"
        Me.Buttondmx.Size = New System.Drawing.Size(95, 24)
        Me.Buttondmx.TabIndex = 6
        Me.Buttondmx.Text = "DMX Config"
        Me.Buttondmx.UseVisualStyleBackColor = True
        '
        'BtnValidate
        '
        Me.BtnValidate.Location = New System.Drawing.Point(450, 19)
        Me.BtnValidate.Name = "BtnValidate"
        Me.BtnValidate.Size = New System.Drawing.Size(71, 27)
        Me.BtnValidate.TabIndex = 5
        Me.BtnValidate.Tag = "validate"
        Me.BtnValidate.Text = "Validate"
        Me.BtnValidate.UseVisualStyleBackColor = True
        '
        'Buttondevice
        '
        Me.Buttondevice.Location = New System.Drawing.Point(29, 19)
        Me.Buttondevice.Name = "Buttondevice"
        Me.Buttondevice.Size = New System.Drawing.Size(50, 26)
        Me.Buttondevice.TabIndex = 0
        Me.Buttondevice.Text = "Device"
        Me.Buttondevice.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.ButtonEnd)
        Me.GroupBox9.Controls.Add(Me.ButtonLicense)
        Me.GroupBox9.Controls.Add(Me.ButtonHelp)
        Me.GroupBox9.Location = New System.Drawing.Point(556, 219)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(280, 45)
        Me.GroupBox9.TabIndex = 15
        Me.GroupBox9.TabStop = False
        '
        'ButtonEnd
        '
        Me.ButtonEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonEnd.Location = New System.Drawing.Point(224, 14)
        Me.ButtonEnd.Name = "ButtonEnd"
        Me.ButtonEnd.Size = New System.Drawing.Size(42, 26)
        Me.ButtonEnd.TabIndex = 15
        Me.ButtonEnd.Text = "End"
        Me.ButtonEnd.UseVisualStyleBackColor = True
        '
        'ButtonLicense
        '
        Me.ButtonLicense.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonLicense.Location = New System.Drawing.Point(120, 14)
        Me.ButtonLicense.Name = "ButtonLicense"
        Me.ButtonLicense.Size = New System.Drawing.Size(42, 26)
        Me.ButtonLicense.TabIndex = 14
        Me.ButtonLicense.Text = "License"
        Me.ButtonLicense.UseVisualStyleBackColor = True
        '
        'frmSupport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(849, 291)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.GroupBoxBuild)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBoxLog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(865, 330)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(865, 330)
        Me.Name = "frmSupport"
        Me.Text = "lorvitroSupport"
        Me.GroupBoxLog.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBoxBuild.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Buttonshowcontrol As Button
    Friend WithEvents Buttondmx As Button
End Class
