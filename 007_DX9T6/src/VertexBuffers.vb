Imports System.Collections.Generic
Imports Microsoft.DirectX.Direct3D

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : VertexBuffer
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This class represents a vertex buffer
''' </summary>
''' -----------------------------------------------------------------------------
Public NotInheritable Class VertexBuffer
    Implements System.IDisposable

#Region " DD8T Source "

    ''' <summary>
    ''' Kept equal to this object's key in VertexBuffers.mobjVertexBuffers. AddVertexBuffer writes
    ''' it directly, so naming there does not go through the re-keying setter below.
    ''' </summary>
    Friend mstrName As String ' Default
    ''' <summary>
    ''' Released by Dispose. Assigning a new buffer here does not dispose the previous one, so the
    ''' caller still owns anything swapped out.
    ''' </summary>
    Public Buffer As Microsoft.DirectX.Direct3D.VertexBuffer
    Public PrimitiveType As Microsoft.DirectX.Direct3D.PrimitiveType = Microsoft.DirectX.Direct3D.PrimitiveType.TriangleList
    Public PrimitiveCount As Integer = 0
    Public StartVertex As Integer = 0
    Public StreamIndex As Integer = 0
    Public StreamOffset As Integer = 0
#End Region

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            ' Validate Value
            If Value Is Nothing Then
                Throw New System.ArgumentNullException("Value")
            End If
            ' Whitespace-only names are rejected with the same exception as Nothing. Names passed
            ' to AddVertexBuffer skip this check.
            If Value.Trim = String.Empty Then
                Throw New System.ArgumentNullException("Value")
            End If
            If VertexBuffers.mobjVertexBuffers IsNot Nothing AndAlso _
               VertexBuffers.mobjVertexBuffers.ContainsKey(Value) AndAlso _
               Not Object.ReferenceEquals(VertexBuffers.mobjVertexBuffers.Item(Value), Me) Then
                Throw New System.ArgumentException("A vertex buffer with this name already exists.", "Value")
            End If

            ' Remove object by its old key, if possible
            ' => Will not be called if VertexBuffers.mobjVertexBuffers == Nothing
            If VertexBuffers.mobjVertexBuffers IsNot Nothing AndAlso _
               mstrName IsNot Nothing Then
                ' Dropping the old key first keeps a single entry for this object across a rename.
                If VertexBuffers.mobjVertexBuffers.ContainsKey(mstrName) AndAlso _
                   Object.ReferenceEquals(VertexBuffers.mobjVertexBuffers.Item(mstrName), Me) Then
                    VertexBuffers.mobjVertexBuffers.Remove(mstrName)
                End If
            End If

            ' Save new key
            mstrName = Value

            ' Re-add object by its new key, if possible
            ' => Will not be called if VertexBuffers.mobjVertexBuffers == Nothing
            If VertexBuffers.mobjVertexBuffers IsNot Nothing Then
                ' Setting Name always registers this object under the new key, even if it was
                ' never added. Dictionary.Add throws ArgumentException when the key is already
                ' taken.
                VertexBuffers.mobjVertexBuffers.Add(mstrName, Me)
            End If
        End Set
    End Property

#Region "IDisposable Support"
    Private disposed As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' A second Dispose call finds the flag set and does nothing.
        If Not Me.disposed Then
            If disposing Then
                ' The buffer is released only on the Dispose() path. The flag is set even when
                ' disposing is False.
                If Buffer IsNot Nothing Then Buffer.Dispose()
                Buffer = Nothing
            End If
        End If
        disposed = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : VertexBuffers
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This module contains all functions to access the internal Vertex Buffers
''' storage.
''' </summary>
''' -----------------------------------------------------------------------------
Public Module VertexBuffers

    ' Variables
    ' Internal Dictionary that holds all Vertex Buffers
    Friend mobjVertexBuffers As New Dictionary(Of String, VertexBuffer)

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetNumberOfVertexBuffers
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the number of Vertex Buffers in the storage
    ''' </summary>
    ''' <returns>Total number of objects</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetNumberOfVertexBuffers() As Integer

        Return mobjVertexBuffers.Count

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveAllVertexBuffers
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes all Vertex Buffers from storage. Will call the dispose method of
    ''' every object.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub RemoveAllVertexBuffers(Optional ByVal CallDispose As Boolean = True)

        ' Call dispose
        If CallDispose = True Then
            ' Each object is disposed during enumeration. The dictionary itself is not changed
            ' inside the loop, because changing it there would make For Each throw.
            For Each objValue As KeyValuePair(Of String, VertexBuffer) In mobjVertexBuffers
                objValue.Value.Dispose()
            Next objValue
        End If
        ' Runs whether or not CallDispose is set. With False, the store is only emptied and
        ' callers must release the buffers themselves.
        mobjVertexBuffers.Clear()

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveVertexBuffer
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes a Vertex Buffer from storage
    ''' </summary>
    ''' <param name="Name">The name of the Vertex Buffer</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function RemoveVertexBuffer(ByVal Name As String) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjVertexBuffers.ContainsKey(Name) Then Return False

        ' The entry is only unlinked, not disposed. The caller owns the buffer afterwards.
        mobjVertexBuffers.Remove(Name)
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: AddVertexBuffer
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds a new Vertex Buffer to storage
    ''' </summary>
    ''' <param name="Name">Name of the object</param>
    ''' <param name="Value">The VertexBuffer, represented by the VertexBuffer class</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function AddVertexBuffer(ByVal Name As String, ByVal Value As VertexBuffer) As Boolean

        If Name Is Nothing Then Return False
        ' A duplicate name returns False rather than throwing, and the existing entry is left
        ' untouched.
        If mobjVertexBuffers.ContainsKey(Name) Then Return False

        ' Value must not be Nothing, because its name is written before it is stored.
        Value.mstrName = Name
        mobjVertexBuffers.Add(Name, Value)

        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: SetVertexBuffer
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to re-define a stored Vertex Buffer
    ''' </summary>
    ''' <param name="Name">The name of the object</param>
    ''' <param name="Value">The VertexBuffer, represented by the VertexBuffer class</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function SetVertexBuffer(ByVal Name As String, ByVal Value As VertexBuffer) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjVertexBuffers.ContainsKey(Name) Then Return False

        ' The new object's own mstrName is set to the key it is stored under.
        If Value IsNot Nothing Then Value.mstrName = Name
        mobjVertexBuffers.Item(Name) = Value
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetVertexBuffer
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Receives a reference to the Vertex Buffer, represented by the VertexBuffer class
    ''' </summary>
    ''' <param name="Name">The name of the object</param>
    ''' <param name="Value">Returns a reference to the object</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetVertexBuffer(ByVal Name As String, ByRef Value As VertexBuffer) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjVertexBuffers.ContainsKey(Name) Then Return False

        ' On False, Value is left exactly as the caller passed it.
        Value = mobjVertexBuffers.Item(Name)
        Return True

    End Function

End Module
