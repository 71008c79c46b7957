Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Partial Public Class MotionBlurFade
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

#Region " Class Variables "
    Private mblnDoClear As Boolean = False
    Private mobjMousePos As Point
#End Region

#Region " Public Methods "
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim MyMove As Matrix
        Dim MyTime As Long

        Me.DoInit()

        Do While mobjForm.Created
            ' With clearing off (the default), earlier frames stay in the back buffer, so the
            ' moving object leaves a trail. C toggles this.
            DXTools.Graphics.BeginScene(Me.mblnDoClear, , "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            DXTools.GraphicsHelpers.SetProjectionMatrix(Me.mobjForm.ClientRectangle, 0, 10000)

            ' The "VB" background is redrawn only every 333333 ticks (about 33 ms), covering the
            ' older trail each time.
            If Now.Ticks > (MyTime + 333333L) Then
                DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Identity)
                DXTools.DrawingHelpers.DrawVertexBuffer("VB")

                MyTime = Now.Ticks
            End If

            MyMove = Matrix.Identity
            ' The object is moved by the last stored mouse position, taken directly as world
            ' units.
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
    Protected Overrides Sub DoCleanUp()
        If Me.mobjForm IsNot Nothing Then
            RemoveHandler Me.mobjForm.Click, AddressOf Me.Form_Click
            RemoveHandler Me.mobjForm.KeyDown, AddressOf Me.Form_KeyDown
            RemoveHandler Me.mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        End If

        MyBase.DoCleanUp()
    End Sub
#End Region

#Region " Events "
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.mobjForm.Close()
    End Sub

    ''' <summary>
    ''' C toggles clearing only; other keys are ignored, apart from Escape.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                Me.mobjForm.Close()
            Case Keys.C
                Me.mblnDoClear = Not Me.mblnDoClear
        End Select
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
