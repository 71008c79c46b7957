Imports NUnit.Framework
Imports braroRen
Imports xSomatic.Utility

<TestFixture>
Public Class PhysicsTests

    <Test>
    Public Sub CrossAndRayRectHitsAndMisses()
        Dim sngX, sngY, sngZ As Single
        braroRen.Cross(1, 0, 0, 0, 1, 0, sngX, sngY, sngZ)
        Assert.AreEqual({0.0F, 0, 1}, {sngX, sngY, sngZ})

        Assert.AreEqual(0.5F, braroRen.RayRectCollision(0, 5, 20, 5, 10, 0, 15, 10, sngX, sngY))
        Assert.AreEqual({10.0F, 5}, {sngX, sngY})
        Assert.AreEqual(-1.0F, braroRen.RayRectCollision(0, 20, 20, 20, 10, 0, 15, 10, sngX, sngY))
        Assert.AreEqual(-1.0F, braroRen.RayRectCollision(0, 5, 8, 5, 10, 0, 15, 10, sngX, sngY))
        Assert.AreEqual(0.0F, braroRen.RayRectCollision(12, 5, 30, 5, 10, 0, 15, 10, sngX, sngY))
    End Sub

    <Test>
    Public Sub CheckForCollisionFollowsTheOtherShapesStyle()
        Dim objBall As New CollisionSphere3D(CollisionStyle.Dynamic, 10, 50, 50, 0)
        Dim objBox As New CollisionBox3D(CollisionStyle.Solid, 0, 0, 0, 100, 100, 0)
        ' Inside a solid box: moving about is free, crossing its far face is not.
        Assert.IsFalse(CheckForCollision(objBall, 50, 50, 0, 50, 80, 0, objBox))
        Assert.IsTrue(CheckForCollision(objBall, 50, 80, 0, 50, 95, 0, objBox))
        ' Outside a box that keeps others out: hitting it counts, passing beside it does not.
        objBox.Style = CollisionStyle.KeepOutside
        Assert.IsTrue(CheckForCollision(objBall, 50, -20, 0, 50, -5, 0, objBox))
        Assert.IsFalse(CheckForCollision(objBall, 150, -20, 0, 150, -5, 0, objBox))
        Assert.IsFalse(CheckForCollision(objBall, 50, 80, 0, 50, 95, 0, objBox))
        objBox.Style = CollisionStyle.KeepInside
        Assert.IsTrue(CheckForCollision(objBall, 50, 80, 0, 50, 95, 0, objBox))
        objBox.Style = CollisionStyle.None
        Assert.IsFalse(CheckForCollision(objBall, 50, -20, 0, 50, -5, 0, objBox))
    End Sub

    <Test>
    Public Sub BallFallsOntoASolidBoxAndStops()
        Dim objGround As New Box3D(CollisionStyle.Solid, 0, 10, 0, 100, 110, 0) With {.Weight = 0}
        Dim objBall As New Ball3D(CollisionStyle.Dynamic, 10, 50, 20, 0) With {.Weight = 1}
        Dim intCompleted As Integer
        Dim objPhysics As New xSomatic.xSomatic
        AddHandler objPhysics.SimulationCompleted, Sub() intCompleted += 1
        objPhysics.AddToSimulation(objGround)
        objPhysics.AddToSimulation(New xSomatic.ForceObject(0, 1, 0))
        objPhysics.AddToSimulation(objBall)
        For intStep As Integer = 1 To 40
            objPhysics.Run(1, False)
        Next
        Assert.AreEqual(10.0F, objGround.MinY)
        Assert.AreEqual(100.0F, objBall.YPosition)
        Assert.AreEqual(100.0F, objBall.Y)
        Assert.AreEqual(0.0F, objBall.Velocity.Y)
        Assert.AreEqual(40, intCompleted)
    End Sub

End Class
