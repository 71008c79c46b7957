' Draws a spinning, skybox-textured box into the back buffer, copies that buffer into a 256 by 256
' render-target texture with StretchRectangle, then redraws the box unrotated with the copy as its
' texture and adds a small sprite preview of it. DoInit loads the mesh, textures, camera and
' timers and opens the first scene. Run's loop ends each scene and opens the next. RotateMethod,
' fired by the timer, advances the shared Rotate angle that RenderBox reads.
Imports DXTools
Imports DXTTesterExt
Imports DX = Microsoft.DirectX
Imports Timers = lanlaFen

Public Class RTSViaStretchRect
    Inherits BaseExample
    Implements IExample

#Region " Fields "
    ''' <summary>
    ''' Angle in radians, used for both yaw and pitch in RenderBox; it only grows, one step per
    ''' RotateMethod call.
    ''' </summary>
    Dim Rotate As Single
    Dim mobjTimer As Timers.TimedEvents(Of String)
    Dim mobjMesh As DXTools.Mesh
    Dim mobjFPS As lanlaFen.FPSCounter
#End Region
#Region " Public Methods "
#Region " Main form "
    Public Sub Run() Implements IExample.Run
        DoInit()
        Dim dev As DX.Direct3D.Device = Graphics.GetCurrentD3DDevice
        Dim s As DX.Direct3D.Surface = Textures.ReturnTexture("RTS").GetSurfaceLevel(0)
        While mobjForm.Created
            mobjTimer.Update()

            ' Texture slot 0 is switched for each pass: "Back" for the scene that gets copied,
            ' "RTS" for the scene that shows the copy.
            mobjMesh.Textures(0) = "Back"
            RenderBox(True)

            '////////////////////////////////////////////////////////////////////////////////////////////////////
            'Render to back buffer and save the results into an off screen buffer for later use
            '////////////////////////////////////////////////////////////////////////////////////////////////////
            Dim sSource As DX.Direct3D.Surface = dev.GetBackBuffer(0, 0, DX.Direct3D.BackBufferType.Mono)
            Dim sDestination As DX.Direct3D.Surface = s
            ' Copies the whole back buffer into the whole 256 by 256 surface, so a larger window
            ' is scaled down, with no filtering applied.
            dev.StretchRectangle(sSource, _
                                 New Rectangle(0, 0, sSource.Description.Width, sSource.Description.Height), _
                                 sDestination, New Rectangle(0, 0, sDestination.Description.Width, sDestination.Description.Height), DX.Direct3D.TextureFilter.None)
            ' A new back-buffer surface is obtained every frame, so each one is disposed here
            ' rather than kept.
            sSource.Dispose()


            Graphics.ClearScene()


            '////////////////////////////////////////////////////////////////////////////////////////////////////
            'Render the previously saved off screen render target texture
            '////////////////////////////////////////////////////////////////////////////////////////////////////
            mobjMesh.Textures(0) = "RTS"
            ' Unrotated and moved 500 further along z, so the copy is shown at a fixed pose while
            ' the original spins.
            RenderBox(False)

            'Test draw the render target texture at its original size
            Dim Dest As Rectangle = New Rectangle(0, 0, s.Description.Width, s.Description.Height)
            ' The preview covers the top-left 256 by 256 pixels at the texture's own size; the
            ' white outline and the label at 5,5 that follow mark it.
            DrawingHelpers.BeginSpriteRender(DX.Direct3D.SpriteFlags.AlphaBlend Or DX.Direct3D.SpriteFlags.SortDepthBackToFront)
            DrawingHelpers.DrawSprite("RTS", Dest, 0, 0)
            DrawingHelpers.EndSpriteRender()
            DrawingHelpers.BeginLineDrawing()
            DrawingHelpers.DrawRectangle(Dest, Color.White)
            DrawingHelpers.EndLineDrawing()
            DrawingHelpers.DrawText("RTS Texture Preview", 5, 5, Color.White)

            DrawingHelpers.DrawText("Click or press any key to exit..." & vbNewLine & "FPS: " & mobjFPS.FPS.ToString, 50, mobjForm.ClientSize.Height - 50, Color.White)

            Graphics.EndScene(True, DX.Direct3D.Filter.None, -1)

            mobjFPS.Update(mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.CurrentTime))

            ' Pumps Windows messages so Form_Click and Form_KeyDown can close the form;
            ' mobjForm.Created then turns false and the loop exits.
            Windows.Forms.Application.DoEvents()
            Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
        End While
        s = Nothing
        DoCleanUp()
    End Sub
    Public Sub RenderBox(ByVal DoRotate As Boolean)
        'Apply the shared Camera on the shared stack
        Cameras.ApplyCamera("Cam")

        'Renders a simple mesh using the Test Mesh with skybox texture
        Dim Mat = DX.Matrix.Identity
        ' The translation is multiplied in first and the rotation after, so under Direct3D's
        ' row-vector order the box is moved 500 down and then turned about the origin, swinging
        ' around it rather than spinning in place.
        If DoRotate Then
            Mat.Multiply(DX.Matrix.Translation(0, -500, 0))
        Else
            Mat.Multiply(DX.Matrix.Translation(0, -500, 500))
        End If
        If DoRotate Then Mat.Multiply(DX.Matrix.RotationYawPitchRoll(Rotate, Rotate, 0))
        GraphicsHelpers.SetWorldMatrix(Mat)
        DrawingHelpers.DrawMesh("Box", True, True)
    End Sub
    ''' <summary>
    ''' Unhooks the form handlers, then clears and disposes the timer before the base cleanup; the
    ''' null check guards only the handler removal.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        mobjFPS = Nothing
        If Not mobjForm Is Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Me.Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown
        End If
        mobjTimer.Clear()
        mobjTimer.Dispose()
        mobjTimer = Nothing
        MyBase.DoCleanUp()
    End Sub
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DX.Direct3D.DepthFormat = DX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(True, False, DX.Direct3D.DepthFormat.D16)

        mobjForm.Text = "D3D Render-to-Surface via StretchRect Example" 'Set The form's title

        AddHandler mobjForm.Click, AddressOf Me.Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        '/////////////////////////////////////////////////////////////////////////////
        'Create cube mesh, load the texture, create camera and start timers
        '////////////////////////////////////////////////////////////////////////////
        'Load and transform the mesh with a skybox texture
        GeoHelpers.LoadMesh("Box", LoadResource("SkyBox.X", "DX9Tools_Tester."), DX.Direct3D.VertexFormats.Position Or DX.Direct3D.VertexFormats.Texture1 Or DX.Direct3D.VertexFormats.Normal, DX.Direct3D.MeshFlags.Managed)

        'white material
        Materials.AddMaterial("White", Color.White, Color.White, False)

        'Load the texture used before rendering to the RTS
        Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))

        'Get the mesh and set its texture and material
        Meshes.GetMesh("Box", mobjMesh)
        mobjMesh.Materials.Add("White")
        mobjMesh.Textures.Add("Back")

        'Apply a camera
        Cameras.AddCamera("Cam", 0, 0, 0, 0, 0, 10, 0, 1, 0, DX.Direct3D.Geometry.DegreeToRadian(90), 1, 10000, False)

        'Disable lighting so we can see the texture colors
        Lights.EnableLighting(False)

        '///////////////////////////////////////
        'Create the render target texture used for the texture
        Dim TheSize As Size = New Size(256, 256)
        ' Direct3D 9 StretchRectangle needs a render-target surface as its destination, so "RTS"
        ' is created as a render-target texture, and Run copies into its level 0.
        Textures.CreateRenderTargetTexture("RTS", TheSize.Width, TheSize.Height, 0)

        '/////////////////////////////////////
        '//Create the simple quad for rendering the offscreen texture using StretchRectangle
        Dim TheSimpleVerts = {New DX.Direct3D.CustomVertex.PositionColored(0, 0, 0, Color.White.ToArgb),
                            New DX.Direct3D.CustomVertex.PositionColored(TheSize.Width, 0, 0, Color.White.ToArgb),
                            New DX.Direct3D.CustomVertex.PositionColored(TheSize.Width, TheSize.Height, 0, Color.White.ToArgb),
                            New DX.Direct3D.CustomVertex.PositionColored(0, TheSize.Height, 0, Color.White.ToArgb),
                            New DX.Direct3D.CustomVertex.PositionColored(0, 0, 0, Color.White.ToArgb)}
        ' Five points, the last repeating the first, drawn as a line strip, trace a closed 256 by
        ' 256 square.
        DXTools.VertexBuffers.CreateVertexBuffer("Rect", TheSimpleVerts(0).GetType, TheSimpleVerts, DX.Direct3D.Usage.None, DX.Direct3D.Pool.Managed, DX.Direct3D.PrimitiveType.LineStrip)
        'Add timer to animate the view
        mobjTimer = New lanlaFen.TimedEvents(Of String)(New lanlaFen.HiResolutionTimer)
        ' The interval is the timer's reported frequency integer-divided by 60, with RotateMethod
        ' registered as its callback.
        mobjTimer.AddInterval(mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.Frequency) \ 60,
                              "RotateMethod", True, AddressOf RotateMethod)

        'Start the FPS counter
        mobjFPS = New lanlaFen.FPSCounter(mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.Frequency))

        ' The first scene; Run begins each next one at the bottom of its loop.
        Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
    End Sub
    ''' <summary>
    ''' Each call adds 0.1 to the static d, which falls back to 0 once it passes 1.0, and adds half
    ''' the sine of d degrees to Rotate: about 0.0087 at d = 1 and 0.0009 at d = 0.1, so the spin
    ''' speeds up and then drops back.
    ''' </summary>
    Private Sub RotateMethod()
        Static d As Single
        d += 0.1F
        If d > 1.0 Then d = 0.0
        Rotate += CSng(Math.Sin(DX.Direct3D.Geometry.DegreeToRadian(d))) / 2
    End Sub
#End Region
#Region " Events "
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub
#End Region

    Public Function GetName() As String Implements IExample.GetName
        Return "RTS via Stretch Rectangle"
    End Function

    Public Function GetImage() As Image Implements IExample.GetImage
        Return New Bitmap(LoadResource("RTSViaStretchRect.png", "DX9Tools_Tester."))
    End Function

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates StretchRect method on the Direct3D.Device object, as well as an alternate way of rendering to a texture."
    End Function

#End Region
  
End Class
