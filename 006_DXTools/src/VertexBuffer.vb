Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Wraps a Direct3D vertex buffer with its draw settings and keeps it registered by Name in
''' VertexBuffers.mobjVertexBuffers.
''' </summary>
Public NotInheritable Class VertexBuffer
    Implements IDisposable

    '[- Class Managment -]
    Friend mstrName As String
    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then Throw New System.ArgumentNullException("Value")
            ' A name made only of whitespace is rejected the same way as Nothing.
            If Value.Trim = String.Empty Then Throw New System.ArgumentNullException("Value")

            ' A name held by another buffer is rejected before anything is changed
            If Not VertexBuffers.mobjVertexBuffers Is Nothing Then
                If VertexBuffers.mobjVertexBuffers.ContainsKey(Value) AndAlso Not VertexBuffers.mobjVertexBuffers(Value) Is Me Then
                    Throw New System.ArgumentException("An item with the same key has already been added.", "Value")
                End If
            End If

            ' Remove the old entry
            If Not VertexBuffers.mobjVertexBuffers Is Nothing Then
                If Not mstrName Is Nothing Then
                    If VertexBuffers.mobjVertexBuffers.ContainsKey(mstrName) Then
                        VertexBuffers.mobjVertexBuffers.Remove(mstrName)
                    End If
                End If
            End If

            ' Set
            mstrName = Value

            ' Readd
            If Not VertexBuffers.mobjVertexBuffers Is Nothing Then
                ' The old key is removed before this Add. A new name held by another buffer was
                ' rejected above, before the old entry was removed and mstrName changed.
                VertexBuffers.mobjVertexBuffers.Add(mstrName, Me)
            End If

        End Set
    End Property

    '[- Parameters -]
    Public Buffer As Microsoft.DirectX.Direct3D.VertexBuffer
    Public PrimitiveType As Direct3D.PrimitiveType = Direct3D.PrimitiveType.TriangleList
    Public PrimitiveCount As Integer = 0
    Public StartVertex As Integer = 0
    Public StreamIndex As Integer = 0
    Public StreamOffset As Integer = 0

    '[- Dispose -]
    Private disposed As Boolean = False
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposed = False Then
            If disposing Then
                If Not Buffer Is Nothing Then Buffer.Dispose()
                Buffer = Nothing
            End If
        End If
        ' The flag is set even when disposing is False, so later Dispose calls never touch Buffer.
        disposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

End Class
