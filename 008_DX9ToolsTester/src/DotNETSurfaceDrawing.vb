' Renders a texture whose content is repainted with GDI+ every frame. DrawToSurf draws lines,
' centred text and a thick border onto the single level of the "Tex" texture through the surface's
' Graphics. Run then draws the "VB" quad with that texture, scaled to the texture's pixel size.
' DoInit extends the base setup with the texture, the quad and the close handlers, and it must run
' before Run takes the surface. DoCleanUp removes those handlers before the base cleanup runs.
Imports Microsoft.DirectX
Public Class DotNETSurfaceDrawing : Inherits DXTTesterExt.BaseExample : Implements DXTTesterExt.IExample
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit(True, False, Direct3D.DepthFormat.D16)
        ' The texture has one mip level, so this surface is all that gets sampled, and drawing on
        ' it changes what the quad shows.
        Dim Surf As Microsoft.DirectX.Direct3D.Surface = DXTools.Textures.ReturnTexture("Tex").GetSurfaceLevel(0)
        Dim DSize As Size = New Size(Surf.Description.Width, Surf.Description.Height)
        While mobjForm.Created
            ' The surface is repainted before BeginScene, so the quad samples this frame's
            ' drawing.
            DrawToSurf(Surf)
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0.0F, 10000.0F)
            Dim modelWorldMatrix As Matrix = Matrix.Identity()
            ' Scaling is applied first and translation second, so the (0, 0)-(1, 1) quad becomes a
            ' 256 x 256 square with corners at (200, 150) and (456, 406).
            modelWorldMatrix.Multiply(Matrix.Scaling(DSize.Width, DSize.Height, 1.0F))
            modelWorldMatrix.Multiply(Matrix.Translation(200.0F, 150.0F, 0.0F))
            DXTools.GraphicsHelpers.SetWorldMatrix(modelWorldMatrix)
            DXTools.DrawingHelpers.DrawVertexBuffer("VB", "Tex", 0)
            DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 50, 50)
            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)
            Application.DoEvents()
        End While
        Surf = Nothing

        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' Handlers are removed only when a form exists; the base cleanup runs in either case.
        If mobjForm IsNot Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If
        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Creates the 256 x 256 "Tex" texture that DrawToSurf paints on, and "VB", a unit quad from
    ''' (0, 0) to (1, 1) that Run scales to the texture's size in client pixels.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        ' With lighting off, the quad shows the texture colours as drawn; with culling off, its
        ' winding order cannot hide it.
        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Direct3D.Cull.None)

        ' X8R8G8B8 in the managed pool is a format a GDI+ Graphics can draw on.
        DXTools.Textures.AddTexture("Tex", New Direct3D.Texture(DXTools.Graphics.GetCurrentD3DDevice(), 256, 256, 1, Direct3D.Usage.None, Direct3D.Format.X8R8G8B8, Direct3D.Pool.Managed))

        Dim Verts() As Direct3D.CustomVertex.PositionTextured = {New Direct3D.CustomVertex.PositionTextured(0, 0, 0, 0, 0), _
            New Direct3D.CustomVertex.PositionTextured(1, 0, 0, 1, 0), New Direct3D.CustomVertex.PositionTextured(1, 1, 0, 1, 1), _
            New Direct3D.CustomVertex.PositionTextured(0, 1, 0, 0, 1)}
        DXTools.VertexBuffers.CreateVertexBuffer("VB", GetType(Direct3D.CustomVertex.PositionTextured), Verts, Direct3D.Usage.None, Direct3D.Pool.Managed, Direct3D.PrimitiveType.TriangleFan)
    End Sub

    Private Sub DrawToSurf(ByVal Surf As Microsoft.DirectX.Direct3D.Surface)
        Dim SSize As Size = New Size(Surf.Description.Width, Surf.Description.Height)
        ' GetGraphics exposes the surface as a GDI+ Graphics, and ReleaseGraphics must follow
        ' before Direct3D uses the surface again.
        With Surf.GetGraphics
            .Clear(Color.Beige)

            .DrawLine(Pens.Red, 0, 0, SSize.Width, SSize.Height)
            .DrawLine(Pens.Red, SSize.Width, 0, 0, SSize.Height)

            Dim fnt As New Font("Courier New", 24.0F, FontStyle.Bold)
            Dim fntSize As SizeF = .MeasureString("BMP Image", fnt)
            ' Centres the text: on a 256-pixel surface, a string 140 pixels wide starts at x = 128
            ' - 70 = 58.
            .DrawString("BMP Image", fnt, Brushes.Green, SSize.Width \ 2 - fntSize.Width / 2, SSize.Height \ 2 - fntSize.Height / 2)
            fnt.Dispose()

            Dim R As New Rectangle(0, 0, SSize.Width, SSize.Height)
            ' Eleven passes, for Cnt from 0 to 10, each draw a frame one pixel inside the last,
            ' giving a solid border about 11 pixels thick.
            For Cnt = 0 To 10
                .DrawRectangle(Pens.Aquamarine, R)
                R.Inflate(-1, -1)
            Next
        End With
        Surf.ReleaseGraphics()
    End Sub

    ''' <summary>
    ''' A click or any key closes the form, which ends Run's loop.
    ''' </summary>
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        mobjForm.Close()
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to draw to a surface using the .net Graphics object."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return ".net Graphics drawing on Direct3D.Surface"
    End Function

End Class
