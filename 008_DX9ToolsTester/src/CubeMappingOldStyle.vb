Imports DXTTesterExt
Imports System.Drawing
Imports System.Resources
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class CubeMappingOldStyle

    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    Private mblnRenderCube As Boolean
    ''' <summary>
    ''' Holds the key of the sky mesh to draw. It must be "SkySphere" or "SkyBox", the names
    ''' loaded in SetupGeo. Space switches between them.
    ''' </summary>
    Private mstrSkyMesh As String = "SkySphere"
    Private mobjLastMP As Vector2

    Private Rotation As Vector3

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim strDesc As String

        '' Initialise example.
        Me.DoInit()

        '' Build general description text.
        strDesc = "Left/Right mouse buttons rotate the camera" & vbNewLine
        strDesc += "W/S Move forward and backward" & vbNewLine
        strDesc += "A/D Strafe left and right" & vbNewLine
        strDesc += "Z/X Strafe up and down" & vbNewLine

        '' Main loop.
        Do While mobjForm.Created
            ' Render a scene to a cube map.
            Me.RenderCubeMap()

            ' Render the normal scene to the back buffer.
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
            Me.RenderScene(True)
            DXTools.DrawingHelpers.DrawText(strDesc, 10.0!, 10.0!, Color.Yellow)
            DXTools.Graphics.EndScene(True, Direct3D.Filter.Linear)

            ' Handle events.
            Application.DoEvents()
        Loop

        '' Clean up example.
        Me.DoCleanUp()

    End Sub

    ''' <summary>
    ''' DrawBox is False for the cube map passes, so the box is never drawn into its own
    ''' reflection. Even when it is True, the box is drawn only from camera "Cam".
    ''' </summary>
    Private Sub RenderScene(ByVal DrawBox As Boolean)

        Dim objDevice As Device
        Dim objSSM As SamplerStateManager
        Dim objTSM As TextureStateManager
        Dim objMesh As DXTools.Mesh
        Dim objVB As VertexBuffer
        Dim objBufIB As IndexBuffer
        Dim objMatrix As Matrix

        '' Get the current device.
        objDevice = DXTools.Graphics.GetCurrentD3DDevice

        '' Define how we want the rendered scene to be minified,
        '' magnified and interpolated.
        objSSM = objDevice.SamplerState(0)
        ' These states are set on every call because the box pass below switches them to
        ' Mirror addressing. Without this, the sky would be drawn with the box's settings.
        objSSM.MinFilter = TextureFilter.Linear
        objSSM.MagFilter = TextureFilter.Linear
        objSSM.AddressU = TextureAddress.Clamp
        objSSM.AddressV = TextureAddress.Clamp
        objSSM = Nothing

        '' Set the current texture to be normal so we can
        '' apply the cube map to the object.
        objTSM = objDevice.TextureState(0)
        ' The texture coordinate index goes back to 0 because the box pass replaces it with
        ' camera-space position generation.
        objTSM.ColorArgument1 = TextureArgument.TextureColor
        objTSM.ColorOperation = TextureOperation.Modulate
        objTSM.TextureCoordinateIndex = 0
        objTSM.TextureTransform = TextureTransform.Disable
        objTSM = Nothing

        '' Set the matrix to Identity. No transforms need to be
        '' done to the environment cube map.
        DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Identity)

        '' Draw the skybox or sky sphere

        If mstrSkyMesh = "SkySphere" Then
            '' Render a 12x12 sphere
            objDevice.MultiplyTransform(TransformType.World,
              Matrix.Multiply(Matrix.Identity,
                Matrix.Scaling(12!, 12!, 12!)))
            ' Both transforms are applied on top of the identity world matrix set above. They
            ' only affect the sphere, since SkyBox skips this block.
            objDevice.MultiplyTransform(TransformType.World,
             Matrix.Multiply(Matrix.Identity,
               Matrix.Translation(0.0!, 25.0!, 0.0!)))
        End If

        DXTools.DrawingHelpers.DrawMesh(mstrSkyMesh, True)

        '' Render a box.
        If DrawBox And (DXTools.Cameras.GetCurrentCamera =
          "Cam") Then

            ' The box is fed to the device directly rather than through DrawMesh, so its
            ' texture coordinates can be generated from the cube map settings below.
            objMesh = DXTools.Meshes.ReturnMesh("Box")
            objVB = objMesh.Mesh.VertexBuffer
            Using objVB
                objBufIB = objMesh.Mesh.IndexBuffer
                Using objBufIB
                    ' The stride is the byte size of the mesh's own vertex format, so it
                    ' matches however the mesh was loaded.
                    objDevice.SetStreamSource(0, objVB,
                                              0,
                                              VertexInformation.GetFormatSize(
                                                objMesh.Mesh.VertexFormat))

                    DXTools.Graphics.SetVertexFormat(objMesh.Mesh.VertexFormat)
                    objDevice.Indices = objBufIB

                    DXTools.Textures.ApplyTexture(0, "CubeMap")

                    ' Mirror is set on W as well as U and V because a cube map is sampled with
                    ' three coordinates.
                    objSSM = objDevice.SamplerState(0)
                    objSSM.MinFilter = TextureFilter.Linear
                    objSSM.MagFilter = TextureFilter.Linear
                    objSSM.AddressU = TextureAddress.Mirror
                    objSSM.AddressV = TextureAddress.Mirror
                    objSSM.AddressW = TextureAddress.Mirror
                    objSSM = Nothing

                    objTSM = objDevice.TextureState(0)
                    objTSM.ColorOperation = TextureOperation.Modulate
                    objTSM.ColorArgument1 = TextureArgument.TextureColor
                    ' Texture coordinates come from each vertex's camera-space position, not
                    ' from the mesh. This makes the cube map lookup depend on where the box
                    ' sits relative to the camera.
                    objTSM.TextureCoordinateIndex = TextureCoordinateIndex.CameraSpacePosition
                    objTSM.TextureTransform = TextureTransform.Count4
                    objTSM = Nothing

                    objMatrix = Matrix.Identity
                    ' Each Multiply post-multiplies, so the box is scaled by 2 first and then
                    ' moved to (0, 500, 0). That is the eye point of cameras "1" to "6", so
                    ' the cube map is captured from the box's centre.
                    objMatrix.Multiply(Matrix.Scaling(2.0!, 2.0!, 2.0!))
                    objMatrix.Multiply(Matrix.Translation(0.0!, 500.0!, 0.0!))
                    DXTools.GraphicsHelpers.SetWorldMatrix(objMatrix)

                    ' Every vertex and face of the mesh is drawn as one triangle list,
                    ' starting at index 0.
                    objDevice.DrawIndexedPrimitives(
                          PrimitiveType.TriangleList,
                          0, 0, objMesh.Mesh.NumberVertices, 0,
                          objMesh.Mesh.NumberFaces)

                End Using

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Renders the scene six times, once into each face of the "CubeMap" texture. It then
    ''' restores the original render target. The main pass must not begin before that restore,
    ''' or it would draw into the last cube face.
    ''' </summary>
    Private Sub RenderCubeMap()

        '' This routine will create a camera position in the center of
        '' the cube to render the appropriate images to the cube
        '' texture.

        Dim objDevice As Device
        Dim objSurface As Surface
        Dim objSurfTex As Surface
        Dim objCubeTexture As CubeTexture

        '' Set the current render target.
        objDevice = DXTools.Graphics.GetCurrentD3DDevice
        ' Keep the back buffer surface so it can be put back after the six face passes.
        objSurface = objDevice.GetRenderTarget(0)

        '' Retrieve the cube map texture.
        objCubeTexture = DXTools.Textures.ReturnCubeTexture("CubeMap")
        If objCubeTexture Is Nothing Then
            objSurface.Dispose()
            Exit Sub
        End If

        '' Loop through each face of the cube map and
        '' render the scene to it.
        For intFace As Integer = CInt(CubeMapFace.PositiveX) To CInt(CubeMapFace.NegativeZ)
            '' Get the surface for the current cube face.
            objSurfTex = objCubeTexture.GetCubeMapSurface(CType(intFace, CubeMapFace), 0)

            ' Each face surface is disposed once rendered, before the next face is fetched.
            Using objSurfTex
                '' Set the current render target.
                objDevice.SetRenderTarget(0, objSurfTex)
                objDevice.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.Black, 1.0!, 0)

                '' Set the camera.
                Dim intCam As Integer = 1 + intFace
                Dim strCam As String = intCam.ToString
                DXTools.Cameras.ApplyCamera(strCam)

                '' Draw the scene.
                objDevice.BeginScene()
                RenderScene(False)
                objDevice.EndScene()
            End Using
        Next

        '' Reset the back buffer
        objDevice.SetRenderTarget(0, objSurface)
        objSurface.Dispose()

    End Sub

    Private Sub RenderTheCube()


    End Sub

    ''' <summary>
    ''' Removes the handlers added in DoInit before the base cleanup.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()

        '' Detach the events
        RemoveHandler mobjForm.MouseMove,
          AddressOf Me.Form_MouseMove
        RemoveHandler mobjForm.KeyDown,
          AddressOf Me.Form_KeyDown

        '' Do all the basic cleanup.
        MyBase.DoCleanUp()

    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True,
      Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        Dim objDevice As Device
        Dim intCubeTexturePOTSize As Integer       ' Must be a power of 2.
        Dim objCubeTexture As CubeTexture

        '' Do basic initialisation.
        MyBase.DoInit(Windowed, False, DepthFormat.D16)

        ' Base initialisation runs first so mobjForm and the device exist before they are used
        ' here.
        mobjForm.Text = "Camera Rotate Example"

        '' Add event handlers to handle mouse movement.
        AddHandler mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        '' Load the textures.
        DXTools.Textures.AddTexture("Dirt",
        LoadResourceImage("Dirt.png", _
                          "DX9Tools_Tester."))
        DXTools.Textures.AddTexture("Back",
       LoadResourceImage("Back.png", _
                          "DX9Tools_Tester."))

        '' Create the necessary cameras.
        Me.CreateCameras()

        '' Turn off culling.
        DXTools.Graphics.SetCullMode(Cull.None)

        '' Define the vertex formats used within the app.
        objDevice = DXTools.Graphics.GetCurrentD3DDevice

        '' Specify the vertex format.
        DXTools.Graphics.SetVertexFormat(VertexFormats.Texture1 Or VertexFormats.Position Or VertexFormats.Normal)

        '' Create the cube texture.
        intCubeTexturePOTSize = 512
        ' Stays Nothing when the device has no cube map support or creation throws. In either
        ' case no "CubeMap" texture is registered.
        objCubeTexture = Nothing
        If objDevice.DeviceCaps.TextureCaps.SupportsCubeMap Then
            Try
                ' This is a 512x512 render-target cube texture with one mip level, in the back
                ' buffer format. Render targets must live in Pool.Default.
                objCubeTexture = New _
                  CubeTexture(objDevice,
                              intCubeTexturePOTSize, 1,
                              Usage.RenderTarget,
                              objDevice.PresentationParameters.
                              BackBufferFormat,
                              Pool.Default)
                ' Registered as "CubeMap", the key read by RenderCubeMap and RenderScene.
                DXTools.Textures.AddTexture("CubeMap", objCubeTexture)
            Catch
                objCubeTexture = Nothing
            End Try

        End If

        '' Set up the geometry.
        Me.SetupGeo()

    End Sub

    ''' <summary>
    ''' All cameras use a 90 degree field of view (PI / 2) with near 1 and far 10000. At 90
    ''' degrees the six views at (0, 500, 0) meet exactly at the cube face edges.
    ''' </summary>
    Private Sub CreateCameras()

        '' Define cameras.
        DXTools.Cameras.AddCamera(
          "Cam", 0.0!, 500.0!, -500.0!,
          0.0!, 500.0!, -499.0!,
          0.0!, 1.0!, 0.0!,
          CSng(Math.PI / 2),
          1.0!, 10000.0!, True)

        ' Cameras "1" to "6" sit at the box centre and each look one unit along an axis: +X,
        ' -X, +Y, -Y, +Z, -Z. Their order matches the CubeMapFace order used in RenderCubeMap.
        DXTools.Cameras.AddCamera(
          "1", 0.0!, 500.0!, 0.0!,
          1.0!, 500.0!, 0.0!,
          0.0!, 1.0!, 0.0!,
          CSng(Math.PI / 2),
          1.0!, 10000.0!, False)

        DXTools.Cameras.AddCamera(
          "2", 0.0!, 500.0!, 0.0!,
          -1.0!, 500.0!, 0.0!,
          0.0!, 1.0!, 0.0!,
          CSng(Math.PI / 2),
          1.0!, 10000.0!, False)

        ' The up and down cameras cannot use +Y as up because it is parallel to their view
        ' direction. -Z and +Z are used instead.
        DXTools.Cameras.AddCamera(
          "3", 0.0!, 500.0!, 0.0!,
          0.0!, 501.0!, 0.0!,
          0.0!, 0.0!, -1.0!,
          CSng(Math.PI / 2),
          1.0!, 10000.0!, False)

        DXTools.Cameras.AddCamera(
          "4", 0.0!, 500.0!, 0.0!,
          0.0!, -501.0!, 0.0!,
          0.0!, 0.0!, 1.0!,
          CSng(Math.PI / 2),
          1.0!, 10000.0!, False)

        DXTools.Cameras.AddCamera(
          "5", 0.0!, 500.0!, 0.0!,
          0.0!, 500.0!, 1.0!,
          0.0!, 1.0!, 0.0!,
          CSng(Math.PI / 2),
          1.0!, 10000.0!, False)

        DXTools.Cameras.AddCamera(
          "6", 0.0!, 500.0!, 0.0!,
          0.0!, 500.0!, -1.0!,
          0.0!, 1.0!, 0.0!,
          CSng(Math.PI / 2),
          1.0!, 10000.0!, False)

    End Sub

    ''' <summary>
    ''' The keys "SkyBox", "SkySphere" and "Box" must match the names used by RenderScene and
    ''' mstrSkyMesh. Texture "Back" is added in DoInit before this runs.
    ''' </summary>
    Private Sub SetupGeo()
        Dim objMesh As DXTools.Mesh

        '' Load the skybox.
        DXTools.GeoHelpers.LoadMesh("SkyBox",
          LoadResource("SkyBox.X",
            "DX9Tools_Tester."),
          VertexFormats.Texture1 Or VertexFormats.Position Or VertexFormats.Normal,
           MeshFlags.Managed)

        '' Add textures to the mesh.
        objMesh = DXTools.Meshes.ReturnMesh("SkyBox")
        objMesh.Textures.Add("Back")
        objMesh = Nothing

        '' Load the skysphere
        DXTools.GeoHelpers.LoadMesh("SkySphere",
                                    LoadResource("GeoSphere.X",
                                                 "DX9Tools_Tester."),
                                    VertexFormats.Texture1 Or
                                      VertexFormats.Position Or
                                      VertexFormats.Normal,
                                    MeshFlags.Managed)

        '' Add textures to the mesh
        objMesh = DXTools.Meshes.ReturnMesh("SkySphere")
        objMesh.Textures.Add("Back")
        objMesh = Nothing

        '' Load the box
        DXTools.GeoHelpers.LoadMesh("Box",
                                    LoadResource("Box.X",
                                                 "DX9Tools_Tester."),
                                    VertexFormats.Texture1 Or
                                      VertexFormats.Position Or
                                      VertexFormats.Normal,
                                    MeshFlags.Managed)
    End Sub

    ''' <summary>
    ''' Each press moves the current camera 4 units. Keys 1 to 6 view the scene from the
    ''' matching cube face camera. C returns to "Cam", the only camera the box is drawn for.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Const MOVEAMOUNT As Single = 4.0F

        Select Case e.KeyCode
            Case Windows.Forms.Keys.W
                '' Move the camera forwards.
                DXTools.Cameras.MoveCameraForward(MOVEAMOUNT)

            Case Windows.Forms.Keys.S
                '' Move the camera backwards.
                DXTools.Cameras.MoveCameraBackward(MOVEAMOUNT)

            Case Windows.Forms.Keys.A
                '' Move the camera left.
                DXTools.Cameras.PanCameraHorizontally(MOVEAMOUNT)

            Case Windows.Forms.Keys.D
                '' Move the camera right.
                DXTools.Cameras.PanCameraHorizontally(-MOVEAMOUNT)

            Case Windows.Forms.Keys.Z
                '' Move the camera up.
                DXTools.Cameras.PanCameraVertically(MOVEAMOUNT)

            Case Windows.Forms.Keys.X
                '' Move the camera down.
                DXTools.Cameras.PanCameraVertically(-MOVEAMOUNT)

            Case Windows.Forms.Keys.Escape
                '' Exit the example.
                mobjForm.Close()

            Case Windows.Forms.Keys.NumPad1, Windows.Forms.Keys.D1
                DXTools.Cameras.SetCurrentCamera("1", True)

            Case Windows.Forms.Keys.NumPad2, Windows.Forms.Keys.D2
                DXTools.Cameras.SetCurrentCamera("2", True)

            Case Windows.Forms.Keys.NumPad3, Windows.Forms.Keys.D3
                DXTools.Cameras.SetCurrentCamera("3", True)

            Case Windows.Forms.Keys.NumPad4, Windows.Forms.Keys.D4
                DXTools.Cameras.SetCurrentCamera("4", True)

            Case Windows.Forms.Keys.NumPad5, Windows.Forms.Keys.D5
                DXTools.Cameras.SetCurrentCamera("5", True)

            Case Windows.Forms.Keys.NumPad6, Windows.Forms.Keys.D6
                DXTools.Cameras.SetCurrentCamera("6", True)

            Case Windows.Forms.Keys.C
                DXTools.Cameras.SetCurrentCamera("Cam", True)

            Case Windows.Forms.Keys.Space
                '' Toggle between skybox and sky sphere
                If mstrSkyMesh = "SkyBox" Then
                    mstrSkyMesh = "SkySphere"
                Else
                    mstrSkyMesh = "SkyBox"
                End If


        End Select

    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Still a work in progress..."
    End Function

    Public Function GetImage() As Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Cube Mapping old style"
    End Function

    ''' <summary>
    ''' Dragging with a mouse button held turns the main camera "Cam" by the mouse's movement, one
    ''' degree a pixel; the pitch stays within 89 degrees either way. The cube face cameras keep
    ''' their fixed aims.
    ''' </summary>
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> System.Windows.Forms.MouseButtons.None Then
            Rotation.X += e.X - mobjLastMP.X
            Rotation.Y += e.Y - mobjLastMP.Y
            If Rotation.Y < -89 Then Rotation.Y = -89
            If Rotation.Y > 89 Then Rotation.Y = 89
            DXTools.Cameras.RotateCamera("Cam", Geometry.DegreeToRadian(Rotation.X), Geometry.DegreeToRadian(Rotation.Y), 0, True, 1)
        End If
        mobjLastMP = New Vector2(e.X, e.Y)
    End Sub

End Class
