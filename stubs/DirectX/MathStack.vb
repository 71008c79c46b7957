' Stand-in for Managed DirectX 9: MatrixStack (Microsoft.DirectX) and the Geometry helpers
' (Microsoft.DirectX.Direct3D) that the project calls. Real math, as D3DX does it.
Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX

    ''' <summary>A stack of matrices that starts with one identity matrix. The Rotate/Translate calls
    ''' multiply the top on the right (about the world origin), as ID3DXMatrixStack does.</summary>
    Partial Public Class MatrixStack
        Implements IDisposable

        Private mobjStack As New Stack(Of Matrix)

        Public Sub New()
            mobjStack.Push(Matrix.Identity)
        End Sub

        Public ReadOnly Property Top() As Matrix
            Get
                Return mobjStack.Peek()
            End Get
        End Property

        ''' <summary>Pushes a copy of the top matrix.</summary>
        Public Sub Push()
            mobjStack.Push(mobjStack.Peek())
        End Sub

        ''' <summary>Removes the top matrix; the last one stays.</summary>
        Public Sub Pop()
            If mobjStack.Count > 1 Then mobjStack.Pop()
        End Sub

        Public Sub LoadIdentity()
            mobjStack.Pop()
            mobjStack.Push(Matrix.Identity)
        End Sub

        Private Sub MultiplyTop(ByVal right As Matrix)
            mobjStack.Push(Matrix.Multiply(mobjStack.Pop(), right))
        End Sub

        Public Sub RotateYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single)
            MultiplyTop(Matrix.RotationYawPitchRoll(yaw, pitch, roll))
        End Sub

        Public Sub Translate(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            MultiplyTop(Matrix.Translation(x, y, z))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mobjStack.Clear()
            mobjStack.Push(Matrix.Identity)
        End Sub
    End Class

End Namespace

Namespace Microsoft.DirectX.Direct3D

    Partial Public NotInheritable Class Geometry

        Private Sub New()
        End Sub

        Public Shared Function DegreeToRadian(ByVal degree As Single) As Single
            Return CSng(degree * Math.PI / 180.0)
        End Function

        ''' <summary>The smallest box holding every vertex position of points (an array of vertex
        ''' structures whose first three floats are the position, as the vertex format lays them out).</summary>
        Public Shared Sub ComputeBoundingBox(ByVal points As Array, ByVal vertexFormat As VertexFormats, ByRef min As Vector3, ByRef max As Vector3)
            Dim intSize As Integer = Marshal.SizeOf(points.GetType().GetElementType())
            Dim ptrBuffer As IntPtr = Marshal.AllocHGlobal(intSize)
            Dim sngPos(2) As Single
            Try
                min = New Vector3(Single.MaxValue, Single.MaxValue, Single.MaxValue)
                max = New Vector3(Single.MinValue, Single.MinValue, Single.MinValue)
                For Each objPoint As Object In points
                    Marshal.StructureToPtr(objPoint, ptrBuffer, False)
                    Marshal.Copy(ptrBuffer, sngPos, 0, 3)
                    min = New Vector3(Math.Min(min.X, sngPos(0)), Math.Min(min.Y, sngPos(1)), Math.Min(min.Z, sngPos(2)))
                    max = New Vector3(Math.Max(max.X, sngPos(0)), Math.Max(max.Y, sngPos(1)), Math.Max(max.Z, sngPos(2)))
                Next
            Finally
                Marshal.FreeHGlobal(ptrBuffer)
            End Try
        End Sub
    End Class

End Namespace
