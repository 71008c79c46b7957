' EntityCollection is a list of IEntity that keeps its members' Parent in step with an owning
' entity. When items are added, inserted or assigned, their Parent is set to the owner if there is
' one. Entity instances are also subscribed to ParentChanged_Sender, so the list reacts when a
' child is given a different parent somewhere else. Every path that removes an item unsubscribes
' it first. The owner itself changes through Parent, which has cancel and notify events like
' Actor.Health; changing the owner does not update children that are already in the list.
Imports CommonBaseTypes

Public Class EntityCollection
    Inherits CommonBaseTypes.GenericCollection(Of IEntity)

    '.:: EVENTS AND DELEGATES ::.

    Public Event BeforeParentChange(ByRef Cancel As Boolean, ByVal OldValue As IEntity, ByVal NewValue As IEntity)
    Public Event ParentChanged(ByVal OldValue As IEntity, ByVal NewValue As IEntity)

    '.:: PROTECTED PROPERTIES ::.

    Protected Friend mobjParent As IEntity

    '.:: PRIVATE METHODS ::.

    Private Sub HandleChildParentChange(sender As IEntity, oldValue As IEntity, newValue As IEntity)
        ' A child whose parent is cleared drops out of this collection.
        If newValue Is Nothing Then
            Me.Remove(sender)
        Else
            ' A new parent equal to this owner needs no move. Otherwise the child is removed here,
            ' which detaches this handler, and is handed to the new parent's Children.
            If mobjParent IsNot newValue Then
                Me.Remove(sender)
                newValue.Children.Add(sender)
            End If
        End If
    End Sub

    '.:: PUBLIC METHODS ::.

    Public Overridable Function IndexOf(ByVal Name As String) As Integer
        For i As Integer = 0 To Count - 1
            ' String.Compare here is case-sensitive and culture-aware, and the first match wins.
            ' With names "a", "b", "b", IndexOf("b") returns 1, and a missing name returns -1.
            If String.Compare(mobjItems(i).Name, Name) = 0 Then Return i
        Next
        Return -1
    End Function

    Public Overridable Function GetEntities(ByVal Name As String) As System.Collections.ObjectModel.ReadOnlyCollection(Of IEntity)
        Dim lobjReturn As New List(Of IEntity)
        For i As Integer = 0 To Count - 1
            If String.Compare(mobjItems(i).Name, Name) = 0 Then lobjReturn.Add(mobjItems(i))
        Next
        ' Matches are returned in list order as a read-only array copy, so a name with no match
        ' gives an empty collection rather than Nothing.
        Return Array.AsReadOnly(Of IEntity)(lobjReturn.ToArray)
    End Function

    Public Overrides Sub Add(ByVal item As IEntity)
        Dim lobjItem As Entity
        MyBase.Add(item)
        If mobjParent IsNot Nothing Then
            ' The item is already stored before its Parent is set, and the handler is attached
            ' only afterwards. Because of that order, this collection does not react to its own
            ' assignment.
            item.Parent = mobjParent
        End If
        If TypeOf item Is Entity Then
            lobjItem = CType(item, Entity)
            AddHandler lobjItem.ParentChanged_Sender, AddressOf Me.HandleChildParentChange
        End If
    End Sub

    Public Overrides Sub Clear()
        Dim lobjItem As Entity
        ' Handlers are detached before the base list is emptied. The Parent of each removed item
        ' is left unchanged.
        For Each item As IEntity In mobjItems
            If TypeOf item Is Entity Then
                lobjItem = CType(item, Entity)
                RemoveHandler lobjItem.ParentChanged_Sender, AddressOf Me.HandleChildParentChange
            End If
        Next
        MyBase.Clear()
    End Sub


    Public Overrides Sub RemoveAt(ByVal index As Integer)
        Dim lobjItem As Entity
        ' The item is read first so its handler can be detached before the base removes it. An
        ' index out of range fails on this read.
        Dim lobjOldItem As IEntity = mobjItems(index)
        If TypeOf lobjOldItem Is Entity Then
            lobjItem = CType(lobjOldItem, Entity)
            RemoveHandler lobjItem.ParentChanged_Sender, AddressOf Me.HandleChildParentChange
        End If
        MyBase.RemoveAt(index)
    End Sub

    Public Overrides Function Remove(ByVal item As IEntity) As Boolean
        Dim lobjItem As Entity
        If TypeOf item Is Entity Then
            lobjItem = CType(item, Entity)
            ' RemoveHandler on a delegate that is not attached does nothing, so removing an item
            ' that is not in the list is harmless here.
            RemoveHandler lobjItem.ParentChanged_Sender, AddressOf Me.HandleChildParentChange
        End If
        Return MyBase.Remove(item)
    End Function

    Public Overrides Sub Insert(ByVal index As Integer, ByVal item As IEntity)
        Dim lobjItem As Entity
        MyBase.Insert(index, item)
        If mobjParent IsNot Nothing Then
            item.Parent = mobjParent
        End If
        If TypeOf item Is Entity Then
            lobjItem = CType(item, Entity)
            AddHandler lobjItem.ParentChanged_Sender, AddressOf Me.HandleChildParentChange
        End If
    End Sub

    Default Public Overrides Property Item(ByVal index As Integer) As IEntity
        Get
            Return MyBase.Item(index)
        End Get
        Set(value As IEntity)
            Dim lobjItem As Entity
            ' Replacing an item detaches the old occupant, stores the new one, sets its Parent and
            ' then attaches it, following the same order as Add.
            Dim lobjOldItem As IEntity = MyBase.Item(index)
            If TypeOf lobjOldItem Is Entity Then
                lobjItem = CType(lobjOldItem, Entity)
                RemoveHandler lobjItem.ParentChanged_Sender, AddressOf Me.HandleChildParentChange
            End If
            MyBase.Item(index) = value
            If mobjParent IsNot Nothing Then
                value.Parent = mobjParent
            End If
            If TypeOf value Is Entity Then
                lobjItem = CType(value, Entity)
                AddHandler lobjItem.ParentChanged_Sender, AddressOf Me.HandleChildParentChange
            End If
        End Set
    End Property

    '.:: PUBLIC PROPERTIES ::.

    Public Property Parent As IEntity
        Get
            Return mobjParent
        End Get
        Set(value As IEntity)
            Dim lblnCancel As Boolean
            Dim lobjOldParent As IEntity
            ' Assigning the current owner again is a no-op and raises no events.
            If value Is mobjParent Then Exit Property
            lblnCancel = False
            Try
                RaiseEvent BeforeParentChange(lblnCancel, mobjParent, value)
            Catch
            End Try
            If lblnCancel = True Then Exit Property
            lobjOldParent = mobjParent
            mobjParent = value
            Try
                RaiseEvent ParentChanged(lobjOldParent, value)
            Catch
            End Try
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Parent As IEntity)
        Me.New()
        ' Setting the field directly means no parent-change events fire during construction.
        mobjParent = Parent
    End Sub

End Class
