''' <summary>
''' Adds nothing to Exception; its three constructors forward an optional message and inner
''' exception unchanged.
''' </summary>
Public Class ScriptDidNotCompile
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal innerexception As Exception)
        MyBase.New(Message, innerexception)
    End Sub

End Class
