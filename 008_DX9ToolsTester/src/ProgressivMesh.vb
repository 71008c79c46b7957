Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Opens the window and draws only the exit prompt each frame. No mesh is created or drawn in this
''' scene.
''' </summary>
Public Class ProgressivMesh
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Handlers are removed only when the form exists, and this must happen before the base class
    ''' cleans up.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()

        'Remove our event handler?
        If (mobjForm IsNot Nothing) Then

            'Remove our event handler
            RemoveHandler mobjForm.Click, AddressOf Me.Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        End If

        'Let our base class do some work
        MyBase.DoCleanUp()

    End Sub

    ''' <summary>
    ''' The arguments are ignored. This scene always runs windowed, on hardware, with a D16 depth
    ''' buffer.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)

        'Let our base class handle some stuff
        MyBase.DoInit(True, False, Direct3D.DepthFormat.D16)

        'Setup window
        mobjForm.Text = "Progressive Mesh Example"

        'Add our event handler
        AddHandler mobjForm.Click, AddressOf Me.Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'Close the form
        mobjForm.Close()

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        'Close the form
        mobjForm.Close()

    End Sub

#Region "IExample Members"

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        'Return a description of this example
        Return "Demonstrates how to implement LOD using a progressive mesh."
    End Function

    ''' <summary>
    ''' Loads "Windowed.png" as a resource embedded under this type's namespace. Each call creates a
    ''' new Bitmap.
    ''' </summary>
    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        'Get image from resource
        Return New System.Drawing.Bitmap(Me.GetType(), "Windowed.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        'Return the name of the example
        Return "Progressive Mesh"
    End Function

    ''' <summary>
    ''' Loops until the form is closed. DoEvents lets the click and key handlers run between frames.
    ''' </summary>
    Public Sub Run() Implements DXTTesterExt.IExample.Run

        'Init our vars
        DoInit()

        'Loop
        While (mobjForm.Created = True)

            'Start scene
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            '*** Start render code

            'Draw a user message
            DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 50, 50)

            '*** End render code

            'End scene
            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)

            'Let windows do other work
            Application.DoEvents()

        End While

        'Clean up
        DoCleanUp()

    End Sub

#End Region

End Class
