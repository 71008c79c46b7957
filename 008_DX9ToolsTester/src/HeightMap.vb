' Builds a textured terrain from the brightness of an embedded picture and moves a camera over it.
' DoInit loads the picture once as both texture and height source, turns the height grid into a
' triangle-list vertex buffer named "Map", sets up a camera and acquires the mouse through
' DirectInput. Run then reads mouse movement each frame, turns the camera while the left button is
' down, and draws the map through DrawMap, which splits large buffers into several draws. Keys
' move the camera and switch between solid textured fill and untextured wireframe. DoCleanUp
' releases the mouse device, so it must follow DoInit.
Imports lanlaFen
Imports DXTools
Imports DXTTesterExt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput

Public Class HeightMap
    Inherits BaseExample
    Implements IExample

    ''' <summary>
    ''' A DirectInput mouse, polled in Run, separate from the form's own mouse events.
    ''' </summary>
    Private mobjMouse As Microsoft.DirectX.DirectInput.Device
    Private mobjFPS As FPSCounter

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()

        Dim D3DDevice As Microsoft.DirectX.Direct3D.Device = DXTools.Graphics.GetCurrentD3DDevice
        ' Holds the total mouse travel as yaw (X) and pitch (Y) in degrees; Z is not used.
        Dim vPos As Vector3

        'Main loop
        While mobjForm.Created = True

            'Begin the scene
            Dim mousestate As MouseState
            Dim CurMatrix As Matrix

            'Clear the back buffer
            DXTools.Graphics.BeginScene(True, False)

            ' DirectInput mouse X and Y give movement since the last read, so adding them up
            ' builds an angle at one degree per mouse unit.
            mousestate = mobjMouse.CurrentMouseState
            If mousestate.X <> 0 Then vPos.X = vPos.X + mousestate.X
            If mousestate.Y <> 0 Then vPos.Y = vPos.Y + mousestate.Y

            ' Pitch is held within ±89°, so the angle passed to the camera stays short of straight
            ' up or down.
            If vPos.Y < -89 Then vPos.Y = -89
            If vPos.Y > 89 Then vPos.Y = 89

            ' A button byte is non-zero while pressed, so the camera turns only while the left
            ' button is held and the mouse moves. The angles above still build up when no button
            ' is held.
            If (mousestate.GetMouseButtons(0) = Nothing = False) And (mousestate.X <> 0 Or mousestate.Y <> 0) Then
                DXTools.Cameras.RotateCamera(Geometry.DegreeToRadian(vPos.X), Geometry.DegreeToRadian(vPos.Y), 0)
            ElseIf (mobjMouse.CurrentMouseState.GetMouseButtons(1) = Nothing = False) Then
            End If

            'setup for world matrix
            CurMatrix = Matrix.Identity
            CurMatrix.Multiply(Matrix.RotationYawPitchRoll(0, Geometry.DegreeToRadian(90), 0))
            DXTools.GraphicsHelpers.SetWorldMatrix(CurMatrix)
            ' The texture is applied only in solid fill; wireframe draws with textures cleared.
            If Graphics.ReturnFillMode = FillMode.Solid = True Then
                DXTools.Textures.ApplyTexture(0, "CBX")
            Else
                DXTools.Graphics.ClearTextures()
            End If
            DrawMap()
            DXTools.DrawingHelpers.DrawText("Press escape to exit..." & ControlChars.NewLine & "FPS: " & mobjFPS.FPS.ToString, 50, 50)

            'Present the backbuffer contents
            DXTools.Graphics.EndScene()

            ' Now.Ticks counts 100 ns units, matching the one-second period (10,000,000 ticks) the
            ' counter was created with.
            mobjFPS.Update(Now.Ticks)

            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub
    Protected Overrides Sub DoCleanUp()
        mobjFPS = Nothing

        mobjMouse.Dispose()
        mobjMouse = Nothing

        If mobjForm Is Nothing = False Then
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Reads every 4th pixel of CBX.png as a height (its brightness times a quarter) on a grid 8
    ''' units apart, and builds "Map" from it as a triangle list, two triangles a grid cell. The
    ''' grid lies in the XY plane with the height along -Z, so Run's quarter turn about X stands
    ''' the heights up along Y.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        mobjMouse = New Microsoft.DirectX.DirectInput.Device(SystemGuid.Mouse)
        ' Background and non-exclusive access let the mouse be read while the form lacks focus,
        ' without taking the mouse from other windows.
        mobjMouse.SetCooperativeLevel(mobjForm, CooperativeLevelFlags.Background Or CooperativeLevelFlags.NonExclusive)
        mobjMouse.Acquire()

        Dim Tex As Texture = LoadResourceImage("CBX.png", "DX9Tools_Tester.")
        DXTools.Textures.AddTexture("CBX", Tex)
        ' Above the near edge of the map, looking at its middle.
        DXTools.Cameras.AddCamera("Cam", 124, 150, -150, 124, 0, 124, 0, 1, 0, CSng(Math.PI / 4), 1, 10000, True)
        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)

        Dim W, H As Integer
        ' W and H receive the grid's width and height in points.
        Dim Pts() As Vector3 = GeoHelpers.GenerateHeightMap(Tex, New Vector3(8, 0.25F, 8), 4, 4, W, H)
        ' The buffer holds six vertices per cell; for example, a 64 by 64 grid has 63 × 63 cells,
        ' giving 23,814 vertices and 7,938 triangles.
        Dim Verts((W - 1) * (H - 1) * 6 - 1) As CustomVertex.PositionColoredTextured
        Dim n As Integer
        For Y As Integer = 0 To H - 2
            For X As Integer = 0 To W - 2
                ' The cell's two triangles share the diagonal from (X, Y + 1) to (X + 1, Y).
                ' Culling is off, so their winding does not matter.
                For Each Corner As Drawing.Point In New Drawing.Point() {New Drawing.Point(X, Y), New Drawing.Point(X, Y + 1), New Drawing.Point(X + 1, Y), _
                        New Drawing.Point(X + 1, Y), New Drawing.Point(X, Y + 1), New Drawing.Point(X + 1, Y + 1)}
                    ' Points are stored row by row, W to a row.
                    Dim P As Vector3 = Pts(Corner.Y * W + Corner.X)
                    ' Texture coordinates run from 0 to 1 across the grid, so the picture is
                    ' stretched once over the whole map.
                    Verts(n) = New CustomVertex.PositionColoredTextured(P.X, P.Z, -P.Y, Drawing.Color.White.ToArgb, Corner.X / (W - 1), Corner.Y / (H - 1))
                    n += 1
                Next
            Next
        Next
        DXTools.VertexBuffers.CreateVertexBuffer("Map", GetType(CustomVertex.PositionColoredTextured), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleList)

        mobjFPS = New FPSCounter(TimeSpan.FromSeconds(1).Ticks)
    End Sub

    Private Sub DrawMap()
        Dim vb As DXTools.VertexBuffer
        Dim iCnt As Int32
        Dim iSegments As Int32
        Dim I As Int32

        vb = DXTools.VertexBuffers.ReturnVertexBuffer("Map")
        ' The vertex count comes from the buffer's byte size divided by the vertex stride.
        iCnt = (vb.Buffer.SizeInBytes \ CustomVertex.PositionColoredTextured.StrideSize)

        With vb
            ' Each draw is capped at 20,000 triangles, which is 60,000 vertices.
            iSegments = 20000
            If .PrimitiveCount > iSegments Then
                .PrimitiveCount = iSegments

                ' For example, with 70,000 vertices the first pass draws 20,000 triangles from
                ' vertex 0. At vertex 60,000 a full chunk would run past the end, so it draws the
                ' remaining 10,000 \ 3 = 3,333 triangles and stops.
                For I = 0 To iCnt Step iSegments * 3
                    .StartVertex = I
                    If I + (.PrimitiveCount * 3) > iCnt Then
                        .PrimitiveCount = ((iCnt - I) \ 3)
                        DrawingHelpers.DrawVertexBuffer("Map")
                        Exit For
                    Else
                        DrawingHelpers.DrawVertexBuffer("Map")
                    End If
                Next
                ' PrimitiveCount is restored to the whole buffer's count, so the next frame makes
                ' the same test and splits the buffer again.
                .PrimitiveCount = GeneralHelpers.GetPrimitiveCount(.PrimitiveType, iCnt)
            Else
                DrawingHelpers.DrawVertexBuffer("Map")
            End If
        End With
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                mobjForm.Close()
                Exit Sub

            Case Keys.Space
                ' Space toggles the fill mode, and Run chooses texture or none from it each frame.
                If DXTools.Graphics.ReturnFillMode = FillMode.WireFrame = True Then
                    DXTools.Graphics.SetFillMode(FillMode.Solid)
                Else
                    DXTools.Graphics.SetFillMode(FillMode.WireFrame)
                End If
            Case Keys.W
                ' W, S, A and D move the camera 8 units per press; Z and X move it 4.
                DXTools.Cameras.MoveCameraForward(8)
            Case Keys.S
                DXTools.Cameras.MoveCameraBackward(8)
            Case Keys.A
                DXTools.Cameras.PanCameraHorizontally(8)
            Case Keys.D
                DXTools.Cameras.PanCameraHorizontally(-8)
            Case Keys.Z
                DXTools.Cameras.PanCameraVertically(4)
            Case Keys.X
                DXTools.Cameras.PanCameraVertically(-4)
        End Select
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to create and render a basic height map."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "HeightMap.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "HeightMap"
    End Function
End Class
