Option Explicit On
Option Strict On

''' <summary>
''' Maps one mouse button to a value: 1 while the button is held and 0 otherwise. It changes
''' only when the mouse raises its button events.
''' </summary>
Public Class MouseButtonValue
    Implements IValue

    Public Event StateChanged() Implements IValue.StateChanged

    Protected Friend WithEvents mobjMouse As Mouse
    ''' <summary>
    ''' Numbered as Mouse raises them, 0 being the left button; an index Mouse never reports, above
    ''' 7, keeps the value at 0.
    ''' </summary>
    Protected Friend mintIndex As Integer
    ''' <summary>
    ''' 0 until the first press, so the value starts inactive.
    ''' </summary>
    Protected Friend mintValue As Integer = 0

    Sub New(ByVal Mouse As Mouse, ByVal ButtonIndex As Integer)
        MyBase.New()
        If Mouse Is Nothing Then Throw New ArgumentNullException("Mouse")
        mobjMouse = Mouse
        mintIndex = ButtonIndex
    End Sub

    Function GetValue() As Integer Implements IValue.GetValue
        Return mintValue
    End Function

    Function InActiveStateValue() As StateValue Implements IValue.InActiveStateValue
        Return New StateValue(Compare.Equals, 0)
    End Function

    ''' <summary>
    ''' Values are only ever 0 or 1 here, so NotEqualTo 0 matches exactly when the button is held.
    ''' </summary>
    Function ActiveStateValue() As StateValue Implements IValue.ActiveStateValue
        Return New StateValue(Compare.NotEqualTo, 0)
    End Function

    ''' <summary>
    ''' Each press sets 1 and raises StateChanged, so a bound UserAction starts; the matching
    ''' release sets 0 and stops it.
    ''' </summary>
    Private Sub mobjMouse_ButtonPressed(ByVal ButtonIndex As Integer) Handles mobjMouse.ButtonPressed
        If ButtonIndex = mintIndex Then
            mintValue = 1
            RaiseEvent StateChanged()
        End If
    End Sub

    Private Sub mobjMouse_ButtonReleased(ByVal ButtonIndex As Integer) Handles mobjMouse.ButtonReleased
        If ButtonIndex = mintIndex Then
            mintValue = 0
            RaiseEvent StateChanged()
        End If
    End Sub

End Class
