''' <summary>
''' Shows a windowed Direct3D form with one line of text and closes it on any click or key press.
''' DoInit forces windowed mode and hooks the two handlers, and Run redraws until the form is gone
''' and then calls DoCleanUp. DoCleanUp unhooks the handlers only when a form exists, then runs the
''' base cleanup.
''' </summary>
Public Class D3DWindowed
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()

        ' Any click or key press closes the form, which ends this loop at the next check.
        Do While mobjForm.Created = True
            'Begin scene
            DXTools.Graphics.BeginScene()

            DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 50, 50)

            'End scene
            DXTools.Graphics.EndScene()

            ' Without DoEvents the click and key handlers would never run, and the loop would
            ' never end.
            Application.DoEvents()
        Loop

        'Cleanup.
        DoCleanUp()
    End Sub


    Protected Overrides Sub DoCleanUp()
        ' RemoveHandler on a Nothing form would throw, so the handlers are unhooked only when a
        ' form exists.
        If mobjForm Is Nothing = False Then
            'Remove event handlers
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If
        MyBase.DoCleanUp()
    End Sub


    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        ' The Windowed argument is not used; True is always passed.
        MyBase.DoInit(True, , Microsoft.DirectX.Direct3D.DepthFormat.D16)

        mobjForm.Text = "D3D Windowed Example"

        'Add event handlers
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates a basic D3D windows app."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType(), "Windowed.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "D3D Windowed"
    End Function
End Class
