Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.IO

Namespace GenericCommands

    ' This is just an example of how to implement a basic command extender.
    ' I suppost this class could also be used to implement general commands that
    ' modify the console state and behavior.
    Public Class GenericCommands
        Inherits xGameConsole.GenericCommands.BaseCommands
        ' This class will intergrate with the console and provide some basic commands. such as
        ' create alias, debug, setsize, setspeed, etc etc.

#Region " Commands -- Utility"
        ''' <summary>
        ''' Kept as a constant so the Description attribute can use it. ListCommands splits text at
        ''' each vbNewLine and prints every later line indented under the description column.
        ''' </summary>
        Private Const STR_ListCommands As String = "Displays a list of all the commands registered with the console." & vbNewLine _
                                                 & "Use /w parameter to list multiple commands on one line." & vbNewLine _
                                                 & "Specifying a numeric value will control how much spacing there is between" & vbNewLine _
                                                 & "the comamnds and there descriptions. NOTE: /w must preceed any numeric value."

        <Description("Displays a category attribute for a command." & vbNewLine & _
                    "Example: cat >command or command alias<" & vbNewLine & _
                    "Example: cat /a   displays all categories." & vbNewLine & _
                    "Example: cat /a  >category< displays all commands belonging to specified category."), _
        Category("Generic")> _
        Private Function ShowCategory(ByVal args() As String) As String
            ' Without a connection or a manager there is nothing to query, so the command prints
            ' nothing and returns an empty string.
            If MyBase.mblnIsConnected = False Or MyBase.mobjManager Is Nothing Then Return String.Empty

            ' Make sure that arguments were given.
            If Me.mobjManager.AutoProcessArguments = False Then args = Me.mobjManager.ProcessArguments(args)
            ' Arguments are processed here only when the manager doesn't do it automatically. A
            ' null or empty result leaves no category name or /a switch to match on.
            If args Is Nothing Then
                Me.Print("No arguments given.")
                Return String.Empty
            ElseIf args.Length = 0 Then
                Me.Print("No arguments given.")
                Return String.Empty
            End If

            ' Get a commandlist.
            Dim commands() As String = Me.mobjManager.GetCommandList()
            ' The default column width is 20. A numeric second argument can widen it but never
            ' narrow it: "cat /a 10" keeps 20, while "cat /a 30" uses 30.
            Dim iSpacing As Integer = 20
            ' Specifies the size of the spacing between the command and it's description.
            ' -- This value will adapt depending upon the length of descriptions.
            Dim iSpaceValue As Integer = iSpacing

            ' Were we given a spacing value?
            If args.Length = 2 Then
                ' IsNumeric also accepts fractions, and CInt rounds them, so 30.6 gives a width of
                ' 31.
                If IsNumeric(args(1)) Then
                    ' If the numeric value is too small we will revert back to the default spacing
                    ' we don't want the output to be too cramped.
                    iSpaceValue = Math.Max(CInt(args(1)), iSpacing)
                End If
            End If

            ' Display the commands.
            Me.Print("Category" & Space(iSpaceValue - 8) & "Command") ' Print heading.
            ' "Category" is 8 characters, so padding it with iSpaceValue - 8 spaces starts
            ' "Command" at column iSpaceValue. The dash line is iSpaceValue + 16 long, which is 36
            ' at the default.
            Me.Print("--------" & New String("-"c, iSpaceValue + 8)) ' Print heading.
            Dim strCategory As String
            For Each strCommand As String In commands
                ' Get category name.
                strCategory = GetCategoryDescription(strCommand)
                ' Any first argument other than /a is taken as a category name. It is compared
                ' after trimming and lowercasing both sides.
                If args(0).ToLower <> "/a" Then
                    If args(0).Trim.ToLower = strCategory.Trim.ToLower Then
                        ' The padding is the difference between the column and the category
                        ' length. "Logic" (5) at width 20 gets 15 spaces and lines up. A
                        ' 25-character category gets 5 spaces instead and overruns the column.
                        Me.Print(strCategory & Space((Math.Max(iSpaceValue, strCategory.Length) - Math.Min(iSpaceValue, strCategory.Length))) & strCommand)
                    End If
                Else
                    ' Not a conditional statement... just print it out fool
                    Me.Print(strCategory & Space((Math.Max(iSpaceValue, strCategory.Length) - Math.Min(iSpaceValue, strCategory.Length))) & strCommand)
                End If

            Next

            ' end
            Return String.Empty
        End Function

        ''' <summary>
        ''' Returns the text of the first CategoryAttribute declared directly on the command's
        ''' method. It returns an empty string when the command isn't found, its attributes can't be
        ''' read, or it has no category.
        ''' </summary>
        Private Function GetCategoryDescription(ByVal CommandName As String) As String
            Dim objCommand As xGameConsole.CommandCallback = Me.mobjManager.GetCommand(CommandName, True)

            If objCommand Is Nothing Then
                Return String.Empty
            Else
                ' Get the custom attributes of the command.
                Dim attribs() As Object
                Try
                    attribs = objCommand.Method.GetCustomAttributes(False)
                Catch
                    Return String.Empty
                End Try
                Dim result As Boolean = True
                For Each attrib As Object In attribs
                    If TypeOf attrib Is CategoryAttribute Then
                        Return DirectCast(attrib, CategoryAttribute).Category
                    End If
                Next
                Return String.Empty
            End If
        End Function


        ''' <summary>
        ''' Works like GetCategoryDescription but reads DescriptionAttribute. The empty-string
        ''' fallback lets ListCommands call IndexOf on the result without a null check.
        ''' </summary>
        Private Function GetDescription(ByVal CommandName As String) As String
            Dim objCommand As xGameConsole.CommandCallback = Me.mobjManager.GetCommand(CommandName, True)

            If objCommand Is Nothing Then
                Return String.Empty
            Else
                ' Get the custom attributes of the command.
                Dim attribs() As Object
                Try
                    attribs = objCommand.Method.GetCustomAttributes(False)
                Catch
                    Return String.Empty
                End Try
                Dim result As Boolean = True
                For Each attrib As Object In attribs
                    If TypeOf attrib Is DescriptionAttribute Then
                        Return DirectCast(attrib, DescriptionAttribute).Description
                    End If
                Next
                Return String.Empty
            End If
        End Function


        ''' <summary>
        ''' File format is one alias per line. The first space-separated token is the alias,
        ''' lowercased, and the rest of the line is the command. Lines without a space, blank ones
        ''' included, are skipped.
        ''' </summary>
        <Description("Loads a set of command aliases from a file."), _
        Category("Generic")> _
         Public Function LoadAliasList(ByVal args() As String) As String
            ' This command will load a set of aliases from file.
            If Me.mblnIsConnected = False Or Me.mobjManager Is Nothing Then Return Nothing

            If args Is Nothing Then
                Me.Print("No file was specified.")
                Return Nothing
            ElseIf args.Length = 0 Then
                Me.Print("No file was specified.")
                Return Nothing
            End If

            ' Merge the arguments into a filename.
            Dim strFile As String = String.Join(" ", args)

            ' OrElse matters here. On .NET Framework, Path.GetFileName throws on invalid path
            ' characters, so the whole-path check must run first.
            If strFile.IndexOfAny(Path.GetInvalidPathChars) <> -1 OrElse Path.GetFileName(strFile).IndexOfAny(Path.GetInvalidFileNameChars) <> -1 Then
                Me.Print("Path or file contains invalid characters.")
                Return Nothing
            End If

            ' If the path is not rooted, assume that it points to our current working directory
            If Path.IsPathRooted(strFile) = False Then strFile = Path.Combine(Directory.GetCurrentDirectory, strFile)

            ' Check to see if the directory exists.
            If Directory.Exists(Path.GetDirectoryName(strFile)) = False Then
                Me.Print("Directory with that name does not exist.")
                Return Nothing
            End If

            ' Check to see if the file exists.
            If File.Exists(strFile) = False Then
                Me.Print("File with that filename does not exist.")
                Return Nothing
            End If

            ' Peek returns -1 at the end of the stream, so every line of the file is read.
            Dim sr As New StreamReader(strFile)
            Dim aliasCount As Integer = 0
            Dim line As String
            Dim [alias] As String
            Dim cmd As String
            Dim index As Integer
            Do While sr.Peek <> -1
                ' Trimming first keeps leading spaces from making an empty alias. "  q quit now "
                ' gives alias "q" with command "quit now".
                line = sr.ReadLine.Trim
                index = line.IndexOf(" ")
                If Not index = -1 Then
                    [alias] = line.Substring(0, index).Trim.ToLower
                    cmd = line.Substring(index).Trim

                    ' Any ArgumentException from AddAlias is reported as an existing alias.
                    ' Loading carries on with the next line, and only successful adds are counted.
                    Try
                        Me.mobjManager.AddAlias([alias], cmd)
                        Me.Print("Alias loaded. '" & [alias] & "' executes " & cmd)
                        aliasCount += 1
                    Catch ex As System.ArgumentException
                        Me.Print("Alias '" & [alias] & "' already exists!")
                    End Try
                End If
            Loop
            sr.Close()
            sr = Nothing

            If aliasCount = 1 Then
                Me.Print(aliasCount.ToString & " alias loaded.")
            Else
                Me.Print(aliasCount.ToString & " aliases loaded.")
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Writes one "alias command" line per alias, the same layout LoadAliasList reads back.
        ''' </summary>
        <Category("Generic"), _
        Description("Saves the current set of command aliases to a file.")> _
        Public Function SaveAliasList(ByVal args() As String) As String
            If Me.mblnIsConnected = False Or Me.mobjManager Is Nothing Then Return Nothing

            If args Is Nothing Then
                Me.Print("No file was specified.")
                Return Nothing
            ElseIf args.Length = 0 Then
                Me.Print("No file was specified.")
                Return Nothing
            End If

            ' Merge the arguments into a filename.
            Dim strFile As String = String.Join(" ", args)

            ' The directory part and the file-name part are checked separately so the message can
            ' say which one is bad.
            If Path.GetDirectoryName(strFile).IndexOfAny(Path.GetInvalidPathChars) <> -1 Then
                Me.Print("Path contains invalid characters.")
                Return Nothing
            End If

            If Path.GetFileName(strFile).IndexOfAny(Path.GetInvalidFileNameChars) <> -1 Then
                Me.Print("File contains invalid characters.")
                Return Nothing
            End If

            ' If the path is not rooted, assume that it points to our current working directory
            If Path.IsPathRooted(strFile) = False Then strFile = Path.Combine(Directory.GetCurrentDirectory, strFile)

            ' Check to see if the directory exists.
            If Directory.Exists(Path.GetDirectoryName(strFile)) = False Then
                Me.Print("Directory with that name does not exist.")
                Return Nothing
            End If

            Dim aliases() As String = Me.mobjManager.GetAliasList

            ' Delete the file if it exists.
            If File.Exists(strFile) Then File.Delete(strFile)

            ' Save the aliases.
            Dim sw As New StreamWriter(strFile)
            Dim cmd As String
            ' Each alias is paired with the command it currently maps to in the manager.
            For Each key As String In aliases
                cmd = Me.mobjManager.GetCommandFromAlias(key)
                sw.WriteLine(key & " " & cmd)
            Next
            sw.Flush()
            sw.Close()
            sw = Nothing

            Return Nothing
        End Function

        ''' <summary>
        ''' The name is trimmed and lowercased before lookup. The names registered in OnConnect are
        ''' all lowercase.
        ''' </summary>
        <Description("Displays a description attribute for a command."), _
        Category("Generic")> _
        Private Function ShowDescription(ByVal args() As String) As String
            If Me.mblnIsConnected = False Or Me.mobjManager Is Nothing Then Return Nothing

            If args Is Nothing Then
                Me.Print("No arguments given. Example: desc >command or command alias<")
                Return Nothing
            ElseIf args.Length = 0 Then
                Me.Print("No arguments given. Example: desc >command or command alias<")
                Return Nothing
            End If

            Dim objCommand As xGameConsole.CommandCallback
            Dim attribs() As Object
            Dim attrib As Object
            Try
                ' Get the command
                objCommand = Me.mobjManager.GetCommand(args(0).Trim.ToLower, True)

                If objCommand Is Nothing Then
                    Me.Print("Specified command does not exist!.")
                    Return Nothing
                End If

                ' Get the custom attributes of the command.
                attribs = objCommand.Method.GetCustomAttributes(False)
                ' result stays True until a description is printed. Only the first
                ' DescriptionAttribute is shown.
                Dim result As Boolean = True
                For Each attrib In attribs
                    If TypeOf attrib Is DescriptionAttribute Then
                        ' Found it :P !
                        Me.Print(DirectCast(attrib, DescriptionAttribute).Description)
                        result = False
                        Exit For
                    End If
                Next

                ' did we get a result?
                If result = True Then
                    Me.Print("No description attribute is availible for command " & args(0))
                End If

            Catch ex As Exception
                ' Any failure during lookup is printed in full to the console instead of reaching
                ' the command manager.
                Me.Print(ex.ToString)
            End Try

            attribs = Nothing
            attrib = Nothing
            objCommand = Nothing

            Return Nothing
        End Function

        ''' <summary>
        ''' One argument is either /w or a width. With two arguments the first is the switch and the
        ''' second the width. A first argument other than /w still gives the normal listing.
        ''' </summary>
        <Description(STR_ListCommands), _
         Category("Generic")> _
        Private Function ListCommands(ByVal args() As String) As String
            If Me.mblnIsConnected = False Or Me.mobjManager Is Nothing Then Return Nothing

            Dim commands() As String = Me.mobjManager.GetCommandList()
            ' The default column width is 25. A smaller number given as an argument is raised back
            ' to 25.
            Dim iSpacing As Integer = 25
            ' Specifies the size of the spacing between the command and it's description.
            ' -- This value will adapt depending upon the length of descriptions.
            Dim iSpaceValue As Integer = iSpacing

            ' Were we given a spacing value?
            Dim param As String = ""
            If Not args Is Nothing Then
                If args.Length = 1 Then
                    param = args(0).ToLower.Trim
                    If Not param = "/w" Then
                        If IsNumeric(args(0)) Then
                            ' If the numeric value is too small we will revert back to the default spacing
                            ' we don't want the output to be too cramped.
                            iSpaceValue = Math.Max(CInt(args(0)), iSpacing)
                        End If
                    End If
                ElseIf args.Length = 2 Then
                    param = args(0).ToLower.Trim
                    If IsNumeric(args(1)) Then
                        ' If the numeric value is too small we will revert back to the default spacing
                        ' we don't want the output to be too cramped.
                        iSpaceValue = Math.Max(CInt(args(1)), iSpacing)
                    End If
                End If
            End If

            Me.PrintBlankLine()
            ' "Command" is 7 characters, so iSpaceValue - 7 spaces put "Description" at column
            ' iSpaceValue. At the default the dash line is 8 + 32 = 40 long.
            Me.Print("Command" & Space(iSpaceValue - 7) & "Description") ' Print heading.
            Me.Print("--------" & New String("-"c, iSpaceValue + 7)) ' Print heading.

            Select Case param
                Case "/w"
                    Me.Print("""/w"" param not yet implemented")
                Case Else
                    Dim strOutputLines() As String
                    Dim strOutput As String
                    For Each strCommand As String In commands
                        ' Get the description
                        strOutput = GetDescription(strCommand)
                        ' Only vbNewLine (CR LF) breaks are recognised. Turning them into a lone
                        ' CR first lets a one-character split avoid empty entries between CR and
                        ' LF. STR_ListCommands therefore prints as four lines.
                        If Not strOutput.IndexOf(vbNewLine) = -1 Then
                            ' If it can't find the string then
                            ' IndexOf will return -1
                            strOutput = strOutput.Replace(vbNewLine, vbCr)
                            strOutputLines = strOutput.Split(vbCr.ToCharArray)

                            ' Print the first line on the same line as theh command.
                            Me.Print(strCommand & Space((Math.Max(iSpaceValue, strCommand.Length) - Math.Min(iSpaceValue, strCommand.Length))) & strOutputLines(0))
                            ' We need to skip the first description line cause we already printed it.
                            ' aka strOutputLines(0)

                            For i As Integer = 1 To strOutputLines.Length - 1
                                ' Print the rest with the correct indentation padding on the left.
                                Me.Print(Space(iSpaceValue) & strOutputLines(i))
                            Next
                        Else
                            Me.Print(strCommand & Space((Math.Max(iSpaceValue, strCommand.Length) - Math.Min(iSpaceValue, strCommand.Length))) & strOutput)
                        End If
                    Next
            End Select

            Me.PrintBlankLine()
            ' The total comes from the manager, not from the number of lines printed above.
            Me.Print(Me.mobjManager.GetCommandCount.ToString() & " command(s).")

            ' End command
            Return Nothing
        End Function

#End Region

#Region " Commands -- Consoled specific "
        ''' <summary>
        ''' Prints the joined arguments unless the first one is /n or -n.
        ''' </summary>
        <Description("Writes text out to the console. If /n or -n is specified as the first argument no text will be printed out to the console."), _
         Category("Generic")> _
        Private Function Echo(ByVal args() As String) As String
            ' output text
            If mblnIsConnected And mobjConsoleReference IsNot Nothing Then
                ' Evaluate arguments
                If Not Me.mobjManager.AutoProcessArguments Then args = Me.mobjManager.ProcessArguments(args)

                ' Make sure first argument is not supressor
                If args Is Nothing OrElse args.Length = 0 OrElse (args(0).Trim.ToLower <> "/n" And args(0).Trim.ToLower <> "-n") Then
                    If args Is Nothing Then
                        Print("")
                    ElseIf args.Length > 0 Then
                        Print(String.Join(" ", args))
                    End If
                End If
            End If

            ' The joined arguments, including any /n or -n switch, are returned whether or not
            ' anything was printed. This lets a caller use echo as a value.
            Return Join(args, " ")
        End Function


        <Category("Generic"), _
        Description("Deletes an alias for a command.")> _
        Private Function DeleteAlias(ByVal args() As String) As String

            ' Exactly one argument is accepted. It is passed to RemoveAlias as typed, without
            ' trimming or lowercasing.
            If mblnIsConnected Then
                If args Is Nothing Then
                    Print("Expected 1 parameter!")
                    Print("Example: deletealias >alias name<")
                ElseIf args.Length = 1 Then
                    If Me.mobjManager Is Nothing Then
                        Print("No command manager is assigned to the console!")
                    Else
                        ' Returning from the Catch skips "Alias removed.", so that message appears
                        ' only when RemoveAlias didn't throw.
                        Try
                            ' Try to remove the alias
                            mobjManager.RemoveAlias(args(0))
                        Catch ex As System.ArgumentException
                            ' Might be an exception if there is a tie between a command and specified alias
                            Print(ex.Message)
                            Return Nothing
                        End Try

                        ' Alias should be removed at this point. So print the message
                        Print("Alias removed.")
                    End If
                Else
                    ' alias was not removed
                    Print("Expected 1 parameter!")
                    Print("Example: deletealias >alias name<")
                End If
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' The first argument is the alias, and all later arguments are rejoined with single spaces
        ''' as the command. "createalias cls clear all" makes "cls" run "clear all".
        ''' </summary>
        <Description("Creates an alias for a command."), _
        Category("Generic")> _
        Private Function CreateAlias(ByVal args() As String) As String

            If mblnIsConnected And mobjConsoleReference IsNot Nothing Then
                If args Is Nothing Then
                    Print("Expected 2 parameters!")
                    Print("Example: createalias >alias name< >command<")
                ElseIf args.Length >= 2 Then
                    If Me.mobjConsoleReference.CommandManager Is Nothing Then
                        Print("No command manager is assigned to the console!")
                    Else
                        ' convert the command to a string
                        Dim cmd As String = String.Join(" ", args, 1, args.Length - 1)

                        ' Add the alias
                        Try
                            ' The manager reports a rejected alias with an ArgumentException. Its
                            ' message is shown and the success message is skipped.
                            mobjManager.AddAlias(args(0), cmd)
                        Catch ex As System.ArgumentException
                            Print(ex.Message)
                            Return Nothing
                        End Try
                        Print("Alias created. Alias '" & args(0) & "' executes >" & cmd)
                    End If
                Else
                    ' alias was not created
                    Print("Alias was not created!")
                    Print("Example: createalias >alias name< >command<")
                End If
            End If

            Return Nothing
        End Function

        <Description("Displays the current list of command aliases."), _
        Category("Generic")> _
        Private Function ListAlias(ByVal args() As String) As String
            ' Lines are collected first so the whole table goes to the console in one Print call.
            If mblnIsConnected And mobjConsoleReference IsNot Nothing Then
                ' Build a temp stringcollection
                Dim MyNewCollection As New StringCollection
                MyNewCollection.Add("")
                ' "Alias" (5 characters) plus 20 spaces starts "Command" at column 25, matching
                ' the padding used for each row below.
                MyNewCollection.Add("Alias" & "                    " & "Command")
                MyNewCollection.Add("--------------------------------")

                ' Loop through all aliases
                Dim keys() As String = mobjManager.GetAliasList()
                ' GetAliasList gives Nothing when there are no aliases.
                If keys Is Nothing Then keys = New String() {}
                For Each key As String In keys
                    ' Aliases shorter than 25 characters are padded to column 25. A 30-character
                    ' alias gets 5 spaces instead.
                    MyNewCollection.Add(key & Space(Math.Max(25, key.Length) - Math.Min(25, key.Length)) & mobjManager.GetCommandFromAlias(key))
                Next
                MyNewCollection.Add("")
                ' Singular wording only for exactly one alias. Zero prints "0 aliases."
                If mobjManager.GetAliasCount = 1 Then
                    MyNewCollection.Add(mobjManager.GetAliasCount.ToString & " alias.")
                Else
                    MyNewCollection.Add(mobjManager.GetAliasCount.ToString & " aliases.")
                End If

                ' Print the temp stringcollection
                Me.Print(MyNewCollection)
                Dim strTable As String = Helpers.StringCollectionToString(MyNewCollection, vbNewLine)

                ' Cleanout the temp stringcollection
                MyNewCollection.Clear()
                MyNewCollection = Nothing

                Return strTable
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' With no arguments the current percentage is printed. Accepted values run from 5 to 100
        ''' inclusive.
        ''' </summary>
        <Description("Specifies the size of the console in percentages it takes up on screen."), _
         Category("Generic")> _
        Private Function SetConsoleSize(ByVal args() As String) As String
            ' This manages the size of the console
            If mblnIsConnected And mobjConsoleReference IsNot Nothing Then

                Try
                    If args Is Nothing Then
                        Print("MaxConsolePercentage: " & mobjConsoleReference.MaxConsolePercentage.ToString)
                    Else
                        ' An empty argument array or unparsable text ends up in the Catch and
                        ' prints the allowed range. Single.Parse uses the current culture's number
                        ' format.
                        Dim setting As Single = Single.Parse(args(0))
                        If setting > 100 Or setting < 5 Then
                            Print("consolesize must be between 5 and 100")
                        Else
                            ' Set the maximum size of the console.
                            mobjConsoleReference.MaxConsolePercentage = setting

                            ' Does our console need to expand to match it's new size?
                            ' If so, set it to it's opening state if it's visible.
                            If mobjConsoleReference.CurrentConsolePercentage < mobjConsoleReference.MaxConsolePercentage And mobjConsoleReference.IsVisible Then
                                mobjConsoleReference.State = Console.ConsoleState.Opening
                            End If
                        End If
                    End If
                Catch
                    Print("consolesize must be between 5 and 100")
                End Try

            End If

            Return Nothing
        End Function

        <Description("Specifies the speed at which the console opens and closes."), _
         Category("Generic")> _
        Private Function SetConsoleSpeed(ByVal args() As String) As String
            ' This manages the speed of the console
            If mblnIsConnected And mobjConsoleReference IsNot Nothing Then
                Try
                    If args Is Nothing Then
                        Print("Speed: " & mobjConsoleReference.ConsoleSpeed.ToString)
                    Else
                        ' Unparsable text or an empty argument array is swallowed by the empty
                        ' Catch. The speed is left unchanged and nothing is printed.
                        Dim setting As Single = Single.Parse(args(0))
                        ' Negative values are rejected, while zero is accepted.
                        If setting < 0 Then
                            Print("Speed must be greater then 0.0")
                        Else
                            mobjConsoleReference.ConsoleSpeed = setting
                        End If
                    End If
                Catch

                End Try
            End If

            Return Nothing
        End Function

        <Description("Clears the console."), _
         Category("Generic")> _
        Private Function Clear(ByVal args() As String) As String
            ' Clears both the printed history and the partly typed input line.
            If mblnIsConnected = True And mobjConsoleReference IsNot Nothing Then
                mobjConsoleReference.Entries.Clear()
                mobjConsoleReference.Entryline = String.Empty
            End If

            Return Nothing
        End Function
#End Region

#Region " Overrides "
        Public Overrides Sub OnConnect(ByVal Manager As xGameConsole.CommandManager, ByVal ExtenderManager As xGameConsole.CommandExtenderManager)
            ' The base call has to run first. The check below relies on mobjManager being set by
            ' it, and without a manager no commands are registered.
            MyBase.OnConnect(Manager, ExtenderManager)
            If Me.mobjManager Is Nothing Then Exit Sub

            ' Register the commands.
            MyBase.DoAddCommand("commands", AddressOf ListCommands)
            MyBase.DoAddCommand("echo", AddressOf Echo)
            MyBase.DoAddCommand("createalias", AddressOf CreateAlias)
            MyBase.DoAddCommand("deletealias", AddressOf DeleteAlias)
            MyBase.DoAddCommand("alias", AddressOf ListAlias)
            MyBase.DoAddCommand("desc", AddressOf ShowDescription)
            MyBase.DoAddCommand("cat", AddressOf ShowCategory)

            ' Console commands
            MyBase.DoAddCommand("consolesize", AddressOf SetConsoleSize)
            MyBase.DoAddCommand("consolespeed", AddressOf SetConsoleSpeed)
            MyBase.DoAddCommand("clear", AddressOf Clear)

            ' New commands (alias saving/loading)
            MyBase.DoAddCommand("savealias", AddressOf SaveAliasList)
            MyBase.DoAddCommand("loadalias", AddressOf LoadAliasList)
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
