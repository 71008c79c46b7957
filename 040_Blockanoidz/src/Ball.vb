''' <summary>
''' Ball is an Entity subtype that adds nothing beyond the base constructor.
''' </summary>
Public Class Ball
    Inherits Entity

    '.:: CONSTRUCTORS ::.

    Public Sub New()
        MyBase.New()
    End Sub

End Class
