Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lvExamples As System.Windows.Forms.ListView
    Friend WithEvents sbStatus As System.Windows.Forms.StatusBar
    Friend WithEvents imlPics As System.Windows.Forms.ImageList
    Friend WithEvents tmrDescription As System.Windows.Forms.Timer
    Friend WithEvents lblDescription As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnExit = New System.Windows.Forms.Button
        Me.lvExamples = New System.Windows.Forms.ListView
        Me.imlPics = New System.Windows.Forms.ImageList(Me.components)
        Me.sbStatus = New System.Windows.Forms.StatusBar
        Me.lblDescription = New System.Windows.Forms.Label
        Me.tmrDescription = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Location = New System.Drawing.Point(520, 368)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.TabIndex = 0
        Me.btnExit.Text = "Exit"
        '
        'lvExamples
        '
        Me.lvExamples.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.lvExamples.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvExamples.HideSelection = False
        Me.lvExamples.LargeImageList = Me.imlPics
        Me.lvExamples.Location = New System.Drawing.Point(8, 8)
        Me.lvExamples.Name = "lvExamples"
        Me.lvExamples.Size = New System.Drawing.Size(616, 320)
        Me.lvExamples.TabIndex = 1
        '
        'imlPics
        '
        Me.imlPics.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imlPics.ImageSize = New System.Drawing.Size(128, 128)
        Me.imlPics.TransparentColor = System.Drawing.Color.Transparent
        '
        'sbStatus
        '
        Me.sbStatus.Location = New System.Drawing.Point(0, 384)
        Me.sbStatus.Name = "sbStatus"
        Me.sbStatus.Size = New System.Drawing.Size(632, 22)
        Me.sbStatus.TabIndex = 2
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.Location = New System.Drawing.Point(8, 328)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(616, 32)
        Me.lblDescription.TabIndex = 3
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tmrDescription
        '
        Me.tmrDescription.Enabled = True
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(632, 406)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDescription, Me.lvExamples, Me.btnExit, Me.sbStatus})
        Me.KeyPreview = True
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DX9Tools Tester"
        Me.ResumeLayout(False)

    End Sub

End Class
