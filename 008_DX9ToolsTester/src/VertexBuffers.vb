Imports DXTools
Imports DXTTesterExt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class VertexBuffers
  Inherits BaseExample
  Implements IExample

  Public Sub Run() Implements IExample.Run
    'Setup everything we need
    DoInit()
    'Main Rendering Loop
    Do While mobjForm.Created
      'We are in an update loop
      Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
      'Move the projaction matrix from the normal orthographic position to perspective
      GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
      'Scale and move the object
      Dim lobjWorldMatrix As Matrix = Matrix.Identity
      ' Scale comes before translate so the 200,150 offset is not scaled; reversed, it would
      ' become 60000,30000.
      lobjWorldMatrix.Multiply(Matrix.Scaling(300, 200, 1))
      lobjWorldMatrix.Multiply(Matrix.Translation(200, 150, 0))
      GraphicsHelpers.SetWorldMatrix(lobjWorldMatrix)
      'Draw the vertex buffer
      DrawingHelpers.DrawVertexBuffer("VertBuffer")
      'Stop the scene so we can render the image to the screen
      Graphics.EndScene(True, Filter.None, -1)
      'Allow the application to process user interaction, Rendering etc.
      Windows.Forms.Application.DoEvents()
    Loop

    'Clean our app
    DoCleanUp()
  End Sub

  ''' <summary>
  ''' "VertBuffer" is a unit square from the origin with a colour at each corner, which Run scales to
  ''' 300 by 200.
  ''' </summary>
  Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
    MyBase.DoInit(Windowed, Software, Depth)
    mobjForm.Text = GetName() & " Example"
    AddHandler mobjForm.Click, AddressOf Form_Click
    AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

    Dim Verts() As CustomVertex.PositionColored = {New CustomVertex.PositionColored(0, 0, 1, Drawing.Color.Red.ToArgb), _
      New CustomVertex.PositionColored(1, 0, 1, Drawing.Color.Lime.ToArgb), New CustomVertex.PositionColored(1, 1, 1, Drawing.Color.Blue.ToArgb), _
      New CustomVertex.PositionColored(0, 1, 1, Drawing.Color.Yellow.ToArgb)}
    DXTools.VertexBuffers.CreateVertexBuffer("VertBuffer", GetType(CustomVertex.PositionColored), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
    Lights.EnableLighting(False)
    Graphics.SetCullMode(Cull.None)
  End Sub

  Protected Overrides Sub DoCleanUp()
    If Not mobjForm Is Nothing Then
      RemoveHandler mobjForm.Click, AddressOf Form_Click
      RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    End If
    MyBase.DoCleanUp()
  End Sub

  Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
    mobjForm.Close()
  End Sub

  ''' <summary>
  ''' Any key closes the form, not just Escape.
  ''' </summary>
  Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As Windows.Forms.KeyEventArgs)
    mobjForm.Close()
  End Sub

  Public Function GetDescription() As String Implements IExample.GetDescription
    Return "Demonstrates how to use DXTools vertex buffers."
  End Function

  Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
    Return New System.Drawing.Bitmap(Me.GetType, "VertexBuffers.png")
  End Function

  Public Function GetName() As String Implements IExample.GetName
    Return "Vertex Buffers"
  End Function

End Class
