<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdates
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
        btnvelo = New Button()
        btncontent = New Button()
        btncancel = New Button()
        SuspendLayout()
        ' 
        ' btnvelo
        ' 
        btnvelo.Location = New Point(15, 16)
        btnvelo.Name = "btnvelo"
        btnvelo.Size = New Size(95, 25)
        btnvelo.TabIndex = 0
        btnvelo.Text = "Version"
        btnvelo.UseVisualStyleBackColor = True
        ' 
        ' btncontent
        ' 
        btncontent.Location = New Point(15, 47)
        btncontent.Name = "btncontent"
        btncontent.Size = New Size(95, 25)
        btncontent.TabIndex = 1
        btncontent.Text = "Content"
        btncontent.UseVisualStyleBackColor = True
        ' 
        ' btncancel
        ' 
        btncancel.Location = New Point(15, 78)
        btncancel.Name = "btncancel"
        btncancel.Size = New Size(95, 25)
        btncancel.TabIndex = 2
        btncancel.Text = "Cancel"
        btncancel.UseVisualStyleBackColor = True
        ' 
        ' frmUpdates
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(133, 123)
        ControlBox = False
        Controls.Add(btncancel)
        Controls.Add(btncontent)
        Controls.Add(btnvelo)
        MaximumSize = New Size(149, 162)
        MinimumSize = New Size(149, 162)
        Name = "frmUpdates"
        Text = "frmUpdates"
        ResumeLayout(False)
    End Sub

End Class
