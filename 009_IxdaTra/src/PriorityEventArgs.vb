''' <summary>
''' Holds one task priority value as plain data; unlike the other argument classes it derives from
''' no event-args base.
''' </summary>
<CLSCompliant(True)> _
Public Class PriorityEventArgs
    Protected Friend msngValue As EngineTaskPriority
    Public Property Value() As EngineTaskPriority
        Get
            Return msngValue
        End Get
        Set(ByVal value As EngineTaskPriority)
            msngValue = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal NewValue As EngineTaskPriority)
        Me.New()
        Value = NewValue
    End Sub
End Class
