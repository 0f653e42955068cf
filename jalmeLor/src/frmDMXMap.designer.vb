<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDMXMap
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
        gbc = New GroupBox()
        ButtonEnd = New Button()
        ButtonHelp = New Button()
        gbc.SuspendLayout()
        SuspendLayout()
        ' 
        ' gbc
        ' 
        gbc.Controls.Add(ButtonEnd)
        gbc.Controls.Add(ButtonHelp)
        gbc.Location = New Point(867, 496)
        gbc.Name = "gbc"
        gbc.Size = New Size(106, 39)
        gbc.TabIndex = 0
        gbc.TabStop = False
        ' 
        ' ButtonEnd
        ' 
        ButtonEnd.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonEnd.Location = New Point(57, 12)
        ButtonEnd.Name = "ButtonEnd"
        ButtonEnd.Size = New Size(42, 22)
        ButtonEnd.TabIndex = 1
        ButtonEnd.Text = "End"
        ButtonEnd.UseVisualStyleBackColor = True
        ' 
        ' ButtonHelp
        ' 
        ButtonHelp.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonHelp.Location = New Point(6, 12)
        ButtonHelp.Name = "ButtonHelp"
        ButtonHelp.Size = New Size(42, 22)
        ButtonHelp.TabIndex = 0
        ButtonHelp.Text = "Help"
        ButtonHelp.UseVisualStyleBackColor = True
        ' 
        ' frmDMXMap
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(974, 536)
        Controls.Add(gbc)
        MaximizeBox = False
        MaximumSize = New Size(990, 575)
        MinimumSize = New Size(990, 575)
        Name = "frmDMXMap"
        Text = "frmDMXMap"
        gbc.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents gbc As GroupBox
    Friend WithEvents ButtonEnd As Button
    Friend WithEvents ButtonHelp As Button

End Class
