''' <summary>
''' Actor is an entity that holds a health value and lets listeners veto or observe changes to it.
''' Setting Health first raises BeforeHealthChange with a ByRef cancel flag and the old and new
''' values; if a handler sets the flag, the stored value stays as it was and no further event fires.
''' Otherwise the new value is stored and HealthChanged reports the old and new values, even when
''' they are equal. Exceptions from handlers of either event are swallowed. Writes to the Protected
''' Friend field bypass both events.
''' </summary>
Public Class Actor
    Inherits Entity

    '.:: PROTECTED PROPERTIES ::.

    Protected Friend msngHealth As Single

    '.:: EVENTS ::.

    Public Event BeforeHealthChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
    Public Event HealthChanged(ByVal OldValue As Single, ByVal NewValue As Single)

    '.:: PUBLIC PROPERTIES ::.

    Public Property Health As Single
        Get
            Return msngHealth

        End Get
        Set(ByVal value As Single)
            Dim lblnCancel As Boolean
            Dim lsngOldValue As Single

            'begin change test...
            lblnCancel = False
            Try
                RaiseEvent BeforeHealthChange(lblnCancel, msngHealth, value)
            Catch
            End Try
            If lblnCancel Then Exit Property
            'do the actual change...
            lsngOldValue = msngHealth
            msngHealth = value
            'fire event
            Try
                RaiseEvent HealthChanged(lsngOldValue, msngHealth)
            Catch
            End Try
            'done.
        End Set
    End Property

    '.:: CONSTRUCTORS ::.

    Public Sub New()
        MyBase.New()
    End Sub

End Class
