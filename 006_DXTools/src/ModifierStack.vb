''' <summary>
''' Index 0 is the bottom and runs first. Each modifier receives the previous one's result.
''' </summary>
Public Class ModifierStack(Of TBaseType)
    Implements IDisposable

    Dim mobjStack As New List(Of IModifier(Of TBaseType))

    Dim mblnDisposed As Boolean = False

    Public Sub New()

    End Sub

    'This clears all Modifiers
    'in the stack
    Public Sub Clear()
        mobjStack.Clear()
    End Sub

    'Inserts a modifier into the
    'stack at the specified index
    Public Sub Insert(ByVal Item As IModifier(Of TBaseType), ByVal Index As Integer)
        ' Index may equal the count, which appends like Push.
        mobjStack.Insert(Index, Item)
    End Sub

    'Removes a modifier from the stack
    'at the specified index
    Public Sub Remove(ByVal Index As Integer)
        mobjStack.RemoveAt(Index)
    End Sub

    'Removes a modifier from the
    'stack that matches the item passed
    'by the user
    Public Sub Remove(ByVal Item As IModifier(Of TBaseType))
        ' Removes only the first matching item. An item not in the list is ignored.
        mobjStack.Remove(Item)
    End Sub

    'Gets or sets a modifier at the
    'specified index
    Default Public Property Modifier(ByVal Index As Integer) As IModifier(Of TBaseType)
        Get
            Return mobjStack(Index)
        End Get
        Set(ByVal value As IModifier(Of TBaseType))
            mobjStack(Index) = value
        End Set
    End Property

    'Adds a modifier to the stack
    'directly on top of the rest
    Public Sub Push(ByVal Item As IModifier(Of TBaseType))
        mobjStack.Add(Item)
    End Sub

    'Returns the stack on top modifer
    'and removes it from the stack
    Public Function Pop() As IModifier(Of TBaseType)
        ' An empty stack returns Nothing here, while Peek throws.
        If mobjStack.Count = 0 Then Return Nothing
        Dim item As IModifier(Of TBaseType) = mobjStack(mobjStack.Count - 1)
        mobjStack.RemoveAt(mobjStack.Count - 1)
        Return item
    End Function

    'Returns the modifier on top of
    'the stack but does not remove it
    Public Function Peek() As IModifier(Of TBaseType)
        ' Throws when the stack is empty, since the index becomes -1.
        Return mobjStack(mobjStack.Count - 1)
    End Function

    'This calls each modifier in the
    'stack in order from bottom to top
    Public Function Modify(ByVal Basedata As TBaseType) As TBaseType
        ' With an empty stack the input is returned unchanged.
        For i As Integer = 0 To mobjStack.Count - 1
            ' CObj makes this a late-bound lookup of Enabled on the runtime object, so every
            ' item needs a public Enabled member. BaseModifier supplies one.
            If CObj(mobjStack(i)).Enabled Then Basedata = mobjStack(i).Modify(Basedata)
        Next
        Return Basedata
    End Function

    Public ReadOnly Property Disposed As Boolean
        Get
            Return mblnDisposed
        End Get
    End Property

    Private Overloads Sub Dispose(
        ByVal disposing As Boolean)

        If Not mblnDisposed Then

            If disposing Then
                mobjStack.Clear()
                ' After this, every member except Disposed and Dispose throws, because the
                ' list is Nothing.
                mobjStack = Nothing
            End If

        End If

        mblnDisposed = True

    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
