' Provides console commands that stop the engine and force garbage collection. The constructor
' passes the engine's console to the base class and keeps the engine for Quit. OnConnect registers
' quit and collect against the two methods. Both return Nothing while unconnected, return an empty
' string otherwise, and report results only through Print.
Imports System
Imports System.ComponentModel
Imports xGameConsole
Imports xGameConsole.GenericCommands
Imports MelleNor
Imports System.Windows.Forms
Public Class GeneralCommands
    Inherits BaseCommands
    Private mobjEngine As ZiderGameEngine
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        mobjEngine = Nothing
    End Sub

    Public Sub New(ByVal Engine As ZiderGameEngine)
        MyBase.New(Engine.Console)
        mobjEngine = Engine
    End Sub

    ''' <summary>
    ''' Stops the engine and quits.
    ''' </summary>
    ''' <param name="args"></param>
    ''' <returns>""</returns>
    ''' <remarks></remarks>
    <DescriptionAttribute("Stops the engine and quits."), _
    CategoryAttribute("General")> Public Function Quit(ByVal args() As String) As String
        If mblnIsConnected = False Then Return Nothing
        ' Halts the engine with a False argument; this command prints nothing itself.
        mobjEngine.Halt(False)
        Return String.Empty
    End Function

    ''' <summary>
    ''' Calls garbage collection.
    ''' </summary>
    ''' <param name="args">The generation</param>
    ''' <returns>""</returns>
    ''' <remarks></remarks>
    <CategoryAttribute("General"), _
    DescriptionAttribute("Calls garbage collection.")> Public Function Collect(ByVal args() As String) As String
        Dim Gen As Integer

        If mblnIsConnected = False Then Return Nothing

        If mobjManager.AutoProcessArguments = False Then args = mobjManager.ProcessArguments(args)
        If args Is Nothing = False AndAlso args.Length <> 0 Then
            If IsNumeric(args(0)) Then
                ' A value that IsNumeric accepts but TryParse rejects, such as "1.5", becomes -1,
                ' so it lands in the out-of-range message.
                If Not Integer.TryParse(args(0), Gen) Then Gen = -1
                ' Valid generations run from 0 to GC.MaxGeneration. When that is 2, "3" is
                ' rejected and "1" collects generations 0 and 1.
                If Gen >= 0 And Gen <= GC.MaxGeneration Then
                    GC.Collect(Gen)
                    Print("Gen: " & Gen.ToString & " collected")
                Else : Print("Number out of range. Specify a number from 0 to " & GC.MaxGeneration.ToString)
                End If
            Else : Print("Non numeric value specified")
            End If
        Else
            ' With no argument, the message prints first and then a full collection of all
            ' generations runs.
            Print("Garbage collection called")
            GC.Collect()
        End If

        Return String.Empty
    End Function

    Public Overrides Sub OnConnect(ByVal Manager As CommandManager, ByVal ExtenderManager As CommandExtenderManager)
        MyBase.OnConnect(Manager, ExtenderManager)
        DoAddCommand("quit", New CommandCallback(AddressOf Quit))
        DoAddCommand("collect", New CommandCallback(AddressOf Collect))
    End Sub
End Class
