' Tests overlap between 2D circles, points, axis-aligned rectangles, triangles and line segments,
' using DirectX Vector2 and System.Drawing RectangleF. The circle and point tests compare squared
' distances from the Math module. RectRect and PointTriangle reduce the bit masks of RectRectEx
' and PointTriangleEx to their all-set values. CircleTriangle and LineCircle use PointCircle on
' vertices and endpoints before their own sampling or projection step.
Imports System.Drawing
Imports Microsoft.DirectX

Public Module Collision2D
    ''' <summary>
    ''' Compares the squared centre distance with the squared radius sum, so no square root is
    ''' taken; touching circles count as colliding.
    ''' </summary>
    Public Function CircleCircle(ByRef Center1 As Vector2, ByRef R1 As Single, ByRef Center2 As Vector2, ByRef R2 As Single) As Boolean
        Dim DLen As Single = GetSLength(Center1, Center2),
            RadSum As Single = R1 + R2
        Return DLen <= RadSum * RadSum
    End Function

    ''' <summary>
    ''' Returns the centre distance divided by the radius sum, where 1 or less means overlap;
    ''' centres 5 apart with radii 2 and 3 give exactly 1.
    ''' </summary>
    Public Function CircleCircleEx(ByRef Center1 As Vector2, ByRef R1 As Single, ByRef Center2 As Vector2, ByRef R2 As Single) As Single
        Dim DLen As Single = GetLength(Center1, Center2),
            RadSum As Single = R1 + R2
        Return DLen / RadSum
    End Function

    Public Function PointCircle(ByRef Point As Vector2, ByRef Center As Vector2, ByRef R As Single) As Boolean
        Dim DLen As Single = GetSLength(Center, Point)
        Return DLen <= R * R
    End Function

    Public Function PointCircleEx(ByRef Point As Vector2, ByRef Center As Vector2, ByRef R As Single) As Single
        Dim DLen As Single = GetLength(Center, Point)
        Return DLen / R
    End Function

    Public Function RectRect(ByRef xRect1 As RectangleF, ByRef xRect2 As RectangleF) As Boolean
        Return RectRectEx(xRect1, xRect2) = 15
    End Function

    ''' <summary>
    ''' Sets one bit per edge condition, and 15 means overlap on both axes with touching edges
    ''' included. Example: R1 at (0,0) and R2 at (20,0), sizes 10 and 5, fail only the Left test
    ''' because 20 &gt; 10, giving 13.
    ''' </summary>
    Public Function RectRectEx(ByRef R1 As RectangleF, ByRef R2 As RectangleF) As Byte
        Dim B1 As Byte, 'Right
            B2 As Byte, 'Left
            B4 As Byte, 'Bottom
            B8 As Byte  'Top
        If R2.Right >= R1.Left Then B1 = 1
        If R2.Left <= R1.Right Then B2 = 2
        If R2.Bottom >= R1.Top Then B4 = 4
        If R2.Top <= R1.Bottom Then B8 = 8
        Return B1 Or B2 Or B4 Or B8
    End Function

    Public Function PointTriangle(ByRef P As Vector2, ByRef A As Vector2, ByRef B As Vector2, ByRef C As Vector2) As Boolean
        Return PointTriangleEx(P, A, B, C) = 7
    End Function

    Public Function PointTriangleEx(ByRef P As Vector2, ByRef A As Vector2, ByRef B As Vector2, ByRef C As Vector2) As Byte
        ' Bit 1 means P is on A's side of edge BC, bit 2 on B's side of CA and bit 4 on C's side
        ' of AB; 7 means inside or on the boundary.
        Return CByte(If(SameSide(P, A, B, C), 1, 0) Or If(SameSide(P, B, C, A), 2, 0) Or If(SameSide(P, C, A, B), 4, 0))
    End Function

    Public Function CircleTriangle(ByRef A As Vector2, ByRef B As Vector2, ByRef C As Vector2, ByRef Center As Vector2, ByRef R As Single, ByRef Accuracy As Integer) As Boolean
        ' A vertex inside the circle settles the test before any circumference sampling.
        If PointCircle(A, Center, R) Then Return True
        If PointCircle(B, Center, R) Then Return True
        If PointCircle(C, Center, R) Then Return True
        ' Accuracy must be at least 1. The caller's variable keeps its value
        ' after the call. Example: 8 gives 45-degree steps at 0, 45 … 315.
        Dim P As Double = (System.Math.PI * 2) / Accuracy
        Dim Last As Integer = Accuracy - 1
        Dim VertsX(0 To Last),
            VertsY(0 To Last) As Single
        For I As Integer = 0 To Last
            Dim D As Double = I * P
            VertsX(I) = Center.X + CSng(System.Math.Cos(D)) * R
            ' Sin(2π − D) equals −sin D, so this places the point at angle −D, which lands on the
            ' same set of sampled points.
            VertsY(I) = Center.Y + CSng(System.Math.Sin((System.Math.PI * 2) - D)) * R
        Next I
        Dim V As Vector2
        For I As Integer = 0 To Last
            V = New Vector2(VertsX(I), VertsY(I))
            With V
                If PointTriangle(V, A, B, C) Then Return True
            End With
        Next
        ' Nothing converts to False for a Boolean, so reaching here means no sampled circumference
        ' point lay in the triangle.
        Return Nothing
    End Function

    Public Function LineCircle(ByRef P1 As Vector2, ByRef P2 As Vector2, ByRef C As Vector2, ByRef R As Single) As Boolean
        Dim S As Single = P2.Y - P1.Y
        ' S becomes the slope dy/dx; for a vertical segment it is zeroed, and only the vertical
        ' branch uses the points.
        If P2.X = P1.X Then S *= 0.0F Else S *= (1.0F / (P2.X - P1.X))
        Dim P As Vector2
        If P2.X = P1.X Then
            P = New Vector2(P1.X, C.Y)
            ' And binds tighter than Or, so this checks that C.Y lies between the endpoints in
            ' either order and that the foot (P1.X, C.Y) is within R.
            If (C.Y >= P1.Y And C.Y <= P2.Y Or C.Y < P1.Y And C.Y > P2.Y) And R * R >= GetSLength(C, P) Then Return True
            Return PointCircle(P1, C, R) OrElse PointCircle(P2, C, R)
        End If
        ' P is the foot of the perpendicular from C to the line. Example: P1 (0,0), P2 (10,0), C
        ' (5,3), R 4 gives S 0 and P (5,0); the squared distance is 9 ≤ 16, so the result is True.
        P.Y = (S * (S * C.Y + C.X - P2.X) + P2.Y) / (1.0F + S * S)
        P.X = C.X + S * (C.Y - P.Y)
        If P.X >= P1.X And P.X <= P2.X Or P.X < P1.X And P.X > P2.X Then
            ' A foot on the segment is its nearest point, so a miss here means the endpoints miss
            ' too.
            If R * R >= GetSLength(C, P) Then Return True Else Return Nothing
        ElseIf PointCircle(P1, C, R) Then
            Return True
        ElseIf PointCircle(P2, C, R) Then
            Return True
        End If
        Return False
    End Function
End Module
