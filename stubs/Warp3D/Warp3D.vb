' Stand-in for the Warp3D renderer control, an outside library that is not to be had. Only the
' members 015_BlockanoidzW3DRenderer calls: a UserControl with DisplayDefaultScene,
' CreateScene(width, height) and SetBackgroundColor(argb). It draws no 3D: the scene is a
' plain area of the set size, painted in the background colour.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Warp3D

    Public Class Warp3D
        Inherits UserControl

        Private mobjSceneSize As Size = Size.Empty
        Private mobjBackground As Color = Color.Black

        ''' <summary>
        ''' Shows the default scene: an empty scene the size of the control.
        ''' </summary>
        Public Sub DisplayDefaultScene()
            CreateScene(Me.ClientSize.Width, Me.ClientSize.Height)
        End Sub

        ''' <summary>
        ''' Creates an empty scene of the given size. A size below 1 is refused.
        ''' </summary>
        Public Function CreateScene(ByVal Width As Integer, ByVal Height As Integer) As Boolean
            If Width < 1 OrElse Height < 1 Then Return False
            mobjSceneSize = New Size(Width, Height)
            Me.Invalidate()
            Return True
        End Function

        ''' <summary>
        ''' Sets the scene's background colour from an ARGB value.
        ''' </summary>
        Public Function SetBackgroundColor(ByVal Color As Integer) As Boolean
            mobjBackground = System.Drawing.Color.FromArgb(Color)
            Me.Invalidate()
            Return True
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mobjSceneSize.IsEmpty Then Return
            Using objBrush As New SolidBrush(mobjBackground)
                e.Graphics.FillRectangle(objBrush, New Rectangle(Point.Empty, mobjSceneSize))
            End Using
        End Sub

        ''' <summary>
        ''' Takes no focus, so that the keys go to the form it sits on.
        ''' </summary>
        Public Sub New()
            Me.DoubleBuffered = True
            Me.SetStyle(ControlStyles.Selectable, False)
        End Sub
    End Class

End Namespace
