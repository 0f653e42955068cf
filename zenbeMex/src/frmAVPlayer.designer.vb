<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAVPlayer
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmAVPlayer))
        tmrMedia = New Timer(components)
        ToolTip = New ToolTip(components)
        ButtonF = New Button()
        ButtonH = New Button()
        ButtonM = New Button()
        Buttons = New Button()
        Buttone = New Button()
        Buttonv = New Button()
        ButtonHelp = New Button()
        WMP = New AxWMPLib.AxWindowsMediaPlayer()
        pbCameraOutput = New syviFen.custompicturebox()
        imgstill = New syviFen.custompicturebox()
        pbSlides = New syviFen.custompicturebox()
        CType(WMP, ComponentModel.ISupportInitialize).BeginInit()
        CType(pbCameraOutput, ComponentModel.ISupportInitialize).BeginInit()
        CType(imgstill, ComponentModel.ISupportInitialize).BeginInit()
        CType(pbSlides, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' tmrMedia
        ' 
        tmrMedia.Interval = 250
        ' 
        ' ButtonF
        ' 
        ButtonF.BackColor = Color.White
        ButtonF.Location = New Point(0, 73)
        ButtonF.Margin = New Padding(4, 3, 4, 3)
        ButtonF.Name = "ButtonF"
        ButtonF.Size = New Size(21, 28)
        ButtonF.TabIndex = 3
        ButtonF.Text = "F"
        ToolTip.SetToolTip(ButtonF, "Full Screen")
        ButtonF.UseVisualStyleBackColor = False
        ' 
        ' ButtonH
        ' 
        ButtonH.BackColor = Color.White
        ButtonH.Location = New Point(0, 107)
        ButtonH.Margin = New Padding(4, 3, 4, 3)
        ButtonH.Name = "ButtonH"
        ButtonH.Size = New Size(21, 28)
        ButtonH.TabIndex = 5
        ButtonH.Text = "H"
        ToolTip.SetToolTip(ButtonH, "Hide")
        ButtonH.UseVisualStyleBackColor = False
        ' 
        ' ButtonM
        ' 
        ButtonM.BackColor = Color.White
        ButtonM.Location = New Point(0, 143)
        ButtonM.Margin = New Padding(4, 3, 4, 3)
        ButtonM.Name = "ButtonM"
        ButtonM.Size = New Size(21, 28)
        ButtonM.TabIndex = 6
        ButtonM.Text = "M"
        ToolTip.SetToolTip(ButtonM, "Minimize")
        ButtonM.UseVisualStyleBackColor = False
        ' 
        ' Buttons
        ' 
        Buttons.BackColor = Color.White
        Buttons.Enabled = False
        Buttons.Location = New Point(510, 38)
        Buttons.Margin = New Padding(4, 3, 4, 3)
        Buttons.Name = "Buttons"
        Buttons.Size = New Size(21, 28)
        Buttons.TabIndex = 2
        Buttons.Text = "s"
        ToolTip.SetToolTip(Buttons, "Status")
        Buttons.UseVisualStyleBackColor = False
        Buttons.Visible = False
        ' 
        ' Buttone
        ' 
        Buttone.BackColor = Color.White
        Buttone.Enabled = False
        Buttone.Location = New Point(510, 3)
        Buttone.Margin = New Padding(4, 3, 4, 3)
        Buttone.Name = "Buttone"
        Buttone.Size = New Size(21, 28)
        Buttone.TabIndex = 0
        Buttone.Text = "e"
        ToolTip.SetToolTip(Buttone, "Exit")
        Buttone.UseVisualStyleBackColor = False
        Buttone.Visible = False
        ' 
        ' Buttonv
        ' 
        Buttonv.BackColor = Color.White
        Buttonv.Enabled = False
        Buttonv.Location = New Point(510, 73)
        Buttonv.Margin = New Padding(4, 3, 4, 3)
        Buttonv.Name = "Buttonv"
        Buttonv.Size = New Size(21, 28)
        Buttonv.TabIndex = 4
        Buttonv.Text = "v"
        ToolTip.SetToolTip(Buttonv, "Verbose Mode")
        Buttonv.UseVisualStyleBackColor = False
        Buttonv.Visible = False
        ' 
        ' ButtonHelp
        ' 
        ButtonHelp.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        ButtonHelp.Font = New Font("Microsoft Sans Serif", 6F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        ButtonHelp.Location = New Point(219, 340)
        ButtonHelp.Name = "ButtonHelp"
        ButtonHelp.Size = New Size(40, 22)
        ButtonHelp.TabIndex = 8
        ButtonHelp.Text = "help"
        ToolTip.SetToolTip(ButtonHelp, "Help")
        ButtonHelp.UseVisualStyleBackColor = True
        ' 
        ' WMP
        ' 
        WMP.Enabled = True
        WMP.Location = New Point(31, 143)
        WMP.Margin = New Padding(4, 3, 4, 3)
        WMP.Name = "WMP"
        WMP.OcxState = CType(resources.GetObject("WMP.OcxState"), AxHost.State)
        WMP.Size = New Size(183, 134)
        WMP.TabIndex = 7
        ' 
        ' pbCameraOutput
        ' 
        pbCameraOutput.Location = New Point(253, 143)
        pbCameraOutput.Name = "pbCameraOutput"
        pbCameraOutput.Size = New Size(259, 177)
        pbCameraOutput.TabIndex = 10
        pbCameraOutput.TabStop = False
        ' 
        ' imgstill
        ' 
        imgstill.Image = CType(resources.GetObject("imgstill.Image"), Image)
        imgstill.Location = New Point(196, 71)
        imgstill.Name = "imgstill"
        imgstill.Size = New Size(100, 50)
        imgstill.TabIndex = 11
        imgstill.TabStop = False
        ' 
        ' pbSlides
        ' 
        pbSlides.Location = New Point(314, 19)
        pbSlides.Name = "pbSlides"
        pbSlides.Size = New Size(118, 69)
        pbSlides.TabIndex = 12
        pbSlides.TabStop = False
        ' 
        ' frmAVPlayer
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.Black
        ClientSize = New Size(533, 366)
        ControlBox = False
        Controls.Add(pbSlides)
        Controls.Add(imgstill)
        Controls.Add(pbCameraOutput)
        Controls.Add(ButtonM)
        Controls.Add(ButtonHelp)
        Controls.Add(Buttonv)
        Controls.Add(Buttons)
        Controls.Add(ButtonF)
        Controls.Add(Buttone)
        Controls.Add(ButtonH)
        Controls.Add(WMP)
        Margin = New Padding(4, 3, 4, 3)
        Name = "frmAVPlayer"
        Text = "zenbeMex"
        ToolTip.SetToolTip(Me, "Hide")
        CType(WMP, ComponentModel.ISupportInitialize).EndInit()
        CType(pbCameraOutput, ComponentModel.ISupportInitialize).EndInit()
        CType(imgstill, ComponentModel.ISupportInitialize).EndInit()
        CType(pbSlides, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)

    End Sub
    Public WithEvents tmrMedia As Timer
	Friend WithEvents ToolTip As ToolTip
	Friend WithEvents Buttons As Button
	Friend WithEvents ButtonF As Button
	Friend WithEvents Buttone As Button
	Friend WithEvents ButtonH As Button
	Friend WithEvents WMP As AxWMPLib.AxWindowsMediaPlayer
	Friend WithEvents Buttonv As Button
	Friend WithEvents ButtonHelp As Button
    Friend WithEvents ButtonM As Button
    Friend WithEvents pbCameraOutput As syviFen.custompicturebox
    Friend WithEvents imgstill As syviFen.custompicturebox
    Friend WithEvents pbSlides As syviFen.custompicturebox
#End Region
End Class
