Imports xSomatic
Imports xSomatic.Utility
Imports braroRen
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Keys
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports lanlaFen
Imports DXTTesterExt

Partial Public Class Gravity
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    Private WithEvents mobjPhisics As xSomatic.xSomatic
    Private mobjPhisicsSW As Stopwatch
    Private mintPhisicsTime As Long

    'Obvioulsy F = MA... so should we calculate unit of time
    'to be a fraction of a second, and then a 9.8 m/s/s gravity
    'will apply to a 20 foot wide ball. (Thus requiring our gravity to be in
    'units of pixels / sec / sec) Thus 9.8 m/s/s = 20 pixels / sec /sec
    'if we say the ball is 10 meters wide. One pixel = 1 meter?
    'Allright 1 pixel = 1 meter and 1 second = 1 tick of our clock.
    'By default Ticks are 1000 of a second. So approximately 0.01 of a second
    'Now lets say we decide that one tick of our clock = 3 or also known as
    'three thousands of a second.
    Private mobjGravity As ForceObject
    Private mobjGround As Box3D
    Private mobjBalls As List(Of Ball3D)
    Const BALLRADIUS As Single = 10.0!

    Private mblnRunSimulation As Boolean = False

    Public Overloads Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()
        Dim PlayerCenter As New PointF(mobjForm.ClientSize.Width / 2, mobjForm.ClientSize.Height / 2)
        Dim ticNow As Long

        Do While mobjForm.Created
            ' 333333 DateTime ticks of 100 ns is about 33 ms, so physics steps at most about 30
            ' times a second. Rendering still runs every pass, and the elapsed time passed on is
            ' in those same ticks.
            If Now.Ticks > ticNow + 333333 Then
                If mblnRunSimulation Then mobjTimer_IntervalEllapsed(Now.Ticks - ticNow)
                ticNow = Now.Ticks
            End If

            DXTools.Graphics.BeginScene()

            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            For Each ball As Ball3D In mobjBalls
                Dim matWorld As Matrix = Matrix.Identity()
                ' Only a translation is applied, so the ball mesh is drawn at the ball's position.
                matWorld.Multiply(Matrix.Translation(ball.XPosition, ball.YPosition, ball.ZPosition))

                DXTools.GraphicsHelpers.SetWorldMatrix(matWorld)
                DXTools.DrawingHelpers.DrawVertexBuffer("Ball")
            Next


            'Draw the ground
            DXTools.DrawingHelpers.BeginLineDrawing()
            DXTools.DrawingHelpers.DrawRectangle(mobjGround.MinX, mobjGround.MinY, _
                        mobjGround.MaxX, mobjGround.MaxY, Color.White)
            DXTools.DrawingHelpers.EndLineDrawing()

            'Draw status text on top
            Dim strDescription As String = "Click or press any key to exit..." & _
                    vbCrLf & "Press spacebar to reset to default state" & vbCrLf

            strDescription += "Simumation Time: " & mintPhisicsTime.ToString() & " - MS: " & _
                         (mintPhisicsTime * 1000 \ Stopwatch.Frequency).ToString() & vbCrLf

            strDescription += "Is Running: " & mblnRunSimulation.ToString()

            DXTools.DrawingHelpers.DrawText(strDescription, BALLRADIUS, BALLRADIUS)

            DXTools.Graphics.EndScene()

            ' DoEvents lets the Click and KeyDown handlers run inside this loop, and closing the
            ' form ends the loop.
            System.Windows.Forms.Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        mobjGround = Nothing
        mobjBalls = Nothing
        mobjPhisicsSW = Nothing
        mobjPhisics = Nothing
        mobjGravity = Nothing
        ' The handlers are removed so the form no longer calls into this example after cleanup.
        If Not mobjForm Is Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If
        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, False, DepthFormat.D16)
        mobjPhisicsSW = New Stopwatch
        mobjPhisics = New xSomatic.xSomatic
        mobjForm.Text = "xSomatic Gravity Example"
        AddHandler mobjForm.Click, AddressOf Me.Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        DXTools.Lights.EnableLighting(False)

        Dim objTimer As New lanlaFen.HiResolutionTimer

        'Originally G = 9.8 (m/s/s))
        mobjGravity = New ForceObject(0.0!, 0.000098!, 0.0!)

        ' The ground spans the client area. The minus one puts its right and bottom edges on the
        ' last pixel, so an 800-wide client gives MaxX 799.
        mobjGround = New Box3D(0, 0, 0, mobjForm.ClientSize.Width - 1, _
                 mobjForm.ClientSize.Height - 1, 0)
        mobjGround.Weight = 0
        mobjGround.Style = CollisionStyle.Solid

        'Setup our direct3d buffer
        SetupGeo()

        mobjBalls = New List(Of Ball3D)

        InitScene()
    End Sub

    Private Sub InitScene()
        ' Space calls this too, so a reset clears the simulation, re-adds the ground and gravity
        ' and rebuilds the list with one ball.
        mobjPhisics.ClearSimulation()
        mobjBalls.Clear()
        ' The ball starts horizontally centred, 20 pixels from the top.
        Dim Ball As New Ball3D(CollisionStyle.Dynamic, BALLRADIUS, mobjForm.ClientSize.Width / 2, 20, 0)
        Ball.Weight = 0.001
        mobjBalls.Add(Ball)
        mobjPhisics.AddToSimulation(mobjGround)
        mobjPhisics.AddToSimulation(mobjGravity)
        mobjPhisics.AddToSimulation(Ball)
    End Sub

    Private Sub SetupGeo()
        ' The ball: a fan of triangles round its centre, BALLRADIUS wide, placed by the world matrix.
        Const SEGMENTS As Integer = 16
        Dim Vertices(SEGMENTS + 1) As CustomVertex.PositionColored
        Vertices(0) = New CustomVertex.PositionColored(0, 0, 0, Color.White.ToArgb)
        For i As Integer = 0 To SEGMENTS
            Dim sngAngle As Single = CSng(i * 2 * Math.PI / SEGMENTS)
            Vertices(i + 1) = New CustomVertex.PositionColored(CSng(Math.Cos(sngAngle)) * BALLRADIUS, CSng(Math.Sin(sngAngle)) * BALLRADIUS, 0, Color.White.ToArgb)
        Next
        DXTools.VertexBuffers.CreateVertexBuffer("Ball", Vertices(0).GetType, Vertices, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Space
                InitScene()
            Case Keys.R
                mblnRunSimulation = Not mblnRunSimulation
            Case Keys.Escape
                mobjForm.Close()

        End Select
    End Sub

#Region "Interface"
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Basic gravity demonstration."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "xSomatic Gravity"
    End Function

    ''' <summary>
    ''' This keeps the duration of the last finished run, which the status text shows.
    ''' </summary>
    Private Sub mobjPhisics_SimulationCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles mobjPhisics.SimulationCompleted
        mobjPhisicsSW.Stop()
        mintPhisicsTime = mobjPhisicsSW.ElapsedTicks
    End Sub
#End Region

    Private Sub mobjTimer_IntervalEllapsed(ByVal Ellapsed As Long)
        ' A new step starts only after the previous run has raised SimulationCompleted, so steps
        ' never overlap. The ground, gravity and the balls are added once in InitScene.
        If Not mobjPhisics.IsWorking And mblnRunSimulation Then
            ' The stopwatch times one simulation run and is stopped in the SimulationCompleted
            ' handler.
            mobjPhisicsSW.Reset()
            mobjPhisicsSW.Start()
            mobjPhisics.Run(Ellapsed, False) 'With the off chance that we should have multiple simulations
            'runing at the same time, we want the ability to manually modify this                 
        End If
    End Sub

End Class
