Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Partial Public Class Quaternions
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Angle in degrees, converted to radians for the rotation.
    ''' </summary>
    Private Rotation As Integer
    Private mobjPosition, mobjRAA, mobjAxis As Vector3

    ''' <summary>
    ''' Draws the position, the axis point and the position rotated about a line through the axis
    ''' point. The projection is rebuilt every frame from the current client rectangle, so resizing
    ''' the form is picked up.
    ''' </summary>
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim rotMat As Matrix
        Dim rotQ As Quaternion
        Dim msg As String

        'Init
        DoInit()

        'Loop
        Do While mobjForm.Created
            'Setup the scene
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            'Setup the ortho view
            DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)

            'Show the position
            rotMat = Matrix.Identity
            ' Markers are placed by translation only, so each vertex buffer appears at its own
            ' world position.
            rotMat.Multiply(Matrix.Translation(mobjPosition))
            DXTools.GraphicsHelpers.SetWorldMatrix(rotMat)
            DXTools.DrawingHelpers.DrawVertexBuffer("Pos")

            'Show the rotation axis
            rotMat = Matrix.Identity
            rotMat.Multiply(Matrix.Translation(mobjAxis))
            DXTools.GraphicsHelpers.SetWorldMatrix(rotMat)
            DXTools.DrawingHelpers.DrawVertexBuffer("Axis")

            'Rotate this thing
            rotMat = Matrix.Identity
            ' The order matters: make the point relative to the axis, rotate, then move back. For
            ' example, with axis (10,0,0), position (20,0,0) and 90 degrees, (10,0,0) turns to
            ' (0,10,0), which gives (10,10,0).
            rotMat.Multiply(Matrix.Translation(Vector3.Subtract(mobjPosition, mobjAxis)))
            ' Yaw and pitch are zero, so only roll turns. Roll is about Z, so the axis line is
            ' always parallel to Z.
            rotQ = Quaternion.RotationYawPitchRoll(0, 0, Geometry.DegreeToRadian(Rotation))
            rotMat.Multiply(Matrix.RotationQuaternion(rotQ))
            rotMat.Multiply(Matrix.Translation(mobjAxis))
            DXTools.GraphicsHelpers.SetWorldMatrix(rotMat)
            DXTools.DrawingHelpers.DrawVertexBuffer("Rotation")

            'Show other stuff
            msg = "Left mouse button sets position" & vbCrLf
            msg &= "Right mouse button sets axis" & vbCrLf
            msg &= "Middle mouse button sets the rotation" & vbCrLf
            msg &= "Rotation: " & Rotation.ToString() & vbCrLf
            DXTools.DrawingHelpers.DrawText(msg, 10, 10, Color.Yellow)

            'Show the actual values
            msg = "Position: " & mobjPosition.X.ToString() & ", " & mobjPosition.Y.ToString()
            ' Labels sit 20 pixels above the bottom edge: at the left, at the centre less 60, and
            ' at the right less 200.
            DXTools.DrawingHelpers.DrawText(msg, 0, mobjForm.ClientSize.Height - 20, Color.Orange)
            msg = "Axis: " & mobjAxis.X.ToString() & ", " & mobjAxis.Y.ToString()
            DXTools.DrawingHelpers.DrawText(msg, mobjForm.ClientSize.Width / 2 - 60, mobjForm.ClientSize.Height - 20, Color.Red)
            Dim objRotated As Vector3 = Vector3.TransformCoordinate(New Vector3(0, 0, 0), rotMat)
            msg = "Rotated Point: " & objRotated.X.ToString("0.#") & ", " & objRotated.Y.ToString("0.#")
            DXTools.DrawingHelpers.DrawText(msg, mobjForm.ClientSize.Width - 200, mobjForm.ClientSize.Height - 20, Color.Cyan)

            'Render
            DXTools.Graphics.EndScene(True, Filter.None, -1)

            'Process events
            Application.DoEvents()
        Loop

        'Cleanup
        DoCleanUp()
    End Sub

#Region "Init and cleanup"
    ''' <summary>
    ''' Only the MouseMove handler is detached here, before the base cleanup runs.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        'Remove
        RemoveHandler mobjForm.MouseMove, AddressOf Form_MouseMove
        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Builds the three markers: "Pos" orange, "Axis" red and "Rotation" cyan, the colours their labels are drawn in.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.MouseMove, AddressOf Form_MouseMove

        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)
        AddMarker("Pos", Color.Orange)
        AddMarker("Axis", Color.Red)
        AddMarker("Rotation", Color.Cyan)
    End Sub

    ' A 10 pixel square round the origin.
    Private Sub AddMarker(ByVal Name As String, ByVal C As Color)
        Dim intColor As Integer = C.ToArgb
        Dim Verts() As CustomVertex.PositionColored = {New CustomVertex.PositionColored(-5, -5, 1, intColor), New CustomVertex.PositionColored(5, -5, 1, intColor), _
            New CustomVertex.PositionColored(5, 5, 1, intColor), New CustomVertex.PositionColored(-5, 5, 1, intColor)}
        DXTools.VertexBuffers.CreateVertexBuffer(Name, GetType(CustomVertex.PositionColored), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
    End Sub
#End Region

    ''' <summary>
    ''' Dragging with the left button moves the position, with the right button the axis; the middle
    ''' button sets the rotation from the mouse's x, one degree a pixel.
    ''' </summary>
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Select Case e.Button
            Case MouseButtons.Left
                mobjPosition = New Vector3(e.X, e.Y, 0)
            Case MouseButtons.Right
                mobjAxis = New Vector3(e.X, e.Y, 0)
            Case MouseButtons.Middle
                Rotation = e.X Mod 360
        End Select
    End Sub

    ''' <summary>
    ''' Get the description
    ''' </summary>
    ''' <returns>The description of this example</returns>
    ''' <remarks></remarks>
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates code that uses a Quaternion to rotate a point around an axis."
    End Function

    ''' <summary>
    ''' Get the example image
    ''' </summary>
    ''' <returns>The image for this examples</returns>
    ''' <remarks></remarks>
    Public Function GetImage() As Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "RotateAroundAxis.png")
    End Function

    ''' <summary>
    ''' Get the name of this example
    ''' </summary>
    ''' <returns>The name</returns>
    ''' <remarks></remarks>
    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Quaternions"
    End Function

End Class
