Imports NUnit.Framework
Imports xFrippery

<TestFixture>
Public Class GuiTests

    ''' <summary>
    ''' Each test reads a fresh copy of the layout file, so resizing, disposing or inserting in one
    ''' test never carries into another. The path is relative to the working directory.
    ''' </summary>
    Private Shared Function LoadLayout() As ControlCollection
        Return GUIReader.FromFile(IO.Path.Combine("Data", "gui", "Layout.xml"))
    End Function

    <Test>
    Public Sub GUIReaderLoadsLayout()
        Dim col As ControlCollection = LoadLayout()
        ' The file holds two top-level controls, and col(0) is the root that owns btnOK and the
        ' panel.
        Assert.AreEqual(2, col.Count)
        ' The layout names the button "btnOK", so this lookup by "btnok" passes only while the
        ' search, with these two flags, matches the name despite its case and descends into
        ' children.
        Dim btn As xFrippery.Control = col.FindControl("btnok", True, True)
        Assert.AreSame(col(0), btn.Parent)
        ' Bounds are relative to the parent: the button sits at 200,150 inside the root and is 80
        ' by 30.
        Assert.AreEqual(New Drawing.RectangleF(200, 150, 80, 30), btn.Bounds)
        Assert.AreEqual(AnchorStyles.Top Or AnchorStyles.Right, btn.Anchor)
        Assert.AreEqual("Button", btn.Material)
        Assert.AreEqual("OK", btn.Text)
        Assert.AreEqual(Drawing.ContentAlignment.MiddleLeft, btn.TextAlignment)
        Assert.AreEqual(12.0F, btn.Font.Size)
        Assert.IsTrue(btn.Font.Bold)
        Assert.AreEqual(Drawing.Color.FromArgb(255, 255, 0, 128), btn.TextColor)
        Assert.AreEqual("icon", btn.Children(0).Name)

        ' A clone keeps the alignment and visibility, and its font outlives the original.
        btn.Visible = False
        ' The clone is taken before Dispose, so the checks below show that the copy keeps its own
        ' state and font once the button is gone.
        Dim copy As xFrippery.Control = CType(btn.Clone(), xFrippery.Control)
        btn.Dispose()
        Assert.IsFalse(copy.Visible)
        Assert.AreEqual(Drawing.ContentAlignment.MiddleLeft, copy.TextAlignment)
        ' A 1-by-1 bitmap supplies a Graphics to measure with. A nonzero width shows the copy's
        ' font still works after the original was disposed.
        Using bmp As New Drawing.Bitmap(1, 1), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
            Assert.Greater(g.MeasureString(copy.Text, copy.Font).Width, 0)
        End Using
    End Sub

    <Test>
    Public Sub HitTestFindsDeepestControlAndPointToClient()
        Dim root As xFrippery.Control = LoadLayout()(0)
        ' icon sits at 5,5 in btnOK at 200,150 in Root at 10,20.
        Dim hit As xFrippery.Control = root.GetControlFromPoint(217, 177)
        Assert.AreEqual("icon", hit.Name)
        ' The icon's screen origin is 10+200+5 = 215 by 20+150+5 = 175, so the point 217,177 maps
        ' to 2,2 in its client coordinates.
        Assert.AreEqual(New Drawing.PointF(2, 2), hit.PointToClient(New Drawing.PointF(217, 177)))
        ' The point 250,190 is 40,20 inside btnOK (80 by 30) but outside the icon (5 to 15), so
        ' the button itself is the deepest hit.
        Assert.AreEqual("btnOK", root.GetControlFromPoint(250, 190).Name)
        ' The point 5,5 lies above and left of the root's origin at 10,20, so nothing is hit.
        Assert.IsNull(root.GetControlFromPoint(5, 5))

        ' A control inserted or set by index is placed within its parent like an added one.
        Dim inserted As New xFrippery.Control
        root.Children.Insert(0, inserted)
        ' A new control starts at 0,0. Its screen point equal to the root's origin shows that
        ' Insert gave it the root as parent.
        Assert.AreEqual(New Drawing.PointF(10, 20), inserted.PointToScreen(New Drawing.PointF(0, 0)))
        Dim replaced As New xFrippery.Control
        root.Children.Item(0) = replaced
        Assert.AreSame(root, replaced.Parent)
    End Sub

    <Test>
    Public Sub AnchorsFollowParentResize()
        Dim root As xFrippery.Control = LoadLayout()(0)
        Dim btn As xFrippery.Control = root.Children(0)
        Dim pnl As xFrippery.Control = root.Children(1)
        ' The button moves from x 200 to 300 when the width becomes 400, which implies the root
        ' was 300 wide. A Top|Right control keeps its distance to the right edge.
        root.Width = 400
        root.Height = 250
        ' Top|Right moves with the right edge; all four sides stretch.
        Assert.AreEqual(New Drawing.RectangleF(300, 150, 80, 30), btn.Bounds)
        Assert.AreEqual(New Drawing.RectangleF(10, 10, 200, 100), pnl.Bounds)
        ' The icon inside the button does not move, because the button's own size is unchanged.
        Assert.AreEqual(New Drawing.RectangleF(5, 5, 10, 10), btn.Children(0).Bounds)
        ' A resize that another handler cancels moves nothing.
        AddHandler root.BeforeWidthChange, Sub(s, e) e.Cancel = True
        ' The cancelling handler vetoes the change to 600, so the anchors never see it and the
        ' button stays at x 300.
        root.Width = 600
        Assert.AreEqual(New Drawing.RectangleF(300, 150, 80, 30), btn.Bounds)
    End Sub

    <Test>
    Public Sub InputHandlerRaisesClickOnPressedControl()
        Dim handler As New InputHandler(LoadLayout())
        Dim clicks As New List(Of xFrippery.MouseEventArgs)
        AddHandler handler.Click, Sub(s As Object, e As xFrippery.MouseEventArgs) clicks.Add(e)

        ' A click needs a press and a release of the same button over the same control. Nothing is
        ' passed as the sender.
        handler.DoMouseDown(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 250, 190, 0))
        handler.DoMouseUp(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 251, 191, 0))
        Assert.AreEqual(1, clicks.Count)
        Assert.AreEqual("btnOK", clicks(0).Control.Name)
        ' The click position is the release point relative to btnOK, whose screen origin is
        ' 210,170: 251-210 = 41 and 191-170 = 21.
        Assert.AreEqual(41, clicks(0).X)
        Assert.AreEqual(21, clicks(0).Y)

        ' Released over another control, or with another button: no click.
        handler.DoMouseDown(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 250, 190, 0))
        handler.DoMouseUp(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 450, 50, 0))
        handler.DoMouseDown(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 250, 190, 0))
        handler.DoMouseUp(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Right, 1, 250, 190, 0))
        Assert.AreEqual(1, clicks.Count)

        ' After a click, a press over no control and a release over the button is no click.
        handler.DoMouseDown(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 250, 190, 0))
        handler.DoMouseUp(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 250, 190, 0))
        ' The point 2000,2000 is beyond every control, so this press records no control, and the
        ' next release over btnOK must not pair with the earlier press.
        handler.DoMouseDown(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 2000, 2000, 0))
        handler.DoMouseUp(Nothing, New Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 250, 190, 0))
        Assert.AreEqual(2, clicks.Count)
    End Sub

End Class
