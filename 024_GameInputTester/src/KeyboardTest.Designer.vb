<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KeyboardTest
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
        Me.lbItems = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'lbItems
        '
        Me.lbItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbItems.FormattingEnabled = True
        Me.lbItems.IntegralHeight = False
        Me.lbItems.Location = New System.Drawing.Point(0, 0)
        Me.lbItems.Name = "lbItems"
        Me.lbItems.Size = New System.Drawing.Size(292, 266)
        Me.lbItems.TabIndex = 0
        '
        'KeyboardTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.lbItems)
        Me.Name = "KeyboardTest"
        Me.Text = "Keyboard"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbItems As System.Windows.Forms.ListBox
End Class
