' Stand-in for Managed DirectX 9 (Microsoft.DirectX): the math types Vector2, Vector3, Vector4,
' Quaternion, Plane and Matrix, with the members the project calls. The math is real and follows
' D3DX: left-handed, row vectors (v * M), Multiply(a, b) = a x b, RotationYawPitchRoll = roll (Z),
' then pitch (X), then yaw (Y). Instance methods change the value in place; the instance builders of
' Matrix (Translate, Scale, RotateZ, RotateYawPitchRoll, Shadow) replace the matrix as D3DX's builders do.
Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX

    <StructLayout(LayoutKind.Sequential)> _
    Partial Public Structure Vector2
        Public X As Single
        Public Y As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single)
            X = valueX
            Y = valueY
        End Sub

        Public Shared Function Lerp(ByVal left As Vector2, ByVal right As Vector2, ByVal interpolater As Single) As Vector2
            Return New Vector2(left.X + (right.X - left.X) * interpolater, left.Y + (right.Y - left.Y) * interpolater)
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Partial Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
            X = valueX
            Y = valueY
            Z = valueZ
        End Sub

        Private Sub CopyFrom(ByVal source As Vector3)
            X = source.X
            Y = source.Y
            Z = source.Z
        End Sub

        Public Shared ReadOnly Property Empty() As Vector3
            Get
                Return New Vector3(0, 0, 0)
            End Get
        End Property

        Public Function Length() As Single
            Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z))
        End Function

        ''' <summary>Scales the vector to length 1 in place (a zero vector stays zero).</summary>
        Public Sub Normalize()
            CopyFrom(Normalize(Me))
        End Sub

        Public Shared Function Normalize(ByVal source As Vector3) As Vector3
            Dim sngLength As Single = source.Length()
            If sngLength = 0 Then Return New Vector3(0, 0, 0)
            Return New Vector3(source.X / sngLength, source.Y / sngLength, source.Z / sngLength)
        End Function

        Public Sub Add(ByVal source As Vector3)
            CopyFrom(Add(Me, source))
        End Sub

        Public Shared Function Add(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(left.X + right.X, left.Y + right.Y, left.Z + right.Z)
        End Function

        Public Shared Function Subtract(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(left.X - right.X, left.Y - right.Y, left.Z - right.Z)
        End Function

        Public Sub Multiply(ByVal s As Single)
            CopyFrom(Multiply(Me, s))
        End Sub

        Public Shared Function Multiply(ByVal source As Vector3, ByVal f As Single) As Vector3
            Return New Vector3(source.X * f, source.Y * f, source.Z * f)
        End Function

        Public Shared Function Dot(ByVal left As Vector3, ByVal right As Vector3) As Single
            Return left.X * right.X + left.Y * right.Y + left.Z * right.Z
        End Function

        Public Shared Function Cross(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(left.Y * right.Z - left.Z * right.Y, _
                               left.Z * right.X - left.X * right.Z, _
                               left.X * right.Y - left.Y * right.X)
        End Function

        Public Shared Function Lerp(ByVal left As Vector3, ByVal right As Vector3, ByVal interpolater As Single) As Vector3
            Return New Vector3(left.X + (right.X - left.X) * interpolater, _
                               left.Y + (right.Y - left.Y) * interpolater, _
                               left.Z + (right.Z - left.Z) * interpolater)
        End Function

        ''' <summary>(X, Y, Z, 1) * M, divided by the resulting W.</summary>
        Public Shared Function TransformCoordinate(ByVal source As Vector3, ByVal sourceMatrix As Matrix) As Vector3
            Dim m As Matrix = sourceMatrix
            Dim sngW As Single = source.X * m.M14 + source.Y * m.M24 + source.Z * m.M34 + m.M44
            Dim vecOut As New Vector3(source.X * m.M11 + source.Y * m.M21 + source.Z * m.M31 + m.M41, _
                                      source.X * m.M12 + source.Y * m.M22 + source.Z * m.M32 + m.M42, _
                                      source.X * m.M13 + source.Y * m.M23 + source.Z * m.M33 + m.M43)
            ' When the resulting W is 0, this stub returns the point undivided. D3DX's
            ' TransformCoordinate divides by W even then, which gives infinite or NaN coordinates.
            ' Skipping the division when W is 1 gives the same result either way.
            If sngW <> 0 AndAlso sngW <> 1 Then vecOut = Multiply(vecOut, 1 / sngW)
            Return vecOut
        End Function

        Public Shared Operator +(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return Add(left, right)
        End Operator

        Public Shared Operator -(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return Subtract(left, right)
        End Operator
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Partial Public Structure Vector4
        Public X As Single
        Public Y As Single
        Public Z As Single
        Public W As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single, ByVal valueW As Single)
            X = valueX
            Y = valueY
            Z = valueZ
            W = valueW
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Partial Public Structure Quaternion
        Public X As Single
        Public Y As Single
        Public Z As Single
        Public W As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single, ByVal valueW As Single)
            X = valueX
            Y = valueY
            Z = valueZ
            W = valueW
        End Sub

        ''' <summary>The rotation roll (about Z), then pitch (about X), then yaw (about Y), as a unit quaternion.</summary>
        Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Quaternion
            Dim sy As Double = Math.Sin(yaw / 2), cy As Double = Math.Cos(yaw / 2)
            Dim sp As Double = Math.Sin(pitch / 2), cp As Double = Math.Cos(pitch / 2)
            Dim sr As Double = Math.Sin(roll / 2), cr As Double = Math.Cos(roll / 2)
            Return New Quaternion(CSng(cy * sp * cr + sy * cp * sr), _
                                  CSng(sy * cp * cr - cy * sp * sr), _
                                  CSng(cy * cp * sr - sy * sp * cr), _
                                  CSng(cy * cp * cr + sy * sp * sr))
        End Function
    End Structure

    ''' <summary>The plane A*x + B*y + C*z + D = 0.</summary>
    <StructLayout(LayoutKind.Sequential)> _
    Partial Public Structure Plane
        Public A As Single
        Public B As Single
        Public C As Single
        Public D As Single

        Public Sub New(ByVal valueA As Single, ByVal valueB As Single, ByVal valueC As Single, ByVal valueD As Single)
            A = valueA
            B = valueB
            C = valueC
            D = valueD
        End Sub

        ''' <summary>The plane scaled so that its normal (A, B, C) has length 1.</summary>
        Public Shared Function Normalize(ByVal p As Plane) As Plane
            Dim sngLength As Single = CSng(Math.Sqrt(p.A * p.A + p.B * p.B + p.C * p.C))
            If sngLength = 0 Then Return New Plane(0, 0, 0, 0)
            Return New Plane(p.A / sngLength, p.B / sngLength, p.C / sngLength, p.D / sngLength)
        End Function
    End Structure

End Namespace
