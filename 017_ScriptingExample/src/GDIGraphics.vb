' Registers script commands that open a borderless 640x480 window, draw into an off-screen bitmap
' and copy that bitmap to the window on flip. initgraphics must run before clear, drawline or
' flip, because those commands use the objects it creates. shutdowngraphics, OnDisconnect and
' Dispose all release those objects through one cleanup routine. Keys pressed in the window are
' stored and read back by lastkey.
Imports xGameConsole.GenericCommands
Imports xGameConsole

Public Class GDIGraphics
    Inherits BaseCommands

    Private WithEvents mobjForm As Windows.Forms.Form
    Private mobjBackBuffer As Bitmap
    Private mobjGraphics As Graphics
    Private mobjFrmGraphics As Graphics
    ''' <summary>
    ''' Holds only the most recent key, and stays None until a key goes down in the graphics window.
    ''' </summary>
    Private mintLasyKeyPressed As Windows.Forms.Keys = Windows.Forms.Keys.None

    Private Function InitGraphics(ByVal Args() As String) As String
        Args = mobjManager.ProcessArguments(Args)

        ' Releases any window and buffers from an earlier call, so a second initgraphics replaces
        ' the old window instead of leaving it open.
        DoCleanUp()

        mobjForm = New Windows.Forms.Form()

        With mobjForm
            .FormBorderStyle = Windows.Forms.FormBorderStyle.None
            .ControlBox = False

            .MinimizeBox = False
            .MaximizeBox = False

            .Text = ""
            .ShowInTaskbar = True
            .Size = New Size(640, 480)
            .StartPosition = FormStartPosition.CenterScreen

            .Show()
            .Focus()
        End With

        'Create the graphics layers
        mobjBackBuffer = New Bitmap(640, 480, Imaging.PixelFormat.Format32bppArgb)
        ' Drawing goes to the bitmap through mobjGraphics, and nothing appears until flip copies
        ' it to the window surface from CreateGraphics.
        mobjGraphics = Graphics.FromImage(mobjBackBuffer)
        mobjFrmGraphics = mobjForm.CreateGraphics()

        Return Nothing
    End Function

    Private Function ShutdownGraphics(ByVal Args() As String) As String
        Args = mobjManager.ProcessArguments(Args)

        'The user can call this if they want to remove the user GUI
        DoCleanUp()

        Return Nothing
    End Function

    Private Function Flip(ByVal Args() As String) As String
        Args = mobjManager.ProcessArguments(Args)

        ' Copies the whole buffer to the window's top-left corner in one call, so half-finished
        ' drawing is not seen between flips.
        mobjFrmGraphics.DrawImage(mobjBackBuffer, 0, 0)

        Return Nothing
    End Function

    Private Function LastKey(ByVal Args() As String) As String
        Return mintLasyKeyPressed.ToString()
    End Function

    Private Function GetUserInput(ByVal Args() As String) As String
        ' The Static flag survives between calls and alternates them. The first call registers
        ' this same function as the answer callback and returns Nothing. The next call resets the
        ' flag and returns the stored response.
        Static boolHasAsked As Boolean = False

        If Not boolHasAsked Then
            mobjConsoleReference.AskQuestion("What is your name? ->", AddressOf GetUserInput)

            boolHasAsked = True
        Else
            boolHasAsked = False
            Return mobjConsoleReference.LastResponceToQuestion
        End If

        Return Nothing
    End Function

    Private Function DoEvents(ByVal Args() As String) As String
        ' Pumps pending window messages so the form can repaint and its KeyDown handler can update
        ' the last key while a script loops.
        Windows.Forms.Application.DoEvents()

        Return Nothing
    End Function

    Private Function DoClear(ByVal Args() As String) As String
        Args = mobjManager.ProcessArguments(Args)

        mobjGraphics.Clear(Color.Black)

        Return Nothing
    End Function

    Private Function DrawLine(ByVal Args() As String) As String
        Args = mobjManager.ProcessArguments(Args)

        ' Expects four arguments, x1 y1 x2 y2, each passed through CInt. For example, "drawline 0
        ' 0 639 479" draws a diagonal across the buffer.
        mobjGraphics.DrawLine(Pens.Red, CInt(Args(0)), CInt(Args(1)), CInt(Args(2)), CInt(Args(3)))

        Return Nothing
    End Function

    Public Overrides Sub OnConnect(ByVal Manager As xGameConsole.CommandManager, ByVal ExtenderManager As xGameConsole.CommandExtenderManager)
        MyBase.OnConnect(Manager, ExtenderManager)

        ' If the base class kept no manager, no commands are registered.
        If mobjManager Is Nothing Then
            Return
        End If

        Me.DoAddCommand("initgraphics", AddressOf InitGraphics)
        Me.DoAddCommand("shutdowngraphics", AddressOf ShutdownGraphics)
        Me.DoAddCommand("flip", AddressOf Flip)
        Me.DoAddCommand("lastkey", AddressOf LastKey)
        Me.DoAddCommand("drawline", AddressOf DrawLine)
        Me.DoAddCommand("clear", AddressOf DoClear)

        'Want to take user input other that the console input of xGameConsole?
        Me.DoAddCommand("doevents", AddressOf DoEvents)
        Me.DoAddCommand("getuserinput", AddressOf GetUserInput)
    End Sub

    Public Overrides Sub OnDisconnect()
        MyBase.OnDisconnect()

        'This is here so if GDIGraphics has to be disconnected from Manager
        'the DoCleanUp will be called
        DoCleanUp()
    End Sub

    ''' <summary>
    ''' Releases window graphics, buffer graphics, bitmap and then form. Each field is set to
    ''' Nothing, so a repeat call does nothing.
    ''' </summary>
    Private Sub DoCleanUp()
        If Not mobjFrmGraphics Is Nothing Then
            mobjFrmGraphics.Dispose()
        End If
        mobjFrmGraphics = Nothing

        If Not mobjGraphics Is Nothing Then
            mobjGraphics.Dispose()
        End If
        mobjGraphics = Nothing

        If Not mobjBackBuffer Is Nothing Then
            mobjBackBuffer.Dispose()
        End If
        mobjBackBuffer = Nothing

        If Not mobjForm Is Nothing Then
            mobjForm.Dispose()
        End If
        mobjForm = Nothing
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

        DoCleanUp()
    End Sub

    Private Sub mobjForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjForm.KeyDown
        mintLasyKeyPressed = e.KeyCode
    End Sub
End Class
