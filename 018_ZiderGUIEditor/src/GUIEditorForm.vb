' A Windows Forms editor window that drives the ZiderGameEngine passed to its constructor. The
' constructor stores the engine and its MenuStack, so the stack's Click events reach
' MenuEvents_Click, which shows the clicked control's name. Open loads a chosen file as the only
' menu, the console button toggles the engine console, and closing the form stops the engine.
Imports MelleNor
Imports xCoreEngine
Imports CommonBaseTypes
Imports xFrippery
Public Class GUIEditorForm

    Private mobjBounds As System.Drawing.RectangleF
    Private WithEvents mobjEngine As MelleNor.ZiderGameEngine
    Private WithEvents MenuEvents As MelleNor.MenuStack
    Private WithEvents SelectedControl As xFrippery.Control
    Private mstrSelectedControlName As String = System.Guid.NewGuid.ToString
    Private mstrSelectionMaterial As String = System.Guid.NewGuid.ToString

    Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click

    End Sub

    Private Sub NewToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripButton.Click
        NewToolStripMenuItem_Click(sender, e)
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Setting the WithEvents field to Nothing first detaches MenuEvents_Click, so no menu
        ' clicks arrive while the engine shuts down.
        MenuEvents = Nothing
        mobjEngine.StopRunning()
        mobjEngine = Nothing
    End Sub

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click

        Using dia As New OpenFileDialog

            If dia.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                ' The stack is cleared before the push, so the opened file becomes the only entry
                ' instead of sitting on top of the previous menu.
                mobjEngine.MenuStack.Clear()
                mobjEngine.MenuStack.Push(dia.FileName)

            End If

        End Using

    End Sub

    Private Sub OpenToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripButton.Click
        OpenToolStripMenuItem_Click(sender, e)
    End Sub

    Public Sub New(ByVal Engine As ZiderGameEngine)

        ' The engine is rejected before any controls are built, because the handlers use
        ' mobjEngine without null checks.
        If Engine Is Nothing Then
            Throw New ArgumentNullException("Engine")
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mobjEngine = Engine
        MenuEvents = mobjEngine.MenuStack
        ' Form1_Load has no Handles clause, so it is attached here by hand.
        AddHandler Load, AddressOf Form1_Load
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The engine renders into pbArea from the plug-in's OnConnect on; nothing else is set up
        ' when the form loads.
    End Sub

    Private Sub tbConsole_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbConsole.Click
        ' The button's check mark follows the console's actual visibility, not its own previous
        ' state.
        If mobjEngine.Console.IsVisible Then
            mobjEngine.Console.Hide()
            tbConsole.Checked = False
        Else
            mobjEngine.Console.Show()
            tbConsole.Checked = True
        End If
    End Sub

    Private Sub MenuEvents_Click(ByVal Menu As MelleNor.Menu, ByVal Control As xFrippery.Control) Handles MenuEvents.Click

        ' Unnamed controls produce no message box.
        If Control.Name <> String.Empty Then
            MsgBox(Control.Name)
        End If


    End Sub
End Class
