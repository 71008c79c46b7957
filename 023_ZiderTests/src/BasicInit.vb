' Uses the same startup and teardown sequence as the console example but registers no console
' command sets. Run creates the engine and a window whose client area is 640x480, binds a
' DXRenderer to both, and on successful renderer initialisation adds only an input task and an
' idle task before running the engine. A failed initialisation shows a message and clears both
' fields, so Run skips the engine and its final DoCleanUp does nothing. The closing handler
' depends on the engine field, turning a user close into a halt while the engine exists.
Imports System.Windows.Forms
Imports MelleNor
Imports ZiderRendering
Public Class BasicInit
    Implements DXTTesterExt.IExample

    Private WithEvents mobjEngine As ZiderGameEngine
    Private WithEvents mobjForm As Form
    ''' <summary>
    ''' Releases the engine before the window. Because mobjEngine is cleared first, the closing
    ''' handler does not cancel the Close call below.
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
            ' Grows the outer size by the border and caption thickness so that ClientSize ends up
            ' exactly 640x480.
            .Size += .Size - .ClientSize
            .StartPosition = FormStartPosition.CenterScreen
            .Text = GetName() & " Example"
            .Show()
            .Focus()
        End With
        Dim objRenderer As New DXRenderer(mobjEngine, mobjForm)
        objRenderer.Control = mobjForm
        mobjEngine.Renderer = objRenderer
        Dim objArgs As New RenderInitilizeEventArgs(True)
        objRenderer.Initilize(objArgs)
        ' Initilize fills in Successfull, and the engine gets its tasks only when that is True.
        If Not objArgs.Successfull Then
            MsgBox("Faild to init renderer!", MsgBoxStyle.Exclamation)
            DoCleanUp()
        Else
            ' The input task receives both the window and the engine, and its last argument is
            ' False, unlike the True that BasicConsole passes.
            mobjEngine.AddTask(New GetSideScrollingInput(mobjForm, mobjEngine, False), IxdaTra.EngineTaskPriority.RealTime)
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
        Return "Basic Init"
    End Function

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()
        ' mobjEngine is Nothing at this point only if DoInit failed and already called DoCleanUp.
        If mobjEngine IsNot Nothing Then mobjEngine.Run()
        DoCleanUp()
    End Sub
    Private Sub mobjForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mobjForm.FormClosing
        ' Closing by the user while the engine exists is cancelled and turned into a halt request,
        ' so Run returns and its cleanup disposes the engine and the window.
        e.Cancel = e.CloseReason = CloseReason.UserClosing AndAlso mobjEngine IsNot Nothing
        If e.Cancel AndAlso mobjEngine IsNot Nothing Then mobjEngine.Halt(False)
    End Sub
End Class
