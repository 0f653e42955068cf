<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucSceneList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        ListView = New ListView()
        SuspendLayout()
        ' 
        ' ListView
        ' 
        ListView.BorderStyle = BorderStyle.None
        ListView.Dock = DockStyle.Fill
        ListView.HideSelection = False
        ListView.Location = New Point(0, 0)
        ListView.Name = "ListView"
        ListView.Size = New Size(200, 335)
        ListView.TabIndex = 0
        ListView.UseCompatibleStateImageBehavior = False
        ' 
        ' ucSceneList
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BorderStyle = BorderStyle.FixedSingle
        Controls.Add(ListView)
        Name = "ucSceneList"
        Size = New Size(204, 373)
        ResumeLayout(False)
    End Sub

    Friend WithEvents ListView As ListView
End Class
