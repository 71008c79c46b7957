' Holds a three-component force vector and routes every write, whether to the whole vector or to
' one component, through a cancellable Before/After event pair. Each setter builds change args
' from the current and proposed values and raises the Before event. Unless a handler sets Cancel,
' it stores the args' NewValue rather than the raw Value, then raises the After event with what
' was stored. Exceptions thrown by handlers are caught and ignored, so a failing listener neither
' blocks nor aborts the write.
Option Strict On
Option Explicit On 

Imports System
Imports CommonBaseTypes
Imports CommonEventArgs

Public Class ForceObject

    Implements IForce

    ''' <summary>
    ''' Backing vector shared by all four properties: the Force setter replaces it, while the
    ''' component setters write into its X, Y and Z parts. Friend or derived code can assign it
    ''' directly, which skips all the change events.
    ''' </summary>
    Protected Friend mobjForce As Vector


    Public Event AfterForceChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs) Implements IForce.AfterForceChange
    Public Event AfterXForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements IForce.AfterXForceChange
    Public Event AfterYForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements IForce.AfterYForceChange
    Public Event AfterZForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements IForce.AfterZForceChange
    Public Event BeforeForceChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs) Implements IForce.BeforeForceChange
    Public Event BeforeXForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements IForce.BeforeXForceChange
    Public Event BeforeYForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements IForce.BeforeYForceChange
    Public Event BeforeZForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements IForce.BeforeZForceChange

    Public Sub New()
        Me.mobjForce = New Vector
    End Sub

    ''' <summary>
    ''' Components are stored without raising any change events, since no handler can be attached
    ''' yet.
    ''' </summary>
    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.mobjForce = New Vector(X, Y, Z)
    End Sub

    Property Force() As Vector Implements IForce.Force
        Get
            Return Me.mobjForce
        End Get
        Set(ByVal Value As Vector)
            ' The args carry the current vector and the proposed Value, so handlers can compare
            ' the two and set Cancel.
            Dim objBeforeChangeArgs As New VectorChangeEventArgs(Me.mobjForce, Value)

            ' A handler that throws stops later handlers in the chain, but the empty Catch lets
            ' the setter continue and still check Cancel.
            Try
                RaiseEvent BeforeForceChange(Me, objBeforeChangeArgs)
            Catch

            End Try

            ' On cancel, mobjForce is left as it was and AfterForceChange is not raised.
            If objBeforeChangeArgs.Cancel Then
                objBeforeChangeArgs = Nothing
            Else
                'Change the Value of the variable
                Me.mobjForce = objBeforeChangeArgs.NewValue
                objBeforeChangeArgs = Nothing

                Try
                    ' Listeners receive the vector actually stored, which is NewValue from the
                    ' args, not necessarily the Value passed in.
                    RaiseEvent AfterForceChange(Me, New VectorEventArgs(Me.mobjForce))
                Catch

                End Try
            End If
        End Set
    End Property


    Property XForce() As Single Implements IForce.XForce
        Get
            Return Me.mobjForce.X
        End Get
        Set(ByVal Value As Single)
            ' For example, with X at 2 and Value 5, the args hold 2 and 5. If a handler cancels, X
            ' stays 2 and no After event fires; otherwise X becomes NewValue.
            Dim objBeforeChangeArgs As New SingleChangeEventArgs(Me.mobjForce.X, Value)

            Try
                RaiseEvent BeforeXForceChange(Me, objBeforeChangeArgs)
            Catch

            End Try

            If objBeforeChangeArgs.Cancel Then
                objBeforeChangeArgs = Nothing
            Else
                'Change the Value of the variable
                Me.mobjForce.X = objBeforeChangeArgs.NewValue
                objBeforeChangeArgs = Nothing

                Try
                    ' Raised only after the component has been written, with the stored X.
                    RaiseEvent AfterXForceChange(Me, New SingleEventArgs(Me.mobjForce.X))
                Catch

                End Try
            End If
        End Set
    End Property

    Property YForce() As Single Implements IForce.YForce
        Get
            Return Me.mobjForce.Y
        End Get
        Set(ByVal Value As Single)
            ' Same cancellable sequence as XForce, applied to the Y component.
            Dim objBeforeChangeArgs As New SingleChangeEventArgs(Me.mobjForce.Y, Value)

            Try
                RaiseEvent BeforeYForceChange(Me, objBeforeChangeArgs)
            Catch

            End Try

            If objBeforeChangeArgs.Cancel Then
                objBeforeChangeArgs = Nothing
            Else
                'Change the Value of the variable
                Me.mobjForce.Y = objBeforeChangeArgs.NewValue
                objBeforeChangeArgs = Nothing

                Try
                    RaiseEvent AfterYForceChange(Me, New SingleEventArgs(Me.mobjForce.Y))
                Catch

                End Try
            End If
        End Set
    End Property

    Property ZForce() As Single Implements IForce.ZForce
        Get
            Return Me.mobjForce.Z
        End Get
        Set(ByVal Value As Single)
            ' Same cancellable sequence as XForce, applied to the Z component.
            Dim objBeforeChangeArgs As New SingleChangeEventArgs(Me.mobjForce.Z, Value)

            Try
                RaiseEvent BeforeZForceChange(Me, objBeforeChangeArgs)
            Catch

            End Try

            If objBeforeChangeArgs.Cancel Then
                objBeforeChangeArgs = Nothing
            Else
                'Change the Value of the variable
                Me.mobjForce.Z = objBeforeChangeArgs.NewValue
                objBeforeChangeArgs = Nothing

                Try
                    ' The stored Z is reported; any exception from this handler is caught and
                    ' ignored.
                    RaiseEvent AfterZForceChange(Me, New SingleEventArgs(Me.mobjForce.Z))
                Catch

                End Try
            End If
        End Set
    End Property

End Class
