Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports Microsoft.DirectX.Direct3D

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : MeshEx
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Extended mesh class, currently without members.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class MeshEx

End Class

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : Mesh
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This wrapper class represents a mesh, with shadable vertices, as well as
''' data storage for texture/material names used.
''' </summary>
''' -----------------------------------------------------------------------------
Public NotInheritable Class Mesh
    Implements System.IDisposable

#Region " DD8T Source "

    ''' <summary>
    ''' Kept equal to this object's key in Meshes.mobjMeshes. AddMesh writes it directly, so it does
    ''' not go through the re-keying setter.
    ''' </summary>
    Friend mstrName As String ' Default
    ''' <summary>
    ''' Holds names only. Disposing the mesh clears these lists but releases no material or texture.
    ''' </summary>
    Protected Friend mobjMaterials As New StringCollection
    Protected Friend mobjTextures As New StringCollection
    ''' <summary>
    ''' Released in Dispose. The D3DMesh setter swaps it without disposing the previous mesh, so the
    ''' caller keeps ownership of that one.
    ''' </summary>
    Protected Friend mobjMesh As Microsoft.DirectX.Direct3D.Mesh

#End Region

    Public Property D3DMesh() As Microsoft.DirectX.Direct3D.Mesh
        Get
            Return mobjMesh
        End Get
        Set(ByVal value As Microsoft.DirectX.Direct3D.Mesh)
            mobjMesh = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live collection, not a copy. After Dispose this property returns Nothing.
    ''' </summary>
    Public ReadOnly Property Materials() As StringCollection
        Get
            Return mobjMaterials
        End Get
    End Property

    Public ReadOnly Property Textures() As StringCollection
        Get
            Return mobjTextures
        End Get
    End Property

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            ' Validate Value
            If Value Is Nothing Then
                Throw New System.ArgumentNullException("Value")
            End If
            ' Whitespace-only names are rejected like Nothing. AddMesh does not make this check.
            If Value.Trim = String.Empty Then
                Throw New System.ArgumentNullException("Value")
            End If
            ' A name held by another stored mesh is refused before any entry is touched.
            If Meshes.mobjMeshes IsNot Nothing AndAlso _
               Meshes.mobjMeshes.ContainsKey(Value) AndAlso _
               Meshes.mobjMeshes.Item(Value) IsNot Me Then
                Throw New System.ArgumentException("An element with the same key already exists.", "Value")
            End If

            ' Remove object by its old key, if possible
            ' => Will not be called if Meshes.mobjMeshes == Nothing
            If Meshes.mobjMeshes IsNot Nothing AndAlso _
               mstrName IsNot Nothing Then
                ' Dropping the old key first keeps a single entry for this mesh across a rename.
                If Meshes.mobjMeshes.ContainsKey(mstrName) Then
                    Meshes.mobjMeshes.Remove(mstrName)
                End If
            End If

            ' Save new key
            mstrName = Value

            ' Re-add object by its new key, if possible
            ' => Will not be called if Meshes.mobjMeshes == Nothing
            If Meshes.mobjMeshes IsNot Nothing Then
                ' Setting Name always registers this mesh under the new key, even if it was never
                ' added. Dictionary.Add throws ArgumentException when the key is taken.
                Meshes.mobjMeshes.Add(mstrName, Me)
            End If
        End Set
    End Property

#Region "IDisposable Support"
    Private disposed As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' A second Dispose call finds the flag set and skips all cleanup.
        If Not Me.disposed Then
            If disposing Then
                If mobjMesh IsNot Nothing Then mobjMesh.Dispose()
                mobjMesh = Nothing

                ' Clear up these collections
                mobjMaterials.Clear()
                mobjTextures.Clear()
                ' The collections are emptied and dropped, so Materials and Textures return
                ' Nothing once disposed.
                mobjMaterials = Nothing
                mobjTextures = Nothing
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
''' Class	 : Meshes
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This module contains all functions to access the internal Meshes
''' storage, handled using the Mesh class.
''' </summary>
''' -----------------------------------------------------------------------------
Public Module Meshes

#Region "DX9T6 Source"
    ' Variables
    ' Internal Dictionary that holds all Meshes
    Friend mobjMeshes As New Dictionary(Of String, Mesh)
#End Region

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetNumberOfMeshs
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the number of Meshs in the storage
    ''' </summary>
    ''' <returns>Total number of objects</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetNumberOfMeshs() As Integer

        Return mobjMeshes.Count

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveAllMeshes
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes all Meshes from storage. Will call the dispose method of
    ''' every object.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub RemoveAllMeshes(Optional ByVal CallDispose As Boolean = True)

        ' Call dispose
        If CallDispose = True Then
            ' Each mesh is disposed during enumeration. The dictionary is only changed after the
            ' loop, since changing it inside For Each would throw.
            For Each objValue As KeyValuePair(Of String, Mesh) In mobjMeshes
                objValue.Value.Dispose()
            Next objValue
        End If
        ' Runs regardless of CallDispose. With False, meshes are only unlinked and stay the
        ' caller's to release.
        mobjMeshes.Clear()

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveMesh
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes a Mesh from storage
    ''' </summary>
    ''' <param name="Name">The name of the Mesh</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function RemoveMesh(ByVal Name As String) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjMeshes.ContainsKey(Name) Then Return False

        ' Only unlinked, not disposed. The caller owns the mesh afterwards.
        mobjMeshes.Remove(Name)
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: AddMesh
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds a new Mesh to storage
    ''' </summary>
    ''' <param name="Name">Name of the object</param>
    ''' <param name="Value">The Mesh, represented by the Mesh class</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function AddMesh(ByVal Name As String, ByVal Value As Mesh) As Boolean

        If Name Is Nothing Then Return False
        ' A duplicate name returns False and keeps the existing entry.
        If mobjMeshes.ContainsKey(Name) Then Return False

        ' Value must not be Nothing, because its name is written before it is stored.
        Value.mstrName = Name
        mobjMeshes.Add(Name, Value)

        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetMesh
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Receives a reference to the Mesh, represented by the Mesh class
    ''' </summary>
    ''' <param name="Name">The name of the object</param>
    ''' <param name="Value">Returns a reference to the object</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetMesh(ByVal Name As String, ByRef Value As Mesh) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjMeshes.ContainsKey(Name) Then Return False

        ' On False, Value is left as the caller passed it.
        Value = mobjMeshes.Item(Name)
        Return True

    End Function

End Module
