' Draws a sky plane high above and a dirt plane far below a blue sphere with a white wireframe
' overlay, while the camera is steered by mouse and keyboard. DoInit creates a DirectInput mouse,
' the materials, the textures and the Plane and GeoSphere meshes, and sets Repeat from the
' device's texture-repeat limit. Each frame draws the one Sky mesh twice, changing its world
' matrix, texture matrix and texture between the two draws. It then draws the sphere and reads the
' mouse to turn the camera. Form_KeyDown moves the camera and swaps SkyTex, which takes effect on
' the next frame.
Imports DXTTesterExt

Imports lanlaFen
Imports System.Math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class SkyPlane
    Inherits BaseExample
    Implements IExample

    Dim mobjMouse As DirectInput.Device
    ''' <summary>
    ''' Starts at 1 and is replaced in DoInit by the device's MaxTextureRepeat minus one; it scales
    ''' both planes and their texture coordinates.
    ''' </summary>
    Dim Repeat As Integer = 1
    ''' <summary>
    ''' Texture key for the upper plane; Space toggles it between SkyDay and SkyNight.
    ''' </summary>
    Dim SkyTex As String = "SkyDay"

    Public Sub Run() Implements IExample.Run
        DoInit(True)

        Dim Info As String

        Info = "Left/Right mouse buttons rotate the camera" & vbNewLine
        Info &= "W/S Move forward and backward" & vbNewLine
        Info &= "A/D Strafe left and right" & vbNewLine
        Info &= "Z/X Strafe up and down" & vbNewLine


        ' Count2 makes the stage-0 texture matrix set below act on two texture coordinates.
        DXTools.GraphicsHelpers.SetTextureTransform(0, Direct3D.TextureTransform.Count2)

        Do While mobjForm.Created
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            ' The planes are drawn as a backdrop without depth testing, which is restored before
            ' the sphere.
            DXTools.Graphics.EnableZBuffer(False)

            Dim _m As Matrix = Matrix.Identity

            ' Each Multiply appends to _m. The plane is scaled first, then flipped 180 degrees
            ' about X so it faces down, then raised to y = 100000.
            _m.Multiply(Matrix.Scaling(Repeat, Repeat, Repeat))
            _m.Multiply(Matrix.RotationX(Geometry.DegreeToRadian(180)))
            _m.Multiply(Matrix.Translation(0, CSng(100000), 0))

            DXTools.GraphicsHelpers.SetWorldMatrix(_m)

            ' Texture coordinates are scaled by Repeat/1000 here and by Repeat/100 for the ground,
            ' so the dirt tiles ten times as often. For example, Repeat 8191 gives about 8.2 and
            ' 81.9.
            DXTools.GraphicsHelpers.SetTextureMatrix(Matrix.Multiply(Matrix.Identity(), Matrix.Scaling(Repeat / 1000.0F, Repeat / 1000.0F, 1)), Direct3D.TransformType.Texture0)

            DXTools.Meshes.SetMeshTexture("Sky", 0, SkyTex)

            DXTools.DrawingHelpers.DrawMesh("Sky", True, True)


            _m = Matrix.Identity

            _m.Multiply(Matrix.Scaling(Repeat, Repeat, Repeat))
            _m.Multiply(Matrix.Translation(0, CSng(-100000), 0))

            DXTools.GraphicsHelpers.SetWorldMatrix(_m)

            DXTools.GraphicsHelpers.SetTextureMatrix(Matrix.Multiply(Matrix.Identity(), Matrix.Scaling(Repeat / 100.0F, Repeat / 100.0F, 1)), Direct3D.TransformType.Texture0)

            DXTools.Meshes.SetMeshTexture("Sky", 0, "Dirt")

            DXTools.DrawingHelpers.DrawMesh("Sky", True, True)

            DXTools.Graphics.EnableZBuffer(True)
            ' Drops the plane textures so the sphere shows only its material.
            DXTools.Graphics.ClearTextures()

            DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Identity)

            DXTools.Materials.ApplyMaterial("Blue")
            DXTools.DrawingHelpers.DrawMesh("Sphere", True, False)

            ' The white wireframe pass goes over the solid blue sphere, and fill mode is set back
            ' to solid for the next frame's planes.
            DXTools.Graphics.SetFillMode(Direct3D.FillMode.WireFrame)
            DXTools.Materials.ApplyMaterial("White")
            DXTools.DrawingHelpers.DrawMesh("Sphere", False, False)
            DXTools.Graphics.SetFillMode(Direct3D.FillMode.Solid)


            ' Lets get our mouse buttons
            Dim ypos As Vector3
            ' ypos has no initializer, so in VB it keeps its value between loop passes and sums
            ' the mouse movement of every frame.
            Dim mouse As DirectInput.MouseState

            mouse = mobjMouse.CurrentMouseState
            ' DirectInput reports relative movement by default, so X and Y are the change since
            ' the last read.
            If mouse.X <> 0 Then
                ypos.X += mouse.X ' Allows you to do things on either button

            End If
            If mouse.Y <> 0 Then
                ypos.Y += mouse.Y ' Allows you to do things on either button
            End If
            ' Clamping to ±89 keeps the pitch short of pointing straight up or down.
            If ypos.Y < -89 Then
                ypos.Y = -89
            End If
            If ypos.Y > 89 Then
                ypos.Y = 89
            End If

            ' The camera turns only while the first button's state byte is nonzero and the mouse
            ' moved this frame.
            If mouse.GetMouseButtons(0) <> Nothing And (mouse.X <> 0 Or mouse.Y <> 0) Then

                DXTools.Cameras.RotateCamera(Geometry.DegreeToRadian(ypos.X), Geometry.DegreeToRadian(ypos.Y), 0, True, 1)
            Else
                mouse = mobjMouse.CurrentMouseState

            End If

            DXTools.DrawingHelpers.DrawText(Info, 0, 0, Color.Red)

            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)
            Application.DoEvents()
        Loop

        DoCleanUp()

    End Sub
    Protected Overrides Sub DoCleanUp()
        mobjMouse.Dispose()
        mobjMouse = Nothing

        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        MyBase.DoCleanUp()
    End Sub
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)

        mobjForm.Text = GetName() & " Example"

        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        mobjMouse = New DirectInput.Device(DirectInput.SystemGuid.Mouse)
        ' Background with NonExclusive lets the mouse be read while the form lacks focus, without
        ' taking it from other programs.
        mobjMouse.SetCooperativeLevel(mobjForm, DirectInput.CooperativeLevelFlags.Background Or DirectInput.CooperativeLevelFlags.NonExclusive)
        mobjMouse.Acquire()

        DXTools.Textures.AddTexture("Dirt", LoadResourceImage("Dirt.png", "DX9Tools_Tester."))

        DXTools.Lights.SetAmbientLighting(Color.FromArgb(128, 128, 128))
        ' Colours come from the applied material rather than from vertex colours, lit by mid-grey
        ' ambient light.
        DXTools.Graphics.GetCurrentD3DDevice.RenderState.AmbientMaterialSource = Direct3D.ColorSource.Material
        DXTools.Graphics.GetCurrentD3DDevice.RenderState.DiffuseMaterialSource = Direct3D.ColorSource.Material

        DXTools.Cameras.AddCamera("Cam1", 0, 0, -100, 0, 0, -99, 0, 1, 0, 1.5707964F, 1, 10000, True)

        Repeat = DXTools.Graphics.GetCurrentD3DDevice.DeviceCaps.MaxTextureRepeat - 1

        DXTools.GeoHelpers.LoadMesh("Sky", LoadResource("Plane.X", "DX9Tools_Tester."), Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Texture1, Direct3D.MeshFlags.Managed)
        ' The file's own materials and textures are replaced by names registered below; Run then
        ' changes texture slot 0 before each draw.
        With DXTools.Meshes.ReturnMesh("Sky")
            .Materials.Clear()
            .Textures.Clear()

            .Materials.Add("White")
            .Textures.Add("SkyDay")
        End With

        DXTools.GeoHelpers.LoadMesh("Sphere", LoadResource("GeoSphere.X", "DX9Tools_Tester."), Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Texture1, Direct3D.MeshFlags.Managed)
        With DXTools.Meshes.ReturnMesh("Sphere")
            .Materials.Clear()
            .Textures.Clear()

            .Materials.Add("Blue")

        End With

        DXTools.Materials.AddMaterial("White", Color.White, Color.White, True)
        DXTools.Materials.AddMaterial("Blue", Color.Blue, Color.Blue, False)

        DXTools.Textures.AddTexture("SkyNight", LoadResourceImage("Stars.png", "DX9Tools_Tester."))
        DXTools.Textures.AddTexture("SkyDay", LoadResourceImage("Clouds.jpg", "DX9Tools_Tester."))

    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Global.System.Windows.Forms.Keys.Escape
                mobjForm.Close()
            Case Global.System.Windows.Forms.Keys.W
                DXTools.Cameras.MoveCameraForward(8)
            Case Global.System.Windows.Forms.Keys.S
                DXTools.Cameras.MoveCameraBackward(8)
            Case Global.System.Windows.Forms.Keys.A
                DXTools.Cameras.PanCameraHorizontally(8)
            Case Global.System.Windows.Forms.Keys.D
                DXTools.Cameras.PanCameraHorizontally(-8)
            Case Global.System.Windows.Forms.Keys.Z
                DXTools.Cameras.PanCameraVertically(4)
            Case Global.System.Windows.Forms.Keys.X
                DXTools.Cameras.PanCameraVertically(-4)
            Case Global.System.Windows.Forms.Keys.Space
                ' Only the name changes here; the new texture appears when Run next calls
                ' SetMeshTexture.
                If SkyTex = "SkyDay" Then
                    SkyTex = "SkyNight"
                Else
                    SkyTex = "SkyDay"
                End If

        End Select
    End Sub
    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates how to implement a sky plane!"
    End Function
    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Sky Plane"
    End Function
End Class
