' Moves a small square around the window in 2D, steered by keyboard and mouse read through
' DirectInput. Pos, Direction and Speed are shared by Run and GetInput. Run bounds the position
' and the mouse marker to the client area, then draws the object, a point Speed units ahead along
' Direction, the line between them and the mouse marker. Input is polled on its own timer,
' separate from rendering, and GetInput changes the same fields the next frame draws. DoCleanUp
' releases mouse and keyboard before the base cleanup.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput
Imports DXTools

Public Class Movement2D
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Direction is in degrees and is converted to radians at each Displacement call. Speed is the
    ''' step length per input poll and starts at 10.
    ''' </summary>
    Dim Pos As Vector3, Direction As Single, Speed As Single = 10

    Dim mxx As Single, mxy As Single

#Region " BaseExample class implementation implementations "

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim lngTime As Long
        Dim DAM As Vector3

        DoInit(True, False, DepthFormat.D16)

        Do While mobjForm.Created

            ' The object and the mouse marker go through RestrictValue with bounds 0 and client
            ' size minus 1; for a 640-wide client area the upper x bound is 639.
            Pos.X = RestrictValue(Pos.X, 0, mobjForm.ClientSize.Width - 1)
            Pos.Y = RestrictValue(Pos.Y, 0, mobjForm.ClientSize.Height - 1)

            mxx = RestrictValue(mxx, 0, mobjForm.ClientSize.Width - 1)
            mxy = RestrictValue(mxy, 0, mobjForm.ClientSize.Height - 1)

            ' Writes the bounded marker position back before drawing.
            SetMousePosition(mxx, mxy)

            BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            ' Recomputed from the current client rectangle each frame, so a resized window is used
            ' from the next frame on.
            SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            BeginLineDrawing()

            'Draw our object
            DrawRectangle(Pos.X - 4, Pos.Y - 4, Pos.X + 4, Pos.Y + 4, Color.Green)


            ' This is the same call GetInput uses for a forward step, with DAM as output instead
            ' of Pos. The yellow square therefore marks where the next forward step lands.
            Displacement(Pos.X, Pos.Y, Speed, Geometry.DegreeToRadian(Direction), DAM.X, DAM.Y)
            DrawRectangle(DAM.X - 2, DAM.Y - 2, DAM.X + 2, DAM.Y + 2, Color.Yellow)
            DrawLine(Pos.X, Pos.Y, DAM.X, DAM.Y, Color.Red)

            DrawRectangle(mxx - 2, mxy - 2, mxx + 2, mxy + 2, Color.Cyan)

            EndLineDrawing()

            DrawText("Arrow keys and mouse buttons drag moves.  press escape to exit...", 50, 50)

            EndScene(True, Filter.None, -1)

            ' Now.Ticks is in 100 ns units, so 500000 is 50 ms. Input is read about 20 times a
            ' second however fast frames draw, and each held key acts once per poll.
            If Now.Ticks > lngTime + 500000 Then
                GetInput()
                lngTime = Now.Ticks
            End If

            Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

#End Region

#Region " Class level methods "

    ''' <summary>
    ''' The mouse and keyboard are read through DirectInput, shared with Windows; the object and the
    ''' mouse marker start in the middle of the window.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"

        InitMouse("Mouse", True)
        SetMouseCooperativeLevel(mobjForm, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
        AcquireMouse()

        InitKeyboard("KB", True)
        SetKBCooperativeLevel(mobjForm, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
        AcquireKeyboard()

        ' Integer division halves the client size, so 640 by 480 gives (320, 240); the mouse
        ' marker starts at the same point.
        Pos = New Vector3(mobjForm.ClientSize.Width \ 2, mobjForm.ClientSize.Height \ 2, 0)
        mxx = Pos.X
        mxy = Pos.Y
        SetMousePosition(mxx, mxy)
    End Sub

    Protected Overrides Sub DoCleanUp()
        ShutDownMouse()
        ShutDownKeyboard()
        MyBase.DoCleanUp()
    End Sub

    Private Sub GetInput()

        Dim MM As Single

        'Update Mouse
        GetMousePosition(mxx, mxy, MM)
        ' The third value read with the mouse position is added to Speed, changing the step length
        ' for every later move.
        Speed += MM

        ' Button 0 takes priority over button 1. Both set Direction to the angle toward the mouse
        ' marker plus 10 degrees; button 0 then steps Speed along it and button 1 steps back by
        ' Speed.
        If IsMouseKeyPressed(0) Then
            Direction = GetRotationInDegrees(Pos.X, Pos.Y, mxx, mxy) + 10
            Displacement(Pos.X, Pos.Y, Speed, Geometry.DegreeToRadian(Direction), Pos.X, Pos.Y)
        ElseIf IsMouseKeyPressed(1) Then
            Direction = GetRotationInDegrees(Pos.X, Pos.Y, mxx, mxy) + 10
            Displacement(Pos.X, Pos.Y, -Speed, Geometry.DegreeToRadian(Direction), Pos.X, Pos.Y)
        End If

        Dim KiA() As Key
        GetPressedKBKeys(KiA)
        ' All keys held at once apply in the same poll, in the order returned; W and E together
        ' step forward and then turn 10 degrees.
        For Each Key As Key In KiA
            Select Case Key
                Case Key.UpArrow, Key.W
                    Displacement(Pos.X, Pos.Y, Speed, Geometry.DegreeToRadian(Direction), Pos.X, Pos.Y)
                Case Key.DownArrow, Key.S
                    Displacement(Pos.X, Pos.Y, -Speed, Geometry.DegreeToRadian(Direction), Pos.X, Pos.Y)
                Case Key.A
                    ' A and D step sideways at Direction minus or plus 90 degrees without changing
                    ' Direction.
                    Displacement(Pos.X, Pos.Y, Speed, Geometry.DegreeToRadian(Direction - 90), Pos.X, Pos.Y)
                Case Key.D
                    Displacement(Pos.X, Pos.Y, Speed, Geometry.DegreeToRadian(Direction + 90), Pos.X, Pos.Y)
                Case Key.LeftArrow, Key.Q
                    ' Turning is 10 degrees per poll, so at about 20 polls a second a held key
                    ' turns about 200 degrees a second. Direction is never wrapped to a range.
                    Direction -= 10
                Case Key.RightArrow, Key.E
                    Direction += 10
                Case Key.Escape
                    mobjForm.Close()
            End Select
        Next
    End Sub

#End Region

#Region " IExample implementation "

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates basic 2D top down movement."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "2D Movement"
    End Function
#End Region

End Class
