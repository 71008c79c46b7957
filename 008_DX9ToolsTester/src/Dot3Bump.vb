Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System

''' <summary>
''' This class demonstrates how to do Dot3 Bump Mapping. 
''' </summary>
''' <remarks>
''' This code was converted from VB6. 
''' </remarks>
Public Class Dot3Bump
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

#Region "Private structures"

    ''' <summary>
    ''' Fields must follow FVF's order and sizes: position, diffuse, specular, one UV pair, 28 bytes
    ''' per vertex. There is no rhw field because FVF uses untransformed positions.
    ''' </summary>
    Private Structure TLVERTEX
        Dim X, Y, Z As Single
        Dim Color As Integer
        Dim Specular As Integer
        Dim tu, tv As Single
    End Structure

    ''' <summary>
    ''' Same layout as TLVERTEX plus a second UV pair for stage 1, 36 bytes per vertex, matching
    ''' FVF2.
    ''' </summary>
    Private Structure TLVERTEX2
        Dim X, Y, Z As Single
        Dim Color As Integer
        Dim Specular As Integer
        Dim tu1 As Single
        Dim tv1 As Single
        Dim tu2 As Single
        Dim tv2 As Single
    End Structure

#End Region

    Private Const FVF As VertexFormats = (VertexFormats.Position Or VertexFormats.Diffuse Or VertexFormats.Specular Or VertexFormats.Texture1)
    Private Const FVF2 As VertexFormats = (VertexFormats.Position Or VertexFormats.Diffuse Or VertexFormats.Specular Or VertexFormats.Texture2)

#Region "Members"

    ' The vertex buffer
    Dim TriStrip(3) As TLVERTEX
    ''' <summary>
    ''' Four vertices form one quad as a two-triangle strip, and TriStrip2 repeats TriStrip's
    ''' positions.
    ''' </summary>
    Dim TriStrip2(3) As TLVERTEX2

    ' The textures - one for the heightmap, the other for the scene
    ' (and one more for the bumpmap, of course)
    Dim HMapTex As Texture
    Dim BumpMapTex As Texture
    Dim TextureTex As Texture

    ' The vector that points to the direction of the light
    Dim vLightPos As Vector3
    Dim vLightPt As TLVERTEX

    ' For efficiency, we want to render this in a single pass.
    ' VIDEO CARDS (BANSHEE, GEFORCE2)
    ' HOWEVER: Blending is much slower with these 3D accelerators
    ' So I will only enable it if the hardware is able to handle it
    Dim CanDoBlending As Boolean

#End Region

    ''' <summary>
    ''' Entry point for this test
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Run() Implements DXTTesterExt.IExample.Run

        ' DoInit creates the form, device, textures and geometry, so it must precede the device
        ' lookup and the loop.
        DoInit() 'in this one we do want the zbuffer 

        Dim objDevice As Device = DXTools.Graphics.GetCurrentD3DDevice

        Do While mobjForm.Created

            ' Get the dimensions of the viewport and screen size
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            ' Convert the light position from the range [-1, 1] to an RGBA value
            Dim lngHeightMod As Integer = VectorToRGBA(vLightPos, 0)

            ' OK, we have renderstate setup... so its now time to actually draw something
            If (CanDoBlending) Then

                'When using multitexturing you should always set up the TSS 
                'so that you get a finalColor that has alpha of 1.

                'Non multipass code path. 'This code path assumes the device can support 2 or more textures.

                'Destination pixel = [1, Stage3.Red, Stage3.Green, Stage3.Blue]
                'In this multipass solution, the lighting is calculated in the first pass and stored in the 
                'frame buffer. The pixel shading information is provided by the texture map in the 
                'second pass. Because the second texture blending stage modulates with the result of the first stage, 
                'the resulting color information is stored, while the alpha information is passed on unchanged 
                'from the previous blending stage. Therefore, the alpha component of the final color information 
                'is 1.0 (normal for the hidden color component when using color information in the frame buffer).

                DXTools.Graphics.SetVertexFormat(FVF2)
                'Assuming sourceBlend = SRCALPHA and destinationBlend = INVSRCALPHA this code results in;
                'destinationPixel = sourcePixel*(SrcAlpha) + destinationPixel*(1-SrcAlpha)
                'We are blending the indexed pixel color for each primitive into the back buffer using 
                'the current source and destination blending values.

                objDevice.SetTexture(0, BumpMapTex) 'base bump map normals
                ' Stage 0 reads the normal map and stage 1 the base texture; the stage setups
                ' below depend on this binding.
                objDevice.SetTexture(1, TextureTex) 'base surface texture

                ' Until the first MouseMove the light vector is zero and packs to 128,128,128, so
                ' DotProduct3 gives almost zero and the quad draws nearly black.
                objDevice.RenderState.TextureFactor = lngHeightMod

                'Texture blending Stage Zero
                ' Vector_{R,G,B} = ARG1 dot(dp3/bx2) ARG2
                ' Vector_{R,G,B} = Vector_{R,G,B} dot(dp3/bx2) ARG2
                objDevice.TextureState(0).ColorArgument1 = TextureArgument.TextureColor
                ' DotProduct3 treats both arguments as signed vectors and puts the result in every
                ' color channel.
                objDevice.TextureState(0).ColorOperation = TextureOperation.DotProduct3
                objDevice.TextureState(0).ColorArgument2 = TextureArgument.TFactor

                'Texture blending Stage One
                'RES1 = RES0 * ARG2 = dot3(TFACTOR,BumpMap) * TEXTURE
                objDevice.TextureState(1).ColorOperation = TextureOperation.Modulate
                ' Current is stage 0's lit result, so stage 1 scales it by the base texture color.
                objDevice.TextureState(1).ColorArgument1 = TextureArgument.Current
                objDevice.TextureState(1).ColorArgument2 = TextureArgument.TextureColor

                'Draw the Geometry
                objDevice.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, TriStrip2)

            Else

                'NOTE - this is taken from the DirectX SDK. 

                'On the first pass, the Dot3 modulates the diffuse color, placing the result in the current color. 

                'In the second pass, the specular highlight is modulated with the grayscale 
                'alpha channel of the heightmap by adding the two arguments.

                'Currently this rendering method is not working - reason is unknown

                ' TEXTURE BLENDING NOT SUPPORTED - Single Pass.
                'Step 1:	V0 = Dt1(Ni, LDiff) 		//dot product of Normal from Bump map
                '			V1 =  V0 * Btex0(CDiff)		//modulate by color of Bump map
                '			V2 =  V1 * Btex1(CDiff)		//modulate by color of base texture
                '			D3DTEXF_LINEAR used for min, mag, and mip
                'Step 2:	V0 =  V2 * Btex0(CDiff) 	//add specular to final image
                '			V1 =  V0 * Btex1(CDiff) 
                '			D3DTEXF_LINEAR used for min, mag, and mip

                DXTools.Graphics.SetVertexFormat(FVF)

                objDevice.RenderState.TextureFactor = lngHeightMod

                'Stage0
                objDevice.TextureState(0).ColorArgument1 = TextureArgument.TextureColor
                objDevice.TextureState(0).ColorOperation = TextureOperation.DotProduct3
                objDevice.TextureState(0).ColorArgument2 = TextureArgument.TFactor

                ' This path binds and configures only stage 0 and draws TriStrip, whose layout
                ' matches FVF.
                objDevice.SetTexture(0, BumpMapTex)
                objDevice.DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, TriStrip)

            End If

            DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 10, 10)

            DXTools.Graphics.EndScene(True, Filter.None, -1)
            ' Pumping messages here is what lets the click, key and mouse handlers run and close
            ' the form to end the loop.
            Application.DoEvents()

            ' Update the display.
        Loop

        DoCleanUp()

    End Sub


    Protected Overrides Sub DoCleanUp()

        'Unwire events
        If mobjForm IsNot Nothing Then
            ' RemoveHandler on a handler that is not attached does nothing, so these lines do no
            ' harm if DoCleanUp runs more than once.
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
            RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        End If

        MyBase.DoCleanUp()

    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)

        ' Always requests hardware and a 16-bit depth buffer, whatever Software and Depth were
        ' passed.
        MyBase.DoInit(Windowed, False, DepthFormat.D16)

        mobjForm.Text = GetName() & " Example"

        'Bug in the IDE breaks code folding becuase of a missing bracket
#Region "Event Wiring"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
#End Region

        'Get the current DX9Tools device
        Dim objDevice As DXTools.GraphicsDevice = DXTools.Graphics.GetCurrentDevice

        Dim Caps As Caps

        Dim lngHeight As Integer
        Dim lngWidth As Integer

        'VIDEO CARDS TO SUPPORT DOT3 BUMPMAPPING
        '* RAGE 128 PRO
        '* MATROX G400 
        '* GEFORCE 
        '* DIAMOND 3D MAXIMUM 

        'FORMAT CONVERSION
        'SO, YOU CAN DO A BUMP MAP WITH AN EMBOSSING EFFECT IN D3DRGB SURFACES
        'THIS SAVES THE PROBLEM OF LOADING A BUMPMAP IN D3DRGBMONO.
        'BUT IF YOUR HEIGHTMAP IS BITMAP CREATE IT 8888, NOT 565!

        If Manager.CheckDeviceFormat(0, _
                                     DeviceType.Hardware, _
                                     objDevice.Presentparameters.BackBufferFormat, _
                                     Usage.None, _
                                     ResourceType.Texture, _
                                     Format.A8R8G8B8) Then

            ' Caps is filled only here, and both failure branches exit, so the filter and stage
            ' checks below always read real capabilities.
            Caps = objDevice.Device.DeviceCaps
            If Caps.TextureOperationCaps.SupportsDotProduct3 Then
            Else
                MsgBox("Your Primary Hardware device does not support Dot Product 3 bump-mapping, exiting.")
                DoCleanUp()
                Exit Sub
            End If
        Else
            ' The normal map below is created as A8R8G8B8, so that texture format must be usable
            ' with the back-buffer format on adapter 0.
            MsgBox("Your primary hardware device does not support 32 bit 8888 textures, exiting.")
            DoCleanUp()
            Exit Sub
        End If

        DXTools.Lights.EnableLighting(False)

        objDevice.Device.RenderState.SourceBlend = Blend.SourceColor
        ' These factors take effect only while alpha blending is enabled.
        objDevice.Device.RenderState.DestinationBlend = Blend.DestinationColor
        DXTools.Graphics.EnableAlphaBlending(False)

        ' Anisotropic is preferred, then linear; with neither, the filter is left unchanged. The
        ' same rule applies to minification below.
        If (Caps.TextureFilterCaps.SupportsMagnifyAnisotropic) Then
            objDevice.Device.SamplerState(0).MagFilter = TextureFilter.Anisotropic
        ElseIf (Caps.TextureFilterCaps.SupportsMagnifyLinear) Then
            objDevice.Device.SamplerState(0).MagFilter = TextureFilter.Linear
        End If

        If (Caps.TextureFilterCaps.SupportsMinifyAnisotropic) Then
            objDevice.Device.SamplerState(0).MinFilter = TextureFilter.Anisotropic
        ElseIf (Caps.TextureFilterCaps.SupportsMinifyLinear) Then
            objDevice.Device.SamplerState(0).MinFilter = TextureFilter.Linear
        End If

        ' Create the 2D textures. We create two 2D textures; one is the "normal map", and
        ' the other is the texture itself. These 2 will be blended per pixel. 
        ' Textures will be loaded from the embedded resources.
        HMapTex = LoadResourceImage("CALNOTIX.png", "DX9Tools_Tester.")
        ' A second load of the same image, so the greyscale pass and the normal-map source never
        ' share one texture.
        TextureTex = LoadResourceImage("CALNOTIX.png", "DX9Tools_Tester.")

        ' Create a normal map texture. For this, we need to create a texture with the same
        ' dimensions as the height map

        lngWidth = HMapTex.GetSurfaceLevel(0).Description.Width
        lngHeight = HMapTex.GetSurfaceLevel(0).Description.Height
        ' Same size as the height map, one mip level, in the managed pool.
        BumpMapTex = New Texture(objDevice.Device, lngWidth, lngHeight, 1, Usage.None, Format.A8R8G8B8, Pool.Managed)

        ' Generate a normal map from the height map.
        DXTools.GeneralHelpers.GenerateNormalMap(HMapTex, BumpMapTex, 16)

        ' Generate a greyscale on the texture - for the emboss effect
        DXTools.GeneralHelpers.GenerateGreyscaleMap(TextureTex)

        'If we can support multi stage textures then do them, otherwise we will do it singlepass.
        If (Caps.MaxTextureBlendStages >= 2) Then
            ' The blending path uses stages 0 and 1, so it needs at least two blend stages.
            CanDoBlending = True
            Debug.Print("TEXTURE BLENDING SUPPORTED")
        Else
            CanDoBlending = False
            Debug.Print("TEXTURE BLENDING NOT SUPPORTED")
        End If

        'Create the vertex buffer.
        If InitialiseGeometry() = False Then
            DoCleanUp()
            Exit Sub
        End If

        objDevice = Nothing

    End Sub

    Private Function InitialiseGeometry() As Boolean

        ' Any error while building vertices returns False, and DoInit then cleans up and exits.
        On Error GoTo Reset

        Dim ViewportWidth As Integer
        Dim ViewportHeight As Integer
        Dim BumpMapWidth As Integer
        Dim BumpMapHeight As Integer

        ' Get the dimensions of the viewport and screen size
        Dim WindowSize As DXTools.GraphicsDevice = DXTools.Graphics.GetCurrentDevice


        ViewportWidth = WindowSize.Presentparameters.BackBufferWidth
        ViewportHeight = WindowSize.Presentparameters.BackBufferHeight
        WindowSize = Nothing

        ' Get the dimensions of the bumpmap texture
        BumpMapWidth = HMapTex.GetSurfaceLevel(0).Description.Width \ 2
        ' Integer division gives half the height map size, which requires HMapTex to be loaded
        ' first.
        BumpMapHeight = HMapTex.GetSurfaceLevel(0).Description.Height \ 2

        ' Now, create our vertices so the heightmap is located in the middle of the screen
        TriStrip(0) = CreateTLVertex(ViewportWidth / 2 - BumpMapWidth, ViewportHeight / 2 - BumpMapHeight, 0, 1, Color.FromArgb(255, 0, 0).ToArgb, 0, 0, 0)
        ' Corners go top-left, top-right, bottom-left, bottom-right so the strip's two triangles
        ' cover the quad. For an 800x600 back buffer and a 256x256 image, X runs from 272 to 528
        ' and Y from 172 to 428.
        TriStrip(1) = CreateTLVertex(ViewportWidth / 2 + BumpMapWidth, ViewportHeight / 2 - BumpMapHeight, 0, 1, Color.FromArgb(0, 255, 0).ToArgb, 0, 1, 0)
        TriStrip(2) = CreateTLVertex(ViewportWidth / 2 - BumpMapWidth, ViewportHeight / 2 + BumpMapHeight, 0, 1, Color.FromArgb(0, 0, 255).ToArgb, 0, 0, 1)
        TriStrip(3) = CreateTLVertex(ViewportWidth / 2 + BumpMapWidth, ViewportHeight / 2 + BumpMapHeight, 0, 1, Color.FromArgb(255, 255, 255).ToArgb, 0, 1, 1)

        ' Built after TriStrip, whose positions it copies; both UV pairs use the same corners, so
        ' both textures span the whole quad.
        TriStrip2(0) = CreateTLVertex2(TriStrip(0).X, TriStrip(0).Y, TriStrip(0).Z, 1, &HFFFFFF, 0, 0, 0, 0, 0)
        TriStrip2(1) = CreateTLVertex2(TriStrip(1).X, TriStrip(1).Y, TriStrip(1).Z, 1, &HFFFFFF, 0, 1, 0, 1, 0)
        TriStrip2(2) = CreateTLVertex2(TriStrip(2).X, TriStrip(2).Y, TriStrip(2).Z, 1, &HFFFFFF, 0, 0, 1, 0, 1)
        TriStrip2(3) = CreateTLVertex2(TriStrip(3).X, TriStrip(3).Y, TriStrip(3).Z, 1, &HFFFFFF, 0, 1, 1, 1, 1)

        Return True

Reset:
        Return False

    End Function

    Private Function CreateTLVertex(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal rhw As Single, ByVal Color As Integer, ByVal Specular As Integer, ByVal tu As Single, ByVal tv As Single) As TLVERTEX
        Dim Vertex As New TLVERTEX
        Vertex.X = X
        Vertex.Y = Y
        Vertex.Z = Z
        Vertex.Color = Color
        Vertex.tu = tu
        Vertex.tv = tv
        Return Vertex
    End Function

    Private Function CreateTLVertex2(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal rhw As Single, ByVal Color As Integer, ByVal Specular As Integer, ByVal tu1 As Single, ByVal tv1 As Single, ByVal tu2 As Single, ByVal tv2 As Single) As TLVERTEX2
        Dim Vertex2 As New TLVERTEX2
        Vertex2.X = X
        Vertex2.Y = Y
        Vertex2.Z = Z
        Vertex2.Color = Color
        Vertex2.tu1 = tu1
        Vertex2.tv1 = tv1
        Vertex2.tu2 = tu2
        Vertex2.tv2 = tv2
        Return Vertex2
    End Function

    Private Function VectorToRGBA(ByVal Vec As Vector3, ByVal fHeight As Single) As Integer
        Dim r, g, b, a As Integer

        ' Maps each component from [-1, 1] to [1, 255], so -1 gives 1, 0 gives 128 and 1 gives
        ' 255. Components outside [-1, 1] fall outside 0..255 and make Color.FromArgb throw.
        r = (127.0F * Vec.X + 128.0F)
        g = (127.0F * Vec.Y + 128.0F)
        b = (127.0F * Vec.Z + 128.0F)
        a = (255.0F * fHeight)
        Return Drawing.Color.FromArgb(a, r, g, b).ToArgb

    End Function

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Get the dimensions of the viewport and screen size
        Dim WindowSize As DXTools.GraphicsDevice = DXTools.Graphics.GetCurrentDevice

        Dim lngWidth As Integer = WindowSize.Presentparameters.BackBufferWidth
        Dim lngHeight As Integer = WindowSize.Presentparameters.BackBufferHeight
        WindowSize = Nothing

        ' Get the mouse coordinates, and create a vector along the direction of the light
        vLightPos.Y = (2 * (e.X / lngWidth)) - 1
        ' Each mouse coordinate is scaled by the back-buffer size from [0, size] to [-1, 1]; e.Y =
        ' 300 on a 600-high buffer gives 0.
        vLightPos.X = (2 * (e.Y / lngHeight)) - 1
        vLightPos.Z = 0.0F

        ' Check the vector length, and normalize or calculate the Z from the X and Y coords
        If (vLightPos.Length > 1.0F) Then
            ' Outside the unit circle the vector is shortened to length 1 and Z stays 0.
            vLightPos.Normalize()
        Else
            ' Z is chosen so the length is 1; X 0.6 and Y 0 give Z 0.8. Abs keeps Sqrt from
            ' returning NaN if rounding makes the difference slightly negative.
            vLightPos.Z = System.Math.Sqrt(System.Math.Abs(1.0F - vLightPos.X * vLightPos.X - vLightPos.Y * vLightPos.Y))
        End If

    End Sub

#Region "IExample Interface"

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return ("Demonstrates how to do Dot3 Bump Mapping. This code was converted from VB6 and is based " & _
               "on the code example from Pat Morgan's graphics tutorial web site. http://graphics-tutorials.example/")
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New System.Drawing.Bitmap(Me.GetType, "Dot3.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return ("Dot3 Bump Mapping")
    End Function

#End Region
End Class
