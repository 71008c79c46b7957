Imports NUnit.Framework
Imports xSceneLookUp

<TestFixture>
Public Class SceneTests

    Private Shared Function Box(X As Single, Y As Single, Size As Single) As Entry
        ' Places the entry at (X, Y, 0) with -Size and Size as its lower and upper bounds on X and
        ' Y and zero on Z.
        Return New Entry(X, Y, 0, -Size, -Size, 0, Size, Size, 0)
    End Function

    <Test>
    Public Sub StripQueriesByPointBoxLineAndAll()
        ' The strips start at X 100, so the entries' strip numbers are counted from there.
        Dim objStrip As New Strip(25, 100, 0, 0, 300, 100, 0)
        Dim objA As Entry = Box(110, 50, 5), objB As Entry = Box(160, 50, 5), objC As Entry = Box(260, 20, 5)
        For Each objEntry As Entry In {objA, objB, objC}
            objStrip.AddEntry(objEntry)
        Next

        ' X 112 falls only in A's range; X 50 lies before the strips begin at 100.
        Assert.AreEqual({objA}, objStrip.GetEntries(112, 0, 0).ToArray())
        Assert.AreEqual(0, objStrip.GetEntries(50, 0, 0).Count)
        ' With True the points are a box's corners; with False a line from (300, 50) back to (100,
        ' 50), crossing A and B but missing C near Y 20, still expected in the order A, B.
        Assert.AreEqual({objA, objB}, objStrip.GetEntries(100, 0, 0, 170, 100, 0, True).ToArray())
        Assert.AreEqual({objA, objB}, objStrip.GetEntries(300, 50, 0, 100, 50, 0, False).ToArray())
        Assert.AreEqual(3, objStrip.GetAllEntries().Count)
    End Sub

    <Test>
    Public Sub GridQueriesCellsFromItsBoundsMin()
        Dim objGrid As New Grid(25, 100, 100, 0, 200, 200, 0)
        Dim objOnLine As Entry = Box(150, 150, 5), objOffLine As Entry = Box(180, 110, 5)
        objGrid.AddEntry(objOnLine)
        objGrid.AddEntry(objOffLine)

        Assert.AreEqual({objOnLine}, objGrid.GetEntries(150, 150, 0).ToArray())
        ' The box from (170, 100) to (190, 120) holds only the entry at (180, 110).
        Assert.AreEqual({objOffLine}, objGrid.GetEntries(170, 100, 0, 190, 120, 0, True).ToArray())
        ' The diagonal passes through (150, 150) but not near (180, 110).
        Assert.AreEqual({objOnLine}, objGrid.GetEntries(100, 100, 0, 200, 200, 0, False).ToArray())
        ' (0, 0) lies outside the grid's bounds starting at (100, 100).
        Assert.AreEqual(0, objGrid.GetEntries(0, 0, 0).Count)
    End Sub

    <Test>
    Public Sub SceneLookUpStartsSequentialAndTakesAnOrganizer()
        Using objScene As New xSceneLookUp.xSceneLookUp
            objScene.Organizer.AddEntry(Box(1, 1, 1))
            ' The default organizer returns the entry even for a point far from it.
            Assert.AreEqual(1, objScene.Organizer.GetEntries(500, 500, 500).Count)
            ' A BeforeAddEntry handler can refuse an entry; AfterAddEntry reports each one added.
            Dim objAdded As New List(Of IEntry), objKept As Entry = Box(2, 2, 1)
            AddHandler objScene.Organizer.BeforeAddEntry, Sub(S, E) E.Cancel = E.Value.PositionX > 100
            AddHandler objScene.Organizer.AfterAddEntry, Sub(S, E) objAdded.Add(E.Value)
            ' X 200 is above 100, so this entry is refused and AfterAddEntry never sees it; the
            ' count of 2 is the first box plus objKept.
            objScene.Organizer.AddEntry(Box(200, 2, 1))
            objScene.Organizer.AddEntry(objKept)
            Assert.AreEqual({objKept}, objAdded.ToArray())
            Assert.AreEqual(2, objScene.Organizer.GetAllEntries().Count)
            Dim objStrip As New Strip()
            ' The organizer is replaceable, and the property returns that same instance.
            objScene.Organizer = objStrip
            Assert.AreSame(objStrip, objScene.Organizer)
        End Using
    End Sub

    <Test>
    Public Sub EntryBoundsKeepTheGivenLimits()
        Dim objAbove As New Entry(1, 1, 1, 2, 2, 2)
        Dim objBelow As New Entry(-2, -2, -2, -1, -1, -1)
        Assert.AreEqual({1.0F, 1, 1, 2, 2, 2}, {objAbove.MinX, objAbove.MinY, objAbove.MinZ, objAbove.MaxX, objAbove.MaxY, objAbove.MaxZ})
        Assert.AreEqual({-2.0F, -2, -2, -1, -1, -1}, {objBelow.MinX, objBelow.MinY, objBelow.MinZ, objBelow.MaxX, objBelow.MaxY, objBelow.MaxZ})
        ' A Min given above its Max swaps with it.
        Dim objSwapped As New Entry(7, 1, 1, 3, 2, 2)
        ' MinX 7 and MaxX 3 come out swapped; Y and Z were already in order.
        Assert.AreEqual({3.0F, 7}, {objSwapped.MinX, objSwapped.MaxX})
    End Sub

    <Test>
    Public Sub EasyGfxDevicesViewportsAndCamera()
        Dim objGfx As xEasyGFX.xEasyGFX = xEasyGFX.xEasyGFX.GetSingletonInstance()
        objGfx.CreateNewGraphicsDevice("TestDevice", 0, True)
        ' The new device refers back to the singleton that created it.
        Assert.AreSame(objGfx, objGfx.GraphicDevices("TestDevice").DXToolsReference)

        Dim objScene As New xEasyGFX.Scene
        Dim objCamera As New xEasyGFX.Camera
        objScene.Cameras.Add("Main", objCamera)
        objScene.CurrentCamera = objCamera
        Dim objView As New xEasyGFX.Viewport With {.Width = 0, .Height = 480, .Scene = objScene, .Camera = objCamera}
        objGfx.Viewports("TestView") = objView
        ' A Width of 0 is read back as 1.
        Assert.AreEqual(1, objGfx.Viewports("TestView").Width)
        Assert.AreSame(objCamera, objGfx.Viewports("TestView").Scene.CurrentCamera)

        ' Cancelling any X above 100 makes the assignment of 500 leave the camera at 50.
        AddHandler objCamera.BeforePositionXChange, Sub(s, e) e.Cancel = (e.NewValue > 100)
        objCamera.PositionX = 50
        objCamera.PositionX = 500
        Assert.AreEqual(50.0F, objCamera.Position.X)
        ' The default field of view is π/2, checked within 0.0001.
        Assert.AreEqual(CSng(Math.PI / 2), objCamera.FieldOfView, 0.0001)
    End Sub

End Class
