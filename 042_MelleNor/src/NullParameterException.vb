''' <summary>
''' Thrown by ConsoleInputHandler's constructor for a null engine; its constructors pass the message
''' and inner exception to Exception.
''' </summary>
Public Class NullParameterException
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
