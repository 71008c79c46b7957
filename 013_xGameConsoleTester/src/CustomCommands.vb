Public Class CustomCommands
    Inherits xGameConsole.GenericCommands.BaseCommands

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Console As xGameConsole.Console)
        MyBase.New(Console)
    End Sub

    Public Overrides Sub OnConnect(ByVal Manager As xGameConsole.CommandManager, ByVal ExtenderManager As xGameConsole.CommandExtenderManager)
        MyBase.OnConnect(Manager, ExtenderManager)
        DoAddCommand("getuserinput", AddressOf GetUserInput)
    End Sub

    <System.ComponentModel.Description("Prompts the user for there name."), System.ComponentModel.Category("Custom")> _
    Private Function GetUserInput(ByVal Args() As String) As String
        ' Static keeps Check between calls, so the first call asks the question and the callback
        ' call handles the answer.
        Static Check As Boolean = False
        If Not Check Then
            ' Passes this method as the callback, so it runs again once the user replies.
            mobjConsoleReference.AskQuestion("What is your name? ->", AddressOf GetUserInput) '3b: ask the question.'
            Check = True
        Else
            ' Reset so the next "getuserinput" asks again instead of reprinting an old answer.
            Check = False
            Print(mobjConsoleReference.LastResponceToQuestion) '4b: print the answer.'
            Return mobjConsoleReference.LastResponceToQuestion 'if more things need to happen return the anser so that it gets added to the history.'
        End If
        Return Nothing
    End Function
End Class
