' Interactive demo that fills a window with 1000 random circles, registers each with a Strip
' organizer attached to an xSceneLookUp scene, and highlights what a query returns. Run calls
' DoInit, then pumps Windows messages until the form field is cleared, which happens when the form
' closes and DoCleanUp runs. Paint, key and mouse events all funnel into DrawScene, which times
' one organizer query chosen by the current search type against the shared selection rectangle and
' redraws. Space cycles the search type, left-drag moves the rectangle and right-drag resizes it.
Imports DXTTesterExt
Imports xSceneLookUp
Imports System.Drawing

Public Class StripTester
    Implements IExample

    ''' <summary>
    ''' Used as an inclusive upper loop bound, so 1000 balls are created (0 to 999).
    ''' </summary>
    Private Const BALLCOUNT As Integer = 999

    Private WithEvents mobjScene As xSceneLookUp.xSceneLookUp
    Private mobjOrganizer As Strip
    Private mobjBalls As List(Of BallEntry)
    Private mobjRect As RectangleF
    Private WithEvents mobjForm As Form
    Private mintSearchType As AquireType
    Private mobjStopwatch As Stopwatch

#Region " Clean Up "
    ''' <summary>
    ''' Runs twice per session: the FormClosing handler calls it first, and Run calls it again after
    ''' its loop ends; the null checks make the second pass only reassign Nothing.
    ''' </summary>
    Protected Overridable Sub DoCleanUp()

        mobjStopwatch = Nothing

        If mobjBalls IsNot Nothing Then
            mobjBalls.Clear()
        End If
        mobjBalls = Nothing

        If mobjOrganizer IsNot Nothing Then
            mobjOrganizer.Dispose()
        End If
        mobjOrganizer = Nothing

        If mobjScene IsNot Nothing Then
            mobjScene.Dispose()
        End If
        mobjScene = Nothing

        ' Clearing this field is the exit signal the loop in Run polls for.
        mobjForm = Nothing

    End Sub
#End Region

#Region " Setup "
    Protected Overridable Sub DoInit()

        Dim objEntry As BallEntry
        Dim intCount As Integer
        Dim sngNewRadius, sngNewMinX, sngNewMinY, sngNewMinZ As Single
        Dim sngNewMaxX, sngNewMaxY, sngNewMaxZ As Single
        Dim sngNewX, sngNewY As Single

        'Set up form.
        mobjForm = New Form
        With mobjForm
            .FormBorderStyle = FormBorderStyle.FixedDialog
            .MaximizeBox = False
            .MinimizeBox = False
            .Size = New Size(640, 480)
            ' Grows the outer size by the border and caption so the client area becomes 640x480;
            ' e.g. if a 640x480 window has a 624x441 client area, the size becomes 656x519.
            .Size += (.Size - .ClientSize)
            .StartPosition = FormStartPosition.CenterScreen
            .Text = GetName() + " Example"
            .Font = New Font("Arial", 36.0!, FontStyle.Bold)
            .Show()
            .Focus()
        End With

        'Create the scene
        mobjScene = New xSceneLookUp.xSceneLookUp
        mobjStopwatch = New Stopwatch

        'Create the organizer
        mobjOrganizer = New Strip(100.0!, 0, 0, 0, mobjForm.ClientSize.Width - 1, mobjForm.ClientSize.Height - 1, 0)
        mobjScene.Organizer = mobjOrganizer

        'Build a list of balls
        mobjBalls = New List(Of BallEntry)
        For intCount = 0 To BALLCOUNT
            sngNewX = Rnd() * mobjForm.ClientSize.Width
            sngNewY = Rnd() * mobjForm.ClientSize.Height
            sngNewRadius = Rnd() * 30.0!
            ' Extents are relative to the ball's position: a ball of radius 12 at (300,200) spans
            ' -12..12 on X and Y and 0..0 on Z.
            sngNewMinX = -sngNewRadius
            sngNewMinY = -sngNewRadius
            sngNewMinZ = 0
            sngNewMaxX = sngNewRadius
            sngNewMaxY = sngNewRadius
            sngNewMaxZ = 0
            objEntry = New BallEntry(sngNewRadius, sngNewX, sngNewY, 0, sngNewMinX, sngNewMinY, sngNewMinZ, sngNewMaxX, sngNewMaxY, sngNewMaxZ)
            mobjBalls.Add(objEntry)
            ' Each ball is held twice: mobjBalls drives drawing of every ball, while the organizer
            ' answers the queries.
            mobjOrganizer.AddEntry(objEntry)
        Next

    End Sub
#End Region

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates use of the strip organizer object"
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType(), "Strip.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Strip Organizer"
    End Function

    Public Sub DrawScene()
        Dim g As Graphics
        Dim objList As List(Of IEntry)
        Dim objPen As Pen
        Dim objEntry As BallEntry
        Dim sngOffset As Single

        g = mobjForm.CreateGraphics()
        g.Clear(mobjForm.BackColor)

        'Draw the strips.
        With mobjOrganizer
            ' One vertical blue line per strip boundary from Bounds.MinX; e.g. with MinX 0 and a
            ' strip width of 100, lines fall at 0, 100, 200 and so on up to MaxX.
            For sngOffset = .Bounds.MinX To .Bounds.MaxX Step .StripWidth
                g.DrawLine(Pens.Blue, sngOffset, .Bounds.MinY, sngOffset, .Bounds.MaxY)
            Next
        End With

        'Search the organizer.
        objList = Nothing
        ' Only the query is timed; drawing lies outside Start/Stop, so the title shows lookup cost
        ' alone.
        mobjStopwatch.Reset()
        mobjStopwatch.Start()
        Select Case mintSearchType
            Case AquireType.All
                objList = mobjOrganizer.GetAllEntries()
            Case AquireType.Line, AquireType.Box
                ' Line and Box share this call with the rectangle's top-left and bottom-right
                ' corners; the final flag is True only for Box.
                objList = mobjOrganizer.GetEntries(mobjRect.Left, mobjRect.Top, 0, mobjRect.Right, mobjRect.Bottom, 0, mintSearchType = AquireType.Box)
            Case AquireType.Point
                ' Point queries use only the rectangle's top-left corner.
                objList = mobjOrganizer.GetEntries(mobjRect.Left, mobjRect.Top, 0)
        End Select
        mobjStopwatch.Stop()

        'Display scene stats.
        mobjForm.Text = "Ticks: " & mobjStopwatch.ElapsedTicks.ToString() & " - MS: " & mobjStopwatch.ElapsedMilliseconds.ToString() & " - Items Returned: " & objList.Count.ToString()

        'Draw the list of entries.
        For Each objEntry In mobjBalls
            ' Returned balls draw red, others green; List.Contains is a linear scan, so a full
            ' 1000-entry result costs up to 1000 comparisons per ball.
            objPen = If(objList.Contains(objEntry), Pens.Red, Pens.Green)
            g.DrawEllipse(objPen, objEntry.PositionX - objEntry.Radius, objEntry.PositionY - objEntry.Radius, objEntry.Radius * 2, objEntry.Radius * 2)
        Next
        Using objBrush As New SolidBrush(mobjForm.ForeColor)
            g.DrawString("Search Type: " + mintSearchType.ToString(), mobjForm.Font, objBrush, 0, 0)
        End Using
        objList.Clear()
        objList = Nothing

        'Draw the selection rectangle.
        g.DrawRectangle(Pens.Yellow, mobjRect.Left, mobjRect.Top, mobjRect.Width, mobjRect.Height)

        'Clean up.
        g.Dispose()
        g = Nothing

    End Sub

    ''' <summary>
    ''' Blocks until the form closes, checking mobjForm after each message pump.
    ''' </summary>
    Sub Run() Implements DXTTesterExt.IExample.Run

        ' Initialize scene
        DoInit()

        ' Simple game loop
        While (True)

            ' Keep Windows running
            Application.DoEvents()

            ' Quit if appropriate
            If (mobjForm Is Nothing) Then
                Exit While
            End If

        End While

        ' Cleanup at the end
        DoCleanUp()

    End Sub

    Private Sub mobjForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mobjForm.FormClosing
        DoCleanUp()
    End Sub

    Private Sub GridTester_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjForm.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                mobjForm.Close()
            Case Keys.Space
                ' Cycle order is All, Box, Line, Point, then back to All; the field starts at All
                ' because its default value is 0.
                Select Case mintSearchType
                    Case AquireType.All
                        mintSearchType = AquireType.Box
                    Case AquireType.Box
                        mintSearchType = AquireType.Line
                    Case AquireType.Line
                        mintSearchType = AquireType.Point
                    Case AquireType.Point
                        mintSearchType = AquireType.All
                End Select
                DrawScene()
        End Select
    End Sub

    Private Sub GridTester_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mobjForm.MouseMove
        Select Case e.Button
            Case System.Windows.Forms.MouseButtons.Left
                ' Setting X and Y on a RectangleF keeps Width and Height, so a left-drag moves the
                ' whole rectangle.
                mobjRect.X = e.X
                mobjRect.Y = e.Y
                DrawScene()
            Case System.Windows.Forms.MouseButtons.Right
                ' Right-drag keeps the top-left corner and makes the cursor the bottom-right; e.g.
                ' Left 50 with the cursor at X 200 gives Width 150.
                mobjRect = RectangleF.FromLTRB(mobjRect.Left, mobjRect.Top, e.X, e.Y)
                DrawScene()
        End Select
    End Sub

    Private Sub GridTester_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mobjForm.Paint
        ' Drawing goes straight to a CreateGraphics surface and is not retained, so every repaint
        ' must rebuild the whole scene.
        DrawScene()
    End Sub
End Class
