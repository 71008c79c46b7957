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
