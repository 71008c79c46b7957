' Provides console commands for the file system: listing files, showing the current directory and
' changing it. OnConnect lets the base class store the manager and console and start its command
' list, then registers the three methods through DoAddCommand so the base class tracks them and
' removes them on disconnect. Each command returns Nothing while not connected and otherwise
' reports through the inherited Print methods.
Imports System
Imports System.IO
Imports System.ComponentModel

Namespace GenericCommands
    Public Class FileCommands
        Inherits BaseCommands

        Public Sub New()
            MyBase.new()
        End Sub

        Public Sub New(ByVal Console As Console)
            MyBase.new(Console)
        End Sub

        <Category("File"), Description("Displays the current directory. Use /n or -n to prevent writing to the console.")> _
        Public Function GetCurrentDirectory(ByVal args() As String) As String
            If Not Me.mblnIsConnected Then Return Nothing
            args = mobjManager.ProcessArguments(args)
            ' Only a trimmed, case-insensitive "/n" or "-n" first argument suppresses printing;
            ' the path is returned either way, so "getdir -n" yields it silently.
            If Not args Is Nothing Then
                If args(0).Trim.ToLower <> "/n" And args(0).Trim.ToLower <> "-n" Then
                    Print(Directory.GetCurrentDirectory)
                End If
            Else
                Print(Directory.GetCurrentDirectory)
            End If
            Return Directory.GetCurrentDirectory
        End Function

        <Category("File"), Description("Displays a list of files in the current directory.")> _
        Public Function ListFiles(ByVal args() As String) As String
            If Not Me.mblnIsConnected Then Return Nothing
            Dim strFiles() As String
            ' The first argument, lowercased and trimmed, replaces this default; any further
            ' arguments are ignored.
            Dim strPattern As String = "*.*"
            If Not args Is Nothing Then
                If args.Length <> 0 Then
                    strPattern = args(0).ToLower.Trim
                End If
            End If
            ' ArgumentException is caught before the general handler so a malformed pattern gets
            ' its own message; either failure returns without listing.
            Try
                strFiles = Directory.GetFiles(Directory.GetCurrentDirectory, strPattern)
            Catch e As ArgumentException
                Print("Bad search pattern.")
                Return Nothing
            Catch e As Exception
                Print("Error occoured during file search. Check search pattern.")
                Return Nothing
            End Try
            PrintBlankLine()
            Print("List of files found")
            Print("----------------------")
            For Each strFile As String In strFiles
                Print(IO.Path.GetFileName(strFile))
            Next
            Return Nothing
        End Function

        <Category("File"), Description("Sets the current directory.")> _
        Public Function SetCurrentDirectory(ByVal args() As String) As String
            If Not Me.mblnIsConnected Then Return Nothing
            ' Only the first argument is used as the path; exception types not caught below
            ' propagate to the caller.
            Try
                If args Is Nothing OrElse args.Length = 0 Then
                    Print("No path was specified. ")
                Else
                    Directory.SetCurrentDirectory(args(0))
                End If
            Catch ae As ArgumentNullException
                Print("No path was specified. ")
            Catch ae As ArgumentException
                Print("path is a zero-length string, contains only white space, or contains one or more invalid characters " & New String(System.IO.Path.GetInvalidPathChars))
            Catch pl As PathTooLongException
                Print("The length of path or the absolute path information for path exceeds the system-defined maximum length. ")
            Catch fn As DirectoryNotFoundException
                Print("The specified path was not found.")
            End Try
            ' Also runs after a handled failure, so the user sees the unchanged directory.
            Print("Current directory is " & Directory.GetCurrentDirectory)
            Return Nothing
        End Function

        Public Overrides Sub OnConnect(ByVal Manager As CommandManager, ByVal ExtenderManager As CommandExtenderManager)
            ' Must come first: the base call creates the command list that DoAddCommand appends
            ' to.
            MyBase.OnConnect(Manager, ExtenderManager)

            DoAddCommand("getfiles", AddressOf ListFiles)
            DoAddCommand("getdir", AddressOf GetCurrentDirectory)
            DoAddCommand("setdir", AddressOf SetCurrentDirectory)
        End Sub

    End Class
End Namespace
