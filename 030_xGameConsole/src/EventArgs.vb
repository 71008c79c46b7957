''' <summary>
''' Raised before and after a command runs: the command's name, its arguments and its return
''' value. Setting Cancel in BeforeCommandExecuted keeps the command from running.
''' </summary>
Public Class ReturnValueEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Private mstrCommand As String
    Private mstrArgs As String()
    Private mstrReturnValue As String

    Public ReadOnly Property Command() As String
        Get
            Return mstrCommand
        End Get
    End Property

    Public ReadOnly Property Args() As String()
        Get
            Return mstrArgs
        End Get
    End Property

    Public ReadOnly Property ReturnValue() As String
        Get
            Return mstrReturnValue
        End Get
    End Property

    Public Sub New(ByVal Command As String, ByVal Args As String(), ByVal ReturnValue As String, ByVal Cancel As Boolean)
        MyBase.New(Cancel)
        mstrCommand = Command
        mstrArgs = Args
        mstrReturnValue = ReturnValue
    End Sub
End Class

''' <summary>
''' Carries one line of text, as printed to the console.
''' </summary>
Public Class TextEventArgs
    Inherits EventArgs

    Private mstrText As String

    Public ReadOnly Property Text() As String
        Get
            Return mstrText
        End Get
    End Property

    Public Sub New(ByVal Text As String)
        MyBase.New()
        mstrText = Text
    End Sub
End Class
