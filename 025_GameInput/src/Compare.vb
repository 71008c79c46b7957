''' <summary>
''' Enumeration of four comparison choices: greater, equal, less, or not equal.
''' </summary>
Public Enum Compare
    GreaterThen
    Equals
    LessThen
    NotEqualTo
End Enum
