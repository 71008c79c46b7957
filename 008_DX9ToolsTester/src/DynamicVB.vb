' Draws a textured grid whose heights ripple over time by rewriting a dynamic vertex buffer, while
' the mouse and keyboard steer the camera. Two time bases are in play. The TimedEvents timer
' supplies CapturedTime to the bind list that animates ZHeight and has UpdateVB registered at 30
' calls a second; UpdateVB turns ZHeight into new Z values. Now.Ticks separately feeds the FPS
' counter. DoInit must run before the loop, and DoCleanUp releases the mouse, the animation
' objects and the timer before the base cleanup.
Option Explicit On
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Public Class DynamicVB : Inherits DXTTesterExt.BaseExample : Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Vertex data kept in memory; UpdateVB changes only Z and then copies the whole array into the
    ''' buffer.
    ''' </summary>
    Dim mobjVerts() As CustomVertex.PositionColoredTextured
    ''' <summary>
    ''' Base height of each vertex, at the same index as in mobjVerts, computed once in DoInit.
    ''' </summary>
    Dim msngHeight() As Single
    Dim mobjTimer As lanlaFen.TimedEvents(Of String)
    Dim mobjFPS As lanlaFen.FPSCounter
    Dim mobjAni As xILikeToMoveItMoveIt.Animation(Of Long, String)
    Dim mobjBindList As xILikeToMoveItMoveIt.BindList(Of Long)
    ''' <summary>
    ''' Set by the bind list by name; holds the current phase in radians, from 0 to 2 pi.
    ''' </summary>
    Public ZHeight As Single

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        ' Accumulated mouse movement in degrees, used as yaw (X) and pitch (Y); it keeps its value
        ' across frames.
        Dim vFPS As Microsoft.DirectX.Vector3
        DoInit(True, False, DepthFormat.D16)
        Dim D3DDevice As Device = DXTools.Graphics.GetCurrentD3DDevice

        ' One update before the loop, so ZHeight already holds a track value when the first frame
        ' is drawn.
        mobjTimer.Update()
        mobjBindList.Update(mobjTimer.CapturedTime, True)
        While mobjForm.Created
            mobjTimer.Update()
            mobjBindList.Update(mobjTimer.CapturedTime, True)
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            Dim mAniMtx As Matrix
            Dim mMouse As New DirectInput.MouseState
            DXTools.Mouse.GetMouseState(mMouse)
            With mMouse
                ' The mouse state gives movement since the last read, so adding it every frame
                ' builds up an absolute angle.
                If .X <> 0 Then vFPS.X = vFPS.X + .X
                If .Y <> 0 Then vFPS.Y = vFPS.Y + .Y
                ' Pitch stays within 89 degrees of level, so the camera never turns fully up or
                ' down.
                If vFPS.Y < -89.0F Then
                    vFPS.Y = -89.0F
                ElseIf vFPS.Y > 89.0F Then
                    vFPS.Y = 89.0F
                End If

                ' Button 0 is the left button; the camera turns only while it is held and the
                ' mouse has moved this frame.
                If .GetMouseButtons()(0) <> 0 And (.X <> 0 Or .Y <> 0) Then
                    DXTools.Cameras.RotateCamera(Geometry.DegreeToRadian(vFPS.X), _
                        Geometry.DegreeToRadian(vFPS.Y), _
                        0.0F, True, 1.0F)
                ElseIf .GetMouseButtons()(1) <> 0 Then

                End If
            End With

            mAniMtx = Matrix.Identity
            ' A 90-degree pitch tips the grid from the XY plane onto the horizontal, so the
            ' heights written to Z become vertical.
            mAniMtx.Multiply(Matrix.RotationYawPitchRoll(0.0F, Geometry.DegreeToRadian(90.0F), 0.0F))
            DXTools.GraphicsHelpers.SetWorldMatrix(mAniMtx)

            ' Solid mode draws with the dirt texture; wireframe mode draws with a different
            ' texture key.
            If DXTools.Graphics.ReturnFillMode() = FillMode.Solid Then
                DXTools.DrawingHelpers.DrawVertexBuffer("VB", "Tex", 0)
            Else
                DXTools.DrawingHelpers.DrawVertexBuffer("VB", "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}", 0)
            End If
            DXTools.DrawingHelpers.DrawText("Press escape to exit..." & vbCrLf & "FPS: " & mobjFPS.FPS.ToString(), 50, 50)

            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)
            mobjFPS.Update(Now.Ticks)
            Application.DoEvents()
        End While
        DoCleanUp()
    End Sub

    Private Sub UpdateVB()
        Dim VBGS As GraphicsStream
        Dim VBuff As DXTools.VertexBuffer

        ' Z is recomputed from the stored base heights each time rather than added to, so no error
        ' builds up. A vertex with base height 1 gets Z = 3 at ZHeight 0 and Z = -3 at pi.
        For Cnt = 0 To mobjVerts.Length - 1
            mobjVerts(Cnt).Z = CSng(msngHeight(Cnt) * Math.Cos(ZHeight)) * 3
        Next
        VBuff = Nothing
        VBuff = DXTools.VertexBuffers.ReturnVertexBuffer("VB")
        VBGS = Nothing
        ' The whole buffer is locked and the full array written, so the buffer size must match
        ' mobjVerts as created in DoInit.
        VBGS = VBuff.Buffer.Lock(0, VBuff.Buffer.SizeInBytes, LockFlags.None)
        VBGS.Write(mobjVerts)
        VBuff.Buffer.Unlock()
        VBGS = Nothing
    End Sub

    ''' <summary>
    ''' Builds the wave: a 320 x 320 grid of 32 x 32 cells in the XY plane as a triangle list in the
    ''' dynamic "VB", each vertex with a height from its place on two crossing sine waves. The
    ''' animation swings ZHeight from 0 to 2 pi every 4 seconds, and the timer writes the heights,
    ''' scaled by Cos(ZHeight), into the buffer 30 times a second.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        ' Background, non-exclusive access lets the mouse be read even when the form lacks focus,
        ' without keeping it from other windows.
        DXTools.Mouse.InitMouse("MS", True)
        DXTools.Mouse.SetMouseCooperativeLevel(mobjForm, DirectInput.CooperativeLevelFlags.Background Or DirectInput.CooperativeLevelFlags.NonExclusive)
        DXTools.Mouse.AcquireMouse()

        DXTools.Textures.AddTexture("Tex", LoadResourceImage("Dirt.png", "DX9Tools_Tester."))
        DXTools.Cameras.AddCamera("Cam", 0, 200, -300, 0, 0, 0, 0, 1, 0, CSng(Math.PI / 4), 1, 10000, True)
        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)

        ' The plane spans -160 to 160 on both axes.
        Dim Pts() As Vector3 = DXTools.GeoHelpers.CreatePlane(New RectangleF(-160, -160, 320, 320), 32, 32)
        ReDim mobjVerts(Pts.Length - 1)
        ReDim msngHeight(Pts.Length - 1)
        For Cnt = 0 To Pts.Length - 1
            ' Texture coordinates map -160..160 onto 0..1, so X = 0 gives u = 0.5 and the dirt
            ' image covers the grid once.
            mobjVerts(Cnt) = New CustomVertex.PositionColoredTextured(Pts(Cnt), Color.White.ToArgb, (Pts(Cnt).X + 160) / 320, (Pts(Cnt).Y + 160) / 320)
            ' Base heights lie in -2..2. X / 25 covers 12.8 radians across the grid, about two
            ' sine periods, and at the centre the height is sin 0 + cos 0 = 1.
            msngHeight(Cnt) = CSng(Math.Sin(Pts(Cnt).X / 25) + Math.Cos(Pts(Cnt).Y / 25))
        Next
        ' Dynamic, write-only and in the default pool, the Direct3D combination meant for buffers
        ' that are rewritten often.
        DXTools.VertexBuffers.CreateVertexBuffer("VB", GetType(CustomVertex.PositionColoredTextured), mobjVerts, Usage.Dynamic Or Usage.WriteOnly, Pool.Default, PrimitiveType.TriangleList)

        mobjTimer = New lanlaFen.TimedEvents(Of String)
        ' Counts per second of this timer. The UpdateVB interval and the 4-second track key are
        ' both given in these units, and Run passes this same timer's CapturedTime to the bind
        ' list.
        Dim Second As Long = mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.Frequency)
        ' Second / 30 sets the UpdateVB interval, about 33 ms.
        mobjTimer.AddInterval(Second / 30.0F, "UpdateVB", False, AddressOf UpdateVB)

        mobjAni = New xILikeToMoveItMoveIt.Animation(Of Long, String)
        mobjBindList = New xILikeToMoveItMoveIt.BindList(Of Long)
        Dim Track As New xILikeToMoveItMoveIt.Track(Of Long)
        Track.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.CycleLerp
        Track.Add(New Long() {0, Second * 4}, New Single() {0, CSng(2 * Math.PI)})
        mobjAni.Add("ZHeight", Track)
        mobjBindList.Add(Me, "ZHeight", Track, AddressOf xILikeToMoveItMoveIt.AnimationHelpers.GetTrackValue)

        ' The FPS window is one second in DateTime ticks, matching the Now.Ticks values Run passes
        ' in.
        mobjFPS = New lanlaFen.FPSCounter(TimeSpan.FromSeconds(1).Ticks)
    End Sub

    Protected Overrides Sub DoCleanUp()
        mobjFPS = Nothing
        DXTools.Mouse.ShutDownMouse()

        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        mobjBindList.Dispose()
        mobjBindList = Nothing
        mobjAni.Dispose()
        mobjAni = Nothing
        mobjTimer.Dispose()
        mobjTimer = Nothing
        MyBase.DoCleanUp()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        With e
            ' Escape closes the form and ends Run's loop. Space toggles solid and wireframe, which
            ' also switches the texture Run draws with. W and S move the camera 8 units, A and D
            ' pan it 8, and Z and X pan it 4.
            Select Case .KeyCode
                Case Keys.Escape
                    mobjForm.Close()
                Case Keys.Space
                    If DXTools.Graphics.ReturnFillMode() = FillMode.WireFrame Then
                        DXTools.Graphics.SetFillMode(FillMode.Solid)
                    Else
                        DXTools.Graphics.SetFillMode(FillMode.WireFrame)
                    End If
                Case Keys.W
                    DXTools.Cameras.MoveCameraForward(8.0F)
                Case Keys.S
                    DXTools.Cameras.MoveCameraBackward(8.0F)
                Case Keys.A
                    DXTools.Cameras.PanCameraHorizontally(8.0F)
                Case Keys.D
                    DXTools.Cameras.PanCameraHorizontally(-8.0F)
                Case Keys.Z
                    DXTools.Cameras.PanCameraVertically(4.0F)
                Case Keys.X
                    DXTools.Cameras.PanCameraVertically(-4.0F)
            End Select
        End With
    End Sub


    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to use dynamic vertex buffers."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        ' Loads the preview image from a resource named relative to this type's namespace.
        Return New System.Drawing.Bitmap(Me.GetType(), "DynamicVB.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Dynamic Vertex Buffers"
    End Function

End Class
