<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSet
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        ListView = New ListView()
        SuspendLayout()
        ' 
        ' ListView
        ' 
        ListView.HideSelection = False
        ListView.Location = New Point(0, 0)
        ListView.Name = "ListView"
        ListView.Size = New Size(255, 275)
        ListView.TabIndex = 0
        ListView.UseCompatibleStateImageBehavior = False
        ' 
        ' ucSet
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(ListView)
        Name = "ucSet"
        Size = New Size(260, 280)
        ResumeLayout(False)
    End Sub

    Friend WithEvents ListView As ListView
End Class
