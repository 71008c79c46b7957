' Generic contract for a named-variable store. Each operation returns a Boolean for success, and
' GetValue passes the found value back through its ByRef parameter.
Option Strict On


Public Interface IVaribleList(Of TName, TValue)

    Function Add(ByVal VaribleName As TName, ByVal Value As TValue) As Boolean

    Function Remove(ByVal VaribleName As TName) As Boolean

    Function SetValue(ByVal VaribleName As TName, ByVal Value As TValue) As Boolean

    Function GetValue(ByVal VaribleName As TName, ByRef Value As TValue) As Boolean

    Function VaribleExists(ByVal VaribleName As TName) As Boolean

    Function ValidateVaribleName(ByVal VaribleName As TName) As Boolean

End Interface
