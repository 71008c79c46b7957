Imports System, System.Collections.Generic, System.Collections.ObjectModel, System.IO, System.Reflection
Imports xGameConsole, lanlaFen, CBXSupport, System.Windows.Forms

Public Module General

    ''' <summary>
    ''' Windows Forms requires a single-threaded apartment on the main thread.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        Try
            Dim objEngine As New ZiderGameEngine
            Dim blnSuccess As Boolean = ProcessCommandLine(objEngine)
            ' The engine runs only if command-line processing succeeded. When no exception occurs,
            ' it is disposed whether or not it ran.
            If blnSuccess Then objEngine.Run()
            objEngine.Dispose()
            objEngine = Nothing
        Catch ex As Exception
            Dim objFrm As New CBXSupport.Support
            Try
                objFrm.WebSite = My.Settings.SupportWebsite
                objFrm.SetInfo(ex, My.Application.Info.ProductName, My.Settings.GameTitle)
                objFrm.ShowDialog()
            Finally
                If Not objFrm Is Nothing Then objFrm.Dispose()
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Loads the commandline argument to see if we should load an extender.
    ''' </summary>
    Private Function ProcessCommandLine(ByVal e As ZiderGameEngine) As Boolean
        If My.Application.CommandLineArgs.Count = 0 Then
            'there are no commandline arguments, this is normally how it should be.
            Return True
        Else
            Dim strPath As String = GetCommandLine()

            Try
                ' Resolves a relative path against the current folder. An invalid path leaves the
                ' text as it was for the existence check below.
                strPath = My.Computer.FileSystem.GetFileInfo(strPath).FullName
            Catch
            End Try

            If Not File.Exists(strPath) Then
                Dim strMsg As String = String.Empty
                strMsg = My.Resources.FileNotFoundDescription.Replace(My.Resources.StringReplacer, strPath) & Space(1)
                e.ShowError(strMsg, MessageBoxIcon.Information)
                ' A missing file ends startup after an informational message, and the engine never
                ' runs.
                Return False
            End If

            Dim objTask As StartupTask = Nothing
            ' Errors from constructing or connecting the task are shown, and startup
            ' ends without running the engine.
            Try
                objTask = New StartupTask(e, strPath)
                objTask.OnConnect(e)
            Catch ex As Exception
                e.ShowError(ex.Message, MessageBoxIcon.Error)
                Return False
            End Try

            e.Components.Add(objTask, False)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Filters the list of types and returns only the types that implement the specified type.
    ''' </summary>
    Public Function FilterTypes(ByVal Types() As System.Type, ByVal Filter As System.Type) As System.Collections.ObjectModel.ReadOnlyCollection(Of Type)
        Dim objList As New List(Of Type)

        For Each objType As System.Type In Types
            ' Only public top-level classes are kept. Interfaces, structures and nested types are
            ' dropped. An empty Types array gives an empty collection.
            If objType.IsPublic AndAlso objType.IsClass Then
                ' Matching is by the interface's full name, so a Filter that is a class matches
                ' nothing.
                Dim objTypeMatch As Type = objType.GetInterface(Filter.FullName)
                If Not objTypeMatch Is Nothing Then
                    objList.Add(objType)
                End If
            End If
        Next

        Return New ReadOnlyCollection(Of Type)(objList)
    End Function

    ''' <summary>
    ''' Loads a concatenated commandline argument from a list of arguments (much like Application.Exe could be written as App Lication Exe)
    ''' </summary>
    ''' <returns>Returns a combined string from the current commandline arguments.</returns>
    Private Function GetCommandLine() As String
        Dim strResult As String = String.Empty
        For index As Integer = 0 To My.Application.CommandLineArgs.Count - 1
            ' Arguments are joined with no separator. An unquoted "My Tasks.txt" arrives as "My"
            ' and "Tasks.txt" and becomes "MyTasks.txt".
            strResult &= My.Application.CommandLineArgs(index)
        Next
        Return strResult
    End Function
End Module
