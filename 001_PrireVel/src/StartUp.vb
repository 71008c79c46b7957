''' <summary>
''' Startup engine task. Each Execute call runs one StartupOrder step, then moves to the next.
''' </summary>
Public Class StartUp
    Inherits IxdaTra.Utility.BaseEngineTask
    Implements IDisposable

    Private mobjGame As PrireVel

    Private Enum StartupOrder As Integer
        FirstRun = 0
        SetupConsle = 1
        LoadingGameFile = 2
        AddEngineTasks = 3
        Finalizing = 4
    End Enum

    ''' <summary>
    ''' Begins at SetupConsle.
    ''' </summary>
    Private CurrentStep As Integer = StartupOrder.SetupConsle

    Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
        Select Case CurrentStep
            Case StartupOrder.FirstRun
                'Set up the console
                With mobjGame.Console
                    .MaxConsolePercentage = 100
                    .State = xGameConsole.Console.ConsoleState.OPENING
                End With

            Case StartupOrder.SetupConsle
                'Load the console commands
                mobjGame.Console.Print("Loading console commands ...")
                ' The console's generic commands are registered before the game-specific ones.
                mobjGame.ConsoleExtentionsManager.Add(New xGameConsole.GenericCommands.GenericCommands(mobjGame.Console), True)
                mobjGame.ConsoleExtentionsManager.Add(New GenericConsoleCommands(mobjGame), True)

            ' This step only prints a message.
            Case StartupOrder.LoadingGameFile
                mobjGame.Console.Print("Loading Game File ...")

            Case StartupOrder.AddEngineTasks
                'Add Engine tasks
                mobjGame.Console.Print("Adding Engine Tasks ...")
                Dim lobjTask As GetPlayerInput
                lobjTask = New GetPlayerInput(mobjGame)
                ' The input task is added before the physics task; both run at HIGH priority.
                e.Engine.AddTask(lobjTask, IxdaTra.EngineTaskPriority.HIGH)
                e.Engine.AddTask(New UpdatePhisics(mobjGame), IxdaTra.EngineTaskPriority.HIGH)

            ' Dispose clears mobjGame, so nothing after it in this step may use mobjGame.
            ' RemoveTask stops any further Execute calls.
            Case StartupOrder.Finalizing
                'Finalize startup
                mobjGame.Console.Print("Completing startup ...")

                'Hide the console
                mobjGame.Console.Hide()

                'Clean up after ourself
                Dispose()

                'Remove ourself from the list of tasks and try to be a good coder and Clean up
                e.Engine.RemoveTask(Me)
                GC.Collect()
        End Select

        'Next Step
        CurrentStep += 1
    End Sub

    Sub New(ByVal Game As PrireVel)
        mobjGame = Game
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by the first Dispose, so later calls release nothing again.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                mobjGame = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region
End Class
