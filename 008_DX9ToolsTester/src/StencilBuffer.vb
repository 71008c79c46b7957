' Shows the stencil buffer by splitting the window between two copies of a gear that spin in
' opposite directions. Each frame, a flat white quad, half the client width by the full height, is
' drawn with stencil Increment so its area gets a stencil value of 1. The gear is then drawn once
' where the stencil is 0 and once where it is 1. Run calls DoInit with the D24S8 format, which
' provides stencil bits. DoInit loads the gear from an embedded resource and takes its textures
' from resources through LoadMeshHandler. It also builds the quad, camera, timer and matrix stack.
' Run loops while the form exists and finishes with DoCleanUp; a click or any key closes the form,
' which ends the loop.
Imports DXTools
Imports DXTTesterExt
Imports lanlaFen
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System
Imports System.IO
Imports System.Drawing

Public Class StencilBuffer
    Inherits BaseExample
    Implements IExample


    Private mobjStack As Microsoft.DirectX.MatrixStack
    Private mobjTimer As lanlaFen.Timer

    ''' <summary>
    ''' Push and Pop keep the rotation from altering the stack's base matrix. LoadIdentity replaces
    ''' the top, so the gear's world matrix is only the rotation, which uses equal yaw and roll and
    ''' zero pitch.
    ''' </summary>
    Private Sub DrawScene(ByVal Rot As Integer, ByVal Child As String)
        Cameras.ApplyCamera("Cam1")
        mobjStack.Push()
        mobjStack.LoadIdentity()
        mobjStack.RotateYawPitchRoll(Geometry.DegreeToRadian(Rot), 0, Geometry.DegreeToRadian(Rot))
        GraphicsHelpers.SetWorldMatrix(mobjStack.Top)
        DrawingHelpers.DrawMesh(Child, True, True)
        mobjStack.Pop()

    End Sub

    Private Sub SetupLighting()

        ' Two directional lights shine in opposite directions along Z, so both faces of the gear
        ' are lit.
        DXTools.Lights.EnableLighting(True)

        With DXTools.Graphics.GetCurrentD3DDevice

            .Lights(0).Ambient = Color.White
            .Lights(0).Diffuse = Color.White
            .Lights(0).Range = 10000
            .Lights(0).Specular = Color.Green
            .Lights(0).Position = New Vector3(0, 0, 100)
            .Lights(0).Direction = New Vector3(0, 0, -1)
            .Lights(0).Falloff = 1000
            .Lights(0).Type = LightType.Directional
            .Lights(0).Enabled = True
            .Lights(0).Update()

            .Lights(1).Ambient = Color.White
            .Lights(1).Diffuse = Color.White
            .Lights(1).Range = 10000
            .Lights(1).Specular = Color.Green
            .Lights(1).Position = New Vector3(0, 0, -100)
            .Lights(1).Direction = New Vector3(0, 0, 1)
            .Lights(1).Falloff = 1000
            .Lights(1).Type = LightType.Directional
            .Lights(1).Enabled = True
            .Lights(1).Update()

            .RenderState.Ambient = Color.White

        End With

    End Sub


    Public Sub Run() Implements IExample.Run
        DoInit(True, False, DepthFormat.D24S8)
        ' DoInit's failure path has already run DoCleanUp, which sets mobjTimer to Nothing, so the
        ' example leaves here without drawing or cleaning up twice.
        If mobjTimer Is Nothing Then Exit Sub
        mobjTimer.CaptureTime()
        Dim Rot As Integer
        Dim d As Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice()

        While mobjForm.Created
            ' 10000000 \ 60 uses integer division and gives 166666. The angle advances one degree
            ' only once more than that many ticks have passed since the last capture, so spin
            ' speed follows the timer rather than the frame rate. Mod keeps Rot in 0 to 359.
            If mobjTimer.GetTimeInfo(TimeInformation.TicksPerFrame) > 10000000 \ 60 Then
                Rot = (Rot + 1) Mod 360
                mobjTimer.CaptureTime()
            End If

            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            SetupLighting()
            ' In the first pass every quad pixel passes (Always) and increments its stencil value,
            ' taking the quad's area from the cleared 0 to 1.
            d.RenderState.StencilEnable = True
            d.RenderState.StencilFunction = Compare.Always
            d.RenderState.StencilPass = StencilOperation.Increment
            DrawWipe()
            Cameras.ApplyCamera()
            ' Equal with Keep draws only where the stencil matches ReferenceStencil and leaves the
            ' values unchanged. Reference 0 therefore confines this gear to the area outside the
            ' quad.
            d.RenderState.StencilFunction = Compare.Equal
            d.RenderState.StencilPass = StencilOperation.Keep
            d.RenderState.ReferenceStencil = 0
            DrawScene(Rot, "Gear")

            ' Reference 1 confines the second gear to the quad's area, and the negated angle spins
            ' it the other way.
            d.RenderState.ReferenceStencil = 1
            DrawScene(-Rot, "Gear")
            DrawingHelpers.DrawText("Click or press any key to exit...", 50, 50)
            DXTools.Graphics.EndScene(True, Filter.None, -1)

            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub


    ''' <summary>
    ''' The projection built from the client rectangle and an identity world matrix make the quad's
    ''' vertex coordinates, set from the client size in DoInit, be read in that projection's space.
    ''' </summary>
    Private Sub DrawWipe()
        GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
        GraphicsHelpers.SetWorldMatrix(Matrix.Identity)
        DrawingHelpers.DrawVertexBuffer("Wipe")

    End Sub
    ''' <summary>
    ''' This runs both at the end of Run and from DoInit's failure path, which is why the form and
    ''' the stack are checked for Nothing first.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()

        If mobjForm Is Nothing = False Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        End If

        If mobjStack Is Nothing = False Then
            mobjStack.Dispose()
        End If
        mobjStack = Nothing

        RemoveHandler DXTools.General.GetEvents().LoadMesh, AddressOf LoadMeshHandler

        Meshes.RemoveAllMeshes(True)

        mobjTimer = Nothing

        ' Puts back the background colour that DoInit changed to Chocolate.
        DXTools.Viewports.SetViewportBackgroundColor(Color.Black)

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"

        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        ' The handler is attached before LoadMesh so that it can receive the event while the mesh
        ' is loading.
        AddHandler DXTools.General.GetEvents().LoadMesh, AddressOf LoadMeshHandler
        If GeoHelpers.LoadMesh("Gear", General.LoadResource("Gear.X"), VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, MeshFlags.Managed) = False Then
            MsgBox("Error: loading gear object", MsgBoxStyle.Information)
            DoCleanUp()
            Exit Sub
        End If
        ' Integer division halves the width: a client area of 800 by 600 gives a quad of 400 by
        ' 600.
        Dim Size As New System.Drawing.SizeF(mobjForm.ClientSize.Width \ 2, mobjForm.ClientSize.Height)
        Dim C As Integer = Color.FromArgb(255, 255, 255, 255).ToArgb
        ' Four vertices drawn as a TriangleFan make two triangles that cover the rectangle.
        DXTools.VertexBuffers.CreateVertexBuffer("Wipe", GetType(CustomVertex.PositionColored), New CustomVertex.PositionColored() {New CustomVertex.PositionColored(0, 0, 0, C), _
                                                                                                          New CustomVertex.PositionColored(Size.Width, 0, 0, C), _
                                                                                                          New CustomVertex.PositionColored(Size.Width, Size.Height, 0, C), _
                                                                                                          New CustomVertex.PositionColored(0, Size.Height, 0, C)}, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)

        ' Stencil is included in the clear flags so the per-frame clear resets the values the quad
        ' increments. Without it the counts would keep rising and reference 1 would stop matching.
        DXTools.Graphics.SetClearFlags(ClearFlags.Target Or ClearFlags.ZBuffer Or ClearFlags.Stencil)
        With DXTools.Graphics.GetCurrentD3DDevice
            .RenderState.ZBufferEnable = True
            .RenderState.ZBufferWriteEnable = True

        End With
        Cameras.AddCamera("Cam1", 0, 0, -250, 0, 0, 0, 0, 1, 0, CSng(Math.PI / 2), 1, 10000, True)
        mobjTimer = New lanlaFen.Timer()
        mobjStack = New Microsoft.DirectX.MatrixStack
        mobjStack.Push()

        mobjStack.LoadIdentity()

        mobjStack.Translate(250, 0, 0)

        DXTools.Viewports.SetViewportBackgroundColor(Color.Chocolate)
    End Sub
    ''' <summary>
    ''' The Texture argument is left unassigned; the texture is registered under its file name with
    ''' AddTexture instead. Removing the directory lets the name match an embedded resource:
    ''' "tex\gear.bmp" becomes "gear.bmp" and is loaded as "DX9Tools_Tester.gear.bmp".
    ''' </summary>
    Private Sub LoadMeshHandler(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Texture, ByRef TextureName As String)
        TextureName = Path.GetFileName(TextureFilename)
        Dim Txtr As Texture = LoadResourceImage(TextureName)
        DXTools.Textures.AddTexture(TextureName, Txtr)

    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Exit
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        'Exit
        mobjForm.Close()
    End Sub

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "A simple demonstration on how to use the stencil buffer."
    End Function

    Public Function GetImage() As Image Implements IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Stencil Buffer"
    End Function
End Class
