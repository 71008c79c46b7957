' Copies the back buffer into a 256×256 render-target texture with the device's StretchRectangle
' and shows that copy as an inset preview. DoInit loads the gear and creates the RTS texture, the
' cameras, a timed event that advances Rotate, and an FPS counter. Each frame renders the solid
' gear, copies the whole back buffer into the texture, then clears the scene. It then redraws the
' gear solid with a wireframe overlay and draws the texture as a sprite in the top-left corner,
' with a border and labels.
Imports DXTTesterExt
Imports lanlaFen
Imports System.Math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class StretchRect
    Inherits BaseExample
    Implements IExample


    Dim Rotate As Single
    ''' <summary>
    ''' Fires RotateMethod at its interval whenever Update is called.
    ''' </summary>
    Dim mobjTimer As TimedEvents(Of String)
    Dim mobjFPS As FPSCounter

    Public Sub Run() Implements IExample.Run
        DoInit(True)

        ' *****************************************************
        ' You can use the StretchRect method of the direct3D
        ' object to copy a back buffer to a render target
        ' surface and vice versa
        ' *****************************************************

        Dim _device As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice

        ' Level 0 of the render target, fetched once and reused as the copy destination every
        ' frame.
        Dim s As Direct3D.Surface = DXTools.Textures.ReturnTexture("RTS").GetSurfaceLevel(0)

        Do While mobjForm.Created
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
            mobjTimer.Update()
            RenderGear(False)

            ' GetBackBuffer hands out a new surface reference each call, so it is disposed right
            ' after the copy.
            Dim bb As Direct3D.Surface = _device.GetBackBuffer(0, 0, Direct3D.BackBufferType.Mono)

            ' The back buffer holds only the first solid pass at this point, so the preview lacks
            ' the wireframe and the text; no filtering is used when scaling down.
            _device.StretchRectangle(bb, New Rectangle(0, 0, bb.Description.Width, bb.Description.Height), s, New Rectangle(0, 0, s.Description.Width, s.Description.Height), Direct3D.TextureFilter.None)
            bb.Dispose()

            ' Wipes the first pass so the final image is drawn fresh; the texture keeps the copied
            ' pixels.
            DXTools.Graphics.ClearScene()

            RenderGear(False)
            RenderGear(True)

            DXTools.DrawingHelpers.BeginSpriteRender(Direct3D.SpriteFlags.AlphaBlend Or Direct3D.SpriteFlags.SortDepthBackToFront)
            DXTools.DrawingHelpers.DrawSprite("RTS", New Rectangle(0, 0, s.Description.Width, s.Description.Height), 0, 0)
            DXTools.DrawingHelpers.EndSpriteRender()

            DXTools.DrawingHelpers.BeginLineDrawing()
            DXTools.DrawingHelpers.DrawRectangle(0, 0, s.Description.Width, s.Description.Height, Color.White)
            DXTools.DrawingHelpers.EndLineDrawing()

            DXTools.DrawingHelpers.DrawText("RTS Texture Preview", 5, 5, Color.White)

            DXTools.DrawingHelpers.DrawText("Click or press any key to exit..." + vbCrLf + "FPS: " & mobjFPS.FPS.ToString, 50, mobjForm.ClientSize.Height - 50, Color.White)
            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)
            ' Fed after the frame is presented, so FPS covers whole frames including the copy.
            mobjFPS.Update(mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.eGetMilliseconds))
            Application.DoEvents()
        Loop
        s = Nothing
        DoCleanUp()
    End Sub
    ''' <summary>
    ''' Applies Cam2 and rotates the world matrix by Rotate in yaw and pitch. It then draws either
    ''' the textured solid mesh or subset 0 alone as a white wireframe. Fill mode always ends as
    ''' Solid so later drawing is not left in wireframe.
    ''' </summary>
    Public Sub RenderGear(ByVal Wireframe As Boolean)
        DXTools.Cameras.ApplyCamera("Cam2")

        Dim _m As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Identity

        _m.Multiply(Microsoft.DirectX.Matrix.RotationYawPitchRoll(Rotate, Rotate, 0))

        DXTools.GraphicsHelpers.SetWorldMatrix(_m)

        DXTools.Graphics.ClearTextures()

        If Wireframe = True Then
            DXTools.Graphics.SetFillMode(Direct3D.FillMode.WireFrame)
            DXTools.Materials.ApplyMaterial(Color.White)
            DXTools.Meshes.ReturnMesh("Gear").Mesh.DrawSubset(0)

        Else
            DXTools.Graphics.SetFillMode(Direct3D.FillMode.Solid)
            DXTools.DrawingHelpers.DrawMesh("Gear", True, True)
        End If
        DXTools.Graphics.SetFillMode(Direct3D.FillMode.Solid)
    End Sub
    Protected Overrides Sub DoCleanUp()
        mobjFPS = Nothing

        If mobjForm IsNot Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        mobjTimer.Clear()
        mobjTimer.Dispose()
        mobjTimer = Nothing

        MyBase.DoCleanUp()
    End Sub

    Private Sub LoadMeshHandler(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Microsoft.DirectX.Direct3D.Texture, ByRef TextureName As String)
        TextureName = IO.Path.GetFileName(TextureFilename)

        ' When using the resource stream the only way is to loop though and try to find the textures name and
        ' then simply use it or not
        Dim _tex As Microsoft.DirectX.Direct3D.Texture = LoadResourceImage(TextureName, "DX9Tools_Tester.")

        DXTools.Textures.AddTexture(TextureName, _tex)
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(True, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)

        mobjForm.Text = "D3D StretchRect Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        DXTools.GeoHelpers.LoadMesh("Box", LoadResource("SkyBox.X", "DX9Tools_Tester."), Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Normal Or Direct3D.VertexFormats.Texture1, Direct3D.MeshFlags.Managed)

        ' The handler is attached only around the gear load, so only the gear's textures are
        ' loaded from embedded resources by file name.
        AddHandler DXTools.General.GetEvents.LoadMesh, AddressOf LoadMeshHandler
        DXTools.GeoHelpers.LoadMesh("Gear", LoadResource("Gear.X", "DX9Tools_Tester."), Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Normal Or Direct3D.VertexFormats.Texture1, Direct3D.MeshFlags.Managed)
        RemoveHandler DXTools.General.GetEvents.LoadMesh, AddressOf LoadMeshHandler

        DXTools.Materials.AddMaterial("White", Color.White, Color.White, False)

        ' GetMesh fills m by reference; the box gets the White material and the render target's
        ' key as its texture.
        Dim m As DXTools.Mesh = Nothing
        DXTools.Meshes.GetMesh("Box", m)
        m.Materials.Add("White")
        m.Textures.Add("RTS")

        DXTools.Cameras.AddCamera("Cam", 0, 0, 0, 0, 0, 10, 0, 1, 0, Geometry.DegreeToRadian(90), 1, 10000, False)
        DXTools.Cameras.AddCamera("Cam2", 0, 0, -100, 0, 0, 0, 0, 1, 0, Geometry.DegreeToRadian(90), 1, 10000, False)

        DXTools.Lights.EnableLighting(False)

        ' 256×256 is the size that the copy, the sprite and the border in Run read back from the
        ' surface.
        DXTools.Textures.CreateRenderTargetTexture("RTS", 256, 256, 0)

        mobjTimer = New TimedEvents(Of String)(New HiResolutionTimer)

        mobjTimer.AddInterval(CSng(mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.eGetSeconds) \ 60), "RotateMethod", True, AddressOf RotateMethod)

        mobjFPS = New FPSCounter(mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.eGetSeconds))

    End Sub
    ''' <summary>
    ''' Static i steps through 0.3, 0.6 and 0.9; at 1.2 it exceeds 1 and resets to 0. So every four
    ''' calls add half the sine of 0.3°, 0.6°, 0.9° and 0° to Rotate: about 0.0026 + 0.0052 + 0.0079
    ''' + 0 ≈ 0.016 radians.
    ''' </summary>
    Private Sub RotateMethod()
        Static i As Single

        i += 0.3!
        If i > 1 Then
            i = 0
        End If
        Rotate += CSng(Sin(Geometry.DegreeToRadian(i))) / 2
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub
    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates StretchRect method on the Direct3D.Device object."
    End Function
    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New Bitmap(LoadResource("StretchRect.png", "DX9Tools_Tester."))
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Stretch Rectangle"
    End Function
End Class
