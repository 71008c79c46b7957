Option Explicit On
Option Strict On

''' <summary>
''' One named action bound to one input value of a device. Each time the value changes, the
''' action starts (value enters its active state), changes (active and still active) or stops
''' (value enters its inactive state).
''' </summary>
Public Class UserAction
    Implements IDisposable

    Public Event ActionStart(ByVal [Action] As String, ByVal Device As String, ByVal Value As Integer)
    Public Event ActionChanged(ByVal [Action] As String, ByVal Device As String, ByVal Value As Integer)
    Public Event ActionStop(ByVal [Action] As String, ByVal Device As String)

    Protected Friend mstrAction As String
    Protected Friend mstrDevice As String
    ''' <summary>
    ''' Nothing for sources the manager cannot read yet; such an action never fires.
    ''' </summary>
    Protected Friend WithEvents mobjValue As IValue
    Protected Friend mblnActive As Boolean = False

    Sub New(ByVal [Action] As String, ByVal Device As String, ByVal Value As IValue)
        MyBase.New()
        mstrAction = [Action]
        mstrDevice = Device
        mobjValue = Value
    End Sub

    ReadOnly Property [Action]() As String
        Get
            Return mstrAction
        End Get
    End Property

    ReadOnly Property Device() As String
        Get
            Return mstrDevice
        End Get
    End Property

    ReadOnly Property Value() As IValue
        Get
            Return mobjValue
        End Get
    End Property

    ReadOnly Property IsActive() As Boolean
        Get
            Return mblnActive
        End Get
    End Property

    Private Sub mobjValue_StateChanged() Handles mobjValue.StateChanged
        Dim intValue As Integer = mobjValue.GetValue()
        If mobjValue.ActiveStateValue.Matches(intValue) Then
            If mblnActive Then
                RaiseEvent ActionChanged(mstrAction, mstrDevice, intValue)
            Else
                mblnActive = True
                RaiseEvent ActionStart(mstrAction, mstrDevice, intValue)
            End If
        ElseIf mblnActive AndAlso mobjValue.InActiveStateValue.Matches(intValue) Then
            mblnActive = False
            RaiseEvent ActionStop(mstrAction, mstrDevice)
        End If
    End Sub

    ''' <summary>
    ''' Lets go of the value, so the action raises nothing more.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mobjValue = Nothing
    End Sub

End Class
