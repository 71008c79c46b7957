''' <summary>
''' Allows any class to mutate into a base type by use of a modifier.
''' </summary>
''' <typeparam name="TBaseType"></typeparam>
''' <remarks></remarks>
Public Interface IModifier(Of TBaseType)
  ' Mutates Me into a new instance of TBaseType, then returns it.
  Function Modify(ByVal Basedata As TBaseType) As TBaseType
End Interface
