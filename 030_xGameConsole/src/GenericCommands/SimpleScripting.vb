' Provides console commands that load named line-by-line scripts from text files, then list,
' remove and run them. It also provides loop commands that steer a running script. LoadScript
' fills a Script with the file's non-comment lines and stores it by name. ExecuteScript makes that
' Script the executing one and hands each line to the CommandManager, which can dispatch
' beginloop, endloop and exitloop back here. Those loop commands act only while a script is
' executing, by moving its current-line index and its stack of loop starts. OnConnect must run
' first to register the commands. The load, list, remove and execute commands do nothing unless
' connected with a manager set.
Imports System.IO
Imports System.ComponentModel

Namespace GenericCommands
    Public Class SimpleScripting
        Inherits BaseCommands

        ''' <summary>
        ''' Holds one loaded script: its lines, the index of the line now running, and a stack of
        ''' loop-start indexes that the loop commands edit while Execute walks the lines.
        ''' </summary>
        Public Class Script
            Implements IDisposable

            ''' <summary>
            ''' Lines as read from the file, untrimmed; LoadScript has already dropped blank and
            ''' comment lines.
            ''' </summary>
            Protected Friend mobjLines As Specialized.StringCollection = New Specialized.StringCollection()
            ''' <summary>
            ''' Index of the line being run. -1 means before the first line, since Execute
            ''' increments before reading. The loop commands rewrite it to jump.
            ''' </summary>
            Protected Friend mintCurrentLine As Integer = -1
            ''' <summary>
            ''' Each entry is one less than a beginloop line's index, so after EndLoop restores it,
            ''' Execute's increment lands on the beginloop line itself.
            ''' </summary>
            Protected Friend mobjLoops As Stack(Of Integer) = New Stack(Of Integer)

            ''' <summary>
            ''' Runs lines starting at the index after mintCurrentLine until it passes the end. The
            ''' index is a field, so a command run by Manager.Execute can move it, and the next pass
            ''' continues from there. An exception from a line is caught and ignored, so the
            ''' following line still runs. Always returns Nothing.
            ''' </summary>
            Public Overridable Function Execute(ByVal Manager As CommandManager) As String
                While True
                    mintCurrentLine += 1
                    If mintCurrentLine > (mobjLines.Count - 1) Then
                        ' Back before the first line, so the next run starts with it.
                        mintCurrentLine = -1
                        Exit While
                    Else
                        Try
                            Dim strLine As String = mobjLines(mintCurrentLine)
                            Manager.Execute(strLine)
                        Catch ex As Exception

                        End Try
                    End If
                End While
                Return Nothing
            End Function


            Private disposed As Boolean = False

            ''' <summary>
            ''' Empties and releases the line list and the loop stack once; the disposed flag makes
            ''' later calls do nothing. After this, Execute would fail on the released list.
            ''' </summary>
            Private Overloads Sub Dispose(ByVal disposing As Boolean)

                If Not Me.disposed Then

                    If disposing Then

                        Me.mobjLines.Clear()
                        Me.mobjLines = Nothing

                        Me.mobjLoops.Clear()
                        Me.mobjLoops = Nothing

                    End If

                End If

                Me.disposed = True

            End Sub

            Public Overloads Sub Dispose() Implements IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub

        End Class


#Region "Constructor"
        Public Sub New()
        End Sub
        Public Sub New(ByVal Console As Console)
            MyBase.New(Console)
        End Sub
#End Region

        ''' <summary>
        ''' Loaded scripts, keyed by the name given to loadscript.
        ''' </summary>
        Protected Friend mobjScripts As Dictionary(Of String, Script) = New Dictionary(Of String, Script)
        ''' <summary>
        ''' The Script whose Execute is running, or Nothing outside a run; the loop commands act on
        ''' it.
        ''' </summary>
        Protected Friend mobjExecutingScript As Script

        ''' <summary>
        ''' Disposes every stored script, then releases the dictionary, so no command that reads
        ''' mobjScripts may run afterward.
        ''' </summary>
        Public Overrides Sub Dispose()
            MyBase.Dispose()
            For Each s As String In mobjScripts.Keys
                mobjScripts(s).Dispose()
            Next
            mobjScripts.Clear()
            mobjScripts = Nothing
        End Sub

        <VisibleToUsers(False), Category("Scripting"), Description("Begins a loop.")> _
        Public Function BeginLoop(ByVal args() As String) As String
            If mobjExecutingScript Is Nothing Then Return Nothing

            ' Example: beginloop at index 3 pushes 2. EndLoop sets the index to 2, Execute raises
            ' it to 3, and beginloop runs again and pushes 2 anew, so each pass leaves exactly one
            ' entry. Without exitloop the loop repeats forever.
            mobjExecutingScript.mobjLoops.Push(mobjExecutingScript.mintCurrentLine - 1)
            Return Nothing
        End Function

        <VisibleToUsers(False), Category("Scripting"), Description("Definds the end of a loop.")> _
        Public Function EndLoop(ByVal args() As String) As String
            If mobjExecutingScript Is Nothing Then Return Nothing

            ' Pop on an empty stack raises InvalidOperationException, as with an endloop that has
            ' no beginloop before it.
            mobjExecutingScript.mintCurrentLine = mobjExecutingScript.mobjLoops.Pop
            Return Nothing
        End Function
        <VisibleToUsers(False), Category("Scripting"), Description("Exits a loop.")> _
        Public Function ExitLoop(ByVal args() As String) As String
            If mobjExecutingScript Is Nothing Then Return Nothing
            ' The loop being left drops its entry, so an enclosing endloop jumps to its own start.
            If mobjExecutingScript.mobjLoops.Count > 0 Then mobjExecutingScript.mobjLoops.Pop()
            ' Scans forward from the exitloop line for the first line that reads endloop, ignoring
            ' case and surrounding spaces. It parks the index there so Execute resumes just after
            ' it. Example: with lines beginloop, exitloop, endloop, print, exitloop at 1 finds 2,
            ' and print at 3 runs next.
            For x As Integer = mobjExecutingScript.mintCurrentLine To (mobjExecutingScript.mobjLines.Count - 1)
                If mobjExecutingScript.mobjLines(x).Trim().ToLower() = "endloop" Then
                    mobjExecutingScript.mintCurrentLine = x
                    Return Nothing
                End If
            Next
            ' No endloop follows, so the index goes past the last line and Execute ends the script
            ' at its next check.
            mobjExecutingScript.mintCurrentLine = mobjExecutingScript.mobjLines.Count
            Return Nothing
        End Function
        <Category("Scripting"), Description("Lists the loaded scripts.")> _
        Private Function ListScripts(ByVal args() As String) As String

            If (mblnIsConnected) And (mobjManager IsNot Nothing) Then
                Me.PrintBlankLine()
                Me.Print("Scripts")
                Me.Print("---------------")
                For Each strName As String In mobjScripts.Keys
                    Me.Print(strName)
                Next
                Me.PrintBlankLine()
                If mobjScripts.Count = 1 Then
                    Me.Print(mobjScripts.Count.ToString() & " script.")
                Else
                    Me.Print(mobjScripts.Count.ToString() & " scripts.")
                End If
            End If

            Return Nothing

        End Function

        <Category("Scripting"), Description("Executes a script.")> _
        Public Function ExecuteScript(ByVal args() As String) As String
            If (mblnIsConnected) And (mobjManager IsNot Nothing) Then
                If args Is Nothing Then Return Nothing
                If args.Length <> 1 Then Return Nothing
                args = mobjManager.ProcessArguments(args)
                If mobjScripts.ContainsKey(args(0)) Then
                    ' Each call keeps its own copy of the script that was executing before, and
                    ' copies it back once the named script finishes, so nested calls unwind in turn.
                    Dim Script As Script = Nothing
                    Script = mobjExecutingScript
                    mobjExecutingScript = mobjScripts(args(0))
                    mobjExecutingScript.Execute(mobjManager)
                    mobjExecutingScript = Script
                End If
            End If
            Return Nothing
        End Function

        <Category("Scripting"), Description("Removes a script.")> _
        Public Function RemoveScript(ByVal args() As String) As String
            If (mblnIsConnected) And (mobjManager IsNot Nothing) Then
                If args Is Nothing Then Return Nothing
                If args.Length <> 1 Then Return Nothing
                args = mobjManager.ProcessArguments(args)
                If mobjScripts.ContainsKey(args(0)) Then
                    mobjScripts.Remove(args(0))
                    Return "True"
                Else
                    Return "False"
                End If
            Else
                Return Nothing
            End If
        End Function

        <Category("Scripting"), Description("Loads a script from a file.")> _
        Public Function LoadScript(ByVal args() As String) As String
            If (mblnIsConnected) And (mobjManager IsNot Nothing) Then
                If args Is Nothing Then Return Nothing
                ' Takes two or more arguments: the script name, then the file path. The path is
                ' rebuilt from every argument after the first, joined with spaces.
                If args.Length < 2 Then Return Nothing
                args = mobjManager.ProcessArguments(args)
                ' A name already in use is refused rather than replaced.
                If mobjScripts.ContainsKey(args(0)) Then Return Nothing

                Dim strPath As String = Helpers.StringArrayToString(args, 1, " "c)
                If Not System.IO.File.Exists(strPath) Then Return Nothing

                Dim Script As Script = New Script()
                Dim sr As StreamReader = Nothing
                sr = New StreamReader(strPath)
                ' Reads to the end of the file. After trimming, it drops blank lines and lines
                ' that start with an apostrophe, rem alone, rem followed by a space, or //; rem is
                ' matched ignoring case.
                Do While sr.Peek <> -1
                    Dim strLine As String = sr.ReadLine()
                    If (strLine.Trim() = "") OrElse _
                        (strLine.Trim().StartsWith("'")) OrElse _
                        (strLine.Trim().ToLower() = "rem") OrElse _
                        (strLine.Trim().ToLower().StartsWith("rem ")) OrElse _
                        (strLine.Trim().ToLower().StartsWith("//")) Then

                    Else
                        Script.mobjLines.Add(strLine)
                    End If
                Loop
                sr.Close()
                sr = Nothing

                ' Stored under the trimmed name; the duplicate check above used the name before
                ' trimming.
                mobjScripts.Add(args(0).Trim(), Script)

            End If
            Return Nothing
        End Function

        Public Overrides Sub OnConnect(ByVal Manager As CommandManager, ByVal ExtenderManager As CommandExtenderManager)
            MyBase.OnConnect(Manager, ExtenderManager)
            ' If the manager is still Nothing after the base OnConnect, no commands are
            ' registered.
            If mobjManager Is Nothing Then Exit Sub

            Me.DoAddCommand("loadscript", AddressOf Me.LoadScript)
            Me.DoAddCommand("removescript", AddressOf Me.RemoveScript)
            Me.DoAddCommand("listscripts", AddressOf Me.ListScripts)

            Me.DoAddCommand("executescript", AddressOf Me.ExecuteScript)

            Me.DoAddCommand("beginloop", AddressOf BeginLoop)
            Me.DoAddCommand("endloop", AddressOf Me.EndLoop)
            Me.DoAddCommand("exitloop", AddressOf Me.ExitLoop)

        End Sub

    End Class
End Namespace
