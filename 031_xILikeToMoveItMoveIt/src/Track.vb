#Region " Track "

''' <summary>
''' Base track containing references to the top keys in a sequence, and current play/repeat
''' type. This is the base track to be used when simply maintaining lists of keys in order of
''' need.
''' </summary>
Public Class Track(Of TTime)
  Implements ITrack(Of TTime), IDisposable


#Region " Protected "

  Protected Friend mintCurrentKey As Integer
  Protected Friend mlngBaseTime As TTime
  Protected Friend mblnEnabled As Boolean = True
  ''' <summary>
  ''' A new track starts with both the Reverse and Forward bits set, and it starts enabled.
  ''' </summary>
  Protected Friend mintPlayStyle As TrackPlayStyle = TrackPlayStyle.Reverse Or TrackPlayStyle.Forward
  Protected Friend mobjItems As New List(Of IKey(Of TTime))

#End Region ' Protected

#Region " Events "

#Region " IBaseTrack "

#Region " Class is reset "

  ''' <summary>
  ''' Event raised after the track is forced to reset.
  ''' </summary>
  Public Event AfterReset(ByVal Sender As Object, ByVal e As System.EventArgs) _
   Implements IBaseTrack(Of TTime).AfterReset

  ''' <summary>
  ''' Event raised before the track is forced to reset.
  ''' </summary>
  ''' <remarks>Use this event to perform animated close-down sequences.</remarks>
  Public Event BeforeReset(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TTime)) _
   Implements IBaseTrack(Of TTime).BeforeReset

#End Region ' Class is reset

#End Region ' IBaseTrack

#Region " ITrack "

  ''' <summary>
  ''' Event raised after the current track time value is changed.
  ''' </summary>
  Public Event AfterBaseTimeChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TTime)) _
   Implements ITrack(Of TTime).AfterBaseTimeChanged

  ''' <summary>
  ''' Event raised after the current track index is changed.
  ''' </summary>
  Public Event AfterCurrentKeyIndexChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Integer)) _
   Implements ITrack(Of TTime).AfterCurrentKeyIndexChanged

  ''' <summary>
  ''' Event raised after the track is enabled or disabled.
  ''' </summary>
  Public Event AfterEnabledChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Boolean)) _
    Implements ITrack(Of TTime).AfterEnabledChanged

  ''' <summary>
  ''' Event raised after the track has been changed to a different style.
  ''' </summary>
  Public Event AfterPlayStyleChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TrackPlayStyle)) _
    Implements ITrack(Of TTime).AfterPlayStyleChanged

  ''' <summary>
  ''' Event raised before the current track time value is changed.
  ''' </summary>
  Public Event BeforeBaseTimeChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of TTime)) _
    Implements ITrack(Of TTime).BeforeBaseTimeChange

  ''' <summary>
  ''' Event raised before the current track index is changed.
  ''' </summary>
  Public Event BeforeCurrentKeyIndexChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Integer)) _
    Implements ITrack(Of TTime).BeforeCurrentKeyIndexChange

  ''' <summary>
  ''' Event raised before the track is enabled or disabled.
  ''' </summary>
  Public Event BeforeEnabledChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Boolean)) _
    Implements ITrack(Of TTime).BeforeEnabledChange

  ''' <summary>
  ''' Event raised before the track is changed to a different play style.
  ''' </summary>
  Public Event BeforePlayStyleChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of TrackPlayStyle)) _
    Implements ITrack(Of TTime).BeforePlayStyleChange

#End Region ' ITrack

#Region " IList "

#Region " Item is added to list "


  ''' <summary>
  ''' Implements the after added event.
  ''' </summary>
  Public Event AfterAdded(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IKey(Of TTime)))

  ''' <summary>
  ''' Implements the before add event.
  ''' </summary>
  Public Event BeforeAdd(ByVal Sender As Object, _
   ByVal e As ValueEventArgs(Of IKey(Of TTime)))

#End Region ' Item is added to list

#Region " Item is inserted into list "

  ''' <summary>
  ''' Implements the after inserted event.
  ''' </summary>
  Public Event AfterInserted(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IKey(Of TTime)))

  ''' <summary>
  ''' Implements the before insert event.
  ''' </summary>
  Public Event BeforeInsert(ByVal Sender As Object, _
   ByVal e As ValueEventArgs(Of IKey(Of TTime)))

#End Region ' Item is inserted into list

#Region " Item is removed from list "

  ''' <summary>
  ''' Implements the after relased event.
  ''' </summary>
  Public Event AfterRemovedIndex(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Integer))

  ''' <summary>
  ''' Implements the before remove event.
  ''' </summary>
  Public Event BeforeRemoveIndex(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Integer))


  ''' <summary>
  ''' Implements the after deleted event.
  ''' </summary>
  Public Event AfterRemoved(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IKey(Of TTime)))

  ''' <summary>
  ''' Implements the before delete event.
  ''' </summary>
  Public Event BeforeRemove(ByVal Sender As Object, _
      ByVal e As ValueEventArgs(Of IKey(Of TTime)))

#End Region ' Item is removed from list

#Region " Item is swapped in list "

  ''' <summary>
  ''' Implements the after Swaped event.
  ''' </summary>
  Public Event AfterSwaped(ByVal Sender As Object, ByVal e As KeySwapChangedEventArgs)

  ''' <summary>
  ''' Implements the before swap event.
  ''' </summary>
  Public Event BeforeSwap(ByVal Sender As Object, _
    ByVal e As KeySwapChangedEventArgs)

#End Region ' Item is swapped in list

#End Region ' IList

#End Region ' Events

#Region " Methods "

  ''' <summary>
  ''' Adds the specified items to the track with specified times.
  ''' </summary>
  Public Overloads Sub Add(ByVal Times() As TTime, ByVal ParamArray Values() As Single)
    ' Arrays of different lengths add nothing and raise no events. A Nothing array throws when
    ' its Length is read.
    If Times.Length <> Values.Length Then Return

    For intCount As Integer = 0 To Times.Length - 1
      ' Each key goes through Add, so every pair raises BeforeAdd and AfterAdded and can be
      ' cancelled on its own.
      Add(New Key(Of TTime)(Times(intCount), Values(intCount)))
    Next
  End Sub


  ''' <summary>
  ''' Adds an item to the end of the list.
  ''' </summary>
  Public Overloads Sub Add(ByVal Item As IKey(Of TTime))
    ' A Nothing key is ignored before any event is raised. Insert and Remove(Item) do the same.
    If Item Is Nothing Then Return

    Dim eA As New ValueEventArgs(Of IKey(Of TTime))(Item)
    Try
      ' An exception thrown by a handler is swallowed, so a failing handler can neither stop nor
      ' cancel the change unless it set Cancel before throwing.
      RaiseEvent BeforeAdd(Me, eA)
    Catch
    End Try
    If eA.Cancel Then
      eA = Nothing
      Return
    Else
      ' The list receives eA.Value rather than Item, so whatever the BeforeAdd handlers leave in
      ' eA is what gets stored.
      mobjItems.Add(eA.Value)
    End If
    Try
      RaiseEvent AfterAdded(Me, eA)
    Catch
    End Try
    eA = Nothing
  End Sub

  ''' <summary>
  ''' Retrieves the current item's play style.
  ''' </summary>
  Public Overridable Property PlayStyle() As TrackPlayStyle _
    Implements ITrack(Of TTime).PlayStyle
    Get
      Return Me.mintPlayStyle
    End Get
    Set(ByVal Value As TrackPlayStyle)
      Dim eA As New ValueChangedEventArgs(Of TrackPlayStyle)(Me.mintPlayStyle, Value)

      Try
        RaiseEvent BeforePlayStyleChange(Me, eA)
      Catch
      End Try

      If eA.Cancel Then
        eA = Nothing
        Return
      End If

      ' The stored value is eA.NewValue, so a BeforePlayStyleChange handler's final value wins
      ' over the one passed in.
      Me.mintPlayStyle = eA.NewValue
      eA = Nothing

      Try
        RaiseEvent AfterPlayStyleChanged(Me, New ValueEventArgs(Of TrackPlayStyle)(Me.mintPlayStyle))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Retrieves the reverse track's state.
  ''' </summary>
  Public Overridable Property Enabled() As Boolean _
    Implements ITrack(Of TTime).Enabled
    Get
      Return Me.mblnEnabled
    End Get
    Set(ByVal Value As Boolean)
      Dim eA As New ValueChangedEventArgs(Of Boolean)(Me.mblnEnabled, Value)

      Try
        RaiseEvent BeforeEnabledChange(Me, eA)
      Catch
      End Try

      If eA.Cancel Then
        eA = Nothing
        Return
      End If

      Me.mblnEnabled = eA.NewValue
      eA = Nothing

      Try
        RaiseEvent AfterEnabledChanged(Me, New ValueEventArgs(Of Boolean)(Me.mblnEnabled))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Retrieves the base time for the track's keys.
  ''' </summary>
  Public Overridable Property BaseTime() As TTime _
    Implements ITrack(Of TTime).BaseTime
    Get
      Return Me.mlngBaseTime
    End Get
    Set(ByVal Value As TTime)
      Dim eA As New ValueChangedEventArgs(Of TTime)(Me.mlngBaseTime, Value)

      Try
        RaiseEvent BeforeBaseTimeChange(Me, eA)
      Catch
      End Try

      If eA.Cancel Then
        eA = Nothing
        Return
      End If

      Me.mlngBaseTime = eA.NewValue
      eA = Nothing

      Try
        RaiseEvent AfterBaseTimeChanged(Me, New ValueEventArgs(Of TTime)(Me.mlngBaseTime))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Retreives the currently active node.
  ''' </summary>
  Public Overridable Property CurrentKeyIndex() As Integer _
    Implements ITrack(Of TTime).CurrentKeyIndex
    Get
      Return Me.mintCurrentKey
    End Get
    Set(ByVal Value As Integer)
      Dim eA As New ValueChangedEventArgs(Of Integer)(Me.mintCurrentKey, Value)

      Try
        RaiseEvent BeforeCurrentKeyIndexChange(Me, eA)
      Catch
      End Try

      If eA.Cancel Then
        eA = Nothing
        Return
      End If

      Me.mintCurrentKey = eA.NewValue
      eA = Nothing

      Try
        RaiseEvent AfterCurrentKeyIndexChanged(Me, New ValueEventArgs(Of Integer)(Me.mintCurrentKey))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Retrieves the current node of the track.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Overridable Function GetCurrentKey() As IKey(Of TTime) _
     Implements ITrack(Of TTime).GetCurrentKey
    If Me.Count = 0 Then Return Nothing

    ' Only the empty case is guarded. A current index outside 0 to Count - 1 throws from the
    ' list, and nothing here adjusts the index when keys are added, inserted, removed or
    ' swapped.
    Return Me.mobjItems.Item(Me.mintCurrentKey)
  End Function

  ''' <summary>
  ''' Retrieves the node that preceeds the current one in the track.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Overridable Function GetPreviousKey() As IKey(Of TTime) _
    Implements ITrack(Of TTime).GetPreviousKey

    If Me.Count = 0 Then
      Return Nothing
    ElseIf Me.mintCurrentKey = 0 Then
      ' At the first key this returns the first key itself, while GetNextKey wraps from the last
      ' key round to the first.
      Return Me.mobjItems.Item(Me.mintCurrentKey)
    Else
      Return Me.mobjItems.Item(Me.mintCurrentKey - 1)
    End If
  End Function

  ''' <summary>
  ''' Retrieves the key that follows the current key in the track.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Overridable Function GetNextKey() As IKey(Of TTime) _
    Implements ITrack(Of TTime).GetNextKey
    If Me.Count = 0 Then
      Return Nothing
    ElseIf Me.mintCurrentKey = Me.Count - 1 Then
      Return Me.mobjItems.Item(0)
    Else
      Return Me.mobjItems.Item(Me.mintCurrentKey + 1)
    End If
  End Function

  ''' <summary>
  ''' Retrieves the last key in the track.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Overridable Function GetLastKey() As IKey(Of TTime) _
    Implements ITrack(Of TTime).GetLastKey
    If Me.Count = 0 Then Return Nothing

    Return Me.mobjItems.Item(Me.Count - 1)
  End Function

  ''' <summary>
  ''' Determines if the current track is at the end of it's key range.
  ''' </summary>
  Public ReadOnly Property EndOfTrack() As Boolean Implements ITrack(Of TTime).EndOfTrack
    Get
      ' On an empty track Count - 1 is -1, so this is False while the current index is 0, and
      ' StartOfTrack is True.
      Return (Me.mintCurrentKey = Me.Count - 1)
    End Get
  End Property

  ''' <summary>
  ''' Determines if the current track is at the start of it's key range.
  ''' </summary>
  Public ReadOnly Property StartOfTrack() As Boolean Implements ITrack(Of TTime).StartOfTrack
    Get
      Return (Me.mintCurrentKey = 0)
    End Get
  End Property

#Region " ISwappable "

  ''' <summary>
  ''' Implements the swap item method.
  ''' </summary>
  ''' <param name="Item1">The first item to swap.</param>
  ''' <param name="Item2">The second item to swap.</param>
  Public Overloads Sub Swap(ByVal Item1 As IKey(Of TTime), ByVal Item2 As IKey(Of TTime))
    ' IndexOf gives -1 for a key that is not in the list, which the range check in the index
    ' overload then rejects. If neither key is present, both are -1 and the call returns at once
    ' with no events.
    Dim intIndex1 As Integer = Me.mobjItems.IndexOf(Item1)
    Dim intIndex2 As Integer = Me.mobjItems.IndexOf(Item2)
    Swap(intIndex1, intIndex2)
  End Sub

  ''' <summary>
  ''' Implements the swap index method.
  ''' </summary>
  Public Overloads Sub Swap(ByVal Index1 As Integer, ByVal Index2 As Integer)
    ' Equal indexes return before BeforeSwap, so no events are raised for a no-op swap.
    If Index1 = Index2 Then Return

    Dim eA As New KeySwapChangedEventArgs(Index1, Index2)
    Try
      RaiseEvent BeforeSwap(Me, eA)
    Catch
    End Try
    If eA.Cancel Then
      eA = Nothing
      Return
    End If

    ' Ranges are checked only after BeforeSwap, because the handlers may leave different indexes
    ' in eA and those are the ones used.
    If eA.Index1 < 0 Or eA.Index1 > Me.Count - 1 Then Throw New ArgumentOutOfRangeException("Index1")
    If eA.Index2 < 0 Or eA.Index2 > Me.Count - 1 Then Throw New ArgumentOutOfRangeException("Index2")

    ' Remove the upper index first so the lower index still points at the same key. Example:
    ' swapping 1 and 3 in A,B,C,D removes D, then B (leaving A,C), inserts D at 1 (A,D,C) and B
    ' at 3 (A,D,C,B). Removing the lower index first would shift the upper key down by one.
    Dim intLowerIndex As Integer = If(eA.Index1 < eA.Index2, eA.Index1, eA.Index2)
    Dim intUpperIndex As Integer = If(eA.Index1 > eA.Index2, eA.Index1, eA.Index2)
    Dim objItem1 As IKey(Of TTime) = Me.mobjItems.Item(intLowerIndex)
    Dim objItem2 As IKey(Of TTime) = Me.mobjItems.Item(intUpperIndex)

    Me.mobjItems.RemoveAt(intUpperIndex)
    Me.mobjItems.RemoveAt(intLowerIndex)
    Me.mobjItems.Insert(intLowerIndex, objItem2)
    Me.mobjItems.Insert(intUpperIndex, objItem1)

    objItem1 = Nothing
    objItem2 = Nothing
    Try
      RaiseEvent AfterSwaped(Me, eA)
    Catch
    End Try
    eA = Nothing
  End Sub

#End Region ' ISwappable

  ''' <summary>
  ''' Returns the index of the specified item within the track.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Function IndexOf(ByVal Item As IKey(Of TTime)) As Integer
    Return Me.mobjItems.IndexOf(Item)
  End Function

  ''' <summary>
  ''' Clears the track of all tracks.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Sub Clear()
    ' Raises no events and leaves the current key index and base time as they were.
    Me.mobjItems.Clear()
  End Sub

  ''' <summary>
  ''' Adds an item to the list at the specified index.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Sub Insert(ByVal Index As Integer, ByVal Item As IKey(Of TTime))
    If Item Is Nothing Then Return

    Dim eA As New ValueEventArgs(Of IKey(Of TTime))(Item)
    Try
      RaiseEvent BeforeInsert(Me, eA)
    Catch
    End Try
    If eA.Cancel Then
      eA = Nothing
      Return
    Else
      ' An index outside 0 to Count makes List.Insert throw after BeforeInsert has already been
      ' raised.
      Me.mobjItems.Insert(Index, eA.Value)
    End If
    Try
      RaiseEvent AfterInserted(Me, eA)
    Catch
    End Try
    eA = Nothing
  End Sub

  Default Public Property Item(ByVal Index As Integer) As IKey(Of TTime)
    Get
      Return Me.mobjItems.Item(Index)
    End Get
    Set(ByVal Value As IKey(Of TTime))
      ' Writes straight to the list, with no Nothing check and no Before or After events, unlike
      ' Add and Insert.
      Me.mobjItems.Item(Index) = Value
    End Set
  End Property

  ''' <summary>
  ''' Removes the specified item from the track's chain.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Sub Remove(ByVal Item As IKey(Of TTime))
    If Item Is Nothing Then Return

    Dim eA As New ValueEventArgs(Of IKey(Of TTime))(Item)
    Try
      RaiseEvent BeforeRemove(Me, eA)
    Catch
    End Try
    If eA.Cancel Then
      eA = Nothing
      Return
    Else
      ' List.Remove takes out only the first match. If the key is absent nothing changes, but
      ' AfterRemoved is still raised.
      Me.mobjItems.Remove(eA.Value)
    End If
    Try
      RaiseEvent AfterRemoved(Me, eA)
    Catch
    End Try
    eA = Nothing
  End Sub

  ''' <summary>
  ''' Removes the key at the specified index from the chain.
  ''' </summary>
  ''' <param name="Index">The index of the key to remove from the track.</param>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Sub Remove(ByVal Index As Integer)

    Dim eA As New ValueEventArgs(Of Integer)(Index)
    Try
      RaiseEvent BeforeRemoveIndex(Me, eA)
    Catch
    End Try
    If eA.Cancel Then
      eA = Nothing
      Return
    Else
      ' An out-of-range index throws here, after BeforeRemoveIndex has already been raised.
      Me.mobjItems.RemoveAt(eA.Value)
    End If
    Try
      RaiseEvent AfterRemovedIndex(Me, eA)
    Catch
    End Try
    eA = Nothing
  End Sub

  ''' <summary>
  ''' Removes the specified number of items from the track, commencing from the specified index.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Sub Remove(ByVal Index As Integer, ByVal Count As Integer)
    ' Remove from the highest index down so earlier removals don't shift the indexes still to
    ' come. The top is clamped to the last item: Index 2 and Count 5 on four keys removes 3,
    ' then 2. A Count of zero or less removes nothing.
    For intCount As Integer = Math.Min(Index + Count - 1, Me.mobjItems.Count - 1) To Index Step -1
      ' Each key goes through Remove(Integer), so each raises its own events and can be
      ' cancelled on its own.
      Remove(intCount)
    Next
  End Sub

  ''' <summary>
  ''' Removes the keys specified by their indexes from the track.
  ''' </summary>
  ''' <param name="Indexes">The index values of the keys to be removed.</param>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Sub Remove(ByVal Indexes() As Integer)
    ' Removed from the highest index down, so earlier removals don't shift the indexes still to come.
    Dim Sorted() As Integer = CType(Indexes.Clone, Integer())
    Array.Sort(Sorted)
    For CurIndex As Integer = Sorted.Length - 1 To 0 Step -1
      ' Each index goes through Remove(Integer), which raises its events and throws for an index
      ' outside the list.
      Remove(Sorted(CurIndex))
    Next
  End Sub

  ''' <summary>
  ''' Provides a count of the number of items currently in the track.
  ''' </summary>
  Public ReadOnly Property Count() As Integer _
    Implements ITrack(Of TTime).Count
    Get
      Return Me.mobjItems.Count
    End Get
  End Property

  ''' <summary>
  ''' Resets the track to enable it to be replayed.
  ''' </summary>
  Public Sub Reset(ByVal TheTime As TTime) _
     Implements IBaseTrack(Of TTime).Reset
    Dim eA As New ValueEventArgs(Of TTime)(TheTime)
    Try
      RaiseEvent BeforeReset(Me, eA)
    Catch
    End Try
    If eA.Cancel Then
      eA = Nothing
      Return
    End If

    ' On an empty track BeforeReset has already been raised, but base time and index stay
    ' unchanged and AfterReset is not raised.
    If Me.mobjItems.Count = 0 Then Return

    ' The base time comes from TheTime, not from eA, and is stored without raising the BaseTime
    ' events.
    Me.mlngBaseTime = TheTime
    Me.mintCurrentKey = 0
    eA = Nothing
    Try
      RaiseEvent AfterReset(Me, New System.EventArgs)
    Catch
    End Try
  End Sub

#Region " IDisposable Support "
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        Me.mobjItems.Clear()
        ' After disposal the list is Nothing, so any member that touches the list throws
        ' NullReferenceException.
        Me.mobjItems = Nothing
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

  ''' <summary>
  ''' Makes a clone of the current track.
  ''' </summary>
  Public Function Clone() As Object Implements System.ICloneable.Clone
    Dim objNewTrack As New Track(Of TTime)

    ' Fields are copied directly, so the clone raises no Before or After events for its state.
    objNewTrack.mlngBaseTime = Me.mlngBaseTime
    objNewTrack.mintPlayStyle = Me.mintPlayStyle
    objNewTrack.mintCurrentKey = Me.mintCurrentKey
    objNewTrack.mblnEnabled = Me.mblnEnabled
    For intCount As Integer = 0 To Me.mobjItems.Count - 1
      ' The clone's list holds the same key instances, not copies. A fresh track has no handlers
      ' yet, so no BeforeAdd can cancel these adds.
      objNewTrack.Add(Me.mobjItems.Item(intCount))
    Next

    Return objNewTrack
  End Function

#End Region ' Methods

End Class

#End Region ' Track
