' Draws a textured square in the window centre and lets mouse drags transform its texture
' coordinates through the stage 0 texture matrix. Form_MouseMove rebuilds a scale, rotation or
' translation part from the pointer position and multiplies the parts into TMatrix, which Run sets
' on the device each frame. The vertex buffer is drawn twice per frame, first solid and textured,
' then as wireframe. DoInit resets the matrices before building the geometry.
Imports Microsoft.VisualBasic
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Runtime.InteropServices
Imports DXTTesterExt

Public Class TextureMatrix
    Inherits BaseExample
    Implements IExample

    Private TRMatrix As Matrix = Matrix.Identity
    Private TSMatrix As Matrix = Matrix.Identity
    Private TTMatrix As Matrix = Matrix.Identity
    Private TMatrix As Matrix = Matrix.Identity

#Region " Constructors / Destructor "

#End Region

#Region " Class Methods "

    Public Sub Run() Implements IExample.Run
        DoInit()

        Dim strMsg As String = "Left mouse button scales texture" & vbCrLf
        strMsg &= "Right mouse button rotates texture" & vbCrLf
        strMsg &= "Middle mouse button translates texture"

        While mobjForm.Created
            DXTools.Graphics.BeginScene()

            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
            ' Reset each frame because the wireframe pass leaves the device in wireframe.
            DXTools.Graphics.SetFillMode(FillMode.Solid)

            DXTools.GraphicsHelpers.SetTextureMatrix(TMatrix, TransformType.Texture0)
            ' With two coordinates Direct3D treats (u, v) as (u, v, 1, 0), so a texture offset
            ' lives in M31 and M32, not M41 and M42.
            DXTools.GraphicsHelpers.SetTextureTransform(0, TextureTransform.Count2)

            Dim mtrxWorld2 As Matrix = Matrix.Identity
            ' The quad is built around the origin, so this centres it in the client area.
            mtrxWorld2.Translate(mobjForm.ClientSize.Width \ 2, mobjForm.ClientSize.Height \ 2, 0)
            DXTools.GraphicsHelpers.SetWorldMatrix(mtrxWorld2)

            DXTools.DrawingHelpers.DrawVertexBuffer("VB", "CBX")

            DXTools.Graphics.SetFillMode(FillMode.WireFrame)
            DXTools.DrawingHelpers.DrawVertexBuffer("VB", "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}")

            DXTools.DrawingHelpers.DrawText(strMsg, 10, 10)

            DXTools.Graphics.EndScene()

            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub

#End Region

#Region " Form Events "

    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                ' Zero is skipped so the scale never collapses to zero; in an 800 by 600 client
                ' area, (400, 300) scales both axes by 0.5, showing half the texture each way.
                If e.X <> 0 And e.Y <> 0 Then
                    TSMatrix.Scale(e.X / mobjForm.ClientSize.Width, e.Y / mobjForm.ClientSize.Height, 0)
                End If
            Case Windows.Forms.MouseButtons.Right
                ' Degrees equal the pointer's X pixel: X = 90 turns the coordinates a quarter turn
                ' about (0, 0).
                TRMatrix.RotateZ(Geometry.DegreeToRadian(e.X))
            Case Windows.Forms.MouseButtons.Middle
                ' Each entry is written only when its coordinate is non-zero; X = 200 of 800 gives
                ' a u offset of -0.25.
                If e.X <> 0 Then
                    TTMatrix.M31 = -(e.X / mobjForm.ClientSize.Width)
                End If
                If e.Y <> 0 Then
                    TTMatrix.M32 = -(e.Y / mobjForm.ClientSize.Height)
                End If
        End Select

        ' Rebuilt from identity on each move; with row vectors the coordinates are translated,
        ' then rotated, then scaled.
        TMatrix = Matrix.Identity
        TMatrix.Multiply(TTMatrix)
        TMatrix.Multiply(TRMatrix)
        TMatrix.Multiply(TSMatrix)
    End Sub

#End Region

#Region " Methods "

    Private Sub SetupGeo()
        ' Only the 512 by 512 size is used, giving corners from -256 to 256 around the origin.
        Dim objRect As New Rectangle(mobjForm.ClientSize.Width \ 2 - 256, 0, 512, 512)
        Dim szHalf As New Size(objRect.Width \ 2, objRect.Height \ 2)

        Dim v() As CustomVertex.PositionColoredTextured
        ReDim v(3)
        v(0) = New CustomVertex.PositionColoredTextured(-szHalf.Width, -szHalf.Height, 0, Color.White.ToArgb, 0.0F, 0.0F)
        v(1) = New CustomVertex.PositionColoredTextured(szHalf.Width, -szHalf.Height, 0, Color.White.ToArgb, 1.0F, 0.0F)
        v(2) = New CustomVertex.PositionColoredTextured(szHalf.Width, szHalf.Height, 0, Color.White.ToArgb, 1.0F, 1.0F)
        v(3) = New CustomVertex.PositionColoredTextured(-szHalf.Width, szHalf.Height, 0, Color.White.ToArgb, 0.0F, 1.0F)

        DXTools.VertexBuffers.CreateVertexBuffer("VB", GetType(CustomVertex.PositionColoredTextured), v, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
    End Sub

#End Region

#Region " Base Class Overrides "

    Protected Overrides Sub DoCleanUp()
        RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed)

        mobjForm.Text = "Texture Matrix Example"

        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove

        DXTools.Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))

        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)

        ' Reset here, not only at declaration, so a rerun on the same instance starts
        ' untransformed.
        TRMatrix = Matrix.Identity
        TSMatrix = Matrix.Identity
        TTMatrix = Matrix.Identity
        TMatrix = Matrix.Identity

        SetupGeo()
    End Sub

#End Region

#Region " Implemented Members "

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates code that manipulates the texture by " &
               "manipulating the Texture0 matrix."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New Bitmap(Me.GetType, "TextureMatrix.png")
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Texture Matrix"
    End Function

#End Region

End Class
