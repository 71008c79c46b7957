' Keeps a list of camera name strings behind an IList interface that raises events around each
' change. Add, Insert, Remove, RemoveAt and the indexer setter raise a cancellable Before event,
' make the change, then raise an After event. Add, Insert and the indexer read the value back from
' the argument object after the Before event, so a handler can cancel the change or rewrite it.
' Clear raises Before and After events but passes no arguments. Every raise is wrapped in
' Try/Catch, so an exception from a handler is swallowed and never reaches the caller. Reads,
' Contains, CopyTo and enumeration go straight to the inner list.
Imports System.ComponentModel

Public Class CamerasCollection
    Implements IList(Of String)
    Public Event BeforeAdded(ByVal sender As Object, ByVal e As CommonEventArgs.StringEventArgs)
    Public Event AfterAdded(ByVal sender As Object, ByVal e As CommonEventArgs.StringEventArgs)
    Public Event BeforeInsert(ByVal sender As Object, ByVal e As IndexStringEventArgs)
    Public Event AfterInsert(ByVal sender As Object, ByVal e As IndexStringEventArgs)
    Public Event BeforeRemove(ByVal sender As Object, ByVal e As IndexStringEventArgs)
    Public Event AfterRemove(ByVal sender As Object, ByVal e As IndexStringEventArgs)
    Public Event BeforeChange(ByVal sender As Object, ByVal e As IndexStringChangeEventArgs)
    Public Event AfterChange(ByVal sender As Object, ByVal e As IndexStringEventArgs)
    Public Event BeforeClear(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event AfterClear(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Backing list; it is Friend-visible, so code in the same assembly can change it without
    ''' raising any of these events.
    ''' </summary>
    Protected Friend mobjCameras As New List(Of String)

    Public Sub Add(ByVal item As String) Implements System.Collections.Generic.ICollection(Of String).Add
        Dim e As New CommonEventArgs.StringEventArgs(item)
        Try : RaiseEvent BeforeAdded(Me, e) : Catch : End Try
        ' Cancel leaves the list unchanged; otherwise e.Value is stored, so a BeforeAdded handler
        ' can substitute a different string.
        If e.Cancel Then e = Nothing : Exit Sub
        mobjCameras.Add(e.Value)
        Try : RaiseEvent AfterAdded(Me, e) : Catch : End Try
        e = Nothing
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of String).Clear
        ' Handlers receive Nothing as the event arguments, so there is no Cancel flag and a clear
        ' cannot be vetoed.
        Try : RaiseEvent BeforeClear(Me, Nothing) : Catch : End Try
        mobjCameras.Clear()
        Try : RaiseEvent AfterClear(Me, Nothing) : Catch : End Try
    End Sub

    Public Function Contains(ByVal item As String) As Boolean Implements System.Collections.Generic.ICollection(Of String).Contains
        Return mobjCameras.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As String, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of String).CopyTo
        mobjCameras.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of String).Count
        Get
            Return mobjCameras.Count
        End Get
    End Property
    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of String).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(ByVal item As String) As Boolean Implements System.Collections.Generic.ICollection(Of String).Remove
        Dim i As Integer = mobjCameras.IndexOf(item)
        ' An item not in the list returns the default False without raising any event.
        If i = -1 Then Exit Function
        Dim e As New IndexStringEventArgs(item, i)
        Try : RaiseEvent BeforeRemove(Me, e) : Catch : End Try
        If e.Cancel Then e = Nothing : Return False
        ' Removes the first occurrence of e.Value, not the element at index i, so a handler that
        ' changes Value changes which string goes, yet the function still returns True.
        mobjCameras.Remove(e.Value)
        Try : RaiseEvent AfterRemove(Me, e) : Catch : End Try
        e = Nothing
        Return True
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator
        Return mobjCameras.GetEnumerator
    End Function

    Public Function IndexOf(ByVal item As String) As Integer Implements System.Collections.Generic.IList(Of String).IndexOf
        Return mobjCameras.IndexOf(item)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As String) Implements System.Collections.Generic.IList(Of String).Insert
        Dim e As New IndexStringEventArgs(item, index)
        Try : RaiseEvent BeforeInsert(Me, e) : Catch : End Try
        If e.Cancel Then e = Nothing : Exit Sub
        ' Uses e.Index and e.Value so BeforeInsert can redirect the insert; an index below 0 or
        ' above Count throws from the inner list after BeforeInsert has already run.
        mobjCameras.Insert(e.Index, e.Value)
        Try : RaiseEvent AfterInsert(Me, e) : Catch : End Try
        e = Nothing
    End Sub

    Default Public Property Item(ByVal index As Integer) As String Implements System.Collections.Generic.IList(Of String).Item
        Get
            Return mobjCameras.Item(index)
        End Get
        Set(ByVal value As String)
            Dim e As IndexStringChangeEventArgs
            Dim str As String
            Try
                ' Reading the old value first makes a bad index throw before any event is raised.
                str = mobjCameras.Item(index)
            Catch ex As Exception
                Throw ex
            End Try
            ' Assigning the current value returns with no events; VB string equality also treats
            ' Nothing and an empty string as equal, so swapping one for the other returns here
            ' too.
            If value = str Then Exit Property
            e = New IndexStringChangeEventArgs(str, value, index)
            Try : RaiseEvent BeforeChange(Me, e) : Catch : End Try
            If e.Cancel Then e = Nothing : Exit Property
            ' A handler that sets NewValue back to the old string also ends the change, and
            ' AfterChange is not raised.
            If str = e.NewValue Then Exit Property
            mobjCameras.Item(index) = e.NewValue
            ' AfterChange gets a fresh argument holding only the new value and the index; the old
            ' value is not passed on.
            Try : RaiseEvent AfterChange(Me, New IndexStringEventArgs(e.NewValue, index)) : Catch : End Try
            e = Nothing
        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of String).RemoveAt
        Dim e As IndexStringEventArgs
        Try
            ' Building the argument reads the item, so an out-of-range index throws before
            ' BeforeRemove is raised.
            e = New IndexStringEventArgs(mobjCameras.Item(index), index)
        Catch ex As Exception
            Throw ex
        End Try
        Try : RaiseEvent BeforeRemove(Me, e) : Catch : End Try
        If e.Cancel Then e = Nothing : Exit Sub
        ' Removes by the original index; unlike Insert, any change a handler makes to e.Index or
        ' e.Value does not affect what is removed, though AfterRemove reports e.Value.
        mobjCameras.RemoveAt(index)
        Try : RaiseEvent AfterRemove(Me, New IndexStringEventArgs(e.Value, index)) : Catch : End Try
        e = Nothing
    End Sub

    ''' <summary>
    ''' Non-generic IEnumerable support, returning the same inner list enumerator as the generic
    ''' version.
    ''' </summary>
    Private Function System_Collections_Generic_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return CType(mobjCameras.GetEnumerator, System.Collections.IEnumerator)
    End Function
End Class
