''' <summary>
''' Supplies a default message from the GamePackFailedToInit resource when built without arguments;
''' the other constructors pass straight to Exception.
''' </summary>
Public Class GamePackFailedToInitilize
    Inherits Exception

    Public Sub New()
        MyBase.New(My.Resources.GamePackFailedToInit)
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal innerexception As Exception)
        MyBase.New(Message, innerexception)
    End Sub

End Class
