Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Each frame renders the sky and a white border into a 256-pixel texture. It then draws the sky
''' and a box wearing that texture to the screen.
''' </summary>
Public Class RenderToTexture
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' The viewport, render surface and texture all use this size. The border code uses 255, one
    ''' less, as its far edge.
    ''' </summary>
    Private Const RTS_SIZE As Integer = 256

#Region "Init and cleanup"
    ''' <summary>
    ''' Draw the box
    ''' </summary>
    Private Sub DrawBox(ByVal Rot As Single)
        'Get the world matrix
        Dim matSet As Matrix = Matrix.Identity

        'Set
        matSet = Matrix.Identity
        ' Yaw grows without bound while pitch swings with sin(Rot)/2, so the tilt stays within
        ' ±0.5 radians. At Rot = π/2 the pitch is 0.5.
        matSet.Multiply(Matrix.RotationYawPitchRoll(Rot, Math.Sin(Rot) / 2, 0))
        DXTools.GraphicsHelpers.SetWorldMatrix(matSet)

        'Draw the object
        DXTools.Cameras.SetCurrentCamera("BoxCam", True)
        ' Each draw picks its camera after setting its world matrix, so the sky and the box can
        ' share one pass with different views.
        DXTools.DrawingHelpers.DrawMesh("Box", True, True)
    End Sub

    ''' <summary>
    ''' Draw the sky
    ''' </summary>
    Private Sub DrawSky(ByVal Rot As Single)
        'Get the world matrix
        Dim matSet As Matrix = Matrix.Identity

        'Set
        matSet = Matrix.Identity
        matSet.Multiply(Matrix.RotationYawPitchRoll(Rot, Math.Sin(Rot) / 2, 0))
        DXTools.GraphicsHelpers.SetWorldMatrix(matSet)

        'Draw the object
        DXTools.Cameras.SetCurrentCamera("SkyCam", True)
        DXTools.DrawingHelpers.DrawMesh("Sky", True, True)
    End Sub
#End Region

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim lngRotationTick As Long, sngRotation As Single
        Dim surfaceRect As RectangleF
        Dim intX As Integer
        Dim objError As Exception

        'Init
        DoInit()

        'Loop
        Do While mobjForm.Created
            'Should we rotate or wait a bit?
            If Now.Ticks > lngRotationTick + 100000 Then
                ' 100000 ticks is 10 ms, so rotation gains at most 0.01 radians per 10 ms, about
                ' one radian a second. Below 100 frames a second it steps once per frame and turns
                ' slower. lngRotationTick starts at 0, so the first frame steps.
                sngRotation += 0.01
                lngRotationTick = Now.Ticks
            End If

            'Setup the scene
            Try
                ' Renders through the RTS surface into the RenderTarget texture with the
                ' 256-square viewport. Failure is treated as unsupported hardware, and Exit Do
                ' still reaches DoCleanUp.
                DXTools.Graphics.BeginScene("RTS", "RenderTarget", 0, True, False, "RenderToTextureVP")
            Catch objError
                MsgBox("This example cannot run on this machine.")
                Exit Do
            End Try

            'Draw the mesh
            DrawSky(sngRotation)

            'Draw the lines on the texture
            DXTools.DrawingHelpers.BeginLineDrawing()
            ' Eleven rectangles, each inset one more pixel, make a semi-transparent border eleven
            ' pixels wide at alpha 192.
            surfaceRect = New RectangleF(0, 0, 255, 255)
            For intX = 0 To 10
                DXTools.DrawingHelpers.DrawRectangle(surfaceRect, Color.FromArgb(192, 255, 255, 255))
                surfaceRect.Inflate(-1, -1)
            Next
            DXTools.DrawingHelpers.EndLineDrawing()

            'Render the scene
            DXTools.Graphics.EndScene(False, Filter.None, -1)

            'Setup the scene
            DXTools.Graphics.BeginScene(True, False, "{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}")

            'Draw the mesh
            DrawSky(sngRotation)
            ' Must come after the off-screen pass, or the box would show the previous frame's
            ' texture.
            DrawBox(sngRotation)

            'Render the scene
            DXTools.Graphics.EndScene(True, Filter.None, -1)

            'Check events
            Application.DoEvents()
        Loop

        'Cleanup
        DoCleanUp()
    End Sub

#Region "Init and Cleanup"
    ''' <summary>
    ''' Mirrors the two AddHandler calls at the end of DoInit.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        'Remove
        RemoveHandler mobjForm.Click, AddressOf Form_Click
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Init
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        ' Software and Depth are ignored in the base call, so hardware and D16 are always used.
        Dim objDevice As Device
        Dim objMesh As DXTools.Mesh

        'Call the inherited version
        MyBase.DoInit(Windowed, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)

        'Get the D3d Device
        objDevice = DXTools.Graphics.GetCurrentD3DDevice

        'Load
        objMesh = New DXTools.Mesh
        ' Managed-pool meshes keep a system copy that Direct3D restores after a device reset.
        objMesh.Mesh = Microsoft.DirectX.Direct3D.Mesh.FromStream(LoadResource("SkyBox.X", "DX9Tools_Tester."), MeshFlags.Managed, objDevice)
        ' The mesh is given names only. White, Back and RenderTarget are created further down.
        objMesh.Materials.Add("White")
        objMesh.Textures.Add("Back")
        DXTools.Meshes.AddMesh("Sky", objMesh)

        objMesh = New DXTools.Mesh
        objMesh.Mesh = Microsoft.DirectX.Direct3D.Mesh.FromStream(LoadResource("Box.X", "DX9Tools_Tester."), MeshFlags.Managed, objDevice)
        objMesh.Materials.Add("White")
        ' Binds the box to the texture that the first pass draws into.
        objMesh.Textures.Add("RenderTarget")
        DXTools.Meshes.AddMesh("Box", objMesh)

        'Create the material
        DXTools.Materials.AddMaterial("White", Color.White, Color.White, False)

        'Create the viewport
        DXTools.Viewports.AddViewport("RenderToTextureVP", New DXTools.Viewport(RTS_SIZE, RTS_SIZE))

        'Create the textures
        DXTools.Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))

        'Create the target
        DXTools.RenderToSurfaces.CreateRenderToSurface("RTS", RTS_SIZE, RTS_SIZE, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)
        ' Same size as the RTS surface, which the render pass pairs with this texture by name.
        DXTools.Textures.CreateRenderTargetTexture("RenderTarget", RTS_SIZE, RTS_SIZE, 1)

        'Setup the camera
        DXTools.Cameras.AddCamera("SkyCam", New Vector3(0, 500, -500), New Vector3(0, 500, 0), New Vector3(0, 1, 0), 0.7853982, 1, 10000, False)
        ' The box is drawn at the origin, and this camera looks at it from 200 units back on Z.
        ' Its angle is π/2, against π/4 for the sky camera.
        DXTools.Cameras.AddCamera("BoxCam", New Vector3(0, 0, -200), New Vector3(0, 0, 0), New Vector3(0, 1, 0), 1.5707964, 1, 10000, False)

        'Change the text
        mobjForm.Text = "Render To Texture Example"

        'Add the handlers
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    End Sub
#End Region

    ''' <summary>
    ''' Events
    ''' </summary>
    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Any click or key closes the form, which ends the loop in Run.
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        mobjForm.Close()
    End Sub

    ''' <summary>
    ''' Get the description
    ''' </summary>
    ''' <returns>The description of this example</returns>
    ''' <remarks></remarks>
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to render to a texture."
    End Function

    ''' <summary>
    ''' Get the example image
    ''' </summary>
    ''' <returns>The image for this examples</returns>
    ''' <remarks></remarks>
    Public Function GetImage() As Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "RenderToTexture.png")
    End Function

    ''' <summary>
    ''' Get the name of this example
    ''' </summary>
    ''' <returns>The name</returns>
    ''' <remarks></remarks>
    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Render To Texture"
    End Function

End Class
