Imports System.Drawing
Imports DXTools

''' <summary>
''' The game's renderer. It creates the DXTools graphics device on the game form; each frame it
''' clears the screen, draws the console and presents.
''' </summary>
Public Class DXRenderer
    Implements IxdaTra.IRenderer
    Implements IDisposable

    Private Const mstrGraphics As String = "PrireVel"
    Private Const mstrFont As String = "PrireVel.Console"

    Private mobjGame As PrireVel
    Private WithEvents mobjForm As System.Windows.Forms.Form
    Private mblnIsInitilized As Boolean = False

    Public Sub New(ByVal Game As PrireVel)
        mobjGame = Game
    End Sub

    Public ReadOnly Property IsInitilized() As Boolean
        Get
            Return mblnIsInitilized
        End Get
    End Property

    ''' <summary>
    ''' Creates the device on the game form and hands the console its drawing method.
    ''' </summary>
    Public Sub Initilize()
        mobjForm = mobjGame.GameForm
        If Not DXTools.Graphics.InitGraphics(mstrGraphics, mobjForm, True, 640, 480) Then Exit Sub
        DXTools.Graphics.SetCurrentDevice(mstrGraphics)

        Dim objFont As New System.Drawing.Font(FontFamily.GenericMonospace, 10)
        Fonts.CreateFont(mstrFont, objFont)
        mobjGame.Console.LineHeight = objFont.Height + 2
        mobjGame.Console.RenderConsoleMethod = AddressOf DoRenderConsole

        mblnIsInitilized = True
    End Sub

    Public Sub Render(ByVal sender As Object, ByVal e As System.EventArgs) Implements IxdaTra.IRenderer.Render
        ' The engine loop holds the UI thread, so the window's messages (and the keys) are let
        ' through here, once a frame.
        System.Windows.Forms.Application.DoEvents()
        If Not mblnIsInitilized Then Exit Sub

        If DXTools.Graphics.BeginScene(mstrGraphics) Then
            mobjGame.Console.Render()
            DXTools.Graphics.EndScene(mstrGraphics)
        End If
    End Sub

    ''' <summary>
    ''' Draws the open part of the console: the entry line at its bottom with a blinking cursor,
    ''' and the printed lines above it, newest first.
    ''' </summary>
    Private Sub DoRenderConsole()
        Static lngToggleCounterPrevious As Long
        Static blnCursorVisible As Boolean
        Dim lngTime As Long = mobjGame.Timer.GetTimeInfo(lanlaFen.TimeInformation.SystemTime)
        If lngTime > lngToggleCounterPrevious + mobjGame.Timer.GetTimeInfo(lanlaFen.TimeInformation.Frequency) \ 2 Then
            blnCursorVisible = Not blnCursorVisible
            lngToggleCounterPrevious = lngTime
        End If

        Dim objConsole As xGameConsole.Console = mobjGame.Console
        Dim objSize As Size = mobjForm.ClientSize
        Dim sngYConsole As Single = objSize.Height * (objConsole.CurrentConsolePercentage / 100)
        Dim rctTotalBox As New RectangleF(0F, 0F, objSize.Width - 1, sngYConsole - 1)

        DrawingHelpers.FillRectangle(rctTotalBox, Color.FromArgb(64, 0, 200, 0))
        DrawingHelpers.BeginLineDrawing()
        DrawingHelpers.DrawRectangle(rctTotalBox, Color.Green)
        DrawingHelpers.DrawLine(rctTotalBox.Left, rctTotalBox.Bottom - objConsole.LineHeight, rctTotalBox.Width, rctTotalBox.Bottom - objConsole.LineHeight, Color.Green)
        DrawingHelpers.EndLineDrawing()

        Dim intCurrentY As Integer = CType(sngYConsole - objConsole.LineHeight, Integer)
        If blnCursorVisible Then
            DrawingHelpers.DrawText(mstrFont, objConsole.Entryline & "_", 2, intCurrentY, Color.White)
        Else
            DrawingHelpers.DrawText(mstrFont, objConsole.Entryline, 2, intCurrentY, Color.White)
        End If

        intCurrentY -= objConsole.LineHeight
        For Each strLine As String In objConsole.Entries
            If intCurrentY <= -objConsole.LineHeight Then Exit For
            DrawingHelpers.DrawText(mstrFont, strLine, 2, intCurrentY, Color.White)
            intCurrentY -= objConsole.LineHeight
        Next
    End Sub

    ''' <summary>
    ''' Closing the game window ends the game as Escape does; the game closes the window itself
    ''' once the engine has stopped.
    ''' </summary>
    Private Sub mobjForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mobjForm.FormClosing
        If mobjGame IsNot Nothing AndAlso mobjGame.IsRunning Then
            e.Cancel = True
            mobjGame.Halt(False)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mblnIsInitilized Then
            mobjGame.Console.RenderConsoleMethod = Nothing
            Fonts.RemoveFont(mstrFont, True)
            DXTools.Graphics.ShutdownGraphics(mstrGraphics, True)
            mblnIsInitilized = False
        End If
        mobjForm = Nothing
        mobjGame = Nothing
    End Sub
End Class
