Imports System.Collections.Generic
Imports Microsoft.DirectX.Direct3D

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : Textures
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This module contains all functions to access the internal Textures
''' storage, handled using the Texture object of Direct 3D 9.
''' </summary>
''' -----------------------------------------------------------------------------
Public Module Textures

    ' Variables
    ' Internal Dictionary that holds all Textures
    Friend mobjTextures As New Dictionary(Of String, Texture)

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetNumberOfTextures
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the number of Textures in the storage
    ''' </summary>
    ''' <returns>Total number of objects</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetNumberOfTextures() As Integer

        Return mobjTextures.Count

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveAllTextures
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes all Textures from storage. Will call the dispose method of
    ''' every object.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub RemoveAllTextures(Optional ByVal CallDispose As Boolean = True)

        ' Call dispose
        If CallDispose = True Then
            ' Each texture is disposed during enumeration. The dictionary is only emptied after
            ' the loop, since changing it inside For Each would throw.
            For Each objValue As KeyValuePair(Of String, Texture) In mobjTextures
                objValue.Value.Dispose()
            Next objValue
        End If
        ' Runs regardless of CallDispose. With False, textures are only unlinked and stay the
        ' caller's to release.
        mobjTextures.Clear()

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveTexture
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes a Texture from storage
    ''' </summary>
    ''' <param name="Name">The name of the Texture</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function RemoveTexture(ByVal Name As String) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjTextures.ContainsKey(Name) Then Return False

        ' Only unlinked, not disposed, so the caller must release the texture.
        mobjTextures.Remove(Name)
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: AddTexture
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds a new Texture to storage
    ''' </summary>
    ''' <param name="Name">Name of the object</param>
    ''' <param name="Value">The Texture, represented by the Texture class</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function AddTexture(ByVal Name As String, ByVal Value As Texture) As Boolean

        If Name Is Nothing Then Return False
        ' A duplicate name returns False and keeps the existing texture.
        If mobjTextures.ContainsKey(Name) Then Return False

        ' Direct3D textures carry no name of their own, so the key is their only name and there is
        ' no rename path as for meshes.
        mobjTextures.Add(Name, Value)

        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetTexture
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Receives a reference to the Texture, represented by the Texture class
    ''' </summary>
    ''' <param name="Name">The name of the object</param>
    ''' <param name="Value">Returns a reference to the object</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetTexture(ByVal Name As String, ByRef Value As Texture) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjTextures.ContainsKey(Name) Then Return False

        ' On False, Value is not touched.
        Value = mobjTextures.Item(Name)
        Return True

    End Function

End Module
