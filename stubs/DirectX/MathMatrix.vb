' Stand-in for Managed DirectX 9 (Microsoft.DirectX): the Matrix structure, with the members the
' project calls. Row vectors (v * M), translation in M41..M43, left-handed builders, as in D3DX.
Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX

    <StructLayout(LayoutKind.Sequential)> _
    Partial Public Structure Matrix
        Public M11 As Single, M12 As Single, M13 As Single, M14 As Single
        Public M21 As Single, M22 As Single, M23 As Single, M24 As Single
        Public M31 As Single, M32 As Single, M33 As Single, M34 As Single
        Public M41 As Single, M42 As Single, M43 As Single, M44 As Single

        Private Sub CopyFrom(ByVal m As Matrix)
            M11 = m.M11 : M12 = m.M12 : M13 = m.M13 : M14 = m.M14
            M21 = m.M21 : M22 = m.M22 : M23 = m.M23 : M24 = m.M24
            M31 = m.M31 : M32 = m.M32 : M33 = m.M33 : M34 = m.M34
            M41 = m.M41 : M42 = m.M42 : M43 = m.M43 : M44 = m.M44
        End Sub

        Public Shared ReadOnly Property Identity() As Matrix
            Get
                Dim m As New Matrix
                m.M11 = 1 : m.M22 = 1 : m.M33 = 1 : m.M44 = 1
                Return m
            End Get
        End Property

        ''' <summary>left x right: the transform of left followed by the transform of right.</summary>
        Public Shared Function Multiply(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Dim a As Matrix = left, b As Matrix = right, m As Matrix
            m.M11 = a.M11 * b.M11 + a.M12 * b.M21 + a.M13 * b.M31 + a.M14 * b.M41
            m.M12 = a.M11 * b.M12 + a.M12 * b.M22 + a.M13 * b.M32 + a.M14 * b.M42
            m.M13 = a.M11 * b.M13 + a.M12 * b.M23 + a.M13 * b.M33 + a.M14 * b.M43
            m.M14 = a.M11 * b.M14 + a.M12 * b.M24 + a.M13 * b.M34 + a.M14 * b.M44
            m.M21 = a.M21 * b.M11 + a.M22 * b.M21 + a.M23 * b.M31 + a.M24 * b.M41
            m.M22 = a.M21 * b.M12 + a.M22 * b.M22 + a.M23 * b.M32 + a.M24 * b.M42
            m.M23 = a.M21 * b.M13 + a.M22 * b.M23 + a.M23 * b.M33 + a.M24 * b.M43
            m.M24 = a.M21 * b.M14 + a.M22 * b.M24 + a.M23 * b.M34 + a.M24 * b.M44
            m.M31 = a.M31 * b.M11 + a.M32 * b.M21 + a.M33 * b.M31 + a.M34 * b.M41
            m.M32 = a.M31 * b.M12 + a.M32 * b.M22 + a.M33 * b.M32 + a.M34 * b.M42
            m.M33 = a.M31 * b.M13 + a.M32 * b.M23 + a.M33 * b.M33 + a.M34 * b.M43
            m.M34 = a.M31 * b.M14 + a.M32 * b.M24 + a.M33 * b.M34 + a.M34 * b.M44
            m.M41 = a.M41 * b.M11 + a.M42 * b.M21 + a.M43 * b.M31 + a.M44 * b.M41
            m.M42 = a.M41 * b.M12 + a.M42 * b.M22 + a.M43 * b.M32 + a.M44 * b.M42
            m.M43 = a.M41 * b.M13 + a.M42 * b.M23 + a.M43 * b.M33 + a.M44 * b.M43
            m.M44 = a.M41 * b.M14 + a.M42 * b.M24 + a.M43 * b.M34 + a.M44 * b.M44
            Return m
        End Function

        ''' <summary>This = this x source.</summary>
        Public Sub Multiply(ByVal source As Matrix)
            CopyFrom(Multiply(Me, source))
        End Sub

        Public Shared Operator *(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Return Multiply(left, right)
        End Operator

        Public Shared Function Translation(ByVal offsetX As Single, ByVal offsetY As Single, ByVal offsetZ As Single) As Matrix
            Dim m As Matrix = Matrix.Identity
            m.M41 = offsetX : m.M42 = offsetY : m.M43 = offsetZ
            Return m
        End Function

        Public Shared Function Translation(ByVal offset As Vector3) As Matrix
            Return Translation(offset.X, offset.Y, offset.Z)
        End Function

        ''' <summary>Makes this matrix a translation (the old value is replaced).</summary>
        Public Sub Translate(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            CopyFrom(Translation(x, y, z))
        End Sub

        Public Shared Function Scaling(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Dim m As New Matrix
            m.M11 = x : m.M22 = y : m.M33 = z : m.M44 = 1
            Return m
        End Function

        ''' <summary>Makes this matrix a scaling (the old value is replaced).</summary>
        Public Sub Scale(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            CopyFrom(Scaling(x, y, z))
        End Sub

        ''' <summary>Rotation about the X axis, clockwise looking along the axis toward the origin.</summary>
        Public Shared Function RotationX(ByVal angle As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            Dim m As Matrix = Matrix.Identity
            m.M22 = c : m.M23 = s
            m.M32 = -s : m.M33 = c
            Return m
        End Function

        Public Shared Function RotationY(ByVal angle As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            Dim m As Matrix = Matrix.Identity
            m.M11 = c : m.M13 = -s
            m.M31 = s : m.M33 = c
            Return m
        End Function

        Public Shared Function RotationZ(ByVal angle As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            Dim m As Matrix = Matrix.Identity
            m.M11 = c : m.M12 = s
            m.M21 = -s : m.M22 = c
            Return m
        End Function

        Public Sub RotateZ(ByVal angle As Single)
            CopyFrom(RotationZ(angle))
        End Sub

        ''' <summary>Roll about Z, then pitch about X, then yaw about Y.</summary>
        Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Matrix
            Return Multiply(Multiply(RotationZ(roll), RotationX(pitch)), RotationY(yaw))
        End Function

        Public Sub RotateYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single)
            CopyFrom(RotationYawPitchRoll(yaw, pitch, roll))
        End Sub

        ''' <summary>The rotation a quaternion stands for (the quaternion is used as given, not normalized).</summary>
        Public Shared Function RotationQuaternion(ByVal quat As Quaternion) As Matrix
            Dim q As Quaternion = quat
            Dim m As Matrix = Matrix.Identity
            m.M11 = 1 - 2 * (q.Y * q.Y + q.Z * q.Z)
            m.M12 = 2 * (q.X * q.Y + q.Z * q.W)
            m.M13 = 2 * (q.X * q.Z - q.Y * q.W)
            m.M21 = 2 * (q.X * q.Y - q.Z * q.W)
            m.M22 = 1 - 2 * (q.X * q.X + q.Z * q.Z)
            m.M23 = 2 * (q.Y * q.Z + q.X * q.W)
            m.M31 = 2 * (q.X * q.Z + q.Y * q.W)
            m.M32 = 2 * (q.Y * q.Z - q.X * q.W)
            m.M33 = 1 - 2 * (q.X * q.X + q.Y * q.Y)
            Return m
        End Function

        ''' <summary>Left-handed view matrix looking from cameraPosition at cameraTarget.</summary>
        Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Dim zAxis As Vector3 = Vector3.Normalize(Vector3.Subtract(cameraTarget, cameraPosition))
            Dim xAxis As Vector3 = Vector3.Normalize(Vector3.Cross(cameraUpVector, zAxis))
            Dim yAxis As Vector3 = Vector3.Cross(zAxis, xAxis)
            Dim m As Matrix = Matrix.Identity
            m.M11 = xAxis.X : m.M12 = yAxis.X : m.M13 = zAxis.X
            m.M21 = xAxis.Y : m.M22 = yAxis.Y : m.M23 = zAxis.Y
            m.M31 = xAxis.Z : m.M32 = yAxis.Z : m.M33 = zAxis.Z
            m.M41 = -Vector3.Dot(xAxis, cameraPosition)
            m.M42 = -Vector3.Dot(yAxis, cameraPosition)
            m.M43 = -Vector3.Dot(zAxis, cameraPosition)
            Return m
        End Function

        ''' <summary>Left-handed perspective projection from a vertical field of view (radians).</summary>
        Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
            Dim yScale As Single = CSng(1 / Math.Tan(fieldOfViewY / 2))
            Dim m As New Matrix
            m.M11 = yScale / aspectRatio
            m.M22 = yScale
            m.M33 = zfarPlane / (zfarPlane - znearPlane)
            m.M34 = 1
            m.M43 = -znearPlane * zfarPlane / (zfarPlane - znearPlane)
            Return m
        End Function

        ''' <summary>Left-handed orthographic projection of the box left..right, bottom..top, znear..zfar.</summary>
        Public Shared Function OrthoOffCenterLH(ByVal left As Single, ByVal right As Single, ByVal bottom As Single, ByVal top As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
            Dim m As Matrix = Matrix.Identity
            m.M11 = 2 / (right - left)
            m.M22 = 2 / (top - bottom)
            m.M33 = 1 / (zfarPlane - znearPlane)
            m.M41 = (left + right) / (left - right)
            m.M42 = (top + bottom) / (bottom - top)
            m.M43 = znearPlane / (znearPlane - zfarPlane)
            Return m
        End Function

        ''' <summary>Makes this matrix flatten geometry onto a plane, as cast by a light (W = 0: directional, 1: point).</summary>
        Public Sub Shadow(ByVal light As Vector4, ByVal plane As Plane)
            Dim p As Plane = Plane.Normalize(plane)
            Dim sngDot As Single = p.A * light.X + p.B * light.Y + p.C * light.Z + p.D * light.W
            Dim sngP() As Single = {p.A, p.B, p.C, p.D}
            Dim sngL() As Single = {light.X, light.Y, light.Z, light.W}
            Dim sngM(3, 3) As Single
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    sngM(i, j) = CSng(IIf(i = j, sngDot, 0)) - sngP(i) * sngL(j)
                Next
            Next
            M11 = sngM(0, 0) : M12 = sngM(0, 1) : M13 = sngM(0, 2) : M14 = sngM(0, 3)
            M21 = sngM(1, 0) : M22 = sngM(1, 1) : M23 = sngM(1, 2) : M24 = sngM(1, 3)
            M31 = sngM(2, 0) : M32 = sngM(2, 1) : M33 = sngM(2, 2) : M34 = sngM(2, 3)
            M41 = sngM(3, 0) : M42 = sngM(3, 1) : M43 = sngM(3, 2) : M44 = sngM(3, 3)
        End Sub
    End Structure

End Namespace
