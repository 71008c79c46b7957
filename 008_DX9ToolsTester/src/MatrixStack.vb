' Draws two gears whose world matrices are built on a D3DX matrix stack. DoInit loads the gear
' from an embedded resource, enables depth testing, adds a camera, and creates the timer and the
' stack. If loading fails, it cleans up at once and leaves the timer unset, which Run checks
' before entering its loop. Each frame Run advances a shared angle, sets two lights, and pushes
' one stack level per gear. It pops both levels afterwards, so the stack ends every frame at the
' depth DoInit left.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTools

Public Class MatrixStack
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Holds one level pushed in DoInit; Run pushes and pops two more each frame.
    ''' </summary>
    Private mobjStack As Microsoft.DirectX.MatrixStack
    Private mobjTimer As lanlaFen.Timer

#Region " BaseExample class implementation implementations "

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim Angle As Integer
        DoInit(True, False, DepthFormat.D16)

        ' The timer is created only when the mesh loaded, so Nothing here means DoInit already
        ' cleaned up and there is nothing to draw.
        If mobjTimer Is Nothing Then Return

        mobjTimer.CaptureTime()

        Do While mobjForm.Created
            ' After each step CaptureTime restarts the measurement. Mod 360 keeps the angle
            ' between 0 and 359, so 359 becomes 0 on the next step.
            If mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.NanoSeconds) > TimeSpan.FromMilliseconds(16).Ticks Then
                Angle = (Angle + 1) Mod 360
                mobjTimer.CaptureTime()
            End If


            BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            ' Light settings are written again every frame though they never change. Both lights
            ' are directional and face each other along z, one pointing down -z and one down +z,
            ' so the gear is lit from front and back. Direct3D ignores position, range and falloff
            ' for directional lights.
            EnableLighting(True)
            With GetCurrentD3DDevice()
                .Lights(0).Ambient = Color.White
                .Lights(0).Diffuse = Color.White
                .Lights(0).Range = 10000
                .Lights(0).Specular = Color.Green
                .Lights(0).Position = New Vector3(0, 0, 100)
                .Lights(0).Direction = New Vector3(0, 0, -1)
                .Lights(0).Falloff = 1000
                .Lights(0).Type = LightType.Directional
                .Lights(0).Enabled = True
                .Lights(0).Update()

                .Lights(1).Ambient = Color.White
                .Lights(1).Diffuse = Color.White
                .Lights(1).Range = 10000
                .Lights(1).Specular = Color.Green
                .Lights(1).Position = New Vector3(0, 0, -100)
                .Lights(1).Direction = New Vector3(0, 0, 1)
                .Lights(1).Falloff = 1000
                .Lights(1).Type = LightType.Directional
                .Lights(1).Enabled = True
                .Lights(1).Update()

                .RenderState.Ambient = Color.White
            End With

            ApplyCamera("Cam1")

            mobjStack.Push()
            ' LoadIdentity discards the top copied by Push, so the 250 translation set up in
            ' DoInit reaches neither gear.
            mobjStack.LoadIdentity()

            ' Yaw and roll both use the angle converted from degrees; pitch stays 0.
            mobjStack.RotateYawPitchRoll(Geometry.DegreeToRadian(Angle), 0, Geometry.DegreeToRadian(Angle))
            SetWorldMatrix(mobjStack.Top)

            DrawMesh("Gear", True, True)

            mobjStack.Push()
            mobjStack.LoadIdentity()

            ' The second gear's matrix is built from a roll of -Angle, an offset of (135, 110, 0)
            ' and another roll of -Angle, applied to the stack top in that order. Its roll runs
            ' opposite to the first gear's.
            mobjStack.RotateYawPitchRoll(0, 0, Geometry.DegreeToRadian(-Angle))
            mobjStack.Translate(135, 110, 0)
            mobjStack.RotateYawPitchRoll(0, 0, Geometry.DegreeToRadian(-Angle))
            SetWorldMatrix(mobjStack.Top)

            DrawMesh("Gear", True, True)

            ' Each Pop matches a Push above; without both, the stack would grow by two levels
            ' every frame.
            mobjStack.Pop()

            mobjStack.Pop()

            DrawText("Click or press any key to exit...", 50, 50)

            EndScene(True, Filter.None, -1)

            Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

#End Region

#Region " Class level methods "

    Protected Overrides Sub DoCleanUp()
        If Not mobjForm Is Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        ' Checked because DoCleanUp also runs from DoInit's failure path, before the stack has
        ' been created.
        If Not mobjStack Is Nothing Then mobjStack.Dispose()
        mobjStack = Nothing

        ' Removed here because DoInit adds this handler before loading, even when the load then
        ' fails.
        RemoveHandler GetEvents.LoadMesh, AddressOf LoadMeshHandler

        RemoveAllMeshes(True)

        mobjTimer = Nothing

        ' Restores a black background after DoInit set it to chocolate.
        SetViewportBackgroundColor(Color.Black)

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(True, False, DepthFormat.D16)

        mobjForm.Text = "D3D MatrixStack Example"

        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        AddHandler GetEvents.LoadMesh, AddressOf LoadMeshHandler
        ' The handler was added just above, so it is in place for any texture the mesh names while
        ' loading.
        If Not LoadMesh("Gear", LoadResource("Gear.X", "DX9Tools_Tester."), VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, MeshFlags.Managed) Then
            MsgBox("Error: loading Gear object", MsgBoxStyle.Information)
            DoCleanUp()
        Else
            With GetCurrentD3DDevice
                .RenderState.ZBufferEnable = True
                .RenderState.ZBufferWriteEnable = True
            End With

            AddCamera("Cam1", 0, 0, -250, 0, 0, 0, 0, 1, 0, 1.5707964, 1, 10000, True)

            mobjTimer = New lanlaFen.Timer

            mobjStack = New Microsoft.DirectX.MatrixStack()
            ' One level is pushed and set to a translation of 250 on x; Run's per-frame Push and
            ' LoadIdentity work on top of it.
            mobjStack.Push()
            mobjStack.LoadIdentity()
            mobjStack.Translate(250, 0, 0)

            SetViewportBackgroundColor(Color.Chocolate)
        End If
    End Sub

    Private Sub LoadMeshHandler(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Microsoft.DirectX.Direct3D.Texture, ByRef TextureName As String)
        Dim Img As Texture

        ' Texture paths stored in the mesh are cut to their file name, which both names the
        ' texture and finds its embedded resource. The ByRef TextureName passes that short name
        ' back.
        TextureName = System.IO.Path.GetFileName(TextureFilename)

        Img = LoadResourceImage(TextureName, "DX9Tools_Tester.")

        AddTexture(TextureName, Img)
    End Sub
#End Region

#Region " Event Handlers "

    Private Sub Form_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

#End Region

#Region " IExample implementation "

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates the use of the Matrix Stack."
    End Function

    ' Returns a screenshot of the example in action in order
    ' to display it on the listing form.
    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New System.Drawing.Bitmap(Me.GetType, "MatrixStack.png")
    End Function

    ' Returns the name used for the example. This name will
    ' show up in the list on the listing form.
    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Matrix Stack"
    End Function
#End Region

End Class
