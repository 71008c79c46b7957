' Plays a video file into Direct3D textures and draws the current frame on a quad on each pass of
' the render loop. DoInit builds the quad, opens the video and hooks its frame event to RTT, which
' copies each delivered frame into Tex. Run draws whatever Tex last received and rewinds the clip
' when it reaches its end. Keys pause, resume or stop the video, and DoCleanUp unhooks the event
' before releasing Tex and the video.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTTesterExt
Imports Microsoft.DirectX.AudioVideoPlayback
Imports DXTools
Public Class VideoTexture
  Inherits BaseExample
  Implements IExample

  Private Vid As Microsoft.DirectX.AudioVideoPlayback.Video
  Private Tex As Texture
  ''' <summary>
  ''' Four corners in fan order, drawn straight from this array rather than from a named vertex
  ''' buffer.
  ''' </summary>
  Dim Verts(3) As CustomVertex.PositionColoredTextured
  
#Region "IExample Impl"

  Public Sub Run() Implements IExample.Run
    'Create the device and all requirments
    DoInit()
    Dim ldevDevice As Device = Graphics.GetCurrentD3DDevice
    'Main Rendering Loop
    Do While mobjForm.Created
      'We are in an update loop
      Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
      'Move the projaction matrix from the normal orthographic position to perspective
      GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
      Dim lobjWorldMatrix As Matrix = Matrix.Identity
      'Scale the object
      lobjWorldMatrix.Multiply(Matrix.Scaling(100, 50, 1))
      GraphicsHelpers.SetWorldMatrix(lobjWorldMatrix)
      DXTools.Textures.ApplyTexture(0, Tex)
      ' This format must match PositionColoredTextured: a position, a diffuse colour and one set
      ' of texture coordinates.
      ldevDevice.VertexFormat = VertexFormats.Position Or VertexFormats.Diffuse Or VertexFormats.Texture1
      ' The four-vertex fan gives two triangles, 0-1-2 and 0-2-3.
      ldevDevice.DrawUserPrimitives(PrimitiveType.TriangleFan, 2, Verts)
      Graphics.EndScene(True, Filter.None, -1)

      ' Rewinding once the position equals the duration makes the clip repeat.
      If Vid.CurrentPosition = Vid.Duration Then Vid.SeekCurrentPosition(0, SeekPositionFlags.AbsolutePositioning)

      Windows.Forms.Application.DoEvents()
    Loop
    'Clean our app
    DoCleanUp()
  End Sub

  Protected Overrides Sub DoCleanUp()
    ' The handler is unhooked first so no frame reaches RTT while Tex and Vid are being released.
    RemoveHandler Vid.TextureReadyToRender, AddressOf Me.RTT
    ' Tex is only made in RTT, so it is still Nothing if no frame ever arrived.
    If Not Tex Is Nothing Then Tex.Dispose()
    Tex = Nothing
    Vid.Dispose()
    Vid = Nothing
    If Not mobjForm Is Nothing Then
      RemoveHandler mobjForm.Click, AddressOf Form_Click
      RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    End If
    MyBase.DoCleanUp()
  End Sub

  ''' <summary>
  ''' The video plays onto textures that RTT copies into Tex; the quad spans 1 to 5 by 1 to 7, which
  ''' Run's scaling makes a 400 by 300 picture from 100, 50.
  ''' </summary>
  Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
    MyBase.DoInit(Windowed, Software, Depth)
    mobjForm.Text = GetName() & " Example"
    AddHandler mobjForm.Click, AddressOf Form_Click
    AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

    Dim lintWhite As Integer = Drawing.Color.White.ToArgb
    Verts(0) = New CustomVertex.PositionColoredTextured(1, 1, 1, lintWhite, 0, 0)
    Verts(1) = New CustomVertex.PositionColoredTextured(5, 1, 1, lintWhite, 1, 0)
    Verts(2) = New CustomVertex.PositionColoredTextured(5, 7, 1, lintWhite, 1, 1)
    Verts(3) = New CustomVertex.PositionColoredTextured(1, 7, 1, lintWhite, 0, 1)
    Lights.EnableLighting(False)
    Graphics.SetCullMode(Cull.None)

    ' Relative to the working directory, the program's folder, as in VideoPlayer.
    Vid = New Video(IO.Path.Combine("Media", "VBNET.avi"), False)
    ' Hooked before rendering to texture and playing so that the first frame is caught.
    AddHandler Vid.TextureReadyToRender, AddressOf Me.RTT
    Vid.RenderToTexture(Graphics.GetCurrentD3DDevice)
    Vid.Play()
  End Sub

  Private Sub RTT(ByVal Sender As Object, ByVal e As TextureRenderEventArgs)
    Dim lSrc As Surface = e.Texture.GetSurfaceLevel(0)
    Dim lDesc As SurfaceDescription = lSrc.Description()
    ' Tex takes its size and format from the first frame only: a 320 by 240 frame gives a 320 by
    ' 240 Tex, and every later frame is copied into that same texture.
    If Tex Is Nothing Then Tex = New Texture(Graphics.GetCurrentD3DDevice, lDesc.Width, lDesc.Height, 0, Usage.None, lDesc.Format, Pool.Managed)
    Dim lDst As Surface = Tex.GetSurfaceLevel(0)
    Try
      ' Only level 0 is copied, without filtering; both surfaces are released in Finally even if
      ' the copy throws.
      SurfaceLoader.FromSurface(lDst, lSrc, Filter.None, 0)
    Finally
      lDst.Dispose()
      lSrc.Dispose()
    End Try
  End Sub

  Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
    'Close because the form was clicked
    mobjForm.Close()
  End Sub
  Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As Windows.Forms.KeyEventArgs)
    Select Case e.KeyCode
      Case Keys.Space
        ' After S the video is neither playing nor paused, so Space has no effect on a stopped
        ' video.
        If Vid.Playing Then
          Vid.Pause()
        ElseIf Vid.Paused Then
          Vid.Play()
        End If
      Case Keys.S
        Vid.Stop()
        ' The rewind after Stop leaves the position at the start.
        Vid.SeekCurrentPosition(0, SeekPositionFlags.AbsolutePositioning)
      Case Keys.Escape
        'Close because the ecs key was pressed
        mobjForm.Close()
    End Select
  End Sub
#End Region

  Public Function GetDescription() As String Implements IExample.GetDescription
    Return "Demonstrates how to render a video onto a texture."
  End Function

  Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
    Return Nothing
  End Function

  Public Function GetName() As String Implements IExample.GetName
    Return "Simple Video Texture"
  End Function
End Class
