' Draws a full-window background texture, then a square lens that follows the mouse and distorts
' the background beneath it through bump environment mapping. DoInit loads "Back", builds the
' "Bump" offset map with CreateBumpMap and fills both quads in client pixels. Run checks that the
' device can bump-map and returns early if not. Each frame it draws the background, then sets up
' stage 0 to offset the lookup of "Back" in stage 1. A texture matrix turns camera-space position
' into background texture coordinates. The mouse handler only stores the cursor position, which
' the world matrix uses to move the lens; a click or any key closes the form.
Imports DXTTesterExt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput
Imports System.Windows.Forms

Public Class BumpLens
    Inherits BaseExample
    Implements IExample

    ''' <summary>
    ''' The flag order must match the field order of the matching structure below, because
    ''' DrawUserPrimitives reads those structures as raw vertices. Here that is a position followed
    ''' by two texture coordinate pairs.
    ''' </summary>
    Private Const D3DFVF_BUMPVERTEX As Direct3D.VertexFormats = Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Texture2
    ''' <summary>
    ''' Position, then a packed diffuse colour, then one texture coordinate pair, in the same order
    ''' as BACKGROUNDVERTEX.
    ''' </summary>
    Private Const D3DFVF_BACKGROUNDVERTEX As Direct3D.VertexFormats = Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Diffuse Or Direct3D.VertexFormats.Texture1

    ''' <summary>
    ''' The first UV pair samples the bump map in stage 0. The second pair is declared for stage 1,
    ''' which takes its coordinates from camera-space position instead.
    ''' </summary>
    Private Structure BUMPVERTEX
        Dim p As Vector3
        Dim tu1, tv1 As Single
        Dim tu2, tv2 As Single
    End Structure
    Private Structure BACKGROUNDVERTEX
        Dim p As Vector3
        Dim color As Integer
        Dim tu, tv As Single
    End Structure

    ''' <summary>
    ''' Lens centre in client pixels, written by Form_MouseMove and read each frame for the world
    ''' translation.
    ''' </summary>
    Private MousePos As Drawing.Point
    ''' <summary>
    ''' Four corners drawn as a two-triangle strip.
    ''' </summary>
    Private vLens(3) As BUMPVERTEX
    Private vBackground(3) As BACKGROUNDVERTEX
    Public Sub Run() Implements IExample.Run
        Dim bUsePixelShader As Boolean
        Dim matMapToTextureSpace, matTemp, matView, matProj As Matrix
        Dim matWorld As Matrix
        Dim vEyePt, vFromLight As Vector3
        Dim lxz As Single
        Dim dev As Direct3D.Device

        DoInit()
        dev = DXTools.Graphics.GetCurrentD3DDevice()

        ' Check for hardware support of bump mapping
        With dev.CreationParameters
            If .Behavior.PureDevice Then

            End If
        End With

        With dev.DeviceCaps
            ' Without bump environment mapping, the example shows a message, cleans up and returns
            ' before entering the loop.
            If Not (.TextureOperationCaps.SupportsBumpEnvironmentMap) Then
                MsgBox("The hardware does not seem to support bump mapping.")
                DoCleanUp()
                Exit Sub
            End If
        End With

        Do While mobjForm.Created
            DXTools.Graphics.BeginScene()
            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle)

            ' Draw the background image
            DXTools.Textures.ApplyTexture(0, "Back")
            ' Stage 0 outputs the texture colour unchanged and stage 1 is turned off, so the
            ' background is drawn without modulation.
            dev.TextureState(0).ColorArgument1 = TextureArgument.TextureColor
            dev.TextureState(0).ColorOperation = TextureOperation.SelectArg1
            dev.TextureState(1).ColorOperation = TextureOperation.Disable

            dev.VertexFormat = D3DFVF_BACKGROUNDVERTEX
            ' Two primitives in a triangle strip use all four vertices.
            dev.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, vBackground)

            ' Draw the bumped lens
            DXTools.Textures.ApplyTexture(0, "Bump")
            DXTools.Textures.ApplyTexture(1, "Back")

            ' Stage 0 setup
            dev.TextureState(0).ColorOperation = TextureOperation.BumpEnvironmentMap
            dev.TextureState(0).ColorArgument1 = TextureArgument.TextureColor

            dev.TextureState(0).ColorArgument2 = TextureArgument.Current
            dev.TextureState(0).AlphaOperation = TextureOperation.Disable
            ' The 2x2 bump matrix scales both offsets by 0.2 with no cross terms. A full-strength
            ' offset near 1.0 therefore shifts the lookup by about 0.2 of the background texture.
            dev.TextureState(0).BumpEnvironmentMaterial00 = 0.2F
            dev.TextureState(0).BumpEnvironmentMaterial01 = 0.0F
            dev.TextureState(0).BumpEnvironmentMaterial10 = 0.0F
            dev.TextureState(0).BumpEnvironmentMaterial11 = 0.2F
            dev.TextureState(0).BumpEnvironmentLuminanceScale = 1.0F
            dev.TextureState(0).BumpEnvironmentLuminanceOffset = 0

            ' Stage 1 setup
            dev.TextureState(1).ColorOperation = TextureOperation.SelectArg1
            ' Stage 1 outputs the background colour read at the shifted coordinates.
            dev.TextureState(1).ColorArgument1 = TextureArgument.TextureColor
            dev.TextureState(1).ColorArgument2 = TextureArgument.Current
            dev.TextureState(1).AlphaOperation = TextureOperation.Disable

            ' Create the matrix that handles the offset and scaling to center and
            ' fit the lens map on the background.

            If dev.DeviceCaps.TextureCaps.SupportsProjected Then
                ' This path outputs u = 0.5·P11·x + 0.5·P33·z, v = −0.5·P22·y + 0.5·P33·z and w =
                ' P33·z from the camera-space position. The Projected flag divides by w, giving u
                ' = 0.5·P11·x/(P33·z) + 0.5. A point on the view axis (x = 0) therefore lands on u
                ' = 0.5. The negative v scale flips the vertical axis.
                matMapToTextureSpace.M11 = +0.5F
                matMapToTextureSpace.M12 = +0.0F
                matMapToTextureSpace.M13 = +0.0F
                matMapToTextureSpace.M21 = +0.0F
                matMapToTextureSpace.M22 = -0.5F
                matMapToTextureSpace.M23 = +0.0F
                matMapToTextureSpace.M31 = +0.5F
                matMapToTextureSpace.M32 = +0.5F
                matMapToTextureSpace.M33 = +1.0F
                matMapToTextureSpace.M41 = +0.0F
                matMapToTextureSpace.M42 = +0.0F
                matMapToTextureSpace.M43 = +0.0F
                Call DXTools.GraphicsHelpers.GetProjectionMatrix(matProj)
                matMapToTextureSpace.M11 = matMapToTextureSpace.M11 * matProj.M11
                matMapToTextureSpace.M22 = matMapToTextureSpace.M22 * matProj.M22
                matMapToTextureSpace.M31 = matMapToTextureSpace.M31 * matProj.M33
                matMapToTextureSpace.M32 = matMapToTextureSpace.M32 * matProj.M33
                matMapToTextureSpace.M33 = matMapToTextureSpace.M33 * matProj.M33
                DXTools.GraphicsHelpers.SetTextureMatrix(matMapToTextureSpace, TransformType.Texture1)
                DXTools.GraphicsHelpers.SetTextureTransform(1, Direct3D.TextureTransform.Count3 Or Direct3D.TextureTransform.Projected)
                ' Texture set 1 takes its input from the camera-space vertex position instead of
                ' the vertex's stored UV.
                dev.TextureState(1).TextureCoordinateIndex = 1 Or Direct3D.TextureCoordinateIndex.CameraSpacePosition
            Else
                Dim vFromEye, vBump As Vector3

                ' With no projective division available, the offset 0.5 goes in the translation
                ' row (M41, M42) and the z row stays zero, so depth is ignored.
                matMapToTextureSpace.M11 = 0.5F
                matMapToTextureSpace.M12 = 0.0F
                matMapToTextureSpace.M21 = 0.0F
                matMapToTextureSpace.M22 = -0.5F
                matMapToTextureSpace.M31 = 0.0F
                matMapToTextureSpace.M32 = 0.0F
                matMapToTextureSpace.M41 = 0.5F
                matMapToTextureSpace.M42 = 0.5F

                Call DXTools.GraphicsHelpers.GetViewMatrix(matView)
                Call DXTools.GraphicsHelpers.GetProjectionMatrix(matProj)
                ' The translation row of the view matrix serves as the eye-to-origin distance lxz,
                ' one fixed depth for the whole lens.
                vFromEye = New Vector3(matView.M41, matView.M42, matView.M43)
                lxz = vFromEye.Length()

                ' Divides the projection scale by the clip-space w at that single depth (P33·lxz +
                ' P34), standing in for the per-vertex divide of the other path.
                matMapToTextureSpace.M11 *= matProj.M11 / (matProj.M33 * lxz + matProj.M34)
                matMapToTextureSpace.M22 *= matProj.M22 / (matProj.M33 * lxz + matProj.M34)

                DXTools.GraphicsHelpers.SetTextureMatrix(matMapToTextureSpace, TransformType.Texture1)
                DXTools.GraphicsHelpers.SetTextureTransform(1, Direct3D.TextureTransform.Count2)
                dev.TextureState(1).TextureCoordinateIndex = 1 Or Direct3D.TextureCoordinateIndex.CameraSpacePosition
            End If

            matWorld = Matrix.Identity
            ' The lens quad is centred on the origin, so translating by the cursor position
            ' centres it under the mouse.
            matWorld.Multiply(Matrix.Translation(MousePos.X, MousePos.Y, 0))

            DXTools.GraphicsHelpers.SetWorldMatrix(matWorld)

            dev.VertexFormat = D3DFVF_BUMPVERTEX

            ' Validated after all stage states are set, so it checks the exact combination about
            ' to be drawn.
            Dim vd As ValidateDeviceParams = dev.ValidateDevice()

            If vd.Result <> ResultCode.Success Then
                ' Once set, the flag is never cleared, so the warning stays for the rest of the
                ' run.
                bUsePixelShader = True
            End If

            dev.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, vLens)


            If bUsePixelShader Then
                DXTools.DrawingHelpers.DrawText("Warning: Device validation failed.  Rendering may not look right.", 2, mobjForm.ClientSize.Height - 40, Drawing.Color.Red)
            End If

            DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 50, 50, Drawing.Color.White)
            DXTools.Graphics.EndScene()
            Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' Guarded so cleanup also works when the form was never created.
        If mobjForm IsNot Nothing Then
            RemoveHandler Me.mobjForm.Click, AddressOf Form_Click
            RemoveHandler Me.mobjForm.KeyDown, AddressOf Form_KeyDown
            RemoveHandler Me.mobjForm.MouseMove, AddressOf Form_MouseMove
        End If
        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Loads "Back", builds the "Bump" lens map and the two quads in client pixels: the background
    ''' over the whole client area and a 256 pixel lens centred on its origin.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove

        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)
        DXTools.Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))
        DXTools.Textures.AddTexture("Bump", CreateBumpMap(256))

        ' The background is sized to the client area at start-up and is not resized later.
        Dim W As Single = mobjForm.ClientSize.Width
        Dim H As Single = mobjForm.ClientSize.Height
        ' The corner order (0,0), (1,0), (0,1), (1,1) makes a valid two-triangle strip. The same
        ' unit coordinates serve as UVs and, after scaling, as positions.
        Dim Corners() As Drawing.PointF = {New Drawing.PointF(0, 0), New Drawing.PointF(1, 0), New Drawing.PointF(0, 1), New Drawing.PointF(1, 1)}
        For I As Integer = 0 To 3
            vBackground(I).p = New Vector3(Corners(I).X * W, Corners(I).Y * H, 0)
            vBackground(I).color = Drawing.Color.White.ToArgb
            vBackground(I).tu = Corners(I).X
            vBackground(I).tv = Corners(I).Y

            ' Subtracting 0.5 before scaling puts the lens corners at ±128 around the origin.
            vLens(I).p = New Vector3((Corners(I).X - 0.5F) * 256, (Corners(I).Y - 0.5F) * 256, 0)
            vLens(I).tu1 = Corners(I).X
            vLens(I).tv1 = Corners(I).Y
            vLens(I).tu2 = Corners(I).X
            vLens(I).tv2 = Corners(I).Y
        Next
        ' Starts the lens in the centre so it is visible before the mouse moves.
        MousePos = New Drawing.Point(CInt(W / 2), CInt(H / 2))
    End Sub

    ''' <summary>
    ''' A V8U8 map that bends lookups toward the centre inside a circle touching its edges: the
    ''' offset grows with the distance from the centre and fades out at the rim.
    ''' </summary>
    Private Function CreateBumpMap(ByVal Size As Integer) As Texture
        ' A single mip level in V8U8, so each texel holds two signed bytes, one per offset.
        Dim Tex As New Texture(DXTools.Graphics.GetCurrentD3DDevice(), Size, Size, 1, Usage.None, Format.V8U8, Pool.Managed)
        ' The locked data is read as one Short per texel, Size × Size in total.
        Dim Data() As Short = CType(Tex.LockRectangle(GetType(Short), 0, LockFlags.None, Size * Size), Short())
        Dim fx, fy, r2 As Single
        Dim du, dv As Integer

        For Y As Integer = 0 To Size - 1
            For X As Integer = 0 To Size - 1
                ' Maps the pixel index 0..Size−1 onto −1..1. With Size = 256, X = 0 gives −1 and X
                ' = 255 gives 1.
                fx = 2.0F * X / (Size - 1) - 1
                fy = 2.0F * Y / (Size - 1) - 1
                ' r2 < 1 selects the disc touching the map edges. Texels outside it keep a zero
                ' offset.
                r2 = fx * fx + fy * fy
                du = 0 : dv = 0
                If r2 < 1 Then
                    ' Because |fx|·(1−r2) stays below 1, the result fits a signed byte. For
                    ' example, fx = 0.5, fy = 0 gives r2 = 0.25 and du = CInt(−47.625) = −48.
                    du = CInt(-fx * 127 * (1 - r2))
                    dv = CInt(-fy * 127 * (1 - r2))
                End If
                ' U is the low byte and V the high byte, each a signed byte.
                Dim n As Integer = ((dv And &HFF) << 8) Or (du And &HFF)
                ' A negative dv sets the top bit, so n is brought into Short's signed range before
                ' CShort. For example, dv = −1 and du = 0 gives 0xFF00 = 65280, stored as −256.
                If n > Short.MaxValue Then n -= 65536
                Data(Y * Size + X) = CShort(n)
            Next
        Next
        ' The rectangle must be unlocked before the texture can be used for drawing.
        Tex.UnlockRectangle(0)
        Return Tex
    End Function

    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MousePos = e.Location
    End Sub
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closing the form ends the Run loop, which then cleans up.
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub
    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates how to use bump mapping to create a lens effect. (Requires hardware support to run)"
    End Function

    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        ' This example supplies no preview image.
        Return Nothing
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Lens effect"
    End Function
End Class
