' Draws a loaded gear mesh in wireframe and reports, every frame, whether a ray from the camera
' through the mouse position hits it. DoInit sets up the form handlers, material, meshes and
' camera. Run then loops until the form closes, passing Intersect the coordinates that
' Form_MouseMove keeps in MousePos. Intersect builds the ray from the device's current view and
' projection matrices and from the camera position set in DoInit.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.Direct3DX

Imports DXTools
Imports lanlaFen
Imports DXTTesterExt
Partial Public Class Intersect
	Inherits DXTTesterExt.BaseExample
	Implements DXTTesterExt.IExample

	''' <summary>
	''' Client-area pixel coordinates of the last mouse move. They stay (0, 0) until the mouse first
	''' moves over the form.
	''' </summary>
	Private MousePos As Vector2

	Public Sub Run() Implements DXTTesterExt.IExample.Run
		DoInit()
		If mobjForm Is Nothing Then Return
		' This is computed once, before the loop, so the red cross stays at the starting centre if
		' the client area is resized.
		Dim Center As New Vector2(mobjForm.ClientSize.Width / 2.0F, mobjForm.ClientSize.Height / 2.0F)
		While mobjForm.Created
			DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

			DrawingHelpers.DrawMesh("Gear", True, True)

			' Picking runs every frame with the last stored mouse position, so the True/False
			' shown follows the cursor without a click.
			Dim Str As String = "Click or press any key to exit... " & Intersect("Gear", Me.MousePos.X, Me.MousePos.Y).ToString()

			DrawingHelpers.BeginLineDrawing()
			DrawingHelpers.DrawLine(Center.X - 10, Center.Y, Center.X + 10, Center.Y, Color.Red)
			DrawingHelpers.DrawLine(Center.X, Center.Y - 10, Center.X, Center.Y + 10, Color.Red)
			DrawingHelpers.EndLineDrawing()

			DrawingHelpers.DrawText(Str, 50, 50)
			Str = Nothing

			DXTools.Graphics.EndScene(True, Filter.None, -1)
			Application.DoEvents()
		End While
		DoCleanUp()
	End Sub

	Public Function Intersect(ByVal MeshName As String, ByVal X As Single, ByVal Y As Single) As Boolean
		Dim dev As Device = DXTools.Graphics.GetCurrentD3DDevice()
		Dim Fin As New Vector3(X, Y, 0)
		Dim vecToDevice = New Vector3(X, Y, 1000.0F)
		' The ray starts at the camera and runs through the client pixel (X, Y): the pixel's
		' place on the view plane, scaled by the projection, turned into world space by the
		' view's axes.
		Fin = DXTools.Cameras.ReturnCameraPosition()
		Dim V As Matrix = dev.Transform.View, P As Matrix = dev.Transform.Projection
		' Maps the pixel to -1..1 across the client area and divides by the projection's x scale.
		' With a width of 800, X = 400 gives 0 and X = 800 gives 1 / P.M11.
		Dim PX As Single = (2.0F * X / mobjForm.ClientSize.Width - 1) / P.M11
		' Y is flipped because client rows grow downward while the view's up axis points up. With
		' a height of 600, Y = 0 gives 1 / P.M22.
		Dim PY As Single = (1 - 2.0F * Y / mobjForm.ClientSize.Height) / P.M22
		' Each component uses one row of the view matrix, so the direction is PX times its first
		' column, plus PY times its second, plus its third. At the centre pixel this is just
		' (V.M13, V.M23, V.M33).
		vecToDevice = New Vector3(PX * V.M11 + PY * V.M12 + V.M13, PX * V.M21 + PY * V.M22 + V.M23, PX * V.M31 + PY * V.M32 + V.M33)
		Dim Temp As DXTools.Mesh = DXTools.Meshes.ReturnMesh(MeshName)

		Return Temp.Mesh.Intersect(Fin, vecToDevice)
	End Function

	Protected Overrides Sub DoCleanUp()
		If Not mobjForm Is Nothing Then
			RemoveHandler mobjForm.Click, AddressOf Form_Click
			RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
			RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
		End If
		MyBase.DoCleanUp()
	End Sub

	Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
		MyBase.DoInit(True, False, DepthFormat.D16)
		mobjForm.Text = "D3D Intersction Example"
		AddHandler mobjForm.Click, AddressOf Form_Click
		AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
		AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove

		Dim dev As Device = DXTools.Graphics.GetCurrentD3DDevice()

		dev.VertexFormat = VertexFormats.Position Or VertexFormats.Normal

		DXTools.Materials.AddMaterial("White", Color.White, Color.White, False)

		Dim t As New DXTools.Mesh()
		t.Mesh = Microsoft.DirectX.Direct3D.Mesh.Torus(dev, 100, 110, 50, 100)
		t.Materials.Add("White")
		DXTools.Meshes.AddMesh("Teapot", t)

		' A failed gear load cleans up and ends DoInit early, which skips the lighting, fill mode
		' and camera setup below.
		If Not GeoHelpers.LoadMesh("Gear", LoadResource("Gear.X", "DX9Tools_Tester."), VertexFormats.Position Or VertexFormats.Texture1, MeshFlags.Managed) Then
			MsgBox("Error: loading Gear object", MsgBoxStyle.Information)
			DoCleanUp()
			Return
		End If

		DXTools.Lights.EnableLighting(False)
		DXTools.Graphics.SetFillMode(FillMode.WireFrame)
		DXTools.Lights.SetAmbientLighting(Color.White)

		DXTools.Cameras.AddCamera("Main", 0, 0, -200, 0, 0, 100, 0, 1, 0, Math.PI / 2, 0, 10000, True)
	End Sub

	' Keeps the mouse position that Run picks with.
	Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		MousePos = New Vector2(e.X, e.Y)
	End Sub

	Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		mobjForm.Close()
	End Sub

	Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		mobjForm.Close()
	End Sub

	Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
		Return "Demonstrates ray picking."
	End Function

	Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
		Return Nothing
	End Function

	Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
		Return "Intersction"
	End Function
End Class
