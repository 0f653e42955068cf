<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlayerSupport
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
        btnstatus = New Button()
        btncontrol = New Button()
        btnreposition = New Button()
        btnexit = New Button()
        btnnone = New Button()
        SuspendLayout()
        ' 
        ' btnstatus
        ' 
        btnstatus.Location = New Point(25, 14)
        btnstatus.Name = "btnstatus"
        btnstatus.Size = New Size(64, 22)
        btnstatus.TabIndex = 0
        btnstatus.Text = "Status"
        btnstatus.UseVisualStyleBackColor = True
        ' 
        ' btncontrol
        ' 
        btncontrol.Location = New Point(25, 42)
        btncontrol.Name = "btncontrol"
        btncontrol.Size = New Size(64, 22)
        btncontrol.TabIndex = 1
        btncontrol.Text = "Control"
        btncontrol.UseVisualStyleBackColor = True
        ' 
        ' btnreposition
        ' 
        btnreposition.Location = New Point(25, 70)
        btnreposition.Name = "btnreposition"
        btnreposition.Size = New Size(64, 22)
        btnreposition.TabIndex = 2
        btnreposition.Text = "Repos"
        btnreposition.UseVisualStyleBackColor = True
        ' 
        ' btnexit
        ' 
        btnexit.Location = New Point(25, 98)
        btnexit.Name = "btnexit"
        btnexit.Size = New Size(64, 22)
        btnexit.TabIndex = 3
        btnexit.Text = "Exit"
        btnexit.UseVisualStyleBackColor = True
        ' 
        ' btnnone
        ' 
        btnnone.Location = New Point(25, 126)
        btnnone.Name = "btnnone"
        btnnone.Size = New Size(64, 22)
        btnnone.TabIndex = 4
        btnnone.Text = "None"
        btnnone.UseVisualStyleBackColor = True
        ' 
        ' frmPlayerSupport
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.None
        ClientSize = New Size(120, 167)
        ControlBox = False
        Controls.Add(btnnone)
        Controls.Add(btnexit)
        Controls.Add(btnreposition)
        Controls.Add(btncontrol)
        Controls.Add(btnstatus)
        Name = "frmPlayerSupport"
        Text = "AVPlayerSupport"
        ResumeLayout(False)
    End Sub

    Friend WithEvents btnstatus As Button
    Friend WithEvents btncontrol As Button
    Friend WithEvents btnreposition As Button
    Friend WithEvents btnexit As Button
    Friend WithEvents btnnone As Button

End Class
