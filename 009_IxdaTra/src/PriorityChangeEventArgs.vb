''' <summary>
''' Cancelable event data holding a task priority before and after a change, with the Cancel flag
''' inherited from CancelEventArgs, so a handler can read both levels and set Cancel.
''' </summary>
<CLSCompliant(True)> _
Public Class PriorityChangeEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Protected Friend msngOldValue As EngineTaskPriority
    Public Property OldValue() As EngineTaskPriority
        Get
            Return msngOldValue
        End Get
        Set(ByVal value As EngineTaskPriority)
            msngOldValue = value
        End Set
    End Property
    Protected Friend msngNewValue As EngineTaskPriority
    Public Property NewValue() As EngineTaskPriority
        Get
            Return msngNewValue
        End Get
        Set(ByVal value As EngineTaskPriority)
            msngNewValue = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub
    Public Sub New(ByVal OldValue As EngineTaskPriority, ByVal NewValue As EngineTaskPriority)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
    ''' <summary>
    ''' Goes through the Cancel constructor first, then sets both values through the properties.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As EngineTaskPriority, ByVal NewValue As EngineTaskPriority)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class
