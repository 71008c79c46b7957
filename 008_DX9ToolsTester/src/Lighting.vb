' Lights a sky box with one light that circles the scene, and lets the keyboard tune that light
' while it runs. Form_KeyDown changes the fields for attenuation, step, range, cone angles and
' falloff, and switches the light type. Run reads those fields every frame, pushes them onto the
' light named "Light", moves the light on a timer, and draws the sky, a small sphere at the
' light's position and a help text with the current values. DoInit must run before the loop: it
' loads both meshes, the material and the texture, creates the light, and copies its starting
' attenuation and range into the fields. DoCleanUp removes all lights and the handlers once the
' form closes.
Imports System.Math
Imports SysDraw = System.Drawing
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class Lighting
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

#Region " Structures "
    Private Structure CustomVertex
        Public Position As Vector3
        Public Normal As Vector3
        Public tu As Single
        Public tv As Single
        Public Specular As Single
    End Structure
#End Region

#Region " Class Level Variables "
    ''' <summary>
    ''' Light position, updated by Run's timer and also used to place the marker sphere. It is the
    ''' zero vector when DoInit creates the light.
    ''' </summary>
    Private mobjPosition As Vector3
    ' Attenuation0, 1 and 2 of the light, which Q/W, A/S and Z/X change.
    Private msngAttenuation(2) As Single
    ''' <summary>
    ''' Amount that Q/W, A/S, Z/X and 5/6 change per press. It starts at 0, so those keys have no
    ''' effect until Up raises it.
    ''' </summary>
    Private msngStep As Single
    ''' <summary>
    ''' Light range, seeded from the light in DoInit. Left never takes it below 1.
    ''' </summary>
    Private msngRange As Single
    ''' <summary>
    ''' Cone angles in degrees, converted to radians every frame; for example, 30 becomes about
    ''' 0.5236.
    ''' </summary>
    Private msngInner As Single
    Private msngOutter As Single
    ''' <summary>
    ''' Falloff, sent to the light every frame as it stands and stepped by msngStep.
    ''' </summary>
    Private msngFalloff As Single
#End Region

#Region " Public Methods "
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim MyAngle As Single
        ' MyTime starts at 0, so the first frame moves the light at once.
        Dim MyTime As Long

        Me.DoInit()
        Dim MyLight As DXTools.Light = DXTools.Lights.ReturnLight("Light")

        Do While mobjForm.Created
            DXTools.Graphics.BeginScene(True, , "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            ' At most one step per 100000 ticks (10 ms), so the orbit speed is capped whatever the
            ' frame rate. Each step adds 0.025 to the value passed as the X component of
            ' RotateAroundAxis's third argument, with (0,500,0) and (0,500,450) as the other two.
            If Now.Ticks > MyTime + 100000L Then
                MyAngle += 0.025

                mobjPosition = DXTools.MathHelpers.RotateAroundAxis(New Vector3(0, 500, 0), New Vector3(0, 500, 450), New Vector3(MyAngle, 0, 0), True)

                ' A point light needs only the position. Directional and spot lights take
                ' mobjPosition as their direction vector and are placed at (0,500,0), the point
                ' the camera looks at.
                If MyLight.Light.Type = LightType.Point Then
                    DXTools.Lights.SetLightPosition("Light", mobjPosition)
                Else
                    DXTools.Lights.SetLightDirection("Light", mobjPosition)
                    DXTools.Lights.SetLightPosition("Light", New Vector3(0, 500, 0))
                End If

                MyTime = Now.Ticks
            End If

            ' Every tuned value is sent again each frame, so a key press shows on the next frame,
            ' and ApplyEnabledLights follows the last of them.
            DXTools.Lights.SetLightFalloff("Light", Me.msngFalloff)
            DXTools.Lights.SetLightInnerConeAngle("Light", CSng(Me.msngInner * (PI / 180)))
            DXTools.Lights.SetLightOuterConeAngle("Light", CSng(Me.msngOutter * (PI / 180)))
            DXTools.Lights.SetLightAttenuation("Light", Me.msngAttenuation(0), Me.msngAttenuation(1), Me.msngAttenuation(2))
            ' Range is written straight onto the light object instead of through a DXTools.Lights
            ' setter.
            MyLight.Light.Range = Me.msngRange
            DXTools.Lights.ApplyEnabledLights()

            DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Identity)
            DXTools.DrawingHelpers.DrawMesh("Sky", True, True)

            ' Scaling comes before translation, so the sphere is halved about its own center and
            ' then moved to the light. The other order would also halve the offset, putting the
            ' sphere at half the light's position.
            Dim MyScale As Matrix = Matrix.Identity
            MyScale.Multiply(Matrix.Scaling(0.5, 0.5, 0.5))
            MyScale.Multiply(Matrix.Translation(Me.mobjPosition))

            DXTools.GraphicsHelpers.SetWorldMatrix(MyScale)
            ' Textures are cleared so that the sky's "Back" texture is not still bound when the
            ' sphere is drawn.
            DXTools.Graphics.ClearTextures()

            DXTools.DrawingHelpers.DrawMesh("LightPos", True, False)

            Dim MyText$ = "Click or press any key to exit..." & vbNewLine
            MyText = MyText & "Use Q and W to change Attenuation0 (Value: " & Me.msngAttenuation(0).ToString & ")" & vbNewLine
            MyText = MyText & "Use A and S to change Attenuation1 (Value: " & Me.msngAttenuation(1).ToString & ")" & vbNewLine
            MyText = MyText & "Use Z and X to change Attenuation2 (Value: " & Me.msngAttenuation(2).ToString & ")" & vbNewLine
            MyText = MyText & "Use Up and Down to change step value (Value: " & Me.msngStep.ToString & ")" & vbNewLine
            MyText = MyText & "Use Left and Right to change range (Value: " & Me.msngRange.ToString & ")" & vbNewLine
            MyText = MyText & "Use 1 and 2 to change inner angle (Value: " & Me.msngInner.ToString & ")" & vbNewLine
            MyText = MyText & "Use 3 and 4 to change outer angle (Value: " & Me.msngOutter.ToString & ")" & vbNewLine
            MyText = MyText & "Use 5 and 6 to change falloff angle (Value: " & Me.msngFalloff.ToString & ")" & vbNewLine
            MyText = MyText & "Use Space to change type (Type: " & MyLight.Light.Type.ToString & ")" & vbNewLine
            DXTools.DrawingHelpers.DrawText(MyText, 0, 0)

            DXTools.Graphics.EndScene(True)

            Application.DoEvents()
        Loop

        Me.DoCleanUp()
    End Sub
#End Region

#Region " Overrides "
    Protected Overrides Sub DoCleanUp()
        DXTools.Lights.RemoveAllLights(True)

        If Me.mobjForm IsNot Nothing Then
            RemoveHandler Me.mobjForm.Click, AddressOf Me.Form_Click
            RemoveHandler Me.mobjForm.KeyDown, AddressOf Me.Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed)

        Me.mobjForm.Text = Me.GetName & " Example"
        AddHandler Me.mobjForm.Click, AddressOf Me.Form_Click
        AddHandler Me.mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        DXTools.Lights.EnableLighting(True)
        ' Ambient gray of 175 out of 255 keeps the faces the light misses visible.
        DXTools.Lights.SetAmbientLighting(Color.FromArgb(175, 175, 175))

        DXTools.Graphics.SetCullMode(Cull.None)

        DXTools.GeoHelpers.LoadMesh("LightPos", Me.LoadResource("GeoSphere.X", "DX9Tools_Tester."))
        Dim MyLeMesh As DXTools.Mesh = DXTools.Meshes.ReturnMesh("LightPos")
        MyLeMesh.Materials.Add("White")

        DXTools.GeoHelpers.LoadMesh("Sky", Me.LoadResource("SkyBox2.X", "DX9Tools_Tester."))
        MyLeMesh = DXTools.Meshes.ReturnMesh("Sky")
        MyLeMesh.Textures.Add("Back")
        ' Overwrites the sky's first material slot, so the loaded mesh must list at least one
        ' material.
        MyLeMesh.Materials(0) = "White"

        Dim MyMaterial As Material
        ' Only Ambient and Diffuse are set; the rest of the Material structure keeps its default
        ' zeros.
        MyMaterial.Ambient = Color.White
        MyMaterial.Diffuse = Color.White
        DXTools.Materials.AddMaterial("White", MyMaterial, False)

        DXTools.Textures.AddTexture("Back", Me.LoadResourceImage("Back.png", "DX9Tools_Tester."))

        ' The light starts as a point light at the zero vector with range 500. Run moves it on the
        ' first frame.
        DXTools.Lights.AddLight("Light", DXTools.LightHelpers.CreatePointLight(Color.White, Me.mobjPosition, 500), True)
        DXTools.Lights.SetLightAttenuation0("Light", 0.5)
        Dim MyLight As DXTools.Light = DXTools.Lights.ReturnLight("Light")
        ' Read back so that the keys start from the light's own values, including the Attenuation0
        ' of 0.5 set just above.
        Me.msngAttenuation(0) = MyLight.Light.Attenuation0
        Me.msngAttenuation(1) = MyLight.Light.Attenuation1
        Me.msngAttenuation(2) = MyLight.Light.Attenuation2
        Me.msngRange = MyLight.Light.Range

        ' Camera at (0,500,500) looking at (0,500,0), with Y up, a 60-degree field of view and
        ' depth from 1 to 10000.
        DXTools.Cameras.AddCamera("Cam", 0, 500, 500, 0, 500, 0, 0, 1, 0, CSng(PI / 3), 1, 10000)
    End Sub
#End Region

#Region " Events "
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.mobjForm.Close()
    End Sub

    ''' <summary>
    ''' Each key changes one field that Run reads on the next frame. The attenuation floors at the
    ''' end apply after every key.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Q
                Me.msngAttenuation(0) -= Me.msngStep
            Case Keys.W
                Me.msngAttenuation(0) += Me.msngStep
            Case Keys.A
                Me.msngAttenuation(1) -= Me.msngStep
            Case Keys.S
                Me.msngAttenuation(1) += Me.msngStep
            Case Keys.Z
                Me.msngAttenuation(2) -= Me.msngStep
            Case Keys.X
                Me.msngAttenuation(2) += Me.msngStep

            ' Left and Right move the range by 1, by 10 with Ctrl, by 100 with Alt and by 110 with
            ' both. Only Left has a floor, which is 1.
            Case Keys.Left
                Me.msngRange -= 1
                If e.Control = True Then Me.msngRange -= 9
                If e.Alt = True Then Me.msngRange -= 99
                If Me.msngRange < 1 Then Me.msngRange = 1
            Case Keys.Right
                Me.msngRange += 1
                If e.Control = True Then Me.msngRange += 9
                If e.Alt = True Then Me.msngRange += 99

            ' Space cycles Point, Directional, Spot and back to Point; any other type is left as
            ' it is.
            Case Keys.Space
                Dim MyLight As DXTools.Light = DXTools.Lights.ReturnLight("Light")

                If MyLight.Light.Type = LightType.Point Then
                    MyLight.Light.Type = LightType.Directional
                ElseIf MyLight.Light.Type = LightType.Directional Then
                    MyLight.Light.Type = LightType.Spot
                ElseIf MyLight.Light.Type = LightType.Spot Then
                    MyLight.Light.Type = LightType.Point
                End If

            Case Keys.D1
                Me.msngInner -= 1
            Case Keys.D2
                Me.msngInner += 1
            Case Keys.D3
                Me.msngOutter -= 1
            Case Keys.D4
                Me.msngOutter += 1
            Case Keys.D5
                Me.msngFalloff -= Me.msngStep
            Case Keys.D6
                Me.msngFalloff += Me.msngStep

            Case Keys.Escape
                Me.mobjForm.Close()

            ' Up and Down change the step by 0.001, or by 0.01 with Ctrl.
            Case Keys.Up
                Me.msngStep += 0.001
                If e.Control = True Then Me.msngStep += 0.009
            Case Keys.Down
                Me.msngStep -= 0.001
                If e.Control = True Then Me.msngStep -= 0.009
        End Select

        ' Attenuation0 is held at 0.001 or above and the other two at 0 or above. Starting from
        ' 0.5 with a step of 0.1, five presses of Q reach about 0, which is clamped to 0.001.
        If Me.msngAttenuation(0) < 0.001 Then Me.msngAttenuation(0) = 0.001
        If Me.msngAttenuation(1) < 0 Then Me.msngAttenuation(1) = 0
        If Me.msngAttenuation(2) < 0 Then Me.msngAttenuation(2) = 0
    End Sub
#End Region

#Region " IExample Methods "
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to use lighting."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Lighting"
    End Function
#End Region

End Class
