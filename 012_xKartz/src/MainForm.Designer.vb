<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnCredits = New System.Windows.Forms.Button()
        Me.btnPlay = New System.Windows.Forms.Button()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.pbArea = New System.Windows.Forms.PictureBox()
        CType(Me.pbArea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnQuit
        '
        Me.btnQuit.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnQuit.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnQuit.Location = New System.Drawing.Point(13, 210)
        Me.btnQuit.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(131, 47)
        Me.btnQuit.TabIndex = 0
        Me.btnQuit.Text = "Quit"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnHelp.Location = New System.Drawing.Point(13, 161)
        Me.btnHelp.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(131, 47)
        Me.btnHelp.TabIndex = 1
        Me.btnHelp.Text = "Help"
        '
        'btnCredits
        '
        Me.btnCredits.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnCredits.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCredits.Location = New System.Drawing.Point(13, 112)
        Me.btnCredits.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.btnCredits.Name = "btnCredits"
        Me.btnCredits.Size = New System.Drawing.Size(131, 47)
        Me.btnCredits.TabIndex = 2
        Me.btnCredits.Text = "Credits"
        '
        'btnPlay
        '
        Me.btnPlay.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnPlay.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPlay.Location = New System.Drawing.Point(13, 9)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(131, 47)
        Me.btnPlay.TabIndex = 3
        Me.btnPlay.Text = "Play"
        '
        'btnOptions
        '
        Me.btnOptions.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnOptions.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOptions.Location = New System.Drawing.Point(13, 63)
        Me.btnOptions.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.Size = New System.Drawing.Size(131, 47)
        Me.btnOptions.TabIndex = 4
        Me.btnOptions.Text = "Options"
        '
        'pbArea
        '
        Me.pbArea.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pbArea.Location = New System.Drawing.Point(151, 9)
        Me.pbArea.Name = "pbArea"
        Me.pbArea.Size = New System.Drawing.Size(252, 248)
        Me.pbArea.TabIndex = 5
        Me.pbArea.TabStop = False
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(415, 266)
        Me.Controls.Add(Me.pbArea)
        Me.Controls.Add(Me.btnOptions)
        Me.Controls.Add(Me.btnPlay)
        Me.Controls.Add(Me.btnCredits)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnQuit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Blockanoidz"
        CType(Me.pbArea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnCredits As System.Windows.Forms.Button
    Friend WithEvents btnPlay As System.Windows.Forms.Button
    Friend WithEvents btnOptions As System.Windows.Forms.Button
    Friend WithEvents pbArea As System.Windows.Forms.PictureBox

End Class
