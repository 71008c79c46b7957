Imports Microsoft
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Imports DXTTesterExt
Imports DX9Tools

Partial Public Class CubeMapping
    Inherits BaseExample
    Implements IExample

    Private mobjCubeMapRender As RenderToEnvironmentMap
    Private mblnRenderCube As Boolean
    Private mstrSkyMesh As String = "SkySphere"

    Private mobjLastMP As Vector2
    Private Rotation As Vector3

    ''' <summary>
    ''' Each frame first redraws the six cube map faces, then draws the main view. The
    ''' reflective box therefore always mirrors the sky as it is in the current frame.
    ''' </summary>
    Public Sub Run() Implements IExample.Run
        Dim d As Device
        Dim s As String

        DoInit()

        '----Setup text
        s = "Left/Right mouse buttons rotate the camera" & vbCrLf
        s &= "W/S Move forward and backward" & ControlChars.CrLf
        s &= "A/D Strafe left and right" & ControlChars.CrLf
        s &= "Z/X Strafe up and down" & ControlChars.CrLf

        d = DXTools.Graphics.GetCurrentD3DDevice()
        '----Loop until user presses a key or clicks the form
        While mobjForm.Created
            'Render the cube map
            RenderCubeMap()

            'Render the scene
            DXTools.Graphics.BeginScene()

            'Render the scene here
            RenderScene(True)

            DXTools.DrawingHelpers.DrawText(s, 10, 10, Color.Yellow)

            'Now complete the scene
            DXTools.Graphics.EndScene()

            ' Keeps keyboard and mouse events flowing. Closing the form ends the loop through
            ' Created.
            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub
    ''' <summary>
    ''' Draws the sky and, only when DrawBox is True and "Cam" is the current camera, the
    ''' reflective box. The cube map pass passes False so the box is never captured into its own
    ''' reflection.
    ''' </summary>
    Private Sub RenderScene(ByVal DrawBox As Boolean)
        Dim d As Device
        Dim objBox As DXTools.Mesh
        Dim objVB As VertexBuffer
        Dim objIB As IndexBuffer
        Dim objM As Matrix

        d = DXTools.Graphics.GetCurrentD3DDevice()

        '----Set actual texture states and samplers
        With d.SamplerState(0)
            .MinFilter = TextureFilter.Linear
            .MagFilter = TextureFilter.Linear
            .AddressU = TextureAddress.Mirror
            .AddressV = TextureAddress.Mirror
        End With

        With d.TextureState(0)
            .ColorArgument1 = TextureArgument.TextureColor
            .ColorOperation = TextureOperation.SelectArg1
            .TextureCoordinateIndex = 0
            .TextureTransform = TextureTransform.Disable
        End With

        '----Set the transform to identity
        DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Identity)

        'Draw the sky
        With d
            'Draw the sky sphere with special scale/position so it becomes a "sky"
            If mstrSkyMesh = "SkySphere" Then
                ' Only the sphere is rescaled (x12) and then raised 25 units. The sky box is
                ' drawn with the identity world matrix.
                .MultiplyTransform(TransformType.World, Matrix.Scaling(12, 12, 12))
                .MultiplyTransform(TransformType.World, Matrix.Translation(0, 25, 0))
            End If

            DXTools.DrawingHelpers.DrawMesh(mstrSkyMesh)
        End With

        ' Selecting a face camera with keys 1-6 hides the box until C restores "Cam".
        If DrawBox And mblnRenderCube And (DXTools.Cameras.GetCurrentCamera = "Cam") Then

            'Box Mesh
            objBox = DXTools.Meshes.ReturnMesh("Box")
            objVB = objBox.Mesh.VertexBuffer

            Try
                objIB = objBox.Mesh.IndexBuffer
                Try
                    '----First, setup vertex buffer and vertex format
                    d.SetStreamSource(0, objVB, 0, VertexInformation.GetFormatSize(objBox.Mesh.VertexFormat))
                    DXTools.Graphics.SetVertexFormat(objBox.Mesh.VertexFormat)

                    '----Setup the index buffer
                    d.Indices = objIB

                    '----Now set texture.  This always done after setup of VB/IB
                    'Texture applied here so to emphasis this action
                    '(you want to apply the textures AFTER setting the VB/IB/VF)
                    'As we learned in the last Section, Cube Maps always
                    'ignore the texture coordinate stage.
                    '
                    DXTools.Textures.ApplyTexture(0, "CubeMap")

                    'Set rendering states NOT specified in the material
                    'but that are required to render the sphere mapping
                    'correctly
                    '(Use the sampler state directly)

                    'It is usually best to setup the states for sphere
                    'mapping on a per object basis Otherwise, the texture
                    'will always reflect the scene that proceeded it. This
                    'can result in odd looking mapping effects on objects
                    'that are not designed to be reflective.

                    'So... Use SphericMapping. This will automatically adjust
                    'how the texture gets mapped across the face of the
                    'object rather than the mirror mapping methods used
                    'above
                    With d.SamplerState(0)
                        ' AddressW is set as well because cube map lookups use three
                        ' coordinates.
                        .MinFilter = TextureFilter.Linear
                        .MagFilter = TextureFilter.Linear
                        .AddressU = TextureAddress.Clamp
                        .AddressV = TextureAddress.Clamp
                        .AddressW = TextureAddress.Clamp
                    End With

                    With d.TextureState(0)
                        .ColorOperation = TextureOperation.SelectArg1
                        .ColorArgument1 = TextureArgument.TextureColor
                        ' Texture coordinates are generated per vertex from the camera-space
                        ' reflection vector. Count3 passes all three components, which the
                        ' cube map lookup needs.
                        .TextureCoordinateIndex = Fix(TextureCoordinateIndex.CameraSpaceReflectionVector)
                        .TextureTransform = TextureTransform.Count3
                    End With

                    'For world matrix, reuse the initialized identity
                    'matrix
                    'Then translate to desired position
                    objM = Matrix.Identity
                    ' Scale by 2 first, then move up to y = 500. That is the point where
                    ' cameras 1-6 capture the cube faces, and it lies 500 units straight ahead
                    ' of "Cam".
                    objM.Multiply(Matrix.Scaling(2.0!, 2.0!, 2.0!))
                    objM.Multiply(Matrix.Translation(0, 500, 0))

                    'Set world matrix
                    DXTools.GraphicsHelpers.SetWorldMatrix(objM)

                    'Draw the mesh
                    d.DrawIndexedPrimitives(PrimitiveType.TriangleList, 0, 0, objBox.Mesh.NumberVertices, 0, objBox.Mesh.NumberFaces)

                Finally
                    If Not (objIB Is Nothing) Then
                        objIB.Dispose()
                    End If
                End Try
            Finally
                If Not (objVB Is Nothing) Then
                    objVB.Dispose()
                End If
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Face intId is drawn with camera (intId + 1). Cameras "1" to "6" must therefore stay in
    ''' CubeMapFace order: +X, -X, +Y, -Y, +Z, -Z.
    ''' </summary>
    Private Sub RenderCubeMap()
        Dim intId As Integer
        Dim CamID As String

        If Not mblnRenderCube Then Exit Sub

        'Start to render the cubemap
        mobjCubeMapRender.BeginCube(DXTools.Textures.ReturnCubeTexture("CubeMap"))
        For intId = 0 To 5
            mobjCubeMapRender.Face(CType(intId, CubeMapFace), 1)

            CamID = (1 + intId).ToString()
            DXTools.Cameras.ApplyCamera(CamID)
            Me.RenderScene(False)
        Next intId
        ' Closes the capture that BeginCube opened. Nothing is rendered to the back buffer
        ' between these two calls.
        mobjCubeMapRender.End(1)
    End Sub
    Private Sub RenderTheCube()
    End Sub
    ''' <summary>
    ''' The cube renderer is disposed before the base cleanup runs.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        mobjCubeMapRender.Dispose()
        mobjCubeMapRender = Nothing

        '----Remove event handlers
        RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown


        MyBase.DoCleanUp()
    End Sub
    ''' <summary>
    ''' Loads textures, cameras and meshes, and creates the cube map render target.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        Dim d As Device
        Dim intSize As Integer
        Dim objMap As CubeTexture

        'Call base class init
        'Remember, base class init limits LockToZero to True, it currently
        'can do no other effect
        MyBase.DoInit(Windowed, False)
        mobjForm.Text = "Camera Rotate Example"

        '----Handle control events
        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        '----Load textures
        DXTools.Textures.AddTexture("Dirt", LoadResourceImage("Dirt.png", "DX9Tools_Tester."))
        DXTools.Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))

        '----Add cameras
        CreateCameras()

        '----Turn off culling
        'This makes all the faces of the box/sphere be visible from
        'all sides.
        DXTools.Graphics.SetCullMode(Cull.None)

        '----Make the reflective sphere
        'First Initialize our Direct3D device object
        d = DXTools.Graphics.GetCurrentD3DDevice
        ' Position, normal and one texture set; this matches the format the three meshes are
        ' loaded with.
        DXTools.Graphics.SetVertexFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1)

        '----Setup our parameters for the cube map
        'we are setting our custom render target to twice the dimensions
        'of a single face on our cube overall, the size can be of your
        'choosing depending on the size of your scene,
        'but should be able to produce
        '.
        '.256, 512, 1024, etc.

        intSize = 512

        '----Now add a new cube map texture to the database
        'Instantiate our cube map object
        objMap = Nothing

        'Only define the cube map if we have to
        If d.DeviceCaps.TextureCaps.SupportsCubeMap Then
            'Didn't implement usage of any of the parameters below - so you must be using at least a 7 version of Direct3D9?
            Try
                ' One 512x512 level per face, created as a render target in the default pool.
                objMap = New CubeTexture(d, intSize, 1, Usage.RenderTarget, Format.X8R8G8B8, Pool.Default)
                DXTools.Textures.AddTexture("CubeMap", objMap)
                mblnRenderCube = True
            Catch
                ' When creation fails, or cube maps are unsupported, no "CubeMap" texture is
                ' registered.
                objMap = Nothing
            End Try
        End If

        '----Now setup our cube map RenderToEnvironmentMap object
        'Notice that this "Cube Map Renderer" object works on our
        'custom render target cube map, used to render the scene
        'Parameters are the depth to use for the depth buffer,
        'Our render target size
        mobjCubeMapRender = New RenderToEnvironmentMap(d, intSize, 1, Format.X8R8G8B8, True, DepthFormat.D16)

        '----Setup our custom geometry
        SetupGeo()
    End Sub
    ''' <summary>
    ''' Every camera uses a 90 degree field of view with aspect 1, near plane 1 and far plane
    ''' 10000. Square 90 degree views are what let the six faces join into a full surround.
    ''' </summary>
    Private Sub CreateCameras()
        'Start at a normal view looking toward the sky sphere
        DXTools.Cameras.AddCamera("Cam", 0, 500, -500, 0, 500, -499, 0, 1, 0, CSng(Math.PI / 2), 1, 10000, True)

        '----Now add six camera settings used to setup the faces for
        'our CubeMap
        'D3DCUBEMAP_FACE_POSITIVE_X    = 0,
        'D3DCUBEMAP_FACE_NEGATIVE_X    = 1,
        'D3DCUBEMAP_FACE_POSITIVE_Y    = 2,
        'D3DCUBEMAP_FACE_NEGATIVE_Y    = 3,
        'D3DCUBEMAP_FACE_POSITIVE_Z    = 4,
        'D3DCUBEMAP_FACE_NEGATIVE_Z    = 5,
        'D3DCUBEMAP_FACE_FORCE_DWORD   = 0x7fffffff,
        'Now change ups for cameras 3 and 4 to point "backward"
        'these specific camera settings are used to ROTATE the Z axis
        'by 180 degrees, to orient the output from the forward facing
        'camera to the resulting back capture.  This puts the image in
        'proper horizontal perspective.
        DXTools.Cameras.AddCamera("1", 0, 500, 0, 1, 500, 0, 0, 1, 0, CSng(Math.PI / 2), 1, 10000, False)
        ' Looks toward -X from the same centre (0, 500, 0).
        DXTools.Cameras.AddCamera("2", 0, 500, 0, -1, 500, 0, 0, 1, 0, CSng(Math.PI / 2), 1, 10000, False)
        ' Cameras 3 and 4 look straight up and straight down. Up cannot be +Y there because it
        ' would be parallel to the view direction, so -Z and +Z are used instead.
        DXTools.Cameras.AddCamera("3", 0, 500, 0, 0, 501, 0, 0, 0, -1, CSng(Math.PI / 2), 1, 10000, False)
        DXTools.Cameras.AddCamera("4", 0, 500, 0, 0, -501, 0, 0, 0, 1, CSng(Math.PI / 2), 1, 10000, False)
        ' Cameras 5 and 6 look toward +Z and -Z.
        DXTools.Cameras.AddCamera("5", 0, 500, 0, 0, 500, 1, 0, 1, 0, CSng(Math.PI / 2), 1, 10000, False)
        DXTools.Cameras.AddCamera("6", 0, 500, 0, 0, 500, -1, 0, 1, 0, CSng(Math.PI / 2), 1, 10000, False)

    End Sub
    Private Sub SetupGeo()
        '----Add Skybox mesh
        DXTools.GeoHelpers.LoadMesh("SkyBox", LoadResource("SkyBox.X", "DX9Tools_Tester."), VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, MeshFlags.Managed)

        ' Both sky meshes share the "Back" texture, so toggling with Space only changes the
        ' geometry.
        DXTools.Meshes.ReturnMesh("SkyBox").Textures.Add("Back")

        '----Add Skysphere mesh
        '(This is how I learned to make a sky in Direct3D. So it is mostly just
        'some legacy code hanging around here...)
        DXTools.GeoHelpers.LoadMesh("SkySphere", LoadResource("GeoSphere.X", "DX9Tools_Tester."), VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, MeshFlags.Managed)

        DXTools.Meshes.ReturnMesh("SkySphere").Textures.Add("Back")


        'Setup the "special" mesh we will draw inside our cubemap rendering
        DXTools.GeoHelpers.LoadMesh("Box", LoadResource("Box.X", "DX9Tools_Tester."), VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, MeshFlags.Managed)
    End Sub
    ''' <summary>
    ''' Movement uses a fixed step of 4 units per key press. Keys 1-6 view a single cube face,
    ''' and C returns to the main camera.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.W
                DXTools.Cameras.MoveCameraForward(4)
            Case Keys.S
                DXTools.Cameras.MoveCameraBackward(4)
            Case Keys.A
                DXTools.Cameras.PanCameraHorizontally(4)
            Case Keys.D
                DXTools.Cameras.PanCameraHorizontally(-4)
            Case Keys.Z
                DXTools.Cameras.PanCameraVertically(4)
            Case Keys.X
                DXTools.Cameras.PanCameraVertically(-4)
            Case Keys.Escape
                mobjForm.Close()
            Case Keys.D1, Keys.NumPad1
                DXTools.Cameras.SetCurrentCamera("1", True)
            Case Keys.D2, Keys.NumPad2
                DXTools.Cameras.SetCurrentCamera("2", True)
            Case Keys.D3, Keys.NumPad3
                DXTools.Cameras.SetCurrentCamera("3", True)
            Case Keys.D4, Keys.NumPad4
                DXTools.Cameras.SetCurrentCamera("4", True)
            Case Keys.D5, Keys.NumPad5
                DXTools.Cameras.SetCurrentCamera("5", True)
            Case Keys.D6, Keys.NumPad6
                DXTools.Cameras.SetCurrentCamera("6", True)
            Case Keys.C
                DXTools.Cameras.SetCurrentCamera("Cam", True)

            Case Keys.Space
                'Toggle SkySphere/SkyBox
                If (mstrSkyMesh = "SkyBox") Then
                    ' The choice takes effect on the next RenderScene call, both in the cube
                    ' faces and in the main view.
                    mstrSkyMesh = "SkySphere"
                Else
                    mstrSkyMesh = "SkyBox"
                End If

        End Select
    End Sub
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
#Region " IExample Implementation "
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Still a work in progress..."
    End Function
    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function
    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Cube Mapping"
    End Function
#End Region
End Class
