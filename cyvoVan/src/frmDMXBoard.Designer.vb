<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDMXBoard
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
        gbc = New GroupBox()
        btncancel = New Button()
        btnsave = New Button()
        ButtonEnd = New Button()
        ButtonHelp = New Button()
        gbc.SuspendLayout()
        SuspendLayout()
        ' 
        ' gbc
        ' 
        gbc.Controls.Add(btncancel)
        gbc.Controls.Add(btnsave)
        gbc.Controls.Add(ButtonEnd)
        gbc.Controls.Add(ButtonHelp)
        gbc.Location = New Point(772, 496)
        gbc.Name = "gbc"
        gbc.Size = New Size(201, 39)
        gbc.TabIndex = 0
        gbc.TabStop = False
        ' 
        ' btncancel
        ' 
        btncancel.Font = New Font("Microsoft Sans Serif", 6F)
        btncancel.Location = New Point(54, 12)
        btncancel.Name = "btncancel"
        btncancel.Size = New Size(42, 22)
        btncancel.TabIndex = 1
        btncancel.Text = "Cancel"
        btncancel.UseVisualStyleBackColor = True
        ' 
        ' btnsave
        ' 
        btnsave.Font = New Font("Microsoft Sans Serif", 6F)
        btnsave.Location = New Point(102, 11)
        btnsave.Name = "btnsave"
        btnsave.Size = New Size(42, 22)
        btnsave.TabIndex = 0
        btnsave.Text = "Save"
        btnsave.UseVisualStyleBackColor = True
        ' 
        ' ButtonEnd
        ' 
        ButtonEnd.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonEnd.Location = New Point(148, 11)
        ButtonEnd.Name = "ButtonEnd"
        ButtonEnd.Size = New Size(42, 22)
        ButtonEnd.TabIndex = 3
        ButtonEnd.Text = "End"
        ButtonEnd.UseVisualStyleBackColor = True
        ' 
        ' ButtonHelp
        ' 
        ButtonHelp.Font = New Font("Microsoft Sans Serif", 6F)
        ButtonHelp.Location = New Point(6, 12)
        ButtonHelp.Name = "ButtonHelp"
        ButtonHelp.Size = New Size(42, 22)
        ButtonHelp.TabIndex = 2
        ButtonHelp.Text = "Help"
        ButtonHelp.UseVisualStyleBackColor = True
        ' 
        ' frmDMXBoard
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(974, 536)
        ControlBox = False
        Controls.Add(gbc)
        MaximizeBox = False
        MaximumSize = New Size(990, 575)
        MinimumSize = New Size(990, 575)
        Name = "frmDMXBoard"
        Text = "frmDMXBoard"
        gbc.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents gbc As GroupBox
    Friend WithEvents ButtonEnd As Button
    Friend WithEvents ButtonHelp As Button
    Friend WithEvents btncancel As Button
    Friend WithEvents btnsave As Button
End Class
