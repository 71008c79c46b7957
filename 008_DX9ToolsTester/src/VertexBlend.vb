' Draws a two-coloured band that the fixed-function pipeline bends by vertex blending, and lets
' the mouse move, turn and bend it. DoInit builds the blended vertex buffer and turns on
' two-weight blending. Each frame, Run calls SetupRotation, which turns Rotation, BlendRotation
' and Rect into the world matrix and World1, then draws. The mouse and key handlers only write
' those fields or the fill mode, and Run picks the changes up on the next frame.
Imports DXTTesterExt
Imports DXTools
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class VertexBlend
  Inherits BaseExample
  Implements IExample

  ''' <summary>
  ''' Field order gives the layout the declared Format expects: position, the two blend weights,
  ''' then the diffuse colour; 12 + 4 + 4 + 4 bytes make the stride of 24.
  ''' </summary>
  Private Structure Vertex
    Public Position As Vector3
    Public Blend1 As Single
    Public Blend2 As Single
    Public Color As Integer
    Public Shared Format As VertexFormats = VertexFormats.PositionBlend2 Or VertexFormats.Diffuse
    Public Shared StrideSize As Integer = 24
  End Structure

  ''' <summary>
  ''' Both angles are whole degrees, kept from 0 to 359 by Form_MouseMove.
  ''' </summary>
  Private Rotation As Integer = 0
  Private BlendRotation As Integer = 0
  ''' <summary>
  ''' Only Rect's corner and size are used: SetupRotation turns them into the band's centre.
  ''' </summary>
  Private Rect As System.Drawing.Rectangle

#Region "Constructors"


#End Region

#Region "Properties"


#End Region

#Region "Methods"

  Public Sub Run() Implements IExample.Run
    'Setup everything we need
    DoInit()
    Dim lstrText As String = "Left mouse button moves the shape" & vbCrLf
    lstrText &= "Middle mouse button rotates the shape" & vbCrLf
    lstrText &= "Right mouse button rotates the shape using blend weight" & vbCrLf
    lstrText &= "W and S sets toggles witeframe and solid rendering"
    Do While mobjForm.Created
      Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
      GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
      SetupRotation()
      'Draw the object
      DrawingHelpers.DrawVertexBuffer("VB")
      DrawingHelpers.DrawText(lstrText, 10, 10, Drawing.Color.Yellow)
      Graphics.EndScene(True, Filter.None, -1)
      Windows.Forms.Application.DoEvents()
    Loop
    'Clean our app
    DoCleanUp()
  End Sub

  Private Sub SetupRotation()
    Dim lobjMatrix As Matrix
    lobjMatrix = Matrix.Identity()
    ' Integer halves of the size plus the corner give the centre; the starting Rect (211, 213,
    ' 200, 40) centres the band on (311, 233).
    Dim lPoint As Vector3 = New Vector3(CSng(Rect.Width \ 2), CSng(Rect.Height \ 2), 0)
    Dim lPoint2 As Vector3 = New Vector3(CSng(Rect.Left), CSng(Rect.Top), 0)
    Dim lobjTrans As Vector3 = Vector3.Add(lPoint2, lPoint)
    lobjMatrix = Matrix.Identity()
    ' Rotating before translating turns the band about its own middle, because its vertices are
    ' built around the origin.
    lobjMatrix.Multiply(Matrix.RotationZ(Geometry.DegreeToRadian(Rotation)))
    lobjMatrix.Multiply(Matrix.Translation(lobjTrans))
    GraphicsHelpers.SetWorldMatrix(lobjMatrix)
    lobjMatrix = Matrix.Identity()
    ' World1 has no translation, so blended positions are pulled towards the untransformed band:
    ' with both angles 0 and the starting Rect, the right-end vertex (100, -20) weighs (411, 213)
    ' and (100, -20) by 0.5 each and lands at (255.5, 96.5).
    lobjMatrix.Multiply(Matrix.RotationZ(Geometry.DegreeToRadian(BlendRotation)))
    'Set matrix index 1 to the blend rotation
    GraphicsHelpers.SetTransform(TransformType.World1, lobjMatrix)
  End Sub

  ''' <summary>
  ''' "VB" is a 200 by 40 band round the origin, ten quads as a triangle strip. Each vertex weighs
  ''' the world matrix by Blend1 and World1 by Blend2 (the two add up to 1): the left end follows
  ''' the world matrix alone, the right end only half, so turning World1 bends the band.
  ''' </summary>
  Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
    MyBase.DoInit(Windowed, Software, Depth)
    mobjForm.Text = GetName() & " Example"
    AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
    AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

    ' There are 22 vertices in 11 columns, each with a bottom and a top point; in strip order each
    ' new vertex joins the previous two, which makes 20 triangles.
    Dim Verts(21) As Vertex
    For Cnt As Integer = 0 To 10
      For Side As Integer = 0 To 1
        With Verts(Cnt * 2 + Side)
          .Position = New Vector3(Cnt * 20 - 100, Side * 40 - 20, 1)
          ' Blend2 grows by 0.05 per column, so column 0 gets 0, column 5 gets 0.25 and column 10
          ' gets 0.5.
          .Blend2 = Cnt / 20.0F
          .Blend1 = 1 - .Blend2
          .Color = If(Side = 0, Drawing.Color.Orange, Drawing.Color.Cyan).ToArgb
        End With
      Next
    Next
    DXTools.VertexBuffers.CreateVertexBuffer("VB", GetType(Vertex), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleStrip)

    Lights.EnableLighting(False)
    Graphics.SetCullMode(Cull.None)
    ' Without this state the device ignores the weights in each vertex and draws with the world
    ' matrix alone.
    Graphics.GetCurrentD3DDevice.RenderState.VertexBlend = Microsoft.DirectX.Direct3D.VertexBlend.TwoWeights
    Rect = New System.Drawing.Rectangle(211, 213, 200, 40)
  End Sub

  Protected Overrides Sub DoCleanUp()
    RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
    RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    MyBase.DoCleanUp()
  End Sub

  Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As Windows.Forms.MouseEventArgs)
    Select Case e.Button
      Case Windows.Forms.MouseButtons.Left
        ' Rect's corner follows the cursor and the plain turn is reset, while the blend angle is
        ' kept.
        Rect.Location = New Point(e.X, e.Y)
        Rotation = 0
      Case Windows.Forms.MouseButtons.Right
        ' The cursor's X becomes the angle: an X of 500 is held at 359 and a negative X at 0.
        BlendRotation = e.X
        If BlendRotation < 0 Then BlendRotation = 0 : Exit Sub
        If BlendRotation > 359 Then BlendRotation = 359 : Exit Sub
      Case Windows.Forms.MouseButtons.Middle
        Rotation = e.X
        If Rotation < 0 Then Rotation = 0 : Exit Sub
        If Rotation > 359 Then Rotation = 359 : Exit Sub
    End Select
  End Sub

  Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As Windows.Forms.KeyEventArgs)
    Select Case e.KeyCode
      Case Keys.W
        ' The fill mode stays set until the other key is pressed.
        Graphics.SetFillMode(FillMode.WireFrame)
      Case Keys.S
        Graphics.SetFillMode(FillMode.Solid)
      Case Keys.Escape
        'Close because the ecs key was pressed
        mobjForm.Close()
    End Select
  End Sub

#End Region

#Region "IExample Impl"

  Public Function GetDescription() As String Implements IExample.GetDescription
    Return "Demonstrates code that uses blending weights."
  End Function

  Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
    Return New System.Drawing.Bitmap(Me.GetType, "VertexBlending.png")
  End Function

  Public Function GetName() As String Implements IExample.GetName
    Return "Vertex Blending"
  End Function

#End Region

End Class
