Imports System.ComponentModel
Imports System.IO

Namespace GenericCommands
    ''' <summary>
    ''' Adds setlogfile, startloggingcommands and stoploggingcommands. While logging is on, each
    ''' executed command is appended as one line to the chosen file.
    ''' </summary>
    Public Class CommandLogger
        Inherits BaseCommands

        ''' <summary>
        ''' Only passes through to the base constructor, so the object is not connected until
        ''' OnConnect runs.
        ''' </summary>
        Public Sub New()
            MyBase.new()
        End Sub

        Public Sub New(ByVal Console As Console)
            MyBase.new(Console)
        End Sub

        ''' <summary>
        ''' Changing mstrStartloggingcommands renames the registered command and also the name that
        ''' CommandEvents_CommandExecuted refuses to log.
        ''' </summary>
        Protected Friend mstrStartloggingcommands As String = "startloggingcommands"
        Protected Friend mstrLogcommandsfile As String = "setlogfile"

        Const STR_RecordCommands = _
"Begins recording commands typed into the console." & vbNewLine & _
"Use /d or /delete to delete any existing log file." & vbNewLine & _
"Will return False if existing log file could not be deleted and logging will not occour."

        ''' <summary>
        ''' Lines are written only while this flag is True and mstrFile is non-empty. The two values
        ''' are set separately by RecordCommands and RecordCommandsFile.
        ''' </summary>
        Private mblnLogging As Boolean = False
        Private mstrFile As String = String.Empty

        Protected Overrides Sub CommandEvents_CommandExecuted(ByVal Sender As Object, ByVal e As xGameConsole.ReturnValueEventArgs)
            If Not Me.mblnIsConnected Then Exit Sub
            If mstrFile = String.Empty Then Exit Sub
            If Not mblnLogging Then Exit Sub
            Dim strCommand As String = String.Empty
            Dim strArgs As String = String.Empty

            strCommand = e.Command
            ' Lower-cased only for the comparison below. The written line keeps the command as
            ' typed.
            If Not Me.mobjManager.CaseSensitivity Then
                strCommand = e.Command.ToLower
            End If
            If e.Args IsNot Nothing Then strArgs = String.Join(" ", e.Args)
            ' This skips only a start command whose joined arguments equal the file path. For
            ' example, with mstrFile "log.txt", "startloggingcommands log.txt" is not written, but
            ' "startloggingcommands /d" is. When the manager is case-sensitive, strCommand is not
            ' lowered, so "StartLoggingCommands" would not match and would be logged.
            If strCommand = mstrStartloggingcommands And strArgs = mstrFile Then Exit Sub
            ' Opened in append mode and closed for each command, so no file handle is held between
            ' entries.
            Dim objWriter As New StreamWriter(mstrFile, True)
            ' With no arguments, strArgs stays empty, so the line is the command followed by a
            ' trailing space.
            objWriter.WriteLine(e.Command & " " & strArgs)
            objWriter.Flush()
            objWriter.Close()
            objWriter = Nothing
        End Sub

        <Category("Logging"), Description("Sets the file that the recorded commands will be saved to.")> _
        Friend Function RecordCommandsFile(ByVal Args() As String) As String
            If Not Me.mblnIsConnected Then Return String.Empty
            ' Called without arguments, this only reports the current file.
            If Args Is Nothing Then
                Return mstrFile
            End If

            Args = Me.mobjManager.ProcessArguments(Args)
            Dim strTemp As String = String.Empty
            ' The arguments are rejoined with single spaces, so a path that arrives split at its
            ' spaces becomes one string again.
            Dim strTemp2 As String = String.Join(" ", Args)
            Try
                ' For a bare name such as "log.txt" this gives an empty string, so the directory
                ' check below is skipped and the name is accepted relative to the working
                ' directory.
                strTemp = System.IO.Path.GetDirectoryName(strTemp2)
            Catch ex As ArgumentException
                Print("Path does not appear to be valid. " & strTemp2)
                Return mstrFile
            End Try
            If strTemp <> String.Empty Then
                'This is a path.
                If Not Directory.Exists(strTemp) Then
                    ' On failure mstrFile keeps its old value, and that old value is returned at
                    ' the end.
                    Print("Directory does not appear to exist. " & strTemp)
                Else
                    mstrFile = strTemp2
                End If
            Else
                mstrFile = strTemp2
            End If

            Return mstrFile
        End Function

        <Category("Logging"), Description(STR_RecordCommands)> _
        Friend Function RecordCommands(ByVal Args() As String) As String
            ' The result is the text "False" or "True", because every command returns a string.
            If Not Me.mblnIsConnected Then Return False.ToString
            If mstrFile = String.Empty Then Return False.ToString
            If Not Args Is Nothing Then
                Args = Me.mobjManager.ProcessArguments(Args)
                ' Only one argument is inspected, and anything other than /d or /delete is
                ' ignored. With more than one argument the help text is printed, but logging still
                ' starts below.
                If Args.Length = 1 Then
                    If Args(0).ToLower = "/d" Or Args(0).ToLower = "/delete" Then
                        If IO.File.Exists(mstrFile) Then
                            Try
                                IO.File.Delete(mstrFile)
                            Catch
                                ' This returns before mblnLogging is set, so a failed delete
                                ' leaves logging in whatever state it was already in.
                                Return False.ToString
                            End Try
                        End If
                    End If
                ElseIf Args.Length > 1 Then
                    Print(STR_RecordCommands)
                End If
            End If

            mblnLogging = True
            Return mblnLogging.ToString
        End Function

        <Category("Logging"), Description("Stops recording commands typed into the console.")> _
        Friend Function StopRecordCommands(ByVal Args() As String) As String
            ' mstrFile is not cleared, so a later start appends to the same file.
            mblnLogging = False
            Return True.ToString
        End Function

        Public Overrides Sub OnConnect(ByVal Manager As CommandManager, ByVal ExtenderManager As CommandExtenderManager)
            MyBase.OnConnect(Manager, ExtenderManager)
            ' Without a manager, none of the three commands is registered.
            If mobjManager Is Nothing Then Exit Sub

            ' The start command name comes from a field because CommandEvents_CommandExecuted
            ' compares against it.
            DoAddCommand(mstrLogcommandsfile, AddressOf RecordCommandsFile)
            DoAddCommand(mstrStartloggingcommands, AddressOf RecordCommands)
            DoAddCommand("stoploggingcommands", AddressOf StopRecordCommands)
        End Sub
    End Class
End Namespace
