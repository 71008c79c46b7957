''' <summary>
''' Keeps an ordered list of Layer objects in an inner List and lets outside code watch and steer
''' each change through paired events. Add, Insert, Remove, RemoveAt and the Item setter build an
''' args object, raise the Before event, stop if a listener set Cancel, then apply the change from
''' the args and raise the After event. Add, Insert and Remove take the args' Value, and Insert also
''' its Index, so a listener may replace them. Clear raises its events with no args and cannot be
''' cancelled. Any exception a listener throws is caught and ignored, so the operation goes on.
''' Reads such as Count, IndexOf and enumeration pass straight to the inner list.
''' </summary>
Public Class LayersCollection
    Implements IList(Of Layer)

    ''' <summary>
    ''' Each Before event gets the same args object later passed to its After event, so edits a
    ''' listener makes there are seen afterwards. After events are not raised when a Before listener
    ''' sets Cancel.
    ''' </summary>
    Public Event BeforeAdded(ByVal sender As Object, ByVal e As LayerEventArgs)
    Public Event AfterAdded(ByVal sender As Object, ByVal e As LayerEventArgs)
    Public Event BeforeInsert(ByVal sender As Object, ByVal e As IndexLayerEventArgs)
    Public Event AfterInsert(ByVal sender As Object, ByVal e As IndexLayerEventArgs)
    Public Event BeforeRemove(ByVal sender As Object, ByVal e As LayerEventArgs)
    Public Event AfterRemove(ByVal sender As Object, ByVal e As LayerEventArgs)
    Public Event BeforeChange(ByVal sender As Object, ByVal e As IndexLayerEventArgs)
    Public Event AfterChange(ByVal sender As Object, ByVal e As IndexLayerEventArgs)
    ''' <summary>
    ''' Both Clear events pass Nothing as e, so listeners must not read the args.
    ''' </summary>
    Public Event BeforeClear(ByVal sender As Object, ByVal e As EventArgs)
    Public Event AfterClear(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Derived classes and code in the same assembly can reach this list directly, and changes made
    ''' through it raise none of the events.
    ''' </summary>
    Protected Friend mobjLayers As List(Of Layer) = New List(Of Layer)

    Public Sub Add(ByVal item As Layer) Implements Collections.Generic.ICollection(Of Layer).Add
        Dim lobjLayerEventArgs As LayerEventArgs = New LayerEventArgs(item)
        Try
            RaiseEvent BeforeAdded(Me, lobjLayerEventArgs)
        Catch
        End Try
        If lobjLayerEventArgs.Cancel Then
            lobjLayerEventArgs = Nothing
            Return
        End If

        ' Adds e.Value rather than item, so a BeforeAdded listener can substitute the layer.
        Me.mobjLayers.Add(lobjLayerEventArgs.Value)
        Try
            RaiseEvent AfterAdded(Me, lobjLayerEventArgs)
        Catch
        End Try
        lobjLayerEventArgs = Nothing

        Return
    End Sub

    Public Sub Clear() Implements Collections.Generic.ICollection(Of Layer).Clear
        Try
            RaiseEvent BeforeClear(Me, Nothing)
        Catch
        End Try


        mobjLayers.Clear()

        Try
            RaiseEvent AfterClear(Me, Nothing)
        Catch
        End Try

        Return
    End Sub

    Public Function Contains(ByVal item As Layer) As Boolean Implements Collections.Generic.ICollection(Of Layer).Contains
        Return Me.mobjLayers.Contains(item)

    End Function

    Public Sub CopyTo(ByVal array() As Layer, ByVal arrayIndex As Integer) Implements Collections.Generic.ICollection(Of Layer).CopyTo
        Me.mobjLayers.CopyTo(array, arrayIndex)
        Return
    End Sub

    Public ReadOnly Property Count() As Integer Implements Collections.Generic.ICollection(Of Layer).Count
        Get
            Count = Me.mobjLayers.Count

        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements Collections.Generic.ICollection(Of Layer).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(ByVal item As Layer) As Boolean Implements Collections.Generic.ICollection(Of Layer).Remove
        Dim lobjLayerEventArgs As LayerEventArgs = New LayerEventArgs(item)

        Try
            RaiseEvent BeforeRemove(Me, lobjLayerEventArgs)
        Catch
        End Try
        If lobjLayerEventArgs.Cancel Then
            lobjLayerEventArgs = Nothing
            Return False
        End If

        ' Removes e.Value, which a BeforeRemove listener may have swapped. True is returned
        ' only when the layer was found and removed.
        Dim lblnRemoved As Boolean = Me.mobjLayers.Remove(lobjLayerEventArgs.Value)

        ' AfterRemove is raised even when the layer was not in the list and False is returned.
        Try
            RaiseEvent AfterRemove(Me, lobjLayerEventArgs)
        Catch
        End Try
        lobjLayerEventArgs = Nothing

        Return lblnRemoved
    End Function

    ''' <summary>
    ''' The inner List's enumerator is returned, so changing the collection during a For Each makes
    ''' the next MoveNext throw InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As Collections.Generic.IEnumerator(Of Layer) Implements Collections.Generic.IEnumerable(Of Layer).GetEnumerator
        Return Me.mobjLayers.GetEnumerator
    End Function

    Public Function IndexOf(ByVal item As Layer) As Integer Implements Collections.Generic.IList(Of Layer).IndexOf
        Return Me.mobjLayers.IndexOf(item)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As Layer) Implements Collections.Generic.IList(Of Layer).Insert
        Dim lobjIndexLayerEventArgs As IndexLayerEventArgs = New IndexLayerEventArgs(item, index)
        Try
            RaiseEvent BeforeInsert(Me, lobjIndexLayerEventArgs)
        Catch
        End Try
        If lobjIndexLayerEventArgs.Cancel Then
            lobjIndexLayerEventArgs = Nothing
            Return
        End If

        ' Uses the args' Index and Value after BeforeInsert. With Count 3, Index 3 appends, while
        ' Index 4 throws ArgumentOutOfRangeException after BeforeInsert has already been raised.
        Me.mobjLayers.Insert(lobjIndexLayerEventArgs.Index, lobjIndexLayerEventArgs.Value)
        Try
            RaiseEvent AfterInsert(Me, lobjIndexLayerEventArgs)
        Catch
        End Try
        lobjIndexLayerEventArgs = Nothing

        Return
    End Sub

    Public Default Property Item(ByVal index As Integer) As Layer Implements Collections.Generic.IList(Of Layer).Item
        Get
            Return Me.mobjLayers.Item(index)
        End Get
        Set(ByVal value As Layer)
            Dim lobjIndexLayerEventArgs As IndexLayerEventArgs = Nothing
            Try
                ' The args start out holding the current layer at that slot. An index outside 0 to
                ' Count-1 throws here, before any event.
                lobjIndexLayerEventArgs = New IndexLayerEventArgs(Me.mobjLayers.Item(index), index)
            Catch ex As Exception
                Throw ex
            End Try

            ' Assigning the layer already at that slot is a no-op and raises no events.
            If value Is lobjIndexLayerEventArgs.Value Then Return
            lobjIndexLayerEventArgs.Value = value

            Try
                RaiseEvent BeforeChange(Me, lobjIndexLayerEventArgs)
            Catch
            End Try
            If lobjIndexLayerEventArgs.Cancel Then
                lobjIndexLayerEventArgs = Nothing
                Return
            End If


            ' If a BeforeChange listener set Value back to the current layer, nothing is written
            ' and AfterChange is skipped.
            If Me.mobjLayers.Item(index) Is lobjIndexLayerEventArgs.Value Then
                Return
            End If
            ' Writes at the index argument, not at the args' Index.
            Me.mobjLayers.Item(index) = lobjIndexLayerEventArgs.Value

            Try
                RaiseEvent AfterChange(Me, lobjIndexLayerEventArgs)
            Catch
            End Try
            lobjIndexLayerEventArgs = Nothing

            Return

        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements Collections.Generic.IList(Of Layer).RemoveAt
        Dim lobjLayerEventArgs As LayerEventArgs

        Try
            ' Looks up the layer first so listeners can see it. A bad index throws before
            ' BeforeRemove is raised.
            lobjLayerEventArgs = New LayerEventArgs(Me.mobjLayers.Item(index))
        Catch ex As Exception
            Throw ex
        End Try

        Try
            RaiseEvent BeforeRemove(Me, lobjLayerEventArgs)
        Catch
        End Try
        If lobjLayerEventArgs.Cancel Then
            lobjLayerEventArgs = Nothing
            Return
        End If

        ' Removes by position, so unlike Remove, a Value swapped by a BeforeRemove listener does
        ' not change which layer goes.
        Me.mobjLayers.RemoveAt(index)

        Try
            RaiseEvent AfterRemove(Me, lobjLayerEventArgs)
        Catch
        End Try
        lobjLayerEventArgs = Nothing

        Return
    End Sub

    ''' <summary>
    ''' Non-generic enumeration returns the same inner list enumerator as the generic one.
    ''' </summary>
    Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
        Return Me.mobjLayers.GetEnumerator
    End Function
End Class
