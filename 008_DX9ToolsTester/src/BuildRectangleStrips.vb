' Draws a rectangle built by the shared geometry helpers and lets the user reshape it and switch
' how it is split. The mode in Showing, the strip count in TheCount and the Rect bounds are the
' only state. Each key press and mouse drag changes that state and then calls SetupGeo, which
' rebuilds the "VB" buffer from it. Run only redraws whatever "VB" holds each frame and lists the
' current count and mode. DoInit must run before the loop because it creates the first buffer.
Imports DXTTesterExt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput
Imports System.Windows.Forms

Partial Public Class BuildRectangleStrips
    Inherits BaseExample
    Implements IExample

    ''' <summary>
    ''' Bounds of the shape in client pixels. The left mouse button moves it and the right button
    ''' resizes it.
    ''' </summary>
    Private Rect As Drawing.RectangleF
    ''' <summary>
    ''' Chooses the builder in SetupGeo: horizontal strips, vertical strips, or a point list along
    ''' the diagonal.
    ''' </summary>
    Private Enum ShowWhat
        Horiz
        Vert
        LinePoints
    End Enum
    Private Showing As ShowWhat = ShowWhat.Horiz
    ''' <summary>
    ''' Number of strips or points. Key handling keeps it at least 1 for strips and at least 2 for
    ''' points. The + key has no upper bound.
    ''' </summary>
    Private TheCount As Integer = 10

    Public Sub Run() Implements IExample.Run
        DoInit()
        Do While mobjForm.Created
            DXTools.Graphics.BeginScene()
            ' The projection is rebuilt every frame from the current client rectangle.
            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle)

            ' Point lists get no textured solid pass. Only the wireframe pass below is always
            ' drawn.
            If Showing <> ShowWhat.LinePoints Then
                DXTools.Graphics.SetFillMode(FillMode.Solid)
                DXTools.DrawingHelpers.DrawVertexBuffer("VB", "CBX")
            End If
            DXTools.Graphics.SetFillMode(FillMode.WireFrame)
            DXTools.DrawingHelpers.DrawVertexBuffer("VB", "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}")

            Dim Txt As String
            Txt = "Press 1 for horizontial strips" & vbNewLine
            Txt &= "Press 2 for vertical strips" & vbNewLine
            Txt &= "Press 3 for line points" & vbNewLine
            Txt &= "Use + - to add and remove strips" & vbNewLine
            Txt &= "Left/Right mouse buttons manipulate the rectangle" & vbNewLine
            Txt &= "---------------------------------" & vbNewLine
            ' The enum's ToString gives the mode name, for example "10 - Horiz".
            Txt &= TheCount.ToString() & " - " & Showing.ToString()
            DXTools.DrawingHelpers.DrawText(Txt, 10, 10, Drawing.Color.Yellow)

            DXTools.Graphics.EndScene()
            Application.DoEvents()
        Loop
        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' Unhooks the same handlers DoInit attached, so the closed form no longer calls back into
        ' this example.
        RemoveHandler Me.mobjForm.MouseMove, AddressOf Form_MouseMove
        RemoveHandler Me.mobjForm.KeyDown, AddressOf Form_KeyDown
        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"

        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        ' "CBX" is the texture the solid pass in Run draws with.
        DXTools.Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))
        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)

        ' Starts as a 300 x 200 rectangle at (150, 150) in client pixels.
        Rect = New Drawing.RectangleF(150, 150, 300, 200)
        ' Builds "VB" once so the first frame has something to draw.
        SetupGeo()
    End Sub

    ''' <summary>
    ''' Rebuilds "VB" from Rect: TheCount strips across or down it as a triangle strip, or
    ''' TheCount points from its top-left to its bottom-right corner as a point list.
    ''' </summary>
    Private Sub SetupGeo()
        Dim Pts() As Vector3
        ' Starts as Nothing and is passed only to the strip builders. If it is still Nothing after
        ' the call, as in the point case, every vertex keeps UV (0,0).
        Dim tVerts() As Vector2 = Nothing
        Dim pType As PrimitiveType = PrimitiveType.TriangleStrip

        Select Case Showing
            Case ShowWhat.Horiz
                Pts = DXTools.GeoHelpers.BuildHorizRectangleStrip(Rect, TheCount, tVerts)
            Case ShowWhat.Vert
                Pts = DXTools.GeoHelpers.BuildVertRectangleStrip(Rect, TheCount, tVerts)
            Case Else
                ' Runs from the top-left corner to the bottom-right corner. With TheCount = 2 you
                ' get just those two points.
                Pts = DXTools.GeoHelpers.BuildLinePoints(New Vector3(Rect.Left, Rect.Top, 0), New Vector3(Rect.Right, Rect.Bottom, 0), TheCount)
                pType = PrimitiveType.PointList
        End Select

        Dim Verts(Pts.Length - 1) As CustomVertex.PositionColoredTextured
        For I As Integer = 0 To Pts.Length - 1
            ' Vertex colour is white. UV is set to (0,0) here and overwritten below when the
            ' builder supplied texture coordinates.
            Verts(I) = New CustomVertex.PositionColoredTextured(Pts(I), Drawing.Color.White.ToArgb, 0, 0)
            If tVerts IsNot Nothing Then
                Verts(I).Tu = tVerts(I).X
                Verts(I).Tv = tVerts(I).Y
            End If
        Next

        ' The old "VB" is removed first because the buffer is recreated under the same name on
        ' every change.
        DXTools.VertexBuffers.RemoveVertexBuffer("VB", True)
        DXTools.VertexBuffers.CreateVertexBuffer("VB", GetType(CustomVertex.PositionColoredTextured), Verts, Usage.None, Pool.Managed, pType)
    End Sub

    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                ' Dragging with the left button puts the top-left corner under the cursor and
                ' keeps the size.
                Rect.Location = New Drawing.PointF(e.X, e.Y)
                SetupGeo()
            Case Windows.Forms.MouseButtons.Right
                ' Moves to the left of or above the corner are ignored so the size never goes
                ' negative. A cursor exactly on the edge gives zero width or height.
                If e.X < Rect.Left Then Exit Sub
                If e.Y < Rect.Top Then Exit Sub
                ' Puts the bottom-right corner under the cursor. For example, Rect at (150,150)
                ' dragged to (400,300) gets size 250 x 150.
                Rect.Size = New Drawing.SizeF(e.X - Rect.Left, e.Y - Rect.Top)
                SetupGeo()
        End Select
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Windows.Forms.Keys.D1
                Showing = ShowWhat.Horiz
            Case Windows.Forms.Keys.D2
                Showing = ShowWhat.Vert
            Case Windows.Forms.Keys.D3
                Showing = ShowWhat.LinePoints
                ' A line of points needs two ends, so switching to points raises the count to 2 if
                ' needed.
                If TheCount < 2 Then TheCount = 2
            Case Windows.Forms.Keys.Add
                ' With Ctrl held, + and - change the count by 10 instead of 1.
                If e.Control Then
                    TheCount += 10
                Else
                    TheCount += 1
                End If
            Case Windows.Forms.Keys.Subtract
                If e.Control Then
                    TheCount -= 10
                Else
                    TheCount -= 1
                End If

                ' After a decrease the count is clamped to the minimum for the current mode. For
                ' example, 5 with Ctrl+- gives -5, which becomes 1 for strips or 2 for points.
                If Showing <> ShowWhat.LinePoints Then
                    If TheCount < 1 Then TheCount = 1
                Else
                    If TheCount < 2 Then TheCount = 2
                End If
            Case Windows.Forms.Keys.Escape
                mobjForm.Close()
                ' Leaves before SetupGeo, since the form is closing.
                Exit Sub
        End Select
        ' Every other key, including ones not handled above, rebuilds the geometry.
        SetupGeo()
    End Sub

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates the code to build a rectangle strip."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New Drawing.Bitmap(Me.GetType(), "RectStrip.png")
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Build Rectangle Strips"
    End Function
End Class
