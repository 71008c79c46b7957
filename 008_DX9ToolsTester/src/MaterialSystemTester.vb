' Draws a spinning gear through an effect-based material system instead of the fixed pipeline.
' DoInit creates the material system on the current device and switches the working directory to
' Media, so Effects.xml, Materials.xml and include files are found there. It then loads the gear
' into a position-plus-texture layout and sets a matching vertex declaration. Each frame Run
' advances the world rotation and asks the material system to render the StandardCBX effect. The
' event handlers supply what that needs: the world-view-projection matrix in SetupEffect, the
' geometry in BeginRenderingPass, and textures and include streams on request.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTools

Public Class MaterialSystemTester
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to it; setting it to Nothing in
    ''' DoCleanUp detaches them.
    ''' </summary>
    Private WithEvents mobjMatSys As xMaterialSystem.MaterialSystem

#Region " BaseExample class implementation implementations "

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        Dim lngTime As Long
        Dim sngAngle As Single

        DoInit(True, False, DepthFormat.D16)

        Do While mobjForm.Created
            ' Now.Ticks counts 100-nanosecond units, so 333333 ticks is about 33 ms. The angle
            ' grows by one degree (PI/180 radians) about 30 times a second, however fast frames
            ' render. lngTime starts at 0, so the first pass always updates.
            If Now.Ticks > lngTime + 333333 Then
                Dim Mat As Matrix = Matrix.Identity

                sngAngle += Math.PI / 180

                ' Yaw and pitch get the same angle, so the gear tumbles about two axes while roll
                ' stays 0; after 90 updates both are PI/2.
                Mat *= Matrix.RotationYawPitchRoll(sngAngle, sngAngle, 0)
                SetWorldMatrix(Mat)

                lngTime = Now.Ticks
            End If

            BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            ' Run issues no draw call for the gear itself. Its DrawSubset call lives in the
            ' BeginRenderingPass handler, and the matrix the effect sees is set in the SetupEffect
            ' handler.
            mobjMatSys.RenderEffect("StandardCBX", FX.None)

            DrawText("Click or press any key to exit...", 50, 50)

            EndScene(True, Filter.None, -1)

            Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

#End Region

#Region " Class level methods "

    Protected Overrides Sub DoCleanUp()
        Dim strTemp As String

        ' Undoes the change to Media made in DoInit: if the current directory is X\Media, the
        ' parent is X. This relies on DoInit having reached that step.
        strTemp = My.Computer.FileSystem.CurrentDirectory
        strTemp = My.Computer.FileSystem.GetParentPath(strTemp)
        My.Computer.FileSystem.CurrentDirectory = strTemp

        mobjMatSys = Nothing

        If Not mobjForm Is Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        Dim vmesh As DXTools.Mesh, LoadedMesh As Microsoft.DirectX.Direct3D.Mesh
        Dim Graphic As Device, DECs() As VertexElement, RR As VertexDeclaration
        MyBase.DoInit(Windowed, False, DepthFormat.D16)

        mobjForm.Text = "Material System Example"

        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        ' Created before any Load call, so its events are hooked before LoadEffect and
        ' LoadMaterial run.
        mobjMatSys = New xMaterialSystem.MaterialSystem(GetCurrentD3DDevice)

        ' This path is relative and the change is process-wide, until DoCleanUp goes back to the
        ' parent. Include files opened by StreamReader below are also resolved against this
        ' directory.
        My.Computer.FileSystem.CurrentDirectory = "Media"
        ' Both names are relative and are read from the Media directory set just above.
        mobjMatSys.LoadEffect("Effects.xml", ShaderFlags.None)
        mobjMatSys.LoadMaterial("Materials.xml")

        vmesh = New DXTools.Mesh()
        SetVertexFormat(VertexFormats.Position Or VertexFormats.Texture1)
        ' The mesh comes from an embedded resource rather than from Media, using the same name
        ' prefix as the texture handler.
        LoadedMesh = Microsoft.DirectX.Direct3D.Mesh.FromStream(LoadResource("Gear.X", "DX9Tools_Tester."), MeshFlags.Managed, GetCurrentD3DDevice)

        ' Cloning to Position Or Texture1 gives each vertex 12 bytes of position then 8 bytes of
        ' texture coordinates, 20 bytes in all. That is the layout the declaration built below
        ' describes. The loaded original is disposed once the clone exists.
        vmesh.Mesh = LoadedMesh.Clone(MeshFlags.Managed, VertexFormats.Position Or VertexFormats.Texture1, GetCurrentD3DDevice())
        LoadedMesh.Dispose()
        LoadedMesh = Nothing

        AddMesh("Gear", vmesh)

        SetViewportBackgroundColor(Color.SlateBlue)

        AddCamera("Cam", 0, 0, -150, 0, 0, 0, 0, 1, 0, 1.5707964, 1, 10000, True)

        Dim D3D(2) As VertexElement
        ' Offset 12 follows three 4-byte floats of position; the Float2 texture coordinate then
        ' ends at byte 20, matching the cloned mesh's stride.
        D3D(0) = New VertexElement(0, 0, DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, 0)
        D3D(1) = New VertexElement(0, 12, DeclarationType.Float2, DeclarationMethod.Default, DeclarationUsage.TextureCoordinate, 0)
        D3D(2) = VertexElement.VertexDeclarationEnd

        DECs = D3D

        Graphic = GetCurrentD3DDevice()

        RR = New VertexDeclaration(Graphic, DECs)

        ' A declaration set on the device takes the place of the vertex format from
        ' SetVertexFormat for later draws.
        Graphic.VertexDeclaration = RR

    End Sub

    Public Sub LoadTextureHandler(ByVal File As String, ByRef T As BaseTexture)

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
        Return "Demonstrates how to use the MaterialSystem class."
    End Function

    ' Returns a screenshot of the example in action in order
    ' to display it on the listing form.
    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    ' Returns the name used for the example. This name will
    ' show up in the list on the listing form.
    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Material System Tester"
    End Function


    Private Sub mobjMatSys_BeginRenderingPass(ByVal sender As System.Object, ByVal e As xMaterialSystem.RenderPassEventArgs) Handles mobjMatSys.BeginRenderingPass
        ' Draws only subset 0 of the gear, once each time this event is raised.
        ReturnMesh("Gear").Mesh.DrawSubset(0)
    End Sub

    Private Sub mobjMatSys_LoadIncludeFile(ByVal includeType As Microsoft.DirectX.Direct3D.IncludeType, ByVal filename As String, ByRef Value As System.IO.Stream) Handles mobjMatSys.LoadIncludeFile
        ' The name is opened relative to the current directory, which DoInit set to Media. The
        ' reader's underlying stream is handed back through Value.
        Dim file As New System.IO.StreamReader(filename)

        Value = file.BaseStream
    End Sub

    Private Sub mobjMatSys_LoadTexture(ByVal File As String, ByRef T As Microsoft.DirectX.Direct3D.BaseTexture, ByRef Cancel As Boolean) Handles mobjMatSys.LoadTexture
        Dim Texture As BaseTexture = Nothing
        Try
            ' Only the file-name part of File is used, looked up as an embedded resource with the
            ' DX9Tools_Tester. prefix. Any exception sets Cancel and leaves T as it was.
            Texture = TextureLoader.FromStream(GetCurrentD3DDevice(), LoadResource(System.IO.Path.GetFileName(File), "DX9Tools_Tester."))

            T = Texture
        Catch
            Cancel = True
        End Try
    End Sub

    Private Sub mobjMatSys_SetupEffect(ByVal sender As Object, ByVal e As xMaterialSystem.Effect) Handles mobjMatSys.SetupEffect
        Dim DX9 As Device = GetCurrentD3DDevice()
        Dim Matrix As Matrix = Matrix.Identity

        ' Direct3D multiplies row vectors, so World comes first, then View, then Projection. The
        ' product is read from the device when the effect is set up, so it reflects the world
        ' matrix Run set this frame.
        Matrix = DX9.Transform.World * DX9.Transform.View * DX9.Transform.Projection

        e.Effect.SetValue("WorldViewProjectionMatrix", Matrix)
    End Sub
#End Region

End Class
