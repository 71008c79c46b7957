' Keeps two module-level lists, one of Sprite2D objects and one of Sprite3D objects, which callers
' fill, read and replace by zero-based index. The AddSprite, SetSprite and GetSprite overloads
' choose the list from the argument's type, so one call name serves both kinds. Members that take
' an index return False instead of throwing when it falls outside 0 to Count-1.
Imports System
Imports System.Collections
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTools.General


'''<group>Sprites</group>
'''<summary>Collection of functions and members for use with sprites.</summary>
Public Module Sprites
#Region " Variables "
    ' Private collection
    Friend mobj2DSprites As New ArrayList
    ''' <summary>
    ''' Shares its index space with GetNumberOf3DSprites and the Sprite3D overloads; the 2D list is
    ''' indexed separately.
    ''' </summary>
    Friend mobj3DSprites As New ArrayList
#End Region

    Public Sub RemoveAll2DSprites()
        mobj2DSprites.Clear()
    End Sub
    Public Sub RemoveAll3DSprites()
        mobj3DSprites.Clear()
    End Sub
    Public Sub RemoveAllSprites()
        mobj2DSprites.Clear()
        mobj3DSprites.Clear()
    End Sub
    Public Function GetNumberOf2DSprites() As Integer
        Return mobj2DSprites.Count
    End Function
    Public Function GetNumberOf3DSprites() As Integer
        Return mobj3DSprites.Count
    End Function
    ''' <summary>
    ''' After a removal, every later sprite moves down one place, so an index a caller saved for a
    ''' later sprite then points at the next one.
    ''' </summary>
    Public Function Remove2DSprite(ByVal Index As Integer) As Boolean
        If Index < 0 Then Return False
        If Index > mobj2DSprites.Count - 1 Then Return False
        mobj2DSprites.RemoveAt(Index)
        Return True
    End Function
    ''' <summary>
    ''' Index receives the position ArrayList.Add returns. With two sprites already stored, the new
    ''' one gets 2. The result is always True.
    ''' </summary>
    Public Function AddSprite(ByVal Value As Sprite2D, Optional ByRef Index As Integer = -1) As Boolean
        Index = mobj2DSprites.Add(Value)
        Return True
    End Function
    Public Function AddSprite(ByVal Value As Sprite3D, Optional ByRef Index As Integer = -1) As Boolean
        Index = mobj3DSprites.Add(Value)
        Return True
    End Function
    ''' <summary>
    ''' Replaces the entry in place, so other indices stay valid; it cannot append, because an index
    ''' equal to Count fails the bound check.
    ''' </summary>
    Public Function SetSprite(ByVal Index As Integer, ByVal Value As Sprite2D) As Boolean
        If Index < 0 Then Return False
        If Index > mobj2DSprites.Count - 1 Then Return False
        mobj2DSprites(Index) = Value
        Return True
    End Function
    Public Function SetSprite(ByVal Index As Integer, ByVal Value As Sprite3D) As Boolean
        If Index < 0 Then Return False
        If Index > mobj3DSprites.Count - 1 Then Return False
        mobj3DSprites(Index) = Value
        Return True
    End Function
    ''' <summary>
    ''' On failure Value keeps whatever the caller passed in, so check the Boolean before using it.
    ''' </summary>
    Public Function GetSprite(ByVal Index As Integer, ByRef Value As Sprite2D) As Boolean
        If Index < 0 Then Return False
        If Index > mobj2DSprites.Count - 1 Then Return False
        Value = mobj2DSprites(Index)
        Return True
    End Function
    Public Function GetSprite(ByVal Index As Integer, ByRef Value As Sprite3D) As Boolean
        If Index < 0 Then Return False
        If Index > mobj3DSprites.Count - 1 Then Return False
        Value = mobj3DSprites(Index)
        Return True
    End Function
End Module
