' Tests for overlap between 2D shapes given as loose Single coordinates, RectangleF or PointF
' values: points, circles, axis-aligned rectangles, triangles and line segments. Several tests
' come in pairs. The Ex form returns a raw number or a bit mask, and the plain form compares that
' mask with its all-bits value, 15 for rectangles and 7 for triangles. CircleTriangle builds on
' PointCircle and PointTriangle, and LineCircle builds on PointCircle. LineRect builds on
' PointRect and the edge helpers HLineIntersect and VLineIntersect, which report the hit
' coordinate through a ByRef argument. Boundaries count as touching, since the tests compare with
' <= and >=.
Option Strict On
Option Explicit On 

Imports System.Drawing
Imports Microsoft.DirectX

Public Module Collision2D
#Region "点圆碰撞检测"
    'Return true if the point is inside the circle.
    'Assume the circle center at (CenterX, CenterY).
    Public Function PointCircle(ByVal PointX As Single, ByVal PointY As Single, ByVal CenterX As Single, ByVal CenterY As Single, ByVal R As Single) As Boolean
        ' Compares the squared distance with the squared radius, so no square root is needed; a
        ' point exactly on the rim counts as inside.
        Dim SLength As Single, RSquare As Single
        SLength = (PointX - CenterX) * (PointX - CenterX) + (PointY - CenterY) * (PointY - CenterY)
        RSquare = R * R

        Return SLength <= RSquare
    End Function
    ''' <summary>
    ''' Returns the squared centre distance divided by R rather than a Boolean; a point 3 units from
    ''' the centre with R = 3 gives 9 / 3 = 3. R = 0 is a Single division by zero, giving infinity
    ''' or NaN rather than an exception.
    ''' </summary>
    Public Function PointCircleEx(ByVal PointX As Single, ByVal PointY As Single, ByVal CenterX As Single, ByVal CenterY As Single, ByVal R As Single) As Single
        Dim SLength As Single
        SLength = (PointX - CenterX) * (PointX - CenterX) + (PointY - CenterY) * (PointY - CenterY)

        Return SLength / R
    End Function
#End Region

#Region "圆圆碰撞检测"
    'Determine whether Circle1 touch Circle2 or not
    Public Function CircleCircle(ByVal Center1X As Single, ByVal Center1Y As Single, ByVal R1 As Single, ByVal Center2X As Single, ByVal Center2Y As Single, ByVal R2 As Single, Optional ByRef Distance As Single = 0.0F) As Boolean
        ' Distance goes back to the caller through ByRef. Centres (0,0) and (3,4) give 5, which
        ' touches when R1 + R2 is at least 5. Abs does not change the result because each term is
        ' squared.
        Distance = Convert.ToSingle(Math.Sqrt((Math.Pow(Math.Abs(Center1X - Center2X), 2.0) + Math.Pow(Math.Abs(Center1Y - Center2Y), 2.0))))
        Return Distance <= (R1 + R2)
    End Function
    ''' <summary>
    ''' Returns the squared centre distance divided by the radius sum; centres 5 apart with radii 2
    ''' and 3 give 25 / 5 = 5.
    ''' </summary>
    Public Function CircleCircleEx(ByVal Center1X As Single, ByVal Center1Y As Single, ByVal R1 As Single, ByVal Center2X As Single, ByVal Center2Y As Single, ByVal R2 As Single) As Single
        '计算距离的平方
        Dim S As Single = (Center2X - Center1X) * (Center2X - Center1X) + (Center2Y - Center1Y) * (Center2Y - Center1Y)
        '计算半径之和
        Dim R As Single = (R1 + R2)

        Return S / R
    End Function
#End Region

#Region "点矩形碰撞检测"
    'Return true if the point is inside the rectangle.
    Public Function PointRect(ByVal xRect As RectangleF, ByVal X As Single, ByVal Y As Single) As Boolean
        ' Edges are inclusive, so a point on any side is inside. And, unlike AndAlso, evaluates
        ' all four comparisons.
        Return (X >= xRect.Left And Y >= xRect.Top) And (X <= xRect.Right And Y <= xRect.Bottom)
    End Function
    ''' <summary>
    ''' Assumes Left &lt;= Right and Top &lt;= Bottom; with either pair reversed no point can pass.
    ''' </summary>
    Public Function PointRect(ByVal Left As Single, ByVal Top As Single, ByVal Right As Single, ByVal Bottom As Single, ByVal X As Single, ByVal Y As Single) As Boolean
        Return (X >= Left And Y >= Top) And (X <= Right And Y <= Bottom)
    End Function
#End Region

#Region "矩形和矩形碰撞检测"
    Public Function RectRect(ByRef xRect1 As RectangleF, ByRef xRect2 As RectangleF) As Boolean
        ' Overlap means all four bits from RectRectEx are set.
        Return RectRectEx(xRect1, xRect2) = CByte(15)
    End Function
    Public Function RectRect(ByRef R1Left As Single, ByVal R1Top As Single, ByVal R1Right As Single, ByVal R1Bottom As Single, ByVal R2Left As Single, ByVal R2Top As Single, ByVal R2Right As Single, ByVal R2Bottom As Single) As Boolean
        Return RectRectEx(R1Left, R1Top, R1Right, R1Bottom, R2Left, R2Top, R2Right, R2Bottom) = CByte(15)
    End Function
    ''' <summary>
    ''' Each bit records one edge comparison: 1 when R2's right reaches R1's left, 2 when R2's left
    ''' does not pass R1's right, and 4 and 8 likewise for bottom against top and top against
    ''' bottom. R1 (0,0)-(10,10) with R2 (5,5)-(20,20) sets all four, giving 15. With R2's left at
    ''' 15, bit 2 stays clear and the mask is 13.
    ''' </summary>
    Public Function RectRectEx(ByRef R1Left As Single, ByVal R1Top As Single, ByVal R1Right As Single, ByVal R1Bottom As Single, ByVal R2Left As Single, ByVal R2Top As Single, ByVal R2Right As Single, ByVal R2Bottom As Single) As Byte

        ' Locals start at zero, so a bit whose test fails simply stays clear.
        Dim b1 As Byte
        Dim b2 As Byte
        Dim b3 As Byte
        Dim b4 As Byte

        If R2Right >= R1Left Then b1 = CByte(1)
        If R2Left <= R1Right Then b2 = CByte(2)
        If R2Bottom >= R1Top Then b3 = CByte(4)
        If R2Top <= R1Bottom Then b4 = CByte(8)

        Return CByte(b1 Or b2 Or b3 Or b4)
    End Function
    ''' <summary>
    ''' RectangleF form of the same mask, which the RectRect overloads compare with 15.
    ''' </summary>
    Public Function RectRectEx(ByRef R1 As RectangleF, ByRef R2 As RectangleF) As Byte

        Dim b1 As Byte
        Dim b2 As Byte
        Dim b3 As Byte
        Dim b4 As Byte

        If R2.Right >= R1.Left Then b1 = CByte(1)
        If R2.Left <= R1.Right Then b2 = CByte(2)
        If R2.Bottom >= R1.Top Then b3 = CByte(4)
        If R2.Top <= R1.Bottom Then b4 = CByte(8)

        Return CByte(b1 Or b2 Or b3 Or b4)
    End Function
#End Region

#Region "点三角形碰撞检测"
    ''' <summary>
    ''' Inside means all three bits of PointTriangleEx are set.
    ''' </summary>
    Public Function PointTriangle(ByRef P As PointF, ByRef A As PointF, ByRef B As PointF, ByRef C As PointF) As Boolean
        Return PointTriangleEx(P, A, B, C) = CByte(7)
    End Function
    Public Function PointTriangleEx(ByRef P As PointF, ByRef A As PointF, ByRef B As PointF, ByRef C As PointF) As Byte
        Dim b1 As Byte
        Dim b2 As Byte
        Dim b3 As Byte

        ' Each call passes the vertices rotated one step, so each edge is paired with the vertex
        ' opposite it. Bit 1, 2 or 4 records that call's result.
        If MathFunctions.SameSide(P, A, B, C) Then b1 = CByte(1)
        If MathFunctions.SameSide(P, B, C, A) Then b2 = CByte(2)
        If MathFunctions.SameSide(P, C, A, B) Then b3 = CByte(4)

        Return CByte(b1 Or b2 Or b3)
    End Function
#End Region

#Region "圆三角形碰撞检测"
    'Accuracy = Count of Circle's Peak
    Public Function CircleTriangle(ByRef A As PointF, ByRef B As PointF, ByRef C As PointF, ByRef Center As PointF, ByRef R As Single, ByRef Accuracy As Integer) As Boolean
        ' A vertex inside the circle settles the test at once, which covers a triangle lying
        ' wholly inside the circle.
        If PointCircle(A.X, A.Y, Center.X, Center.Y, R) Then Return True
        If PointCircle(B.X, B.Y, Center.X, Center.Y, R) Then Return True
        If PointCircle(C.X, C.Y, Center.X, Center.Y, R) Then Return True

        Dim i As Integer
        Dim U As Double, T As Double
        Dim X(), Y() As Single

        ' Accuracy points are spaced evenly around the circle, so Accuracy must be above zero.
        ' The caller's Accuracy keeps its value.
        U = (Math.PI * 2) / Accuracy
        Dim Last As Integer = Accuracy - 1
        ReDim X(Last), Y(Last)
        For i = 0 To Last
            T = i * U
            X(i) = Center.X + (Convert.ToSingle(Math.Cos(T)) * R)
            ' Sin(2π - T) equals -Sin(T), so samples run opposite to the usual angle direction.
            ' With Accuracy 4 they fall near (cx+R, cy), (cx, cy-R), (cx-R, cy) and (cx, cy+R).
            Y(i) = Center.Y + (Convert.ToSingle(Math.Sin((Math.PI * 2) - T)) * R)
        Next i

        Dim P As PointF

        ' A rim sample inside the triangle counts as a hit; if none is, the function reaches End
        ' Function and VB returns False. A larger Accuracy spaces samples closer along the rim, at
        ' one PointTriangle call each.
        For i = 0 To Last
            P = New PointF(X(i), Y(i))
            If PointTriangle(P, A, B, C) Then Return True
        Next i

    End Function
#End Region

    ''' <summary>
    ''' Finds the point on the segment's line nearest C and tests its distance when it lies within
    ''' the segment; otherwise it tests the endpoints.
    ''' </summary>
    Public Function LineCircle(ByRef P1 As PointF, ByRef P2 As PointF, ByRef C As PointF, ByRef R As Single) As Boolean
        ' K becomes the slope dy/dx. A vertical segment (equal X values) has none and is tested along
        ' its length instead.
        Dim K As Single = P2.Y - P1.Y

        Dim I As PointF

        ' For a vertical segment the nearest point on the line is (P1.X, C.Y). The Y test accepts
        ' C.Y between the endpoints in either order; otherwise only the endpoints are tried.
        If P2.X = P1.X Then
            I = New PointF(P1.X, C.Y)
            If (C.Y >= P1.Y And C.Y <= P2.Y Or C.Y < P1.Y And C.Y > P2.Y) And R * R >= MathFunctions.GetSLength(C, I) Then Return True
            Return PointCircle(P1.X, P1.Y, C.X, C.Y, R) OrElse PointCircle(P2.X, P2.Y, C.X, C.Y, R)
        Else
            ' Multiplying by the reciprocal turns K into the slope. The vertical case has already
            ' returned, so the width here is nonzero.
            K *= 1 / (P2.X - P1.X)
        End If

        I.Y = (K * (K * C.Y + C.X - P2.X) + P2.Y) / (1 + K * K)
        I.X = C.X + K * (C.Y - I.Y)

        ' The foot lies on the segment when its X is between the endpoint X values in either
        ' order. Then its distance alone decides, and a foot too far away returns False without
        ' trying the endpoints.
        If (I.X >= P1.X And I.X <= P2.X) Or (I.X < P1.X And I.X > P2.X) Then
            If R * R >= MathFunctions.GetSLength(C, I) Then Return True
        Else
            ' With the foot off the segment, the circle must contain an endpoint; otherwise End
            ' Function yields False.
            If PointCircle(P1.X, P1.Y, C.X, C.Y, R) Then Return True
            If PointCircle(P2.X, P2.Y, C.X, C.Y, R) Then Return True
        End If
    End Function

    ''' <summary>
    ''' Intersects the infinite lines through (x0,y0)-(x1,y1) and (x2,y2)-(x3,y3), written y = a1*x
    ''' + a2 and y = b1*x + b2, and returns the point through xi and yi.
    ''' </summary>
    Public Sub IntersectLines(ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal x3 As Single, ByVal y3 As Single, ByRef xi As Single, ByRef yi As Single)
        Dim a1 As Single
        Dim b1 As Single
        Dim c1 As Single
        Dim a2 As Single
        Dim b2 As Single
        Dim c2 As Single
        ' A vertical segment gets slope 1E15, so its line is very steep rather than exactly
        ' vertical and the result is approximate.
        If x1 - x0 <> 0 Then a1 = (y1 - y0) / (x1 - x0) Else a1 = 1000000000000000.0F
        If x3 - x2 <> 0 Then b1 = (y3 - y2) / (x3 - x2) Else b1 = 1000000000000000.0F
        c1 = -1
        c2 = -1
        a2 = y0 - a1 * x0
        b2 = y2 - b1 * x2
        Dim D As Single
        ' With c1 = c2 = -1, D is 1 / (b1 - a1), and equal slopes give non-finite xi and yi. For
        ' (0,0)-(1,1) and (0,2)-(1,1): a1 = 1, a2 = 0, b1 = -1, b2 = 2 and D = -0.5, so xi =
        ' (-2)(-0.5) = 1 and yi = (0 - 2)(-0.5) = 1.
        D = 1 / (a1 * c2 - b1 * c1)
        xi = (c1 * b2 - c2 * a2) * D
        yi = (b1 * a2 - a1 * b2) * D
    End Sub

    ''' <summary>
    ''' Returns through X and Y a point where the segment meets the rectangle. With InsideCheck, an
    ''' endpoint inside wins. Otherwise only the horizontal and vertical edges nearest the first
    ''' endpoint are tried.
    ''' </summary>
    Public Function LineRect(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Left As Single, ByVal Top As Single, ByVal Right As Single, ByVal Bottom As Single, ByRef X As Single, ByRef Y As Single, Optional ByVal InsideCheck As Boolean = True) As Boolean
        '返回： 
        ' > 碰到 
        ' > 未碰到 
        '参数：   前四个参数是船的参数 
        '                Left,无论船或目标 这四个值必需大于0 
        '第一个过程： 
        '判定船的两端点是否碰到目标区域，如碰到就返回那个碰到的点。 
        '第二个过程： 
        '求那两个点的直线f(x)与目标四边的交点 
        '第一步   判定与哪边有交点 
        '第二步   求出是与哪边的哪点相交的 


        '第一个过程： 

        If InsideCheck Then
            If PointRect(Left, Top, Right, Bottom, X1, Y1) = True Then '如果第一个点在目标之内 
                X = X1
                Y = Y1
                Return True '那第一个参数点X,Y就是所得返回值
            End If 
            If PointRect(Left, Top, Right, Bottom, X2, Y2) = True Then '还有，若第二个点在目标之内！还有就是过程一的交接点！ 
                X = X2
                Y = Y2
                Return True
            End If 
        End If 

        '第二个过程： 
        '用线坐标线性方程计算出硬件上的四边的交叉点 
        Dim bHaveCutPoint As Boolean
        'bHaveCutPoint用来记录是否相交 
        bHaveCutPoint = False
        ' If Y1 is above the vertical midpoint, the top edge is tried; otherwise the bottom edge.
        If Y1 < Top + (Bottom - Top) / 2 Then
            If HLineIntersect(X1, Y1, X2, Y2, Top, Left, Right, X) = True Then
                Y = Top
                bHaveCutPoint = True
            End If
        Else
            If HLineIntersect(X1, Y1, X2, Y2, Bottom, Left, Right, X) = True Then
                Y = Bottom
                bHaveCutPoint = True
            End If
        End If
        ' The vertical edge is chosen from X1 the same way. When both edges hit, VLineIntersect
        ' writes Y and X is set to the side, so the vertical-edge point replaces the horizontal
        ' one. For (0,5)-(40,5) against Left 10, Top 0, Right 30, Bottom 10, the bottom edge
        ' misses and the left edge gives (10,5).
        If X1 < Left + (Right - Left) / 2 Then
            If VLineIntersect(X1, Y1, X2, Y2, Left, Top, Bottom, Y) = True Then
                X = Left
                bHaveCutPoint = True
            End If
        Else
            If VLineIntersect(X1, Y1, X2, Y2, Right, Top, Bottom, Y) = True Then
                X = Right
                bHaveCutPoint = True
            End If
        End If
        Return bHaveCutPoint
    End Function

    ''' <summary>
    ''' Intersects the segment with the vertical line X = LineX. The hit counts only for Y between
    ''' Top and Bottom, in either order, and that Y is written to Value.
    ''' </summary>
    Public Function VLineIntersect(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal LineX As Single, ByVal Top As Single, ByVal Bottom As Single, ByRef Value As Single) As Boolean
        '返回： 
        ' > 碰到 
        ' > 未碰到 
        '参数：  X1,Y1,X2,Y2 组成的直线函数,LineX为横坐标平行线X的交点，每形成交叉点的Y赋于Value，但Y的范围在RecB和RecT中
        '求值的函数：Y-Y1=(Y2-Y1)/(X2-X1)*(X-X1) 

        Dim t As Single
        Dim b As Single
        Dim Y As Single
        ' Both endpoints strictly on one side means no crossing; an endpoint lying on the line
        ' passes.
        If (X1 < LineX And X2 < LineX) Or (X1 > LineX And X2 > LineX) Then Return False 
        If Top > Bottom Then
            b = Bottom
            t = Top
        Else 
            b = Top
            t = Bottom
        End If 

        ' For a segment lying on the line, Value is Y1 when Y1 is in range. Otherwise it is the
        ' range end the segment reaches going from Y1 towards Y2.
        If X1 = X2 And X1 = LineX Then
            If Y1 >= b And Y1 <= t Then
                Value = Y1
                Return True 
            ElseIf Y1 > Y2 Then 
                If Y1 >= t And Y2 <= t Then
                    Value = t
                    Return True 
                ElseIf Y1 > t Then 
                    Return False 
                End If 

            Else 
                If Y1 <= b And Y2 >= b Then
                    Value = b
                    Return True 
                ElseIf Y2 < b Then 
                    Return False 
                End If 

            End If 
        End If 

        ' Y of the segment's line at LineX; (0,0)-(10,20) with LineX 5 gives 0 + 5*20/10 = 10. A
        ' collinear segment reaching here has X2 = X1, so the expression is 0/0. The resulting NaN
        ' fails the range test and False is returned.
        Y = Y1 + (LineX - X1) * (Y2 - Y1) / (X2 - X1)

        If Y >= b And Y <= t Then
            Value = Y
            Return True 
        Else 
            Return False 
        End If 
    End Function

    ''' <summary>
    ''' Same as VLineIntersect with the axes swapped: it crosses Y = LineY and accepts X between
    ''' Left and Right in either order.
    ''' </summary>
    Public Function HLineIntersect(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal LineY As Single, ByVal Left As Single, ByVal Right As Single, ByRef Value As Single) As Boolean
        '返回： 
        ' > 碰到 
        ' > 未碰到 
        '参数：  X1,Y1,X2,Y2 组成的直线函数,LineY为纵坐标平行线Y的交点，每形成交叉点的Y赋于Value，但X的范围在RecL和RecR中
        '求值的函数：X-X1=(X2-X1)/(Y2-Y1)*(Y-Y1) 
        Dim l As Single
        Dim r As Single
        Dim X As Single
        If (Y1 < LineY And Y2 < LineY) Or (Y1 > LineY And Y2 > LineY) Then Return False 
        If Left > Right Then
            l = Right
            r = Left
        Else 
            l = Left
            r = Right
        End If 

        ' A horizontal segment lying on the line is handled as in VLineIntersect, with Left and
        ' Right as the range.
        If Y1 = Y2 And Y1 = LineY Then
            If X1 >= l And X1 <= r Then
                Value = X1
                Return True 
            ElseIf X1 > X2 Then 
                If X1 >= r And X2 <= r Then
                    Value = r
                    Return True 
                ElseIf X1 > r Then 
                    Return False 
                End If 

            Else 
                If X1 <= l And X2 >= l Then
                    Value = l
                    Return True 
                ElseIf X2 < l Then 
                    Return False 
                End If 

            End If 
        End If 
        ' (0,0)-(20,10) with LineY 5 gives X = 0 + 5*20/10 = 10.
        X = X1 + (LineY - Y1) * (X2 - X1) / (Y2 - Y1)

        If X >= l And X <= r Then
            Value = X
            Return True 
        Else 
            Return False 
        End If 
    End Function


End Module
