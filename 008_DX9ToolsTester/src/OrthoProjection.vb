' Draws a textured quad on a projection built from the form's client rectangle and lets mouse
' drags move, resize and rotate it. DoInit prepares the texture, render states and vertex buffer
' once. Each pass of Run rebuilds the world matrix from Rect and Rotation, which Form_MouseMove
' changes between frames, then draws the quad twice.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTools

Public Class OrthoProjection
	Inherits DXTTesterExt.BaseExample
	Implements DXTTesterExt.IExample

	Private Rotation As Integer
	Private Rect As Rectangle

	Public Sub Run() Implements DXTTesterExt.IExample.Run
		DoInit()

		Do While (mobjForm.Created)

            ' Rebuilt each frame from the current client rectangle, so a resized form is followed.
            GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

			SetupRotation()

			' A textured solid pass is followed by an untextured wireframe pass over the same
			' vertices, which outlines the quad; fill mode stays wireframe until the next frame
			' sets it back.
			Graphics.SetFillMode(FillMode.Solid)
			DrawingHelpers.DrawVertexBuffer("VB", "CBX")
			Graphics.SetFillMode(FillMode.WireFrame)
			DrawingHelpers.DrawVertexBuffer("VB")

			Dim sb As String = "Left/Right mouse buttons manipulate the rectangle" & vbCrLf & "Middle mouse button rotates the rectangle"
			DrawingHelpers.DrawText(sb, 10, 10, Color.Yellow)

			Graphics.EndScene(True)

			System.Windows.Forms.Application.DoEvents()
			Graphics.BeginScene(True)
		Loop

		DoCleanUp()
	End Sub

	Private Sub SetupRotation()
		Dim position As Vector3, tran As Vector3
		Dim matWorld As Matrix = Matrix.Identity

		' Half the size, by integer division; for Rect 100,100,200,200 the centre lands at
		' position 200,200.
		Dim Origin As New Vector3((Rect.Width \ 2), (Rect.Height \ 2), 0)

		tran = New Vector3(Rect.Left, Rect.Top, 0)
		position = Vector3.Add(tran, Origin)

		' Scale, then rotate, then translate: the unit quad is centred on the origin, so it spins
		' about its own centre before being moved to position.
		matWorld.Multiply(Matrix.Scaling(Rect.Width, Rect.Height, 1))
		matWorld.Multiply(Matrix.RotationZ(Geometry.DegreeToRadian(Rotation)))
		matWorld.Multiply(Matrix.Translation(position))

		GraphicsHelpers.SetWorldMatrix(matWorld)
	End Sub

	''' <summary>
	''' The quad starts as a 200 pixel square; the first scene is begun here, since Run's loop
	''' begins each next scene at its end.
	''' </summary>
	Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
		MyBase.DoInit(Windowed, Software, Depth)
		mobjForm.Text = GetName() & " Example"
		AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove

		Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))
		Lights.EnableLighting(False)
		Graphics.SetCullMode(Cull.None)
		Rect = New Rectangle(100, 100, 200, 200)
		SetupGeo()

		Graphics.BeginScene(True)
	End Sub

	Protected Overrides Sub DoCleanUp()
		RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
		MyBase.DoCleanUp()
	End Sub

	Private Sub SetupGeo()
		' Corners at plus or minus 0.5 make a unit square, so scaling by Rect's size gives exactly
		' that many pixels; they run in perimeter order for the triangle fan, with texture
		' coordinates covering the whole image.
		Dim CustomVertices(3) As CustomVertex.PositionColoredTextured

		CustomVertices(0) = New CustomVertex.PositionColoredTextured(-0.5, -0.5, 0, Color.White.ToArgb, 0, 0)
		CustomVertices(1) = New CustomVertex.PositionColoredTextured(0.5, -0.5, 0, Color.White.ToArgb, 1, 0)
		CustomVertices(2) = New CustomVertex.PositionColoredTextured(0.5, 0.5, 0, Color.White.ToArgb, 1, 1)
		CustomVertices(3) = New CustomVertex.PositionColoredTextured(-0.5, 0.5, 0, Color.White.ToArgb, 0, 1)

		DXTools.VertexBuffers.CreateVertexBuffer("VB", CustomVertices(0).GetType, CustomVertices, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
	End Sub

	Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		Select Case e.Button
			Case Windows.Forms.MouseButtons.Left
				Rect.Location = New Point(e.X, e.Y)
			Case Windows.Forms.MouseButtons.Right
				' Sets the bottom-right corner at the cursor; Max keeps each side at least 1 pixel
				' when the cursor passes above or left of Rect.
				Rect.Width = Math.Max(1, e.X - Rect.Left)
				Rect.Height = Math.Max(1, e.Y - Rect.Top)
			Case Windows.Forms.MouseButtons.Middle
				' The cursor's X pixel becomes the angle in degrees, clamped to 0 to 359; an X of
				' 420 gives 359.
				Rotation = e.X
				If Rotation < 0 Then Rotation = 0
				If Rotation > 359 Then Rotation = 359
		End Select
	End Sub

	Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
		Return "Demonstrates code that uses a OrthoOffCenterLH projection matrix."
	End Function

	Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
		Return New Bitmap(Me.GetType, "OrthoProject.png")
	End Function

	Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
		Return "Orthographic Projection"
	End Function
End Class
