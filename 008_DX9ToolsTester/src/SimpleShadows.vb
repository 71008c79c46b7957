Imports DXTTesterExt
Imports DXTools
Imports DXTools.Cameras
Imports DXTools.General
Imports DXTools.GeoHelpers
Imports DXTools.DrawingHelpers
Imports DXTools.Graphics
Imports DXTools.Lights
Imports DXTools.Textures

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput


'This example magically creates projective shadows
Public Class SimpleShadows : Inherits BaseExample : Implements IExample
    'Mouse to control the camera.
    Private mobjMouse As DirectInput.Device
    ''' <summary>
    ''' This flag gates the rotation of the gear and of its shadow. The light keeps orbiting either
    ''' way.
    ''' </summary>
    Private mblnRotateLight As Boolean = True

    Public Sub Run() Implements IExample.Run
        Dim strMsg As String
        Dim lngUpdates As Long
        Dim fltLAngle As Single
        Dim fltCirlce As Single
        ' Light position. Y stays at 100, while X and Z are recomputed each frame on a circle of
        ' radius 200 around X 0, Z -100.
        Dim v3MaxSkew As New Vector3(0, 100, -100)
        ' Accumulated mouse movement, used as yaw (X) and pitch (Y) in degrees.
        Dim v3Skew As Vector3
        DoInit()
        'Lets write a nice help display :>)
        strMsg = "Left/Right mouse buttons rotate the camera" & vbCrLf
        strMsg &= "W/S Move forward and backward" & vbCrLf
        strMsg &= "A/D Strafe left and right" & vbCrLf
        strMsg &= "Z/X Strafe up and down" & vbCrLf
        strMsg &= "R Toggles gear rotation" & vbCrLf

        Do While mobjForm.Created
            Dim objState As MouseState
            Dim objMatrix As Matrix

            'Get the users mouse movement
            objState = mobjMouse.CurrentMouseState

            ' DirectInput reports mouse movement relative to the last read, so adding it builds
            ' the total angle. It accumulates whether or not a button is held.
            If objState.X <> 0 Then v3Skew.X += objState.X
            If objState.Y <> 0 Then v3Skew.Y += objState.Y

            ' Pitch is clamped short of 90 degrees either way, where the view would point straight
            ' up or down and flip.
            If v3Skew.Y < -89 Then v3Skew.Y = -89
            If v3Skew.Y > 89 Then v3Skew.Y = 89
            If objState.GetMouseButtons()(0) <> 0 And (objState.X <> 0 Or objState.Y <> 0) Then 'Pan the camera
                RotateCamera(Geometry.DegreeToRadian(v3Skew.X), Geometry.DegreeToRadian(v3Skew.Y), 0, True, 1)
            ElseIf mobjMouse.CurrentMouseState.GetMouseButtons()(1) <> 0 Then
            End If

            '=========================================================================================
            'Finished camera stuff now let`s do some drawing
            BeginScene()

            'Draw the skybox, notice its moved down and as a side effect the floor look very high
            SetWorldMatrix(Matrix.Multiply(Matrix.Identity, Matrix.Translation(0, -500, 0)))
            DrawMesh("Sky", True)

            objMatrix = Matrix.Identity
            objMatrix.Multiply(Matrix.Translation(0, -400, 0)) 'Move the floor down a little
            SetWorldMatrix(objMatrix)
            DrawMesh("Plane", True)
            ' Ticks are 100 ns, so 500000 is 50 ms, and the animation advances at most 20 times a
            ' second whatever the frame rate. The first frame always steps because lngUpdates
            ' starts at 0.
            If Now.Ticks > lngUpdates + 500000 Then
                fltLAngle += 0.1F
                fltCirlce += 5
                ' Keeps the orbit angle within 5 to 360. At 5 degrees per step, one orbit takes 72
                ' steps, about 3.6 seconds.
                If fltCirlce > 360 Then fltCirlce -= 360
                lngUpdates = Now.Ticks
            End If

            'Draw the spinning cube
            objMatrix = Matrix.Identity
            objMatrix.Multiply(Matrix.Translation(0, 0, 0)) 'Move to origin
            'Rotate the cube
            If mblnRotateLight Then objMatrix.Multiply(Matrix.RotationYawPitchRoll(fltLAngle, fltLAngle, 0))

            ' Multiply appends: objMatrix becomes objMatrix times the argument, so transforms
            ' apply in call order. The shadow below must repeat this same rotation to match the
            ' gear.
            SetWorldMatrix(objMatrix)
            ' The gear and its shadow share one mesh, so its material is reset to White every
            ' frame after the shadow set it to Black.
            SetMeshMaterial("Cube", 0, "White")
            DrawMesh("Cube")

            'Its time to do the voodoo
            v3MaxSkew.X = 0 + (Math.Cos(Geometry.DegreeToRadian(fltCirlce))) * 200
            ' Example: at 90 degrees X is 0 and Z is -100 + 200 = 100. At 0 degrees the light is
            ' at (200, 100, -100).
            v3MaxSkew.Z = -100 + (Math.Sin(Geometry.DegreeToRadian(fltCirlce))) * 200
            'First we define the plane that is to be shadowed
            '0 normal vector zero y vector
            Dim pln As New Plane(0, 1, 0, 0)
            'First we rotate the matrix
            objMatrix = Matrix.Identity
            'Rotate the cube
            If mblnRotateLight Then objMatrix.Multiply(Matrix.RotationYawPitchRoll(fltLAngle, fltLAngle, 0))
            'Now lets make the shadow
            Dim objShadow As Matrix = Matrix.Identity
            ' W = 0 makes Shadow treat the light as directional, projecting along the vector
            ' toward v3MaxSkew onto the plane y = 0 in model space.
            objShadow.Shadow(New Vector4(v3MaxSkew.X, v3MaxSkew.Y, v3MaxSkew.Z, 0), pln)
            'Add the shadow matrix to the rotational matrix
            objMatrix.Multiply(objShadow)
            'Move the shadow to where the light is and raise it up just a tad to not overlap the plane
            'and everything will work out just magically ;-)
            objMatrix.Multiply(Matrix.Translation(-v3MaxSkew.X, -399.9F, -v3MaxSkew.Z))
            ' The order is rotation, then flattening, then translation. A Y of -399.9 lays the
            ' shadow 0.1 above the floor at -400 so the two do not z-fight, and X and Z shift it
            ' opposite the light.
            SetWorldMatrix(objMatrix)
            SetMeshMaterial("Cube", 0, "Black") 'Set the material for shadows
            ' Textures are cleared so the shadow is drawn with the Black material alone.
            ClearTextures()     'Clear textures
            ' Flattening reverses the winding of some triangles, so culling would drop parts of
            ' the shadow.
            DrawMesh("Cube", , False) 'Dont use culling


            'Draw the positional light we use the sphere for the light
            objMatrix = Matrix.Identity
            ' Scaling comes before translation, so the sphere shrinks about its own centre and
            ' then moves to the light position.
            objMatrix.Multiply(Matrix.Scaling(0.15F, 0.15F, 0.15F)) 'Make it small
            objMatrix.Multiply(Matrix.Translation(v3MaxSkew))
            SetWorldMatrix(objMatrix)
            DrawMesh("Light", , False)

            'Draw some text
            DrawText(strMsg, 0, 0)

            'Finish the scene
            EndScene()
            System.Windows.Forms.Application.DoEvents()
        Loop
        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        mobjMouse.Dispose()
        mobjMouse = Nothing
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit( _
   Optional ByVal Windowed As Boolean = True, _
   Optional ByVal Software As Boolean = False, _
   Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        'Init other stuff

        'create the mouse
        mobjMouse = New DirectInput.Device(SystemGuid.Mouse)
        ' NonExclusive leaves the mouse shared with Windows, so the cursor and form clicks keep
        ' working. The level is set before Acquire.
        mobjMouse.SetCooperativeLevel(mobjForm, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
        mobjMouse.Acquire()

        'Load the skybox textures
        Textures.AddTexture("Dirt", LoadResourceImage("Dirt.png", "DX9Tools_Tester."))

        'Set up a camera
        AddCamera("Cam1", 0, 0, 250, 0, 0, 249, 0, 1, 0, 1.5707964F, 1, 10000, True)

        'Turn off lighting
        EnableLighting(False)

        'Set VertexType
        SetVertexFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1)

        'Sky box material and texture
        Materials.AddMaterial("White", System.Drawing.Color.White, System.Drawing.Color.White, True)
        'Material background used for shadow
        Materials.AddMaterial("Black", System.Drawing.Color.Black, System.Drawing.Color.Black, False)

        'Dont forget the backdrop
        LoadMesh("Sky", LoadResource("SkyBox.X", "DX9Tools_Tester."), MeshFlags.Managed)
        With ReturnMesh("Sky")
            .Materials.Add("White")
            .Textures.Add("Back")
        End With
        AddTexture("Back", LoadResourceImage("Bluespotlite.png", "DX9Tools_Tester."))

        'Special case define an event handler so that DXTools knows what to do when asked to
        'load a texture
        AddHandler GetEvents.LoadMesh, AddressOf LoadMeshHandler
        'Lets load us gear
        LoadMesh("Cube", LoadResource("Gear.X", "DX9Tools_Tester."), VertexFormats.Position Or VertexFormats.Texture1, MeshFlags.Managed)
        ' The handler is attached only around the gear's load, so the Plane and Light meshes load
        ' without it.
        RemoveHandler GetEvents.LoadMesh, AddressOf LoadMeshHandler 'Unplug the handler

        'The floor :>)
        LoadMesh("Plane", LoadResource("Plane.X", "DX9Tools_Tester."), MeshFlags.Managed)
        With ReturnMesh("Plane")
            .Materials.Add("White")
            .Textures.Add("Dirt")
        End With

        LoadMesh("Light", LoadResource("GeoSphere.X", "DX9Tools_Tester."), VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, MeshFlags.Managed)
        With ReturnMesh("Light")
            .Materials.Add("White")
            .Textures.Add("Back")
        End With

    End Sub
    'This mesh needs a special case so we define an event handler to do the work of extracting
    'the texture name
    Private Sub LoadMeshHandler(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Direct3D.Texture, ByRef TextureName As String)
        ' Only the file name is kept, so the embedded-resource lookup and the returned TextureName
        ' both use it.
        TextureName = System.IO.Path.GetFileName(TextureFilename) 'Cut out the path
        Dim tex As Texture = LoadResourceImage(TextureName, "DX9Tools_Tester.")
        ' Registered under the same TextureName passed back ByRef, so the mesh refers to this
        ' texture by that name.
        AddTexture(TextureName, tex)
    End Sub


    ''' <summary>
    ''' Keys come from form KeyDown events, which repeat while a key is held, so holding W keeps
    ''' moving the camera 8 units per repeat.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Escape
                mobjForm.Close()
            Case Windows.Forms.Keys.W 'Move forward
                MoveCameraForward(8)
            Case Windows.Forms.Keys.S 'move backward
                MoveCameraBackward(8)
            Case Windows.Forms.Keys.A 'strafe left
                PanCameraHorizontally(8)
            Case Windows.Forms.Keys.D 'strafe right
                PanCameraHorizontally(-8)
            Case Windows.Forms.Keys.Z 'strafe up
                PanCameraVertically(4)
            Case Windows.Forms.Keys.X 'strafe down
                PanCameraVertically(-4)
            Case Windows.Forms.Keys.R 'Rotate the light
                mblnRotateLight = Not mblnRotateLight

        End Select
    End Sub

#Region "IExample Members"
    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates how to do simple shadowing."
    End Function
    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New System.Drawing.Bitmap(Me.GetType(), "SimpleShadow.png")
    End Function
    Public Function GetName() As String Implements IExample.GetName
        Return "Simple Shadows"
    End Function
#End Region


End Class
