' Keeps a per-instance table of named string values and exposes operations on it as console
' commands for creating, setting, reading, appending, adding, deleting and listing values.
' OnConnect runs the base connection and then registers each handler under its command name. Each
' handler returns Nothing unless the connected flag is set and a manager exists. Every handler
' except the listing one then passes its raw arguments through the manager's ProcessArguments
' before checking how many there are. Values are always stored as text, and AddVar converts them
' to Single only for the arithmetic.
Imports System
Imports System.ComponentModel
Imports System.Math
Imports Microsoft.VisualBasic
Namespace GenericCommands
    Public Class VaribleCommands
        Inherits BaseCommands

        ''' <summary>
        ''' Shared by all handlers of this instance. The default string comparer makes names
        ''' case-sensitive, so "Score" and "score" are separate variables.
        ''' </summary>
        Private mobjVaribles As New Dictionary(Of String, String)

        <Description("Adds two numeric varibles together. If /n or -n is specified as the last argument no text will be printed out to the console."), Category("Varibles")> _
        Public Function AddVar(ByVal args() As String) As String
            If mblnIsConnected = False Then Return Nothing
            If mobjManager Is Nothing Then Return Nothing
            ' Argument counts below are checked on the processed array, not the raw one.
            args = mobjManager.ProcessArguments(args)
            ' Accepts a name and a value, plus an optional quiet flag as a third argument. Any
            ' other count returns Nothing with no message.
            If args.Length < 2 Or args.Length > 3 Then
                Return Nothing
            End If
            If mobjVaribles.ContainsKey(args(0)) = False Then
                ' The quiet check always reads the last argument. The function then exits and
                ' returns Nothing.
                If args(args.Length - 1).Trim.ToLower <> "/n" And args(args.Length - 1).Trim.ToLower <> "-n" Then Print("A varible with the name " & args(0) & " does not exist!")
                Exit Function
            End If
            ' The stored value is checked before the operand, so a missing or non-numeric variable
            ' is reported first.
            If Not IsNumeric(mobjVaribles(args(0))) = True Then
                If args(args.Length - 1).Trim.ToLower <> "/n" And args(args.Length - 1).Trim.ToLower <> "-n" Then Print("The varible does not appear to be numeric.")
                Exit Function
            End If
            If Not IsNumeric(args(1)) = True Then
                If args(args.Length - 1).Trim.ToLower <> "/n" And args(args.Length - 1).Trim.ToLower <> "-n" Then Print("A non numeric value was specified. The value was " & args(1))
                Exit Function
            End If
            ' For example, a stored "2.5" plus an argument "4" gives 6.5. The sum is written back
            ' as "6.5" and returned as text. Parsing and formatting follow the current culture.
            Dim f As Single = CSng(mobjVaribles(args(0)))
            Dim f2 As Single = CSng(args(1))
            mobjVaribles(args(0)) = (f + f2).ToString
            Return mobjVaribles(args(0))
        End Function

        <Description("Appends data to the value of a varible. If /n or -n is specified as the last argument no text will be printed out to the console."), Category("Varibles")> _
        Public Function VarAppend(ByVal args() As String) As String
            If mblnIsConnected = False Then Return Nothing
            If mobjManager Is Nothing Then Return Nothing
            args = mobjManager.ProcessArguments(args)
            If args.Length < 2 Or args.Length > 3 Then
                Return Nothing
            End If
            If mobjVaribles.ContainsKey(args(0)) = False Then
                If args(args.Length - 1).Trim.ToLower <> "/n" And args(args.Length - 1).Trim.ToLower <> "-n" Then Print("A varible with the name " & args(0) & " does not exist!")
                Exit Function
            End If
            ' Concatenates with no separator, so "ab" plus "cd" becomes "abcd". Nothing is printed
            ' and the function returns Nothing on success.
            mobjVaribles(args(0)) = mobjVaribles(args(0)) & args(1)
        End Function

        <Category("Varibles"), Description("Creates a varible. If /n or -n is specified as the last argument no text will be printed out to the console.")> _
        Public Function CreateVar(ByVal args() As String) As String
            If mblnIsConnected = False Then Return Nothing
            If mobjManager Is Nothing Then Return Nothing
            args = mobjManager.ProcessArguments(args)

            If args.Length < 2 Or args.Length > 3 Then
                Return Nothing
            End If
            ' The duplicate check comes before Add because Dictionary.Add throws on an existing
            ' key. An existing variable is never overwritten here.
            If mobjVaribles.ContainsKey(args(0)) = True Then
                If args(args.Length - 1).Trim.ToLower <> "/n" And args(args.Length - 1).Trim.ToLower <> "-n" Then Print("A varible with the name " & args(0) & " already exists!")
                Exit Function
            End If
            mobjVaribles.Add(args(0), args(1))
        End Function

        <Category("Varibles"), Description("Sets the value of a varible. If /n or -n is specified as the last argument no text will be printed out to the console.")> _
        Public Function SetVar(ByVal args() As String) As String
            If mblnIsConnected = False Then Return Nothing
            If mobjManager Is Nothing Then Return Nothing
            args = mobjManager.ProcessArguments(args)

            If args.Length < 2 Or args.Length > 3 Then
                Return Nothing
            End If
            If mobjVaribles.ContainsKey(args(0)) = False Then
                If args(args.Length - 1).Trim.ToLower <> "/n" And args(args.Length - 1).Trim.ToLower <> "-n" Then Print("A varible with the name " & args(0) & " does not exist!")
                Exit Function
            End If
            ' Only overwrites an existing name. SetVar never creates one, so CreateVar must run
            ' first.
            mobjVaribles(args(0)) = args(1)
        End Function

        <Description("Gets the value of a varible. If /n or -n is specified as the last argument no text will be printed out to the console."), Category("Varibles")> _
        Public Function GetVar(ByVal args() As String) As String
            If mblnIsConnected = False Then Return Nothing
            If mobjManager Is Nothing Then Return Nothing
            args = mobjManager.ProcessArguments(args)

            ' Takes just the name, or the name and the quiet flag. With a single argument, the
            ' flag check reads the name itself.
            If args.Length < 1 Or args.Length > 2 Then
                Return Nothing
            End If
            If mobjVaribles.ContainsKey(args(0)) = False Then
                If args(args.Length - 1).Trim.ToLower <> "/n" And args(args.Length - 1).Trim.ToLower <> "-n" Then Print("A varible with the name " & args(0) & " does not exist!")
                Exit Function
            End If
            ' The value comes back as the command's result, and nothing is printed on success.
            Return mobjVaribles(args(0))

        End Function

        <Category("Varibles"), Description("Deletes a varible.")> _
        Public Function DeleteVar(ByVal args() As String) As String
            If mblnIsConnected = False Then Return Nothing
            If mobjManager Is Nothing Then Return Nothing
            args = mobjManager.ProcessArguments(args)

            ' Requires exactly the name. There is no quiet flag here, so the missing-name message
            ' is always printed.
            If Not args.Length = 1 Then
                Return Nothing
            End If
            If mobjVaribles.ContainsKey(args(0)) = False Then
                Print("A varible with the name " & args(0) & " does not exist!")
                Exit Function
            End If
            mobjVaribles.Remove(args(0))
        End Function

        <Category("Varibles"), Description("Displays a list of all the created varibles.")> _
        Private Function ListVaribles(ByVal args() As String) As String
            If mblnIsConnected = False Then Return Nothing
            If mobjManager Is Nothing Then Return Nothing
            ' Copies the keys into an array before printing. With no variables the array is empty,
            ' and the listing shows only the header and "0 varible(s).".
            Dim values(mobjVaribles.Keys.Count - 1) As String
            mobjVaribles.Keys.CopyTo(values, 0)

            PrintBlankLine()
            Print("Varible             Value")
            Print("------------------------------------------------")
            Dim s As String = ""
            For Each s In values
                ' Max(1, 20 - n) pads the name out to 20 characters. A 5-character name gets
                ' 15 spaces, so its value starts at column 20. A name of 20 or more characters
                ' gets a single space before its value.
                Print(s & Space(Max(1, 20 - s.Length)) & mobjVaribles(s))
            Next

            PrintBlankLine()
            Print(mobjVaribles.Count.ToString & " varible(s).")
        End Function

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Console As Console)
            MyBase.New(Console)
        End Sub

        ''' <summary>
        ''' The base OnConnect runs before registration. The command names differ from some method
        ''' names: ListVaribles is registered as "listvars", VarAppend as "appendvar", and AddVar as
        ''' "addvar".
        ''' </summary>
        Public Overrides Sub OnConnect(ByVal Manager As xGameConsole.CommandManager, ByVal ExtenderManager As CommandExtenderManager)
            MyBase.OnConnect(Manager, ExtenderManager)
            DoAddCommand("createvar", AddressOf CreateVar)
            DoAddCommand("setvar", AddressOf SetVar)
            DoAddCommand("getvar", AddressOf GetVar)
            DoAddCommand("deletevar", AddressOf DeleteVar)
            DoAddCommand("listvars", AddressOf ListVaribles)
            DoAddCommand("appendvar", AddressOf VarAppend)
            DoAddCommand("addvar", AddressOf AddVar)

        End Sub
    End Class
End Namespace
