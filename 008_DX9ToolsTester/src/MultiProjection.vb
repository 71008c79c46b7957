Imports System
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Windows.Forms

Public Class MultiProjection
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    Private Rot As Vector3

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim g_d3dDevice As Device
        Dim g_matWorldMatrix As Matrix = Matrix.Identity

        Call DoInit(True)
        If mobjForm Is Nothing Then Exit Sub

        g_d3dDevice = DXTools.Graphics.GetCurrentD3DDevice

        Do While mobjForm.Created

            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            ' The world matrix restarts from identity every frame so the rotation is set, not
            ' accumulated.
            g_matWorldMatrix = Matrix.Identity
            ' Rot.X is passed as yaw, Rot.Y as pitch and Rot.Z as roll.
            g_matWorldMatrix.Multiply(Matrix.RotationYawPitchRoll(Rot.X, Rot.Y, Rot.Z))
            DXTools.GraphicsHelpers.SetWorldMatrix(g_matWorldMatrix)
            DXTools.Cameras.ApplyCamera()

            DXTools.DrawingHelpers.DrawMesh("Gear", True, True)

            ' The projection is switched here, after the gear has been drawn, so that only the
            ' axis marker uses the client-rectangle projection with depth 0 to 10000.
            Call DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            g_matWorldMatrix = Matrix.Identity
            g_matWorldMatrix.Multiply(Matrix.RotationYawPitchRoll(Rot.X, Rot.Y, Rot.Z))
            ' Rotation comes before translation so the marker turns about its own origin instead
            ' of orbiting. For example, a 600-pixel-high client area puts the origin at (50, 550),
            ' which keeps the 50-unit arms inside the lower-left corner.
            g_matWorldMatrix.Multiply(Matrix.Translation(50, mobjForm.ClientSize.Height - 50, 0))
            DXTools.GraphicsHelpers.SetWorldMatrix(g_matWorldMatrix)

            DXTools.DrawingHelpers.DrawVertexBuffer("Axis")

            DXTools.Graphics.EndScene(True, Filter.None, -1)

            ' The loop runs on the form's thread, so without this the mouse and key events never
            ' fire and the loop never sees the form close.
            Application.DoEvents()

        Loop

        Call DoCleanUp()

    End Sub

    Private Sub SetupGeo()
        Dim v() As CustomVertex.PositionColored

        ReDim v(2)
        v(0) = New CustomVertex.PositionColored(0, -50, 0, Color.Red.ToArgb)
        v(1) = New CustomVertex.PositionColored(-50, 50, 0, Color.Green.ToArgb)
        v(2) = New CustomVertex.PositionColored(50, 50, 0, Color.Blue.ToArgb)
        DXTools.VertexBuffers.CreateVertexBuffer("Tri", v(0).GetType, v, Usage.None, Pool.Managed, PrimitiveType.TriangleList)

        ' There are 18 vertices, drawn as 9 line segments, three per axis: a shaft and two
        ' arrowhead strokes. Green points along -Y and blue along -Z.
        ReDim v(17)
        v(0) = New CustomVertex.PositionColored(0, 0, 0, Color.Red.ToArgb)
        v(1) = New CustomVertex.PositionColored(50, 0, 0, Color.Red.ToArgb)
        v(2) = New CustomVertex.PositionColored(45, 5, 0, Color.Red.ToArgb)
        v(3) = New CustomVertex.PositionColored(50, 0, 0, Color.Red.ToArgb)
        v(4) = New CustomVertex.PositionColored(45, -5, 0, Color.Red.ToArgb)
        v(5) = New CustomVertex.PositionColored(50, 0, 0, Color.Red.ToArgb)
        v(6) = New CustomVertex.PositionColored(0, 0, 0, Color.Green.ToArgb)
        v(7) = New CustomVertex.PositionColored(0, -50, 0, Color.Green.ToArgb)
        v(8) = New CustomVertex.PositionColored(5, -45, 0, Color.Green.ToArgb)
        v(9) = New CustomVertex.PositionColored(0, -50, 0, Color.Green.ToArgb)
        v(10) = New CustomVertex.PositionColored(-5, -45, 0, Color.Green.ToArgb)
        v(11) = New CustomVertex.PositionColored(0, -50, 0, Color.Green.ToArgb)
        v(12) = New CustomVertex.PositionColored(0, 0, 0, Color.Blue.ToArgb)
        v(13) = New CustomVertex.PositionColored(0, 0, -50, Color.Blue.ToArgb)
        v(14) = New CustomVertex.PositionColored(0, 0, -50, Color.Blue.ToArgb)
        v(15) = New CustomVertex.PositionColored(0, 5, -45, Color.Blue.ToArgb)
        v(16) = New CustomVertex.PositionColored(0, 0, -50, Color.Blue.ToArgb)
        v(17) = New CustomVertex.PositionColored(0, -5, -45, Color.Blue.ToArgb)
        DXTools.VertexBuffers.CreateVertexBuffer("Axis", v(0).GetType, v, Usage.None, Pool.Managed, PrimitiveType.LineList)

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        Dim d As Device

        MyBase.DoInit(True) 'Call this no matter what

        mobjForm.Text = "Multi Projection Example"

        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        'Get a reference to the current device..
        d = DXTools.Graphics.GetCurrentD3DDevice

        ' Lighting is off so the axis lines show their vertex colours.
        DXTools.Lights.EnableLighting(False)

        DXTools.Graphics.SetCullMode(Cull.None) 'Turns off back face culling

        DXTools.Lights.SetAmbientLighting(Color.FromArgb(255, 128, 128, 128))

        DXTools.Viewports.SetViewportBackgroundColor(Color.LightBlue)

        'Add a default camera..
        DXTools.Cameras.AddCamera("Main", 0, 0, -100, 0, 0, 0, 0, 1, 0, 1.5707964F, 1, 10000, True)

        ' The handler has to be attached before LoadMesh so it receives the mesh's texture
        ' requests.
        AddHandler DXTools.General.GetEvents.LoadMesh, AddressOf LoadMeshHandler
        'We load the mesh from a resource file...this allows us to bundle our
        'meshes/textures within our resource file!
        'Load Gear from a resource file...
        If Not DXTools.GeoHelpers.LoadMesh("Gear", LoadResource("Gear.X", "DX9Tools_Tester."), VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, MeshFlags.Managed) Then
            MsgBox("Error: loading Gear object", MsgBoxStyle.Information)
            Call DoCleanUp()
            Exit Sub
        End If

        Call SetupGeo()

    End Sub

    ''' <summary>
    ''' The texture is registered under its bare file name and loaded from the embedded resources
    ''' rather than from disk.
    ''' </summary>
    Private Sub LoadMeshHandler(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Microsoft.DirectX.Direct3D.Texture, ByRef TextureName As String)
        Dim t As Texture 'Microsoft.DirectX.Direct3D.Texture
        'Mmm we now showing a way of how to implement the LoadMesh event...as you can see, all
        'we really need to do is get the textures name and create a texture and let the DXTools
        'library know about it...this is to overcome that we do not have the resource texture's
        'filename
        'This is necessary because we need the name of the texture so it can be saved into the
        'DXT file...
        TextureName = System.IO.Path.GetFileName(TextureFilename)
        'The texture is already emdedded in our resource file, so
        t = LoadResourceImage(TextureName, "DX9Tools_Tester.")
        'Create this texture into our texture buffer...
        DXTools.Textures.AddTexture(TextureName, t)
    End Sub

    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim s As Integer 'Single

        s = e.X
        ' The pointer's X position maps directly to degrees, held within 0 to 359. For example, x
        ' = 180 gives pi radians.
        If s < 0 Then s = 0
        If s > 359 Then s = 359

        ' Only a single held button matches a case. Combined buttons, or no button, leave Rot
        ' unchanged.
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                Rot.X = Geometry.DegreeToRadian(s)
            Case Windows.Forms.MouseButtons.Right
                Rot.Y = Geometry.DegreeToRadian(s)
            Case Windows.Forms.MouseButtons.Middle
                Rot.Z = Geometry.DegreeToRadian(s)
        End Select

    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to use multiple projection matrices..."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "MultiProj.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Multi Projection"
    End Function

End Class
