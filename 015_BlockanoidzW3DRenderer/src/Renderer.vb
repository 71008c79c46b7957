' Wraps a Warp3D-hosting GameWindow as a Blockanoidz renderer. Initilize creates and shows the
' window at the configured screen size, adds three console colour settings, hands the window to
' the engine and sets up the scene, font and FPS counter. EndRender feeds the engine's system time
' to that counter, and FPS reads it back, so both need Initilize to have run first. Terminate
' removes the three settings while a flag is set that the BeforeRemove handler checks, so only
' Terminate can remove them. Closing the window stops the engine.
Option Explicit On
Option Strict On

Imports xCoreEngine
Imports MelleNor

Public Class Renderer
    Implements Blockanoidz.IRenderer
    Implements IDisposable

    ''' <summary>
    ''' Set at the end of Initilize and cleared by Terminate, so Initilize does nothing when called
    ''' twice in a row.
    ''' </summary>
    Private mblnIsInit As Boolean = False

    Protected Friend WithEvents mobjGameWin As GameWindow
    Protected Friend WithEvents mobjEngine As ZiderGameEngine

    ''' <summary>
    ''' True only while Terminate removes the three console settings. The BeforeRemove handler
    ''' cancels their removal at any other time.
    ''' </summary>
    Private mblnRemovingVaribles As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so the BeforeRemove event of the engine's AdditionalSettings collection
    ''' reaches the handler below.
    ''' </summary>
    Private WithEvents mobjVaribles As MelleNor.VaribleCollection

    Private mobjdefaultfont As Drawing.Font

    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If mobjGameWin IsNot Nothing Then mobjGameWin.Close()

                mobjGameWin = Nothing
                mobjEngine = Nothing
                mobjVaribles = Nothing
                If mobjdefaultfont IsNot Nothing Then mobjdefaultfont.Dispose()
                mobjdefaultfont = Nothing
            End If

        End If
        ' Set even when disposing is False, so a second Dispose call skips the cleanup.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


#Region "IRender Stuff"
    Public Sub BeginRender() Implements MelleNor.IRender.BeginRender
       
    End Sub

    Public Sub BeginRenderingConsole() Implements MelleNor.IRender.BeginRenderingConsole
        
    End Sub

    Public Sub BeginRenderingMenu() Implements MelleNor.IRender.BeginRenderingMenu
        
    End Sub

    Public Sub EndRender() Implements MelleNor.IRender.EndRender
        ' The counter is created in Initilize, so this call needs Initilize to have run first.
        mobjFPSCounter.Update(mobjEngine.GetSystemTime())
    End Sub

    Public Sub EndRenderingConsole() Implements MelleNor.IRender.EndRenderingConsole

    End Sub


    Public Sub EndRenderingMenu() Implements MelleNor.IRender.EndRenderingMenu

    End Sub

    Public Sub Initilize(ByVal Engine As MelleNor.ZiderGameEngine) Implements MelleNor.IRender.Initilize


        If mblnIsInit = True Then Exit Sub

        mobjEngine = Engine

        ' The window is created only once. A later Initilize after Terminate reuses it.
        If mobjGameWin Is Nothing Then
            mobjGameWin = New GameWindow
        End If

        Dim objGameSettings As GameSettings = Engine.GameSettings
        ' Keeping this reference is what connects the collection's BeforeRemove event to this
        ' renderer.
        mobjVaribles = objGameSettings.AdditionalSettings

        ' The console background is green with alpha 64 of 255, so it is mostly transparent.
        objGameSettings.AdditionalSettings.Add(My.Resources.ConsoleBackgroundColor, Drawing.Color.FromArgb(64, 0, 200, 0))
        objGameSettings.AdditionalSettings.Add(My.Resources.ConsoleBorderColor, Drawing.Color.Green)
        objGameSettings.AdditionalSettings.Add(My.Resources.ConsoleFontColor, Drawing.Color.White)

        With mobjGameWin
            .FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            .MaximizeBox = False
            .MinimizeBox = False
            .Size = New Drawing.Size(objGameSettings.ScreenWidth, objGameSettings.ScreenHeight)
            ' Grows the outer size by the border and title bar so the client area matches the
            ' settings. For 640x480 with 16x39 of chrome, ClientSize is first 624x441. The outer
            ' size then becomes 656x519, which leaves a 640x480 client area.
            .Size += (.Size - .ClientSize)
            .StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            .Text = objGameSettings.GameTitle
            .Show()
            .Focus()
        End With



        Engine.Control = mobjGameWin

        mobjGameWin.Warp3D1.DisplayDefaultScene()
        ' The scene is sized from the client area, which the previous step made equal to the
        ' configured screen size.
        mobjGameWin.Warp3D1.CreateScene(mobjGameWin.ClientSize.Width, mobjGameWin.ClientSize.Height)
        mobjGameWin.Warp3D1.SetBackgroundColor(Drawing.Color.Black.ToArgb)

        ' Any earlier font is disposed before it is replaced, so repeated Initilize calls do not
        ' leave fonts undisposed.
        If mobjdefaultfont IsNot Nothing Then mobjdefaultfont.Dispose()
        mobjdefaultfont = New Drawing.Font(My.Resources.DefaultRenderFont, 12, Drawing.FontStyle.Regular)

        ' Console line spacing is taken from the pixel height of the 12-point default font.
        mobjEngine.Console.LineHeight = mobjdefaultfont.Height
        ' Built with the engine's timer frequency, which matches the raw system time values that
        ' EndRender passes in.
        mobjFPSCounter = New lanlaFen.FPSCounter(mobjEngine.GetSystemTimeFrequency())

        mblnIsInit = True
    End Sub

    Public ReadOnly Property IsInitilized() As Boolean Implements MelleNor.IRender.IsInitilized
        Get
            Return mblnIsInit
        End Get
    End Property

    Public Sub RenderConsole() Implements MelleNor.IRender.RenderConsole

    End Sub

    Public Sub RenderMenu(ByVal Menu As MelleNor.Menu) Implements MelleNor.IRender.RenderMenu

    End Sub

    Public Sub RenderScene() Implements MelleNor.IRender.RenderScene


    End Sub

    Public Sub Terminate() Implements MelleNor.IRender.Terminate
        Dim objGameSettings As GameSettings = mobjEngine.GameSettings

        ' The flag stays set only around these three removals, so BeforeRemove lets them through.
        mblnRemovingVaribles = True

        objGameSettings.AdditionalSettings.Remove(My.Resources.ConsoleBackgroundColor)
        objGameSettings.AdditionalSettings.Remove(My.Resources.ConsoleBorderColor)
        objGameSettings.AdditionalSettings.Remove(My.Resources.ConsoleFontColor)

        mblnRemovingVaribles = False

        ' Clearing the engine and the init flag allows Initilize to run again later. The window
        ' and font are kept until Dispose.
        mobjEngine = Nothing
        mblnIsInit = False

    End Sub

#End Region

#Region "IRenderer Stuff"
    Private mobjFPSCounter As lanlaFen.FPSCounter

    Public ReadOnly Property Name() As String Implements Blockanoidz.IRenderer.Name
        Get
            Return My.Resources.RendererName
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements Blockanoidz.IRenderer.Description
        Get
            Return My.Resources.RendererDescription
        End Get
    End Property

    Public ReadOnly Property UniqueID() As String Implements Blockanoidz.IRenderer.UniqueID
        Get
            Return My.Resources.RendererID
        End Get
    End Property

    ''' <summary>
    ''' Frames per second, counted at the end of each frame.
    ''' </summary>
    Public ReadOnly Property FPS() As Integer Implements Blockanoidz.IRenderer.FPS
        Get
            ' Valid only after Initilize has created the counter.
            Return mobjFPSCounter.FPS
        End Get
    End Property
#End Region

#Region "Event Hooks"

    Private Sub mobjGameWin_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mobjGameWin.FormClosing
        ' mobjEngine is Nothing after Terminate or Dispose, so closing the window then stops
        ' nothing.
        If Not mobjEngine Is Nothing Then mobjEngine.StopRunning()
    End Sub


    Private Sub mobjVaribles_BeforeRemove(ByRef Cancel As Boolean, ByVal Name As String) Handles mobjVaribles.BeforeRemove
        Select Case Name
            Case My.Resources.ConsoleFontColor, My.Resources.ConsoleBorderColor, My.Resources.ConsoleBackgroundColor
                ' Other setting names fall through untouched. The three console keys are cancelled
                ' unless Terminate is removing them.
                Cancel = Not mblnRemovingVaribles
        End Select
    End Sub

#End Region

End Class
