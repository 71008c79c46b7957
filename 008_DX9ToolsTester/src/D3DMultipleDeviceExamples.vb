' Two examples for the tester harness, each driven by its Run method. The first class opens a
' borderless form on each adapter's screen. It creates one device on adapter 0 and a swap chain
' that presents into a later form. Each frame it draws twice, once into the device's back buffer
' and once into the swap chain's, with a lighter gray each time. The second class loads a gear
' mesh, a texture and two effect files, then draws the mesh through both effects every frame. In
' both classes DoInit must succeed before the loop runs, a click or key press ends the loop, and
' DoCleanUp releases what DoInit made.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports DXTTesterExt
Imports DXTools
Imports Microsoft.DirectX
Imports D3D = Microsoft.DirectX.Direct3D
Imports System.Threading

Public Class MultiD3DFullscreen

    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Holds one form per adapter; the same index is used for the adapter and for
    ''' Screen.AllScreens.
    ''' </summary>
    Private mobjAdditionalForms As Form()

    ''' <summary>
    ''' Polled by the Run loop and cleared by the Click and KeyDown handlers.
    ''' </summary>
    Private mblnRunning As Boolean = False
    ''' <summary>
    ''' Becomes True only after DoInit finishes every adapter; Run returns at once while it is
    ''' False.
    ''' </summary>
    Private mblnInit As Boolean = False

    ''' <summary>
    ''' Built on the adapter 0 device for a later form's window; each further form replaces it, so
    ''' only the last one is kept.
    ''' </summary>
    Private sc As D3D.SwapChain

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub Run() Implements DXTTesterExt.IExample.Run

        If D3D.Manager.Adapters.Count < 2 Then
            MsgBox("There is not enough connected monitors for multi fullscreen!", MsgBoxStyle.Information)
            Return 'Does not have enough monitors to run.
        End If

        ' This override does not call MyBase.DoInit; it creates the device itself through
        ' Graphics.InitGraphics.
        DoInit()
        If Not mblnInit Then Return


        Dim strDevices As String() = Nothing
        Graphics.GetDeviceNames(strDevices)

        mblnRunning = True

        ' Integer division keeps two steps within 0..255: with 2 devices, 255\2=127, then \2=63,
        ' giving shades 63 and 126.
        Dim intStep As Integer = ((255 \ Graphics.GetNumberOfDevices) \ 2)
        Do While mblnRunning
            ' Reset each frame, so pass 0 gets one step of gray and pass 1 gets two.
            Dim intBackColor As Integer = 0

            'Change background color on each monitor
            For x As Integer = 0 To 1

                ' Exit Do leaves the whole render loop and goes straight to cleanup, so a lost
                ' device stops drawing before the next pass.
                If Not mblnRunning OrElse Graphics.GraphicsDeviceIsLost() Then Exit Do

                intBackColor += intStep
                DXTools.Viewports.SetViewportBackgroundColor(Color.FromArgb(255, intBackColor, intBackColor, intBackColor))

                ' Both passes use this one device; only the render target changes between them.
                Dim objD3DDev As D3D.Device = Graphics.GetCurrentD3DDevice

                ' The render target stays set from the previous pass, so pass 0 must set the
                ' device's own back buffer again. The Using block releases only this local surface
                ' reference.
                If x <> 0 Then
                    Using srf As D3D.Surface = sc.GetBackBuffer(0, D3D.BackBufferType.Mono)
                        objD3DDev.SetRenderTarget(0, srf)
                    End Using
                Else
                    Using srf As D3D.Surface = objD3DDev.GetBackBuffer(0, 0, D3D.BackBufferType.Mono)
                        objD3DDev.SetRenderTarget(0, srf)
                    End Using
                End If

                ' The clear uses the background color that was just set.
                Graphics.BeginScene(DoClear:=True)

                ' The font was made for device "Main0" as "DefaultMain0"; the swap chain pass draws
                ' with the same device.
                DrawingHelpers.DrawText(Name:="DefaultMain0", Text:="Click or press any key to exit...", X:=50, Y:=50)

                ' Only the swap-chain pass calls Present itself, and EndScene gets a different
                ' flag on each pass.
                If x <> 0 Then
                    Graphics.EndScene(False)
                    sc.Present()
                Else
                    Graphics.EndScene(True)
                End If

            Next
            ' Pumps window messages so the Click and KeyDown handlers can run and clear
            ' mblnRunning.
            Application.DoEvents()
        Loop

        ' Needed because leaving through a lost device skips the handlers that clear the flag.
        mblnRunning = False
        DoCleanUp()

    End Sub

    Protected Overrides Sub DoCleanUp()

        ' Entries can be Nothing when DoInit fails partway, because forms are created one adapter
        ' at a time.
        For intThisForm As Integer = 0 To mobjAdditionalForms.Length - 1
            If mobjAdditionalForms(intThisForm) IsNot Nothing Then
                RemoveHandler mobjAdditionalForms(intThisForm).Click, AddressOf Form_Click
                RemoveHandler mobjAdditionalForms(intThisForm).KeyDown, AddressOf Form_KeyDown
                mobjAdditionalForms(intThisForm).Dispose()
            End If
        Next

        mobjAdditionalForms = Nothing

        If sc IsNot Nothing Then sc.Dispose()
        sc = Nothing

        ' Base cleanup runs after the forms and the swap chain are released.
        MyBase.DoCleanUp()

    End Sub

    Protected Overrides Sub DoInit(Optional Windowed As Boolean = True, Optional Software As Boolean = False, Optional Depth As D3D.DepthFormat = D3D.DepthFormat.D16)

        ' One slot per adapter, since VB array bounds are inclusive.
        mobjAdditionalForms = New Form(D3D.Manager.Adapters.Count - 1) {}

        For intForm As Integer = 0 To mobjAdditionalForms.Length - 1

            Dim f As D3D.Format
            ' Tries 640x480 in R8G8B8, then X8R8G8B8, then A8R8G8B8 on this adapter.
            If GeneralHelpers.ModeAvailible(intForm, 640, 480, D3D.Format.R8G8B8) Then
                f = D3D.Format.R8G8B8
            ElseIf GeneralHelpers.ModeAvailible(intForm, 640, 480, D3D.Format.X8R8G8B8) Then
                f = D3D.Format.X8R8G8B8
            ElseIf GeneralHelpers.ModeAvailible(intForm, 640, 480, D3D.Format.A8R8G8B8) Then
                f = D3D.Format.A8R8G8B8
            Else
                ' Cleans up first, then reports, and leaves mblnInit False so that Run exits.
                DoCleanUp()
                MsgBox("Error: A 640x480 diaplay format does not appear to be availible.")
                mblnInit = False
                Return
            End If

            mobjAdditionalForms(intForm) = New Form

            With mobjAdditionalForms(intForm)

                .FormBorderStyle = FormBorderStyle.None
                .MaximizeBox = False
                .MinimizeBox = False

                .Bounds() = Screen.AllScreens(intForm).Bounds

                .Text = "FS - " & intForm.ToString

                .Show()
                .Focus()

            End With

            ' Cloning the main device's present parameters and changing only the window handle
            ' gives the swap chain the same back-buffer size and format, presented into this form.
            If intForm <> 0 Then

                Dim d As D3D.Device = Graphics.GetCurrentD3DDevice
                Dim pp As D3D.PresentParameters = CType(d.PresentationParameters.Clone(), D3D.PresentParameters)
                pp.DeviceWindowHandle = mobjAdditionalForms(intForm).Handle

                sc = New D3D.SwapChain(d, pp)
            Else

                ' For adapter 0 this gives "Main0", and the font below becomes "DefaultMain0", the
                ' name DrawText uses in Run.
                Dim strDevName As String = "Main" & intForm.ToString()
                If Not Graphics.InitGraphics(strDevName, mobjAdditionalForms(intForm), Windowed, 640, 480, f, , intForm, False) Then
                    DoCleanUp()
                    MsgBox("Could not create device for """ & D3D.Manager.Adapters(intForm).Information.Description & """.")
                    mblnInit = False
                    Return
                End If

                With Graphics.GetCurrentD3DDevice

                    ' Source-alpha blending, presumably for the text drawn in Run.
                    .RenderState.AlphaBlendEnable = True
                    .RenderState.SourceBlend = D3D.Blend.SourceAlpha
                    .RenderState.DestinationBlend = D3D.Blend.InvSourceAlpha

                End With

                Fonts.CreateFont(strDevName, "Default" & strDevName, New System.Drawing.Font(family:=FontFamily.GenericSansSerif, emSize:=12), MakeCurrent:=True)

            End If

            ' Handlers are attached only once this form's set-up has succeeded.
            AddHandler mobjAdditionalForms(intForm).Click, AddressOf Form_Click
            AddHandler mobjAdditionalForms(intForm).KeyDown, AddressOf Form_KeyDown

        Next

        DXTools.Viewports.SetViewportBackgroundColor(Color.DarkGray)

        mblnInit = True

    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
        mblnRunning = False
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        mblnRunning = False
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates a basic D3D multi fullscreen app."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "D3DFullScreen.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "D3D Multi Fullscreen"
    End Function

End Class

Public Class MultiEffect

    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Both effects are compiled on the same device and use technique "TransformTexture".
    ''' </summary>
    Private FX1 As D3D.Effect
    Private FX2 As D3D.Effect

    Public Sub Run() Implements DXTTesterExt.IExample.Run

        ' Checked before DoInit, so no device is created on unsupported hardware.
        If Not DXTools.General.CheckForShaderSupport(D3D.DeviceType.Hardware, 1) Then
            MsgBox("This demo requires hardware support for 1.1 or later shaders.")
            Return
        End If 'Check if computer supports enough shaders.

        DoInit()

        Dim objDev As D3D.Device = Graphics.GetCurrentD3DDevice()

        ' Taken once from the client size at start and not updated if the form is resized.
        Dim sngAspectRatio As Single = CSng((mobjForm.ClientSize.Width / mobjForm.ClientSize.Height))
        'Set projection matrix.
        Dim matProj As Matrix = Matrix.PerspectiveFovLH(CSng((Math.PI / 4)), sngAspectRatio, 1, 10000)

        'Set view matrix.
        Dim vecUp As New Vector3(0, 1, 0)
        ' The camera sits 500 units back along -Z and looks at the origin.
        Dim vecCamPos As New Vector3(0, 0, -500)
        Dim vecView As New Vector3(0, 0, 0)
        Dim matView As Matrix = Matrix.LookAtLH(vecCamPos, vecView, vecUp)

        ' Starts at 0, so the first frame always advances sngMoveTime.
        Dim dtLastTimerTick As Long
        Dim sngVertexShaderTimeCTR As Single = 0
        Dim sngMoveTime As Single = 0

        Do While mobjForm.Created
            Graphics.BeginScene()

            ' Advances once per frame, so its rate depends on frame rate, unlike sngMoveTime.
            sngVertexShaderTimeCTR += 0.001F

            ' 10 ms is 100,000 ticks, which caps the rotation at 100 steps (1.0 radian of yaw) per
            ' second.
            If Now.Ticks > dtLastTimerTick + TimeSpan.FromMilliseconds(10).Ticks Then
                'At most, one time every 10 ms.
                sngMoveTime += 0.01F
                dtLastTimerTick = Now.Ticks
            End If

            Dim matTemp As Matrix

            matTemp = Matrix.Identity
            ' Yaw grows without bound, while the pitch Sin(t)/2 swings between -0.5 and 0.5
            ' radians.
            matTemp.Multiply(Matrix.RotationYawPitchRoll(sngMoveTime, CSng(Math.Sin(sngMoveTime) / 2), 0))
            matTemp.Multiply(Matrix.Translation(0, 0, 0))

            ' Multiplied in world, view, projection order, matching the row-vector matrices used
            ' by Microsoft.DirectX.
            Dim matWorldViewProj As Matrix = Matrix.Identity
            matWorldViewProj.Multiply(matTemp)
            matWorldViewProj.Multiply(matView)
            matWorldViewProj.Multiply(matProj)

            ' These parameter names must exist in the loaded .fx files, or SetValue fails.
            FX1.SetValue("WorldViewProj", matWorldViewProj)
            FX1.SetValue("TheTime", sngVertexShaderTimeCTR)
            Dim intPasses As Integer

            ' Begin returns the technique's pass count, and each pass draws the mesh once.
            intPasses = FX1.Begin(D3D.FX.None)
            For intPass As Integer = 0 To intPasses - 1
                FX1.BeginPass(intPass)
                DrawingHelpers.DrawMesh("Sky")
                FX1.EndPass()
            Next
            FX1.End()

            ' The same mesh is drawn again with FX2 on top of the FX1 result in the same scene.
            FX2.SetValue("WorldViewProj", matWorldViewProj)
            FX2.SetValue("TheTime", sngVertexShaderTimeCTR)

            intPasses = FX2.Begin(D3D.FX.None)
            For intPass As Integer = 0 To intPasses - 1
                FX2.BeginPass(intPass)
                DrawingHelpers.DrawMesh("Sky")
                FX2.EndPass()
            Next
            FX2.End()


            Graphics.EndScene()
            Application.DoEvents()
        Loop

        ' Reached once the form is closed, which ends the loop that polls mobjForm.Created.
        DoCleanUp()

    End Sub

    Protected Overrides Sub DoCleanUp()

        If FX1 IsNot Nothing Then FX1.Dispose()
        FX1 = Nothing
        If FX2 IsNot Nothing Then FX2.Dispose()
        FX2 = Nothing

        RemoveHandler mobjForm.Click, AddressOf Form_Click
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        MyBase.DoCleanUp()

    End Sub

    Protected Overrides Sub DoInit(Optional Windowed As Boolean = True, Optional Software As Boolean = False, Optional Depth As D3D.DepthFormat = D3D.DepthFormat.D16)

        ' The base set-up runs first; the code below relies on Graphics.GetCurrentD3DDevice and
        ' mobjForm.
        MyBase.DoInit()

        Dim objD3DDev As D3D.Device = Graphics.GetCurrentD3DDevice()

        DXTools.Viewports.SetViewportBackgroundColor(Color.AliceBlue)

        Dim objMesh As New Mesh
        ' The mesh is read from an embedded resource and refers to its material and texture only
        ' by the names "White" and "Back".
        objMesh.Mesh = D3D.Mesh.FromStream(LoadResource("Gear.X", "DX9Tools_Tester."), D3D.MeshFlags.Managed, objD3DDev)
        objMesh.Materials.Add("White")
        objMesh.Textures.Add("Back")
        Meshes.AddMesh("Sky", objMesh)
        Materials.AddMaterial("White", Color.White, Color.White, True)

        Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))

        ' Receives the effect compiler's messages, which become the message of the
        ' DirectXException thrown below.
        Dim strErrors As String = ""
        Try
            FX1 = Microsoft.DirectX.Direct3D.Effect.FromStream(objD3DDev, _
            LoadResource("Vert1.fx", "DX9Tools_Tester."), Nothing, Nothing, D3D.ShaderFlags.None, Nothing, strErrors)
            FX1.Technique = "TransformTexture"

            FX2 = Microsoft.DirectX.Direct3D.Effect.FromStream(objD3DDev, _
            LoadResource("Vert2.fx", "DX9Tools_Tester."), Nothing, Nothing, D3D.ShaderFlags.None, Nothing, strErrors)
            FX2.Technique = "TransformTexture"
            ' Only FX2 gets a texture bound to "BaseMap" here.
            FX2.SetValue("BaseMap", Textures.ReturnTexture("Back"))

        Catch excError As Exception
            Throw New DirectXException(strErrors, excError)
        End Try

        mobjForm.Text = "D3D Multi Effect Example"

        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Closing the form ends Run's loop, which then cleans up.
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        mobjForm.Close()
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates loading and using multiple *.FX effects files at once."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        ' This example supplies no preview image.
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "D3D Multi Effect"
    End Function

End Class
