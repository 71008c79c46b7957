Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class QuaternionsDemo
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Unlike the other scenes, this does not check mobjForm for Nothing, so DoInit must have run
    ''' first.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()

        'Remove event handlers
        RemoveHandler mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        RemoveHandler mobjForm.MouseDown, AddressOf Me.Form_MouseDown
        RemoveHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        'Let our base class do some work
        MyBase.DoCleanUp()

    End Sub

    Private mobjLastMousePos As System.Drawing.Point
    ''' <summary>
    ''' Angles are in degrees. X is used as yaw, Y as pitch and Z as roll by both matrix builders.
    ''' </summary>
    Dim Rotation As Vector3

    ''' <summary>
    ''' Windowed is passed through, but software mode and the depth format are fixed.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)

        'Let our base class handle some stuff
        MyBase.DoInit(Windowed, False, Direct3D.DepthFormat.D16)

        'Setup window
        mobjForm.Text = GetName() & " Example"

        'Track mouse events
        AddHandler mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        ' The mouse buttons drive the rotation, so clicking does not close this scene. Only Escape
        ' closes it.
        AddHandler mobjForm.MouseDown, AddressOf Me.Form_MouseDown
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        'Load some textures
        DXTools.Textures.AddTexture("Dirt", LoadResourceImage("Dirt.png", "DX9Tools_Tester."))

        'Create camera
        DXTools.Cameras.AddCamera("Cam1", 0, 0, 250, 0, 0, 249, 0, 1, 0, 1.5707964F, 1, 10000, True)

        'Turn off lighting
        DXTools.Lights.EnableLighting(False)

        'Load the skybox
        DXTools.GeoHelpers.LoadMesh("Sky", LoadResource("SkyBox.X", "DX9Tools_Tester."), Direct3D.MeshFlags.Managed)

        'Get reference to the mesh
        Dim objMesh As DXTools.Mesh = DXTools.Meshes.ReturnMesh("Sky")

        'Add a prototype material for the mesh
        objMesh.Materials.Add("White")

        'Add a texture for the mesh
        objMesh.Textures.Add("Back")

        'Create a prototype material
        DXTools.Materials.AddMaterial("White", Color.White, Color.White, True)

        'Load a texture
        DXTools.Textures.AddTexture("Back", LoadResourceImage("Bluespotlite.png", "DX9Tools_Tester."))

        'We need our own mesh loader for the Gear mesh, since the dev didn't include a texture in the mesh file 
        AddHandler DXTools.General.GetEvents().LoadMesh, AddressOf Me.LoadMeshHandler

        'Load the mesh
        DXTools.GeoHelpers.LoadMesh("Cube", LoadResource("Gear.X", "DX9Tools_Tester."), Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Texture1, Direct3D.MeshFlags.Managed)

        'Remove the mesh loader
        RemoveHandler DXTools.General.GetEvents().LoadMesh, AddressOf Me.LoadMeshHandler

        'Load the mesh
        DXTools.GeoHelpers.LoadMesh("Plane", LoadResource("Plane.X", "DX9Tools_Tester."), Direct3D.MeshFlags.Managed)

        'Get reference to the mesh
        objMesh = DXTools.Meshes.ReturnMesh("Plane")

        'Add a prototype material for the mesh
        objMesh.Materials.Add("White")

        'Add a texture for the mesh
        objMesh.Textures.Add("Dirt")

    End Sub

    ''' <summary>
    ''' Called only while the Gear mesh loads. Only the file name is kept from the texture path in
    ''' the mesh file; for example, "tex\gear.png" becomes "gear.png". That name is then loaded from
    ''' the embedded resources and registered. Only TextureName is passed back.
    ''' </summary>
    Private Sub LoadMeshHandler(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Direct3D.Texture, ByRef TextureName As String)

        'Load manual textures
        TextureName = IO.Path.GetFileName(TextureFilename)

        'Load texture
        Dim objTexture As Direct3D.Texture = LoadResourceImage(TextureName, "DX9Tools_Tester.")

        'Add texture to the system
        DXTools.Textures.AddTexture(TextureName, objTexture)

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Only Escape closes the form. All other keys are ignored.
        Select Case (e.KeyCode)

            'Close the form
            Case Is = Windows.Forms.Keys.Escape : mobjForm.Close()

        End Select

    End Sub

    ' A press turns the object at once, as a drag does, and keeps where it was made.
    Private Sub Form_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        mobjLastMousePos = e.Location
        Form_MouseMove(sender, e)
    End Sub

    ''' <summary>
    ''' While a button is held, one axis is set to the cursor's X position in client pixels. The
    ''' angle is absolute, not added to the previous value.
    ''' </summary>
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'Random code all the time...
        With e

            ' Button is a flags value, so when two buttons are pressed together none of these
            ' cases match and nothing changes.
            Select Case (.Button)

                Case Is = Windows.Forms.MouseButtons.Left

                    Rotation.X = e.X

                    ' Only one wrap step is applied. 400 becomes 40, but 800 becomes 440. An X of
                    ' -30 becomes 330.
                    If (Rotation.X > 359) Then Rotation.X -= 360

                    If (Rotation.X < 0) Then Rotation.X += 360

                Case Is = Windows.Forms.MouseButtons.Right

                    Rotation.Y = e.X

                    If (Rotation.Y > 359) Then Rotation.Y -= 360

                    If (Rotation.Y < 0) Then Rotation.Y += 360

                Case Is = Windows.Forms.MouseButtons.Middle

                    Rotation.Z = e.X

                    If (Rotation.Z > 359) Then Rotation.Z -= 360

                    If (Rotation.Z < 0) Then Rotation.Z += 360

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Builds the rotation as a plain yaw-pitch-roll matrix from the degree angles. Multiplying by
    ''' the identity leaves it unchanged.
    ''' </summary>
    Private Function BuildEruler(ByVal Rot As Vector3) As Matrix

        'Set it as the identity matrix
        Dim objNew As Matrix = Matrix.Identity

        'Multiply in the rotations
        objNew.Multiply(Matrix.RotationYawPitchRoll(Direct3D.Geometry.DegreeToRadian(Rot.X), Direct3D.Geometry.DegreeToRadian(Rot.Y), Direct3D.Geometry.DegreeToRadian(Rot.Z)))

        'Return result
        Return objNew

    End Function

    ''' <summary>
    ''' Uses the same three angles, but builds a quaternion first and then converts it to a matrix.
    ''' This is for side-by-side comparison with BuildEruler.
    ''' </summary>
    Private Function BuildQuaderminion(ByVal Rot As Vector3) As Matrix

        'Set it as the identity matrix
        Dim objNew As Matrix = Matrix.Identity

        'Multiply in the rotation
        objNew.Multiply(Matrix.RotationQuaternion(Quaternion.RotationYawPitchRoll(Direct3D.Geometry.DegreeToRadian(Rot.X), Direct3D.Geometry.DegreeToRadian(Rot.Y), Direct3D.Geometry.DegreeToRadian(Rot.Z))))

        'Return result
        Return objNew

    End Function

#Region "IExample Members"

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        'Return a description of this example
        Return "Demonstrates how to use quaderminions."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        'Return nothing
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        'Return the name of the example
        Return "Quaternions Demo"
    End Function

    ''' <summary>
    ''' Each frame draws the sky, the ground plane at y = -400, then the same "Cube" gear twice: the
    ''' quaternion version at x = -100 and the Euler version at x = +100.
    ''' </summary>
    Public Sub Run() Implements DXTTesterExt.IExample.Run

        'Init our vars
        DoInit()

        'Loop
        While (mobjForm.Created = True)

            'Get display text
            Dim strDisp As String = "Left/Right/Middle mouse buttons rotate the object" & vbNewLine & "Rotation: " & Rotation.X.ToString() & ", " & Rotation.Y.ToString() & ", " & Rotation.Z.ToString() & vbNewLine

            'Start scene
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            'Draw the sky
            DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Multiply(Matrix.Identity(), Matrix.Translation(0, -500, 0)))

            'Draw sky
            DXTools.DrawingHelpers.DrawMesh("Sky", True, True)

            'Matrix
            Dim objMatrix As Matrix

            'Draw the plane
            objMatrix = Matrix.Identity

            'Move the object to a location to view
            objMatrix.Multiply(Matrix.Translation(0, -400, 0))
            ' Direct3D uses row vectors, so matrices apply left to right. Rotation must come
            ' before translation so each gear spins about its own origin rather than orbiting the
            ' scene origin.
            DXTools.GraphicsHelpers.SetWorldMatrix(objMatrix)

            'Draw mesh
            DXTools.DrawingHelpers.DrawMesh("Plane", True, True)

            'Draw Quaderminion cube
            objMatrix = Matrix.Identity

            'Multiply the rotation in to the matrix
            objMatrix.Multiply(BuildQuaderminion(Rotation))

            'Move the object to a location to view
            objMatrix.Multiply(Matrix.Translation(-100, 0, 0))
            ' The quaternion gear sits to the left.
            DXTools.GraphicsHelpers.SetWorldMatrix(objMatrix)

            'Draw mesh
            DXTools.DrawingHelpers.DrawMesh("Cube", True, True)

            'Draw erulered cube
            objMatrix = Matrix.Identity

            'Multiply the rotation in to the matrix
            objMatrix.Multiply(BuildEruler(Rotation))

            'Move the object to a location to view
            objMatrix.Multiply(Matrix.Translation(100, 0, 0))
            ' The Euler gear sits to the right and uses the same Rotation value, so any difference
            ' comes only from how the matrix is built.
            DXTools.GraphicsHelpers.SetWorldMatrix(objMatrix)

            'Draw mesh
            DXTools.DrawingHelpers.DrawMesh("Cube", True, True)

            'Draw text
            DXTools.DrawingHelpers.DrawText(strDisp, 0, 0)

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
