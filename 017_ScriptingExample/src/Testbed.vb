Imports xGameConsole

Module General
    Sub Main()
        Dim mobjGrafXWrap As New GrafXWrap()
        ' The extender manager registers its commands into the wrapper's own CommandManager, so
        ' commands added here are the ones Execute can run.
        Dim mobjBox As New CommandExtenderManager(mobjGrafXWrap.CommandManager())

        'Load Plugins
        'This is not nessary, but it can be done
        mobjBox.AddRange(CommandExtenderManager.LoadExtenderObjects(Application.ExecutablePath, Nothing, Nothing), True)

        'We need to add in some commands
        'I want the scripting and logic commands too
        mobjBox.Add(New xGameConsole.GenericCommands.SimpleScripting(), True)
        mobjBox.Add(New xGameConsole.GenericCommands.LogicCommands(), True)
        mobjBox.Add(New xGameConsole.GenericCommands.VaribleCommands(), True)

        'This is a bit much but I want case insensitivity
        mobjGrafXWrap.CommandManager.CaseSensitivity = False

        'Now at this point you would never really need this next bit
        'loadscript testapp Script.txt is not nessary
        'I left it all in to show how you could use scripting in an Application
        'Program flow
        mobjGrafXWrap.Execute("loadscript testapp Script.txt")

        'Execute the script named testapp
        mobjGrafXWrap.Execute("executescript testapp")

        'Now remove it from memory
        mobjGrafXWrap.Execute("removescript testapp")

        'Clean everything up
        mobjBox.Dispose()
        mobjBox = Nothing

        mobjGrafXWrap = Nothing
    End Sub
End Module

''' <summary>
''' Owns one CommandManager for its lifetime; Dispose only drops the reference, so the manager is
''' not used after that.
''' </summary>
Public Class GrafXWrap
    Implements IDisposable

    'This is just a small demostriation on how a better
    'way to start your grafx could be done
    Private mobjCommandManager As CommandManager

    Sub New()
        MyBase.New

        ' The console is handed to the extenders for their prints and questions.
        mobjCommandManager = New CommandManager(New xGameConsole.Console)
    End Sub

    ReadOnly Property CommandManager() As CommandManager
        Get
            Return mobjCommandManager
        End Get
    End Property

    'Just wraps the functionsionality up for a bit 
    'of a cleaner program flow
    Public Function Execute(ByVal Code As String) As String
        ' Input is split on CRLF with empty entries dropped, so "a" CRLF CRLF "b" adds two lines;
        ' a lone LF does not split.
        mobjCommandManager.Buffer.AddLine(Code.Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries))

        Return mobjCommandManager.Execute(-1)
    End Function

#Region " IDisposable Support "

#Region " IDisposable Support - Supressing Finalize "
    ' Used to determine if Dispose() has already been
    ' called so that resources won't be released twice.
    Private disposed As Boolean = False

    ' Free up Native Resources 
    Private Overloads Sub Dispose( _
ByVal disposing As Boolean)
        ' The flag makes a second Dispose call do nothing.
        If Not disposed Then
            If disposing Then
                mobjCommandManager = Nothing
            End If
        End If

        ' Release unmanaged resources. If disposing is false,
        ' only the following code is executed.

        disposed = True
    End Sub

    ' Dispose() calls Dispose(True)
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
End Class
