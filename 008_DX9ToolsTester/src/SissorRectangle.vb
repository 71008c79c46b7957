' Runs a Direct3D demo in which two rotating gears are clipped to a drawn white box by the
' device's scissor test. DoInit sets up the form and loads the gear mesh, with its textures
' supplied through LoadMeshHandler. It also adds a camera and creates the timer and matrix stack
' that Run uses on every frame. Each pass of Run turns scissoring off to draw the border, then
' turns it on with a matching rectangle and draws both gears and the text. A click or key press
' closes the form, which ends the loop and leads to DoCleanUp.
Imports DXTTesterExt
Imports lanlaFen
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class SissorRectangle
    Inherits BaseExample
    Implements IExample

    ''' <summary>
    ''' Holds the gear world transforms; each frame pushes twice and pops twice, so the depth
    ''' returns to the level DoInit left.
    ''' </summary>
    Dim mobjStack As Microsoft.DirectX.MatrixStack
    ''' <summary>
    ''' Stays Nothing when DoInit fails to load the gear, and Run checks this before entering its
    ''' loop.
    ''' </summary>
    Dim mobjTimer As lanlaFen.Timer

    Public Sub Run() Implements IExample.Run
        DoInit(True)
        If mobjTimer Is Nothing Then Exit Sub

        mobjTimer.CaptureTime()

        Dim _device As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice
        Dim i As Integer

        Do While mobjForm.Created

            ' The angle advances one degree only after more than 16 ms since the last capture, so
            ' it turns at most about 60 degrees a second however fast frames are drawn; Mod 360
            ' keeps i within 0 to 359.
            If mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.eGetTicks) > TimeSpan.FromMilliseconds(16).Ticks Then
                i = (i + 1) Mod 360
                mobjTimer.CaptureTime()
            End If

            Dim v As DXTools.Viewport = DXTools.Viewports.GetCurrentViewport

            ' Resets the previous frame's clipping so the scene clear and the border lines are not
            ' limited by it.
            _device.ScissorRectangle = New Rectangle(0, 0, v.Viewport.Width, v.Viewport.Height)
            _device.RenderState.ScissorTestEnable = False

            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            DXTools.DrawingHelpers.BeginLineDrawing()

            DXTools.DrawingHelpers.DrawLine(75, 50, 325, 50, Color.White)
            DXTools.DrawingHelpers.DrawLine(325, 50, 325, 350, Color.White)
            DXTools.DrawingHelpers.DrawLine(325, 350, 75, 350, Color.White)
            DXTools.DrawingHelpers.DrawLine(75, 50, 75, 350, Color.White)

            DXTools.DrawingHelpers.EndLineDrawing()

            ' Rectangle takes x, y, width and height, so 75+250 = 325 and 50+300 = 350 match the
            ' border lines; everything drawn from here on, the text included, is cut to this area.
            _device.ScissorRectangle = New Rectangle(75, 50, 250, 300)
            _device.RenderState.ScissorTestEnable = True

            DXTools.Cameras.ApplyCamera("Cam1")

            mobjStack.Push()

            mobjStack.LoadIdentity()

            ' LoadIdentity replaced the pushed copy, so the first gear is only turned by i in yaw
            ' and roll about the origin.
            mobjStack.RotateYawPitchRoll(Geometry.DegreeToRadian(CSng(i)), 0, Geometry.DegreeToRadian(CSng(i)))

            DXTools.GraphicsHelpers.SetWorldMatrix(mobjStack.Top)

            DXTools.DrawingHelpers.DrawMesh("Gear", True, True)

            mobjStack.Push()

            mobjStack.LoadIdentity()

            ' Rolling by -i, moving by (135,110) and rolling by -i again offsets the second gear
            ' and turns it against the first.
            mobjStack.RotateYawPitchRoll(0, 0, Geometry.DegreeToRadian(CSng(-i)))

            mobjStack.Translate(135, 110, 0)

            mobjStack.RotateYawPitchRoll(0, 0, Geometry.DegreeToRadian(CSng(-i)))

            DXTools.GraphicsHelpers.SetWorldMatrix(mobjStack.Top)

            DXTools.DrawingHelpers.DrawMesh("Gear", True, True)

            mobjStack.Pop()

            mobjStack.Pop()

            DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 50, 50)

            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)

            Application.DoEvents()
        Loop

        DoCleanUp()

    End Sub

    Protected Overrides Sub DoCleanUp()
        If mobjForm IsNot Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        ' DoCleanUp also runs when DoInit fails before the stack is created, hence the Nothing
        ' check.
        If mobjStack IsNot Nothing Then mobjStack.Dispose()
        mobjStack = Nothing

        RemoveHandler DXTools.General.GetEvents.LoadMesh, AddressOf LoadMeshHandler
        ' Meshes, the LoadMesh handler and the background colour are shared DXTools state, so they
        ' are removed or reset here.
        DXTools.Meshes.RemoveAllMeshes(True)
        mobjTimer = Nothing

        DXTools.Viewports.SetViewportBackgroundColor(Color.Black)

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(True, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)

        mobjForm.Text = "D3D SissorRectangle Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        AddHandler DXTools.General.GetEvents.LoadMesh, AddressOf LoadMeshHandler

        ' The handler attached above must be in place before this call so the gear's textures are
        ' found among the embedded resources.
        If DXTools.GeoHelpers.LoadMesh("Gear", LoadResource("Gear.X", "DX9Tools_Tester."), Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Normal Or Direct3D.VertexFormats.Texture1, Direct3D.MeshFlags.Managed) = False Then
            MsgBox("Error: loading Gear object", MsgBoxStyle.Information)
            DoCleanUp()
            Exit Sub
        End If

        DXTools.Lights.EnableLighting(False)
        ' The camera sits at z = -250 and looks at the origin with Y up. It uses a 90-degree field
        ' of view, with near and far planes at 1 and 10000.
        DXTools.Cameras.AddCamera("Cam1", 0, 0, -250, 0, 0, 0, 0, 1, 0, 1.5707964F, 1, 10000, True)

        mobjTimer = New lanlaFen.Timer

        mobjStack = New Microsoft.DirectX.MatrixStack
        mobjStack.Push()

        mobjStack.LoadIdentity()

        mobjStack.Translate(250, 0, 0)

        DXTools.Viewports.SetViewportBackgroundColor(Color.Chocolate)
    End Sub
    ''' <summary>
    ''' Runs once for each texture a loading mesh refers to. It cuts the path to its file name,
    ''' which becomes the texture key, then loads that image from the embedded resources with the
    ''' shown prefix.
    ''' </summary>
    Private Sub LoadMeshHandler(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Microsoft.DirectX.Direct3D.Texture, ByRef TextureName As String)
        TextureName = IO.Path.GetFileName(TextureFilename)

        ' When using the resource stream the only way is to loop though and try to find the textures name and
        'then simply use it or not
        Dim _tex As Microsoft.DirectX.Direct3D.Texture = LoadResourceImage(TextureName, "DX9Tools_Tester.")

        DXTools.Textures.AddTexture(TextureName, _tex)
    End Sub
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates the use of the D3D SissorRectangle property."
    End Function
    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New Bitmap(Me.GetType, "SissorRect.png")
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "SissorRectangle"
    End Function

End Class
