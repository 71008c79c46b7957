Option Explicit On
Option Strict On

''' <summary>
''' Maps one mouse axis to its last relative reading: active while the mouse moves on that axis
''' (value not 0), inactive when it rests.
''' </summary>
Public Class MouseAxisValue
    Implements IValue

    Public Enum MouseAxis
        X
        Y
        Z
    End Enum

    Public Event StateChanged() Implements IValue.StateChanged

    ''' <summary>
    ''' WithEvents attaches the three handlers below to this mouse; the value follows only the mouse
    ''' held here.
    ''' </summary>
    Protected Friend WithEvents mobjMouse As Mouse
    Protected Friend mintAxis As MouseAxis
    ''' <summary>
    ''' Stays 0 until the mouse reports a change on this axis, so a new value starts inactive.
    ''' </summary>
    Protected Friend mintValue As Integer = 0

    Sub New(ByVal Mouse As Mouse, ByVal Axis As MouseAxis)
        MyBase.New()
        If Mouse Is Nothing Then Throw New ArgumentNullException("Mouse")
        mobjMouse = Mouse
        mintAxis = Axis
    End Sub

    Function GetValue() As Integer Implements IValue.GetValue
        Return mintValue
    End Function

    Function InActiveStateValue() As StateValue Implements IValue.InActiveStateValue
        Return New StateValue(Compare.Equals, 0)
    End Function

    ''' <summary>
    ''' Any non-zero reading is active; through UserAction, readings 4 then -2 start then change the
    ''' action, and 0 stops it.
    ''' </summary>
    Function ActiveStateValue() As StateValue Implements IValue.ActiveStateValue
        Return New StateValue(Compare.NotEqualTo, 0)
    End Function

    ''' <summary>
    ''' All three handlers funnel here; StateChanged is raised only for this value's axis but on
    ''' every change, even when the active or inactive state stays the same.
    ''' </summary>
    Private Sub SetValue(ByVal Axis As MouseAxis, ByVal Value As Integer)
        If Axis = mintAxis Then
            mintValue = Value
            RaiseEvent StateChanged()
        End If
    End Sub

    Private Sub mobjMouse_XAxisChanged(ByVal Value As Integer) Handles mobjMouse.XAxisChanged
        SetValue(MouseAxis.X, Value)
    End Sub

    Private Sub mobjMouse_YAxisChanged(ByVal Value As Integer) Handles mobjMouse.YAxisChanged
        SetValue(MouseAxis.Y, Value)
    End Sub

    Private Sub mobjMouse_ZAxisChanged(ByVal Value As Integer) Handles mobjMouse.ZAxisChanged
        SetValue(MouseAxis.Z, Value)
    End Sub

End Class
