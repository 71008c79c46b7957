' Lets the user place a position and an axis point in window pixels with mouse drags and set an
' angle with the middle button, then shows the position turned about the axis by that angle.
' Form_MouseMove updates the shared vectors and recomputes the rotated point. Run's loop draws a
' square marker and text for each vector, ending one scene and beginning the next on each pass.
Imports DXTools
Imports DXTTesterExt
Imports DX = Microsoft.DirectX
Partial Public Class RotateAroundAxis
    Inherits BaseExample
    Implements IExample

#Region " Fields "
    ''' <summary>
    ''' Degrees, set by a middle button drag.
    ''' </summary>
    Dim Rotation As Integer
    ''' <summary>
    ''' Position, rotated result and axis all hold client-area pixel coordinates, with z left at 0.
    ''' </summary>
    Dim mobjPosition As DX.Vector3
    Dim mobjRAA As DX.Vector3
    Dim mobjAxis As DX.Vector3
#End Region
#Region " Public Methods "
    Public Sub Run() Implements IExample.Run
        DoInit(True, False, DX.Direct3D.DepthFormat.D16)

        Dim Msg As String
        While mobjForm.Created
            ' Rebuilt from the current client rectangle on each pass, before anything is drawn.
            GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            DrawingHelpers.BeginLineDrawing()
            RenderCircle(Color.Red, mobjAxis)
            RenderCircle(Color.Orange, mobjPosition)
            RenderCircle(Color.Cyan, mobjRAA)
            DrawingHelpers.EndLineDrawing()

            Msg = BuildMsg()
            ' Left alignment is set again on every pass because DrawPointInfo leaves the
            ' formatting at Bottom and Right from the previous frame.
            Fonts.SetFontFormatting(DX.Direct3D.DrawTextFormat.Left)
            Graphics.SetDrawColor(Color.Yellow)
            DrawingHelpers.DrawText("Default", Msg, mobjForm.ClientRectangle)

            DrawPointInfo()

            Graphics.EndScene(True, DX.Direct3D.Filter.None, -1)

            Windows.Forms.Application.DoEvents()
            Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
        End While

        DoCleanUp()
    End Sub

    Public Function GetName() As String Implements IExample.GetName
        Return "Rotate Around Axis"
    End Function

    Public Function GetImage() As Image Implements IExample.GetImage
        Return New Bitmap(Me.GetType(), "RotateAroundAxis.png")
    End Function

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates code that uses the GenerateEllipsePoints and RotateAroundAxis methods."
    End Function

#End Region
#Region " Private Methods "
    
    Private Function BuildMsg() As String
        Dim Ret As String

        Ret = "Left mouse button sets position" & vbNewLine
        Ret += "RIght mouse button sets axis" & vbNewLine
        Ret += "Middle mouse button sets the rotation" & vbNewLine

        Ret += "Rotation: " & Rotation.ToString & vbNewLine
        ' Both angle readouts depend only on the x and y of the position and the axis, not on the
        ' Rotation field.
        Ret += "GetRotation (Radians): " & MathHelpers2.GetRotationInRadians(mobjPosition.X, mobjPosition.Y, mobjAxis.X, mobjAxis.Y) & vbNewLine
        Ret += "GetRotation (Degrees): " & MathHelpers2.GetRotationInDegrees(mobjPosition.X, mobjPosition.Y, mobjAxis.X, mobjAxis.Y)

        Return Ret
    End Function

    Private Sub DrawPointInfo()
        Dim Info As String

        'Draw x,y info for position 
        Info = "Position: " & mobjPosition.X.ToString & ", " & mobjPosition.Y.ToString
        Fonts.SetFontFormatting(DX.Direct3D.DrawTextFormat.Bottom Or DX.Direct3D.DrawTextFormat.Left)
        Graphics.SetDrawColor(Color.Orange)
        DrawingHelpers.DrawText("Default", Info, mobjForm.ClientRectangle)

        Info = "Axis: " & mobjAxis.X.ToString & ", " & mobjAxis.Y.ToString
        Fonts.SetFontFormatting(DX.Direct3D.DrawTextFormat.Bottom Or DX.Direct3D.DrawTextFormat.Center)
        Graphics.SetDrawColor(Color.Red)
        DrawingHelpers.DrawText("Default", Info, mobjForm.ClientRectangle)

        ' Only the rotated point is shown to one decimal, since the rotation yields fractional
        ' values while position and axis come from whole mouse pixels.
        Info = "Rotated Point: " & mobjRAA.X.ToString("0.#") & ", " & mobjRAA.Y.ToString("0.#")
        Fonts.SetFontFormatting(DX.Direct3D.DrawTextFormat.Bottom Or DX.Direct3D.DrawTextFormat.Right)
        Graphics.SetDrawColor(Color.Cyan)
        DrawingHelpers.DrawText("Default", Info, mobjForm.ClientRectangle)
    End Sub

    ''' <summary>
    ''' Draws a square reaching 10 pixels either side of Pos in x and y; z is ignored.
    ''' </summary>
    Private Sub RenderCircle(ByVal Color As Color, ByVal Pos As DX.Vector3)
        DrawingHelpers.DrawRectangle(Pos.X - 10, Pos.Y - 10, Pos.X + 10, Pos.Y + 10, Color)
    End Sub

    Protected Overrides Sub DoCleanUp()
        RemoveHandler mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        RemoveHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        ' Resets the font formatting so the Bottom and Right alignment left by DrawPointInfo does
        ' not persist after this example.
        Fonts.SetFontFormatting(DX.Direct3D.DrawTextFormat.NoClip)

        MyBase.DoCleanUp()
    End Sub
    
    ''' <summary>
    ''' Starts the first scene, which Run's loop draws into before it ends it.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DX.Direct3D.DepthFormat = DX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown
        Lights.EnableLighting(False)
        Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
    End Sub

    ''' <summary>
    ''' Dragging with the left button moves the position, with the right button the axis; the middle
    ''' button sets the rotation from the mouse's x, one degree a pixel. The rotated point is the
    ''' position turned about the axis by the rotation.
    ''' </summary>
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A drag with more than one button held matches none of the single-button cases, so
        ' nothing moves, though the rotated point is still recomputed.
        Select Case e.Button
            Case MouseButtons.Left
                mobjPosition = New DX.Vector3(e.X, e.Y, 0)
            Case MouseButtons.Right
                mobjAxis = New DX.Vector3(e.X, e.Y, 0)
            Case MouseButtons.Middle
                ' In Visual Basic, Mod keeps the sign of e.X: x = 400 gives 40 degrees, and a drag
                ' past the left edge at x = -20 gives -20.
                Rotation = e.X Mod 360
        End Select
        ' Runs on every mouse move, even with no button down; the angle is passed as a z component
        ' in radians, so 40 degrees becomes about 0.698, a turn within the screen plane.
        mobjRAA = MathHelpers.RotateAroundAxis(mobjAxis, mobjPosition, New DX.Vector3(0, 0, DX.Direct3D.Geometry.DegreeToRadian(Rotation)))
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                mobjForm.Close()

        End Select
    End Sub
#End Region

End Class
