' Runs a demo in which flies wander the window and steer toward a trail of scents that the
' mouse-driven player leaves behind. Each pass of Run's loop first draws everything. It then lets
' a TimedEvents timer fire MoveFlies and MakeStinky, and finally clamps positions and decays
' scents, so the timer paces movement and scent-dropping rather than the frame rate. The fly list,
' the scent list and the player are shared by the drawing code, the timed calls and the mouse
' handler, all reached from the one loop through Update and Application.DoEvents. DoInit must run
' before the loop and DoCleanUp after it.
Imports DXTTesterExt
Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports lanlaFen
Imports DXTools

Partial Public Class FartSniffer
    Inherits BaseExample
    Implements IExample

    Private mobjPlayer As Player
    ''' <summary>
    ''' Each fly carries its own receptor list. Scents are appended as they are dropped and removed
    ''' once their strength reaches 0, so they stay in the order they were laid.
    ''' </summary>
    Private mobjFlies As List(Of Fly)
    Private mobjScents As List(Of Scent)

    ''' <summary>
    ''' Eight points of a closed arrow, filled in by DoInit; the last point repeats the first, so
    ''' the arrow draws as a 7-segment line strip.
    ''' </summary>
    Private ActorVerts(7) As CustomVertex.PositionColored
    ''' <summary>
    ''' Seventeen points round a unit circle, shared by scents and receptors, which scale it to
    ''' their own radius.
    ''' </summary>
    Private ScentVerts As CustomVertex.PositionColored()

    ''' <summary>
    ''' Update fires MoveFlies and MakeStinky. Its Timer also supplies the captured time for the FPS
    ''' count and the tick readings that Scent.Decay uses.
    ''' </summary>
    Private mobjTimer As TimedEvents(Of String)
    Private Const NumberOfFlies As Int32 = 25
    Private mobjFPS As lanlaFen.FPSCounter

    Public Sub Run() Implements IExample.Run
        DoInit()

        'Main loop
        While mobjForm.Created = True
            ' The time is captured once per frame, before the FPS update reads it back.
            mobjTimer.Timer.CaptureTime()

            DXTools.Graphics.BeginScene(True, False)
            DXTools.DrawingHelpers.DrawText("Click or press escape to exit..." & ControlChars.NewLine & "FPS: " & mobjFPS.FPS.ToString, 50, 50)

            ' The projection is set every frame from the current client rectangle, so it follows
            ' any resize.
            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            DrawFlies()
            DrawReceptors()
            DrawScents()
            DrawActor(mobjPlayer)

            DXTools.Graphics.EndScene(True)

            ' Movement happens only inside mobjTimer.Update, after drawing, so each frame shows
            ' the positions left by the previous frame's timed calls.
            mobjFPS.Update(mobjTimer.Timer.GetTimeInfo(TimeInformation.CapturedTime))
            mobjTimer.Update()

            ' Clamping after Update pulls back any fly that MoveFlies carried past an edge, and
            ' keeps the player inside the window.
            KeepInBounds()
            DecayFarts()

            ' DoEvents runs the mouse and key handlers between frames.
            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub

    Public Sub DrawFlies()
        For Each CurFly As Fly In mobjFlies
            DrawActor(CurFly)
        Next
    End Sub

    ''' <summary>
    ''' The index only advances when the scent stays, because RemoveAt shifts the next scent into
    ''' slot I; a For Each could not remove items while looping. A scent starting at strength 25 and
    ''' losing 1 a step lasts 25 decay steps.
    ''' </summary>
    Public Sub DecayFarts()
        Dim I As Int32
        While I <= (mobjScents.Count - 1)
            mobjScents(I).Decay(mobjTimer.Timer)

            If mobjScents(I).Strength <= 0 Then
                mobjScents.RemoveAt(I)
            Else
                I += 1
            End If
        End While
    End Sub

    Public Sub DrawReceptors()
        Dim D3DDevice As Device = DXTools.Graphics.GetCurrentD3DDevice
        Dim CurMatrix As Matrix
        Dim X As Single
        Dim Y As Single
        D3DDevice.VertexFormat = CustomVertex.PositionColored.Format

        For Each CurFly As Fly In mobjFlies
            For Each CurReceptor As Receptor In CurFly.Receptors

                CurMatrix = Matrix.Identity
                ' The circle is scaled to the receptor's Size (2), then moved to the point
                ' Distance out along the fly's heading plus the receptor's offset, which is the
                ' same point MoveFlies tests for smell.
                CurMatrix.Multiply(Matrix.Scaling((CurReceptor.Size), (CurReceptor.Size), 1))
                DXTools.MathHelpers2.Displacement(CurFly.Position.X, CurFly.Position.Y, CurReceptor.Distance, CurReceptor.Direction + CurFly.Direction, X, Y)
                CurMatrix.Multiply(Matrix.Translation(X, Y, 0))
                DXTools.GraphicsHelpers.SetWorldMatrix(CurMatrix)

                ' A line strip of n vertices has n - 1 segments, so 17 circle points give 16.
                D3DDevice.DrawUserPrimitives(PrimitiveType.LineStrip, ScentVerts.Length - 1, ScentVerts)
            Next
        Next
    End Sub
    Public Sub DrawScents()
        Dim D3DDevice As Device = DXTools.Graphics.GetCurrentD3DDevice
        Dim CurMatrix As Matrix
        D3DDevice.VertexFormat = CustomVertex.PositionColored.Format
        For Each CurScent As Scent In mobjScents
            CurMatrix = Matrix.Identity
            ' The radius equals Strength, so a scent's circle shrinks from 25 to nothing as it
            ' decays, and it matches the circle MoveFlies tests against.
            CurMatrix.Multiply(Matrix.Scaling((CurScent.Strength), (CurScent.Strength), 1))
            CurMatrix.Multiply(Matrix.Translation(CurScent.Position))
            DXTools.GraphicsHelpers.SetWorldMatrix(CurMatrix)

            D3DDevice.DrawUserPrimitives(PrimitiveType.LineStrip, ScentVerts.Length - 1, ScentVerts)
        Next
    End Sub
    Public Sub DrawActor(ByVal A As Actor)
        Dim D3DDevice As Device = DXTools.Graphics.GetCurrentD3DDevice
        Dim CurMatrix As Matrix
        D3DDevice.VertexFormat = CustomVertex.PositionColored.Format

        CurMatrix = Matrix.Identity
        ' Multiply appends on the right, so the arrow is scaled, then turned, then moved, meaning
        ' size and turn act about its own centre before it is placed. With Size 6 the tip sits 6
        ' units from the actor's position.
        CurMatrix.Multiply(Matrix.Scaling((A.Size), (A.Size), 1))
        CurMatrix.Multiply(Matrix.RotationZ(A.Direction + (Math.PI / 2)))
        CurMatrix.Multiply(Matrix.Translation(A.Position))
        DXTools.GraphicsHelpers.SetWorldMatrix(CurMatrix)

        D3DDevice.DrawUserPrimitives(PrimitiveType.LineStrip, ActorVerts.Length - 1, ActorVerts)
    End Sub

    Protected Overrides Sub DoCleanUp()
        mobjFPS = Nothing
        mobjTimer = Nothing
        ' The lists are cleared and released, and the handlers unhooked, before the base clean-up
        ' runs last.
        mobjScents.Clear()
        mobjScents = Nothing

        mobjPlayer = Nothing
        mobjFlies.Clear()
        mobjFlies = Nothing

        If mobjForm Is Nothing = False Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Puts the player in the middle and the flies at random places with random headings, each
    ''' with two receptors 25 units out, half a radian either side of its heading. The timer moves
    ''' the flies 30 times a second and leaves a scent where the player is 4 times a second. The
    ''' actor is an arrow and a scent or receptor a circle, both of unit size, as line strips.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        ' This is called first, since everything below it uses mobjForm.
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)

        ' Randomize without an argument seeds Rnd from the system timer, so each run places the
        ' flies differently.
        Randomize()
        mobjPlayer = New Player
        ' Integer division gives a whole-pixel centre; for example, a 640 by 480 client area gives
        ' (320, 240).
        mobjPlayer.Position = New Vector3(mobjForm.ClientSize.Width \ 2, mobjForm.ClientSize.Height \ 2, 0)
        mobjScents = New List(Of Scent)
        mobjFlies = New List(Of Fly)
        For I As Integer = 1 To NumberOfFlies
            Dim R As New List(Of Receptor)
            R.Add(New Receptor(25, 0.5F, 2))
            R.Add(New Receptor(25, -0.5F, 2))
            ' Rnd returns a value in [0, 1), so each fly starts inside the client area.
            Dim NewFly As New Fly(New Vector3(Rnd() * mobjForm.ClientSize.Width, Rnd() * mobjForm.ClientSize.Height, 0), R)
            NewFly.Direction = CSng(Rnd() * 2 * Math.PI)
            mobjFlies.Add(NewFly)
        Next

        ' An arrow pointing along -Y, which DrawActor's quarter turn brings round to the actor's
        ' heading.
        Dim Yellow As Integer = Color.Yellow.ToArgb
        ActorVerts(0) = New CustomVertex.PositionColored(0, -1, 0, Yellow)
        ActorVerts(1) = New CustomVertex.PositionColored(0.6F, 0.6F, 0, Yellow)
        ActorVerts(2) = New CustomVertex.PositionColored(0.2F, 0.3F, 0, Yellow)
        ActorVerts(3) = New CustomVertex.PositionColored(0.2F, 1, 0, Yellow)
        ActorVerts(4) = New CustomVertex.PositionColored(-0.2F, 1, 0, Yellow)
        ActorVerts(5) = New CustomVertex.PositionColored(-0.2F, 0.3F, 0, Yellow)
        ActorVerts(6) = New CustomVertex.PositionColored(-0.6F, 0.6F, 0, Yellow)
        ActorVerts(7) = New CustomVertex.PositionColored(0, -1, 0, Yellow)
        ReDim ScentVerts(16)
        For I As Integer = 0 To ScentVerts.Length - 1
            ScentVerts(I) = New CustomVertex.PositionColored(CSng(Math.Cos(I * Math.PI / 8)), CSng(Math.Sin(I * Math.PI / 8)), 0, Color.LimeGreen.ToArgb)
        Next

        mobjTimer = New TimedEvents(Of String)
        ' Second is the timer's ticks per second. For example, at 10,000,000 ticks a second the
        ' moves come every 333,333 ticks and the scents every 2,500,000.
        Dim Second As Long = mobjTimer.Timer.GetTimeInfo(TimeInformation.Frequency)
        mobjTimer.AddInterval(Second / 30.0F, "MoveFlies", False, AddressOf MoveFlies)
        mobjTimer.AddInterval(Second / 4.0F, "MakeStinky", False, AddressOf MakeStinky)
        ' The counter is given one second in the same tick units as the captured time that Run
        ' feeds it.
        mobjFPS = New lanlaFen.FPSCounter(Second)
    End Sub

    Private Sub MakeStinky()
        mobjScents.Add(New Scent(mobjPlayer))
    End Sub

    ''' <summary>
    ''' RestrictValue holds each coordinate within 0 to size - 1. The X and Y can be assigned in
    ''' place because Position is a Vector3 field, not a property.
    ''' </summary>
    Private Sub KeepInBounds()
        mobjPlayer.Position.X = GeneralHelpers.RestrictValue(mobjPlayer.Position.X, 0, mobjForm.ClientSize.Width - 1)
        mobjPlayer.Position.Y = GeneralHelpers.RestrictValue(mobjPlayer.Position.Y, 0, mobjForm.ClientSize.Height - 1)

        For Each CurFly As Fly In mobjFlies
            CurFly.Position.X = GeneralHelpers.RestrictValue(CurFly.Position.X, 0, mobjForm.ClientSize.Width - 1)
            CurFly.Position.Y = GeneralHelpers.RestrictValue(CurFly.Position.Y, 0, mobjForm.ClientSize.Height - 1)
        Next
    End Sub

    Private Sub MoveFlies()
        Dim X As Single
        Dim Y As Single

        ' The generator is reseeded from the current ticks on every call, before the turns below
        ' draw on Rnd.
        Randomize(Now.Ticks)

        'Calculate displacement and if we are going to impact, do something
        For Each CurFly As Fly In mobjFlies
            ' X and Y receive the point the fly reaches after Speed (6) units along its heading.
            ' The fly moves there even when that point is off the window; a turn made below takes
            ' effect only from the next call.
            MathHelpers2.Displacement(CurFly.Position.X, CurFly.Position.Y, CurFly.Speed, CurFly.Direction, X, Y)

            ' Each edge crossed adds its own random turn of 0 to π, so crossing at a corner can
            ' turn the fly twice.
            If X > mobjForm.ClientSize.Width - 1 Then
                CurFly.Direction += CSng(Rnd() * Math.PI)
            End If
            If X < 0 Then
                CurFly.Direction += CSng(Rnd() * Math.PI)
            End If

            If Y > mobjForm.ClientSize.Height - 1 Then
                CurFly.Direction += CSng(Rnd() * Math.PI)
            End If
            If Y < 0 Then
                CurFly.Direction += CSng(Rnd() * Math.PI)
            End If

            'Move the actor
            CurFly.Position.X = X
            CurFly.Position.Y = Y

            'Now, check if any of his receptors are detecting smell
            For Each CurReceptor As Receptor In CurFly.Receptors
                ' Receptor points are found from the moved position and from the heading after any
                ' edge turn.
                MathHelpers2.Displacement(CurFly.Position.X, CurFly.Position.Y, CurReceptor.Distance, CurReceptor.Direction + CurFly.Direction, X, Y)

                For Each CurFart As Scent In mobjScents
                    ' The scent's circle, of radius Strength, is tested against a circle of radius
                    ' Distance (25) around the receptor point.
                    If Collision2D.CircleCircle(CurFart.Position.X, CurFart.Position.Y, CurFart.Strength, X, Y, CurReceptor.Distance) = True Then
                        ' The fly turns by the receptor's offset toward that side; for example, a
                        ' heading of 1.0 becomes 1.5 for the +0.5 receptor. Exit For limits each
                        ' receptor to one turn however many scents overlap, and when both
                        ' receptors fire, their +0.5 and -0.5 cancel.
                        CurFly.Direction += CurReceptor.Direction
                        Exit For
                    End If
                Next
            Next
        Next
    End Sub

    ' The player follows the mouse, heading the way it moved.
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Without this check, an unmoved mouse would give Atan2(0, 0), which is 0, and snap the
        ' heading to +X.
        If e.X = mobjPlayer.Position.X AndAlso e.Y = mobjPlayer.Position.Y Then Exit Sub
        ' Atan2 of the step from the old position gives the heading in radians, from -π to π.
        mobjPlayer.Direction = CSng(Math.Atan2(e.Y - mobjPlayer.Position.Y, e.X - mobjPlayer.Position.X))
        mobjPlayer.Position.X = e.X
        mobjPlayer.Position.Y = e.Y
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closing the form makes Created False, which ends Run's loop and leads to DoCleanUp.
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates a techneqe for AI bots to track a persons fart trail :p"
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        ' Bitmap(Type, String) loads a picture embedded as a manifest resource, looked up by this
        ' type's namespace.
        Return New Bitmap(Me.GetType, "FartSnifers.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Fart Sniffer"
    End Function

    Public Class Player
        Inherits Actor

        Public Sub New()
            MyBase.New()

            Speed = 4
        End Sub

    End Class

    Public Class Receptor
        Public Distance As Single = 25
        Public Direction As Single = 0
        Public Size As Single = 2

        Public Sub New(ByVal Distance As Single, ByVal Degree As Single, ByVal Size As Single)
            MyBase.New()

            Me.Distance = Distance
            Direction = Degree
            Me.Size = Size
        End Sub
    End Class

    Public Class Fly
        Inherits Actor

        ''' <summary>
        ''' The second constructor replaces this list, so the fly keeps the very list the caller
        ''' passed in.
        ''' </summary>
        Public Receptors As New List(Of Receptor)

        Public Sub New(ByVal Position As Vector3)
            MyBase.New()

            Me.Position = Position
            Speed = 6
        End Sub
        Public Sub New(ByVal Position As Vector3, ByVal R As List(Of Receptor))
            ' MyClass.New runs this class's one-argument constructor first, which sets the
            ' position and speed 6, before the receptors are taken.
            MyClass.New(Position)
            Receptors = R
        End Sub

    End Class

    Private Class Scent
        ''' <summary>
        ''' Strength is both the drawn radius and the smell radius. Each decay step takes DecaySpeed
        ''' (1) off it, and DecayRate (8) divides the current-tick reading that sets how long a step
        ''' waits.
        ''' </summary>
        Public Strength As Single = 25
        Public DecayRate As Int32 = 8
        Public DecaySpeed As Single = 1
        Public Position As Vector3
        Public Owner As Actor

        ''' <summary>
        ''' This holds the total-tick time of the last decay step; it starts at 0.
        ''' </summary>
        Private llDecayStarted As Int64
        Public Sub New(ByVal Owner As Actor)
            MyBase.New()
            Me.Owner = Owner
            ' Vector3 is a structure, so the scent keeps a copy of where its owner stood and stays
            ' behind as the owner moves on.
            Position = Me.Owner.Position
        End Sub

        Public Sub Decay(ByVal Timer As ITimer)
            Dim llCurTime As Int64
            Dim llTotalTime As Int64

            llCurTime = Timer.GetTimeInfo(lanlaFen.TimeInformation.CurrentTicks)
            llTotalTime = Timer.GetTimeInfo(lanlaFen.TimeInformation.TotalTicks)

            ' A step happens once TotalTicks passes the last step by more than an eighth of
            ' CurrentTicks. For example, with the last step at 10,000 and CurrentTicks at 800, the
            ' next step waits until TotalTicks exceeds 10,100. Strength is held at 0 or more.
            If llTotalTime > (llDecayStarted + llCurTime \ DecayRate) Then
                Strength = GeneralHelpers.RestrictValue(Strength - DecaySpeed, 0, Single.MaxValue)
                llDecayStarted = llTotalTime
            End If
        End Sub
    End Class

    Public Class Actor
        ''' <summary>
        ''' A field of structure type, so callers set Position.X and Position.Y on it directly.
        ''' </summary>
        Public Position As Vector3
        Public Direction As Single = 0
        Public Speed As Single = 1
        Public Size As Single = 6

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Class
