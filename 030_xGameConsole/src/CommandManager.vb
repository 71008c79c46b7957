' Keeps a registry of named commands, each mapped to a CommandCallback, and of aliases, each
' mapped to a command-line string, and turns text lines into callback calls. ParseCommandText
' trims a line, splits it at spaces into a name and arguments, and resolves the name against
' commands first and aliases second. DoExecuteString then runs the callback, and every Execute
' overload passes through it. Cancellable events run before and after each command and before
' removals and case-sensitivity changes. The CaseSensitivity flag controls every lookup and
' removal, and AutoProcessArguments turns bracketed argument groups into nested command calls
' whose results replace them.
Imports System.ComponentModel

Public Class CommandManager
    Implements IDisposable
    ''' <summary>
    ''' The batch Execute overloads call this after each line with that line's text and its
    ''' zero-based position.
    ''' </summary>
    Public Delegate Function ReturnValueCallback(Command As String, Index As Integer) As String
    ''' <summary>
    ''' ProcessArguments compares whole argument tokens against these, so a bracket counts only when
    ''' spaces separate it from other text, as in "add [ get x ] 1".
    ''' </summary>
    Public Const StartFunction As Char = "["c, EndFunction As Char = "]"c
    ''' <summary>
    ''' Holds what ParseCommandText returns: a Callback of Nothing means the line was empty or named
    ''' nothing registered, and DoExecuteString then does nothing.
    ''' </summary>
    Private Structure Command
        Public Name As String
        Public Callback As CommandCallback
        ''' <summary>
        ''' Nothing when the line has no space after the name; otherwise the rest is split on single
        ''' spaces, so "say  hi" gives {"", "hi"}.
        ''' </summary>
        Public Arguments() As String
    End Structure
    ''' <summary>
    ''' Each raise gets a new ReturnValueEventArgs, and only its Cancel flag is read back.
    ''' </summary>
    Public Event BeforeCommandExecuted(Sender As Object, e As ReturnValueEventArgs)
    Public Event AfterCommandExecuted(Sender As Object, e As ReturnValueEventArgs)
    Public Event BeforeRemoveCommand(CommandName As String, e As CancelEventArgs)
    Public Event BeforeRemoveAlias(AliasName As String, e As CancelEventArgs)
    Public Event BeforeCaseSensitivityChange(Sender As Object, e As CancelEventArgs)
    Public Event AfterCaseSensitivityChanged(Sender As Object, e As EventArgs)
    Private mobjCommandBuffer As CommandBuffer
    ''' <summary>
    ''' Keys keep the trimmed name in the casing it was registered with; case-insensitive lookups
    ''' scan all keys and compare lowercase forms.
    ''' </summary>
    Private mobjCommands As Dictionary(Of String, CommandCallback)
    ''' <summary>
    ''' Each value is a full command line, so an alias can carry fixed arguments, e.g. "q" -&gt;
    ''' "quit now".
    ''' </summary>
    Private mobjAlias As Dictionary(Of String, String)
    Private mobjConsole As Console

    Protected mblnCaseSensitivity As Boolean = True
    Protected Friend mblnAutoProcessArgs As Boolean = False

    Public Property AutoProcessArguments() As Boolean
        Get
            Return mblnAutoProcessArgs
        End Get
        Set(value As Boolean)
            mblnAutoProcessArgs = value
        End Set
    End Property

    Public Property CaseSensitivity() As Boolean
        Get
            Return mblnCaseSensitivity
        End Get
        Set(ByVal value As Boolean)
            ' The before event fires only when the value actually changes, and a handler exception
            ' is swallowed so the change goes ahead. The after event fires on every set, including
            ' a set to the current value.
            If value <> mblnCaseSensitivity Then
                Try
                    Dim e As New CancelEventArgs(False)
                    RaiseEvent BeforeCaseSensitivityChange(Me, e)
                    If e.Cancel Then Exit Property
                Catch
                End Try
            End If

            mblnCaseSensitivity = value

            Try
                RaiseEvent AfterCaseSensitivityChanged(Me, New EventArgs)
            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the alias's stored command line, not a callback, and matches the name according to
    ''' CaseSensitivity.
    ''' </summary>
    Public Function GetCommandFromAlias(ByVal AliasName As String) As String
        Dim aN As String = DoAliasExists(AliasName)
        If aN Is Nothing Then Return Nothing
        Return mobjAlias(aN)
    End Function

    ''' <summary>
    ''' Passing False forces a case-insensitive match; passing True leaves the choice to the
    ''' CaseSensitivity property.
    ''' </summary>
    Public Function AliasExists(ByVal AliasName As String, _
                                Optional ByVal CaseSensitive As Boolean = True) As Boolean
        Return Not (DoAliasExists(AliasName, CaseSensitive) Is Nothing)
    End Function


    Public Function CommandExists(ByVal CommandName As String) As Boolean
        Return Not (DoCommandExists(CommandName) Is Nothing)
    End Function

    Protected Friend Function DoAliasExists(ByVal AliasName As String, _
                                            Optional ByVal CaseSensitive As Boolean = True) As String
        ' Returns the stored key spelling rather than the query so callers can index the
        ' dictionary with it: stored "Quit" queried as "QUIT" returns "Quit".
        If (Not mblnCaseSensitivity) Or (Not CaseSensitive) Then
            For Each aN In mobjAlias.Keys
                If (aN.ToLower = AliasName.ToLower) Then Return aN
            Next
            Return Nothing
        End If

        If mobjAlias.ContainsKey(AliasName) Then Return AliasName
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same matching rule as DoAliasExists but returns the callback itself, or Nothing
    ''' when no command matches.
    ''' </summary>
    Protected Friend Function DoCommandExists(ByVal CommandName As String, _
                                              Optional ByVal CaseSensitive As Boolean = True) As CommandCallback
        If (Not mblnCaseSensitivity) Or (Not CaseSensitive) Then
            For Each cN In mobjCommands.Keys
                If (cN.ToLower = CommandName.ToLower) Then Return mobjCommands(cN)
            Next
            Return Nothing
        End If

        If mobjCommands.ContainsKey(CommandName) Then Return mobjCommands(CommandName)
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists command names without the ones whose callback method carries VisibleToUsers with
    ''' Visible set to False. Returns Nothing when no commands are registered, but an empty array
    ''' when every command is hidden.
    ''' </summary>
    Public Function GetCommandList() As String()
        If mobjCommands.Count = 0 Then Return Nothing

        Dim t As New System.Collections.Specialized.StringCollection

        For Each csKey In mobjCommands.Keys
            Dim cs = mobjCommands(csKey)
            Dim gotCA As Boolean = False

            ' The attribute is read from the delegate's target method, so a lambda or a method
            ' without VisibleToUsers counts as visible.
            For Each at In cs.Method.GetCustomAttributes(False)
                If TypeOf at Is VisibleToUsers Then
                    gotCA = True
                    Dim vtu As VisibleToUsers = DirectCast(at, VisibleToUsers)
                    If vtu.Visible Then
                        t.Add(csKey)
                        Exit For
                    End If
                End If
            Next

            ' gotCA separates "no attribute", which is listed, from "attribute with Visible
            ' False", which is skipped.
            If Not gotCA Then t.Add(csKey)
        Next

        Dim l(0 To (t.Count - 1)) As String
        t.CopyTo(l, 0)
        t.Clear()
        t = Nothing

        Return l
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty array when there are no aliases; names come in
    ''' dictionary key order.
    ''' </summary>
    Public Function GetAliasList() As String()
        If mobjAlias.Count = 0 Then Return Nothing

        Dim l(0 To mobjAlias.Count - 1) As String
        mobjAlias.Keys.CopyTo(l, 0)
        Return l
    End Function

    Public Function GetAliasCount() As Integer
        Return mobjAlias.Count
    End Function

    Public Function GetCommandCount() As Integer
        Return mobjCommands.Count
    End Function

    ''' <summary>
    ''' A command name wins over an alias of the same name. With CheckAliases False, only commands
    ''' are searched.
    ''' </summary>
    Public Function GetCommand(ByVal CommandName As String, _
                               Optional ByVal CheckAliases As Boolean = True) As CommandCallback
        Dim cb As CommandCallback
        cb = DoCommandExists(CommandName)
        If cb IsNot Nothing Then Return cb
        If CheckAliases Then
            Dim aN As String
            aN = DoAliasExists(CommandName)
            ' With "q" -> "quit now", this finds "q", and the next step looks up "quit".
            If aN Is Nothing Then Return Nothing
            ' The alias target is a command line; its first word is the command.
            cb = DoCommandExists(mobjAlias(aN).Trim.Split(" "c)(0))
            If cb IsNot Nothing Then Return cb
        Else
            Return Nothing
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The console given to the constructor; extenders connected to this manager without a
    ''' console of their own print to it.
    ''' </summary>
    Public ReadOnly Property Console() As Console
        Get
            Return mobjConsole
        End Get
    End Property

    Public ReadOnly Property Buffer() As CommandBuffer
        Get
            Return mobjCommandBuffer
        End Get
    End Property

    ''' <summary>
    ''' Every constructor creates its own buffer and empty dictionaries. Without a console, callback
    ''' failures are not reported anywhere.
    ''' </summary>
    Public Sub New()
        mobjCommandBuffer = New CommandBuffer
        mobjCommands = New Dictionary(Of String, CommandCallback)
        mobjAlias = New Dictionary(Of String, String)
    End Sub

    Public Sub New(ByVal Console As Console)
        mobjCommandBuffer = New CommandBuffer
        mobjCommands = New Dictionary(Of String, CommandCallback)
        mobjAlias = New Dictionary(Of String, String)
        mobjConsole = Console
    End Sub

    Public Sub New(ByVal CaseSensitiveCommands As Boolean)
        mobjCommandBuffer = New CommandBuffer
        mobjCommands = New Dictionary(Of String, CommandCallback)
        mobjAlias = New Dictionary(Of String, String)
        mblnCaseSensitivity = CaseSensitiveCommands
    End Sub

    Public Sub New(ByVal Console As Console, _
                   ByVal CaseSensitiveCommands As Boolean)
        mobjCommandBuffer = New CommandBuffer
        mobjCommands = New Dictionary(Of String, CommandCallback)
        mobjAlias = New Dictionary(Of String, String)
        mobjConsole = Console
        mblnCaseSensitivity = CaseSensitiveCommands
    End Sub

    ''' <summary>
    ''' The alias name is trimmed and checked by the same rules as command names, and the duplicate
    ''' check follows CaseSensitivity. The target text is not checked, so an alias can be added
    ''' before its command exists. An alias can also share a command's name, and lookups then always
    ''' find the command.
    ''' </summary>
    Public Sub AddAlias(ByVal AliasName As String, _
                        ByVal Command As String)
        AliasName = AliasName.Trim
        If Not IsValidCommandName(AliasName) Then Throw New ArgumentException("Alias " & AliasName & " is not a valid alias name.", "AliasName")
        If AliasExists(AliasName, True) Then Throw New ArgumentException("Alias '" & AliasName & "' already exists!", "AliasName")

        mobjAlias.Add(AliasName, Command)
    End Sub

    ''' <summary>
    ''' A valid name is non-empty, contains none of the listed punctuation or a space, does not
    ''' start with a digit, and has no character in the Like ranges NUL to Chr(31) or "{" to
    ''' Chr(255). For example, "say_hi" passes, while "2fast" and "hello world" fail.
    ''' </summary>
    Public Shared Function IsValidCommandName(ByVal CommandName As String) As Boolean
        If (CommandName Is Nothing) Or (CommandName = String.Empty) Then Return False
        If Not CommandName.IndexOfAny("!@#$%^&*()[]{}\|'"";:<>,./?`~+=- ".ToCharArray) = -1 Then Return False
        If CommandName Like "[0-9]*" Then Return False
        If CommandName Like "*[" & vbNullChar & "-" & Chr(31) & "]*" Then Return False
        If CommandName Like "*[{-" & Chr(255) & "]*" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Checks run in this order: name, then callback, then duplicate. Because the duplicate check
    ''' follows CaseSensitivity, "Quit" and "quit" can both be registered only while case-sensitive.
    ''' </summary>
    Public Sub AddCommand(ByVal CommandName As String, _
                          ByVal callback As CommandCallback)
        CommandName = CommandName.Trim

        If Not IsValidCommandName(CommandName) Then Throw New ArgumentException("Command " & CommandName & " is not a valid command name.", "CommandName")
        If (Not callback Is Nothing) = False Then Throw New ArgumentNullException("Callback")
        If CommandExists(CommandName) Then Throw New ArgumentException("Command " & CommandName & " already exists.", "CommandName")

        mobjCommands.Add(CommandName, callback)
    End Sub

    ''' <summary>
    ''' Handler exceptions are swallowed. A cancel returns False, and the public Remove methods
    ''' ignore that result.
    ''' </summary>
    Private Function DoRemoveCommand(ByVal CommandName As String) As Boolean
        Dim e As New CancelEventArgs(False)

        Try
            RaiseEvent BeforeRemoveCommand(CommandName, e)
        Catch
        End Try


        If e.Cancel Then Return False

        ' On a name that is not a key, this assignment adds an entry that Remove then deletes, so
        ' the dictionary ends unchanged.
        mobjCommands(CommandName) = Nothing
        mobjCommands.Remove(CommandName)

        Return True
    End Function

    ''' <summary>
    ''' When case-insensitive, removes the first key that matches in lowercase and throws if none
    ''' does. When case-sensitive, the exact name goes straight to DoRemoveCommand with no existence
    ''' check.
    ''' </summary>
    Public Sub RemoveCommand(ByVal CommandName As String)
        If (Not mblnCaseSensitivity) Then
            For Each cN In mobjCommands.Keys
                If (cN.ToLower = CommandName.ToLower) Then
                    ' Leaving right after the removal is needed because the dictionary changed
                    ' during the For Each, and continuing the enumeration would throw.
                    DoRemoveCommand(cN) : Exit Sub
                End If
            Next

            Throw New ArgumentException("Command " & CommandName & " does not exist.", "CommandName")
        End If

        DoRemoveCommand(CommandName)
    End Sub

    Private Function DoRemoveAlias(ByVal AliasName As String) As Boolean
        Dim e As New CancelEventArgs(False)
        Try
            RaiseEvent BeforeRemoveAlias(AliasName, e)
        Catch
        End Try

        If e.Cancel Then Return False

        mobjAlias.Remove(AliasName)
        Return True
    End Function

    ''' <summary>
    ''' Follows the same matching and throwing rules as RemoveCommand, applied to the alias
    ''' dictionary.
    ''' </summary>
    Public Sub RemoveAlias(ByVal AliasName As String)
        If (Not mblnCaseSensitivity) Then
            For Each aN In mobjAlias.Keys
                If (aN.ToLower = AliasName.ToLower) Then
                    DoRemoveAlias(aN) : Exit Sub
                End If
            Next

            Throw New ArgumentException("Alias " & AliasName & " does not exist.", "AliasName")
        End If

        DoRemoveAlias(AliasName)
    End Sub

    ''' <summary>
    ''' Runs the lines in order, and each line gets its own before and after events. Exceptions from
    ''' ReturnValueCB are swallowed so the remaining lines still run. Each line's result is
    ''' discarded, and the overload returns Nothing.
    ''' </summary>
    Public Function Execute(ByVal Commands As Specialized.StringCollection, _
                            Optional ByVal ReturnValueCB As ReturnValueCallback = Nothing) As String
        Dim rv As String
        If Commands Is Nothing Then Return Nothing

        For i As Integer = 0 To Commands.Count - 1
            rv = DoExecuteString(Commands(i))

            Try
                If (Not ReturnValueCB Is Nothing) Then ReturnValueCB.Invoke(Commands(i), i)
            Catch
            End Try
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Same sequence as the StringCollection overload, driven by an array.
    ''' </summary>
    Public Function Execute(ByVal Commands() As String, _
                            Optional ByVal ReturnValueCB As ReturnValueCallback = Nothing) As String
        Dim rv As String
        If Commands Is Nothing Then Return Nothing

        For i As Integer = 0 To Commands.Length - 1
            rv = DoExecuteString(Commands(i))

            Try
                If (Not ReturnValueCB Is Nothing) Then ReturnValueCB.Invoke(Commands(i), i)
            Catch
            End Try
        Next

        Return Nothing
    End Function

    Public Function Execute(ByVal Command As String) As String
        Return DoExecuteString(Command)
    End Function

    ''' <summary>
    ''' Takes lines from the front of the buffer, and a Count below 1 means every buffered line.
    ''' With three lines and Count 0, Count becomes 3: the first two results are dropped and the
    ''' third's is returned. An empty buffer with Count 0 returns Nothing.
    ''' </summary>
    Public Function Execute(Optional ByVal Count As Integer = -1) As String
        If Count < 1 Then Count = mobjCommandBuffer.Lines.Count

        For i As Integer = 0 To Count - 1
            If i = Count - 1 Then
                Return DoExecuteString(mobjCommandBuffer.Lines.Dequeue.ToString)
            Else
                DoExecuteString(mobjCommandBuffer.Lines.Dequeue.ToString)
            End If
        Next

        Return Nothing
    End Function

    Public Function ExecuteString(ByVal command As String) As String
        Return DoExecuteString(command)
    End Function

    ''' <summary>
    ''' Returns whatever Cancel value a handler left in the event arguments; handler exceptions are
    ''' swallowed and leave it False.
    ''' </summary>
    Private Function RaiseBeforeCommandExecuted(ByVal Command As String, _
                                                ByVal Args As String(), _
                                                ByVal ReturnValue As String, _
                                                ByVal Cancel As Boolean) As Boolean

        Dim e As New ReturnValueEventArgs(Command, Args, ReturnValue, Cancel)
        Try
            RaiseEvent BeforeCommandExecuted(Me, e)
        Catch
        End Try

        Return e.Cancel
    End Function

    Private Function RaiseAfterCommandExecuted(ByVal Command As String, _
                                               ByVal Args As String(), _
                                               ByVal ReturnValue As String, _
                                               ByVal Cancel As Boolean) As Boolean
        Dim e As New ReturnValueEventArgs(Command, Args, ReturnValue, Cancel)
        Try
            RaiseEvent AfterCommandExecuted(Me, e)
        Catch
        End Try

        Return e.Cancel
    End Function

    ''' <summary>
    ''' Runs in this order: parse, stop if there is no callback, raise the before event (which can
    ''' cancel), optionally expand brackets, invoke the callback, then raise the after event. A
    ''' cancel from the after event replaces the callback's result with Nothing.
    ''' </summary>
    Private Function DoExecuteString(ByVal CommandString As String, _
                                     Optional ByVal RaiseExecutedEvent As Boolean = True) As String
        Dim rv As String = Nothing

        Dim c As Command = Me.ParseCommandText(CommandString)
        If c.Callback Is Nothing Then Return Nothing

        If RaiseExecutedEvent Then
            If RaiseBeforeCommandExecuted(c.Name, c.Arguments, Nothing, False) Then Return Nothing
        End If

        Try
            ' Expansion happens after the before event, so its handlers see raw tokens including
            ' brackets, while the after event sees the expanded arguments.
            If mblnAutoProcessArgs Then
                c.Arguments = ProcessArguments(c.Arguments)
            End If

            ' An exception from the callback is reported on the console, if there is one, and rv
            ' stays Nothing. The after event is still raised.
            rv = c.Callback.Invoke(c.Arguments)
        Catch ex As Exception
            If mobjConsole IsNot Nothing Then mobjConsole.Print(c.Name & " failed (missing or wrong arguments?): " & ex.Message)
        End Try

        If RaiseExecutedEvent Then
            If RaiseAfterCommandExecuted(c.Name, c.Arguments, rv, False) Then Return Nothing
        End If

        Return rv
    End Function

    ''' <summary>
    ''' Consumes Args from the front and destroys it as it goes. Nested calls share the same
    ''' collection, so tokens an inner call removes are skipped by the outer loop. For "[ get x ] 1"
    ''' where "get x" returns "5", the inner call gathers get and x, runs "get x" at "]", and
    ''' returns {"5"}. The outer call appends "5" and then "1", giving {"5","1"}.
    ''' </summary>
    Public Function ProcessArguments(ByVal Args As Specialized.StringCollection) As String()
        Dim outArgs As New Specialized.StringCollection

        If Args Is Nothing Then Return Nothing

        While Args.Count > 0
            Dim strToken As String = Args.Item(0)

            If strToken = StartFunction Then
                Args.RemoveAt(0)
                Try
                    Dim tArgs As String() = ProcessArguments(Args)
                    ' If the nested call yields Nothing, AddRange throws ArgumentNullException,
                    ' and the catch lets that group add no tokens.
                    outArgs.AddRange(tArgs)
                Catch ex As ArgumentNullException
                End Try
            ElseIf strToken = EndFunction Then
                Args.RemoveAt(0)

                Dim rt As String
                ' The tokens gathered since the matching "[" are rejoined with spaces and run as a
                ' full command line, so alias resolution and the events apply to nested commands
                ' too.
                rt = DoExecuteString(Helpers.StringCollectionToString(outArgs, " "))

                Dim Ret(0) As String
                Ret(0) = rt

                ' A Nothing result still becomes a one-element array holding Nothing.
                Return Ret
            Else
                outArgs.Add(Args(0))
                Args.RemoveAt(0)
            End If
        End While

        ' Reached when the tokens run out before a "]", so an unclosed group's tokens come back
        ' unexecuted and are spliced into the outer list as they are.
        Return Helpers.StringCollectionToArray(outArgs)
    End Function

    ''' <summary>
    ''' Copies into a new collection so the consuming recursion leaves the caller's array unchanged.
    ''' </summary>
    Public Function ProcessArguments(ByVal Args As String()) As String()
        If Args Is Nothing Then Return Nothing

        Dim sc As New Specialized.StringCollection
        sc.AddRange(Args)
        Dim Ret As String() = ProcessArguments(sc)
        sc = Nothing
        Return Ret
    End Function

    ''' <summary>
    ''' Returning Nothing from a Structure function gives a default Command whose Callback is
    ''' Nothing. Because the text is trimmed first, a space found can never be at position 0.
    ''' </summary>
    Private Function ParseCommandText(ByVal commandText As String, _
                                      Optional ByVal CheckAliases As Boolean = True) As Command
        Dim c As New Command

        commandText = commandText.Trim
        Dim tPosition As Integer
        Dim strName As String = ""
        Dim args As String()

        If commandText = "" Then
            c.Callback = Nothing
            Return Nothing
        End If

        tPosition = commandText.IndexOf(Space(1))

        If tPosition > 0 Then
            strName = commandText.Substring(0, tPosition)

            Dim iargs As String = commandText.Remove(0, tPosition + 1)
            args = iargs.Split(" "c)
        Else
            strName = commandText
            args = Nothing
        End If

        c.Name = strName
        c.Arguments = args

        ' Commands are searched before aliases, so a command hides an alias of the same name.
        c.Callback = Me.DoCommandExists(strName)

        If c.Callback Is Nothing And CheckAliases Then
            'Check for alias
            Dim ReturnValue = DoAliasExists(strName)
            If ReturnValue IsNot Nothing Then
                ' The alias target is looked up only among commands, never among aliases. An alias
                ' that points to another alias resolves to no callback. The target is a command
                ' line: its own arguments come before the typed ones.
                Dim strTarget As String = mobjAlias(ReturnValue)
                If args IsNot Nothing Then strTarget &= " " & String.Join(" ", args)
                ' CheckAliases is False here, so expansion happens only once. For alias "q" ->
                ' "quit now", typing "q fast" parses "quit now fast" as name "quit" with
                ' {"now","fast"}, and the events then report "quit" rather than "q".
                c = ParseCommandText(strTarget, False)
            End If
        End If

        Return c
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the buffer and drops the dictionaries and console by setting them to Nothing.
        ' The console is only released, not disposed, and any later call that reaches these fields
        ' fails.
        If Not Me.disposedValue Then
            If disposing Then
                mobjCommandBuffer.Dispose()
                mobjCommandBuffer = Nothing

                mobjCommands.Clear()
                mobjCommands = Nothing

                mobjAlias.Clear()
                mobjAlias = Nothing

                mobjConsole = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Suppressing finalization is done after the managed cleanup has run.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#End Region

End Class
