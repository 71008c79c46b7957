Imports DXTTesterExt
Imports DXTools
Imports xILikeToMoveItMoveIt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class TrackAnimation
  Inherits BaseExample
  Implements IExample

  ''' <summary>
  ''' Created in DoInit and read every frame by Run; DoCleanUp sets it to Nothing only after the
  ''' loop has ended.
  ''' </summary>
  Private TCtrl As lanlaFen.TimeController
  Private mobjAni As Animation(Of Long, String)
  Private mobjSingleBindList As BindList(Of Long)
  ''' <summary>
  ''' Red, Green and Blue go through CInt into Color.FromArgb each frame, which throws outside 0 to
  ''' 255, so their tracks must stay in that range. These field names match the strings given to the
  ''' bind list in SetupTracks; keep the two in step.
  ''' </summary>
  Public Red As Single
  Public Green As Single
  Public Blue As Single
  Public PositionX As Single
  Public Rotation As Single

#Region "Constructors"


#End Region

#Region "Properties"


#End Region

#Region "Methods"

  Public Sub Run() Implements IExample.Run
    'Setup everything we need
    DoInit()
    'Move the projaction matrix from the normal orthographic position to perspective
    GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
    'Setup text we will render
    Dim lstrText As String = vbCrLf & "+ Makes time speed up" & vbCrLf
    lstrText &= "- Makes time slow down" & vbCrLf
    lstrText &= "Hold Control key to increase change" & vbCrLf
    'Sync the timecontroller
    TCtrl.Update(Now().Ticks)
    'Reste the track animaiton
    mobjAni.Reset(TCtrl.CurrentTime)
    ' The time controller is updated before the bind list so the bound fields hold this frame's
    ' values before drawing.
    Do While mobjForm.Created
      'Update the time controller
      TCtrl.Update(Now().Ticks)
      'Update the BindList
      mobjSingleBindList.Update(TCtrl.CurrentTime, True)
      'Begin the scene drawing
      Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
      'Setup matricies moving the object to it's proper location and increasing the rotation
      Dim lobjMatrix As Matrix = Matrix.Identity
      ' Shift by -200,-200 so the rotation turns about the point 200,200 of the model rather than
      ' its corner.
      lobjMatrix.Multiply(Matrix.Translation(-200, -200, 0))
      ' Rotation is in degrees; PI/180 converts it, so 90 becomes about 1.5708 radians.
      lobjMatrix.Multiply(Matrix.RotationZ(CSng(Math.PI / 180) * Rotation))
      ' Placed last so the move is not rotated; PositionX 0 puts the pivot at 150,220.
      lobjMatrix.Multiply(Matrix.Translation(PositionX + 150, 220, 0))
      GraphicsHelpers.SetWorldMatrix(lobjMatrix)
      'Dotn't bother sending the optional drawing chanel, just let it use the standard material
      Materials.ApplyMaterial(System.Drawing.Color.FromArgb(255, CInt(Red), CInt(Green), CInt(Blue)))
      'Since we are using a standard texture the default vertex colored triangle textured fx should be used
      Graphics.SetFillMode(FillMode.Solid)
      'Now the object
      DrawingHelpers.DrawVertexBuffer("Plane", "CBX", 0)
      'Turn the plane into wireframe mode
      Materials.ApplyMaterial(System.Drawing.Color.White)
      ' The fill mode stays wireframe after this frame; the solid pass sets it back at the start
      ' of each loop.
      Graphics.SetFillMode(FillMode.WireFrame)
      'Now draw the plane
      DrawingHelpers.DrawVertexBuffer("Plane", "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}", 0)
      'Show some usefull text
      DrawingHelpers.DrawText("TimeStep: " & TCtrl.TimeStep.ToString & lstrText, 10, 10)
      'We are finished drawing, present the scene to the screen
      Graphics.EndScene(True, Filter.None, -1)
      ' Without this the key and click handlers never run and mobjForm.Created never turns false.
      Windows.Forms.Application.DoEvents()
    Loop
    'Clean our app
    DoCleanUp()
  End Sub

  ''' <summary>
  ''' The bind list is disposed before the animation holding the tracks it was bound to.
  ''' </summary>
  Protected Overrides Sub DoCleanUp()
    TCtrl = Nothing
    RemoveHandler mobjForm.Click, AddressOf Form_Click
    RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    mobjSingleBindList.Dispose()
    mobjSingleBindList = Nothing
    mobjAni.Dispose()
    mobjAni = Nothing
    MyBase.DoCleanUp()
  End Sub

  ''' <summary>
  ''' Only Windowed is passed on; Software is always False and Depth always D16.
  ''' </summary>
  Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
    'Setup everything we need
    MyBase.DoInit(Windowed, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)
    'Setap the form
    mobjForm.Text = "Track Animation Example"
    'Setup a texture
    DXTools.Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))
    'Setup a light
    DXTools.Lights.EnableLighting(True)
    'Set the ambeant light
    Graphics.GetCurrentD3DDevice.RenderState.Ambient = Drawing.Color.White
    'Setup the texture matrix to be used with the CBX texture
    GraphicsHelpers.SetTextureTransform(0, TextureTransform.Count2)
    'Setup a culling mode
    Graphics.SetCullMode(Cull.None)
    'Setup the track animation
    SetupTracks()
    'Setup the geo
    SetupGeo()
    'Setup form events
    AddHandler mobjForm.Click, AddressOf Form_Click
    AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    'Create the time controller
    TCtrl = New lanlaFen.TimeController
  End Sub

  ''' <summary>
  ''' "Plane": a 400 pixel textured square from the origin facing the viewer, so the point 200,200
  ''' that Run turns it about is its middle.
  ''' </summary>
  Private Sub SetupGeo()
    Dim Verts() As CustomVertex.PositionNormalTextured = {New CustomVertex.PositionNormalTextured(0, 0, 1, 0, 0, -1, 0, 0), _
      New CustomVertex.PositionNormalTextured(400, 0, 1, 0, 0, -1, 1, 0), New CustomVertex.PositionNormalTextured(400, 400, 1, 0, 0, -1, 1, 1), _
      New CustomVertex.PositionNormalTextured(0, 400, 1, 0, 0, -1, 0, 1)}
    DXTools.VertexBuffers.CreateVertexBuffer("Plane", GetType(CustomVertex.PositionNormalTextured), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
  End Sub

  Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
    'Close because the form was clicked
    mobjForm.Close()
  End Sub
  Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As Windows.Forms.KeyEventArgs)
    Select Case e.KeyCode
      Case Keys.Escape
        'Close because the ecs key was pressed
        mobjForm.Close()

      ' Control steps by 1, otherwise by 0.01. There is no upper limit.
      Case Keys.Add
        If e.Control Then
          'Increase the time step faster
          TCtrl.TimeStep += 1
        Else
          'Increase the time step slow
          TCtrl.TimeStep += 0.01
        End If

      Case Keys.Subtract
        If e.Control Then
          'Decrease the time step faster
          TCtrl.TimeStep -= 1
        Else
          'Decrease the time step slow
          TCtrl.TimeStep -= 0.01
        End If
        ' Keeps the step from going negative; from 0.5, Control and minus gives -0.5, which
        ' becomes 0.
        If TCtrl.TimeStep < 0 Then TCtrl.TimeStep = 0

      Case Keys.S
        'Save the animation to a file
        Dim lobjWriter As New AnimationWriter(Of Long, String)
        ' A relative path, so the file is written to the process working directory, with times in
        ' seconds.
        lobjWriter.Write("Ani.xml", mobjAni, Nothing, TimeDefinition.Seconds)
        lobjWriter = Nothing
    End Select
  End Sub

  ''' <summary>
  ''' Reader callback: the first track for a key is kept and later ones with the same key are
  ''' dropped. Every kept track is set to CycleLerp.
  ''' </summary>
  Private Sub DoAddTrack(ByVal Key As String, ByVal Track As ITrack(Of Long))
    If mobjAni.ContainsKey(Key) Then
      'We have an existing track for the object
    Else
      Track.PlayStyle = TrackPlayStyle.CycleLerp
      mobjAni.Add(Key, Track)
    End If
  End Sub

  ''' <summary>
  ''' Whole units only: CLng rounds first, so "1.5" seconds becomes 2 seconds, or 20,000,000 ticks.
  ''' Non-numeric text throws. Unlisted definitions are read as raw ticks.
  ''' </summary>
  Private Function DoConvertTime(ByVal Time As String, ByVal TimeDef As TimeDefinition) As Long
    Select Case TimeDef
      Case TimeDefinition.Milliseconds
        'Convert from milliseconds to ticks
        Return TimeSpan.FromMilliseconds(CLng(Time)).Ticks

      Case TimeDefinition.Seconds
        'Convert from seconds to ticks
        Return TimeSpan.FromSeconds(CLng(Time)).Ticks

      Case TimeDefinition.Minutes
        'Convert from minutes to ticks
        Return TimeSpan.FromMinutes(CLng(Time)).Ticks

      Case TimeDefinition.Hours
        'Convert from hours to ticks
        Return TimeSpan.FromHours(CLng(Time)).Ticks

      Case TimeDefinition.Days
        'Convert from days to ticks
        Return TimeSpan.FromDays(CLng(Time)).Ticks

      Case TimeDefinition.Ticks
        'convert from ticks to ticks
        Return CLng(Time)

      Case Else
        Return CLng(Time)

    End Select
  End Function

  ''' <summary>
  ''' CSng parses with the current culture's number format and throws on text it cannot read.
  ''' </summary>
  Private Function DoConvertValue(ByVal Value As String) As Single
    Return CSng(Value)
  End Function

  Private Sub SetupTracks()
    'Setup the animation
    mobjAni = New Animation(Of Long, String)
    'Setup the single bind list
    mobjSingleBindList = New BindList(Of Long)
    'load the animation
    Dim lobjRed As ITrack(Of Long)
    Dim lobjGreen As ITrack(Of Long)
    Dim lobjBlue As ITrack(Of Long)
    Dim lobjPositionX As ITrack(Of Long)
    Dim lobjRotation As ITrack(Of Long)
    Dim lobjReader As New AnimationReader(Of Long)
    lobjReader.AddTrackCallback = AddressOf DoAddTrack
    lobjReader.TimeConverter = AddressOf DoConvertTime
    lobjReader.ValueConverter = AddressOf DoConvertValue
    'Read the animation
    Try
      ' Read failures are ignored. Tracks added before the failure remain, and any name not found
      ' leaves its variable Nothing when it is bound below.
      lobjReader.Read(LoadResource("TrackAnimation.xml", "DX9Tools_Tester."), Nothing, Nothing)
    Catch ex As Exception

    End Try
    lobjRed = Nothing
    lobjGreen = Nothing
    lobjBlue = Nothing
    lobjPositionX = Nothing
    lobjRotation = Nothing
    'setup the red track
    mobjAni.TryGetValue("Red", lobjRed)
    'setup the green track
    mobjAni.TryGetValue("Green", lobjGreen)
    'setup the blue track
    mobjAni.TryGetValue("Blue", lobjBlue)
    'setup the position track
    mobjAni.TryGetValue("PositionX", lobjPositionX)
    'setup the angle track
    mobjAni.TryGetValue("Rotation", lobjRotation)
    'Setup the bindlist
    mobjSingleBindList.Add(Me, "Red", lobjRed, AddressOf AnimationHelpers.GetTrackValue)
    ' Each binding pairs a field name on Me with the track read under the same key.
    mobjSingleBindList.Add(Me, "Green", lobjGreen, AddressOf AnimationHelpers.GetTrackValue)
    mobjSingleBindList.Add(Me, "Blue", lobjBlue, AddressOf AnimationHelpers.GetTrackValue)
    mobjSingleBindList.Add(Me, "PositionX", lobjPositionX, AddressOf AnimationHelpers.GetTrackValue)
    mobjSingleBindList.Add(Me, "Rotation", lobjRotation, AddressOf AnimationHelpers.GetTrackValue)
  End Sub

#End Region

#Region "IExample Impl"

  Public Function GetDescription() As String Implements IExample.GetDescription
    Return "Demonstrates code that uses the animation functionlity provided by DXTools."
  End Function

  Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
    Return New System.Drawing.Bitmap(Me.GetType, "TrackAnimation.png")
  End Function

  Public Function GetName() As String Implements IExample.GetName
    Return "Track Animation"
  End Function

#End Region

End Class
