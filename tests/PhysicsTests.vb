Imports NUnit.Framework
Imports System.Reflection
Imports braroRen
Imports xSomatic.Utility

<TestFixture>
Public Class PhysicsTests

    ''' <summary>
    ''' With Instance, GetField and GetProperty skip private members declared on a base class, and
    ''' FlattenHierarchy only widens static lookups, so Field walks the base types itself.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.FlattenHierarchy

    ' The examples keep their state and handlers private, so the tests reach them by name.
    Private Shared Function Field(Target As Object, Name As String) As Object
        Dim objType As Type = Target.GetType()
        ' The walk stops at the first class declaring a field or property of that name; a name
        ' declared nowhere ends in a NullReferenceException once BaseType returns Nothing.
        Do Until objType.GetField(Name, Hidden) IsNot Nothing Or objType.GetProperty(Name, Hidden) IsNot Nothing
            objType = objType.BaseType
        Loop
        ' A field wins over a property of the same name in that class.
        If objType.GetField(Name, Hidden) Is Nothing Then Return objType.GetProperty(Name, Hidden).GetValue(Target, Nothing)
        Return objType.GetField(Name, Hidden).GetValue(Target)
    End Function

    Private Shared Function Invoke(Target As Object, Name As String, ParamArray Args() As Object) As Object
        ' Looks only on the runtime type's own and inherited non-private methods; with no extra
        ' arguments the ParamArray passes an empty array, which parameterless methods need.
        Return Target.GetType().GetMethod(Name, Hidden).Invoke(Target, Args)
    End Function

    ' Raises a form event as the user's mouse or keyboard would.
    Private Shared Sub Raise(Form As Form, Handler As String, e As EventArgs)
        ' The protected On... method is found on Control, and invoking it dispatches to any
        ' override in the form, as real input would.
        GetType(Control).GetMethod(Handler, Hidden).Invoke(Form, New Object() {e})
    End Sub

    <Test>
    Public Sub CrossAndRayRectHitsAndMisses()
        Dim sngX, sngY, sngZ As Single
        braroRen.Cross(1, 0, 0, 0, 1, 0, sngX, sngY, sngZ)
        Assert.AreEqual({0.0F, 0, 1}, {sngX, sngY, sngZ})

        ' A ray from (0, 5) to (20, 5) first meets the rectangle at X 10, half its length, so the
        ' result is 0.5 and the hit point (10, 5) goes to the out arguments.
        Assert.AreEqual(0.5F, braroRen.RayRectCollision(0, 5, 20, 5, 10, 0, 15, 10, sngX, sngY))
        Assert.AreEqual({10.0F, 5}, {sngX, sngY})
        ' -1 means no hit: this ray runs at Y 20, beside the rectangle, and the next one stops at
        ' X 8, short of it.
        Assert.AreEqual(-1.0F, braroRen.RayRectCollision(0, 20, 20, 20, 10, 0, 15, 10, sngX, sngY))
        Assert.AreEqual(-1.0F, braroRen.RayRectCollision(0, 5, 8, 5, 10, 0, 15, 10, sngX, sngY))
        ' A ray starting at (12, 5), already inside, hits at fraction 0.
        Assert.AreEqual(0.0F, braroRen.RayRectCollision(12, 5, 30, 5, 10, 0, 15, 10, sngX, sngY))
    End Sub

    <Test>
    Public Sub CheckForCollisionFollowsTheOtherShapesStyle()
        Dim objBall As New CollisionSphere3D(CollisionStyle.Dynamic, 10, 50, 50, 0)
        Dim objBox As New CollisionBox3D(CollisionStyle.Solid, 0, 0, 0, 100, 100, 0)
        ' Inside a solid box: moving about is free, crossing its far face is not.
        Assert.IsFalse(CheckForCollision(objBall, 50, 50, 0, 50, 80, 0, objBox))
        ' A centre at 95 is still inside, so the crossing comes from the 10 given to the sphere:
        ' its edge reaches 105, past the face at 100, while the move to 80 only reaches 90.
        Assert.IsTrue(CheckForCollision(objBall, 50, 80, 0, 50, 95, 0, objBox))
        ' Outside a box that keeps others out: hitting it counts, passing beside it does not.
        objBox.Style = CollisionStyle.KeepOutside
        ' From Y -20 to -5 the edge reaches 5, inside the box; the same move at X 150 stays clear.
        Assert.IsTrue(CheckForCollision(objBall, 50, -20, 0, 50, -5, 0, objBox))
        Assert.IsFalse(CheckForCollision(objBall, 150, -20, 0, 150, -5, 0, objBox))
        Assert.IsFalse(CheckForCollision(objBall, 50, 80, 0, 50, 95, 0, objBox))
        objBox.Style = CollisionStyle.KeepInside
        ' KeepInside blocks the far-face crossing like Solid; None collides with nothing.
        Assert.IsTrue(CheckForCollision(objBall, 50, 80, 0, 50, 95, 0, objBox))
        objBox.Style = CollisionStyle.None
        Assert.IsFalse(CheckForCollision(objBall, 50, -20, 0, 50, -5, 0, objBox))
    End Sub

    ' A body whose weight can't be read, so a step over it fails.
    Private Class WeightlessBody
        Inherits xSomatic.PhisicsObject
        Public Overrides Property Weight As Single
            Get
                ' Any read of Weight throws, so the step that reads it fails with this exception;
                ' the empty setter drops any value.
                Throw New InvalidOperationException("No weight")
            End Get
            Set(value As Single)
            End Set
        End Property
    End Class

    <Test>
    Public Sub BallFallsOntoASolidBoxAndStops()
        ' The ground spans Y 10 to 110 and the ball starts inside it at Y 20; the force of +1 on Y
        ' moves it towards the face at 110.
        Dim objGround As New Box3D(CollisionStyle.Solid, 0, 10, 0, 100, 110, 0) With {.Weight = 0}
        Dim objBall As New Ball3D(CollisionStyle.Dynamic, 10, 50, 20, 0) With {.Weight = 1}
        Dim intCompleted As Integer
        Dim objPhysics As New xSomatic.xSomatic
        AddHandler objPhysics.SimulationCompleted, Sub() intCompleted += 1
        ' A force alone is accepted, even when wrong types throw.
        objPhysics.ThrowExceptions = True
        objPhysics.AddToSimulation(objGround)
        objPhysics.AddToSimulation(New xSomatic.ForceObject(0, 1, 0))
        objPhysics.AddToSimulation(objBall)
        ' With no background step to stop, Halt leaves the in-place runs going.
        objPhysics.Halt()
        For intStep As Integer = 1 To 40
            ' False runs each step in place; the assertions below expect one SimulationCompleted
            ' per run, hence 40.
            objPhysics.Run(1, False)
        Next
        Assert.AreEqual(10.0F, objGround.MinY)
        ' At rest the centre sits 10 short of the far face: 110 - 10 = 100.
        Assert.AreEqual(100.0F, objBall.YPosition)
        Assert.AreEqual(100.0F, objBall.Y)
        Assert.AreEqual(0.0F, objBall.Velocity.Y)
        Assert.AreEqual(40, intCompleted)

        ' A background step that fails hands its error to SimulationCompleted.
        Dim objError As Exception = Nothing
        ' TryCast gives Nothing for other kinds of event arguments, so the counting handler's
        ' calls leave objError unset.
        AddHandler objPhysics.SimulationCompleted, Sub(s, e) objError = TryCast(e, System.ComponentModel.AsyncCompletedEventArgs)?.Error
        objPhysics.AddToSimulation(New WeightlessBody)
        objPhysics.Run(1)
        ' Pumps messages while polling, giving up after five seconds so a missing event fails the
        ' assertion instead of hanging.
        Dim dtmGiveUp As Date = Now.AddSeconds(5)
        While objError Is Nothing AndAlso Now < dtmGiveUp
            Application.DoEvents()
        End While
        Assert.IsInstanceOf(Of InvalidOperationException)(objError)
    End Sub

    <Test>
    Public Sub RayRectExampleTakesRayAndRectangleFromTheMouse()
        Dim objExample As New braroRen_Tester.RayRect
        Assert.IsNotNull(objExample.GetImage())
        Invoke(objExample, "DoInit")
        Dim objForm As Form = Field(objExample, "mobjForm")
        ' A plain drag sets the ray: it starts at (10, 50) and the move to (300, 50) becomes
        ' RayEnd.
        Raise(objForm, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 50, 0))
        Raise(objForm, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 300, 50, 0))
        ' After a Control press the drag sets the rectangle; its corners come bottom-right first,
        ' then top-left, yet the stored rectangle is the normalised 100, 20 to 200, 80.
        Raise(objForm, "OnKeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        Raise(objForm, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 200, 80, 0))
        Raise(objForm, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 100, 20, 0))
        Assert.AreEqual(New PointF(300, 50), Field(objExample, "RayEnd"))
        Assert.AreEqual(RectangleF.FromLTRB(100, 20, 200, 80), Field(objExample, "mobjRect"))
        Raise(objForm, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.IsNull(Field(objExample, "mobjForm"))
    End Sub

    <Test>
    Public Sub GravityExampleDropsTheBallOntoTheGround()
        Dim objExample As New xSomatic_Examples.Gravity
        ' DoCleanUp in Finally releases what DoInit set up even when an assertion fails.
        Invoke(objExample, "DoInit", True, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)
        Try
            Dim objForm As Form = Field(objExample, "mobjForm")
            Raise(objForm, "OnKeyDown", New KeyEventArgs(Keys.R))
            For intStep As Integer = 1 To 200
                ' Drives the timer handler directly 200 times with a fixed elapsed value, so no
                ' real time passes.
                Invoke(objExample, "mobjTimer_IntervalEllapsed", 333333L)
            Next
            Dim objBall As Ball3D = DirectCast(Field(objExample, "mobjBalls"), List(Of Ball3D))(0)
            Dim objGround As Box3D = Field(objExample, "mobjGround")
            ' Resting means the ball's lowest point, YPosition plus Radius, lies within 0.1 below
            ' the ground's MaxY.
            Assert.That(objBall.YPosition + objBall.Radius, [Is].InRange(objGround.MaxY - 0.1, objGround.MaxY))
            Assert.That(CLng(Field(objExample, "mintPhisicsTime")), [Is].GreaterThan(0))

            Raise(objForm, "OnKeyDown", New KeyEventArgs(Keys.Space))
            Dim objBalls As List(Of Ball3D) = Field(objExample, "mobjBalls")
            Assert.AreEqual(1, objBalls.Count)
            Assert.AreEqual(20.0F, objBalls(0).YPosition)
        Finally
            Invoke(objExample, "DoCleanUp")
        End Try
    End Sub

    <Test>
    Public Sub RopeExampleHangsFromTheMouseAndRestsOnTheFloor()
        Dim objExample As New xSomatic_Examples.Rope
        Dim objJoints As New List(Of Object)
        Dim intTicks As Integer
        ' While the example runs: click near the floor, then after three seconds look and close.
        Dim objTimer As New Timer With {.Interval = 100}
        AddHandler objTimer.Tick,
            Sub()
                intTicks += 1
                Dim objForm As Form = Field(objExample, "mobjForm")
                ' The second tick, about 200 ms in, releases the mouse at (300, 400), where the
                ' selected joint is expected to end up.
                If intTicks = 2 Then Raise(objForm, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 300, 400, 0))
                If intTicks = 30 Then
                    objTimer.Stop()
                    ' Rope joints go first and the selected joint last, so index 8 below is the
                    ' selected one and 0 to 7 the rope.
                    objJoints.AddRange(DirectCast(Field(objExample, "mobjRope"), IEnumerable).Cast(Of Object)())
                    objJoints.Add(Field(objExample, "mobjSelectedJoint"))
                    objForm.Close()
                End If
            End Sub
        objTimer.Start()
        objExample.Run()

        Dim objSelected As Object = objJoints(8)
        ' Position is read by late binding on Object, which needs Option Strict Off.
        Assert.AreEqual(New Microsoft.DirectX.Vector3(300, 400, 0), objSelected.Position)
        Dim intOnFloor As Integer
        For intJoint As Integer = 0 To 7
            Dim sngY As Single = objJoints(intJoint).Position.Y
            Assert.That(sngY, [Is].AtMost(416))
            ' A joint above 415, none allowed past 416, counts as on the floor; at least three
            ' must be, and neighbours at most 31 apart.
            If sngY > 415 Then intOnFloor += 1
            If intJoint > 0 Then Assert.That((objJoints(intJoint).Position - objJoints(intJoint - 1).Position).Length, [Is].AtMost(31))
        Next
        Assert.That(intOnFloor, [Is].AtLeast(3))
    End Sub

End Class
