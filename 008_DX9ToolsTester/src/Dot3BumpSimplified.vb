Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System

''' <summary>
''' This class demonstrates how to do Dot3 Bump Mapping - this code is a stripped down version of 
''' the Dot3Bump example class and is very focused toward DX9Tools usage. 
''' 
''' It makes sweeping assumptions as to hardware support. 
''' </summary>
''' <remarks>
''' This code was converted from VB6. 
''' </remarks>
Partial Public Class Dot3BumpSimplified
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Field order and sizes must match Format, because Direct3D reads vertices by that layout.
    ''' That is three floats of position, one packed diffuse color, then two UV pairs, 32 bytes per
    ''' vertex.
    ''' </summary>
    Private Structure CustomVertex
        Public Const Format As VertexFormats = (VertexFormats.Position Or VertexFormats.Diffuse Or VertexFormats.Texture2)
        ' X, Y, Z - vertex position
        Public X, Y, Z As Single
        Public Color As Integer
        Public tu1, tv1, tu2, tv2 As Single ' Texture Coordinates
        Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal Color As Integer, ByVal U1 As Single, ByVal V1 As Single, ByVal U2 As Single, ByVal V2 As Single)
            Me.X = X
            Me.Y = Y
            Me.Z = Z
            Me.Color = Color
            Me.tu1 = U1
            Me.tv1 = V1
            Me.tu2 = U2
            Me.tv2 = V2
        End Sub
    End Structure

#Region "Members"

    ' The vector that points to the direction of the light
    Dim vLightPos As Vector3

#End Region

    ''' <summary>
    ''' Entry point for this test
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Run() Implements DXTTesterExt.IExample.Run

        ' DoInit creates the form, device, textures and geometry, so it must run before the device
        ' is fetched or the loop tests the form.
        DoInit()

        Dim objDevice As Device = DXTools.Graphics.GetCurrentD3DDevice
        ' Until the first MouseMove the light vector is zero and packs to 128,128,128, so
        ' DotProduct3 gives almost zero and the plane draws nearly black.
        Dim lngHeightMod As Integer

        ' The click and key handlers close the form, and the loop ends once Created turns False.
        Do While mobjForm.Created
            ' Get the dimensions of the viewport and screen size
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            ' Convert the light position from the range [-1, 1] to an RGBA value
            lngHeightMod = VectorToRGBA(vLightPos, 0)

            ' Set the diffuse component on the texture factor 
            objDevice.RenderState.TextureFactor = lngHeightMod

            'Using the D3DTOP_DOTPRODUCT3 texture operation in a first stage considerably simplifies bump mapping.
            'The output can be written directly to the destination.
            '
            'Vector_{R,G,B} = ARG1 dot(dp3/bx2) ARG2
            '
            'If ARG2 = Vector_{R,G,B}. (as expected...)
            '
            'Vector_{R,G,B} = Vector_{R,G,B} dot(dp3/bx2) ARG2
            '
            'The output will be Vector_{R,G,B} dot(dp3/bx2) Vector_{R,G,B}. The only remaining piece is to either :
            '1) bind it into a texture stage (ARG1 = TFACTOR/DIFFUSE/etc)
            '2) Multiply BaseTexture into result (ARG1 = TEXTURE)

            objDevice.TextureState(0).ColorArgument1 = TextureArgument.TextureColor ' Use a bumpmap
            ' DotProduct3 treats both arguments as signed vectors and writes the dot product into
            ' every color channel, giving per-pixel lighting from the normal map.
            objDevice.TextureState(0).ColorOperation = TextureOperation.DotProduct3 ' Dot product operation
            objDevice.TextureState(0).ColorArgument2 = TextureArgument.TFactor ' with the light vector

            objDevice.TextureState(1).ColorOperation = TextureOperation.Modulate ' Multiply
            objDevice.TextureState(1).ColorArgument1 = TextureArgument.Current ' the previous result
            objDevice.TextureState(1).ColorArgument2 = TextureArgument.TextureColor ' by the base texture 

            ' These keys must match the names registered with AddTexture in DoInit; stage 0
            ' expects the normals and stage 1 the base colors.
            DXTools.Textures.ApplyTexture(0, "BumpMap") ' Bump map
            DXTools.Textures.ApplyTexture(1, "BaseMap") ' Base texture

            'Draw the main body of data
            DXTools.DrawingHelpers.DrawVertexBuffer("Plane")

            DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 10, 10)

            DXTools.Graphics.EndScene(True, Filter.None, -1)
            ' Pumping messages here is what lets the click, key and mouse handlers run; without it
            ' the window stops responding and the loop never ends.
            Application.DoEvents()

            ' Update the display.
        Loop

        DoCleanUp()

    End Sub


    Protected Overrides Sub DoCleanUp()

        'Unwire events
        If mobjForm IsNot Nothing Then
            ' Detaching keeps the form from calling into this instance once it has finished.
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

        DXTools.Lights.EnableLighting(False)

        ' These factors take effect only while alpha blending is enabled.
        objDevice.Device.RenderState.SourceBlend = Blend.SourceColor
        objDevice.Device.RenderState.DestinationBlend = Blend.DestinationColor
        DXTools.Graphics.EnableAlphaBlending(False)

        ' Only sampler 0, which reads the normal map, is set here; sampler 1 keeps its current
        ' filters.
        objDevice.Device.SamplerState(0).MagFilter = TextureFilter.Linear
        objDevice.Device.SamplerState(0).MinFilter = TextureFilter.Linear

        ' Create the 2D textures. We create two 2D textures; one is the "normal map", and
        ' the other is the texture itself. 
        ' These 2 will be blended per pixel. 
        ' Textures will be loaded from the embedded resources.    

        Dim objHMapTex As Texture = LoadResourceImage("CALNOTIX.png", "DX9Tools_Tester.")

        ' Duplicate the texture
        DXTools.Textures.AddTexture("BaseMap", LoadResourceImage("CALNOTIX.png", "DX9Tools_Tester."))

        ' Create a normal map texture. For this, we need to create a texture with the same
        ' dimensions as the height map

        Dim lngBMWidth, lngBMheight As Integer
        ' The normal map takes the height map's level-0 size so each height texel yields one
        ' normal texel.
        lngBMWidth = objHMapTex.GetSurfaceLevel(0).Description.Width
        lngBMheight = objHMapTex.GetSurfaceLevel(0).Description.Height
        DXTools.Textures.AddTexture("BumpMap", New Texture(objDevice.Device, lngBMWidth, lngBMheight, 1, Usage.None, Format.A8R8G8B8, Pool.Managed))

        'Set a reference to it
        Dim m_pBumpMap As Texture = DXTools.Textures.ReturnTexture("BumpMap")
        ' Generate a normal map from the height map.
        DXTools.GeneralHelpers.GenerateNormalMap(objHMapTex, m_pBumpMap, 16)

        'Dispose of the original heightmap
        objHMapTex.Dispose()
        ' The height map was disposed only after GenerateNormalMap read it; BaseMap came from a
        ' separate load, so it stays valid.
        objHMapTex = Nothing

        'Create the vertex buffer.
        InitialiseGeometry()

        objDevice = Nothing

    End Sub

    ''' <summary>
    ''' Builds "Plane": a quad the size of the bump map in the middle of the client area, in client
    ''' pixels, as a two-triangle strip. Both coordinate sets span the whole of each texture.
    ''' </summary>
    Private Sub InitialiseGeometry()
        Dim Desc As SurfaceDescription = DXTools.Textures.ReturnTexture("BumpMap").GetSurfaceLevel(0).Description
        Dim CX As Single = mobjForm.ClientSize.Width / 2.0F
        Dim CY As Single = mobjForm.ClientSize.Height / 2.0F
        Dim HalfW As Single = Desc.Width / 2.0F
        Dim HalfH As Single = Desc.Height / 2.0F
        Dim White As Integer = Drawing.Color.White.ToArgb

        ' Top left, top right, bottom left, bottom right.
        Dim Verts() As CustomVertex = {New CustomVertex(CX - HalfW, CY - HalfH, 0, White, 0, 0, 0, 0), _
            New CustomVertex(CX + HalfW, CY - HalfH, 0, White, 1, 0, 1, 0), _
            New CustomVertex(CX - HalfW, CY + HalfH, 0, White, 0, 1, 0, 1), _
            New CustomVertex(CX + HalfW, CY + HalfH, 0, White, 1, 1, 1, 1)}

        DXTools.VertexBuffers.CreateVertexBuffer("Plane", GetType(CustomVertex), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleStrip)
    End Sub

    Private Function VectorToRGBA(ByVal Vec As Vector3, ByVal fHeight As Single) As Integer
        Dim r, g, b, a As Integer

        ' Maps each component from [-1, 1] to [1, 255] for DotProduct3's signed bias, so -1 gives
        ' 1, 0 gives 128 and 1 gives 255. Components outside [-1, 1] fall outside 0..255 and make
        ' Color.FromArgb throw.
        r = (127.0F * Vec.X + 128.0F)
        g = (127.0F * Vec.Y + 128.0F)
        b = (127.0F * Vec.Z + 128.0F)
        ' Run passes fHeight 0, so alpha is 0.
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
        vLightPos.Y = (2.0F * (e.X / lngWidth)) - 1.0F
        ' Each mouse coordinate is scaled by the back-buffer size from [0, size] to [-1, 1]; e.X =
        ' 400 on an 800-wide buffer gives 0.
        vLightPos.X = (2.0F * (e.Y / lngHeight)) - 1.0F
        vLightPos.Z = 0

        ' Check the vector length, and normalize or calculate the Z from the X and Y coords
        If vLightPos.Length > 1.0F Then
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
        Return ("Demonstrates how to do Dot3 Bump Mapping with less code. It makes assumtions about " & _
                "hardware requirements without checking is hardware has support.")
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New System.Drawing.Bitmap(Me.GetType, "Dot3Simple.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return ("Dot3 Bump Mapping (Code simplified)")
    End Function

#End Region


End Class
