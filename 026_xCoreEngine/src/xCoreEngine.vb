' Drives a game loop: Run steps through the components held by GameComponentsManager in index
' order, updating the TimeController from GetSystemTime before each step and executing each
' connected, enabled component. Changes to Paused, Running and ComponentIndex go through setters
' that raise a cancellable Before event and then a Changed event, swallowing any exception a
' handler throws. The constructor builds the components manager first, then InitGame wires the
' console, its command manager and the command extender manager; Dispose tears them down. Run and
' the RemoveComponentIndex handler share the current index, which the handler reclamps whenever
' the manager removes a component.
Imports xGameConsole
Imports lanlaFen

Public Class xCoreEngine
    Implements IDisposable

#Region "Declarations"

    '//////////////////////////////////////////////////////////////
    '//  Protected Variables
    '//////////////////////////////////////////////////////////////
    Protected Friend mblnRunning As Boolean
    ''' <summary>
    ''' Read and written only through the Paused property inside this class.
    ''' </summary>
    Private mblnPaused As Boolean
    Protected Friend WithEvents mobjConsole As xGameConsole.Console
    Protected Friend WithEvents mobjCommandManager As xGameConsole.CommandManager
    ''' <summary>
    ''' Its ExtenderAdded event is forwarded as ConsoleExtenderLoaded.
    ''' </summary>
    Protected Friend WithEvents mobjConsoleExtentionsManager As CommandExtenderManager
    Protected Friend WithEvents mobjTimer As TimeController
    ''' <summary>
    ''' Its RemoveComponentIndex event reclamps mintComponentIndex after a removal.
    ''' </summary>
    Protected Friend WithEvents mobjComponents As GameComponentsManager
    ''' <summary>
    ''' -1 means no current component; Run moves it to 0 when it starts.
    ''' </summary>
    Protected Friend mintComponentIndex As Integer = -1

#End Region

#Region "Events"

#Region "Event Declarations"
    Public Event ConsoleExtenderLoaded(ByVal e As ICommandExtender)
    ''' <summary>
    ''' A handler sets Cancel to True to skip this component's Execute for the current pass only;
    ''' the index still advances.
    ''' </summary>
    Public Event BeforeExecuteComponent(ByVal GameComponent As IGameComponent, ByRef Cancel As Boolean)
    Public Event ComponentFinishedExecuting(ByVal GameComponent As IGameComponent)
    Public Event BeforeComponentChange(ByRef Cancel As Boolean, ByVal OldValue As Integer, ByVal NewValue As Integer)
    Public Event ComponentChanged(ByVal OldValue As Integer, ByVal NewValue As Integer)
    Public Event BeforePauseChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
    Public Event PauseChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)
    Public Event BeforeRunningChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
    Public Event RunningChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)
#End Region

#End Region

#Region "Properties"

    Public Overridable Property Paused() As Boolean
        Get
            Return mblnPaused
        End Get
        Set(ByVal value As Boolean)
            ' There is no equality check, so assigning the current value still raises both events.
            Dim blnCancel As Boolean = False
            Dim blnOldValue As Boolean
            Try
                RaiseEvent BeforePauseChange(blnCancel, mblnPaused, value)
            Catch : End Try
            ' A cancelling handler leaves mblnPaused unchanged and suppresses PauseChanged.
            If blnCancel Then Return
            blnOldValue = mblnPaused
            mblnPaused = value
            Try : RaiseEvent PauseChanged(blnOldValue, mblnPaused) : Catch : End Try
        End Set
    End Property

    Public Overridable Property Running() As Boolean
        Get
            Return mblnRunning
        End Get
        Set(ByVal value As Boolean)
            Dim blnCancel As Boolean = False
            Dim blnOldValue As Boolean
            Try
                RaiseEvent BeforeRunningChange(blnCancel, mblnRunning, value)
            Catch : End Try
            ' If a handler cancels when Run sets this to True, mblnRunning stays False and Run's
            ' loops are never entered.
            If blnCancel Then Return
            blnOldValue = mblnRunning
            mblnRunning = value
            Try : RaiseEvent RunningChanged(blnOldValue, mblnRunning) : Catch : End Try
        End Set
    End Property

    Public Property ComponentIndex() As Integer
        Get
            Return mintComponentIndex
        End Get
        Set(ByVal value As Integer)
            ' Returning early avoids raising change events when the value is the same.
            If value = mintComponentIndex Then Return

            Dim blnCancel As Boolean
            Dim intOldValue As Integer

            ' A value past the last slot wraps to 0, e.g. with 3 components, assigning 3 gives 0;
            ' any negative value becomes -1.
            If value > mobjComponents.Count - 1 Then
                value = 0
            End If
            If value < 0 Then
                value = -1
            End If
            ' With an empty manager nothing is stored and no event is raised; the field keeps
            ' whatever it held.
            If mobjComponents.Count - 1 < 0 Then
                value = -1
                Return
            Else
                blnCancel = False
                ' Handlers see the already-clamped value, not the one the caller assigned.
                Try : RaiseEvent BeforeComponentChange(blnCancel, mintComponentIndex, value) : Catch : End Try
                If blnCancel Then Return
                intOldValue = mintComponentIndex
                mintComponentIndex = value
                Try : RaiseEvent ComponentChanged(intOldValue, mintComponentIndex) : Catch : End Try
            End If

            Return

        End Set
    End Property

    Public Overridable ReadOnly Property GameTime() As Long
        Get
            ' The timer is updated from GetSystemTime before each component Run executes.
            Return mobjTimer.CurrentTime
        End Get
    End Property

#End Region

#Region "Methods"

#Region "Run, and Loops"
    ''' <summary>
    ''' Blocks the calling thread until mblnRunning becomes False, which happens through StopRunning
    ''' from a component or handler, or when the manager empties.
    ''' </summary>
    Public Overridable Sub Run()
        Dim c As IGameComponent
        Dim blnBeforeExecuteCancel As Boolean

        If mobjComponents.Count = 0 Then Return
        ' Goes through the property so the running events fire.
        Running = True

        If mintComponentIndex = -1 Then
            ComponentIndex = 0
        End If


        While mblnRunning
            ' The outer loop re-enters this one for as long as the engine is running.
            While mintComponentIndex < mobjComponents.Count And mblnRunning
                'get the current time 'lanlaFen use
                mobjTimer.Update(Me.GetSystemTime)

                '///////////////////////////////////////////////////////////
                '//  Execute components
                '///////////////////////////////////////////////////////////
                c = mobjComponents.Item(mintComponentIndex)
                ' A Nothing entry is removed from the manager rather than executed.
                If Not c Is Nothing Then
                    ' Disconnected or disabled components are skipped, but the index still
                    ' advances past them.
                    If c.IsConnected And c.Enabled Then
                        blnBeforeExecuteCancel = False
                        Try : RaiseEvent BeforeExecuteComponent(c, blnBeforeExecuteCancel) : Catch : End Try
                        If Not blnBeforeExecuteCancel Then
                            c.Execute()
                            Try : RaiseEvent ComponentFinishedExecuting(c) : Catch : End Try
                        End If
                    End If

                Else
                    mobjComponents.Remove(mintComponentIndex, False)
                End If

                ' Goes through the property so the wrap to 0 and the change events apply; if a
                ' handler cancels, the index stays put and the same component runs again.
                ' After a removed slot the next component has moved into this index; past the end
                ' the cycle restarts at 0.
                If Not c Is Nothing Then
                    ComponentIndex = mintComponentIndex + 1
                ElseIf mintComponentIndex > mobjComponents.Count - 1 Then
                    ComponentIndex = 0
                End If

                ' Sets the fields directly, so neither RunningChanged nor ComponentChanged is
                ' raised when the last component goes away.
                If mobjComponents.Count = 0 Then
                    ComponentIndex = -1
                    mblnRunning = False
                    Return
                End If
            End While

        End While
        ' Set directly, so RunningChanged is not raised on this exit.
        mblnRunning = False

    End Sub

    ''' <summary>
    ''' Matches GetSystemTime, which returns DateTime ticks (10,000,000 per second); an override of
    ''' one should keep the other consistent.
    ''' </summary>
    Public Overridable Function GetSystemTimeFrequency() As Long
        Return TimeSpan.TicksPerSecond
    End Function

    Public Overridable Function GetSystemTime() As Long
        Return Now.Ticks
    End Function

    ''' <summary>
    ''' Stop takes effect when Run next checks mblnRunning, after the current component finishes.
    ''' </summary>
    Public Overridable Sub StopRunning()
        Running = False
    End Sub

#End Region

#End Region

#Region "Private Methods"
    'initalize the game
    Private Sub InitGame()
        mobjTimer = New TimeController
        mobjConsole = New xGameConsole.Console
        ' The command manager is built around the console and then assigned back to it; the
        ' extender manager below reads mobjConsole.CommandManager, so it must be created after
        ' that assignment.
        mobjCommandManager = New xGameConsole.CommandManager(mobjConsole)
        mobjConsole.CommandManager = mobjCommandManager
        mobjConsoleExtentionsManager = New CommandExtenderManager(mobjConsole.CommandManager)

        mobjConsole.MaxConsolePercentage = 60.0F
        mobjConsole.ConsoleSpeed = 1.0F
    End Sub
#End Region

#Region "Constructor"
    Sub New()

        MyBase.New()

        ' Created before InitGame and given this engine.
        mobjComponents = New GameComponentsManager(Me)

        'init the game
        Me.InitGame()

    End Sub
#End Region

#Region "Disposable Interface"

    Private mblnDisposed As Boolean = False
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return mblnDisposed
        End Get
    End Property

    'Dispose Variables and set them to nothing
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' A second call skips the teardown, because mblnDisposed is already True.
        If Not mblnDisposed Then
            If disposing Then
                ' Components are disposed first; extenders are then disconnected before their
                ' manager is disposed. The command manager and timer are only released.
                mobjComponents.Dispose()
                mobjComponents = Nothing
                mobjConsoleExtentionsManager.DisconnectAll()
                mobjConsoleExtentionsManager.Dispose()
                mobjConsoleExtentionsManager = Nothing
                mobjConsole.Dispose()
                mobjConsole = Nothing
                mobjCommandManager = Nothing

                mobjTimer = Nothing
            End If
        End If

        ' The flag is set even when disposing is False.
        mblnDisposed = True
    End Sub

    ''' <summary>
    ''' Finalization is suppressed after the managed teardown.
    ''' </summary>
    Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose
        'call Dispose sub with true
        Dispose(True)
        'dont call my finalize method when garbage collector runs
        GC.SuppressFinalize(Me)

    End Sub

#End Region

#Region "extra properties"

    Public ReadOnly Property Console() As xGameConsole.Console
        Get
            Return mobjConsole
        End Get
    End Property

    Public ReadOnly Property CommandManager() As xGameConsole.CommandManager
        Get
            Return mobjCommandManager
        End Get
    End Property

    Public ReadOnly Property ConsoleExtentionsManager() As CommandExtenderManager
        Get
            Return mobjConsoleExtentionsManager
        End Get
    End Property

    Public ReadOnly Property Timer() As TimeController
        Get
            Return mobjTimer
        End Get
    End Property

    Public ReadOnly Property Components() As GameComponentsManager
        Get
            Return mobjComponents
        End Get
    End Property

#End Region

#Region "Event Handlers"

#Region "Console"

    Private Sub ExtenderAdded(ByVal e As ICommandExtender) Handles mobjConsoleExtentionsManager.ExtenderAdded
        RaiseEvent ConsoleExtenderLoaded(e)
    End Sub

#End Region

#Region "GameComponents"

    ''' <summary>
    ''' Reclamps the shared index after a removal without raising change events, e.g. with 3
    ''' components, index 2, and one removed: Count becomes 2, 2 &gt; 1, so the index becomes 0; an
    ''' empty manager gives -1.
    ''' </summary>
    Private Sub RemoveComponentIndex(ByVal Index As Integer, ByVal c As IGameComponent) _
    Handles mobjComponents.RemoveComponentIndex
        If mobjComponents.Count = 0 Then mintComponentIndex = -1
        If mintComponentIndex > mobjComponents.Count - 1 Then mintComponentIndex = 0
        If mintComponentIndex < 0 Then mintComponentIndex = -1
    End Sub

#End Region

#End Region

End Class
