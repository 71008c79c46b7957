' Exposes one joystick button as an IValue. It listens to the joystick's ButtonPressed and
' ButtonReleased events, holds 1 while the watched button is down and 0 otherwise, and raises
' StateChanged on each transition. Callers read the level through GetValue and classify it with
' the StateValue pairs, which compare against 0.
Option Explicit On
Option Strict On

Imports Microsoft.DirectX.DirectInput

#Region "JoystickButtonValue Class"
Public Class JoystickButtonValue
    Implements IValue

    Public Event StateChanged() Implements IValue.StateChanged

    ''' <summary>
    ''' Declared WithEvents, so assigning another joystick through the property moves the handlers
    ''' below from the old one to the new one.
    ''' </summary>
    Protected Friend WithEvents mobjJoystick As Joystick
    Property Joystick() As Joystick
        Get
            Return mobjJoystick
        End Get
        Set(ByVal value As Joystick)
            mobjJoystick = value
        End Set
    End Property

    Protected Friend mintIndex As Integer
    Property Index() As Integer
        Get
            Return mintIndex
        End Get
        Set(ByVal value As Integer)
            mintIndex = value
        End Set
    End Property

    Sub New(ByVal Joystick As Joystick, ByVal ButtonIndex As Integer)
        MyBase.New()
        If Joystick Is Nothing Then Throw New ArgumentNullException("Joystick")
        mobjJoystick = Joystick
        mintIndex = ButtonIndex
    End Sub

    Protected Friend mintValue As Integer = 0
    Function GetValue() As Integer Implements IValue.GetValue
        Return mintValue
    End Function

    Function InActiveStateValue() As StateValue Implements IValue.InActiveStateValue
        Return New StateValue(Compare.Equals, 0)
    End Function

    Function ActiveStateValue() As StateValue Implements IValue.ActiveStateValue
        Return New StateValue(Compare.NotEqualTo, 0)
    End Function

    ''' <summary>
    ''' Events arrive for every button, and only the index matching mintIndex updates the value.
    ''' Handler exceptions are swallowed so they never reach the joystick raising the event.
    ''' </summary>
    Private Sub mobjJoystick_ButtonPressed(ByVal ButtonIndex As Integer) Handles mobjJoystick.ButtonPressed
        If ButtonIndex = mintIndex Then
            mintValue = 1
            Try
                RaiseEvent StateChanged()
            Catch
            End Try
        End If
    End Sub

    Private Sub mobjJoystick_ButtonReleased(ByVal ButtonIndex As Integer) Handles mobjJoystick.ButtonReleased
        If ButtonIndex = mintIndex Then
            mintValue = 0
            Try
                RaiseEvent StateChanged()
            Catch
            End Try
        End If
    End Sub

End Class
#End Region
