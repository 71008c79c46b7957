''' <summary>
''' Wraps a private List(Of T) behind IList(Of T) and raises a Before/After event pair around each
''' change made through its members. Each Before event gets an args object whose Cancel flag is
''' checked afterwards; the change then uses the value and, for inserts, the index read back from
''' that args. The same args object goes to the After event. Any exception from a handler is caught
''' and ignored, so a failing listener never stops the change. Clear and Dispose call Dispose on
''' items that implement IDisposable while CallDisposeOnItems is True, and Dispose leaves the inner
''' list as Nothing, so the collection cannot be used afterwards.
''' </summary>
<CLSCompliant(True)> Public Class GenericCollection(Of T)
    Implements IList(Of T), IDisposable

#Region " Events "

    Public Event BeforeAdded(ByVal sender As Object, ByVal e As CommonEventArgs.ValueEventArgs(Of T))
    Public Event AfterAdded(ByVal sender As Object, ByVal e As CommonEventArgs.ValueEventArgs(Of T))
    Public Event BeforeInsert(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueEventArgs(Of T))
    Public Event AfterInsert(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueEventArgs(Of T))
    Public Event BeforeRemove(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueEventArgs(Of T))
    Public Event AfterRemove(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueEventArgs(Of T))
    Public Event BeforeChange(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueChangeEventArgs(Of T))
    Public Event AfterChange(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueChangeEventArgs(Of T))
    Public Event BeforeClear(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event AfterClear(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' Holds the items; subclasses and code in the same assembly can change it directly, which
    ''' raises none of the events.
    ''' </summary>
    Protected Friend mobjItems As New List(Of T)
    ''' <summary>
    ''' Defaults to True, so Clear and Dispose dispose the items they drop unless a caller turns
    ''' this off first.
    ''' </summary>
    Protected Friend mblnCallDisposeOnItems As Boolean = True

#End Region

#Region " Properties "

    ''' <summary>
    ''' Only read by later Clear and Dispose calls; items already removed are not affected.
    ''' </summary>
    Public Overridable Property CallDisposeOnItems() As Boolean
        Get
            Return mblnCallDisposeOnItems
        End Get
        Set(ByVal value As Boolean)
            mblnCallDisposeOnItems = value
        End Set
    End Property

    Public Overridable ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of T).Count
        Get
            Return mobjItems.Count
        End Get
    End Property

    Public Overridable ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The getter raises no events.
    ''' </summary>
    Public Overridable Default Property Item(ByVal index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item
        Get
            Return mobjItems.Item(index)
        End Get
        Set(ByVal value As T)
            ' Reading the old value first means an out-of-range index throws before BeforeChange
            ' is raised.
            Dim objEventArgs As New CommonEventArgs.IndexValueChangeEventArgs(Of T)(mobjItems(index), value, index)

            Try
                ' If a handler throws, the change still goes ahead unless Cancel was set before
                ' the throw.
                RaiseEvent BeforeChange(Me, objEventArgs)
            Catch
            End Try

            ' When cancelled, the stored item stays as it was and AfterChange is not raised.
            If objEventArgs.Cancel Then
                objEventArgs = Nothing
            Else
                ' Stores NewValue as left in the args after the listeners ran, not necessarily the
                ' value passed in.
                mobjItems(index) = objEventArgs.NewValue

                Try
                    RaiseEvent AfterChange(Me, objEventArgs)
                Catch
                End Try

                objEventArgs = Nothing
            End If
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overridable Sub Add(ByVal item As T) Implements System.Collections.Generic.ICollection(Of T).Add
        ' Duplicates and Nothing are stored like any other value, as List(Of T) allows them.
        Dim objEventArgs As New CommonEventArgs.ValueEventArgs(Of T)(item)

        Try
            RaiseEvent BeforeAdded(Me, objEventArgs)
        Catch
        End Try

        If objEventArgs.Cancel Then
            objEventArgs = Nothing
        Else
            mobjItems.Add(objEventArgs.Value)

            Try
                RaiseEvent AfterAdded(Me, objEventArgs)
            Catch
            End Try

            objEventArgs = Nothing
        End If
    End Sub

    Public Overridable Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
        ' Starts uncancelled, so Clear goes ahead unless a BeforeClear listener sets Cancel.
        Dim objEventArgs As New System.ComponentModel.CancelEventArgs(False)
        Dim objItem As Object

        Try
            RaiseEvent BeforeClear(Me, objEventArgs)
        Catch
        End Try

        If objEventArgs.Cancel Then
            objEventArgs = Nothing
        Else
            ' Items are disposed before the list is emptied, so AfterClear listeners find an empty
            ' list. An object held twice is disposed twice.
            If mblnCallDisposeOnItems Then
                For Each objItem In mobjItems
                    If TypeOf objItem Is IDisposable Then
                        DirectCast(objItem, IDisposable).Dispose()
                    End If
                Next
            End If

            mobjItems.Clear()

            Try
                RaiseEvent AfterClear(Me, objEventArgs)
            Catch
            End Try

            objEventArgs = Nothing
        End If
    End Sub

    Public Overridable Function Contains(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains
        Return mobjItems.Contains(item)
    End Function

    Public Overridable Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo
        mobjItems.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Enumerates the inner list directly; changing the collection during a For Each makes the next
    ''' MoveNext throw.
    ''' </summary>
    Public Overridable Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        Return mobjItems.GetEnumerator
    End Function

    Public Overridable Function Remove(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Remove
        ' The index is taken before BeforeRemove runs and is -1 when the item is absent.
        Dim objEventArgs As New CommonEventArgs.IndexValueEventArgs(Of T)(item, mobjItems.IndexOf(item))

        ' BeforeRemove is raised even when the item is absent. With items a and b, Remove(c)
        ' raises BeforeRemove with c and index -1, then returns False without raising AfterRemove.
        Try
            RaiseEvent BeforeRemove(Me, objEventArgs)
        Catch
        End Try

        If objEventArgs.Cancel Then
            objEventArgs = Nothing
            Return False
        Else
            ' Removes the first match of the value left in the event args after listeners ran, not
            ' necessarily the argument. False when no such item was held.
            If Not mobjItems.Remove(objEventArgs.Value) Then Return False

            Try
                ' The args still carry the index taken at the start, which may not match the
                ' removed item's position if a listener changed Value.
                RaiseEvent AfterRemove(Me, objEventArgs)
            Catch
            End Try

            objEventArgs = Nothing
            Return True
        End If
    End Function

    Public Overridable Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
        ' Reading the item first means an out-of-range index throws before any event is raised.
        Dim objEventArgs As New CommonEventArgs.IndexValueEventArgs(Of T)(mobjItems.Item(index), index)

        Try
            RaiseEvent BeforeRemove(Me, objEventArgs)
        Catch
        End Try

        If objEventArgs.Cancel Then
            objEventArgs = Nothing
        Else
            ' Removes at the original index; a changed Index or Value in the args has no effect
            ' here.
            mobjItems.RemoveAt(index)

            Try
                RaiseEvent AfterRemove(Me, objEventArgs)
            Catch
            End Try

            objEventArgs = Nothing
        End If
    End Sub

    Public Overridable Function IndexOf(ByVal item As T) As Integer Implements System.Collections.Generic.IList(Of T).IndexOf
        Return mobjItems.IndexOf(item)
    End Function

    Public Overridable Sub Insert(ByVal index As Integer, ByVal item As T) Implements System.Collections.Generic.IList(Of T).Insert
        Dim objEventArgs As New CommonEventArgs.IndexValueEventArgs(Of T)(item, index)

        Try
            RaiseEvent BeforeInsert(Me, objEventArgs)
        Catch
        End Try

        If objEventArgs.Cancel Then
            objEventArgs = Nothing
        Else
            ' Uses the index left in the args after the listeners ran. With Count 3, index 3
            ' appends and index 4 throws, after BeforeInsert has already been raised.
            mobjItems.Insert(objEventArgs.Index, objEventArgs.Value)

            Try
                RaiseEvent AfterInsert(Me, objEventArgs)
            Catch
            End Try

            objEventArgs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Serves the non-generic IEnumerable from the same inner list.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mobjItems.GetEnumerator
    End Function

#End Region

#Region " IDisposable Support "

    ''' <summary>
    ''' Makes a second Dispose call do nothing, so the items are disposed only once.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' dispose managed state (managed objects).
                If mblnCallDisposeOnItems Then
                    Dim objItem As Object

                    For Each objItem In mobjItems
                        If TypeOf objItem Is IDisposable Then
                            DirectCast(objItem, IDisposable).Dispose()
                        End If
                    Next
                End If

                mobjItems.Clear()
                mobjItems = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) releases nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this instance, as cleanup is
        ' already done.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
