' Simulates a rope of linked joints drawn in 2D, pulled by gravity, held to its segment lengths
' and stopped by box obstacles. DoInit builds the joints, the floor box and a timer whose
' callbacks do the physics: ApplyGravity and UpdateRope on an interval of a sixtieth of the timer
' frequency, RelaxRope on a fifteenth. Each frame, Run pins the selected joint to the mouse, lets
' the timer fire whatever is due, and then draws. Every Position assignment raises
' BeforePositionChanged, and JointPositionChanged uses it to clip moves against the boxes. DoInit
' must run before the loop, and DoCleanUp after it to detach the handlers.
Imports System.ComponentModel
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTools
Imports DXTTesterExt

Partial Public Class Rope
    Inherits BaseExample
    Implements IExample

#Region "Local Structures and Sub-Classes"

    ''' <summary>
    ''' Inherits CancelEventArgs, so a handler can veto a move by setting Cancel or redirect it by
    ''' rewriting NewValue.
    ''' </summary>
    Public Class VectorChangeEventArgs
        Inherits CancelEventArgs

        Public CurrentValue As Vector3
        Public NewValue As Vector3

        Public Sub New(ByVal CurrentValue As Vector3, ByVal NewValue As Vector3)
            Me.CurrentValue = CurrentValue
            Me.NewValue = NewValue
        End Sub
    End Class
    ''' <summary>
    ''' A node in a doubly linked chain. The list in Rope holds the same joints in chain order, so
    ''' index i links to i-1 and i+1.
    ''' </summary>
    Public Class Joint
        Public Delegate Sub BeforePositionChangedEventHandler(ByVal Sender As Object, ByVal e As VectorChangeEventArgs)
        Public Event BeforePositionChanged As BeforePositionChangedEventHandler

        Private mobjPosition As Vector3
        Public Velocity As Vector3
        Public RelaxSpeed As Single = 1.0F
        Public Weight As Single = 1.0F
        Public NextJoint As Joint
        Public PrevJoint As Joint

        ''' <summary>
        ''' The setter stores e.NewValue and not the incoming value, so whatever a handler writes
        ''' there becomes the new position. Exceptions from handlers are swallowed, and the move
        ''' still applies unless Cancel was set.
        ''' </summary>
        Public Property Position() As Vector3
            Get
                Return mobjPosition
            End Get
            Set(ByVal value As Vector3)
                Dim e As VectorChangeEventArgs = New VectorChangeEventArgs(mobjPosition, value)
                Try
                    RaiseEvent BeforePositionChanged(Me, e)
                Catch
                End Try
                If Not e.Cancel Then
                    mobjPosition = e.NewValue
                End If
                e = Nothing
            End Set
        End Property

        Public Sub New()
        End Sub
        ''' <summary>
        ''' The constructors write the backing field directly, so an initial position never raises
        ''' BeforePositionChanged or gets clipped by boxes.
        ''' </summary>
        Public Sub New(ByVal Pos As Vector3, ByVal PrevJoint As Joint, ByVal NextJoint As Joint)
            mobjPosition = Pos
            Me.NextJoint = NextJoint
            Me.PrevJoint = PrevJoint
        End Sub
        Public Sub New(ByVal Pos As Vector3)
            mobjPosition = Pos
        End Sub
    End Class

#End Region

#Region "Local Member Variables"

    Private mobjRope As List(Of Joint)
    Private mobjBoxes As List(Of RectangleF)
    Private mobjGravity As Vector3
    Private mobjTimer As lanlaFen.TimedEvents(Of String)
    Private mobjSelectedJoint As Joint
    Private mintTimerFreq As Long

    Private MaxLength As Single
    Private MinLength As Single
    Private NormalLength As Single

    Private MousePos As Point

#End Region

    Private Const JointCount As Integer = 8
    Private Const PhisicsKeepAway As Single = 0.1F

#Region "Event Handlers"

    ''' <summary>
    ''' The test uses the segment from the current position to the requested one, so a joint is
    ''' stopped at a box whichever way it is moved: by its velocity, the rope or the mouse.
    ''' </summary>
    Private Sub JointPositionChanged(ByVal Sender As Object, ByVal e As VectorChangeEventArgs)
        ' Sender is always the joint whose setter raised the event.
        Dim objJoint As Joint = CType(Sender, Joint)
        Dim X, Y As Single
        For Each Box In mobjBoxes
            ' Each box is tested against the segment from the old to the requested position. A
            ' fast joint therefore cannot tunnel through a thin box between ticks. X and Y receive
            ' the hit point.
            If Collision2D.LineRect(e.CurrentValue.X, e.CurrentValue.Y, e.NewValue.X, e.NewValue.Y, Box.Left, Box.Top, Box.Right, Box.Bottom, _
            X, Y, False) Then
                ' This is the angle between the hit point and the current position. The new
                ' position is placed PhisicsKeepAway units from the hit point along it, so the
                ' joint rests just short of the box rather than on its edge.
                Dim Rotation As Single = MathHelpers2.GetRotationInRadians(X, Y, e.CurrentValue.X, e.CurrentValue.Y)
                'adjust the current position to keep it away from the collision point
                MathHelpers2.Displacement(X, Y, PhisicsKeepAway, Rotation, e.NewValue.X, e.NewValue.Y)
                ' Zeroing the velocity stops gravity from driving the joint into the box again on
                ' the next UpdateRope.
                objJoint.Velocity = Vector3.Empty
            Else

            End If
        Next
    End Sub

#End Region

#Region "IExample Interface"

    Public Sub Run() Implements IExample.Run
        DoInit()
        While mobjForm.Created
            ' The selected joint is pinned to the mouse every frame, so it anchors the rope
            ' against gravity and RelaxRope; held there, it gathers no speed.
            mobjSelectedJoint.Velocity = Vector3.Empty
            mobjSelectedJoint.Position = New Vector3(MousePos.X, MousePos.Y, 0)
            ' Update fires the due interval callbacks, so all physics runs on this thread between
            ' frames, never during drawing.
            mobjTimer.Update()
            Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            DrawingHelpers.BeginLineDrawing()
            For Each Rect In mobjBoxes
                DrawingHelpers.DrawRectangle(Rect, Color.Red)
            Next

            ' The chain is drawn by following NextJoint from the first list element; the last
            ' joint has no NextJoint, which ends the loop.
            Dim CurrentJoint As Joint = mobjRope(0)
            Do
                If CurrentJoint Is mobjSelectedJoint Then
                    DrawingHelpers.DrawRectangle(CurrentJoint.Position.X - 5.0F, CurrentJoint.Position.Y - 5.0F, CurrentJoint.Position.X + 5.0F, CurrentJoint.Position.Y + 5.0F, Color.Green)
                Else
                    DrawingHelpers.DrawRectangle(CurrentJoint.Position.X - 5.0F, CurrentJoint.Position.Y - 5.0F, CurrentJoint.Position.X + 5.0F, CurrentJoint.Position.Y + 5.0F, Color.LightBlue)
                End If
                If Not CurrentJoint.NextJoint Is Nothing Then
                    DrawingHelpers.DrawLine(CurrentJoint.Position.X, CurrentJoint.Position.Y, CurrentJoint.NextJoint.Position.X, CurrentJoint.NextJoint.Position.Y, Color.Yellow)

                End If

                CurrentJoint = CurrentJoint.NextJoint
                If CurrentJoint Is Nothing Then
                    Exit Do
                End If
            Loop
            DrawingHelpers.EndLineDrawing()
            DrawingHelpers.DrawText(("Press any key to exit..." & vbCrLf & "Use mouse to drag rope joints."), 10, 10)
            Try
                ' A failed present is ignored, and the loop simply draws the next frame.
                Graphics.EndScene(True, Filter.None, -1)
            Catch : End Try
            ' Pumps window messages so mouse and key handlers run. Closing the form clears Created
            ' and ends the loop.
            Application.DoEvents()
        End While
        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' Handlers are detached before the list is cleared, while the joints can still be reached
        ' through it.
        For Each Joint In mobjRope
            RemoveHandler Joint.BeforePositionChanged, AddressOf JointPositionChanged
        Next
        mobjRope.Clear()
        mobjRope = Nothing
        mobjBoxes.Clear()
        mobjBoxes = Nothing
        mobjTimer.Dispose()
        mobjTimer = Nothing
        mobjSelectedJoint = Nothing
        If Not mobjForm Is Nothing Then
            RemoveHandler mobjForm.MouseUp, AddressOf Form_MouseUp
            RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If
        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        ' The optional arguments are ignored; the base is always set up windowed, in hardware,
        ' with a 16-bit depth buffer.
        MyBase.DoInit(True, False, DepthFormat.D16)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.MouseUp, AddressOf Form_MouseUp
        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        Lights.EnableLighting(False)
        Graphics.SetCullMode(Cull.None)
        Graphics.SetFillMode(FillMode.WireFrame)
        mobjRope = New List(Of Joint)
        mobjBoxes = New List(Of RectangleF)

        mobjTimer = New lanlaFen.TimedEvents(Of String)
        mintTimerFreq = mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.Frequency)
        mobjTimer.AddInterval(mintTimerFreq / 60.0F, "UpdateRope", True, AddressOf UpdateRope)
        mobjTimer.AddInterval(mintTimerFreq / 60.0F, "ApplyGravity", True, AddressOf ApplyGravity)
        ' RelaxRope runs at a quarter of the gravity and update rate, so the rope can sag and
        ' stretch between corrections.
        mobjTimer.AddInterval(mintTimerFreq / 15.0F, "RelaxRope", True, AddressOf RelaxRope)

        For i = 0 To JointCount - 1
            ' Joints start 30 apart along X from 100, at a random Y between 100 and 200. For
            ' example, joint 3 starts at X 190.
            Dim J As New Joint(New Vector3(i * 30 + 100, Rnd() * 100 + 100, 0))
            J.Weight = 1
            ' The handler is attached before any later Position assignment, so every move after
            ' construction is box-checked.
            AddHandler J.BeforePositionChanged, AddressOf JointPositionChanged
            mobjRope.Add(J)
        Next
        ' Linking needs a second pass because NextJoint refers to a joint that does not exist
        ' until the first loop ends.
        For i = 0 To JointCount - 1
            If i > 0 Then mobjRope(i).PrevJoint = mobjRope(i - 1)
            If i < (JointCount - 1) Then mobjRope(i).NextJoint = mobjRope(i + 1)
        Next
        ' A floor strip 20 high, 50 above the bottom edge, reaching 10 past each side of the
        ' client area.
        mobjBoxes.Add(New RectangleF(-10, mobjForm.ClientSize.Height - 50, mobjForm.ClientSize.Width + 20, 20))
        mobjSelectedJoint = mobjRope(0)
        MousePos = New Point(CInt(mobjSelectedJoint.Position.X), CInt(mobjSelectedJoint.Position.Y))
        ' The joints start 30 apart; the rope may stretch to that and bunch to a third of it.
        NormalLength = 30
        MaxLength = NormalLength
        MinLength = NormalLength / 3
        mobjGravity = New Vector3(0, 0.1F, 0)
    End Sub

    Public Sub ApplyGravity()
        For Each Joint In mobjRope
            ' Gravity adds 0.1 to Y velocity per tick. After 60 ticks a free joint falls 6 units
            ' per tick, until a box or RelaxRope resets its motion.
            Joint.Velocity += mobjGravity
        Next
    End Sub

    Public Sub RelaxRope()
        ' Constraints spread outward from the selected joint in both directions. Each RestrictDist
        ' call moves only the joint farther from the selection, so the pinned joint is never
        ' pulled by the rope.
        Dim Index As Integer = mobjRope.IndexOf(mobjSelectedJoint)
        For i = Index To mobjRope.Count - 1
            ' For the last joint NextJoint is Nothing, and RestrictDist returns at once; the same
            ' holds for the first joint in the backward pass.
            RestrictDist(mobjRope(i), mobjRope(i).NextJoint, MaxLength, MinLength)
        Next
        For i = Index To 0 Step -1
            RestrictDist(mobjRope(i), mobjRope(i).PrevJoint, MaxLength, MinLength)
        Next
    End Sub

    Private Sub UpdateRope()
        For Each Joint In mobjRope
            ' Going through the Position setter lets JointPositionChanged clip each velocity step
            ' against the boxes.
            Joint.Position += Joint.Velocity
        Next
    End Sub

    ''' <summary>
    ''' Only RelativeJoint is moved, and the move goes through its setter, so the box check applies
    ''' here too.
    ''' </summary>
    Public Sub RestrictDist(ByVal SourceJoint As Joint, ByVal RelativeJoint As Joint, ByVal MaxDist As Single, ByVal MinDist As Single)
        If SourceJoint Is Nothing Then
            Exit Sub
        End If
        If RelativeJoint Is Nothing Then
            Exit Sub
        End If
        Dim AbsPos As Vector3 = SourceJoint.Position
        Dim RelPos As Vector3 = RelativeJoint.Position
        Dim DistVector As Vector3 = AbsPos - RelPos
        If DistVector.Length > MaxLength Then
            Dim Rotation As Single = MathHelpers2.GetRotationInDegrees(AbsPos.X, AbsPos.Y, RelPos.X, RelPos.Y)
            ' Too far apart: the relative joint is moved by the excess toward the source. With a
            ' distance of 40 and a maximum of 30, it moves 10 units and ends 30 away.
            MathHelpers2.Displacement(RelPos.X, RelPos.Y, DistVector.Length - MaxDist, Geometry.DegreeToRadian(Rotation + 180), RelPos.X, RelPos.Y)
            RelativeJoint.Position = RelPos
        ElseIf DistVector.Length < MinLength Then
            Dim Rotation As Single = MathHelpers2.GetRotationInDegrees(AbsPos.X, AbsPos.Y, RelPos.X, RelPos.Y)
            ' Too close: the relative joint is pushed away by the shortfall. With a distance of 6
            ' and a minimum of 10, it moves 4 units.
            MathHelpers2.Displacement(RelPos.X, RelPos.Y, MinDist - DistVector.Length, Geometry.DegreeToRadian(Rotation), RelPos.X, RelPos.Y)
            RelativeJoint.Position = RelPos
        End If
    End Sub

#End Region

#Region "Interface Implementation"

    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Dragging with the left button moves the selected joint.
        If e.Button = MouseButtons.Left Then MousePos = e.Location
    End Sub

    Private Sub Form_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The joint nearest the pointer becomes the selected one and is pinned there.
        Dim sngNearest As Single = Single.MaxValue
        For Each Joint In mobjRope
            ' Distances are measured in form pixels, the same space the joints are drawn in. The
            ' strict comparison keeps the first joint in list order on a tie.
            Dim sngDistance As Single = (Joint.Position - New Vector3(e.X, e.Y, 0)).Length
            If sngDistance < sngNearest Then
                sngNearest = sngDistance
                mobjSelectedJoint = Joint
            End If
        Next
        ' Updating MousePos here snaps the new selection to the pointer on the next frame.
        MousePos = e.Location
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Any key closes the form, which makes Run leave its loop and clean up.
        mobjForm.Close()
    End Sub
    Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates how to simulate a virtual rope."
    End Function

    Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return Nothing
    End Function

    Function GetName() As String Implements IExample.GetName
        Return "Rope"
    End Function

#End Region

End Class
