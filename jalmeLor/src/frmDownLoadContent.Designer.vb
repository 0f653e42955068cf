<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDownLoadContent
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
        lblstatus = New Label()
        pbdownload = New ProgressBar()
        btncancel = New Button()
        SuspendLayout()
        ' 
        ' lblstatus
        ' 
        lblstatus.Location = New Point(20, 20)
        lblstatus.Name = "lblstatus"
        lblstatus.Size = New Size(400, 35)
        lblstatus.TabIndex = 0
        lblstatus.Text = "Preparing download..."
        lblstatus.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' pbdownload
        ' 
        pbdownload.Location = New Point(20, 65)
        pbdownload.Name = "pbdownload"
        pbdownload.Size = New Size(400, 23)
        pbdownload.TabIndex = 1
        ' 
        ' btncancel
        ' 
        btncancel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        btncancel.Location = New Point(345, 105)
        btncancel.Name = "btncancel"
        btncancel.Size = New Size(75, 25)
        btncancel.TabIndex = 2
        btncancel.Text = "Cancel"
        btncancel.UseVisualStyleBackColor = True
        ' 
        ' frmDownLoadContent
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(434, 141)
        ControlBox = False
        Controls.Add(btncancel)
        Controls.Add(pbdownload)
        Controls.Add(lblstatus)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmDownLoadContent"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Music Show - Initializing Content"
        ResumeLayout(False)
    End Sub

    Friend WithEvents lblstatus As Windows.Forms.Label
    Friend WithEvents pbdownload As Windows.Forms.ProgressBar
    Friend WithEvents btncancel As Windows.Forms.Button
End Class
