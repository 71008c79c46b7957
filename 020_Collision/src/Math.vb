' Vector helpers for Collision2D: difference vectors, the 2D cross product, squared and plain
' distances, a same-side test and a direction angle in degrees.
Imports Microsoft.DirectX

Public Module Math
    ''' <summary>
    ''' The cross products AB×AP1 and AB×AP2 share a sign when both points are on one side of line
    ''' AB; a point on the line gives zero, which also passes.
    ''' </summary>
    Public Function SameSide(ByRef P1 As Vector2, ByRef P2 As Vector2, ByRef A As Vector2, ByRef B As Vector2) As Boolean
        Dim V1 As Vector2 = Make(A, B)
        Dim V2 As Vector2 = Make(A, P1)
        Dim C1 As Single = CrossProduct(V1, V2),
            C2 As Single
        V1 = Make(A, B)
        V2 = Make(A, P2)
        C2 = CrossProduct(V1, V2)
        Return DotProductZ(C1, C2) >= 0
    End Function

    Public Function CrossProduct(ByRef V1 As Vector2, ByRef V2 As Vector2) As Single
        Return V1.X * V2.Y - V1.Y * V2.X
    End Function

    Public Function DotProductZ(ByRef N As Single, ByRef M As Single) As Single
        Return N * M
    End Function

    ''' <summary>
    ''' Squared distance, so comparisons can skip the square root.
    ''' </summary>
    Public Function GetSLength(ByRef V1 As Vector2, ByRef V2 As Vector2) As Single
        Return (V2.X - V1.X) * (V2.X - V1.X) + (V2.Y - V1.Y) * (V2.Y - V1.Y)
    End Function

    Public Function GetLength(ByRef V1 As Vector2, ByRef V2 As Vector2) As Single
        Return CSng(System.Math.Sqrt(GetSLength(V1, V2)))
    End Function
    
    Public Function Make(ByRef P1 As Vector2, ByRef P2 As Vector2) As Vector2
        Return New Vector2(P2.X - P1.X, P2.Y - P1.Y)
    End Function

    ''' <summary>
    ''' Gives an angle from 0 to 360 degrees: the arctangent of |dy|/|dx| is placed by quadrant, and
    ''' 57.29578 converts radians to degrees. Example: (0,0) to (-1,1) gives 45, then 180 − 45 =
    ''' 135. Equal X values make R1 infinite, which gives 90 or 270.
    ''' </summary>
    Public Function GetRotation(ByRef SX As Single, ByVal SY As Single, ByVal DX As Single, ByVal DY As Single) As Single
        Dim R1 As Single = System.Math.Abs(DY - SY) / System.Math.Abs(DX - SX),
            C As Single = CSng(System.Math.Atan(R1))
        Return If(DY >= SY, If(DX >= SX, C * 57.29578F, -(C * 57.29578F) + 180), If(DX >= SX, -(C * 57.29578F) + 360, C * 57.29578F + 180))
    End Function
End Module
