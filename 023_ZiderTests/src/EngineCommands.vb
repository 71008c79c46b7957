' Exposes the engine's frame-rate setting and readings as console commands. The constructor gives
' the engine's console to the base command class and keeps the engine. OnConnect then registers
' targetfps, actualfps and averagefps against the three methods. Each command returns Nothing
' until connected, and processes its arguments itself when the manager does not. It prints its
' value unless the first argument is /n or -n, and returns the engine's value as text.
Imports System
Imports System.ComponentModel
Imports xGameConsole
Imports xGameConsole.GenericCommands
Imports MelleNor
Imports System.Windows.Forms
Public Class EngineCommands
    Inherits BaseCommands
    ''' <summary>
    ''' Engine whose frame rates the commands read and set; Dispose clears it.
    ''' </summary>
    Private mobjEngine As ZiderGameEngine
    Public Sub New(ByVal Engine As ZiderGameEngine)
        MyBase.New(Engine.Console)
        mobjEngine = Engine
    End Sub

    ''' <summary>
    ''' Gets / Sets the target FPS that the engine will try to render at.
    ''' </summary>
    ''' <param name="args">/N For no log entry</param>
    ''' <returns>The FPS</returns>
    ''' <remarks></remarks>
    <CategoryAttribute("Engine"), _
    DescriptionAttribute("Gets / Sets the target FPS that the engine will try to render at.")> Public Function TargetFPS(ByVal args() As String) As String
        If mblnIsConnected = False Then Return Nothing
        Dim lngFPS As Long

        ' When the manager does not pre-process arguments, they are processed here, so args(0) is
        ' in the same form either way.
        If mobjManager.AutoProcessArguments = False Then args = mobjManager.ProcessArguments(args)
        If args Is Nothing = False Then
            ' Trimming and lowering lets /N, -N and padded input match the cases below; the
            ' cleaned value is written back into args.
            args(0) = args(0).Trim.ToLower
            Select Case args(0)
                Case "/n", "-n"
                Case String.Empty, "" : Print("Target FPS: " & mobjEngine.RenderFramesPerSecond.ToString)
                Case Else
                    ' Non-numeric text changes nothing and falls through to print the current
                    ' target.
                    If IsNumeric(args(0)) Then
                        Try
                            ' IsNumeric accepts values that Integer.Parse rejects. For example,
                            ' "1.5" or "99999999999" throws here, prints the failure message and
                            ' returns the unchanged target.
                            lngFPS = Integer.Parse(args(0))
                        Catch
                            Print("Could not set target fps.")
                            Return mobjEngine.RenderFramesPerSecond.ToString
                        End Try
                        ' A parsed value such as "60" is assigned, and the line below prints the
                        ' engine's value after the assignment.
                        mobjEngine.RenderFramesPerSecond = lngFPS
                    End If
                    Print("Target FPS: " & mobjEngine.RenderFramesPerSecond.ToString)
            End Select
        Else : Print("Target FPS: " & mobjEngine.RenderFramesPerSecond.ToString)
        End If
        Return mobjEngine.RenderFramesPerSecond.ToString
    End Function

    ''' <summary>
    ''' Gets the actual FPS that the engine is rendering at.
    ''' </summary>
    ''' <param name="args">/N For no log entry</param>
    ''' <returns>The FPS</returns>
    ''' <remarks></remarks>
    <CategoryAttribute("Engine"), _
    DescriptionAttribute("Gets the actual FPS that the engine is rendering at.")> Public Function GetActualFPS(ByVal args() As String) As String
        If mblnIsConnected = False Then Return Nothing

        If mobjManager.AutoProcessArguments = False Then args = mobjManager.ProcessArguments(args)
        If args Is Nothing = False Then
            ' The /n or -n switch only suppresses printing; the rate is still returned below.
            If args(0).Trim.ToLower <> "/n" And args(0).Trim.ToLower <> "-n" Then Print("Actual FPS: " & mobjEngine.GetActualRenderFramesPerSecond.ToString)
        Else : Print("Actual FPS: " & mobjEngine.GetActualRenderFramesPerSecond.ToString)
        End If
        Return mobjEngine.GetActualRenderFramesPerSecond.ToString
    End Function

    ''' <summary>
    ''' Gets the average FPS that the engine is rendering at.
    ''' </summary>
    ''' <param name="args">/N For no log entry</param>
    ''' <returns>The FPS</returns>
    ''' <remarks></remarks>
    <CategoryAttribute("Engine"), _
    DescriptionAttribute("Gets the average FPS that the engine is rendering at.")> Public Function GetAverageFPS(ByVal args() As String) As String
        If mblnIsConnected = False Then Return Nothing

        If mobjManager.AutoProcessArguments = False Then args = mobjManager.ProcessArguments(args)
        If args Is Nothing = False Then
            ' Same rule as GetActualFPS: only the printing depends on the switch, not the returned
            ' average.
            If args(0).Trim.ToLower <> "/n" And args(0).Trim.ToLower <> "-n" Then Print("Average FPS: " & mobjEngine.GetAverageRenderFramesPerSecond.ToString)
        Else : Print("Average FPS: " & mobjEngine.GetAverageRenderFramesPerSecond.ToString)
        End If
        Return mobjEngine.GetAverageRenderFramesPerSecond.ToString
    End Function

    Public Overrides Sub OnConnect(ByVal Manager As CommandManager, ByVal ExtenderManager As CommandExtenderManager)
        MyBase.OnConnect(Manager, ExtenderManager)
        ' Commands are registered after the base connection step, each bound to the method of the
        ' same purpose.
        DoAddCommand("targetfps", New CommandCallback(AddressOf TargetFPS))
        DoAddCommand("actualfps", New CommandCallback(AddressOf GetActualFPS))
        DoAddCommand("averagefps", New CommandCallback(AddressOf GetAverageFPS))
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' The engine reference is dropped only after the base class has disposed.
        mobjEngine = Nothing
    End Sub
End Class
