' Shows a window where the user drags two line segments, and a green circle marks a point that
' braroRen.Cross computes from them. Run builds the form through DoInit, then pumps messages with
' Application.DoEvents until the FormClosing handler clears mobjForm, which ends the loop. The
' mouse handlers write the four endpoint fields and call Invalidate, and the Paint handler then
' calls DrawScene to redraw from those fields. mblnCtrlPressed, which the key handlers keep
' current, decides which segment a press or drag edits.
Partial Public Class CrossProduct
    Implements DXTTesterExt.IExample

    Private WithEvents mobjForm As Windows.Forms.Form
    Private RayStart1 As PointF
    Private RayEnd1 As PointF
    Private RayStart2 As PointF
    Private RayEnd2 As PointF
    Private mblnCtrlPressed As Boolean = False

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
            ' Grows the outer size by the border and title bar so that the client area ends up 640
            ' by 480; if the frame takes 16 by 39 pixels, Size becomes 656 by 519.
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
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Cross Product " ' returns name.
    End Function

    Public Sub DrawScene()
        ' A fresh Graphics is drawn on directly and disposed at the end, so each call repaints the
        ' whole scene from the stored fields.
        Dim objG As System.Drawing.Graphics = mobjForm.CreateGraphics
        Dim pA As System.Drawing.PointF
        Dim pB As System.Drawing.PointF
        Dim cX As Single
        Dim cY As Single
        Dim cZ As Single
        objG.Clear(mobjForm.BackColor)
        objG.DrawLine(Pens.Blue, RayStart1.X, RayStart1.Y, RayEnd1.X, RayEnd1.Y)
        objG.DrawLine(Pens.Red, RayStart2.X, RayStart2.Y, RayEnd2.X, RayEnd2.Y)
        ' Each segment becomes a vector from its start, so only direction and length matter: start
        ' (100,100) and end (150,80) give (50,-20).
        pA = New PointF(RayEnd1.X - RayStart1.X, RayEnd1.Y - RayStart1.Y)
        pB = New PointF(RayEnd2.X - RayStart2.X, RayEnd2.Y - RayStart2.Y)
        ' Both vectors go in with a Z of 0; the result's X and Y are used as pixel coordinates
        ' below, and cZ is not read.
        braroRen.Cross(pA.X, pA.Y, 0, pB.X, pB.Y, 0, cX, cY, cZ)
        objG.DrawEllipse(Pens.Green, cX - 5, cY - 5, 10, 10)
        objG.Dispose()
        objG = Nothing
    End Sub

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()
        ' Runs until FormClosing clears mobjForm.
        Do While Not mobjForm Is Nothing
            Application.DoEvents()
        Loop
        DoCleanUp()
    End Sub

    Private Sub mobjForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mobjForm.FormClosing
        DoCleanUp()
    End Sub

    Private Sub GridTester_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjForm.KeyDown
        ' The flag is set on both key down and key up, so it follows the Ctrl state between mouse
        ' events.
        mblnCtrlPressed = e.Control
        Select Case e.KeyCode
            Case Keys.Escape
                mobjForm.Close()
                Exit Sub
            Case Keys.F5
        End Select
    End Sub

    Private Sub mobjForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjForm.KeyUp
        mblnCtrlPressed = e.Control
    End Sub

    Private Sub mobjForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mobjForm.MouseDown
        ' The left button starts the first ray, or with Ctrl held the second one.
        If e.Button <> MouseButtons.Left Then Exit Sub
        ' A press sets start and end to the same point, which gives a zero-length segment until
        ' the mouse moves.
        If mblnCtrlPressed Then
            RayStart2 = e.Location
            RayEnd2 = e.Location
        Else
            RayStart1 = e.Location
            RayEnd1 = e.Location
        End If
        mobjForm.Invalidate()
    End Sub

    Private Sub mobjForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mobjForm.MouseMove
        ' Dragging moves the end of the ray being placed.
        If e.Button <> MouseButtons.Left Then Exit Sub
        ' The flag is read on every move, so pressing or releasing Ctrl mid-drag switches which
        ' segment's end follows the mouse.
        If mblnCtrlPressed Then
            RayEnd2 = e.Location
        Else
            RayEnd1 = e.Location
        End If
        mobjForm.Invalidate()
    End Sub

    Private Sub GridTester_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mobjForm.Paint
        DrawScene()
    End Sub
End Class
