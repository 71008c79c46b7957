<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GameWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Warp3D1 = New Warp3D.Warp3D()
        Me.SuspendLayout()
        '
        'Warp3D1
        '
        Me.Warp3D1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Warp3D1.Location = New System.Drawing.Point(0, 0)
        Me.Warp3D1.Name = "Warp3D1"
        Me.Warp3D1.Size = New System.Drawing.Size(292, 266)
        Me.Warp3D1.TabIndex = 0
        '
        'GameWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.Warp3D1)
        Me.Name = "GameWindow"
        Me.Text = "GameWindow"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Warp3D1 As Warp3D.Warp3D
End Class
