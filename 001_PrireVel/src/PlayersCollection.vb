''' <summary>
''' Wraps a List(Of Player) as an IList and raises a Before and an After event around each change:
''' add, insert, remove, replace by index and clear. Each Before handler except BeforeClear receives
''' an event-arguments object whose Cancel flag can stop the change, and the stored value is read
''' back from that object after the handler runs. Exceptions thrown by any handler are caught and
''' discarded, so a failing subscriber neither aborts the change nor reaches the caller. Reads,
''' searches, copying and enumeration go straight to the inner list without events.
''' </summary>
Public Class PlayersCollection
    Implements IList(Of Player)

    Public Event BeforeAdded(ByVal sender As Object, ByVal e As PlayerEventArgs)
    Public Event AfterAdded(ByVal sender As Object, ByVal e As PlayerEventArgs)

    Public Event BeforeInsert(ByVal sender As Object, ByVal e As IndexPlayerEventArgs)
    Public Event AfterInsert(ByVal sender As Object, ByVal e As IndexPlayerEventArgs)

    Public Event BeforeRemove(ByVal sender As Object, ByVal e As IndexPlayerEventArgs)
    Public Event AfterRemove(ByVal sender As Object, ByVal e As IndexPlayerEventArgs)

    Public Event BeforeChange(ByVal sender As Object, ByVal e As IndexPlayerChangeEventArgs)
    Public Event AfterChange(ByVal sender As Object, ByVal e As IndexPlayerEventArgs)

    Public Event BeforeClear(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event AfterClear(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Protected Friend, so code in the same assembly or in subclasses can change the list directly
    ''' and bypass every event.
    ''' </summary>
    Protected Friend mobjPlayers As List(Of Player)
    Public Sub New()
        MyBase.New()
        mobjPlayers = New List(Of Player)
    End Sub
    ''' <summary>
    ''' Builds one PlayerEventArgs and passes the same instance to BeforeAdded and AfterAdded; the
    ''' value appended is taken from it after BeforeAdded returns.
    ''' </summary>
    Public Sub Add(ByVal item As Player) Implements System.Collections.Generic.ICollection(Of Player).Add
        Dim objEventArgs As PlayerEventArgs

        objEventArgs = New PlayerEventArgs(item)

        Try
            RaiseEvent BeforeAdded(Me, objEventArgs)
        Catch
        End Try

        'Return now if we were canceled
        If objEventArgs.Cancel Then objEventArgs = Nothing : Return

        'Add the object
        mobjPlayers.Add(objEventArgs.Value)

        Try
            RaiseEvent AfterAdded(Me, objEventArgs)
        Catch
        End Try

        'Clean up event object
        objEventArgs = Nothing
    End Sub

    ''' <summary>
    ''' Clear cannot be cancelled; both events are raised with Nothing as their arguments, so
    ''' handlers must not read e.
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of Player).Clear
        Try
            RaiseEvent BeforeClear(Me, Nothing)
        Catch
        End Try

        mobjPlayers.Clear()

        Try
            RaiseEvent AfterClear(Me, Nothing)
        Catch
        End Try
    End Sub

    Public Function Contains(ByVal item As Player) As Boolean Implements System.Collections.Generic.ICollection(Of Player).Contains
        Return mobjPlayers.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As Player, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of Player).CopyTo
        mobjPlayers.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of Player).Count
        Get
            Return mobjPlayers.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of Player).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Looks the item up first so the event can carry its index; an absent item returns Nothing,
    ''' which converts to False, without raising any event.
    ''' </summary>
    Public Function Remove(ByVal item As Player) As Boolean Implements System.Collections.Generic.ICollection(Of Player).Remove
        Dim intIndex As Integer, objEventArgs As IndexPlayerEventArgs

        'Get the index of the item
        intIndex = mobjPlayers.IndexOf(item)
        'Item doesn't exist, return false
        If intIndex = -1 Then Return Nothing

        'Build a new remove event argument
        objEventArgs = New IndexPlayerEventArgs(item, intIndex)

        Try
            RaiseEvent BeforeRemove(Me, objEventArgs)
        Catch
        End Try

        'Return now if we were canceled
        If objEventArgs.Cancel Then objEventArgs = Nothing : Return False

        'Remove the object
        mobjPlayers.Remove(objEventArgs.Value)

        ' The same arguments object used for BeforeRemove is passed on, so AfterRemove sees the
        ' index the item had before removal.
        Try
            RaiseEvent AfterRemove(Me, objEventArgs)
        Catch
        End Try

        'Clean up event object
        objEventArgs = Nothing
        Return True
    End Function

    Public Function GetEnumerator() As IEnumerator(Of Player) Implements System.Collections.Generic.IEnumerable(Of Player).GetEnumerator
        Return mobjPlayers.GetEnumerator
    End Function

    Public Function IndexOf(ByVal item As Player) As Integer Implements System.Collections.Generic.IList(Of Player).IndexOf
        Return mobjPlayers.IndexOf(item)
    End Function

    ''' <summary>
    ''' Index and value are read back from the event arguments after BeforeInsert, and index
    ''' checking is left to List.Insert, which throws for an index outside 0 to Count.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal item As Player) Implements System.Collections.Generic.IList(Of Player).Insert
        Dim objEventArgs As IndexPlayerEventArgs

        objEventArgs = New IndexPlayerEventArgs(item, index)

        Try
            RaiseEvent BeforeInsert(Me, objEventArgs)
        Catch
        End Try

        'Return now if we were canceled
        If objEventArgs.Cancel Then objEventArgs = Nothing : Return

        'Insert the object
        mobjPlayers.Insert(objEventArgs.Index, objEventArgs.Value)

        Try
            RaiseEvent AfterInsert(Me, objEventArgs)
        Catch
        End Try

        'Clean up event object
        objEventArgs = Nothing
    End Sub

    ''' <summary>
    ''' The setter does nothing when the same instance is assigned, raises BeforeChange with old and
    ''' new values, and stores the NewValue from the arguments unless it is then the old instance;
    ''' AfterChange receives a fresh IndexPlayerEventArgs rather than the change arguments.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As Player Implements System.Collections.Generic.IList(Of Player).Item
        Get
            Return mobjPlayers.Item(index)
        End Get
        Set(ByVal value As Player)
            Dim objOldValue As Player
            Dim objEventArgs As IndexPlayerChangeEventArgs

            ' Reading the old value first makes an out-of-range index throw before any event is
            ' raised.
            Try
                objOldValue = mobjPlayers.Item(index)
            Catch ex As Exception
                Throw ex
            End Try

            'Check to see if the value is different
            If value Is objOldValue Then Return

            'Create the eventargs object
            objEventArgs = New IndexPlayerChangeEventArgs(objOldValue, value, index)

            Try
                RaiseEvent BeforeChange(Me, objEventArgs)
            Catch
            End Try

            'Return now if we were canceled
            If objEventArgs.Cancel Then objEventArgs = Nothing : Return

            'Make sure that the new value really was changed
            If objOldValue Is objEventArgs.NewValue Then Return

            'Set the new value
            mobjPlayers.Item(index) = objEventArgs.NewValue

            Try
                RaiseEvent AfterChange(Me, New IndexPlayerEventArgs(objEventArgs.NewValue, index))
            Catch
            End Try

            'Clean up event object
            objEventArgs = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Captures the current item and index before BeforeRemove, so an out-of-range index throws
    ''' before any handler runs; AfterRemove gets a new arguments object with the same item and
    ''' index.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of Player).RemoveAt
        Dim objEventArgs As IndexPlayerEventArgs

        Try
            objEventArgs = New IndexPlayerEventArgs(mobjPlayers.Item(index), index)

        Catch ex As Exception
            Throw ex
        End Try

        Try
            RaiseEvent BeforeRemove(Me, objEventArgs)
        Catch
        End Try

        'Return now if we were canceled
        If objEventArgs.Cancel Then objEventArgs = Nothing : Return

        'Remove the object
        mobjPlayers.RemoveAt(index)

        Try
            RaiseEvent AfterRemove(Me, New IndexPlayerEventArgs(objEventArgs.Value, index))
        Catch
        End Try

        'Clean up event object
        objEventArgs = Nothing
    End Sub

    ''' <summary>
    ''' Non-generic enumerator required by IEnumerable; it returns the inner list's enumerator, so
    ''' changing the collection during enumeration throws as List does.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mobjPlayers.GetEnumerator
    End Function
End Class
