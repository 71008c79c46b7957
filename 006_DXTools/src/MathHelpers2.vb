' Provides stand-alone math helpers for 2D and 3D positioning: element-wise matrix interpolation,
' polar displacement, Euclidean distance for several point types, and the angle from one point to
' another. The functions are independent and keep no state. System.Math returns Double, so Option
' Strict requires each explicit CType back to Single.
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic
Imports Microsoft.DirectX

'*************************************************************
' This class adds functions that help with common math processes
' that are used especially in 2d games and applications
'*************************************************************
Public Module MathHelpers2
    ''' <summary>
    ''' Interpolates each of the 16 elements separately as M1 + S*(M2 - M1). S = 0 gives M1 and S =
    ''' 1 gives M2; with M11 of 1 and 3, S = 0.25 gives 1.5. Values of S outside 0 to 1 extrapolate.
    ''' Because the blend is element-wise, mixing two rotation matrices does not in general give a
    ''' pure rotation.
    ''' </summary>
    Public Function LerpMatrix(ByVal M1 As Microsoft.DirectX.Matrix, _
                                ByVal M2 As Microsoft.DirectX.Matrix, _
                                ByVal S As Single) As Microsoft.DirectX.Matrix
        Dim vRVal As Microsoft.DirectX.Matrix
        vRVal.M11 = M1.M11 + S * (M2.M11 - M1.M11)
        vRVal.M12 = M1.M12 + S * (M2.M12 - M1.M12)
        vRVal.M13 = M1.M13 + S * (M2.M13 - M1.M13)
        vRVal.M14 = M1.M14 + S * (M2.M14 - M1.M14)
        vRVal.M21 = M1.M21 + S * (M2.M21 - M1.M21)
        vRVal.M22 = M1.M22 + S * (M2.M22 - M1.M22)
        vRVal.M23 = M1.M23 + S * (M2.M23 - M1.M23)
        vRVal.M24 = M1.M24 + S * (M2.M24 - M1.M24)
        vRVal.M31 = M1.M31 + S * (M2.M31 - M1.M31)
        vRVal.M32 = M1.M32 + S * (M2.M32 - M1.M32)
        vRVal.M33 = M1.M33 + S * (M2.M33 - M1.M33)
        vRVal.M34 = M1.M34 + S * (M2.M34 - M1.M34)
        vRVal.M41 = M1.M41 + S * (M2.M41 - M1.M41)
        vRVal.M42 = M1.M42 + S * (M2.M42 - M1.M42)
        vRVal.M43 = M1.M43 + S * (M2.M43 - M1.M43)
        vRVal.M44 = M1.M44 + S * (M2.M44 - M1.M44)
        Return vRVal

    End Function

    ''' <summary>
    ''' Moves from (X, Y) by Distance along an angle measured from the positive X axis. X = 1, Y = 2
    ''' and Distance = 3 give (4, 2) at angle 0 and about (1, 5) at angle π/2.
    ''' </summary>
    Public Sub Displacement(ByVal X As Single, _
                            ByVal Y As Single, _
                            ByVal Distance As Single, _
                            ByVal AngleInRadians As Single, _
                            ByRef NewX As Single, _
                            ByRef NewY As Single)

        NewX = CType((X + (System.Math.Cos(AngleInRadians) * Distance)), Single)
        NewY = CType((Y + (System.Math.Sin(AngleInRadians) * Distance)), Single)

    End Sub
    '.................
    ' Distance between two points
    '.................
    Public Function Distance(ByVal X1 As Single, ByVal Y1 As Single, _
                                ByVal X2 As Single, ByVal Y2 As Single) As Single
        ' Euclidean distance: the points (0, 0) and (3, 4) give 5. Each difference is squared, so
        ' swapping the two points does not change the result.
        Return CType(System.Math.Sqrt( _
                    System.Math.Pow(System.Math.Abs(X1 - X2), 2) + _
                    System.Math.Pow(System.Math.Abs(Y1 - Y2), 2)), Single)
    End Function
    Public Function Distance(ByVal V1 As Microsoft.DirectX.Vector2, _
                        ByVal V2 As Microsoft.DirectX.Vector2) As Single
        Return CType(System.Math.Sqrt( _
                    System.Math.Pow(System.Math.Abs(V1.X - V2.X), 2) + _
                    System.Math.Pow(System.Math.Abs(V1.Y - V2.Y), 2)), Single)
    End Function
    Public Function Distance(ByVal V1 As System.Drawing.Point, _
                        ByVal V2 As System.Drawing.Point) As Single
        ' Point coordinates are integers, so the differences are taken in Integer and only widened
        ' to Double by Pow.
        Return CType(System.Math.Sqrt( _
                    System.Math.Pow(System.Math.Abs(V1.X - V2.X), 2) + _
                    System.Math.Pow(System.Math.Abs(V1.Y - V2.Y), 2)), Single)
    End Function
    Public Function Distance(ByVal V1 As System.Drawing.PointF, _
                        ByVal V2 As System.Drawing.PointF) As Single
        Return CType(System.Math.Sqrt( _
                    System.Math.Pow(System.Math.Abs(V1.X - V2.X), 2) + _
                    System.Math.Pow(System.Math.Abs(V1.Y - V2.Y), 2)), Single)
    End Function
    Public Function Distance(ByVal X1 As Single, ByVal Y1 As Single, ByVal Z1 As Single, _
                        ByVal X2 As Single, ByVal Y2 As Single, ByVal Z2 As Single) As Single
        ' Adds the Z term to the same formula: (0, 0, 0) to (1, 2, 2) gives 3.
        Return CType(System.Math.Sqrt( _
                    System.Math.Pow(System.Math.Abs(X1 - X2), 2) + _
                    System.Math.Pow(System.Math.Abs(Y1 - Y2), 2) + _
                    System.Math.Pow(System.Math.Abs(Z1 - Z2), 2)), Single)
    End Function
    Public Function Distance(ByVal V1 As Microsoft.DirectX.Vector3, _
                    ByVal V2 As Microsoft.DirectX.Vector3) As Single
        Return CType(System.Math.Sqrt( _
                        System.Math.Pow(System.Math.Abs(V1.X - V2.X), 2) + _
                        System.Math.Pow(System.Math.Abs(V1.Y - V2.Y), 2) + _
                        System.Math.Pow(System.Math.Abs(V1.Z - V2.Z), 2)), Single)
    End Function
    Public Function GetRotationInRadians(ByVal X1 As Single, ByVal Y1 As Single, _
                            ByVal X2 As Single, ByVal Y2 As Single) As Single
        Dim rval As Single = CType(System.Math.Atan2(Y2 - Y1, X2 - X1), Single)
        ' Atan2 returns an angle in the range -π to π. Adding 2π (6.2831855) to negative results
        ' maps the answer into 0 up to 2π. From (0, 0) to (0, -1), Atan2 gives -π/2, which comes
        ' back as about 4.712. Identical points give 0.
        If rval < 0 Then rval = (6.2831855F) + rval
        Return rval
    End Function
    Public Function GetRotationInDegrees(ByVal X1 As Single, ByVal Y1 As Single, _
                        ByVal X2 As Single, ByVal Y2 As Single) As Single
        Dim rval As Single = CType(System.Math.Atan2(Y2 - Y1, X2 - X1), Single)
        If rval < 0 Then rval = (6.2831855F) + rval
        ' Converts using 180/π (57.29578), so the same example comes back as about 270 degrees.
        rval = rval * 57.29578F
        Return rval
    End Function

End Module
