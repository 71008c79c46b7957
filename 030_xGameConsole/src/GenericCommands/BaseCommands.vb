Imports System.ComponentModel

Namespace GenericCommands
    ''' <summary>
    ''' Base for console command extenders. Every command added through DoAddCommand is recorded in
    ''' mobjCommandList, so the set can be guarded against removal by others and removed as a whole
    ''' on disconnect or dispose.
    ''' </summary>
    Public MustInherit Class BaseCommands
        Implements xGameConsole.ICommandExtender
        Implements IDisposable
        Protected Friend WithEvents mobjManager As CommandManager
        Protected Friend mobjExtenderManager As CommandExtenderManager
        Protected Friend mblnIsConnected As Boolean = False
        Protected Friend mobjCommandList As Collections.Specialized.StringCollection
        Protected Friend mblnRemovingCommands As Boolean = False
        Protected Friend mobjConsoleReference As Console

#Region "Getters and Setters"
        Public ReadOnly Property CommandExtenderManager() As CommandExtenderManager
            Get
                Return mobjExtenderManager
            End Get
        End Property

        Public ReadOnly Property CommandManager() As CommandManager
            Get
                Return mobjManager
            End Get
        End Property

        Public Property ConsoleReference() As Console
            Get
                Return mobjConsoleReference
            End Get
            Set(ByVal Value As Console)
                mobjConsoleReference = Value
            End Set
        End Property
#End Region

#Region "Command handeling"
        ''' <summary>
        ''' Handles binds whenever mobjManager is assigned and unbinds when it is set to Nothing, so
        ''' overrides only see AfterCommandExecuted while a manager is held.
        ''' </summary>
        Protected Overridable Sub CommandEvents_CommandExecuted(ByVal Sender As Object, ByVal e As xGameConsole.ReturnValueEventArgs) Handles mobjManager.AfterCommandExecuted

        End Sub

        ''' <summary>
        ''' The name is recorded only after the manager has taken the command. When disposed or not
        ''' connected, nothing is added and nothing is reported.
        ''' </summary>
        Protected Friend Sub DoAddCommand(ByVal Name As String, ByVal CB As CommandCallback)
            If disposed Then Exit Sub
            If mobjManager Is Nothing Then Exit Sub
            If mobjExtenderManager.CommandManager Is Nothing Then Exit Sub
            mobjManager.AddCommand(Name, CB)

            'Add them to the _CommandList collection which will be cleared
            'when the extender is disconnected.
            mobjCommandList.Add(Name)
        End Sub

        Friend Sub CommandIsBeingRemoved(ByVal CommandName As String, ByVal e As System.ComponentModel.CancelEventArgs)
            If disposed Then Exit Sub
            ' Cancel only when the name belongs to this extender and this extender is not removing
            ' it itself. During DoRemoveCommands the flag is True, so its own RemoveCommand calls
            ' pass.
            ' Only ever set to True, so a guard of an earlier extender is not undone by this one.
            If (Not (mobjCommandList.IndexOf(CommandName) = -1)) And (Not mblnRemovingCommands) Then
                e.Cancel = True
                ' The removal stays cancelled even when the warning is skipped here.
                If Not mblnIsConnected Then Exit Sub
                If mobjExtenderManager.CommandManager Is Nothing Then Exit Sub
                Print("Some process tried to remove command " & CommandName)
            End If
        End Sub

        Friend Sub DoRemoveCommands()
            If disposed Then Exit Sub
            If mobjManager Is Nothing Then Exit Sub
            If mobjExtenderManager.CommandManager Is Nothing Then Exit Sub
            ' Set before the loop because RemoveCommand raises BeforeRemoveCommand, which this
            ' instance handles in CommandIsBeingRemoved.
            mblnRemovingCommands = True
            Dim strItem As String
            For Each strItem In mobjCommandList
                mobjManager.RemoveCommand(strItem)
            Next
            'Clear the listing of commands we have.
            mobjCommandList.Clear()
            mblnRemovingCommands = False
        End Sub
#End Region

#Region "Output Handeling Code"
        Public Sub PrintBlankLine()
            mobjConsoleReference.PrintBlankLine()
        End Sub

        ''' <summary>
        ''' mobjConsoleReference must be set, through the constructor or ConsoleReference, before
        ''' any Print call.
        ''' </summary>
        Public Sub Print(ByVal Text As String)
            mobjConsoleReference.Print(Text)
        End Sub

        Public Sub Print(ByVal Text() As String)
            mobjConsoleReference.Print(Text)
        End Sub

        Public Sub Print(ByVal Text As Collections.Specialized.StringCollection)
            mobjConsoleReference.Print(Text)
        End Sub
#End Region

#Region "ICommandExtender implementation"

        Public Overridable ReadOnly Property IsConnected() As Boolean Implements ICommandExtender.IsConnected
            Get
                Return mblnIsConnected
            End Get
        End Property

        Public Overridable Sub OnConnect(ByVal Manager As CommandManager, ByVal ExtenderManager As CommandExtenderManager) Implements ICommandExtender.OnConnect
            If disposed Then Exit Sub

            'Let this instance get a handle on the global to make calls simple
            mobjManager = Manager
            ' Both fields are overwritten before the checks, so a Nothing manager still drops any
            ' earlier reference, and mblnIsConnected stays False.
            mobjExtenderManager = ExtenderManager

            If mobjManager Is Nothing Then Exit Sub
            If mobjExtenderManager.CommandManager Is Nothing Then Exit Sub

            ' An extender given no console prints to the CommandManager's.
            If mobjConsoleReference Is Nothing Then mobjConsoleReference = mobjManager.Console

            'Generate a new list of command names for this extender
            mobjCommandList = New Collections.Specialized.StringCollection

            'Add within the overrides the commands you want used by this extender
            'They will automatically be added and thrown out when the extender is disconnected

            'Hook into the removal event
            AddHandler mobjManager.BeforeRemoveCommand, AddressOf Me.CommandIsBeingRemoved
            ' Set last. Overrides call MyBase.OnConnect first and then add their commands, which
            ' needs the list and the removal guard to be in place.
            mblnIsConnected = True
        End Sub

        Public Overridable Sub OnDisconnect() Implements ICommandExtender.OnDisconnect
            If disposed Then Exit Sub

            ' A second disconnect is a no-op. This also keeps mobjCommandList from being used
            ' after it was set to Nothing.
            If Not mblnIsConnected Then Exit Sub
            mblnIsConnected = False

            'Remove the commands when disconnecting
            DoRemoveCommands()

            'Clear the collection entirly from memory
            mobjCommandList.Clear()
            mobjCommandList = Nothing

            ' Unhooked only after DoRemoveCommands, so the guard is still attached while this
            ' extender's own removals run.
            RemoveHandler mobjManager.BeforeRemoveCommand, AddressOf Me.CommandIsBeingRemoved

            'remove your handle on the global
            mobjManager = Nothing
        End Sub
#End Region


#Region " IDisposable Support "
        Private disposed As Boolean = False

        ''' <summary>
        ''' Set disposed after the cleanup, because DoRemoveCommands exits early once disposed is
        ''' True. After that, every entry point exits at once.
        ''' </summary>
        Private Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If (disposing) Then
                    ' dispose managed objects
                    DoRemoveCommands()
                    If Not mobjCommandList Is Nothing Then mobjCommandList.Clear()
                    mobjCommandList = Nothing

                    If Not mobjManager Is Nothing Then RemoveHandler mobjManager.BeforeRemoveCommand, AddressOf Me.CommandIsBeingRemoved
                    mobjManager = Nothing
                End If
            End If
            Me.disposed = True
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            ' do not change this --- put all cleanup code in
            ' Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public Sub New()
            'Do nothing
        End Sub

        Public Sub New(ByVal Console As Console)
            ' MyClass calls this class's parameterless constructor without virtual dispatch.
            MyClass.New()
            mobjConsoleReference = Console
        End Sub
    End Class
End Namespace
