' Runs a 640x480 full-screen Direct3D display that shows one line of text until a click or key
' press. DoInit picks the first available 32- or 24-bit display format and builds a borderless
' form. It then starts graphics on that form, enables alpha blending, creates the default font and
' hooks the handlers that close the form. Run renders until the form is closed or the device is
' lost. DoCleanUp then sets a black viewport background and unhooks the handlers before the base
' cleanup.
Imports Microsoft.DirectX.Direct3D

Public Class D3DFullscreen
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()
        ' Without a 640x480 mode DoInit has shown its message and made no form.
        If mobjForm Is Nothing Then Exit Sub

        Do While mobjForm.Created
            'Test if device is lost (e.g. alt+tab).
            If DXTools.Graphics.GraphicsDeviceIsLost() = True Then
                Exit Do
            Else
                'Begin scene
                DXTools.Graphics.BeginScene()

                DXTools.DrawingHelpers.DrawText("Click or press any key to exit...", 50, 50)

                'End scene
                DXTools.Graphics.EndScene()
            End If

            Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' The background colour is set before the base cleanup runs.
        DXTools.Viewports.SetViewportBackgroundColor(Color.Black)

        'Remove event handlers
        RemoveHandler mobjForm.Click, AddressOf Form_Click
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        Dim displayformat As Microsoft.DirectX.Direct3D.Format
        ' Formats are tried in the order X8R8G8B8, A8R8G8B8, R8G8B8, and the first one reported
        ' available at 640x480 is used.
        If DXTools.GeneralHelpers.ModeAvailible(0, 640, 480, Microsoft.DirectX.Direct3D.Format.X8R8G8B8) = True Then
            displayformat = Microsoft.DirectX.Direct3D.Format.X8R8G8B8
        ElseIf DXTools.GeneralHelpers.ModeAvailible(0, 640, 480, Microsoft.DirectX.Direct3D.Format.A8R8G8B8) = True Then
            displayformat = Microsoft.DirectX.Direct3D.Format.A8R8G8B8
        ElseIf DXTools.GeneralHelpers.ModeAvailible(0, 640, 480, Microsoft.DirectX.Direct3D.Format.R8G8B8) = True Then
            displayformat = Microsoft.DirectX.Direct3D.Format.R8G8B8
        Else
            MsgBox("Error: A 640x480 diaplay format does not appear to be availible.")
            MyBase.DoCleanUp()
            Exit Sub
        End If

        ' The form is built here instead of by the base DoInit, so it can be borderless and sized
        ' to the display mode before graphics start.
        mobjForm = New Form
        With mobjForm
            .FormBorderStyle = Windows.Forms.FormBorderStyle.None
            .MaximizeBox = False
            .MinimizeBox = False
            .StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            .Text = "D3D Fullscreen Example"
            .Show()
            ' Size and location are set after Show, so they override the centred start position.
            .Size = New Size(640, 480)
            .Location = New Point(0, 0)
            .Focus()
        End With
        DXTools.Graphics.InitGraphics("Main", mobjForm, False, 640, 480, displayformat)
        'Set blending states.
        With DXTools.Graphics.GetCurrentD3DDevice
            ' Blended output is source times alpha plus destination times one minus alpha; for
            ' example, text with alpha 0.25 leaves 75% of the background colour showing.
            .RenderState.AlphaBlendEnable = True
            .RenderState.SourceBlend = Blend.SourceAlpha
            .RenderState.DestinationBlend = Blend.InvSourceAlpha
        End With
        ' The base DoInit is not called in this file, so the blend states and the font are set up
        ' directly here.
        DXTools.Fonts.CreateFont("Default", New System.Drawing.Font(FontFamily.GenericSansSerif, 12), True, Nothing)

        'Add event handlers
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub


    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates a basic D3D fullscreen app."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType(), "D3DFullScreen.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "D3D Fullscreen"
    End Function
End Class
