Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports lanlaFen

''' <summary>
''' Zooms the camera back and forth along Z in front of a large textured quad while spinning the
''' quad about Z. Arrow keys change both speeds and Escape closes.
''' </summary>
Public Class Parallax
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Degrees added to the quad's angle on each timer tick. The key handler keeps it within
    ''' -359..359.
    ''' </summary>
    Private mIntRotationSpeed As Integer = 3
    ''' <summary>
    ''' Camera units moved per timer tick, kept within 0..100. At about 30 ticks a second, 10 gives
    ''' roughly 300 units a second.
    ''' </summary>
    Private msngZoomSpeed As Single = 10
    Private WithEvents mobjGameTimer As TimedEvents(Of String)
    ''' <summary>
    ''' Starts true, so the camera first moves from Z -400 towards more negative Z, away from the
    ''' quad at Z 0.
    ''' </summary>
    Private blnZoomingOut As Boolean = True
    Private intRotation As Integer = 0

#Region "Init and cleanup"
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        ' Software and Depth are not passed on, so hardware and D16 are always requested.
        MyBase.DoInit(Windowed, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)
        mobjForm.Text = "Parallax Effect Example"
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        'Setup initial mods
        mIntRotationSpeed = 3
        msngZoomSpeed = 10

        'Create the camera
        DXTools.Cameras.AddCamera("Cam", 0, 0, -400, 0, 0, 0, 0, 1, 0, 1.57079637, 1, 10000, False)

        'Load the image
        DXTools.Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))

        'Lights not needed
        DXTools.Lights.EnableLighting(False)

        'Set cull mode
        DXTools.Graphics.SetCullMode(Cull.None)

        'Setup a timer
        mobjGameTimer = New TimedEvents(Of String)(New lanlaFen.Timer)
        ' Ticks per second divided by 30 with whole-number division gives about 30 updates a
        ' second. Both speeds are therefore per update, not per frame.
        mobjGameTimer.AddInterval(mobjGameTimer.Timer.GetTimeInfo(TimeInformation.TicksPerSecond) \ 30, "Update", True, Nothing)

        'Setup the geometry
        SetupGeo()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' Setting a WithEvents field to Nothing also detaches its Handles-clause handler.
        mobjGameTimer = Nothing
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        MyBase.DoCleanUp()
    End Sub
#End Region

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim rotMat As Matrix = Matrix.Identity
        Dim msg As String

        'Init
        DoInit()

        'Loop
        Do While mobjForm.Created
            'Setup the scene
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            'Update the camera
            DXTools.Cameras.ApplyCamera("Cam")

            'Update the timer
            mobjGameTimer.Update()

            'Rotate the quad
            rotMat = Matrix.Identity
            ' The matrix is rebuilt from identity every frame, so the angle is absolute rather
            ' than accumulated.
            rotMat.RotateZ(Geometry.DegreeToRadian(intRotation))
            DXTools.GraphicsHelpers.SetWorldMatrix(rotMat)

            'Display the quad
            DXTools.DrawingHelpers.DrawVertexBuffer("VB", "CBX", 0)

            'Draw the help info
            msg = "Left/Right keys change rotation speed" & vbCrLf
            msg &= "Up/Down keys change zoom speed" & vbCrLf & vbCrLf
            msg &= "Rotation Speed: " & mIntRotationSpeed.ToString & vbCrLf
            msg &= "Zoom Speed: " & msngZoomSpeed.ToString
            DXTools.DrawingHelpers.DrawText(msg, 10, 10, Color.Red)

            'Render and check events
            DXTools.Graphics.EndScene(True, Filter.None, -1)
            ' Lets the form handle keys and closing. Without it the form could not close, so
            ' Created would stay true and the loop would not end.
            Application.DoEvents()
        Loop

        'Cleanup
        DoCleanUp()
    End Sub

#Region "Setup Functions"
    ''' <summary>
    ''' Create the plane vertex buffer from a vertex array
    ''' </summary>
    Private Sub SetupGeo()
        'Get the image size
        Dim size As Size
        ' Texture coordinates run to Width/100 and Height/100. If wrap addressing is in effect, a
        ' 256-pixel-wide image repeats 2.56 times across the 5000-unit quad.
        DXTools.GraphicsHelpers.GetTextureSize("CBX", size, 0)

        'Create the vertex stuff
        Dim verts() As CustomVertex.PositionTextured = New CustomVertex.PositionTextured(3) { _
            New CustomVertex.PositionTextured(-2500, -2500, 0, 0, 0), _
            New CustomVertex.PositionTextured(2500, -2500, 0, size.Width / 100, 0), _
            New CustomVertex.PositionTextured(2500, 2500, 0, size.Width / 100, size.Height / 100), _
            New CustomVertex.PositionTextured(-2500, 2500, 0, 0, size.Height / 100)}

        'Create the vertex buffer
        DXTools.VertexBuffers.CreateVertexBuffer("VB", verts(0).GetType(), verts, 0, Pool.Managed, PrimitiveType.TriangleFan)
    End Sub
#End Region

    ''' <summary>
    ''' Key pressed
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Values are clamped after the change, so holding a key stops at the limit.
        Select Case e.KeyCode
            Case Keys.Left
                mIntRotationSpeed -= 1
            Case Keys.Right
                mIntRotationSpeed += 1
            Case Keys.Up
                msngZoomSpeed += 1
            Case Keys.Down
                msngZoomSpeed -= 1
            Case Keys.Escape
                mobjForm.Close()
        End Select

        'Check
        If msngZoomSpeed < 0 Then msngZoomSpeed = 0
        If msngZoomSpeed > 100 Then msngZoomSpeed = 100

        ' Keeps a single step under a full turn.
        If mIntRotationSpeed < -359 Then mIntRotationSpeed = -359
        If mIntRotationSpeed > 359 Then mIntRotationSpeed = 359
    End Sub

    ''' <summary>
    ''' Get the description
    ''' </summary>
    ''' <returns>The description of this example</returns>
    ''' <remarks></remarks>
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates code that uses blaw."
    End Function

    ''' <summary>
    ''' Get the example image
    ''' </summary>
    ''' <returns>The image for this examples</returns>
    ''' <remarks></remarks>
    Public Function GetImage() As Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "Parallax.png")
    End Function

    ''' <summary>
    ''' Get the name of this example
    ''' </summary>
    ''' <returns>The name</returns>
    ''' <remarks></remarks>
    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Parallax Effect"
    End Function

    ''' <summary>
    ''' Timer
    ''' </summary>
    Private Sub mobjGameTimer_IntervalEllapsed(ByVal ID As String) Handles mobjGameTimer.IntervalEllapsed
        'Get the camera position
        Dim newPos As Vector3 = DXTools.Cameras.ReturnCameraPosition("Cam")
        Dim newZ As Single

        'Zoom in or out
        If blnZoomingOut Then
            ' Zooming out moves further from the quad at Z 0, and zooming in moves towards it.
            newZ = newPos.Z - msngZoomSpeed
        Else
            newZ = newPos.Z + msngZoomSpeed
        End If

        'Set the camera position
        newPos.Z = newZ
        DXTools.Cameras.SetCameraPosition("Cam", newPos)

        'Check for a switch
        If blnZoomingOut And (newPos.Z < -1000) Then blnZoomingOut = False
        ' Zooming out turns back below Z -1000, and zooming in turns back once Z passes -(speed +
        ' 5). With speed 10 and the start at -400, the closest point reached is Z -10. With speed
        ' 0 the camera stops and the direction never changes.
        If (Not blnZoomingOut) And (newPos.Z > -msngZoomSpeed - 5) Then blnZoomingOut = True

        'Rotate
        intRotation += mIntRotationSpeed

        'Check
        If intRotation > 360 Then intRotation = intRotation - 360
    End Sub

End Class
