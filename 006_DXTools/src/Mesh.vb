' Wraps a Direct3D mesh together with lists of material and texture names, and keeps its own entry
' in the shared mesh table in step with its Name. Setting Name moves the table entry from the old
' name to the new one. Dispose releases the inner mesh and the name lists.
Imports Microsoft.DirectX.Direct3D

Public Class Mesh
    Implements IDisposable

    Friend mstrName As String
    ''' <summary>
    ''' Plain string lists; nothing here checks them against the material or texture tables.
    ''' </summary>
    Protected Friend mobjMaterials As New Specialized.StringCollection
    Protected Friend mobjTextures As New Specialized.StringCollection
    Protected Friend mobjMesh As BaseMesh
    Private disposed As Boolean = False

    Public Property Mesh() As BaseMesh
        Get
            Return mobjMesh
        End Get
        Set(ByVal Value As BaseMesh)
            mobjMesh = Value
        End Set
    End Property

    Public ReadOnly Property Materials() As Specialized.StringCollection
        Get
            Return mobjMaterials
        End Get
    End Property


    Public ReadOnly Property Textures() As Specialized.StringCollection
        Get
            Return mobjTextures
        End Get
    End Property


    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)

            ' REQUIRE
            If Value Is Nothing Then Throw New ArgumentNullException("Value")
            ' Blank or whitespace-only names are rejected with the same exception as Nothing.
            If Value.Trim = String.Empty Then Throw New ArgumentNullException("Value")
            ' END REQUIRE

            If Not mobjMeshes Is Nothing AndAlso mobjMeshes.ContainsKey(Value) AndAlso Not mobjMeshes(Value) Is Me Then
                Throw New ArgumentException("A mesh with that name already exists.", "Value")
            End If
            ' A name held by another mesh was refused above, so reusing this mesh's own name just
            ' removes and re-adds its entry.
            If Not mobjMeshes Is Nothing Then
                If Not mstrName Is Nothing Then
                    If mobjMeshes.ContainsKey(mstrName) = True Then
                        mobjMeshes.Remove(mstrName)
                    End If
                End If
            End If


            mstrName = Value

            If Not mobjMeshes Is Nothing Then
                ' Assigning Name registers the mesh even if it was never added through AddMesh.
                mobjMeshes.Add(mstrName, Me)
            End If

        End Set

    End Property


    ' IDisposable
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If Not mobjMesh Is Nothing Then
                    mobjMesh.Dispose()
                End If
                mobjMesh = Nothing
                mobjMaterials.Clear()
                mobjTextures.Clear()
                mobjMaterials = Nothing
                mobjTextures = Nothing
            End If
        End If
        ' The flag is set outside the disposing branch, so a second Dispose call does nothing.
        Me.disposed = True
    End Sub

    ' End IDisposable
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


End Class
