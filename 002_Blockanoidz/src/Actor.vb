' Gives a physics object a health value and a maximum health value, each changed through a
' before-event and an after-event. A setter raises a cancellable before-event, stores the value
' from its event args, then announces the stored value.
Imports xSomatic
Imports CommonEventArgs

''' <summary>Implements an Actor object that also has Health (Sub Classes can drive it).</summary>
<CLSCompliant(True)> Public Class Actor
    Inherits PhisicsObject

    'Health and Health Properties/Events.
    Public Event BeforeHealthChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)
    Public Event AfterHealthChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeMaxHealthChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)
    Public Event AfterMaxHealthChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    ''' <summary>
    ''' Protected Friend, so subclasses can write it directly without raising either event.
    ''' </summary>
    Protected Friend msngMaxHealth As Single
    Public Property Health() As Single
        Get
            Return msngHealth
        End Get
        Set(ByVal Value As Single)
            Dim e As New SingleChangeEventArgs(msngHealth, Value)
            ' Exceptions from handlers are swallowed, so a failing listener neither blocks the set
            ' nor reaches the caller.
            Try : RaiseEvent BeforeHealthChange(Me, e) : Catch : End Try
            ' Cancelling keeps the old value and skips AfterHealthChange.
            If e.Cancel Then Exit Property
            ' Stores e.NewValue, not Value, so the event args decide what is kept.
            msngHealth = e.NewValue
            e = Nothing
            Try : RaiseEvent AfterHealthChange(Me, New SingleEventArgs(msngHealth)) : Catch : End Try
        End Set
    End Property
    Public Property MaxHealth() As Single
        Get
            Return msngMaxHealth
        End Get
        Set(ByVal Value As Single)
            Dim e As New SingleChangeEventArgs(msngMaxHealth, Value)
            Try : RaiseEvent BeforeMaxHealthChange(Me, e) : Catch : End Try
            ' Same cancel, store and notify order as Health.
            If e.Cancel Then Exit Property
            msngMaxHealth = e.NewValue
            e = Nothing
            Try : RaiseEvent AfterMaxHealthChange(Me, New SingleEventArgs(msngMaxHealth)) : Catch : End Try
        End Set
    End Property
    Protected Friend msngHealth As Single
End Class
