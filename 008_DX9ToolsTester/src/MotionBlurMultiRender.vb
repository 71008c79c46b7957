' Runs the same frame loop as MotionBlurFade: a timed fade quad over the window, a yellow square
' that follows the mouse, and C to toggle clearing the back buffer. It builds its buffers and
' blend states by calling MotionBlurFade.CreateFadeAndObject after the base DoInit, so both
' examples share the "VB" and "Obj" setup and a change there affects both. Form_MouseMove stores
' the pointer position that Run reads each frame. A click or Escape closes the form, which ends
' the loop and leads to DoCleanUp.
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Partial Public Class MotionBlurMultiRender
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

#Region " Class Variables "
    ''' <summary>
    ''' Starts False, so earlier frames stay and fade until C is pressed.
    ''' </summary>
    Private mblnDoClear As Boolean = False
    Private mobjMousePos As Point
#End Region

#Region " Public Methods "
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim MyMove As Matrix
        Dim MyTime As Long

        Me.DoInit()

        Do While mobjForm.Created
            DXTools.Graphics.BeginScene(Me.mblnDoClear, , "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            DXTools.GraphicsHelpers.SetProjectionMatrix(Me.mobjForm.ClientRectangle, 0, 10000)

            ' The fade is drawn at most once per 333333 ticks, about 33 ms, while the square is
            ' drawn every frame.
            If Now.Ticks > (MyTime + 333333L) Then
                DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Identity)
                DXTools.DrawingHelpers.DrawVertexBuffer("VB")

                MyTime = Now.Ticks
            End If

            MyMove = Matrix.Identity
            ' The square is centered on the origin, so this places it under the pointer.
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
    ''' Removes the three handlers DoInit added, including MouseMove, before the base cleanup.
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

        ' Uses the shared builder from MotionBlurFade, which needs the device that the base DoInit
        ' just above has set up.
        MotionBlurFade.CreateFadeAndObject(Me.mobjForm.ClientSize)
    End Sub
#End Region

#Region " Events "
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                Me.mobjForm.Close()
            Case Keys.C
                Me.mblnDoClear = Not Me.mblnDoClear
        End Select
    End Sub
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.mobjMousePos = e.Location
    End Sub
#End Region

#Region " IExample Methods "
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates a way to do motion bluring using multiple renders."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Motion Blur Multi Render"
    End Function
#End Region

End Class
