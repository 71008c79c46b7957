' Registry of Mesh objects by name, shared with the Mesh class, whose Name setter edits the same
' table. Lookups go through ContainsKey first, so unknown names yield False or Nothing instead of
' exceptions. Index access into a mesh's material and texture name lists is probed in a Try block
' before use.
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Holds the meshes by name.
''' </summary>
Public Module Meshes

    Friend mobjMeshes As New Dictionary(Of String, Mesh)

    ''' <summary>
    ''' The key and the mesh's own Name change together.
    ''' </summary>
    Public Function ChangeMeshName(ByRef Name As String, ByVal Value As String) As Boolean


        If mobjMeshes.ContainsKey(Name) = False Then Return False
        If mobjMeshes.ContainsKey(Value) = True Then Return False

        Dim tmpMesh As Mesh = mobjMeshes.Item(Name)
        mobjMeshes.Remove(Name)
        mobjMeshes.Add(Value, tmpMesh)
        ' The field is written directly because the Name setter would add the mesh to the table
        ' again, and the Add just above would make that a duplicate key.
        tmpMesh.mstrName = Value

        Return True

    End Function


    Public Function MeshExists(ByVal Name As String) As Boolean

        Return mobjMeshes.ContainsKey(Name)

    End Function


    ''' <summary>
    ''' An empty table yields a zero-length array; always returns True.
    ''' </summary>
    Public Function GetMeshNames(ByRef Names() As String) As Boolean

        Names = Nothing
        ReDim Names(0 To (mobjMeshes.Count - 1))
        mobjMeshes.Keys.CopyTo(Names, 0)

        Return True

    End Function


    Public Function GetNumberOfMeshs() As Integer

        Return mobjMeshes.Count

    End Function

    ''' <summary>
    ''' Disposes only each wrapper's inner mesh that is still live, not the wrapper itself, then
    ''' empties the table whether or not disposal ran.
    ''' </summary>
    Public Sub RemoveAllMeshes(Optional ByVal CallDispose As Boolean = True)

        If CallDispose = True Then
            For Each tmpMesh As Mesh In mobjMeshes.Values
                If tmpMesh.Mesh IsNot Nothing AndAlso tmpMesh.Mesh.Disposed = False Then
                    tmpMesh.Mesh.Dispose()
                End If
            Next
        End If

        mobjMeshes.Clear()

    End Sub

    ''' <summary>
    ''' Drops the entry without disposing anything; the mesh keeps its old name.
    ''' </summary>
    Public Function RemoveMesh(ByVal Name As String) As Boolean

        If mobjMeshes.ContainsKey(Name) = False Then Return False
        mobjMeshes.Remove(Name)
        Return True

    End Function

    ''' <summary>
    ''' Value must not be Nothing. The name goes into the field rather than through Name, so the
    ''' mesh is not registered twice.
    ''' </summary>
    Public Function AddMesh(ByVal Name As String, ByVal Value As Mesh) As Boolean

        If mobjMeshes.ContainsKey(Name) = True Then Return False
        Value.mstrName = Name
        mobjMeshes.Add(Name, Value)
        Return True

    End Function

    Public Function ReturnMesh(ByVal Name As String) As Mesh

        If mobjMeshes.ContainsKey(Name) = False Then Return Nothing
        Return mobjMeshes.Item(Name)

    End Function

    Public Function GetMesh(ByVal Name As String, ByRef Value As Mesh) As Boolean

        If mobjMeshes.ContainsKey(Name) = False Then Return False
        Value = mobjMeshes.Item(Name)
        Return True

    End Function

    ''' <summary>
    ''' The first read inside Try only checks that Index is within the list. An out-of-range index
    ''' returns False and leaves Value unchanged.
    ''' </summary>
    Public Function GetMeshMaterial(ByVal Name As String, ByVal Index As Integer, ByRef Value As String) As Boolean

        Dim tmpValue As String

        If mobjMeshes.ContainsKey(Name) = False Then Return False

        With mobjMeshes.Item(Name)

            Try
                tmpValue = .Materials.Item(Index)
            Catch
                Return False
            End Try

            Value = .Materials.Item(Index)

        End With

        Return True

    End Function

    ''' <summary>
    ''' Only replaces an existing slot: the probe read fails for an index at or past the count, so
    ''' this never appends.
    ''' </summary>
    Public Function SetMeshMaterial(ByVal Name As String, ByVal Index As Integer, ByVal Value As String) As Boolean

        Dim tmpValue As String


        If mobjMeshes.ContainsKey(Name) = False Then Return False

        With mobjMeshes.Item(Name)

            Try
                tmpValue = .Materials.Item(Index)
            Catch
                Return False
            End Try

            .Materials.Item(Index) = Value

        End With

        Return True

    End Function

    ''' <summary>
    ''' Same probe-then-read pattern as GetMeshMaterial, on the texture list.
    ''' </summary>
    Public Function GetMeshTexture(ByVal Name As String, ByVal Index As Integer, ByRef Value As String) As Boolean

        Dim tmpValue As String

        If mobjMeshes.ContainsKey(Name) = False Then Return False

        With mobjMeshes.Item(Name)

            Try
                tmpValue = .Textures.Item(Index)
            Catch
                Return False
            End Try

            Value = .Textures.Item(Index)

        End With

        Return True

    End Function

    ''' <summary>
    ''' Same probe-then-write pattern as SetMeshMaterial, on the texture list.
    ''' </summary>
    Public Function SetMeshTexture(ByVal Name As String, ByVal Index As Integer, ByVal Value As String) As Boolean

        Dim tmpValue As String


        If mobjMeshes.ContainsKey(Name) = False Then Return False

        With mobjMeshes.Item(Name)

            Try
                tmpValue = .Textures.Item(Index)
            Catch
                Return False
            End Try

            .Textures.Item(Index) = Value

        End With

        Return True

    End Function

   
End Module
