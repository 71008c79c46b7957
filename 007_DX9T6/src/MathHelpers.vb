Option Strict On
Option Explicit On
Option Infer Off

Imports Microsoft.DirectX

''' <summary>
''' Rotates Position about the point Axis. Axis (1,0,0), Position (2,0,0) and Rotation.X = pi/2 give
''' (1,0,-1).
''' </summary>
Public Module MathHelpers

  ''' <summary>
  ''' Rotate a vector around the specified axis.
  ''' </summary>
  ''' <param name="Axis">A vector representing the point the vector should rotate around.</param>
  ''' <param name="Position">A vector to be rotated.</param>
  ''' <param name="Rotation">A vector of the angles to rotate on (vector.X .Y .Z)</param>
  ''' <returns>The rotated position.</returns>
  ''' <remarks></remarks>
  Public Function RotateAroundAxis(ByVal Axis As Vector3, _
                                   ByVal Position As Vector3, _
                                   ByVal Rotation As Vector3, _
                            Optional ByVal YawPitchRoll As Boolean = True) As Vector3
    ' Create a matrix.
    Dim matResult As Matrix = Matrix.Identity
    ' Translate matrix to origin.
    Dim vecLoc As Vector3 = Vector3.Subtract(Position, Axis)
    ' Row-vector convention: the translation row is the offset from Axis, and the rotations that
    ' follow turn that offset.
    matResult.Multiply(Matrix.Translation(vecLoc))

    '  Do rotations
    If YawPitchRoll = True Then
      ' Here Rotation.X is yaw about Y, Rotation.Y is pitch about X and Rotation.Z is roll about
      ' Z.
      matResult.Multiply(Matrix.RotationYawPitchRoll(Rotation.X, _
                                                     Rotation.Y, _
                                                     Rotation.Z))
    Else
      ' With the flag off, the components act about the X, Y and Z axes in that order, so the same
      ' vector rotates differently.
      matResult.Multiply(Matrix.RotationX(Rotation.X))
      matResult.Multiply(Matrix.RotationY(Rotation.Y))
      matResult.Multiply(Matrix.RotationZ(Rotation.Z))
    End If

    '  Translate back to original loc.
    Dim vecResult As Vector3 = New Vector3(Axis.X + matResult.M41, _
                                           Axis.Y + matResult.M42, _
                                           Axis.Z + matResult.M43)
    ' Rows M41 to M43 hold the rotated offset, which is added back onto Axis.
    Return vecResult
  End Function
End Module
