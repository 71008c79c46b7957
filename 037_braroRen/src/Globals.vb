''' <summary>
''' Vector and collision functions shared by the collision shapes and their users.
''' </summary>
Public Module Globals

    ''' <summary>
    ''' The cross product of A and B, written to C.
    ''' </summary>
    Public Sub Cross(ByVal AX As Single, ByVal AY As Single, ByVal AZ As Single, ByVal BX As Single, ByVal BY As Single, ByVal BZ As Single, ByRef CX As Single, ByRef CY As Single, ByRef CZ As Single)
        CX = AY * BZ - AZ * BY
        CY = AZ * BX - AX * BZ
        CZ = AX * BY - AY * BX
    End Sub

    ''' <summary>
    ''' Where the ray from (X1, Y1) to (X2, Y2) first meets the rectangle. Returns how far along
    ''' the ray that is (0 at its start, 1 at its end) and writes the point to X and Y, or returns
    ''' -1 and leaves X and Y alone when the ray misses. A ray starting inside hits at its start.
    ''' </summary>
    Public Function RayRectCollision(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Left As Single, ByVal Top As Single, ByVal Right As Single, ByVal Bottom As Single, ByRef X As Single, ByRef Y As Single) As Single
        Dim sngEnter As Single = 0, sngLeave As Single = 1
        If Not ClipAxis(X1, X2 - X1, Left, Right, sngEnter, sngLeave) Then Return -1
        If Not ClipAxis(Y1, Y2 - Y1, Top, Bottom, sngEnter, sngLeave) Then Return -1
        X = X1 + (X2 - X1) * sngEnter
        Y = Y1 + (Y2 - Y1) * sngEnter
        Return sngEnter
    End Function

    ''' <summary>
    ''' Narrows the part of a ray (Enter to Leave) to where it lies between Min and Max on one
    ''' axis; False when nothing is left.
    ''' </summary>
    Private Function ClipAxis(ByVal Start As Single, ByVal Delta As Single, ByVal Min As Single, ByVal Max As Single, ByRef Enter As Single, ByRef Leave As Single) As Boolean
        If Delta = 0 Then Return Start >= Min AndAlso Start <= Max
        Dim sngT1 As Single = (Min - Start) / Delta
        Dim sngT2 As Single = (Max - Start) / Delta
        Enter = Math.Max(Enter, Math.Min(sngT1, sngT2))
        Leave = Math.Min(Leave, Math.Max(sngT1, sngT2))
        Return Enter <= Leave
    End Function

    ''' <summary>
    ''' True when Mover, moving from (X0, Y0, Z0) to (X1, Y1, Z1), would cross a face of Other
    ''' that Other's style forbids: into it (KeepOutside, Dynamic), out of it (KeepInside) or
    ''' either way (Solid). Spheres and boxes are both taken by their bounds; a shape of style
    ''' None never collides.
    ''' </summary>
    Public Function CheckForCollision(ByVal Mover As Object, ByVal X0 As Single, ByVal Y0 As Single, ByVal Z0 As Single, ByVal X1 As Single, ByVal Y1 As Single, ByVal Z1 As Single, ByVal Other As Object) As Boolean
        Dim sngMoverMin(2), sngMoverMax(2), sngOtherMin(2), sngOtherMax(2) As Single
        If Not GetBounds(Mover, {X0, Y0, Z0}, sngMoverMin, sngMoverMax) Then Return False
        If Not GetBounds(Other, Nothing, sngOtherMin, sngOtherMax) Then Return False
        Dim intStyle As CollisionStyle = DirectCast(Other, ICollision).Style
        If intStyle = CollisionStyle.None Or DirectCast(Mover, ICollision).Style = CollisionStyle.None Then Return False

        Dim sngMove() As Single = {X1 - X0, Y1 - Y0, Z1 - Z0}
        For intAxis As Integer = 0 To 2
            If sngMove(intAxis) = 0 Then Continue For
            ' The faces on this axis are only reached where the other axes overlap at the end.
            Dim blnReached As Boolean = True
            For intOther As Integer = 0 To 2
                If intOther <> intAxis AndAlso (sngMoverMin(intOther) + sngMove(intOther) > sngOtherMax(intOther) Or sngMoverMax(intOther) + sngMove(intOther) < sngOtherMin(intOther)) Then blnReached = False
            Next
            If Not blnReached Then Continue For
            ' The leading edge enters past the near face or leaves past the far face.
            Dim sngEdge As Single = If(sngMove(intAxis) > 0, sngMoverMax(intAxis), sngMoverMin(intAxis))
            Dim blnEnters As Boolean = Passes(sngEdge, sngMove(intAxis), If(sngMove(intAxis) > 0, sngOtherMin(intAxis), sngOtherMax(intAxis)))
            Dim blnLeaves As Boolean = Passes(sngEdge, sngMove(intAxis), If(sngMove(intAxis) > 0, sngOtherMax(intAxis), sngOtherMin(intAxis)))
            Select Case intStyle
                Case CollisionStyle.Solid
                    If blnEnters Or blnLeaves Then Return True
                Case CollisionStyle.KeepInside
                    If blnLeaves Then Return True
                Case Else
                    If blnEnters Then Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when an edge at Edge moving by Move goes past Face.
    ''' </summary>
    Private Function Passes(ByVal Edge As Single, ByVal Move As Single, ByVal Face As Single) As Boolean
        If Move > 0 Then Return Edge <= Face AndAlso Edge + Move > Face
        Return Edge >= Face AndAlso Edge + Move < Face
    End Function

    ''' <summary>
    ''' The bounds of a box, or of a sphere around Centre (its own centre when Centre is Nothing);
    ''' False for anything else.
    ''' </summary>
    Private Function GetBounds(ByVal Shape As Object, ByVal Centre() As Single, ByVal Min() As Single, ByVal Max() As Single) As Boolean
        If TypeOf Shape Is ICollisionBox3D Then
            Dim objBox As ICollisionBox3D = DirectCast(Shape, ICollisionBox3D)
            Min(0) = objBox.MinX : Min(1) = objBox.MinY : Min(2) = objBox.MinZ
            Max(0) = objBox.MaxX : Max(1) = objBox.MaxY : Max(2) = objBox.MaxZ
            Return True
        ElseIf TypeOf Shape Is ICollisionSphere Then
            If Centre Is Nothing Then
                If Not TypeOf Shape Is ICollisionSphere3D Then Return False
                With DirectCast(Shape, ICollisionSphere3D)
                    Centre = New Single() {.X, .Y, .Z}
                End With
            End If
            Dim sngRadius As Single = DirectCast(Shape, ICollisionSphere).Radius
            For intAxis As Integer = 0 To 2
                Min(intAxis) = Centre(intAxis) - sngRadius
                Max(intAxis) = Centre(intAxis) + sngRadius
            Next
            Return True
        End If
        Return False
    End Function

End Module
