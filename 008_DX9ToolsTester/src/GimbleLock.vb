' Spins a textured box with Euler angles so that gimbal lock can be watched. Run owns the frame
' loop. On each pass SetupRotation advances one angle by a degree on a timer, BuildEruler turns
' the three angles into a matrix, DrawBox draws the faces, and the angles are printed. DoInit must
' run first, because it creates the "VB" buffer from BuildBoxVerts, the "CBX" texture and the
' camera that the loop uses. DoCleanUp follows once a click or key press closes the form.
' mobjRotation carries the angles from the rotation steps to the matrix build and the text.
Imports System.Math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class GimbleLock
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Euler angles in degrees, each kept in 0 to 359 by SetupRotation, and read by BuildEruler,
    ''' BuildQuaderminion and the on-screen text.
    ''' </summary>
    Private mobjRotation As Vector3

#Region " Methods "
    ''' <summary>
    ''' Advances the angle chosen by rWhat (0 = X, 1 = Y, 2 = Z) by one degree, at most once per
    ''' 166666 ticks (about 16.7 ms, so near 60 degrees a second). Both arguments are ByRef so that
    ''' the caller's counters carry the phase between frames. After 90 steps rWhat moves to the next
    ''' axis and Count resets, and after Z it goes back to X. For example, rWhat = 0, Count = 89, X
    ''' = 89 becomes X = 90, rWhat = 1, Count = 0.
    ''' </summary>
    Private Sub SetupRotation(ByRef rWhat As Integer, ByRef Count As Integer)
        ' Static, so the time of the last step survives between calls. It starts at 0, so the
        ' first call always steps.
        Static lngTime As Long

        If Now.Ticks > lngTime + 166666L Then
            Select Case rWhat
                Case 0 'X
                    Count += 1
                    mobjRotation.X += 1

                    ' Steps are whole degrees, so the Single reaches exactly 360 and wraps. Four
                    ' 90-degree phases bring each axis back to 0.
                    If mobjRotation.X = 360 Then mobjRotation.X = 0
                    If Count = 90 Then
                        rWhat += 1
                        Count = 0
                    End If
                Case 1 'Y
                    Count += 1
                    mobjRotation.Y += 1

                    If mobjRotation.Y = 360 Then mobjRotation.Y = 0
                    If Count = 90 Then
                        rWhat += 1
                        Count = 0
                    End If
                Case 2 'Z
                    Count += 1
                    mobjRotation.Z += 1

                    If mobjRotation.Z = 360 Then mobjRotation.Z = 0
                    If Count = 90 Then
                        rWhat = 0
                        Count = 0
                    End If
            End Select

            ' Stamped only after a step, so the frames in between leave the angles alone.
            lngTime = Now.Ticks
        End If
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Loops while the form exists. Form_Click or Form_KeyDown closes it, which ends the loop, and
    ''' DoCleanUp then detaches the handlers. Each frame advances an angle, sets the projection,
    ''' builds the world matrix, draws the box and the text, and ends the scene. DoEvents then lets
    ''' the form handle input.
    ''' </summary>
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim MyWorld As Matrix
        ' Starts on X with no steps taken. SetupRotation updates both through ByRef.
        Dim MyRotWhat As Integer = 0
        Dim MyRotCount As Integer = 0

        Me.DoInit()

        Do While mobjForm.Created
            Me.SetupRotation(MyRotWhat, MyRotCount)

            DXTools.Graphics.BeginScene(True, , "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            DXTools.GraphicsHelpers.SetProjectionMatrix(Me.mobjForm.ClientRectangle, 0, 10000)

            ' Matrix.Multiply post-multiplies, so with Direct3D's row vectors the box is first
            ' scaled from its unit size to 128 units a side and then turned by the Euler matrix.
            MyWorld = Matrix.Identity
            MyWorld.Multiply(Matrix.Scaling(128, 128, 128))
            MyWorld.Multiply(Me.BuildEruler)

            DXTools.GraphicsHelpers.SetWorldMatrix(MyWorld)

            Me.DrawBox(MyWorld)

            DXTools.DrawingHelpers.DrawText("Click or press any key to exit..." & _
                                                    vbNewLine & "Rotation: " & _
                                                    mobjRotation.X.ToString & ", " & _
                                                    mobjRotation.Y.ToString & ", " & _
                                                    mobjRotation.Z.ToString, 50, 50)

            DXTools.Graphics.EndScene(True)
            Application.DoEvents()
        Loop

        Me.DoCleanUp()
    End Sub

    ''' <summary>
    ''' Composes Rx · Ry · Rz from the degree angles, so a vertex turns about X first, then Y, then
    ''' Z. When Y is 90, the Y turn carries the X axis onto Z, so the X and Z angles spin the box
    ''' about the same axis and one degree of freedom is lost.
    ''' </summary>
    Private Function BuildEruler() As Matrix
        Dim MyMatrix As Matrix = Matrix.Identity

        MyMatrix.Multiply(Matrix.RotationX(Geometry.DegreeToRadian(Me.mobjRotation.X)))
        MyMatrix.Multiply(Matrix.RotationY(Geometry.DegreeToRadian(Me.mobjRotation.Y)))
        MyMatrix.Multiply(Matrix.RotationZ(Geometry.DegreeToRadian(Me.mobjRotation.Z)))

        Return MyMatrix
    End Function

    ''' <summary>
    ''' Makes one Quaternion per axis, with the axis as X, Y, Z and the angle in radians as W. It
    ''' then multiplies their rotation matrices in the same X, Y, Z order as BuildEruler.
    ''' </summary>
    Private Function BuildQuaderminion() As Matrix
        Dim MyXQuat As New Quaternion(1, 0, 0, Geometry.DegreeToRadian(Me.mobjRotation.X))
        Dim MyYQuat As New Quaternion(0, 1, 0, Geometry.DegreeToRadian(Me.mobjRotation.Y))
        Dim MyZQuat As New Quaternion(0, 0, 1, Geometry.DegreeToRadian(Me.mobjRotation.Z))
        Dim MyMatrix As Matrix

        MyMatrix = Matrix.Identity

        MyMatrix.Multiply(Matrix.RotationQuaternion(MyXQuat))
        MyMatrix.Multiply(Matrix.RotationQuaternion(MyYQuat))
        MyMatrix.Multiply(Matrix.RotationQuaternion(MyZQuat))

        Return MyMatrix
    End Function

    ''' <summary>
    ''' Draws the 36-vertex "VB" buffer one face at a time. Each pass sets two triangles starting at
    ''' face × 6 (face 3 starts at vertex 18) and draws with the "CBX" texture, so every face shows
    ''' that image.
    ''' </summary>
    Private Sub DrawBox(ByVal WorldMatrix As Matrix)
        Dim MyVertBuff As DXTools.VertexBuffer = DXTools.VertexBuffers.ReturnVertexBuffer("VB")

        For MyCount As Integer = 0 To 5
            MyVertBuff.PrimitiveCount = 2
            MyVertBuff.StartVertex = MyCount * 6
            DXTools.DrawingHelpers.DrawVertexBuffer("VB", "CBX", 0)
        Next
    End Sub
#End Region

#Region " Overrides "
    ''' <summary>
    ''' Detaches the two handlers added in DoInit before the base cleanup. The Nothing check covers
    ''' a form reference that was never set.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        If Me.mobjForm IsNot Nothing Then
            RemoveHandler Me.mobjForm.Click, AddressOf Me.Form_Click
            RemoveHandler Me.mobjForm.KeyDown, AddressOf Me.Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub

    ''' <summary>
    ''' The base setup comes first, since the form and device it provides are used by each step that
    ''' follows.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit()

        Me.mobjForm.Text = Me.GetName & " Example"
        AddHandler Me.mobjForm.Click, AddressOf Me.Form_Click
        AddHandler Me.mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        ' PositionTextured vertices carry no normals, so with lighting off the faces show their
        ' texture unshaded.
        DXTools.Lights.EnableLighting(False)

        ' No culling, so each face is drawn whichever way its triangles wind after rotation.
        DXTools.Graphics.SetCullMode(Cull.None)
        DXTools.Viewports.GetCurrentViewport.BackgroundColor = Color.Orange

        Dim MyVertices As CustomVertex.PositionTextured() = Me.BuildBoxVerts()

        ' The element type taken from the first vertex gives the buffer its vertex format.
        DXTools.VertexBuffers.CreateVertexBuffer("VB", MyVertices(0).GetType, MyVertices, Usage.None, Pool.Managed)

        DXTools.Textures.AddTexture("CBX", Me.LoadResourceImage("Back.png", "DX9Tools_Tester."))

        ' Camera 100 units back on -Z, looking at the origin with Y up, with a 90-degree field of
        ' view and depth from 1 to 1000.
        DXTools.Cameras.AddCamera("Cam", 0, 0, -100, 0, 0, 0, 0, 1, 0, CSng(PI / 2), 1, 1000)

        ' GenerateTextures reads the current device, so it has to follow the base DoInit.
        Me.GenerateTextures()
    End Sub

    ''' <summary>
    ''' Builds one square face from two triangles, then adds three more copies of it, each a further
    ''' quarter turn about Y, and the top and bottom: the first face a quarter turn either way about
    ''' X. Six faces, 36 vertices.
    ''' </summary>
    Private Function BuildBoxVerts() As CustomVertex.PositionTextured()
        Dim MyPoly As New List(Of CustomVertex.PositionTextured)
        ' Front face at z = -0.5, made of two triangles, (-0.5,-0.5), (0.5,-0.5), (0.5,0.5) and
        ' (0.5,0.5), (-0.5,0.5), (-0.5,-0.5), with texture corners 0 and 1 matching the positions.
        Dim MyVerts As CustomVertex.PositionTextured() = New CustomVertex.PositionTextured(5) {New CustomVertex.PositionTextured(-0.5, -0.5, -0.5, 0, 0), _
                New CustomVertex.PositionTextured(0.5, -0.5, -0.5, 1, 0), _
                New CustomVertex.PositionTextured(0.5, 0.5, -0.5, 1, 1), _
                New CustomVertex.PositionTextured(0.5, 0.5, -0.5, 1, 1), _
                New CustomVertex.PositionTextured(-0.5, 0.5, -0.5, 0, 1), _
                New CustomVertex.PositionTextured(-0.5, -0.5, -0.5, 0, 0)}
        Dim MyStep As Single = CSng(PI / 2)
        Dim TempVect As Vector3

        MyPoly.AddRange(MyVerts)

        ' MyVerts is turned in place, so each pass adds a further quarter turn to the last one and
        ' the copies sit at 90, 180 and 270 degrees about Y.
        For qCount As Integer = 0 To 2
            ' Indexed, so the array's own vertices turn rather than copies of them.
            For I As Integer = 0 To MyVerts.Length - 1
                TempVect = New Vector3
                MyVerts(I).Position = DXTools.MathHelpers.RotateAroundAxis(TempVect, MyVerts(I).Position, New Vector3(0, MyStep, 0), False)
            Next

            MyPoly.AddRange(MyVerts)
        Next

        ' The top and bottom start again from MyPoly's first six entries, which are the untouched
        ' front face, so the Y turns above don't carry over.
        For Each XStep As Single In New Single() {MyStep, -MyStep}
            For I As Integer = 0 To MyVerts.Length - 1
                ' Copying the whole vertex first keeps its texture coordinates; only Position is
                ' replaced by the turned one.
                MyVerts(I) = MyPoly(I)
                MyVerts(I).Position = DXTools.MathHelpers.RotateAroundAxis(New Vector3, MyPoly(I).Position, New Vector3(XStep, 0, 0), False)
            Next

            MyPoly.AddRange(MyVerts)
        Next

        Return MyPoly.ToArray
    End Function

    ''' <summary>
    ''' Paints the digits 0 to 5 in white on a blue 256 × 256 bitmap and stores a Managed texture
    ''' for each under the keys "0" to "5".
    ''' </summary>
    Private Sub GenerateTextures()
        Dim qCount As Integer
        Dim MyDev As Device = DXTools.Graphics.GetCurrentD3DDevice
        Dim MyBMP As New System.Drawing.Bitmap(256, 256, Imaging.PixelFormat.Format32bppArgb)
        Dim MyGfx As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(MyBMP)
        Dim MyFont As New System.Drawing.Font("Arial", 64, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Pixel)
        Dim MyPos As System.Drawing.PointF
        Dim MySize As System.Drawing.SizeF
        Dim MyBMPTex As Texture
        Dim MyOffset As Integer

        ' The gray clear happens only once. The blue fill starts at 16,16 and runs to the far
        ' edges, so a 16-pixel gray strip stays along the top and left.
        MyGfx.Clear(Drawing.Color.Gray)
        MyOffset = 16

        For qCount = 0 To 5
            MySize = MyGfx.MeasureString(qCount.ToString, MyFont)
            MyPos = New Drawing.PointF((MyBMP.Width / 2.0F) - (MySize.Width / 20.0F), (MyBMP.Height / 2.0F) - (MySize.Height / 20.0F))

            ' Refilled on every pass, so the previous digit is painted over before the next one is
            ' drawn.
            MyGfx.FillRectangle(Brushes.Blue, MyOffset, MyOffset, MyBMP.Width - MyOffset, MyBMP.Height - MyOffset)
            MyGfx.DrawString(qCount.ToString, MyFont, Brushes.White, MyPos)

            MyBMPTex = New Texture(MyDev, MyBMP, 0, Pool.Managed)
            DXTools.Textures.AddTexture(qCount.ToString, MyBMPTex)
        Next

        ' The GDI+ drawing objects are released once all six textures exist.
        MyGfx.Dispose()
        MyGfx = Nothing
        MyBMP.Dispose()
        MyBMP = Nothing
        MyDev = Nothing
    End Sub
#End Region

#Region " Events "
    ''' <summary>
    ''' Closing the form makes mobjForm.Created false, which ends Run's loop.
    ''' </summary>
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.mobjForm.Close()
    End Sub

    ''' <summary>
    ''' Any key closes the form, whatever KeyCode it carries.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.mobjForm.Close()
    End Sub
#End Region

#Region " IExample Methods "
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates Eruler Gimple lock and  how to prevent them using Quaderminions."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        ' No preview image is supplied.
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Gimble Lock"
    End Function
#End Region

End Class
