''' <summary>
''' A read-only list of GamePackInfo items that can be searched by UniqueID. The two-argument
''' TryGetValue always ignores case. Both overloads walk the items in order, so the first match
''' wins. When nothing matches they return False and leave Value unchanged.
''' </summary>
Public Class GamePackInfoCollection
    Inherits ObjectModel.ReadOnlyCollection(Of GamePackInfo)

    Friend Sub New(ByVal Items As IList(Of GamePackInfo))
        MyBase.New(Items)
    End Sub


    Public Function TryGetValue(ByVal UniuqeID As String, ByRef Value As GamePackInfo) As Boolean
        Return TryGetValue(UniuqeID, True, Value)
    End Function

    Public Function TryGetValue(ByVal UniuqeID As String, ByVal ignorecase As Boolean, ByRef Value As GamePackInfo) As Boolean
        Dim objItem As GamePackInfo

        Using objEnum As Collections.Generic.IEnumerator(Of GamePackInfo) = GetEnumerator()
            While objEnum.MoveNext
                objItem = objEnum.Current
                If String.Compare(objItem.UniqueID, UniuqeID, ignorecase) = 0 Then
                    Value = objItem
                    Return True
                End If
            End While
        End Using

        Return False
    End Function
End Class
