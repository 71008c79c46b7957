' A typed list of IExample items stored in CollectionBase's inner list, plus a way to reorder
' them. Swapping by item looks up both positions with IndexOf and hands them to the index
' overload. That overload checks both indices, removes the two entries and reinserts them
' crosswise. Dispose only empties the list and does not dispose the items.
Imports DXTTesterExt
Public Class ExamplesCollection
    Inherits CollectionBase
    Implements IDisposable

    Public Sub Swap(ByVal Item1 As IExample, ByVal Item2 As IExample)

        Dim Index1 As Integer = IndexOf(Item1)
        Dim Index2 As Integer = IndexOf(Item2)

        ' IndexOf returns -1 when the item is not in the list, so an absent item is reported here
        ' rather than failing later in the index overload.
        If Index1 < 0 Or Index1 > (Count - 1) Then

            Throw New ArgumentOutOfRangeException("Item1", "The item was not previosly added to this collection.")

        End If

        If Index2 < 0 Or Index2 > (Count - 1) Then

            Throw New ArgumentOutOfRangeException("Item2", "The item was not previosly added to this collection.")

        End If

        ' The same item passed twice, or two items that compare Equal, leaves the list unchanged.
        If Index1 = Index2 Then Exit Sub

        Swap(Index1, Index2)

    End Sub

    Public Sub Swap(ByVal Index1 As Integer, ByVal Index2 As Integer)

        If Index1 < 0 Or Index1 > (Count - 1) Then

            Throw New ArgumentOutOfRangeException("Index1")

        End If

        If Index2 < 0 Or Index2 > (Count - 1) Then

            Throw New ArgumentOutOfRangeException("Index2")

        End If

        If Index1 = Index2 Then Exit Sub

        ' Ordering the indices matters because removal shifts later entries down by one, so the
        ' larger index must go first.
        Dim FirstIndex As Integer = CInt(IIf(Index1 < Index2, Index1, Index2))
        Dim LastIndex As Integer = CInt(IIf(Index1 > Index2, Index1, Index2))

        Dim Item1 As IExample = Me.Item(FirstIndex)
        Dim Item2 As IExample = Me.Item(LastIndex)

        ' For example, swapping 4 and 1 in [A,B,C,D,E]: removing 4 then 1 gives [A,C,D]. Inserting
        ' E at 1 gives [A,E,C,D], and inserting B at 4 gives [A,E,C,D,B].
        Remove(LastIndex)
        Remove(FirstIndex)

        ' Inserting at the smaller index first restores the list's length up to LastIndex, so the
        ' second insert lands in the original slot.
        Insert(FirstIndex, Item2)
        Insert(LastIndex, Item1)


    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        Clear()
    End Sub
#End Region


#Region " Collection Handling "
    Public Function Add(ByVal Item As IExample) As Integer
        Return MyBase.InnerList.Add(Item)
    End Function
    Public Function IndexOf(ByVal Item As IExample) As Integer
        Return MyBase.InnerList.IndexOf(Item)
    End Function
    Public Sub Insert(ByVal Index As Integer, ByVal Item As IExample)

        MyBase.InnerList.Insert(Index, Item)
    End Sub
    Default Public Property Item(ByVal Index As Integer) As IExample
        Get
            Return MyBase.InnerList.Item(Index)
        End Get
        Set(ByVal Value As IExample)
            MyBase.InnerList.Item(Index) = Value
        End Set
    End Property
    Public Sub Remove(ByVal Item As IExample)
        MyBase.InnerList.Remove(Item)

    End Sub

    Public Sub Remove(ByVal Index As Integer)
        MyBase.InnerList.RemoveAt(Index)

    End Sub
    Public Sub Remove(ByVal Index As Integer, ByVal Count As Integer)
        InnerList.RemoveRange(Index, Count)

    End Sub

    ''' <summary>
    ''' Walks the array from its last element to its first. If Indexes is in ascending order, larger
    ''' positions are removed before smaller ones, so no pending position shifts: {1,3} removes 3,
    ''' then 1.
    ''' </summary>
    Public Sub Remove(ByVal Indexes As Integer())
        For I As Integer = Indexes.GetUpperBound(0) To Indexes.GetLowerBound(0) Step -1
            Remove(Indexes(I))
        Next

    End Sub
#End Region

End Class
