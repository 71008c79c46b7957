' Runs a first-person walking example: each frame sets the camera from Pos and Direction, draws
' the sky mesh and a textured ground plane, then, at most once per update interval, steps physics
' and reads DirectInput mouse and keyboard. GetInput turns keys into horizontal velocity and jumps
' into vertical velocity; ApplyPhisics adds gravity, moves Pos, clamps the height and decays
' horizontal velocity. The shared state is Pos, mobjVelocity, Direction and the jump and crouch
' flags. DoInit must run first: it acquires the devices, registers textures, material and meshes,
' and calls SetupGeo, which resets the position.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.DirectX.DirectInput
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports lanlaFen
Imports DXTTesterExt

Partial Public Class FPSMovement
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    Private mobjGravity As Vector3
    ''' <summary>
    ''' X and Z are reassigned by GetInput on every step as the distance to the next target point; Y
    ''' keeps accumulating gravity and jump boosts across steps.
    ''' </summary>
    Private mobjVelocity As Vector3
    ''' <summary>
    ''' Serves both as the walking step length and as the distance to the look-at point in
    ''' SetCamera.
    ''' </summary>
    Private Speed As Single
    Private mSpeed As Single
    Private Direction As Single
    Private Pitch As Single
    Private Pos As Vector3
    ''' <summary>
    ''' Set on touching the floor, cleared at the height cap of 100 or once airborne without the
    ''' jump key held.
    ''' </summary>
    Private mblnCanJump As Boolean
    ''' <summary>
    ''' Recomputed every input step, so it is only true while Left Shift is held.
    ''' </summary>
    Private mblnCrouching As Boolean

    Private mobjFPS As FPSCounter
    Private mintUpdateInterval As Integer

    Public Overloads Sub Run() Implements DXTTesterExt.IExample.Run
        Dim strDesc As String
        Dim lngLastTime As Long

        ' Do any initialisation.
        Me.DoInit()

        '' Build general description text.
        strDesc = "Left/Right mouse buttons rotate the camera" & vbNewLine
        strDesc += "W/S Move forward and backward" & vbNewLine
        strDesc += "A/D Strafe left and right" & vbNewLine
        strDesc += "Z/X Strafe up and down" & vbNewLine

        ' The loop ends once the form is closed, for example by Escape in GetInput.
        While mobjForm.Created
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            ' The camera is set before drawing so this frame uses the position from the last
            ' physics step.
            Me.SetCamera()

            DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Multiply(Matrix.Identity, Matrix.Translation(0, -500, 0)))
            DXTools.DrawingHelpers.DrawMesh("Sky", True, True)

            Dim WorldMatrix As Matrix
            ' Rotating a quarter turn about X turns the XY-plane grid from SetupGeo into a
            ' horizontal floor, which is then dropped 25 units below eye level.
            WorldMatrix = Matrix.Multiply(Matrix.Identity, Matrix.RotationX(CSng(Math.PI / 2)))
            WorldMatrix.Multiply(Matrix.Translation(0, -25, 0))
            DXTools.GraphicsHelpers.SetWorldMatrix(WorldMatrix)
            DXTools.DrawingHelpers.DrawVertexBuffer("Plane", "Dirt", 0)

            DXTools.DrawingHelpers.DrawText(strDesc & "FPS: " & mobjFPS.FPS.ToString(), 0, 0)

            DXTools.Graphics.EndScene(True, Direct3D.Filter.Linear)

            ' lngLastTime starts at 0, so the first pass steps immediately; afterwards steps run
            ' no faster than mintUpdateInterval whatever the frame rate. Physics runs before
            ' input, so each step moves by the velocity set on the previous step.
            If Now.Ticks > lngLastTime + mintUpdateInterval Then
                Me.ApplyPhisics()
                Me.GetInput()
                lngLastTime = Now.Ticks
            End If

            mobjFPS.Update(Now.Ticks)

            Application.DoEvents()
        End While

        '' Clean up.
        Me.DoCleanUp()
    End Sub


    Private Sub SetCamera()
        Dim Point As Vector3

        DXTools.Cameras.SetCameraPosition(Me.Pos)

        Point = Me.Pos
        ' The look-at point lies Speed units ahead of Pos along Direction in the XZ plane with the
        ' same Y, so the view stays level.
        DXTools.MathHelpers2.Displacement(Point.X, Point.Z, Me.Speed, Geometry.DegreeToRadian(Me.Direction), Point.X, Point.Z)
        DXTools.Cameras.SetCameraLookAt(Point)

        DXTools.Cameras.ApplyCamera()
    End Sub

    ''' <summary>
    ''' Worked example: standing at Y 0, gravity makes velocity Y -1, Pos.Y becomes -1, and the
    ''' floor clamp restores 0, zeroes velocity Y and allows jumping. A jump of 10 rises 9, then 8,
    ''' and so on.
    ''' </summary>
    Private Sub ApplyPhisics()
        Dim CeilingDisp As Single = 0
        Dim YVec As New Vector3

        '' Add the gravity vector.
        mobjVelocity += mobjGravity
        mobjVelocity -= YVec

        '' Adjust position.
        Pos += mobjVelocity

        ' Crouching lowers the floor to -10, so the eye drops by up to 10 units.
        If Me.mblnCrouching Then
            CeilingDisp = -10
        End If

        If Pos.Y < CeilingDisp Then
            Pos.Y = CeilingDisp
            mobjVelocity.Y = 0
            mblnCanJump = True
        ElseIf Pos.Y > 100 Then
            Pos.Y = 100
            mobjVelocity.Y = 0
            mblnCanJump = False
        End If

        '' Zero velocity
        If mobjVelocity.X > 0 Then
            mobjVelocity.X -= 0.5!
        End If
        If mobjVelocity.X < 0 Then
            mobjVelocity.X += 0.5!
        End If
        If (mobjVelocity.X < 0.5 And mobjVelocity.X > -0.5!) Then
            mobjVelocity.X = 0
        End If

        If mobjVelocity.Z > 0 Then
            mobjVelocity.Z -= 0.5!
        End If
        If mobjVelocity.Z < 0 Then
            mobjVelocity.Z += 0.5!
        End If
        If (mobjVelocity.Z < 0.5 And mobjVelocity.Z > -0.5!) Then
            mobjVelocity.Z = 0
        End If
    End Sub

    ''' <summary>
    ''' DirectInput devices are released before the base cleanup.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        '' Clean up objects.
        mobjFPS = Nothing
        DXTools.Mouse.ShutDownMouse()
        DXTools.Keyboard.ShutDownKeyboard()

        '' Finish up.
        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Only Windowed is passed on; the base always receives False and D16 whatever Software and
    ''' Depth hold.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)

        '' Do basic initialisation.
        MyBase.DoInit(Windowed, False, DepthFormat.D16)

        mobjForm.Text = "First Person Shoter Movement Example"

        '' Init the mouse
        DXTools.Mouse.InitMouse("MS", True)
        ' Exclusive foreground access holds the devices only while the form is active.
        DXTools.Mouse.SetMouseCooperativeLevel(mobjForm, CooperativeLevelFlags.Exclusive Or CooperativeLevelFlags.Foreground)
        DXTools.Mouse.AcquireMouse()

        '' Init the keyboard.
        DXTools.Keyboard.InitKeyboard("KB", True)
        DXTools.Keyboard.SetKBCooperativeLevel(mobjForm, CooperativeLevelFlags.Exclusive Or CooperativeLevelFlags.Foreground)
        DXTools.Keyboard.AcquireKeyboard()

        '' Load the textures.
        DXTools.Textures.AddTexture("Dirt", LoadResourceImage("Dirt.png", "DX9Tools_Tester."))

        '' Create the needed cameras
        DXTools.Cameras.AddCamera("Cam1", Pos.X, Pos.Y, Pos.Z, 0, 0, 0, 0, 1, 0, CSng(Math.PI / 2), 1, 10000, True)


        '' Turn off culling.
        DXTools.Graphics.SetCullMode(Direct3D.Cull.None)

        '' Load the mesh
        Dim Sky As New DXTools.Mesh
        Sky.Mesh = Mesh.FromStream(LoadResource("SkyBox.X", "DX9Tools_Tester."), MeshFlags.Managed, DXTools.Graphics.GetCurrentD3DDevice)
        ' The "White" material and "Back" texture are attached by name before they are registered
        ' below.
        Sky.Materials.Add("White")

        Sky.Textures.Add("Back")
        '' Add the mesh
        DXTools.Meshes.AddMesh("Sky", Sky)

        '' Create the material and the texture
        DXTools.Materials.AddMaterial("White", Color.White, Color.White, True)
        DXTools.Textures.AddTexture("Back", LoadResourceImage("Bluespotlite.png", "DX9Tools_Tester."))

        '' Set up the scene.
        Me.SetupGeo()

        '' Set up the FPS counter.
        mobjFPS = New FPSCounter(mintUpdateInterval)
    End Sub

    ''' <summary>
    ''' Walking speed 8 units a step; mouse movement is divided by 4 before it turns the view;
    ''' gravity pulls 1 unit a step; a step runs every 100000 ticks (10 ms).
    ''' </summary>
    Public Sub New()
        Speed = 8
        mSpeed = 4
        mobjGravity = New Vector3(0, -1, 0)
        mintUpdateInterval = 100000
    End Sub

    ''' <summary>
    ''' Starts the player on the ground at the origin, facing +Z, and builds "Plane": a 2000 x 2000
    ''' square in the XY plane as a triangle list of 20 x 20 cells, its texture repeating every
    ''' 100 units.
    ''' </summary>
    Private Sub SetupGeo()
        Pos = New Vector3(0, 0, 0)
        mobjVelocity = New Vector3(0, 0, 0)
        Direction = 90
        Pitch = 0

        Dim Pts() As Vector3 = DXTools.GeoHelpers.CreatePlane(New RectangleF(-1000, -1000, 2000, 2000), 20, 20)
        Dim Verts(Pts.Length - 1) As CustomVertex.PositionTextured

        For I As Integer = 0 To Pts.Length - 1
            ' Texture coordinates run from 0 at -1000 to 20 at 1000; a point at (500, -250) gets
            ' (15, 7.5).
            Verts(I) = New CustomVertex.PositionTextured(Pts(I), (Pts(I).X + 1000) / 100, (Pts(I).Y + 1000) / 100)
        Next
        DXTools.VertexBuffers.CreateVertexBuffer("Plane", GetType(CustomVertex.PositionTextured), Verts, Direct3D.Usage.None, Direct3D.Pool.Managed, Direct3D.PrimitiveType.TriangleList)
    End Sub

    Private Sub GetInput()
        Dim Origin As Vector3
        Dim MS As New MouseState
        Dim NewDir As Single
        Dim NewSpeed As Single
        Dim blnJump As Boolean
        Dim CurrentKeys() As Key

        '' Get mouse movment
        DXTools.Mouse.GetMouseState(MS)

        ' Mouse state holds relative movement; 20 counts to the right lowers Direction by 5
        ' degrees.
        If MS.X <> 0 Then
            Me.Direction -= MS.X / Me.mSpeed
        End If

        If MS.Y <> 0 Then
            Me.Pitch += MS.Y / Me.mSpeed
        End If

        '' Restrict Pitch
        If Me.Pitch < -89 Then Me.Pitch = -89.0!
        If Me.Pitch > 89 Then Me.Pitch = 89.0!

        ' Both flags are cleared first, so jumping and crouching last only while their keys are
        ' held.
        blnJump = False
        Me.mblnCrouching = False

        CurrentKeys = Nothing
        DXTools.Keyboard.GetPressedKBKeys(CurrentKeys)
        ' When several movement keys are held, the one latest in the array sets NewDir and
        ' NewSpeed. With none, NewSpeed stays 0 and the displacement has zero length.
        For Each CurrentKey As Key In CurrentKeys
            Select Case CurrentKey
                Case Key.Escape
                    mobjForm.Close()
                    ' Returning here leaves the velocity unchanged for this step.
                    Return
                Case Key.W
                    NewDir = Me.Direction
                    NewSpeed = Me.Speed
                Case Key.S
                    NewDir = Me.Direction
                    NewSpeed = -Me.Speed
                Case Key.A
                    NewDir = Me.Direction + 90
                    NewSpeed = Me.Speed
                Case Key.D
                    NewDir = Me.Direction - 90
                    NewSpeed = Me.Speed
                Case Key.Z
                    DXTools.Cameras.PanCameraVertically(4)
                Case Key.X
                    DXTools.Cameras.PanCameraVertically(-4)
                Case Key.LeftShift
                    Me.mblnCrouching = True
                Case Key.Space
                    blnJump = True
            End Select
        Next

        If blnJump And Me.mblnCanJump Then
            ' A jump from exactly Y 0 starts at 10. Holding jump in the air adds 4 per step, kept
            ' between 0 and 15, so 5 becomes 9.
            If Pos.Y = 0 Then
                mobjVelocity.Y = 10
            Else
                mobjVelocity.Y = DXTools.GeneralHelpers.RestrictValue(mobjVelocity.Y + 4, 0, 15)
            End If
        ElseIf Pos.Y > 0 Then
            Me.mblnCanJump = False
        End If

        ' Moving vertically cuts the step to a third, 8 becoming about 2.67; crouching on the
        ' floor cuts it the same way.
        If Me.mobjVelocity.Y > 0.1 Or Me.mobjVelocity.Y < -0.1 Then NewSpeed /= 3

        If Me.mblnCrouching And Me.mblnCanJump Then
            NewSpeed /= 3
        ElseIf Me.mblnCrouching And Not Me.mblnCanJump Then
            NewSpeed = NewSpeed
        End If

        ' Origin receives the target point, and the velocity is the offset to it, so the next
        ' ApplyPhisics moves Pos there.
        DXTools.MathHelpers2.Displacement(Pos.X, Pos.Z, NewSpeed, Geometry.DegreeToRadian(NewDir), Origin.X, Origin.Z)

        mobjVelocity.X = Origin.X - Pos.X
        mobjVelocity.Z = Origin.Z - Pos.Z
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Mostly complete but still a work in progress... Checkout the skybox!"
    End Function

    ''' <summary>
    ''' The bitmap is read from an embedded resource found relative to this type's namespace.
    ''' </summary>
    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        '' Return the image
        Return New Bitmap(Me.GetType(), "CameraRotate.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "First Person Shooter Movement"
    End Function
End Class
