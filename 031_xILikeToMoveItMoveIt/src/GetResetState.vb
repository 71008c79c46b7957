''' <summary>
''' Expresses the function of returning wheter the reset flag is set.
''' </summary>
''' <returns>Returns <c>True</c> if the containing object is set to be reset;
''' otherwise, <c>False</c></returns>
Public Delegate Function GetResetState() As Boolean
