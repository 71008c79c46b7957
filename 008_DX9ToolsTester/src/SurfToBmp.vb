' Each frame copies the CBX texture's top surface into a byte array, runs it through a modifier
' stack, shows the result in a separate preview window through a GDI+ bitmap, and writes the same
' bytes back into the texture before a scaled square is drawn with it. Because the modified bytes
' go back into the surface, each frame's modifier starts from the previous result, so the effect
' accumulates. DoInit must run before the loop.
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTTesterExt

Partial Public Class SurfToBmp
    Inherits BaseExample
    Implements IExample

    Private Frm As Form
    Private mobjEffect As DXTools.ModifierStack(Of Byte())
    Private mobjFPS As lanlaFen.FPSCounter
    ''' <summary>
    ''' Sized to the preview client area, which DoInit makes equal to the surface size, so it takes
    ''' exactly the bytes UpdateSurf reads.
    ''' </summary>
    Private mobjBMP As Bitmap

#Region " Contructor(s) / Destructor(s) "

#End Region

#Region " Methods "

    Public Sub Run() Implements IExample.Run
        DoInit()

        While mobjForm.Created
            ' Runs before BeginScene so the square below already shows this frame's modified
            ' texture.
            UpdateSurf()

            DXTools.Graphics.BeginScene()

            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            Dim mtrxWorld As matrix = matrix.Identity
            ' Scale then translate: corner (50, 50) becomes (175, 175), then (400, 250), so the
            ' square spans 225 to 400 across and 75 to 250 down.
            mtrxWorld.Multiply(matrix.Scaling(3.5F, 3.5F, 1))
            mtrxWorld.Multiply(matrix.Translation(225, 75, 0))
            DXTools.GraphicsHelpers.SetWorldMatrix(mtrxWorld)

            DXTools.DrawingHelpers.DrawVertexBuffer("Mesh", "CBX")
            DXTools.DrawingHelpers.DrawText("Click or press any key to exit..." & vbCrLf &
                                            "FPS: " & mobjFPS.FPS.ToString, 5, 5)

            DXTools.Graphics.EndScene()

            Using objGfx As System.Drawing.Graphics = Frm.CreateGraphics
                objGfx.DrawImage(mobjBMP, 0, 0)
            End Using

            mobjFPS.Update(Now.Ticks)

            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub

    Private Sub UpdateSurf()
        Dim abytData() As Byte
        Dim objTex As Microsoft.DirectX.Direct3D.Texture = DXTools.Textures.ReturnTexture("CBX")
        Dim objSurf As Direct3D.Surface = objTex.GetSurfaceLevel(0)
        Dim objDesc As Direct3D.SurfaceDescription = objSurf.Description

        ' Four bytes per pixel: a 64 by 64 surface needs 16384 bytes, and VB upper bounds are
        ' length - 1.
        ReDim abytData(objDesc.Width * objDesc.Height * 4 - 1)

        Dim Count As Integer
        ' The surface is unlocked before the modifier runs and relocked only for the write back.
        Dim objStream As GraphicsStream = objSurf.LockRectangle(LockFlags.None)
        Count = objStream.Read(abytData, 0, abytData.Length)
        objStream = Nothing
        objSurf.UnlockRectangle()

        mobjEffect.Modify(abytData)

        WriteToBmp(abytData, mobjBMP)

        ' The write back makes the change visible on the square and makes it the next call's
        ' input.
        objStream = objSurf.LockRectangle(LockFlags.None)
        objStream.Write(abytData, 0, abytData.Length)
        objStream = Nothing
        objSurf.UnlockRectangle()
        objSurf.Dispose()
    End Sub

    Private Sub WriteToBmp(ByVal Data() As Byte, ByVal Bmp As Drawing.Bitmap)
        Dim objData As System.Drawing.Imaging.BitmapData
        Dim objRec As New Rectangle(0, 0, Bmp.Width, Bmp.Height)
        ' Using the bitmap's own 32bpp ARGB format gives rows of exactly Width * 4 bytes with no
        ' padding.
        objData = Bmp.LockBits(objRec, ImageLockMode.ReadWrite, Bmp.PixelFormat)

        Dim ptrData As IntPtr = objData.Scan0
        Dim intBytes As Integer = (Bmp.Width * 4) * Bmp.Height
        ' The count comes from the bitmap, so Data must hold at least Width * 4 * Height bytes;
        ' the bytes copy unchanged, taking the surface layout as the bitmap's.
        Marshal.Copy(Data, 0, ptrData, intBytes)

        Bmp.UnlockBits(objData)
    End Sub

#End Region

#Region " Base Class Overrides "

    Protected Overrides Sub DoCleanUp()
        mobjFPS = Nothing

        ' Each release runs before the base teardown, and the handlers are removed only while
        ' mobjForm still exists.
        mobjEffect.Dispose()
        mobjEffect = Nothing

        Frm.Dispose()
        Frm = Nothing

        If mobjForm IsNot Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        MyBase.DoInit()

        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        DXTools.Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))

        Dim objTex As Microsoft.DirectX.Direct3D.Texture = DXTools.Textures.ReturnTexture("CBX")
        Dim objDesc As Direct3D.SurfaceDescription = objTex.GetSurfaceLevel(0).Description

        Frm = New Form
        Frm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        Frm.Text = "Bitmap Preview"
        Frm.Size = New Size(100, 100)
        ' Size minus ClientSize is the border: a 128 by 128 surface with a 6 by 25 border gives a
        ' 134 by 153 window whose client area matches the surface.
        Frm.Size = New Size(objDesc.Width, objDesc.Height) + (Frm.Size - Frm.ClientSize)
        Frm.MinimizeBox = False
        Frm.MaximizeBox = False
        Frm.ControlBox = False
        Frm.BackColor = Color.Black
        Frm.Show(mobjForm)

        mobjBMP = New Bitmap(Frm.ClientSize.Width, Frm.ClientSize.Height, PixelFormat.Format32bppArgb)

        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)

        mobjFPS = New lanlaFen.FPSCounter(TimeSpan.FromSeconds(1).Ticks)

        mobjEffect = New DXTools.ModifierStack(Of Byte())

        mobjEffect.Push(New SlideModifier(objDesc.Width, objDesc.Height))

        SetupGeo()
    End Sub

    ' "Mesh": a 50 pixel textured square from the origin, which Run scales and moves.
    Private Sub SetupGeo()
        ' A fan over the four corners in order makes two triangles; UVs from 0 to 1 map the whole
        ' texture once.
        Dim Verts() As CustomVertex.PositionTextured = {New CustomVertex.PositionTextured(0, 0, 1, 0, 0), New CustomVertex.PositionTextured(50, 0, 1, 1, 0), _
            New CustomVertex.PositionTextured(50, 50, 1, 1, 1), New CustomVertex.PositionTextured(0, 50, 1, 0, 1)}
        DXTools.VertexBuffers.CreateVertexBuffer("Mesh", GetType(CustomVertex.PositionTextured), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        mobjForm.Close()
    End Sub

#End Region

#Region " Implemented Members "

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates how read pixel data from a Direct3D.Surface object" & _
                " and write that pixel data into a .NET Bitmap object."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New Bitmap(Me.GetType, "Surf2Bmp.png")
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Surface to Bitmap"
    End Function

#End Region

End Class
