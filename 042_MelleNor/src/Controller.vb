''' <summary>
''' Links a source value to a destination value through a function: each Update call, while enabled,
''' reads the source, transforms it and writes the result to the destination. Each of the four
''' settable properties follows the same protocol. First a Before event lets handlers veto the
''' change through its ByRef Cancel flag, then the field is replaced, then a Changed event reports
''' the old and new values. Exceptions thrown by handlers of either event are caught and discarded,
''' so a failing handler never blocks or aborts an assignment.
''' </summary>
Public Class Controller
#Region "Events"
    Public Event BeforeSourceChange(ByRef Cancel As Boolean, ByVal OldValue As IControllerValue, ByVal NewValue As IControllerValue)
    Public Event SourceChanged(ByVal OldValue As IControllerValue, ByVal NewValue As IControllerValue)

    Public Event BeforeDestinationChange(ByRef Cancel As Boolean, ByVal OldValue As IControllerValue, ByVal NewValue As IControllerValue)
    Public Event DestinationChanged(ByVal OldValue As IControllerValue, ByVal NewValue As IControllerValue)

    Public Event BeforeFunctionChange(ByRef Cancel As Boolean, ByVal OldValue As IControllerFunction, ByVal NewValue As IControllerFunction)
    Public Event FunctionChanged(ByVal OldValue As IControllerFunction, ByVal NewValue As IControllerFunction)

    Public Event BeforeEnabledChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
    Public Event EnabledChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)
#End Region
#Region "Variables"
    Protected Friend mobjSource As IControllerValue
    Protected Friend mobjDestination As IControllerValue
    Protected Friend mobjFunction As IControllerFunction
    Protected Friend mblnIsEnabled As Boolean = True
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Sets the fields directly, so no Before or Changed events fire for the initial values;
    ''' nothing here checks the arguments for Nothing.
    ''' </summary>
    Public Sub New(ByVal source As IControllerValue, ByVal destination As IControllerValue, ByVal [Function] As IControllerFunction)
        Me.mobjSource = source
        Me.mobjDestination = destination
        Me.mobjFunction = [Function]
        Me.mblnIsEnabled = True
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' Does nothing while disabled. When enabled, Source, Destination and Function must all be set,
    ''' otherwise the call fails with a NullReferenceException.
    ''' </summary>
    Public Sub Update()
        If mblnIsEnabled Then
            Me.Destination.Value = Me.mobjFunction.Execute(Me.Source.Value)
        End If
    End Sub
#End Region
#Region "Properties"
    Public Property Source() As IControllerValue
        Get
            Return Me.mobjSource
        End Get
        Set(ByVal Value As IControllerValue)
            ' Cancel starts False; a handler must set it True to keep the current source. No
            ' equality check is made, so assigning the same object still raises both events.
            Dim blnCancel As Boolean = False
            Dim objOldSource As IControllerValue

            Try
                RaiseEvent BeforeSourceChange(blnCancel, Me.mobjSource, Value)
            Catch ex As Exception

            End Try

            ' A veto skips both the assignment and the SourceChanged event.
            If blnCancel Then Exit Property

            objOldSource = Me.mobjSource
            Me.mobjSource = Value

            Try
                RaiseEvent SourceChanged(objOldSource, Me.mobjSource)
            Catch ex As Exception

            End Try

        End Set
    End Property
    Public Property Destination() As IControllerValue
        Get
            Return Me.mobjDestination
        End Get
        Set(ByVal Value As IControllerValue)
            Dim blnCancel As Boolean = False
            Dim objOldDest As IControllerValue

            Try
                RaiseEvent BeforeDestinationChange(blnCancel, Me.mobjDestination, Value)
            Catch ex As Exception

            End Try

            ' Returning here leaves the destination untouched and suppresses DestinationChanged.
            If blnCancel Then Exit Property

            objOldDest = Me.mobjDestination
            Me.mobjDestination = Value

            Try
                RaiseEvent DestinationChanged(objOldDest, Me.mobjDestination)
            Catch ex As Exception

            End Try

        End Set
    End Property
    Public Property [Function]() As IControllerFunction
        Get
            Return Me.mobjFunction
        End Get
        Set(ByVal Value As IControllerFunction)
            Dim blnCancel As Boolean = False
            Dim objOldFunction As IControllerFunction

            Try
                RaiseEvent BeforeFunctionChange(blnCancel, Me.mobjFunction, Value)
            Catch ex As Exception

            End Try

            ' A vetoed change keeps the old function in use by the next Update.
            If blnCancel Then Exit Property

            objOldFunction = Me.mobjFunction
            Me.mobjFunction = Value

            Try
                RaiseEvent FunctionChanged(objOldFunction, Me.mobjFunction)
            Catch ex As Exception

            End Try

        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return Me.mblnIsEnabled
        End Get
        Set(ByVal Value As Boolean)
            Dim blnCancel As Boolean = False
            Dim blnOldValue As Boolean

            Try
                ' The events are raised even when the new value equals the current state, so
                ' handlers also see True-to-True and False-to-False transitions.
                RaiseEvent BeforeEnabledChange(blnCancel, Me.mblnIsEnabled, Value)
            Catch ex As Exception

            End Try

            If blnCancel Then Exit Property

            blnOldValue = Me.mblnIsEnabled
            Me.mblnIsEnabled = Value

            Try
                RaiseEvent EnabledChanged(blnOldValue, Me.mblnIsEnabled)
            Catch ex As Exception

            End Try

        End Set
    End Property
#End Region
End Class
