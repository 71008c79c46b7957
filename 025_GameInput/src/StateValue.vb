Option Explicit On
Option Strict On

''' <summary>
''' A test on an input value: the value is compared with Value using Compare. IValue gives one
''' for its active state and one for its inactive state.
''' </summary>
Public Class StateValue

    Protected Friend mintCompare As Compare
    Protected Friend mintValue As Integer

    Sub New(ByVal Compare As Compare, ByVal Value As Integer)
        MyBase.New()
        mintCompare = Compare
        mintValue = Value
    End Sub

    ReadOnly Property Compare() As Compare
        Get
            Return mintCompare
        End Get
    End Property

    ReadOnly Property Value() As Integer
        Get
            Return mintValue
        End Get
    End Property

    ''' <summary>
    ''' True when Value (the reading) compares with the stored value as Compare says; for example
    ''' GreaterThen 0 matches 5.
    ''' </summary>
    Function Matches(ByVal Value As Integer) As Boolean
        Select Case mintCompare
            Case GameInput.Compare.GreaterThen
                Return Value > mintValue
            Case GameInput.Compare.Equals
                Return Value = mintValue
            Case GameInput.Compare.LessThen
                Return Value < mintValue
            Case GameInput.Compare.NotEqualTo
                Return Value <> mintValue
        End Select
        Return False
    End Function

End Class
