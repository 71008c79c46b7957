' Keeps an ordered list of child controls for an owner control and turns list edits into
' cancelable before/after event pairs. Add, Insert, Remove, RemoveAt and the Item setter follow
' the same steps. They fill an args object, raise the Before event and stop if a handler set
' Cancel. Then they apply the edit using the values left in the args, so handlers can redirect it,
' and raise the After event. Clear raises its pair with no cancel check. Exceptions thrown by
' handlers are swallowed. Controls entering through Add, Insert or the Item setter get the owner
' as Parent, while the reorder and search methods raise no events.
Option Explicit On
Option Strict On
Option Infer Off

Public Class ControlCollection
  Implements System.Collections.Generic.IList(Of Control)

#Region "Fields, Properties and Events"
  Public Event BeforeAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
  Public Event AfterAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
  Public Event BeforeInsert(ByVal sender As Object, ByVal e As IndexControlEventArgs)
  Public Event AfterInsert(ByVal sender As Object, ByVal e As IndexControlEventArgs)
  Public Event BeforeRemove(ByVal sender As Object, ByVal e As IndexControlEventArgs)
  Public Event AfterRemove(ByVal sender As Object, ByVal e As IndexControlEventArgs)
  Public Event BeforeChange(ByVal sender As Object, ByVal e As IndexControlChangeEventArgs)
  Public Event AfterChange(ByVal sender As Object, ByVal e As IndexControlEventArgs)
  Public Event BeforeClear(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Event AfterClear(ByVal sender As Object, ByVal e As System.EventArgs)

  ''' <summary>
  ''' Backing list whose order is the collection order. Because it is Protected Friend, other code
  ''' in the assembly can change it directly, which raises no events and sets no Parent.
  ''' </summary>
  Protected Friend mobjControls As New System.Collections.Generic.List(Of Control)
  ''' <summary>
  ''' Owner given as Parent to controls entering through Add, Insert or the Item setter. It is
  ''' Nothing when the collection is built with the parameterless constructor.
  ''' </summary>
  Protected Friend mobjParent As Control
#End Region

#Region "Methods"
  ''' <summary>
  ''' Walks only the top-level controls, not their children, and keeps those whose Name is not
  ''' empty, in list order.
  ''' </summary>
  Public Function FindControlsWithIDs() As ControlCollection
    Dim objResult As New ControlCollection()
    For Each objCtrl As Control In Me
      If objCtrl.Name <> String.Empty Then objResult.Add(objCtrl)
    Next objCtrl
    Return objResult
  End Function

  ''' <summary>
  ''' Tries the top-level controls in list order and returns the first hit of the shared search, so
  ''' a match under an earlier control wins over one under a later control.
  ''' </summary>
  Public Function FindControl(ByVal Name As String, Optional ByVal SearchChildren As Boolean = True, Optional ByVal ignoreCase As Boolean = False) As Control
    For Each objCtrl As Control In mobjControls
      Dim objFound As Control = FindControl(objCtrl, Name, SearchChildren, ignoreCase)
      If objFound IsNot Nothing Then Return objFound
    Next objCtrl
    Return Nothing
  End Function

  ''' <summary>
  ''' Checks Ctrl itself, then each direct child, and recurses depth first only when SearchChildren
  ''' is set. Example: for A with child B and grandchild C, searching "C" from A returns Nothing
  ''' when SearchChildren is False and returns C when it is True.
  ''' </summary>
  Public Shared Function FindControl(ByVal Ctrl As Control, ByVal Name As String, Optional ByVal SearchChildren As Boolean = True, Optional ByVal ignoreCase As Boolean = False) As Control
    If String.Compare(Ctrl.mstrName, Name, ignoreCase) = 0 Then
      Return Ctrl
    End If
    Dim objFound As Control
    For Each objChild As Control In Ctrl.Children
      If String.Compare(objChild.mstrName, Name, ignoreCase) = 0 Then Return objChild
      If SearchChildren Then
        objFound = FindControl(objChild, Name, SearchChildren, ignoreCase)
        If objFound IsNot Nothing Then Return objFound
      End If
    Next objChild
    Return Nothing
  End Function

  ''' <summary>
  ''' Treats the end of the list as the front and moves Ctrl there. A control not in the list is
  ''' ignored.
  ''' </summary>
  Public Sub MoveToFront(Ctrl As Control)
    Dim intIndex As Integer = mobjControls.IndexOf(Ctrl)
    If intIndex = -1 Then
      Exit Sub
    End If
    mobjControls.RemoveAt(intIndex)
    mobjControls.Add(Ctrl)
    ' no need to send an AfterChange event as nothing actually changed, merely position in the stack
  End Sub
  ''' <summary>
  ''' Moves Ctrl to index 0 and shifts the controls before it up by one, e.g. [A,B,C] with C becomes
  ''' [C,A,B].
  ''' </summary>
  Public Sub MoveToBack(Ctrl As Control)
    Dim intIndex As Integer = mobjControls.IndexOf(Ctrl)
    If intIndex = -1 Then
      Exit Sub
    End If
    mobjControls.RemoveAt(intIndex)
    mobjControls.Insert(0, Ctrl)
    ' no need to send an AfterChange event as nothing actually changed, merely position in the stack
  End Sub
  ''' <summary>
  ''' Routes each item through the single-item Add, so each one raises its own events, can be
  ''' canceled on its own and gets this collection's parent.
  ''' </summary>
  Public Sub Add(items As ControlCollection)
    For Each Item As Control In items
      Add(Item)
    Next Item
  End Sub
#End Region

#Region "IList"
  Public Sub Add(ByVal item As Control) Implements System.Collections.Generic.ICollection(Of Control).Add
    Dim objE As New ControlEventArgs(item)
    ' A handler may set Cancel or swap in another control through Value. Whatever the args hold
    ' after the event is what gets added.
    Try : RaiseEvent BeforeAdded(Me, objE) : Catch : End Try
    If objE.Cancel Then
      objE = Nothing
      Exit Sub
    End If
    ' msngValue is the field behind Value, so this sets Parent on the same control that is added
    ' next.
    objE.msngValue.Parent = mobjParent
    mobjControls.Add(objE.Value)
    Try : RaiseEvent AfterAdded(Me, objE) : Catch : End Try
    objE = Nothing
  End Sub

  Public Sub Clear() Implements System.Collections.Generic.ICollection(Of Control).Clear
    ' Handlers cannot stop the clear. Controls removed by it keep their Parent.
    Try : RaiseEvent BeforeClear(Me, Nothing) : Catch : End Try
    mobjControls.Clear()
    Try : RaiseEvent AfterClear(Me, Nothing) : Catch : End Try
  End Sub

  Public Function Contains(ByVal item As Control) As Boolean Implements System.Collections.Generic.ICollection(Of Control).Contains
    Return mobjControls.Contains(item)
  End Function

  Public Sub CopyTo(ByVal array() As Control, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of Control).CopyTo
    mobjControls.CopyTo(array, arrayIndex)
  End Sub

  Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of Control).Count
    Get
      Return mobjControls.Count
    End Get
  End Property

  Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of Control).IsReadOnly
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Returns False both when the control is absent and when a handler cancels.
  ''' </summary>
  Public Function Remove(ByVal item As Control) As Boolean Implements System.Collections.Generic.ICollection(Of Control).Remove
    Dim objE As IndexControlEventArgs
    Dim intIndex As Integer = mobjControls.IndexOf(item)
    If intIndex = -1 Then
      Return False
    End If
    objE = New IndexControlEventArgs(item, intIndex)
    Try : RaiseEvent BeforeRemove(Me, objE) : Catch : End Try
    If objE.Cancel Then
      objE = Nothing
      Return False
    End If
    ' Removes by value, so if a handler replaced Value, the first occurrence of that control is
    ' removed instead. Parent is not cleared.
    mobjControls.Remove(objE.Value)
    Try : RaiseEvent AfterRemove(Me, objE) : Catch : End Try
    objE = Nothing
    Return True
  End Function

  Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Control) Implements System.Collections.Generic.IEnumerable(Of Control).GetEnumerator
    Return mobjControls.GetEnumerator()
  End Function

  Public Function IndexOf(ByVal item As Control) As Integer Implements System.Collections.Generic.IList(Of Control).IndexOf
    Return mobjControls.IndexOf(item)
  End Function

  Public Sub Insert(ByVal index As Integer, ByVal item As Control) Implements System.Collections.Generic.IList(Of Control).Insert
    ' Handlers may change Index or Value, and the insertion uses what the args hold afterwards.
    ' For example, a handler that sets Index to 0 puts the control first.
    Dim objE As New IndexControlEventArgs(item, index)
    Try : RaiseEvent BeforeInsert(Me, objE) : Catch : End Try
    If objE.Cancel Then
      objE = Nothing
      Exit Sub
    End If
    objE.Value.Parent = mobjParent
    mobjControls.Insert(objE.Index, objE.Value)
    Try : RaiseEvent AfterInsert(Me, objE) : Catch : End Try
    objE = Nothing
  End Sub

  Public Property Item(ByVal index As Integer) As Control Implements System.Collections.Generic.IList(Of Control).Item
    Get
      Return mobjControls(index)
    End Get
    Set(ByVal value As Control)
      Dim objE As IndexControlChangeEventArgs
      Dim objOld As Control
      ' Reading the old control first makes an out-of-range index throw before any event.
      ' Assigning the control already in the slot returns without events.
      Try
        objOld = mobjControls(index)
      Catch ex As Exception
        Throw ex
      End Try
      If value Is objOld Then Exit Property
      objE = New IndexControlChangeEventArgs(objOld, value, index)
      Try : RaiseEvent BeforeChange(Me, objE) : Catch : End Try
      If objE.Cancel Then
        objE = Nothing
        Exit Property
      End If
      ' A handler that sets NewValue back to the old control ends the set with no change and no
      ' AfterChange.
      If objE.NewValue Is objE.OldValue Then Exit Property
      objE.NewValue.Parent = mobjParent
      mobjControls(index) = objE.NewValue
      ' AfterChange gets fresh args with only the new control and the index, not the old control.
      Try : RaiseEvent AfterChange(Me, New IndexControlEventArgs(objE.NewValue, index)) : Catch : End Try
      objE = Nothing
    End Set
  End Property

  Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of Control).RemoveAt
    Dim objE As IndexControlEventArgs
    Try
      ' Reading the slot first makes a bad index throw before BeforeRemove fires.
      objE = New IndexControlEventArgs(mobjControls(index), index)
    Catch ex As Exception
      Throw ex
    End Try
    Try : RaiseEvent BeforeRemove(Me, objE) : Catch : End Try
    If objE.Cancel Then
      objE = Nothing
      Exit Sub
    End If
    ' Removes by the original index, so a handler can cancel but changing Value or Index in the
    ' args has no effect here.
    mobjControls.RemoveAt(index)
    Try : RaiseEvent AfterRemove(Me, New IndexControlEventArgs(objE.Value, index)) : Catch : End Try
    objE = Nothing
  End Sub

  Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return mobjControls.GetEnumerator()
  End Function
#End Region

#Region "Construction and Destruction"
  Public Sub New(ByVal Parent As Control)
    mobjParent = Parent
  End Sub

  Public Sub New()
  End Sub
#End Region
End Class
