' Rotates a point about a pivot. The offset from the pivot is placed in a translation matrix and
' multiplied by a rotation; the rotated offset is then read from the translation row and added
' back to the pivot.
Imports Microsoft.DirectX

Public Module MathHelpers

    ''' <summary>
    ''' Rotation holds yaw, pitch and roll in radians in X, Y and Z. Example: pivot (0,0,0), point
    ''' (1,0,0) and Rotation (pi/2,0,0) give (0,0,-1).
    ''' </summary>
    Public Function RotateAroundAxis(ByVal Axis As Vector3, ByVal Position As Vector3, ByVal Rotation As Vector3, Optional ByVal YawPitchRoll As Boolean = True) As Vector3

        Dim newMatrix As Matrix
        newMatrix = Matrix.Identity
        Dim adjustedPosition As Vector3 = Vector3.Subtract(Position, Axis)

        newMatrix.Multiply(Matrix.Translation(adjustedPosition))

        If YawPitchRoll Then
            newMatrix.Multiply(Matrix.RotationYawPitchRoll(Rotation.X, Rotation.Y, Rotation.Z))
        Else
            newMatrix.Multiply(Matrix.RotationZ(Rotation.Z))
            newMatrix.Multiply(Matrix.RotationY(Rotation.Y))
            newMatrix.Multiply(Matrix.RotationX(Rotation.X))
        End If

        Return New Vector3(Axis.X + newMatrix.M41, Axis.Y + newMatrix.M42, Axis.Z + newMatrix.M43)

    End Function

    ''' <summary>
    ''' X, Y and Z are read as plain angles, just as in the Vector3 overload; W is never used.
    ''' </summary>
    Public Function RotateAroundAxis(ByVal Axis As Vector3, ByVal Position As Vector3, ByVal Rotation As Quaternion, _
Optional ByVal YawPitchRoll As Boolean = True) As Vector3

        Dim newMatrix As Matrix
        newMatrix = Matrix.Identity
        Dim adjustedPosition As Vector3 = Vector3.Subtract(Position, Axis)

        newMatrix.Multiply(Matrix.Translation(adjustedPosition))


        If YawPitchRoll Then
            newMatrix.Multiply(Matrix.RotationQuaternion(Quaternion.RotationYawPitchRoll(Rotation.X, Rotation.Y, Rotation.Z)))
        Else
            newMatrix.Multiply(Matrix.RotationZ(Rotation.Z))
            newMatrix.Multiply(Matrix.RotationY(Rotation.Y))
            newMatrix.Multiply(Matrix.RotationX(Rotation.X))
        End If

        Return New Vector3(Axis.X + newMatrix.M41, Axis.Y + newMatrix.M42, Axis.Z + newMatrix.M43)

    End Function

End Module
