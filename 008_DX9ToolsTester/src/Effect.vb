' Draws a textured skybox mesh through an effect file, turning it slowly while the effect
' transforms the vertices with one combined matrix. DoInit loads the mesh with its material and
' texture, compiles Simple.fx and selects its TransformTexture technique. Each frame, Run sets
' WorldViewProj and then draws the mesh once per effect pass. DoCleanUp disposes the effect before
' the base cleanup.
Option Explicit On
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Public Class [Effect] : Inherits DXTTesterExt.BaseExample : Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Compiled effect: created in DoInit, used by every frame of Run and disposed in DoCleanUp.
    ''' </summary>
    Dim FX As Direct3D.Effect
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim LastTime As Long
        Dim Angle As Single
        DoInit(True, False, DepthFormat.D16)
        Dim D3DDevice As Device = DXTools.Graphics.GetCurrentD3DDevice
        Dim aspectRatio As Single = mobjForm.ClientSize.Width / mobjForm.ClientSize.Height
        Dim projectionMatrix As Matrix = Matrix.PerspectiveFovLH(Geometry.DegreeToRadian(45.0F), aspectRatio, 1.0F, 10000.0F)
        ' A fixed camera 500 units up, looking straight ahead along +Z; only the model moves.
        Dim viewMatrix As Matrix = Matrix.LookAtLH(New Vector3(0, 500, -500), New Vector3(0, 500, 0), New Vector3(0, 1, 0))
        Dim passCount As Integer
        Dim Pass As Integer
        Dim modelRotationMatrix As Matrix
        Dim modelMatrix As Matrix

        While mobjForm.Created
            DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
            ' DateTime ticks are 100 ns, so 100,000 ticks is 10 ms. Angle gains 0.01 at most once
            ' per 10 ms, which caps the turn at about 1 radian per second whatever the frame rate.
            If Now.Ticks > LastTime + 100000 Then
                Angle += 0.01
                LastTime = Now.Ticks
            End If
            modelRotationMatrix = Matrix.Identity
            ' Yaw follows Angle, while pitch swings between -0.5 and 0.5 radians through
            ' Sin(Angle) / 2.
            modelRotationMatrix.Multiply(Matrix.RotationYawPitchRoll(Angle, Math.Sin(Angle) / 2, 0.0F))
            modelRotationMatrix.Multiply(Matrix.Translation(0.0F, 0.0F, 0.0F))
            modelMatrix = Matrix.Identity
            ' Row-vector order: world, then view, then projection, combined into the single matrix
            ' passed as WorldViewProj.
            modelMatrix.Multiply(modelRotationMatrix)
            modelMatrix.Multiply(viewMatrix)
            modelMatrix.Multiply(projectionMatrix)
            FX.SetValue(EffectHandle.FromString("WorldViewProj"), modelMatrix)

            ' Begin returns the technique's pass count, and the mesh is drawn once inside each
            ' pass.
            passCount = FX.Begin(0)

            For Pass = 0 To passCount - 1
                FX.BeginPass(Pass)
                DXTools.DrawingHelpers.DrawMesh("Sky", True, True)
                FX.EndPass()
            Next
            FX.[End]()
            DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)
            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub


    Protected Overrides Sub DoCleanUp()
        ' Null-checked so cleanup still works when no effect was created.
        If FX IsNot Nothing Then
            FX.Dispose()
        End If
        FX = Nothing
        RemoveHandler mobjForm.Click, AddressOf Form_Click
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)
        ' Fixed values are passed instead: a windowed device with D16 depth, using software
        ' processing when the hardware shader check fails.
        MyBase.DoInit(True, Not DXTools.General.CheckForShaderSupport(DeviceType.Hardware, 0), DepthFormat.D16)
        Dim D3DDevice As Device = DXTools.Graphics.GetCurrentD3DDevice

        Dim mobjTempMsh As New DXTools.Mesh

        mobjTempMsh.Mesh = Mesh.FromStream(LoadResource("SkyBox.X", "DX9Tools_Tester."), MeshFlags.Managed, D3DDevice)

        ' The mesh refers to its material and texture by key, and both keys are registered just
        ' below.
        mobjTempMsh.Materials.Add("White")
        mobjTempMsh.Textures.Add("Back")
        DXTools.Meshes.AddMesh("Sky", mobjTempMsh)

        DXTools.Materials.AddMaterial("White", Color.White, Color.White, True)
        DXTools.Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))

        ' Effect.FromStream fills EffectErrors with the compiler's messages. They become the
        ' message of the rethrown DirectXException, which keeps the original exception inside.
        Dim EffectErrors As String = ""
        Try
            FX = Microsoft.DirectX.Direct3D.Effect.FromStream(D3DDevice, _
                    LoadResource("Simple.fx", "DX9Tools_Tester."), Nothing, Nothing, ShaderFlags.None, Nothing, EffectErrors)
            FX.Technique = FX.GetTechnique("TransformTexture")
        Catch e As Exception
            Throw New DirectXException(EffectErrors, e)
        End Try

        mobjForm.Text = "D3D Effect Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    End Sub

    ''' <summary>
    ''' A click or any key closes the form, which ends Run's loop.
    ''' </summary>
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub


    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates loading and using *.FX effect files."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New System.Drawing.Bitmap(Me.GetType(), "Effect.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "D3D Effect Files"
    End Function

End Class
