''' <summary>
''' Planar geometry on PointF values. Difference vectors and cross products feed a side-of-line
''' test, and squared distances feed plain lengths. A separate routine turns two points into a
''' heading in degrees.
''' </summary>
Friend Module MathFunctions

    Public Function SameSide(ByRef P1 As Drawing.PointF, ByRef P2 As Drawing.PointF, ByRef A As Drawing.PointF, ByRef B As Drawing.PointF) As Boolean

        Dim z1 As Single
        Dim z2 As Single

        ' z1 and z2 are the z components of AB × AP1 and AB × AP2, and their signs tell which side
        ' of line AB each point lies on.
        z1 = CrossProduct(Make(A, B), Make(A, P1))
        z2 = CrossProduct(Make(A, B), Make(A, P2))

        ' A product of 0 or more means the same side or on the line; otherwise the function falls
        ' through and returns False.
        If DotProductZ(z1, z2) >= 0 Then Return True

    End Function


    Public Function CrossProduct(ByRef V1 As Drawing.PointF, ByRef V2 As Drawing.PointF) As Single

        Return (V1.X * V2.Y) - (V1.Y * V2.X)

    End Function

    Public Function DotProductZ(ByRef N As Single, ByRef M As Single) As Single

        Return N * M

    End Function


    Public Function GetSLength(ByRef V1 As Drawing.PointF, ByRef V2 As Drawing.PointF) As Single

        GetSLength = ((V2.X - V1.X) * (V2.X - V1.X)) + ((V2.Y - V1.Y) * (V2.Y - V1.Y))

    End Function

    Public Function GetLength(ByRef V1 As Drawing.PointF, ByRef V2 As Drawing.PointF) As Single

        GetLength = System.Convert.ToSingle(System.Math.Sqrt(GetSLength(V1, V2)))

    End Function


    Public Function Make(ByRef P1 As Drawing.PointF, ByRef P2 As Drawing.PointF) As Drawing.PointF

        Make = New Drawing.PointF(P2.X - P1.X, P2.Y - P1.Y)

    End Function

    Public Function GetRotation(ByRef SX As Single, ByVal SY As Single, ByVal DX As Single, ByVal DY As Single) As Single

        Dim tmpVal As Single
        Dim tmpResult As Single

        ' Math.Atan of |dy| / |dx| gives the angle to the horizontal in radians, and the branches
        ' below place it in its quadrant as 0 to 360 degrees. From (0, 0), a target of (1, 1)
        ' gives 45 and (-1, -1) gives 225. Equal X values make the ratio infinite, giving 90 or
        ' 270, and identical points give NaN.
        tmpVal = Math.Abs(DY - SY) / Math.Abs(DX - SX)

        tmpResult = Math.Atan(tmpVal)

        If DY < SY Then

            If DX < SX Then
                Return (tmpResult * 57.29578F) + 180
            Else
                Return -(tmpResult * 57.29578F) + 360
            End If

        Else

            If DX < SX Then
                Return -(tmpResult * 57.29578F) + 180
            Else
                Return (tmpResult * 57.29578F)
            End If

        End If

    End Function


End Module
