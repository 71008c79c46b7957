' Runs one example session with a console. Run builds an engine and a window whose client area is
' 640x480, then attaches a DXRenderer to both. If the renderer reports success, it registers three
' console command sets plus an input task and an idle task, then hands control to the engine's Run
' loop. DoCleanUp follows in both the success and failure paths. The closing handler reads the
' engine field to decide whether a user close becomes a halt, so the order of steps in DoCleanUp
' matters.
Imports System.Windows.Forms
Imports MelleNor
Imports ZiderRendering
Public Class BasicConsole
    Implements DXTTesterExt.IExample

    Private WithEvents mobjEngine As ZiderGameEngine
    Private WithEvents mobjForm As Form
    ''' <summary>
    ''' Disposes the engine, then hides and closes the window, clearing each field, and every step
    ''' checks for Nothing, so a second call does nothing. The engine field is cleared before Close,
    ''' so the closing handler sees Nothing and lets the close through.
    ''' </summary>
    Protected Overridable Sub DoCleanUp()
        If mobjEngine IsNot Nothing Then
            mobjEngine.Dispose()
            mobjEngine = Nothing
        End If
        If mobjForm IsNot Nothing Then
            mobjForm.Hide()
            mobjForm.Close()
            mobjForm = Nothing
        End If
    End Sub
    Protected Overridable Sub DoInit()
        mobjEngine = New ZiderGameEngine
        mobjForm = New Form
        With mobjForm
            .FormBorderStyle = FormBorderStyle.FixedDialog
            .MaximizeBox = False
            .MinimizeBox = False
            .Size = New Drawing.Size(640, 480)
            ' ClientSize excludes the border and caption, so adding the difference makes the
            ' client area itself 640x480. For example, if the client area came out as 624x442, the
            ' outer size grows by 16x38 to 656x518.
            .Size += .Size - .ClientSize
            .StartPosition = FormStartPosition.CenterScreen
            .Text = GetName() & " Example"
            .Show()
            .Focus()
        End With
        Dim objRenderer As New DXRenderer(mobjEngine, mobjForm)
        mobjEngine.Renderer = objRenderer
        mobjEngine.RenderFramesPerSecond = 30
        Dim objArgs As New RenderInitilizeEventArgs(True)
        objRenderer.Initilize(objArgs)
        ' On failure DoCleanUp sets mobjEngine to Nothing, which is what makes Run skip the engine
        ' loop.
        If Not objArgs.Successfull Then
            MsgBox("Faild to init renderer!", MsgBoxStyle.Exclamation)
            DoCleanUp()
        Else
            mobjEngine.ConsoleExtentionsManager.Add(New xGameConsole.GenericCommands.GenericCommands(mobjEngine.Console), True)
            mobjEngine.ConsoleExtentionsManager.Add(New EngineCommands(mobjEngine), True)
            mobjEngine.ConsoleExtentionsManager.Add(New GeneralCommands(mobjEngine), True)
            ' The last argument is True here, where BasicInit passes False for the same task.
            mobjEngine.AddTask(New GetSideScrollingInput(mobjForm, mobjEngine, True), IxdaTra.EngineTaskPriority.RealTime)
            mobjEngine.AddTask(New IdleTask(), IxdaTra.EngineTaskPriority.RealTime)
        End If
    End Sub
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return ""
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Basic Console"
    End Function

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()
        ' The engine field is Nothing here only when DoInit failed and has already cleaned up, so
        ' the DoCleanUp that follows has nothing left to release.
        If mobjEngine IsNot Nothing Then mobjEngine.Run()
        DoCleanUp()
    End Sub
    Private Sub mobjForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mobjForm.FormClosing
        ' Closing by the user while the engine exists is cancelled and turned into a halt request, so Run returns and
        ' its cleanup disposes the engine and the window.
        e.Cancel = e.CloseReason = CloseReason.UserClosing AndAlso mobjEngine IsNot Nothing
        If e.Cancel Then mobjEngine.Halt(False)
    End Sub
End Class
