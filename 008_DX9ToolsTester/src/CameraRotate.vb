' Shows a skybox and a textured ground plane from a camera that the mouse turns and the keyboard
' moves. Mouse input comes from a DirectInput device polled once per frame. Its relative motion is
' summed into Rot, with the vertical angle clamped to ±89 degrees. That angle is applied to the
' camera only while the left button is held and the mouse is moving. Keyboard moves arrive
' separately through the form's KeyDown event. DoInit creates the mouse device, camera, textures,
' mesh and plane, and DoCleanUp releases the device before base cleanup.
Imports DXTTesterExt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput
Imports System.Windows.Forms

Partial Public Class CameraRotate
    Inherits BaseExample
    Implements IExample

    ''' <summary>
    ''' Polled each frame rather than driven by events, and disposed in DoCleanUp.
    ''' </summary>
    Private mobjMouse As DirectInput.Device

    Public Sub Run() Implements IExample.Run
        DoInit()
        Dim Msg As String
        Msg = "Left/Right mouse buttons rotate the camera" & vbNewLine & _
              "W/S Move forward and backward" & vbNewLine & _
              "A/D Strafe left and right" & vbNewLine & _
              "Z/X Strafe up and down" & vbNewLine

        ' Degrees. Rot accumulates every frame whether or not a button is held.
        Dim Rot As Vector3
        Do While mobjForm.Created
            DXTools.Graphics.BeginScene()

            ' The sky mesh is drawn 500 units down from the origin.
            DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Multiply(Matrix.Identity, Matrix.Translation(0, -500, 0)))
            DXTools.DrawingHelpers.DrawMesh("Sky", True, True)

            Dim mat As Matrix
            ' Rotating a quarter turn about X lays the XY-plane ground flat. It is then lowered 25
            ' units below the camera's height.
            mat = Matrix.Multiply(Matrix.Identity, Matrix.RotationX(CSng(Math.PI / 2)))
            mat.Multiply(Matrix.Translation(0, -25, 0))

            DXTools.GraphicsHelpers.SetWorldMatrix(mat)
            DXTools.DrawingHelpers.DrawVertexBuffer("Plane", "Dirt")

            Dim State As MouseState
            ' In DirectInput's default relative mode, X and Y are the movement since the last
            ' read, not a screen position.
            State = mobjMouse.CurrentMouseState
            If State.X <> 0 Then Rot.X += State.X
            If State.Y <> 0 Then Rot.Y += State.Y

            ' The vertical angle is clamped just short of straight up or down.
            If Rot.Y < -89 Then Rot.Y = -89
            If Rot.Y > 89 Then Rot.Y = 89

            ' Button 0 is the left button. The rotation is applied only while it is held and the
            ' mouse moved this frame.
            If State.GetMouseButtons()(0) <> 0 And (State.X <> 0 Or State.Y <> 0) Then
                DXTools.Cameras.RotateCamera(Geometry.DegreeToRadian(Rot.X), Geometry.DegreeToRadian(Rot.Y), 0)
            ElseIf mobjMouse.CurrentMouseState.GetMouseButtons()(1) <> 0 Then
            End If

            DXTools.DrawingHelpers.DrawText(Msg, 0, 0)
            DXTools.Graphics.EndScene()
            Application.DoEvents()
        Loop
        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' The DirectInput device is released before the base cleanup runs.
        mobjMouse.Dispose()
        mobjMouse = Nothing
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        MyBase.DoCleanUp()
    End Sub

    Protected Overloads Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = DepthFormat.D16)
        ' The Software and Depth arguments are ignored here. The base always gets hardware and
        ' D16.
        MyBase.DoInit(Windowed, False, Direct3D.DepthFormat.D16)
        mobjForm.Text = "Camera Rotate Example"

        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        mobjMouse = New DirectInput.Device(SystemGuid.Mouse)
        ' With Background and NonExclusive, the mouse is read even when the form lacks focus and
        ' is not taken from other programs.
        mobjMouse.SetCooperativeLevel(mobjForm, CooperativeLevelFlags.Background Or CooperativeLevelFlags.NonExclusive)
        mobjMouse.Acquire()

        DXTools.Textures.AddTexture("Dirt", LoadResourceImage("Dirt.png", "DX9Tools_Tester."))

        ' Eye at (0,0,−25) looking at (0,0,−24), so along +Z with Y up. The field of view is π/2,
        ' the aspect ratio 1, and the depth range 1 to 10000.
        DXTools.Cameras.AddCamera("Cam1", _
                            0, 0, -25, _
                            0, 0, -24, _
                            0, 1, 0, _
                                  CSng(Math.PI / 2), 1, 10000, True)

        DXTools.Graphics.SetCullMode(Direct3D.Cull.None)

        Dim M As New DXTools.Mesh
        M.Mesh = Direct3D.Mesh.FromStream(LoadResource("SkyBox.X", "DX9Tools_Tester."), MeshFlags.Managed, DXTools.Graphics.GetCurrentD3DDevice())
        ' The mesh refers to "White" and "Back" by name, and both are registered a few lines
        ' below, before the first frame is drawn.
        M.Materials.Add("White")
        M.Textures.Add("Back")
        DXTools.Meshes.AddMesh("Sky", M)


        DXTools.Materials.AddMaterial("White", Drawing.Color.White, Drawing.Color.White, True)
        DXTools.Textures.AddTexture("Back", LoadResourceImage("Bluespotlite.png", "DX9Tools_Tester."))
        SetupGeo()
    End Sub

    ''' <summary>
    ''' Builds "Plane": a 1000 x 1000 square in the XY plane, centred on the origin, as a triangle
    ''' list of 10 x 10 cells. Its texture repeats once per 100 units.
    ''' </summary>
    Private Sub SetupGeo()
        Dim Pts() As Vector3 = DXTools.GeoHelpers.CreatePlane(New Drawing.RectangleF(-500, -500, 1000, 1000), 10, 10)
        Dim Verts(Pts.Length - 1) As CustomVertex.PositionTextured

        For I As Integer = 0 To Pts.Length - 1
            ' Shifting by 500 and dividing by 100 maps −500..500 onto 0..10. For example, x = 0
            ' gives u = 5.
            Verts(I) = New CustomVertex.PositionTextured(Pts(I), (Pts(I).X + 500) / 100, (Pts(I).Y + 500) / 100)
        Next
        DXTools.VertexBuffers.CreateVertexBuffer("Plane", GetType(CustomVertex.PositionTextured), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleList)
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                mobjForm.Close()
            Case Keys.W
                ' Forward and backward moves are 8 units per key press. Horizontal pans are also
                ' 8, with D the negative of A.
                DXTools.Cameras.MoveCameraForward(8)
            Case Keys.S
                DXTools.Cameras.MoveCameraBackward(8)
            Case Keys.A
                DXTools.Cameras.PanCameraHorizontally(8)
            Case Keys.D
                DXTools.Cameras.PanCameraHorizontally(-8)
            Case Keys.Z
                ' Vertical pans use a smaller step of 4 units.
                DXTools.Cameras.PanCameraVertically(4)
            Case Keys.X
                DXTools.Cameras.PanCameraVertically(-4)
        End Select
    End Sub

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Mostly complete but still a work in progress... Checkout the skybox!"
    End Function

    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New Drawing.Bitmap(Me.GetType(), "CameraRotate.png")
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Camera Rotate"
    End Function
End Class
