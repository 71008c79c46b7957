Imports NUnit.Framework
Imports DXTools
Imports Microsoft.DirectX
Imports D3D = Microsoft.DirectX.Direct3D

' DXTools jobs that compute (cameras, lights, geometry, 2D collision) and the examples' BaseExample,
' run against the Managed DirectX stand-in in stubs/DirectX.
<TestFixture> Public Class DXToolsTests

    ''' <summary>
    ''' Compares by distance within 0.001 instead of exactly, which allows for rounding in the float
    ''' maths.
    ''' </summary>
    Friend Shared Sub Near(ByVal expected As Vector3, ByVal actual As Vector3)
        Assert.That(Vector3.Subtract(expected, actual).Length(), Iz.LessThan(0.001F), "expected " & expected.ToString() & " got " & actual.ToString())
    End Sub

    <Test> Public Sub RotateAroundAxis_TurnsTheOffsetAroundTheAxis()
        ' Yaw a quarter turn: the offset +Z becomes +X; pitch a quarter turn: +Z tips down to -Y.
        Near(New Vector3(2, 0, 0), MathHelpers.RotateAroundAxis(New Vector3(1, 0, 0), New Vector3(1, 0, 1), New Vector3(CSng(Math.PI / 2), 0, 0)))
        ' The first argument is the centre and the second the point. The offset (0, 0, 1) turns to
        ' (1, 0, 0) under yaw, giving (2, 0, 0), and to (0, -1, 0) under pitch, giving (1, -1, 0).
        ' The angle vector's X is yaw and its Y is pitch.
        Near(New Vector3(1, -1, 0), MathHelpers.RotateAroundAxis(New Vector3(1, 0, 0), New Vector3(1, 0, 1), New Vector3(0, CSng(Math.PI / 2), 0)))
    End Sub

    <Test> Public Sub BuildMatrix_TurnsAboutTheNamedAxes()
        ' RotationX a quarter turn tips +Y to +Z; RotationY turns +Z to +X.
        Dim q As Single = CSng(Math.PI / 2)
        ' With the first six arguments at 1, 1, 1, 0, 0, 0, the matrix is expected to be a pure
        ' rotation; the seventh argument turns about X and the eighth about Y.
        Near(New Vector3(0, 0, 1), Vector3.TransformCoordinate(New Vector3(0, 1, 0), GraphicsHelpers.BuildMatrix(1, 1, 1, 0, 0, 0, q, 0, 0)))
        Near(New Vector3(1, 0, 0), Vector3.TransformCoordinate(New Vector3(0, 0, 1), GraphicsHelpers.BuildMatrix(1, 1, 1, 0, 0, 0, 0, q, 0)))
    End Sub

    <Test> Public Sub CreatePlaneAndBox_BuildTheirTriangles()
        Dim plane() As Vector3 = GeoHelpers.CreatePlane(New RectangleF(0, 0, 4, 2), 2, 4, 3)
        ' Eight cells of two triangles with three vertices each: 2 × 4 × 6 = 48.
        Assert.AreEqual(2 * 4 * 6, plane.Length)
        ' The first vertex sits at the rectangle's corner at depth 3, the next one unit along Y,
        ' and the last at the far corner (4, 2).
        Near(New Vector3(0, 0, 3), plane(0))
        Near(New Vector3(0, 1, 3), plane(1))
        Near(New Vector3(4, 2, 3), plane(plane.Length - 1))
        ' A 2x2x2 box around (5, 0, 0): six faces of two triangles, every corner on the box.
        Dim box() As Vector3 = GeoHelpers.CreateBox(New Vector3(5, 0, 0), New Vector3(2, 2, 2), 1, 1, 1)
        ' 6 faces × 2 triangles × 3 vertices = 36.
        Assert.AreEqual(36, box.Length)
        For Each v As Vector3 In box
            ' The largest of the three distances from the centre is 1, half the size of 2, which
            ' puts every vertex on the surface of the box.
            Assert.That(Math.Max(Math.Abs(v.X - 5), Math.Max(Math.Abs(v.Y), Math.Abs(v.Z))), Iz.EqualTo(1.0F).Within(0.001F))
        Next
    End Sub

    <Test> Public Sub StripsAndEllipse_FollowTheirRectangle()
        Dim rect As New RectangleF(0, 0, 10, 4)
        Dim vert() As Vector3 = GeoHelpers.BuildVertRectangleStrip(rect, 5)
        ' 5 columns give 6 pairs of vertices, 12 in all. Each step is 10 / 5 = 2 wide, so vert(2)
        ' is the first vertex of the second pair, at x = 2.
        Assert.AreEqual(12, vert.Length)
        Near(New Vector3(2, 0, 0), vert(2))
        Dim horiz() As Vector3 = GeoHelpers.BuildHorizRectangleStrip(rect, 2)
        ' 2 rows over a height of 4 step by 2, and horiz(5), the last of 6 vertices, is the far
        ' corner.
        Near(New Vector3(0, 2, 0), horiz(2))
        Near(New Vector3(10, 4, 0), horiz(5))
        Dim tex() As Vector2 = Nothing
        ' tex is filled through its ByRef argument with one texture coordinate per vertex.
        Dim cyl() As Vector3 = GeoHelpers.BuildCylinderStrip(New Vector3(0, 1, 0), 2, 4, 3, tex)
        Near(New Vector3(0, 4, 2), cyl(3))
        Assert.AreEqual(cyl.Length, tex.Length)
        Dim pts() As Vector2 = GeoHelpers.GenerateEllipsePoints(New RectangleF(0, 0, 10, 20))
        Assert.AreEqual(359, pts.Length)
        ' Points run one per degree from the right: index 0 is at x = 10, the rectangle's width,
        ' and index 90 is at y = 20, its height.
        Assert.That(pts(0).X, Iz.EqualTo(10.0F).Within(0.001F))
        Assert.That(pts(90).Y, Iz.EqualTo(20.0F).Within(0.001F))
        ' Two segments of two triangles each.
        Assert.AreEqual(12, GeoHelpers.CreateDonut(rect, 1, 2, 0, 45, 2).Length)
    End Sub

    <Test> Public Sub Collision2D_FindsHitsAndMisses()
        ' (1, 1) lies inside the triangle with corners (0, 0), (4, 0) and (0, 4); for (3, 3), x +
        ' y = 6 is past 4, so it lies outside.
        Assert.IsTrue(Collision2D.PointTriangle(New PointF(1, 1), New PointF(0, 0), New PointF(4, 0), New PointF(0, 4)))
        Assert.IsFalse(Collision2D.PointTriangle(New PointF(3, 3), New PointF(0, 0), New PointF(4, 0), New PointF(0, 4)))
        ' The first pair overlap from 3 to 4 on both axes; the second rectangle starts at x = 5,
        ' past the first one's edge at 4.
        Assert.IsTrue(Collision2D.RectRect(New RectangleF(0, 0, 4, 4), New RectangleF(3, 3, 4, 4)))
        Assert.IsFalse(Collision2D.RectRect(New RectangleF(0, 0, 4, 4), New RectangleF(5, 0, 4, 4)))
        Dim x, y As Single
        ' The line along y = 5 meets the rectangle spanning x from 10 to 15 at its left edge, so
        ' the hit point returned through x and y is (10, 5).
        Assert.IsTrue(Collision2D.LineRect(0, 5, 20, 5, 10, 0, 15, 10, x, y))
        Assert.AreEqual(10.0F, x)
        Assert.AreEqual(5.0F, y)
        ' The centres are 3 apart and the radii sum to only 2, so the circles do not touch.
        Assert.IsFalse(Collision2D.CircleCircle(0, 0, 1, 3, 0, 1))
    End Sub

End Class

' Jobs that need a device: one on a small form, shut down after each test.
<TestFixture> Public Class DXToolsDeviceTests
    ''' <summary>
    ''' Holds the window the device draws into; a new one is made for each test.
    ''' </summary>
    Private mobjForm As Form

    <SetUp> Public Sub StartDevice()
        mobjForm = New Form()
        mobjForm.ClientSize = New Size(320, 240)
        mobjForm.Show()
        ' The form is shown before the device is created on it under the name "Test".
        Assert.IsTrue(DXTools.Graphics.InitGraphics("Test", mobjForm, True))
        ' Makes "Test" the current device, so the helpers below act on it.
        DXTools.Graphics.SetCurrentDevice("Test")
    End Sub

    <TearDown> Public Sub StopDevice()
        ' The device is shut down before its form is closed.
        DXTools.Graphics.ShutdownGraphics("Test")
        General.RemoveAllStoredResources(True)
        mobjForm.Close()
        mobjForm.Dispose()
    End Sub

    <Test> Public Sub Camera_MovesAndTurns_ViewMatrixFollows()
        ' Starts at z = -10 looking at the origin. The final True makes it current, which is why
        ' CURRENTCAMERA below moves "Cam".
        Assert.IsTrue(Cameras.AddCamera("Cam", 0, 0, -10, 0, 0, 0, 0, 1, 0, CSng(Math.PI / 4), 1, 1000, True))
        ' -10 + 4 = -6; moving back 2 then gives -8.
        Assert.IsTrue(Cameras.MoveCameraForward(Cameras.CURRENTCAMERA, 4))
        DXToolsTests.Near(New Vector3(0, 0, -6), Cameras.ReturnCameraPosition("Cam"))
        Assert.IsTrue(Cameras.MoveCameraBackward("Cam", 2))
        DXToolsTests.Near(New Vector3(0, 0, -8), Cameras.ReturnCameraPosition("Cam"))
        Assert.IsTrue(Cameras.RotateCamera(Cameras.CURRENTCAMERA, CSng(Math.PI / 2), 0, 0))
        ' A quarter-turn yaw puts the look-at point one unit along +X from the camera.
        DXToolsTests.Near(New Vector3(1, 0, -8), Cameras.ReturnCameraLookAt("Cam"))
        ' The camera now looks along +X: a point 5 to its right lies 5 ahead in view space.
        Assert.IsTrue(Cameras.SetCurrentCamera("Cam"))
        Dim view As Matrix = DXTools.Graphics.GetCurrentD3DDevice().Transform.View
        DXToolsTests.Near(New Vector3(0, 0, 5), Vector3.TransformCoordinate(New Vector3(5, 0, -8), view))
        Cameras.RemoveCamera("Cam")
    End Sub

    <Test> Public Sub ApplyEnabledLights_FillsDeviceSlotsInOrder()
        Assert.IsTrue(Lights.AddLight("Sun", LightHelpers.CreateDirectionalLight(New Vector3(0, 10, 0), New Vector3(0, -1, 0), Color.White), True))
        Assert.IsTrue(Lights.AddLight("Off", LightHelpers.CreatePointLight(Color.Red, New Vector3(1, 2, 3), 50), False))
        Assert.IsTrue(Lights.AddLight("Lamp", LightHelpers.CreatePointLight(Color.Yellow, New Vector3(4, 5, 6), 20), True))
        ' Sun takes slot 0 and Lamp slot 1; Off takes no slot, so slot 2 stays disabled.
        Assert.IsTrue(Lights.ApplyEnabledLights())
        Dim dev As D3D.Device = DXTools.Graphics.GetCurrentD3DDevice()
        Assert.AreEqual(D3D.LightType.Directional, dev.Lights(0).Type)
        Assert.AreEqual(D3D.LightType.Point, dev.Lights(1).Type)
        Assert.AreEqual(20.0F, dev.Lights(1).Range)
        Assert.IsTrue(dev.Lights(1).Enabled)
        Assert.IsFalse(dev.Lights(2).Enabled)
        ' Lights switched on and off reach the device at the next apply.
        Assert.IsTrue(Lights.SetLightEnabled("Off", True))
        Assert.IsTrue(Lights.SetLightEnabled("Sun", False))
        Assert.IsTrue(Lights.ApplyEnabledLights())
        ' After the switch, Lamp (range 20) is expected in slot 0 and Off (range 50) in slot 1.
        Assert.AreEqual(20.0F, dev.Lights(0).Range)
        Assert.AreEqual(50.0F, dev.Lights(1).Range)
        ' Clears the lights so none carry into the next test.
        Lights.RemoveAllLights(True)
    End Sub

    <Test> Public Sub GenerateHeightMap_ReadsBrightnessOfEverySampledPixel()
        Dim ms As New IO.MemoryStream()
        Using bmp As New Bitmap(4, 2)
            For x As Integer = 0 To 3
                ' Row 0 holds greys 0, 10, 20 and 30; row 1 is grey 100 all the way across.
                bmp.SetPixel(x, 0, Color.FromArgb(x * 10, x * 10, x * 10))
                bmp.SetPixel(x, 1, Color.FromArgb(100, 100, 100))
            Next
            ' Saved as PNG into memory so LoadTexture can read it from a stream, which is rewound
            ' before loading.
            bmp.Save(ms, Imaging.ImageFormat.Png)
        End Using
        ms.Position = 0
        Dim tex As D3D.Texture = Textures.LoadTexture(ms)
        Dim w, h As Integer
        ' Sampling every 2nd pixel across and every row gives 2 × 2 points; the scale (1, 0.5, 2)
        ' multiplies x, brightness and row.
        Dim map() As Vector3 = GeoHelpers.GenerateHeightMap(tex, New Vector3(1, 0.5F, 2), 2, 1, w, h)
        Assert.AreEqual(2, w)
        Assert.AreEqual(2, h)
        ' map(1) is pixel (2, 0) with grey 20: (2 × 1, 20 × 0.5, 0) = (2, 10, 0).
        DXToolsTests.Near(New Vector3(2, 10, 0), map(1))
        ' map(2) is the first sample of row 1, grey 100: (0, 100 × 0.5, 1 × 2) = (0, 50, 2).
        DXToolsTests.Near(New Vector3(0, 50, 2), map(2))
    End Sub
End Class

' BaseExample as the examples host runs it: DoInit opens the window and device, DoCleanUp closes them.
<TestFixture> Public Class BaseExampleTests

    ''' <summary>
    ''' Runs one frame between DoInit and DoCleanUp from inside the class, where the form field can
    ''' be reached.
    ''' </summary>
    Private Class Example
        Inherits DXTTesterExt.BaseExample
        Public Function Frame() As Color
            DoInit()
            ' DoInit is expected to make the window's client area 622 by 466.
            Assert.AreEqual(New Size(622, 466), mobjForm.ClientSize)
            Assert.IsTrue(Fonts.FontExists(DEFAULTFONT))
            Assert.IsTrue(DXTools.Graphics.BeginScene())
            Assert.IsTrue(DrawingHelpers.DrawText("Hello", 10, 10))
            Assert.IsTrue(DXTools.Graphics.EndScene())
            ' Frame, the function's own return variable, is passed in to receive the colour, so
            ' that colour becomes the result.
            Assert.IsTrue(Viewports.GetViewportBackgroundColor(Frame))
            DoCleanUp()
            ' DoCleanUp is expected to release the form and clear the field.
            Assert.IsNull(mobjForm)
        End Function
    End Class

    <Test> Public Sub DoInitAndDoCleanUp_OpenAndCloseTheExampleWindow()
        Dim before As Integer = DXTools.Graphics.GetNumberOfDevices()
        Assert.AreEqual(Color.Black.ToArgb(), New Example().Frame().ToArgb())
        ' DoCleanUp is expected to remove the device DoInit added, so the count returns to its
        ' earlier value.
        Assert.AreEqual(before, DXTools.Graphics.GetNumberOfDevices())
    End Sub
End Class
