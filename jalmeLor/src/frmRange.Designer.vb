<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRange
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
        Me.dgvranges = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Buttonend = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        CType(Me.dgvranges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvranges
        '
        Me.dgvranges.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvranges.Location = New System.Drawing.Point(12, 3)
        Me.dgvranges.Name = "dgvranges"
        Me.dgvranges.Size = New System.Drawing.Size(333, 150)
        Me.dgvranges.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Buttonend)
        Me.GroupBox1.Controls.Add(Me.btnSave)
        Me.GroupBox1.Controls.Add(Me.ButtonHelp)
        Me.GroupBox1.Location = New System.Drawing.Point(175, 163)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(172, 41)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'Buttonend
        '
        Me.Buttonend.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.Buttonend.Location = New System.Drawing.Point(123, 11)
        Me.Buttonend.Name = "Buttonend"
        Me.Buttonend.Size = New System.Drawing.Size(42, 26)
        Me.Buttonend.TabIndex = 2
        Me.Buttonend.Text = "End"
        Me.Buttonend.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.btnSave.Location = New System.Drawing.Point(65, 11)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(42, 26)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ButtonHelp.Location = New System.Drawing.Point(7, 11)
        Me.ButtonHelp.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(42, 26)
        Me.ButtonHelp.TabIndex = 0
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'frmRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(359, 216)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.dgvranges)
        Me.MaximumSize = New System.Drawing.Size(375, 255)
        Me.MinimumSize = New System.Drawing.Size(375, 255)
        Me.Name = "frmRange"
        Me.Text = "Range Editor"
        CType(Me.dgvranges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents dgvranges As DataGridView
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Buttonend As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents ButtonHelp As Button
End Class
