''' <summary>
''' Contract for one Syncronize call, which ValueBinder implements by pushing a source value into a
''' bound member.
''' </summary>
Public Interface IValueBinder
    Sub Syncronize()
End Interface
