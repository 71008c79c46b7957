' Converts between System.Drawing rectangles and points and DirectX Vector2 values, and expands a
' Rectangle into corner vertices laid out for a Direct3D primitive type. Each function stands
' alone and builds a new value. Conversions to integer types round through CInt rather than
' truncating.
Option Strict On
Option Explicit On 

Imports System.Drawing
Imports Microsoft.DirectX

Public Module Conversion
    Public Function RectangleToRectangleF(ByVal R As Rectangle) As RectangleF
        Dim RF As RectangleF
        With R
            ' Both types store position plus size, so Width and Height carry over unchanged.
            RF = New RectangleF( .Left,  .Top,  .Width,  .Height)
        End With

        Return RF
    End Function
    Public Function RectangleFToRectangle(ByVal R As RectangleF) As Rectangle
        Dim Rect As Rectangle
        With R
            ' CInt rounds to nearest with halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
            ' Right is rounded Left plus rounded Width: Left 0.4 and Width 0.4 end at 0.8 before
            ' and at 0 after.
            Rect = New Rectangle(CInt( .Left), CInt( .Top), CInt( .Width), CInt( .Height))
        End With

        Return Rect
    End Function

    Public Function Vector2ToPoint(ByVal V As Vector2) As Point
        ' Same CInt rounding, applied to each coordinate.
        Return New Point(CInt(V.X), CInt(V.Y))
    End Function
    Public Function Vector2ToPointF(ByVal V As Vector2) As PointF
        Return New PointF(V.X, V.Y)
    End Function

    Public Function PointToVector2(ByVal P As Point) As Vector2
        Return New Vector2(P.X, P.Y)
    End Function
    Public Function PointFToVector2(ByVal P As PointF) As Vector2
        Return New Vector2(P.X, P.Y)
    End Function

    ''' <summary>
    ''' The vertex count depends on Style: two corners for PointList, eight for LineList and five
    ''' for LineStrip.
    ''' </summary>
    Public Function RectangleToVector2(ByVal R As Rectangle, ByVal Style As Microsoft.DirectX.Direct3D.PrimitiveType) As Vector2()
        Dim V() As Vector2
        Select Case Style
            Case Direct3D.PrimitiveType.PointList
                ReDim V(1)
                V(0) = New Vector2(R.Left, R.Top)
                V(1) = New Vector2(R.Right, R.Bottom)

                Return V

            Case Direct3D.PrimitiveType.LineList
                ' LineList draws each pair as its own segment, so shared corners repeat: top,
                ' right, bottom, then left edge.
                ReDim V(7)
                V(0) = New Vector2(R.Left, R.Top)
                V(1) = New Vector2(R.Right, R.Top)
                V(2) = New Vector2(R.Right, R.Top)
                V(3) = New Vector2(R.Right, R.Bottom)
                V(4) = New Vector2(R.Right, R.Bottom)
                V(5) = New Vector2(R.Left, R.Bottom)
                V(6) = New Vector2(R.Left, R.Bottom)
                V(7) = New Vector2(R.Left, R.Top)


                Return V

            Case Direct3D.PrimitiveType.LineStrip
                ' LineStrip joins consecutive vertices, so repeating the first corner at index 4
                ' closes the outline with five vertices.
                ReDim V(4)
                V(0) = New Vector2(R.Left, R.Top)
                V(1) = New Vector2(R.Right, R.Top)
                V(2) = New Vector2(R.Right, R.Bottom)
                V(3) = New Vector2(R.Left, R.Bottom)
                V(4) = New Vector2(R.Left, R.Top)

                Return V

            Case Direct3D.PrimitiveType.TriangleList
            Case Direct3D.PrimitiveType.TriangleStrip
            Case Direct3D.PrimitiveType.TriangleFan
        End Select

    End Function
    ''' <summary>
    ''' Returns the same two corners as the PointList case: top-left, then bottom-right.
    ''' </summary>
    Public Function RectangleToVector2(ByVal R As Rectangle) As Vector2()
        Dim V(1) As Vector2

        V(0) = New Vector2(R.Left, R.Top)
        V(1) = New Vector2(R.Right, R.Bottom)

        Return V
    End Function
End Module
