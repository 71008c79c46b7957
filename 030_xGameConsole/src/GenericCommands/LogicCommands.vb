' Adds conditional and comparison commands to the console's command manager. OnConnect registers
' iftrue, iffalse and equals after the base connect has run. Each command first runs its arguments
' through the manager's ProcessArguments. The two if commands expect the form "value then command"
' and hand the rebuilt command text back to the manager's Execute. They return whatever that
' command returns.
Imports System.ComponentModel

Namespace GenericCommands
    Public Class LogicCommands
        Inherits xGameConsole.GenericCommands.BaseCommands
        ' Not scoped yet as a variable system would require message passing for
        ' a better console.

#Region " Members "
        Private mobjVaribles As New Generic.Dictionary(Of String, String)
#End Region

#Region " Commands "
        <Category("Logic"), _
        Description("If the first argument evaluates to true this command will execute the specified command.")> _
        Private Function IfTrueCommand(ByVal Args() As String) As String
            ' Arguments are processed here whatever AutoProcessArguments is set to, so the checks
            ' below see processed values.
            Args = Me.mobjManager.ProcessArguments(Args)

            ' The value, the word then and at least one command word are needed. For example,
            ' "iftrue True then echo hi" gives five items, and words from index 2 rebuild "echo
            ' hi".
            If Args.Length < 3 Then Return Nothing
            If Args(1).Trim.ToLower <> "then" Then Return Nothing

            If CBool(Args(0)) = True Then
                Return Me.mobjManager.Execute(Helpers.StringArrayToString(Args, 2, " "c))
            End If

            Return Nothing
        End Function

        <Category("Logic"), _
        Description("If the first argument evaluates to false this command will execute the specified command.")> _
        Private Function IfFalseCommand(ByVal Args() As String) As String
            Args = Me.mobjManager.ProcessArguments(Args)

            ' This is the same shape check as iftrue, so short or misordered input silently
            ' returns Nothing.
            If Args.Length < 3 Then Return Nothing
            If Args(1).Trim.ToLower <> "then" Then Return Nothing

            If CBool(Args(0)) = False Then
                Return Me.mobjManager.Execute(Helpers.StringArrayToString(Args, 2, " "c))
            End If

            Return Nothing
        End Function

        <Category("Logic"), _
        Description("Compars two values and returns true or false.")> _
        Private Function EqualsCommand(ByVal Args() As String) As String
            Args = Me.mobjManager.ProcessArguments(Args)

            ' Fewer than two values compare as false, and any values past the second are ignored.
            If Args.Length < 2 Then Return Boolean.FalseString
            If Args(0) = Args(1) Then
                Return Boolean.TrueString
            End If

            Return Boolean.FalseString
        End Function

#End Region

#Region " Overrides "
        Public Overrides Sub OnConnect(ByVal Manager As xGameConsole.CommandManager, ByVal ExtenderManager As xGameConsole.CommandExtenderManager)
            MyBase.OnConnect(Manager, ExtenderManager)

            ' Add commands.
            MyBase.DoAddCommand("iftrue", AddressOf IfTrueCommand)
            MyBase.DoAddCommand("iffalse", AddressOf IfFalseCommand)
            MyBase.DoAddCommand("equals", AddressOf EqualsCommand)

        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Console As xGameConsole.Console)
            MyBase.New(Console)
        End Sub
#End Region
    End Class
End Namespace
