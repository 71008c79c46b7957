''' <summary>
''' A collection designed for commonly-used resources
''' </summary>
Public Class ResourceCollection(Of TKey, TValue, TSource)
    Implements Collections.Generic.IDictionary(Of TKey, TValue), IDisposable

    ''' <summary>
    ''' Notifies classes that the item is about to be added.
    ''' </summary>
    ''' <param name="sender">Who called this event</param>
    ''' <param name="e">Event argument</param>
    Public Event BeforeAdded(ByVal sender As Object, _
                             ByVal e As KeyValueSourceEventArgs(Of TKey, TValue, TSource))
    ''' <summary>
    ''' Notifies anybody that the item has been added
    ''' </summary>
    ''' <param name="sender">The object that raised the event</param>
    ''' <param name="e">The event arguments</param>
    Public Event AfterAdded(ByVal sender As Object, _
                            ByVal e As KeyValueSourceEventArgs(Of TKey, TValue, TSource))
    ''' <summary>
    ''' Notifies classes that the item is about to be removed.
    ''' </summary>
    ''' <param name="sender">Who called this event</param>
    ''' <param name="e">Event argument</param>
    Public Event BeforeRemove(ByVal sender As Object, _
                              ByVal e As KeyValueSourceEventArgs(Of TKey, TValue, TSource))
    ''' <summary>
    ''' Notifies anybody that the item has been removed
    ''' </summary>
    ''' <param name="sender">The object that raised the event</param>
    ''' <param name="e">The event arguments</param>
    Public Event AfterRemove(ByVal sender As Object, _
                             ByVal e As KeyValueSourceEventArgs(Of TKey, TValue, TSource))

    ''' <summary>
    ''' Notifies classes that the item is about to be changed.
    ''' </summary>
    ''' <param name="sender">Who called this event</param>
    ''' <param name="e">Event argument</param>
    ''' <remarks>An item is changed when the index is set</remarks>
    Public Event BeforeChange(ByVal sender As Object, _
                              ByVal e As KeyValueSourceChangeEventArgs(Of TKey, TValue, TSource))
    ''' <summary>
    ''' Notifies anybody that the item has been changed
    ''' </summary>
    ''' <param name="sender">The object that raised the event</param>
    ''' <param name="e">The event arguments</param>
    ''' <remarks>An item is changed when the index is set</remarks>
    Public Event AfterChange(ByVal sender As Object, _
                             ByVal e As KeyValueSourceChangeEventArgs(Of TKey, TValue, TSource))

    ''' <summary>
    ''' A BeforeClear handler can set Cancel to True, which leaves every item in place and means
    ''' AfterClear is not raised.
    ''' </summary>
    Public Event BeforeClear(ByVal sender As Object, _
                             ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event AfterClear(ByVal sender As Object, _
                            ByVal e As EventArgs)
    ''' <summary>
    ''' A handler can set Cancel to True to keep the current source.
    ''' </summary>
    Public Event BeforeSourceChange(ByVal sender As Object, _
                                    ByVal e As CommonEventArgs.KeyValueChangeEventArgs(Of TKey, TSource))
    ''' <summary>
    ''' Notifies anybody that a source has been changed
    ''' </summary>
    ''' <param name="sender">What raised the event</param>
    ''' <param name="e">The arguments of the event</param>
    Public Event AfterSourceChange(ByVal sender As Object, _
                                   ByVal e As CommonEventArgs.KeyValueChangeEventArgs(Of TKey, TSource))
    ''' <summary>
    ''' Each key here must also be in mobjItemSources. Add, Remove, Clear and Dispose change both
    ''' dictionaries together, the Item setter changes only the value, and the Source setter changes
    ''' only the source.
    ''' </summary>
    Protected Friend mobjItems As Collections.Generic.Dictionary(Of TKey, TValue) = New Collections.Generic.Dictionary(Of TKey, TValue)
    Protected Friend mobjItemSources As Collections.Generic.Dictionary(Of TKey, TSource) = New Collections.Generic.Dictionary(Of TKey, TSource)

    ''' <summary>
    ''' Whether to call Dispose on all items
    ''' </summary>
    ''' <value>The value to set it to</value>
    ''' <returns>Whether to dispose items agtheering.</returns>
    Public Overridable Property CallDisposeOnItems() As Boolean
        Get
            Return mblnCallDisposeOnItems
        End Get
        Set(ByVal value As Boolean)
            ' This takes effect at the next Clear or Dispose. Remove never disposes the item it
            ' drops.
            mblnCallDisposeOnItems = value
        End Set
    End Property
    ''' <summary>
    ''' Whether to call dispose on the items
    ''' </summary>
    ''' <remarks>If this is an issue when reloading certain gadgets
    ''' then we can turn it off.</remarks>
    Protected Friend mblnCallDisposeOnItems As Boolean = True
    ''' <summary>
    ''' Adds an item to the collection
    ''' </summary>
    ''' <remarks>This is not implemented</remarks>
    Private Sub System_Collections_Generic_ICollection_Add(ByVal item As System.Collections.Generic.KeyValuePair(Of TKey, TValue)) Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Add
        Throw New NotImplementedException()
    End Sub
    ''' <summary>
    ''' Gets the source where a resource was added
    ''' </summary>
    ''' <param name="Key">The resource to lookup</param>
    ''' <returns>The source where it came from</returns>
    ''' <remarks>This is a handy feature to have,
    ''' especially when the theme can change.</remarks>
    Public Function GetSource(ByVal Key As TKey) As TSource
        ' A missing key throws KeyNotFoundException, as the Source getter does.
        Return mobjItemSources.Item(Key)
    End Function

    ''' <summary>
    ''' Adds an item to the <c>Coll</c>ection
    ''' </summary>
    ''' <param name="Key">The name of the item.</param>
    ''' <param name="Item">The item to be added.</param>
    ''' <param name="Source">The theme from where the resource is loaded</param>
    Public Overloads Sub Add(ByVal Source As TSource, _
                             ByVal Key As TKey, _
                             ByVal Item As TValue)
        ' These arguments are built before anything is stored, so BeforeAdded handlers can still
        ' cancel. AfterAdded gets the same object.
        Dim evt As KeyValueSourceEventArgs(Of TKey, TValue, TSource) = New KeyValueSourceEventArgs(Of TKey, TValue, TSource)(Item, Key, Source)
        ' An exception from a handler is swallowed and the add goes on. Any handlers after the one
        ' that threw are not called.
        Try
            RaiseEvent BeforeAdded(Me, evt)
        Catch
        End Try
        If evt.Cancel Then
            evt = Nothing
            Exit Sub
        End If
        ' A duplicate or Nothing key throws here, after BeforeAdded has already been raised.
        ' Because items are added before sources, a throw leaves both dictionaries unchanged.
        mobjItems.Add(Key, Item)
        mobjItemSources.Add(Key, Source)
        Try
            RaiseEvent AfterAdded(Me, evt)
        Catch
        End Try
        evt = Nothing
    End Sub

    ''' <summary>
    ''' Clears (removes all items from) the collection
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Clear
        ' The clear starts uncancelled, so only a BeforeClear handler can stop it.
        Dim evt As System.ComponentModel.CancelEventArgs = New System.ComponentModel.CancelEventArgs(False)
        Try
            RaiseEvent BeforeClear(Me, evt)
        Catch
        End Try
        If evt.Cancel Then
            evt = Nothing
            Exit Sub
        End If
        ' Every IDisposable value is disposed, even one that is still in use elsewhere. No
        ' BeforeRemove or AfterRemove is raised for the items cleared.
        If mblnCallDisposeOnItems Then
            Dim objItem As Object
            For Each objItem In mobjItems.Values
                If TypeOf objItem Is IDisposable Then
                    CType(objItem, IDisposable).Dispose()
                End If
            Next
        End If
        mobjItems.Clear()
        mobjItemSources.Clear()
        Try
            ' AfterClear gets the same CancelEventArgs that BeforeClear used.
            RaiseEvent AfterClear(Me, evt)
        Catch
        End Try
        evt = Nothing
    End Sub

    ''' <summary>
    ''' Returns whether the key of the pair is in the collection
    ''' </summary>
    Public Function _
    Contains(ByVal item As System.Collections.Generic.KeyValuePair(Of TKey, TValue)) _
    As Boolean Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Contains
        ' Only the key is compared and the pair's value is ignored. A pair (k, anything) matches
        ' if k is stored.
        Return mobjItems.ContainsKey(item.Key)
    End Function

    ''' <summary>
    ''' Not implemented
    ''' </summary>
    Private Sub System_Collections_Generic_ICollection_CopyTo(ByVal array() As System.Collections.Generic.KeyValuePair(Of TKey, TValue), _
                                                              ByVal arrayIndex As Integer) _
                                                              Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).CopyTo
    End Sub

    ''' <summary>
    ''' Contains a count of all the items
    ''' </summary>
    ''' <value>Should be read-only</value>
    ''' <returns>The current number of items</returns>
    ''' <remarks>Carefully monitor the indexes of the items.</remarks>
    Public ReadOnly Property Count() As Integer _
    Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Count
        Get
            Return mobjItems.Count
        End Get
    End Property

    ''' <summary>
    ''' Not implemented
    ''' </summary>
    ''' <value>False in all cases</value>
    ''' <returns>Whether the Coll(ection) is read-only</returns>
    ''' <remarks>In entries where this property is not implemented,
    ''' assume that the Coll(ection) is not read-only.</remarks>
    Private ReadOnly Property System_Collections_Generic_ICollection_IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).IsReadOnly
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Removes the item with the key of the pair
    ''' </summary>
    Private Function System_Collections_Generic_ICollection_Remove(ByVal item As System.Collections.Generic.KeyValuePair(Of TKey, TValue)) As Boolean Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Remove
        ' The entry is removed by key alone, and the pair's value is not compared.
        Return Remove(item.Key)
    End Function

    ''' <summary>
    ''' Not iomplemented
    ''' </summary>
    Private Sub _
    System_Collections_Generic_IDictionary_Add(ByVal key As TKey, ByVal value As TValue) _
    Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Add
    End Sub
    ''' <summary>
    ''' Returns whether the key is in the collection.
    ''' </summary>
    ''' <param name="key">The key to search for.</param>
    ''' <returns>True if it is in the Coll(ection); False if it is not.</returns>
    Public Function ContainsKey(ByVal key As TKey) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).ContainsKey
        Return mobjItems.ContainsKey(key)
    End Function

    ''' <summary>
    ''' Retrieves or sets an item in the Coll(ection)
    ''' </summary>
    ''' <param name="key">The index of the item.</param>
    ''' <value>The value to set.</value>
    ''' <returns>The item requested.</returns>
    ''' <remarks>Although this property appears to be tampering
    ''' with indexes directly, in reality this is a safe function
    ''' that is truly meant to be used.</remarks>
    Default Public Property Item(ByVal key As TKey) As TValue Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Item
        Get
            Return mobjItems.Item(key)
        End Get
        Set(ByVal value As TValue)
            ' Reading the old value and source throws KeyNotFoundException for a missing key
            ' before any event is raised. So this setter only replaces entries and never adds one.
            Dim evt As KeyValueSourceChangeEventArgs(Of TKey, TValue, TSource) = _
            New KeyValueSourceChangeEventArgs(Of TKey, TValue, TSource)(mobjItems.Item(key), value, key, mobjItemSources.Item(key))
            Try
                RaiseEvent BeforeChange(Me, evt)
            Catch
            End Try
            If evt.Cancel Then
                evt = Nothing
                Exit Property
            End If
            ' The source stays as it was. Use Source(key) to change it.
            mobjItems.Item(key) = value
            Try
                RaiseEvent AfterChange(Me, evt)
            Catch
            End Try
            evt = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the source of a key in the Coll(ection)
    ''' </summary>
    ''' <param name="key">The key to look up or reset</param>
    ''' <value>The value to set it to</value>
    ''' <returns>The current source</returns>
    Public Property Source(ByVal key As TKey) As TSource
        Get
            Return mobjItemSources.Item(key)
        End Get
        Set(ByVal value As TSource)
            ' A missing key throws KeyNotFoundException here before any event, so a source can
            ' only be changed for a key that is already stored.
            Dim evt As CommonEventArgs.KeyValueChangeEventArgs(Of TKey, TSource) = New CommonEventArgs.KeyValueChangeEventArgs(Of TKey, TSource)(mobjItemSources.Item(key), value, key)
            Try
                RaiseEvent BeforeSourceChange(Me, evt)
            Catch
            End Try
            If evt.Cancel Then
                evt = Nothing
                Exit Property
            End If
            ' The old and new sources are not compared, so both events are raised even when the
            ' value does not change.
            mobjItemSources.Item(key) = value
            Try
                RaiseEvent AfterSourceChange(Me, evt)
            Catch
            End Try
            evt = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Returns a list of all sources
    ''' </summary>
    ''' <returns>A list of all sources</returns>
    ''' <remarks>The order is the same as in Items.</remarks>
    Public ReadOnly Property Sources() As Collections.Generic.Dictionary(Of TKey, TSource).ValueCollection
        Get
            ' This is a live view of the dictionary's values, not a copy. It changes as sources
            ' are added or removed.
            Return (mobjItemSources.Values)
        End Get
    End Property
    ''' <summary>
    ''' Returns a list of keys to be searched
    ''' </summary>
    ''' <param name="Source">The source to be searched for.</param>
    ''' <returns>A list of all keys to be searched that match the source.</returns>
    ''' <remarks>This is a handy function to allow looking up groups of keys.</remarks>
    Public Function GetKeysFromSource(ByVal Source As TSource) As Collections.ObjectModel.ReadOnlyCollection(Of TKey)
        ' This is a linear scan over every key. Matching uses the Equals method of the stored
        ' source.
        Dim objList As List(Of TKey) = New List(Of TKey)
        Dim key As TKey
        For Each key In mobjItemSources.Keys
            If mobjItemSources.Item(key).Equals(Source) Then
                objList.Add(key)
            End If
        Next
        ' The result wraps a new list, so later adds or removes do not show up in it.
        Return New Collections.ObjectModel.ReadOnlyCollection(Of TKey)(objList)
    End Function

    ''' <summary>
    ''' Returns the list of keys
    ''' </summary>
    Public ReadOnly Property Keys() As System.Collections.Generic.ICollection(Of TKey) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Keys
        Get
            ' This is a live view. Changing the collection while enumerating it throws
            ' InvalidOperationException.
            Return mobjItems.Keys
        End Get
    End Property

    ''' <summary>
    ''' Removes an item from the collection
    ''' </summary>
    Public Function Remove(ByVal key As TKey) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Remove
        ' A missing key returns False before BeforeRemove is raised.
        If Not mobjItems.ContainsKey(key) Then Return False
        Dim evt As KeyValueSourceEventArgs(Of TKey, TValue, TSource) = _
        New KeyValueSourceEventArgs(Of TKey, TValue, TSource)(mobjItems.Item(key), key, mobjItemSources.Item(key))
        Try
            RaiseEvent BeforeRemove(Me, evt)
        Catch
        End Try
        If evt.Cancel Then
            evt = Nothing
            ' False is also returned when a BeforeRemove handler cancels.
            Return False
        End If
        ' The removed item is not disposed, even when CallDisposeOnItems is True.
        mobjItems.Remove(key)
        mobjItemSources.Remove(key)
        Try
            RaiseEvent AfterRemove(Me, evt)
        Catch
        End Try
        evt = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Tries to get the value for a key
    ''' </summary>
    Public Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).TryGetValue
        ' No events are raised for reads.
        Return mobjItems.TryGetValue(key, value)
    End Function

    ''' <summary>
    ''' Returns the list of values
    ''' </summary>
    ''' <value>Should be read-only</value>
    ''' <returns>The list of values</returns>
    Public ReadOnly Property Values() As System.Collections.Generic.ICollection(Of TValue) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Values
        Get
            Return (mobjItems.Values)
        End Get
    End Property

    ''' <summary>
    ''' Returns an enumerator that can be used to iterate through each item
    ''' </summary>
    ''' <returns>The enumerator</returns>
    Public Function GetEnumerator() As Collections.Generic.IEnumerator(Of Collections.Generic.KeyValuePair(Of TKey, TValue)) Implements Collections.Generic.IEnumerable(Of Collections.Generic.KeyValuePair(Of TKey, TValue)).GetEnumerator
        ' The dictionary's own enumerator throws InvalidOperationException if the collection
        ' changes during iteration.
        Return CType(mobjItems.GetEnumerator, Collections.Generic.IEnumerator(Of Collections.Generic.KeyValuePair(Of TKey, TValue)))
    End Function
    ''' <summary>
    ''' Returns an enumerator that can be used to iterate through each item (no keys, just values)
    ''' </summary>
    ''' <returns>The enumerator</returns>
    Public Function GetStandardEnumerator() As System.Collections.IEnumerator
        Return mobjItems.Values.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns the custom enumerator.
    ''' </summary>
    Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Non-generic enumeration yields TValue items, while the generic enumerator yields
        ' KeyValuePair items. The result of a For Each depends on which interface is used.
        Return Me.GetStandardEnumerator()
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                ' Unlike Clear, no BeforeClear or AfterClear is raised here, and nothing can
                ' cancel.
                If mblnCallDisposeOnItems Then
                    Dim objItem As Object
                    For Each objItem In mobjItems.Values
                        If TypeOf objItem Is IDisposable Then
                            CType(objItem, IDisposable).Dispose()
                        End If
                    Next
                End If
                mobjItems.Clear()
                ' After disposal both dictionaries are Nothing, so any later member call throws
                ' NullReferenceException.
                mobjItems = Nothing
                mobjItemSources.Clear()
                mobjItemSources = Nothing
            End If
        End If
        ' This is set on every call, so the cleanup above runs at most once.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#End Region

End Class
