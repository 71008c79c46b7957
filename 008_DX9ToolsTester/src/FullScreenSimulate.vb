' Imitates full screen on two monitors by stretching a borderless window over each screen and
' giving each window its own Direct3D device, "Main" and "Main2". Run requires at least two
' adapters. Each loop pass then draws one scene on each device in turn, switching the current
' device before each one begins. The loop stops when either device is lost or the base form
' closes. A click or key on either window closes the base form, and DoCleanUp then closes and
' disposes the second window.
Imports System.Windows.Forms
Imports DXTTesterExt
Imports DXTools
Imports Microsoft.DirectX.Direct3D

Public Class FullScreenSimulate
    Inherits BaseExample
    Implements IExample

    Private mobjForm2 As Form

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        ' This is checked before DoInit, so with one adapter nothing is created and there is
        ' nothing to clean up.
        If Manager.Adapters.Count < 2 Then
            MsgBox("There is not enough connected monitors for multi fullscreen!", MsgBoxStyle.Information)
            Exit Sub
        End If

        DoInit()

        'Main loop
        While mobjForm.Created = True

            If Graphics.GraphicsDeviceIsLost("Main") = True Then Exit While
            If Graphics.GraphicsDeviceIsLost("Main2") = True Then Exit While

            'Begin the scene
            Graphics.SetCurrentDevice("Main")
            DXTools.Viewports.SetViewportBackgroundColor(Color.DarkGray)
            Graphics.BeginScene(True, False)
            ' Each device draws with its own font, which DoInit created for it.
            DrawingHelpers.DrawText("Default", "Click or press any key to exit...", 50, 50)
            Graphics.EndScene(True)

            Graphics.SetCurrentDevice("Main2")
            DXTools.Viewports.SetViewportBackgroundColor(Color.DarkBlue)
            Graphics.BeginScene(True, False)
            DrawingHelpers.DrawText("Default2", "Click or press any key to exit...", 50, 50)
            Graphics.EndScene(True)

            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' This colour reset acts on the device made current last in the loop, which is Main2.
        DXTools.Viewports.SetViewportBackgroundColor(Color.Black)
        RemoveHandler mobjForm.Click, AddressOf Form_Click
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        RemoveHandler mobjForm2.Click, AddressOf Form_Click
        RemoveHandler mobjForm2.KeyDown, AddressOf Form_KeyDown

        ' The second window was created by this class, so it is closed and disposed here, before
        ' the base clean-up.
        mobjForm2.Close()
        mobjForm2.Dispose()
        mobjForm2 = Nothing

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        ' The base form is always created windowed, whatever was passed in; full screen is only
        ' imitated by resizing it.
        MyBase.DoInit(True)
        ' The base form, which device "Main" draws into, is made borderless and screen-sized.
        With mobjForm
            .FormBorderStyle = Windows.Forms.FormBorderStyle.None
            .MaximizeBox = False
            .MinimizeBox = False
            .ControlBox = False
            .ShowInTaskbar = False
            .Show()

            ' Screen.Bounds covers the whole screen, taskbar area included, unlike WorkingArea.
            .Bounds = Screen.PrimaryScreen.Bounds
            .BringToFront()
            .Focus()
        End With
        mobjForm2 = New Form
        With mobjForm2
            .FormBorderStyle = Windows.Forms.FormBorderStyle.None
            .MaximizeBox = False
            .MinimizeBox = False
            .ControlBox = False
            .ShowInTaskbar = False
            .Show()

            ' When the first screen is primary, the second form goes to the second screen;
            ' otherwise it takes the first, which is then not the primary screen.
            If Screen.AllScreens(0).Primary Then
                .Bounds = Screen.AllScreens(1).Bounds
            Else
                .Bounds = Screen.AllScreens(0).Bounds
            End If
            .BringToFront()
            .Focus()
        End With

        ' Render states belong to each device, so the standard source-alpha blend is set on both.
        With DXTools.Graphics.ReturnD3DDevice("Main")
            .RenderState.AlphaBlendEnable = True
            .RenderState.SourceBlend = Blend.SourceAlpha
            .RenderState.DestinationBlend = Blend.InvSourceAlpha
        End With
        ' Main2 is created on the second form once that form has its bounds, and is the device the
        ' second font and scene use.
        DXTools.Graphics.InitGraphics("Main2", mobjForm2, True, 640, 480, Format.X8R8G8B8, DepthFormat.D16, 1, False)
        With DXTools.Graphics.ReturnD3DDevice("Main2")
            .RenderState.AlphaBlendEnable = True
            .RenderState.SourceBlend = Blend.SourceAlpha
            .RenderState.DestinationBlend = Blend.InvSourceAlpha
        End With

        DXTools.Fonts.CreateFont("Default", New System.Drawing.Font(FontFamily.GenericSansSerif, 12), True)
        DXTools.Fonts.CreateFont("Main2", "Default2", New System.Drawing.Font(FontFamily.GenericSansSerif, 12), True)

        ' Both forms send clicks and keys to the same handlers, which close only the base form.
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        AddHandler mobjForm2.Click, AddressOf Form_Click
        AddHandler mobjForm2.KeyDown, AddressOf Form_KeyDown
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates a basic (simulated) full screen app."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "D3DFullScreen.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Full Screen Simulate"
    End Function
End Class
