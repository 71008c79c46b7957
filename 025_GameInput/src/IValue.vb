''' <summary>
''' Contract for an integer value with inactive and active StateValue results and a state-change
''' event.
''' </summary>
Public Interface IValue
    Function GetValue() As Integer
    Function InActiveStateValue() As StateValue
    Function ActiveStateValue() As StateValue
    Event StateChanged()
End Interface
