''' <summary>
''' Dictionary of TKey to TValue that raises Before and After events around every change, like
''' GenericCollection; a Before listener can cancel it or alter the values used, and listeners'
''' exceptions are swallowed so they never abort the operation.
''' </summary>
<CLSCompliant(True)> Public Class GenericDictionary(Of TKey, TValue)
    Implements IDictionary(Of TKey, TValue), IDisposable

#Region " Events "

    ''' <summary>
    ''' The same args object goes to a Before event and its After event, so an After listener sees
    ''' the key, value or cancel flag that the Before listeners left in it.
    ''' </summary>
    Public Event BeforeAdded(ByVal sender As Object, ByVal e As CommonEventArgs.KeyValueEventArgs(Of TKey, TValue))
    Public Event AfterAdded(ByVal sender As Object, ByVal e As CommonEventArgs.KeyValueEventArgs(Of TKey, TValue))
    Public Event BeforeRemove(ByVal sender As Object, ByVal e As CommonEventArgs.KeyValueEventArgs(Of TKey, TValue))
    Public Event AfterRemove(ByVal sender As Object, ByVal e As CommonEventArgs.KeyValueEventArgs(Of TKey, TValue))
    Public Event BeforeChange(ByVal sender As Object, ByVal e As CommonEventArgs.KeyValueChangeEventArgs(Of TKey, TValue))
    Public Event AfterChange(ByVal sender As Object, ByVal e As CommonEventArgs.KeyValueChangeEventArgs(Of TKey, TValue))
    Public Event BeforeClear(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event AfterClear(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' Every read and write goes to this inner Dictionary, which uses the default equality comparer
    ''' for TKey; Count, Keys, Values and lookups come straight from it and raise no events.
    ''' </summary>
    Protected Friend mobjItems As New Dictionary(Of TKey, TValue)
    ''' <summary>
    ''' Defaults to True, so the values are disposed on Clear or Dispose unless this is turned off.
    ''' </summary>
    Protected Friend mblnCallDisposeOnItems As Boolean = True

#End Region

#Region " Properties "

    Public Overridable Property CallDisposeOnItems() As Boolean
        Get
            Return mblnCallDisposeOnItems
        End Get
        Set(ByVal value As Boolean)
            mblnCallDisposeOnItems = value
        End Set
    End Property

    Public Overridable ReadOnly Property Count() As Integer Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Count
        Get
            Return mobjItems.Count
        End Get
    End Property

    Public Overridable ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Setting a key that is not held adds it (with the Added events); setting one that is held
    ''' raises the Change events.
    ''' </summary>
    Public Overridable Default Property Item(ByVal key As TKey) As TValue Implements IDictionary(Of TKey, TValue).Item
        Get
            ' A key that is not held throws KeyNotFoundException here, as the inner Dictionary
            ' does; use TryGetValue to avoid that.
            Return mobjItems.Item(key)
        End Get
        Set(ByVal value As TValue)
            If Not mobjItems.ContainsKey(key) Then
                Add(key, value)
                Exit Property
            End If

            ' The args carry the stored value as old value and the assigned one as NewValue, so a
            ' BeforeChange listener can compare them or swap in a different NewValue.
            Dim objEventArgs As New CommonEventArgs.KeyValueChangeEventArgs(Of TKey, TValue)(mobjItems(key), value, key)

            Try
                RaiseEvent BeforeChange(Me, objEventArgs)
            Catch
            End Try

            If Not objEventArgs.Cancel Then
                ' The value is stored under the original key, whatever the args hold, and the
                ' replaced value is not disposed even when CallDisposeOnItems is True.
                mobjItems(key) = objEventArgs.NewValue

                Try
                    RaiseEvent AfterChange(Me, objEventArgs)
                Catch
                End Try
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property Keys() As ICollection(Of TKey) Implements IDictionary(Of TKey, TValue).Keys
        Get
            ' Returns the inner dictionary's live key view, so it reflects later adds and removes
            ' without raising any event.
            Return mobjItems.Keys
        End Get
    End Property

    Public Overridable ReadOnly Property Values() As ICollection(Of TValue) Implements IDictionary(Of TKey, TValue).Values
        Get
            Return mobjItems.Values
        End Get
    End Property

#End Region

#Region " Methods "

    Public Overridable Sub Add(ByVal item As KeyValuePair(Of TKey, TValue)) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Add
        DoAdd(item.Key, item.Value)
    End Sub

    Public Overridable Sub Add(ByVal key As TKey, ByVal value As TValue) Implements IDictionary(Of TKey, TValue).Add
        DoAdd(key, value)
    End Sub

    ''' <summary>
    ''' A key already held throws ArgumentException, as Dictionary does, after BeforeAdded.
    ''' </summary>
    Private Sub DoAdd(ByVal key As TKey, ByVal value As TValue)
        ' What gets stored is the Key and Value the args hold after BeforeAdded, so a listener's
        ' replacement is what lands in the dictionary.
        Dim objEventArgs As New CommonEventArgs.KeyValueEventArgs(Of TKey, TValue)(value, key)

        Try
            RaiseEvent BeforeAdded(Me, objEventArgs)
        Catch
        End Try

        If Not objEventArgs.Cancel Then
            ' A duplicate or null key throws here, after BeforeAdded has run, and AfterAdded is
            ' then not raised.
            mobjItems.Add(objEventArgs.Key, objEventArgs.Value)

            Try
                RaiseEvent AfterAdded(Me, objEventArgs)
            Catch
            End Try
        End If
    End Sub

    Public Overridable Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
        ' The same CancelEventArgs is passed on to AfterClear.
        Dim objEventArgs As New System.ComponentModel.CancelEventArgs(False)

        Try
            RaiseEvent BeforeClear(Me, objEventArgs)
        Catch
        End Try

        If Not objEventArgs.Cancel Then
            ' Values are disposed before the dictionary is emptied.
            If mblnCallDisposeOnItems Then DisposeItems()

            ' An empty dictionary still raises BeforeClear and AfterClear.
            mobjItems.Clear()

            Try
                RaiseEvent AfterClear(Me, objEventArgs)
            Catch
            End Try
        End If
    End Sub

    Private Sub DisposeItems()
        ' Typed as Object so the IDisposable check works for any TValue.
        Dim objItem As Object
        ' A value's Dispose must not add to or remove from this dictionary, since changing it
        ' while Values is enumerated throws InvalidOperationException.
        For Each objItem In mobjItems.Values
            If TypeOf objItem Is IDisposable Then
                DirectCast(objItem, IDisposable).Dispose()
            End If
        Next
    End Sub

    Public Overridable Function Contains(ByVal item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Contains
        ' Matches only when the key is held and its value equals item.Value by TValue's default
        ' equality comparer.
        Return DirectCast(mobjItems, ICollection(Of KeyValuePair(Of TKey, TValue))).Contains(item)
    End Function

    Public Overridable Function ContainsKey(ByVal key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).ContainsKey
        Return mobjItems.ContainsKey(key)
    End Function

    Public Overridable Sub CopyTo(ByVal array() As KeyValuePair(Of TKey, TValue), ByVal arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo
        DirectCast(mobjItems, ICollection(Of KeyValuePair(Of TKey, TValue))).CopyTo(array, arrayIndex)
    End Sub

    Public Overridable Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
        ' Enumerates the inner dictionary, so adding, removing or changing an entry while
        ' enumerating throws InvalidOperationException.
        Return mobjItems.GetEnumerator
    End Function

    ''' <summary>
    ''' Removes the pair only when the key holds that value.
    ''' </summary>
    Public Overridable Function Remove(ByVal item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Remove
        ' For example, holding ("a", 1), Remove(("a", 2)) returns False with no events, while
        ' Remove(("a", 1)) goes on to DoRemove and its events.
        If Not Contains(item) Then Return False
        Return DoRemove(item.Key)
    End Function

    Public Overridable Function Remove(ByVal key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).Remove
        Return DoRemove(key)
    End Function

    ''' <summary>
    ''' False when the key is not held or a listener cancels. The removed value is not disposed.
    ''' </summary>
    Private Function DoRemove(ByVal key As TKey) As Boolean
        Dim objValue As TValue
        ' A key that is not held returns False before BeforeRemove is raised.
        If Not mobjItems.TryGetValue(key, objValue) Then Return False
        Dim objEventArgs As New CommonEventArgs.KeyValueEventArgs(Of TKey, TValue)(objValue, key)

        Try
            RaiseEvent BeforeRemove(Me, objEventArgs)
        Catch
        End Try

        If objEventArgs.Cancel Then Return False
        ' The key removed is whatever the args hold after BeforeRemove; if no such key is held,
        ' the result is False and AfterRemove is not raised.
        If Not mobjItems.Remove(objEventArgs.Key) Then Return False

        Try
            RaiseEvent AfterRemove(Me, objEventArgs)
        Catch
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Only a lookup, so no events are raised.
    ''' </summary>
    Public Overridable Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean Implements IDictionary(Of TKey, TValue).TryGetValue
        Return mobjItems.TryGetValue(key, value)
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mobjItems.GetEnumerator
    End Function

#End Region

#Region " IDisposable Support "

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' With disposing False nothing is released; the object is only marked as disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If mblnCallDisposeOnItems Then DisposeItems()

                mobjItems.Clear()
                ' After this, members that use mobjItems throw NullReferenceException, so the
                ' dictionary cannot be used once disposed.
                mobjItems = Nothing
            End If
        End If
        ' Set in both branches, so a second call to Dispose does nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
