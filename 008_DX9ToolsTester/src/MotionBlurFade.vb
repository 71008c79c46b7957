' Shows motion blur by fading the picture instead of clearing it. Each frame, Run begins a scene
' whose clearing follows mblnDoClear, draws the translucent "VB" quad over the window on a timer,
' and draws the yellow "Obj" square at the mouse position stored by Form_MouseMove. With clearing
' off, earlier squares stay in the back buffer and each fade pass darkens them further, which
' leaves a trail. DoInit attaches the handlers and calls CreateFadeAndObject, which this class and
' MotionBlurMultiRender both use to build their buffers and blend states.
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Partial Public Class MotionBlurFade
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

#Region " Class Variables "
    ''' <summary>
    ''' Starts False, so the trail shows until C turns clearing on.
    ''' </summary>
    Private mblnDoClear As Boolean = False
    ''' <summary>
    ''' Last mouse position in client pixels, written by Form_MouseMove and read every frame.
    ''' </summary>
    Private mobjMousePos As Point
#End Region

#Region " Public Methods "
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim MyMove As Matrix
        Dim MyTime As Long

        Me.DoInit()

        Do While mobjForm.Created
            DXTools.Graphics.BeginScene(Me.mblnDoClear, , "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            ' Set from the client rectangle every frame; the quad corners and the mouse offset are
            ' both in client pixels.
            DXTools.GraphicsHelpers.SetProjectionMatrix(Me.mobjForm.ClientRectangle, 0, 10000)

            ' The fade runs at most once per 333333 ticks, about 33 ms. With alpha 32, each pass
            ' keeps 223/255, about 87%, of what lies under it. After 10 passes, about a third of a
            ' second, a trail keeps roughly 26% of its color.
            If Now.Ticks > (MyTime + 333333L) Then
                ' The world matrix is reset so that the quad's corners land on the window's
                ' corners.
                DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Identity)
                DXTools.DrawingHelpers.DrawVertexBuffer("VB")

                MyTime = Now.Ticks
            End If

            MyMove = Matrix.Identity
            ' The square is centered on the origin, so translating by the mouse position centers
            ' it under the pointer.
            MyMove.Translate(Me.mobjMousePos.X, Me.mobjMousePos.Y, 0)
            DXTools.GraphicsHelpers.SetWorldMatrix(MyMove)
            DXTools.DrawingHelpers.DrawVertexBuffer("Obj")

            DXTools.DrawingHelpers.DrawText("Press C to toggle clearing the back buffer ...", 50, 50)

            DXTools.Graphics.EndScene(True)
            Application.DoEvents()
        Loop

        Me.DoCleanUp()
    End Sub
#End Region

#Region " Overrides "
    ''' <summary>
    ''' Detaches all three handlers added in DoInit before the base cleanup.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        If Me.mobjForm IsNot Nothing Then
            RemoveHandler Me.mobjForm.Click, AddressOf Me.Form_Click
            RemoveHandler Me.mobjForm.KeyDown, AddressOf Me.Form_KeyDown
            RemoveHandler Me.mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        End If

        MyBase.DoCleanUp()
    End Sub
    ''' <summary>
    ''' Builds "VB", a see-through black quad over the whole window that fades what was drawn before,
    ''' and "Obj", a 40 pixel square round the origin that follows the mouse.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        Me.mobjForm.Text = GetName() & " Example"

        AddHandler Me.mobjForm.Click, AddressOf Me.Form_Click
        AddHandler Me.mobjForm.KeyDown, AddressOf Me.Form_KeyDown
        AddHandler Me.mobjForm.MouseMove, AddressOf Me.Form_MouseMove

        CreateFadeAndObject(Me.mobjForm.ClientSize)
    End Sub
    ''' <summary>
    ''' Turns lighting off and alpha blending on, then builds "VB", a see-through black quad over
    ''' ClientSize, and "Obj", a 40 pixel yellow square round the origin. MotionBlurMultiRender
    ''' draws the same two buffers.
    ''' </summary>
    Friend Shared Sub CreateFadeAndObject(ByVal ClientSize As Size)
        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)
        ' Standard alpha blending, where result = source × alpha + destination × (1 − alpha), so
        ' the fade quad's alpha sets how much each pass darkens. The current device must already
        ' exist, which is why callers run this after the base DoInit.
        With DXTools.Graphics.GetCurrentD3DDevice.RenderState
            .AlphaBlendEnable = True
            .SourceBlend = Blend.SourceAlpha
            .DestinationBlend = Blend.InvSourceAlpha
        End With

        ' Black with alpha 32 out of 255, about 12.5% opacity.
        Dim intFade As Integer = Color.FromArgb(32, Color.Black).ToArgb
        ' The size is read only once, so the quad matches the client area as it was when this ran.
        Dim W As Single = ClientSize.Width
        Dim H As Single = ClientSize.Height
        ' Four corners at z = 1, drawn as a triangle fan, give two triangles covering 0..W × 0..H.
        Dim Fade() As CustomVertex.PositionColored = {New CustomVertex.PositionColored(0, 0, 1, intFade), New CustomVertex.PositionColored(W, 0, 1, intFade), _
            New CustomVertex.PositionColored(W, H, 1, intFade), New CustomVertex.PositionColored(0, H, 1, intFade)}
        DXTools.VertexBuffers.CreateVertexBuffer("VB", GetType(CustomVertex.PositionColored), Fade, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)

        ' Opaque yellow, so blending leaves the square solid.
        Dim intColor As Integer = Color.Yellow.ToArgb
        Dim Obj() As CustomVertex.PositionColored = {New CustomVertex.PositionColored(-20, -20, 1, intColor), New CustomVertex.PositionColored(20, -20, 1, intColor), _
            New CustomVertex.PositionColored(20, 20, 1, intColor), New CustomVertex.PositionColored(-20, 20, 1, intColor)}
        DXTools.VertexBuffers.CreateVertexBuffer("Obj", GetType(CustomVertex.PositionColored), Obj, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
    End Sub
#End Region

#Region " Events "
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.mobjForm.Close()
    End Sub

    ''' <summary>
    ''' Escape closes the form; C flips clearing for the frames that follow.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                Me.mobjForm.Close()
            Case Keys.C
                Me.mblnDoClear = Not Me.mblnDoClear
        End Select
    End Sub
    ''' <summary>
    ''' Only the latest position is kept, and Run uses it on its next frame.
    ''' </summary>
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.mobjMousePos = e.Location
    End Sub
#End Region

#Region " IExample Methods "
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates a way to do motion bluring using a fading screen method."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Motion Blue Fade"
    End Function
#End Region

End Class
