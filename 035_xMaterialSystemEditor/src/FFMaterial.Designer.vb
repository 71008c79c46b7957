<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FFMaterial
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.nudPass = New System.Windows.Forms.NumericUpDown
        Me.pbTexture = New System.Windows.Forms.PictureBox
        Me.btnSelect = New System.Windows.Forms.Button
        Me.btnClear = New System.Windows.Forms.Button
        Me.pgProps = New System.Windows.Forms.PropertyGrid
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnRemovePass = New System.Windows.Forms.Button
        Me.btnAddPass = New System.Windows.Forms.Button
        CType(Me.nudPass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTexture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Pass:"
        '
        'nudPass
        '
        Me.nudPass.Location = New System.Drawing.Point(39, 9)
        Me.nudPass.Maximum = New Decimal(New Integer() {7, 0, 0, 0})
        Me.nudPass.Name = "nudPass"
        Me.nudPass.Size = New System.Drawing.Size(43, 20)
        Me.nudPass.TabIndex = 1
        '
        'pbTexture
        '
        Me.pbTexture.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.pbTexture.Location = New System.Drawing.Point(33, 32)
        Me.pbTexture.Name = "pbTexture"
        Me.pbTexture.Size = New System.Drawing.Size(128, 128)
        Me.pbTexture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbTexture.TabIndex = 2
        Me.pbTexture.TabStop = False
        '
        'btnSelect
        '
        Me.btnSelect.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnSelect.Location = New System.Drawing.Point(19, 3)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(75, 23)
        Me.btnSelect.TabIndex = 3
        Me.btnSelect.Text = "Select"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnClear.Location = New System.Drawing.Point(100, 3)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(75, 23)
        Me.btnClear.TabIndex = 4
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'pgProps
        '
        Me.pgProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgProps.Location = New System.Drawing.Point(3, 218)
        Me.pgProps.Name = "pgProps"
        Me.pgProps.Size = New System.Drawing.Size(194, 168)
        Me.pgProps.TabIndex = 5
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.pgProps, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 175.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(200, 376)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.pbTexture)
        Me.Panel2.Controls.Add(Me.btnSelect)
        Me.Panel2.Controls.Add(Me.btnClear)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 43)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(194, 169)
        Me.Panel2.TabIndex = 7
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnRemovePass)
        Me.Panel1.Controls.Add(Me.btnAddPass)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.nudPass)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(194, 34)
        Me.Panel1.TabIndex = 7
        '
        'btnRemovePass
        '
        Me.btnRemovePass.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnRemovePass.Location = New System.Drawing.Point(144, 6)
        Me.btnRemovePass.Name = "btnRemovePass"
        Me.btnRemovePass.Size = New System.Drawing.Size(50, 23)
        Me.btnRemovePass.TabIndex = 6
        Me.btnRemovePass.Text = "Rem"
        Me.btnRemovePass.UseVisualStyleBackColor = True
        '
        'btnAddPass
        '
        Me.btnAddPass.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnAddPass.Location = New System.Drawing.Point(88, 6)
        Me.btnAddPass.Name = "btnAddPass"
        Me.btnAddPass.Size = New System.Drawing.Size(50, 23)
        Me.btnAddPass.TabIndex = 5
        Me.btnAddPass.Text = "Add"
        Me.btnAddPass.UseVisualStyleBackColor = True
        '
        'FFMaterial
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "FFMaterial"
        Me.Size = New System.Drawing.Size(200, 376)
        CType(Me.nudPass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTexture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudPass As System.Windows.Forms.NumericUpDown
    Friend WithEvents pbTexture As System.Windows.Forms.PictureBox
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents pgProps As System.Windows.Forms.PropertyGrid
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnAddPass As System.Windows.Forms.Button
    Friend WithEvents btnRemovePass As System.Windows.Forms.Button
End Class
