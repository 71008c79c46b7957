' Shows generated plane, box and donut meshes in a window and lets the user reshape and rotate
' them live. Run first calls DoInit, which hooks the mouse and key handlers, sets the camera,
' wireframe and no-cull states, and builds the first mesh. Run then redraws every frame until the
' form closes, and finally unhooks the handlers. Key handlers change the shape and the three
' shared counters, then call SetupGeo to rebuild the "Mesh" vertex buffer. Mouse drags set the
' Rotation angles that SetupRotation turns into the world matrix each frame, and BuildMsg reads
' the same fields to print the controls and current values.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class CreateShape
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Angles in degrees, each clamped to 0..359 by Form_MouseMove; X is used as yaw, Y as pitch
    ''' and Z as roll.
    ''' </summary>
    Private Rotation As Vector3
    Private Enum MeshShape
        Plane = 1
        Box = 2
        Donut = 3
    End Enum
    ''' <summary>
    ''' Starts as Box, matching the 4/4/4 counter defaults that Form_KeyDown restores whenever the
    ''' Space cycle returns to Box.
    ''' </summary>
    Private mintShape As MeshShape = MeshShape.Box
    ''' <summary>
    ''' For Plane and Box these three counters are row, column and stack subdivisions; for Donut,
    ''' BuildMsg labels them start degree, degrees per ring and ring count. The key handlers keep
    ''' them within 1..20 for Plane and Box and allow up to 500 for Donut.
    ''' </summary>
    Private mintRows As Integer = 4
    Private mintColumns As Integer = 4
    Private mintStacks As Integer = 4

    ''' <summary>
    ''' Rebuilt every frame, so the on-screen help lists only the keys that apply to the current
    ''' shape and shows the live counter values.
    ''' </summary>
    Private Function BuildMsg() As String
        Dim s As String = "Left/Right/Middle mouse buttons rotate the shape" + vbNewLine
        If mintShape = MeshShape.Box Or mintShape = MeshShape.Plane Then s += "Q/W Set row count" + vbNewLine
        If mintShape = MeshShape.Box Or mintShape = MeshShape.Plane Then s += "A/S Set column count" + vbNewLine
        If mintShape = MeshShape.Box Then s += "Z/X Set stack count" + vbNewLine
        If mintShape = MeshShape.Donut Then s += "Q/W Sets start degree" + vbNewLine
        If mintShape = MeshShape.Donut Then s += "A/S Sets end degree" + vbNewLine
        If mintShape = MeshShape.Donut Then s += "Z/X Sets ring count" + vbNewLine
        s += "F Toggles fill mode" + vbNewLine
        s += "C Toggles culling" + vbNewLine
        s += "Spacebar changes shape" + vbNewLine

        ' Donut reuses the same three fields as the other shapes, so only the labels differ.
        If mintShape = MeshShape.Donut Then
            s += "StartDeg: " + mintRows.ToString + " DegPerRing: " + mintColumns.ToString + " RingCount: " + mintStacks.ToString + vbNewLine
        Else
            s += "Rows: " + mintRows.ToString + " Columns: " + mintColumns.ToString + " Stacks: " + mintStacks.ToString + vbNewLine
        End If
        s += "Shape: " + mintShape.ToString
        Return s
    End Function

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        'Init form
        DoInit()

        ' Each pass renders one frame and then pumps messages; closing the form, for example with
        ' Escape, ends Created and drops through to cleanup.
        Do While mobjForm.Created = True
            'Begin scene
            DXTools.Graphics.BeginScene()

            DXTools.Cameras.ApplyCamera()

            ' The world matrix is set after the camera and before drawing, so the mesh is drawn
            ' with this frame's rotation.
            SetupRotation()

            'Draw the shape
            DXTools.DrawingHelpers.DrawVertexBuffer("Mesh")

            'Draw directions for the example
            DXTools.DrawingHelpers.DrawText(BuildMsg, 10, 10, Color.Yellow)

            'End scene
            DXTools.Graphics.EndScene()

            ' DoEvents lets the mouse and key handlers run between frames; the state they change
            ' is picked up by the next frame.
            Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

    Private Sub SetupRotation()
        Dim m As Matrix = Matrix.Identity
        Dim v As New Vector3(mobjForm.ClientSize.Width \ 2, mobjForm.ClientSize.Height \ 2, 0)
        ' Each angle goes through DegreeToRadian; for example, a yaw of 180 becomes pi, a half
        ' turn.
        m.RotateYawPitchRoll(Geometry.DegreeToRadian(Rotation.X), Geometry.DegreeToRadian(Rotation.Y), Geometry.DegreeToRadian(Rotation.Z))
        DXTools.GraphicsHelpers.SetWorldMatrix(m)
    End Sub

    ''' <summary>
    ''' The handlers are removed before the base cleanup so no input event reaches an example that
    ''' is being torn down.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        'Remove event handlers
        RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        ' Only Windowed is forwarded; the depth format is always D16, and Software takes the base
        ' default.
        MyBase.DoInit(Windowed, , DepthFormat.D16)

        mobjForm.Text = GetName() & " Example"

        'Add event handlers
        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        DXTools.Cameras.AddCamera("Main", 0, 0, -75, 0, 0, 0, 0, 1, 0, 1.5707964F, 1, 10000, True)

        ' Lighting is off so the PositionColored vertices show their own yellow colour instead of
        ' being lit.
        DXTools.Lights.EnableLighting(False)

        ' Wireframe with no culling starts the view showing every triangle edge, back faces
        ' included.
        DXTools.Graphics.SetFillMode(FillMode.WireFrame)
        DXTools.Graphics.SetCullMode(Cull.None)

        'Setup geometry
        SetupGeo()
    End Sub

    ''' <summary>
    ''' Rebuilds "Mesh" as a triangle list of the current shape: a 50 x 50 plane, a 40 unit box,
    ''' or a donut of radii 15 and 30, all centred on the origin.
    ''' </summary>
    Private Sub SetupGeo()
        Dim Pts() As Vector3

        ' Case Else covers Donut; the counters are passed straight through, so their meaning
        ' depends on the shape.
        Select Case mintShape
            Case MeshShape.Plane
                Pts = DXTools.GeoHelpers.CreatePlane(New RectangleF(-25, -25, 50, 50), mintRows, mintColumns)
            Case MeshShape.Box
                Pts = DXTools.GeoHelpers.CreateBox(New Vector3(0, 0, 0), New Vector3(40, 40, 40), mintRows, mintColumns, mintStacks)
            Case Else
                Pts = DXTools.GeoHelpers.CreateDonut(New RectangleF(-30, -30, 60, 60), 15, 30, mintRows, mintColumns, mintStacks)
        End Select

        ' Using Pts.Length - 1 as the upper bound gives exactly one vertex per point. All vertices
        ' share one colour, so the shape reads by its edges in wireframe.
        Dim Verts(Pts.Length - 1) As CustomVertex.PositionColored
        For I As Integer = 0 To Pts.Length - 1
            Verts(I) = New CustomVertex.PositionColored(Pts(I), Color.Yellow.ToArgb)
        Next

        ' The old buffer is removed first so the same name can be created again; this runs on
        ' every rebuild, including the first.
        DXTools.VertexBuffers.RemoveVertexBuffer("Mesh", True)
        ' With TriangleList, every three consecutive points form one triangle, so the points from
        ' the GeoHelpers call are used in their given order.
        DXTools.VertexBuffers.CreateVertexBuffer("Mesh", GetType(CustomVertex.PositionColored), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleList)
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            ' Space cycles Box, Plane, Donut and back to Box, resetting the counters to that
            ' shape's defaults; Donut starts at 0, 45 and 4.
            Case Keys.Space
                If mintShape = MeshShape.Box Then
                    mintShape = MeshShape.Plane
                    mintRows = 4
                    mintColumns = 4
                    mintStacks = 4
                ElseIf mintShape = MeshShape.Plane Then
                    mintShape = MeshShape.Donut
                    mintRows = 0
                    mintColumns = 45
                    mintStacks = 4
                ElseIf mintShape = MeshShape.Donut Then
                    mintShape = MeshShape.Box
                    mintRows = 4
                    mintColumns = 4
                    mintStacks = 4
                End If
                SetupGeo()
            Case Keys.Q
                mintRows -= 1
                ' The lower bound is 1 for every shape, so pressing Q at a donut start of 0 gives
                ' 1; 0 comes back only by cycling shapes.
                If mintRows < 1 Then mintRows = 1
                SetupGeo()
            Case Keys.W
                mintRows += 1
                ' Donut counters may reach 500, while grid counters stop at 20.
                If mintShape = MeshShape.Donut Then
                    If mintRows > 500 Then mintRows = 500
                Else
                    If mintRows > 20 Then mintRows = 20
                End If
                SetupGeo()
            Case Keys.A
                mintColumns -= 1
                If mintColumns < 1 Then mintColumns = 1
                SetupGeo()
            Case Keys.S
                mintColumns += 1
                If mintShape = MeshShape.Donut Then
                    If mintColumns > 500 Then mintColumns = 500
                Else
                    If mintColumns > 20 Then mintColumns = 20
                End If
                SetupGeo()
            Case Keys.Z
                mintStacks -= 1
                ' A donut keeps at least 2 rings; the other shapes keep at least 1 stack.
                If mintShape = MeshShape.Donut Then
                    If mintStacks < 2 Then mintStacks = 2
                Else
                    If mintStacks < 1 Then mintStacks = 1
                End If
                SetupGeo()
            Case Keys.X
                mintStacks += 1
                If mintShape = MeshShape.Donut Then
                    If mintStacks > 500 Then mintStacks = 500
                Else
                    If mintStacks > 20 Then mintStacks = 20
                End If
                SetupGeo()
            Case Keys.C
                If DXTools.Graphics.ReturnCullMode = FillMode.Point Then
                    DXTools.Graphics.SetCullMode(Cull.CounterClockwise)
                Else
                    DXTools.Graphics.SetCullMode(Cull.None)
                End If
            Case Keys.F
                ' Toggles between Solid and WireFrame; any other fill mode becomes Solid.
                If DXTools.Graphics.ReturnFillMode = FillMode.Solid Then
                    DXTools.Graphics.SetFillMode(FillMode.WireFrame)
                Else
                    DXTools.Graphics.SetFillMode(FillMode.Solid)
                End If
            Case Keys.Escape
                mobjForm.Close()
        End Select
    End Sub
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only a move with exactly one of these buttons held matches a case. The pointer's
        ' horizontal position becomes the angle, so X = 420 is clamped to 359 and a drag off the
        ' left edge (X = -5) is clamped to 0.
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                Rotation.X = e.X
                If Rotation.X < 0 Then Rotation.X = 0
                If Rotation.X > 359 Then Rotation.X = 359
            Case Windows.Forms.MouseButtons.Right
                Rotation.Y = e.X
                If Rotation.Y < 0 Then Rotation.Y = 0
                If Rotation.Y > 359 Then Rotation.Y = 359
            Case Windows.Forms.MouseButtons.Middle
                Rotation.Z = e.X
                If Rotation.Z < 0 Then Rotation.Z = 0
                If Rotation.Z > 359 Then Rotation.Z = 359
        End Select
    End Sub


    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates code that uses the CreateDonut, CreateBox, CreatePlane methods to generate geometry."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        ' Loads an image embedded as a manifest resource, located relative to this type's
        ' namespace.
        Return New Bitmap(Me.GetType(), "CreateShape.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Create Shape"
    End Function
End Class
