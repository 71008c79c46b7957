<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewMaterial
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbType = New System.Windows.Forms.GroupBox
        Me.rdoFFMaterial = New System.Windows.Forms.RadioButton
        Me.rdoMaterial = New System.Windows.Forms.RadioButton
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.gbType.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbType
        '
        Me.gbType.Controls.Add(Me.rdoFFMaterial)
        Me.gbType.Controls.Add(Me.rdoMaterial)
        Me.gbType.Location = New System.Drawing.Point(12, 12)
        Me.gbType.Name = "gbType"
        Me.gbType.Size = New System.Drawing.Size(260, 72)
        Me.gbType.TabIndex = 0
        Me.gbType.TabStop = False
        Me.gbType.Text = "Material type"
        '
        'rdoFFMaterial
        '
        Me.rdoFFMaterial.AutoSize = True
        Me.rdoFFMaterial.Checked = True
        Me.rdoFFMaterial.Location = New System.Drawing.Point(12, 20)
        Me.rdoFFMaterial.Name = "rdoFFMaterial"
        Me.rdoFFMaterial.Size = New System.Drawing.Size(150, 17)
        Me.rdoFFMaterial.TabIndex = 0
        Me.rdoFFMaterial.TabStop = True
        Me.rdoFFMaterial.Text = "&Fixed function material"
        '
        'rdoMaterial
        '
        Me.rdoMaterial.AutoSize = True
        Me.rdoMaterial.Location = New System.Drawing.Point(12, 44)
        Me.rdoMaterial.Name = "rdoMaterial"
        Me.rdoMaterial.Size = New System.Drawing.Size(150, 17)
        Me.rdoMaterial.TabIndex = 1
        Me.rdoMaterial.Text = "&Shader material"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(116, 94)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(197, 94)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'NewMaterial
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(284, 129)
        Me.Controls.Add(Me.gbType)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewMaterial"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Material"
        Me.gbType.ResumeLayout(False)
        Me.gbType.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbType As System.Windows.Forms.GroupBox
    Friend WithEvents rdoFFMaterial As System.Windows.Forms.RadioButton
    Friend WithEvents rdoMaterial As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
