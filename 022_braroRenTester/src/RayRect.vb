' Shows a window for trying braroRen.RayRectCollision: the user drags a segment and, with Ctrl
' held, an axis-aligned rectangle, and a green circle marks the point the call reports. Run,
' DoInit and the FormClosing handler keep the window alive while mobjForm is set, pumping messages
' with Application.DoEvents. The mouse handlers update RayStart, RayEnd and mobjRect, then call
' Invalidate so that the Paint handler calls DrawScene. Pressing F5 times ten million calls with
' the current shapes and shows the result in a message box.
Partial Public Class RayRect
    Implements DXTTesterExt.IExample

    Private WithEvents mobjForm As Windows.Forms.Form
    Private mobjRect As RectangleF
    Private RayStart As PointF
    Private RayEnd As PointF
    Private mblnCtrlPressed As Boolean
    ''' <summary>
    ''' Fixed corner of the rectangle being dragged; mobjRect's own Left and Top move when the drag
    ''' goes up or left, so the press point is kept separately.
    ''' </summary>
    Private mobjAnchor As PointF

    Protected Overridable Sub DoCleanUp()
        mobjForm = Nothing
    End Sub

    Protected Overridable Sub DoInit()
        mobjForm = New Windows.Forms.Form()
        With mobjForm
            .FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            .MaximizeBox = False
            .MinimizeBox = False
            .Size = New Size(640, 480)
            .Size += (.Size - .ClientSize)
            .StartPosition = FormStartPosition.CenterScreen
            .Text = GetName() & " Example"
            .Font = New Font("Arial", 36, FontStyle.Bold)
            .Show()
            .Focus()
        End With
    End Sub


    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "" ' gets description.
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        ' Loads a resource named RayRect.png from the assembly, looked up relative to this type's
        ' namespace.
        Return New System.Drawing.Bitmap(Me.GetType, "RayRect.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Ray Rectangle Collision" ' returns name.
    End Function

    Public Sub DrawScene()
        Dim IX As Single
        Dim IY As Single
        Dim objG As Graphics = mobjForm.CreateGraphics

        objG.Clear(mobjForm.BackColor)

        objG.DrawLine(Pens.Blue, RayStart.X, RayStart.Y, RayEnd.X, RayEnd.Y)
        objG.DrawRectangle(Pens.Red, mobjRect.Left, mobjRect.Top, mobjRect.Width, mobjRect.Height)
        ' Any return other than -1 draws a circle at IX, IY as filled in by the call; on -1 only
        ' the segment and rectangle appear.
        If Not braroRen.RayRectCollision(RayStart.X, RayStart.Y, RayEnd.X, RayEnd.Y, mobjRect.Left, mobjRect.Top, mobjRect.Right, mobjRect.Bottom, IX, IY) = -1 Then
            objG.DrawEllipse(Pens.Green, IX - 5, IY - 5, 10, 10)
        End If

        objG.Dispose()
        objG = Nothing
    End Sub

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()
        Do While Not mobjForm Is Nothing
            Application.DoEvents()
        Loop
        DoCleanUp()
    End Sub

    Private Sub mobjForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mobjForm.FormClosing
        ' Any close clears mobjForm, which is what ends the Run loop.
        DoCleanUp()
    End Sub

    Private Sub GridTester_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjForm.KeyDown
        Dim IX As Single
        Dim IY As Single
        mblnCtrlPressed = e.Control
        Select Case e.KeyCode
            Case Keys.Escape
                mobjForm.Close()
                Exit Sub
            Case Keys.F5
                ' Time test no math
                Dim str As String
                Dim objTimer As New Stopwatch
                Dim intI As Integer
                objTimer.Reset()
                objTimer.Start()
                ' Ten million calls with unchanged inputs; the count in the message below is
                ' written separately and must match this bound.
                For intI = 1 To 10000000 Step 1
                    If Not braroRen.RayRectCollision(RayStart.X, RayStart.Y, RayEnd.X, RayEnd.Y, mobjRect.Left, mobjRect.Top, mobjRect.Right, mobjRect.Bottom, IX, IY) = -1 Then
                        ' do nothing
                    End If
                Next
                objTimer.Stop()
                str = "Count: " & 10000000.ToString() & vbCrLf
                ' ElapsedTicks counts Stopwatch ticks, whose length depends on
                ' Stopwatch.Frequency, so it relates to ElapsedMilliseconds by that timer's rate
                ' rather than by a fixed factor.
                str = str & "Ticks: " & objTimer.ElapsedTicks.ToString() & vbCrLf
                str = str & "MS: " & objTimer.ElapsedMilliseconds.ToString() & vbCrLf
                ' MsgBox is modal, so the window takes no input until the box is dismissed.
                MsgBox(str)
                objTimer = Nothing
        End Select
    End Sub

    Private Sub mobjForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjForm.KeyUp
        mblnCtrlPressed = e.Control
    End Sub

    Private Sub mobjForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mobjForm.MouseDown
        ' With Ctrl held the left button places the rectangle's corner, otherwise the ray's start.
        If e.Button <> MouseButtons.Left Then Exit Sub
        If mblnCtrlPressed Then
            mobjAnchor = e.Location
            ' Starts a zero-size rectangle at the press point, and MouseMove gives it size.
            mobjRect = New RectangleF(mobjAnchor, SizeF.Empty)
        Else
            RayStart = e.Location
            RayEnd = e.Location
        End If
        mobjForm.Invalidate()
    End Sub

    Private Sub mobjForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mobjForm.MouseMove
        ' Dragging spans the rectangle from its corner, or moves the ray's end.
        If e.Button <> MouseButtons.Left Then Exit Sub
        If mblnCtrlPressed Then
            ' Min and Max order the corners so that width and height stay non-negative whatever
            ' the drag direction: anchor (200,150) and mouse (120,180) give left 120, top 150,
            ' right 200 and bottom 180, an 80 by 30 rectangle.
            mobjRect = RectangleF.FromLTRB(Math.Min(mobjAnchor.X, e.X), Math.Min(mobjAnchor.Y, e.Y), Math.Max(mobjAnchor.X, e.X), Math.Max(mobjAnchor.Y, e.Y))
        Else
            RayEnd = e.Location
        End If
        mobjForm.Invalidate()
    End Sub

    Private Sub GridTester_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mobjForm.Paint
        DrawScene()
    End Sub
End Class
