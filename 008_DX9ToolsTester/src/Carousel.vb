Imports Microsoft
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput

Imports DXTTesterExt
Imports DX9Tools

''' <summary>
''' Carousel selection widget. Items sit evenly spaced on a ring around the Y axis, and the
''' arrow keys change which item is current.
''' </summary>
Public Class Carousel
    Inherits BaseExample
    Implements IExample

    Private mobjPosition As Vector3
    Private mintCurrentItem As Int32
    Private mobjRotateLeftRect As RectangleF
    Private mobjRotateRightRect As RectangleF
    Private mobjSelectionRect As RectangleF
    Private mobjItems As List(Of String)
    Private mstrMessage As String = String.Empty
    Private mblnIsRotating As Boolean = False
    Private msngRotation As Single
    Private msngRadius As Single = 50
    Private mobjItemSize As SizeF
    Private msngRotationDirection As Single
    ''' <summary>
    ''' Replaces the whole message each call, always putting the exit hint first, followed by
    ''' Text on a new line.
    ''' </summary>
    Private Sub SetMessage(ByVal Text As String)
        mstrMessage = "Click or press any key to exit..." & ControlChars.CrLf
        mstrMessage &= Text

    End Sub 'SetMessage
    ''' <summary>
    ''' Items are released and form handlers detached before the base cleanup, so no key press
    ''' can touch the list after this point.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        mobjItems.Clear()
        mobjItems = Nothing

        If (mobjForm IsNot Nothing) Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub
    Private msng As Single
    ''' <summary>
    ''' The items are the names of the textures loaded here, each drawn on the "VB" quad of
    ''' mobjItemSize. The camera looks at the ring from the front; the selection rectangle marks
    ''' the front place and the two arrow rectangles sit left and right of it.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        mobjItems = New List(Of String)
        For Each strName As String In New String() {"CBX", "Back", "Dirt", "Bluespotlite", "CALNOTIX", "Turkey"}
            DXTools.Textures.AddTexture(strName, LoadResourceImage(strName & ".png", "DX9Tools_Tester."))
            mobjItems.Add(strName)
        Next
        mintCurrentItem = 0

        ' A square item centred on its own origin, textured over its whole face.
        mobjItemSize = New SizeF(30, 30)
        Dim W As Single = mobjItemSize.Width / 2, H As Single = mobjItemSize.Height / 2
        Dim Verts() As CustomVertex.PositionTextured = {New CustomVertex.PositionTextured(-W, H, 0, 0, 0), _
            New CustomVertex.PositionTextured(W, H, 0, 1, 0), New CustomVertex.PositionTextured(W, -H, 0, 1, 1), _
            New CustomVertex.PositionTextured(-W, -H, 0, 0, 1)}
        DXTools.VertexBuffers.CreateVertexBuffer("VB", GetType(CustomVertex.PositionTextured), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)

        mobjPosition = New Vector3(0, 20, -130)
        DXTools.Cameras.AddCamera("Cam", mobjPosition.X, mobjPosition.Y, mobjPosition.Z, 0, 0, 0, 0, 1, 0, CSng(Math.PI / 4), 1, 10000, True)
        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)

        Dim C As New PointF(mobjForm.ClientSize.Width / 2.0F, mobjForm.ClientSize.Height * 0.6F)
        mobjSelectionRect = New RectangleF(C.X - 60, C.Y - 60, 120, 120)
        mobjRotateLeftRect = New RectangleF(C.X - 200, C.Y - 20, 40, 40)
        mobjRotateRightRect = New RectangleF(C.X + 160, C.Y - 20, 40, 40)

        SetMessage("Use the Left/Right arrow keys to turn the carousel")
    End Sub
    ''' <summary>
    ''' Each item gets 360 / Count degrees of the ring. For example, 6 items are spaced 60
    ''' degrees apart.
    ''' </summary>
    Public Sub Run() Implements IExample.Run
        DoInit()

        'Calculate current rotation of items
        Dim sngRotation As Single = Geometry.DegreeToRadian(360 / mobjItems.Count)

        While mobjForm.Created
            DXTools.Graphics.BeginScene()

            ' The item matrix is built as a translation out along X by msngRadius (50), then a
            ' Y rotation of mintCurrentItem steps. Inside the loop each item adds one more
            ' step before drawing, so item i lands at (mintCurrentItem + i + 1) steps.
            ' Changing mintCurrentItem turns the whole ring.
            Dim objItem As Matrix
            Dim objNewPos As Matrix

            'Initialize matrix to identity
            objItem = Matrix.Identity

            '----First, translate the item out "radius" amount
            objItem.Translate(msngRadius, 0, 0)

            '----Rotate the coordinate system based on currently selected item
            objNewPos = Matrix.RotationY(mintCurrentItem * sngRotation)

            'Now translate the item to its proper place on the radius
            objItem.Multiply(objNewPos)

            'Draw the items
            For intItemID As Integer = 0 To mobjItems.Count - 1
                'Rotate the new items position to keep spacing
                objItem.Multiply(Matrix.RotationY(sngRotation))

                'Set world matrix
                DXTools.GraphicsHelpers.SetWorldMatrix(objItem)

                'Now draw the item
                DXTools.DrawingHelpers.DrawVertexBuffer("VB", mobjItems.Item(intItemID), 0)
            Next intItemID

            ' The rectangle outlines go between BeginLineDrawing and EndLineDrawing, after the
            ' items and before the text.
            DXTools.DrawingHelpers.BeginLineDrawing()

            '----Draw rotation rectangle's
            DXTools.DrawingHelpers.DrawRectangle(mobjRotateLeftRect, Color.Green)
            DXTools.DrawingHelpers.DrawRectangle(mobjRotateRightRect, Color.Green)

            '----Draw selection rectangle
            DXTools.DrawingHelpers.DrawRectangle(mobjSelectionRect, Color.Blue)

            DXTools.DrawingHelpers.EndLineDrawing()

            DXTools.DrawingHelpers.DrawText(mstrMessage, 50, 50)

            DXTools.Graphics.EndScene()
            ' Pumps window messages so Click and KeyDown run inside this loop. Without it the
            ' form could never close, and Created would never turn False.
            Application.DoEvents()
        End While
        ' Reached only once the form has been destroyed.
        DoCleanUp()
    End Sub
    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Left
                mintCurrentItem -= 1
                ' Left from the first item wraps to the last one.
                If mintCurrentItem < 0 Then mintCurrentItem = mobjItems.Count - 1
            Case Keys.Right
                mintCurrentItem += 1
                ' Right from the last item wraps back to the first one.
                If mintCurrentItem > mobjItems.Count - 1 Then mintCurrentItem = 0
            Case Keys.Enter, Keys.Space
            Case Keys.Escape
                mobjForm.Close()
        End Select
    End Sub

#Region " IExample Implementation "
    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates how to implement a simple Carousel style selection widget."
    End Function
    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return Nothing
    End Function
    Public Function GetName() As String Implements IExample.GetName
        Return "Carousel"
    End Function
#End Region
End Class
