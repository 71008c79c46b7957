' Draws a slowly turning sky box into the full viewport, then again into a 256 by 256 corner
' viewport that an animation slides around the main viewport's edges. DoInit loads the mesh,
' material, texture and camera, adds the corner viewport and binds two looping tracks to XPos and
' YPos. Each frame, Run advances the turn and lets the bind list write XPos and YPos for the
' current time. It then moves the corner viewport there and draws both views, with a border round
' the corner.
Imports DXTTesterExt
Imports DXTools
Imports xILikeToMoveItMoveIt
Imports Microsoft.DirectX

Public Class Viewports
  Inherits BaseExample
  Implements IExample

  Private mobjAni As Animation(Of Long, String)
  Private mobjSingleBindList As BindList(Of Long)
  ''' <summary>
  ''' Written by the bind list and read by Run as the corner viewport's top-left position in pixels.
  ''' </summary>
  Public XPos As Single
  Public YPos As Single

  Public Sub Run() Implements IExample.Run
    'Setup the main viewport and camera
    DoInit()
    Dim lobjWorldMatrix As Matrix = Matrix.Identity
    Dim lngLastTime As Long
    Do While mobjForm.Created
      ' lngLastTime starts at 0, so the first frame turns; after that at most one step is taken
      ' per 10 ms, however long the gap.
      If Now().Ticks > lngLastTime + TimeSpan.FromMilliseconds(10).Ticks Then
        'Rotate the object
        lobjWorldMatrix.Multiply(Matrix.RotationYawPitchRoll(0.01, CSng(Math.Sin(0.01)) / 2, 0))
        GraphicsHelpers.SetWorldMatrix(lobjWorldMatrix)
        lngLastTime = Now().Ticks
      End If
      ' Current clock ticks serve as the animation time, and the looping tracks map them onto the
      ' corner's path.
      mobjSingleBindList.Update(Now().Ticks, True)
      Cameras.SetCurrentCamera("SkyCam", True)
      'We are in an update loop
      DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
      'We do not clear the scene, because the sky box will take up the entire viewport
      DXTools.Viewports.ApplyViewport("{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}")
      DrawingHelpers.DrawMesh("Sky", True, True)
      Dim lviwPort As Viewport = DXTools.Viewports.ReturnViewport("Corner")
      'Move the corner viewport
      lviwPort.Viewport.X = CInt(XPos)
      lviwPort.Viewport.Y = CInt(YPos)
      DXTools.Viewports.ApplyViewport("Corner")
      Graphics.ClearScene()
      ' The same mesh and camera are drawn again, now inside the corner viewport.
      DrawingHelpers.DrawMesh("Sky", True, True)
      DrawingHelpers.BeginLineDrawing()
      ' Coordinates here are within the corner viewport; Width - 1 and Height - 1 (255) keep the
      ' border on its last row and column.
      DrawingHelpers.DrawRectangle(0, 0, lviwPort.Viewport.Width - 1, lviwPort.Viewport.Height - 1, Drawing.Color.White)
      DrawingHelpers.EndLineDrawing()
      'We are at the end of scene
      DXTools.Graphics.EndScene(True, Microsoft.DirectX.Direct3D.Filter.None, -1)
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
    ' The bind list is disposed before the animation whose tracks it was given.
    mobjSingleBindList.Dispose()
    mobjSingleBindList = Nothing
    mobjAni.Dispose()
    mobjAni = Nothing
    MyBase.DoCleanUp()
  End Sub

  Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
    'Start the main part of the engine
    MyBase.DoInit(True, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)
    'Add a viewport for a corner we will animate
    Dim ldevDevice As Microsoft.DirectX.Direct3D.Device = Graphics.GetCurrentD3DDevice
    Dim lobjView As New Viewport
    ' The viewport is 256 by 256 at the origin with a depth range of 0 to 1; Run moves it every
    ' frame.
    lobjView.Viewport = GeneralHelpers.CreateViewport(0, 0, 256, 256, 0, 1)
    DXTools.Viewports.AddViewport("Corner", lobjView)
    Dim lobjMesh As New Mesh
    'Load the mesh from  the resources
    lobjMesh.Mesh = Microsoft.DirectX.Direct3D.Mesh.FromStream(LoadResource("SkyBox.X", "DX9Tools_Tester."), Microsoft.DirectX.Direct3D.MeshFlags.Managed, ldevDevice)
    ' The mesh refers to its material and texture by name; both are added below.
    lobjMesh.Materials.Add("White")
    lobjMesh.Textures.Add("Back")
    Meshes.AddMesh("Sky", lobjMesh)
    Materials.AddMaterial("White", Drawing.Color.White, Drawing.Color.White, True)
    'Add our 1 texture
    Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))
    Cameras.AddCamera("SkyCam", New Vector3(0, 500, -400), New Vector3(0, 0, 0), New Vector3(0, 1, 0), 0.7853982F, 1, 10000, False)
    'Now setup some animation
    Dim lobjVptr As Viewport = DXTools.Viewports.GetCurrentViewport
    mobjAni = New Animation(Of Long, String)
    mobjSingleBindList = New BindList(Of Long)
    Dim lobjAniX As New Track(Of Long)
    Dim lobjAniY As New Track(Of Long)
    'Setup the play mode
    lobjAniX.PlayStyle = TrackPlayStyle.CycleLerp
    lobjAniY.PlayStyle = TrackPlayStyle.CycleLerp
    'Setup the timekeys
    Dim lalngKeys() As Long = AnimationHelpers.BuildTimeKeys(0, 5, TimeSpan.FromSeconds(2).Ticks)
    ' The X values are 0, then the right limit twice, then the main X twice; with a 640-wide
    ' viewport the limit is 640 - 256 - 1 = 383, so the corner covers columns 383 to 638.
    lobjAniX.Add(lalngKeys, 0, lobjVptr.Viewport.Width - lobjView.Viewport.Width - 1, lobjVptr.Viewport.Width - lobjView.Viewport.Width - 1, lobjVptr.Viewport.X, lobjVptr.Viewport.X)
    ' Y holds while X moves right, runs to the bottom limit, holds while X returns, then goes
    ' back; with a main origin of 0, 0 the corner visits top-left, top-right, bottom-right,
    ' bottom-left and top-left again.
    lobjAniY.Add(lalngKeys, 0, lobjVptr.Viewport.Y, lobjVptr.Viewport.Height - lobjView.Viewport.Height - 1, lobjVptr.Viewport.Height - lobjView.Viewport.Height - 1, lobjVptr.Viewport.Y)
    'Add the track
    mobjAni.Add("XPos", lobjAniX)
    mobjAni.Add("YPos", lobjAniY)
    mobjSingleBindList.Add(Me, "XPos", lobjAniX, AddressOf AnimationHelpers.GetTrackValue)
    mobjSingleBindList.Add(Me, "YPos", lobjAniY, AddressOf AnimationHelpers.GetTrackValue)
    mobjForm.Text = "Viewports Example"
    AddHandler mobjForm.Click, AddressOf Form_Click
    AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
  End Sub

  Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
    mobjForm.Close()
  End Sub

  Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As Windows.Forms.KeyEventArgs)
    mobjForm.Close()
  End Sub

  Public Function GetDescription() As String Implements IExample.GetDescription
    Return "Demonstrates how to use viewports."
  End Function

  Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
    Return New System.Drawing.Bitmap(Me.GetType, "Viewports.png")
  End Function

  Public Function GetName() As String Implements IExample.GetName
    Return "Viewports"
  End Function
End Class
