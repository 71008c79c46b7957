' Shows an ellipse built by GeoHelpers inside a rectangle the user drags, drawn in wireframe over
' a red outline of that rectangle. Mouse drags and the P key change the corners, the point count
' or the primitive type, and each change calls BuildVerts, which replaces vertex buffer "VB". Run
' only draws whatever buffer is current at that moment. TL, BR, NumPoints and dType are shared
' between the handlers and BuildVerts; BuildVerts also fills in their starting values on its first
' call from DoInit.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTTesterExt
Imports DXTools

Partial Public Class GenerateEllipse
    Inherits BaseExample
    Implements IExample

    ''' <summary>
    ''' These are the corners of the ellipse's bounding rectangle, in the form's client coordinates
    ''' as the mouse events give them.
    ''' </summary>
    Private TL As Vector2
    Private BR As Vector2
    Private NumPoints As Int32
    ''' <summary>
    ''' This starts at 0, which BuildVerts treats as not yet set.
    ''' </summary>
    Private dType As PrimitiveType

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()

        Dim Text As String = "Press any key to exit..." & ControlChars.NewLine
        Text &= "Drag using Left/Right/Middle mouse buttons" & ControlChars.NewLine
        Text &= "Press P to change primitive type." & ControlChars.NewLine

        'Main loop
        While mobjForm.Created = True

            Graphics.BeginScene(True, False)

            GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
            ' An identity world matrix is used because the vertices are built directly from client
            ' coordinates.
            GraphicsHelpers.SetWorldMatrix(Matrix.Identity)

            DrawingHelpers.BeginLineDrawing()
            DrawingHelpers.DrawRectangle(TL.X, TL.Y, BR.X, BR.Y, Color.Red)
            DrawingHelpers.EndLineDrawing()

            DrawingHelpers.DrawVertexBuffer("VB")
            DrawingHelpers.DrawText(Text & "Type: " & dType.ToString(), 10, 10)

            Graphics.EndScene()

            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        If mobjForm Is Nothing = False Then
            RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed)
        mobjForm.Text = GetName() & " Example"

        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        Lights.EnableLighting(False)
        Graphics.SetCullMode(Cull.None)
        ' Wireframe fill shows the triangle types as outlines, so each can be compared with the
        ' line types.
        Graphics.SetFillMode(FillMode.WireFrame)

        BuildVerts()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' P steps the type through LineStrip, PointList, TriangleFan, TriangleList, TriangleStrip,
        ' LineList and back to LineStrip; any other key closes the form.
        Select Case e.KeyCode
            Case Keys.P
                If dType = PrimitiveType.TriangleStrip Then
                    dType = PrimitiveType.LineList
                ElseIf dType = PrimitiveType.TriangleList Then
                    dType = PrimitiveType.TriangleStrip
                ElseIf dType = PrimitiveType.TriangleFan Then
                    dType = PrimitiveType.TriangleList
                ElseIf dType = PrimitiveType.PointList Then
                    dType = PrimitiveType.TriangleFan
                ElseIf dType = PrimitiveType.LineStrip Then
                    dType = PrimitiveType.PointList
                ElseIf dType = PrimitiveType.LineList Then
                    dType = PrimitiveType.LineStrip
                Else
                    ' A type outside the cycle is left alone, and no rebuild is done.
                    Exit Sub
                End If
                BuildVerts()
            Case Else
                mobjForm.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Left drag moves the top left corner of the ellipse's rectangle, right drag the bottom right
    ''' corner, and middle drag up or down changes the number of points.
    ''' </summary>
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Select Case e.Button
            Case MouseButtons.Left
                TL = New Vector2(e.X, e.Y)
            Case MouseButtons.Right
                BR = New Vector2(e.X, e.Y)
            Case MouseButtons.Middle
                ' The point count is the mouse's distance from the bottom of the client area, at
                ' least 3; for example, in a client area 480 high, y = 380 gives 100 points.
                NumPoints = Math.Max(3, mobjForm.ClientSize.Height - e.Y)
            Case Else
                Exit Sub
        End Select
        ' Every handled button rebuilds at once, so the buffer follows the drag on each move.
        BuildVerts()
    End Sub

    ''' <summary>
    ''' Rebuilds vertex buffer "VB" from NumPoints points of the ellipse inside TL-BR, drawn as dType.
    ''' The first call starts with a 36 point line strip round the window's middle.
    ''' </summary>
    Private Sub BuildVerts()
        ' On the first call, the count of 0 becomes 36.
        If NumPoints < 3 Then NumPoints = 36
        If dType = 0 Then dType = PrimitiveType.LineStrip
        ' Corners that coincide, as both do at (0, 0) on the first call, would give an empty
        ' rectangle, so they are reset to one inset 100 pixels from each edge.
        If TL.X = BR.X AndAlso TL.Y = BR.Y Then
            TL = New Vector2(100, 100)
            BR = New Vector2(mobjForm.ClientSize.Width - 100, mobjForm.ClientSize.Height - 100)
        End If

        ' The strip and the fan close the ellipse by going round once more to the first point.
        Dim intCount As Integer = NumPoints
        If dType = PrimitiveType.LineStrip Or dType = PrimitiveType.TriangleFan Then intCount += 1
        ' The step angle is 2π / NumPoints. With 36 points it is 10°, so the extra point for a
        ' strip or fan falls at 360°.
        Dim Pts() As Vector2 = GeoHelpers.GenerateEllipsePoints(RectangleF.FromLTRB(TL.X, TL.Y, BR.X, BR.Y), intCount, CSng(2 * Math.PI / NumPoints), 0)
        Dim Verts(Pts.Length - 1) As CustomVertex.PositionColored
        For I As Integer = 0 To Pts.Length - 1
            Verts(I) = New CustomVertex.PositionColored(Pts(I).X, Pts(I).Y, 1, Color.White.ToArgb)
        Next

        ' The buffer is rebuilt under the same name, so the old "VB" is removed before the new
        ' one, with the current primitive type, is created.
        DXTools.VertexBuffers.RemoveVertexBuffer("VB", True)
        DXTools.VertexBuffers.CreateVertexBuffer("VB", GetType(CustomVertex.PositionColored), Verts, Usage.None, Pool.Managed, dType)
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to use DXTools to generate an ellipse."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "GenerateEllipse.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Generate Ellipse"
    End Function
End Class
