' Two interchangeable example screens each spin a gear mesh that is shaded by a material loaded
' from an embedded XML resource. DoInit creates the window, the material system, the gear mesh,
' the camera and a position-plus-texture vertex declaration. Run then loops until the window is
' gone, and DoCleanUp undoes the event wiring. Nothing in Run draws the gear directly:
' RenderEffect is called each frame, and the gear is drawn in the BeginFFRenderingPass handler.
' Textures that the material requests are supplied through the LoadTexture event from embedded
' resources.
Imports DXTTesterExt
Imports xMaterialSystem
Imports DXTools
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

''' <summary>
''' Registered with the tester through IExample; GetName supplies both the menu text and the window
''' caption.
''' </summary>
Public Class FFMaterialSystemTester
    Inherits BaseExample
    Implements IExample

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below receive BeginFFRenderingPass and
    ''' LoadTexture from this instance.
    ''' </summary>
    Private WithEvents mobjMatSys As MaterialSystem
    Private Const STR_XMaterialSystem_Tester As String = "xMaterialSystem_Tester."

    Private Sub DR(ByVal sender As Object, ByVal e As System.EventArgs)
        MsgBox("Reset")
    End Sub
    ''' <summary>
    ''' Rendering runs as fast as the loop spins, but the rotation only advances on a timer, so spin
    ''' speed does not depend on frame rate.
    ''' </summary>
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()

        Dim lngLast As Long
        Dim sngAngle As Single

        ' Clicking or pressing a key closes the form, Created becomes False, and the loop falls
        ' through to DoCleanUp.
        Do While mobjForm.Created
            Dim matWorld As Matrix

            ' Ticks are 100 ns units, so 333333 ticks is about 33 ms, roughly 30 steps a second;
            ' lngLast starts at 0, so the first pass always steps.
            If Now.Ticks > lngLast + 333333 Then
                matWorld = Matrix.Identity
                ' Adds one degree in radians per step: at about 30 steps a second that is about 30
                ' degrees a second, a full turn in about 12 seconds.
                sngAngle += 1 * Math.PI / 180
                ' Yaw and pitch share one angle, so the gear tumbles about two axes at once.
                matWorld = matWorld * Matrix.RotationYawPitchRoll(sngAngle, sngAngle, 0)
                GraphicsHelpers.SetWorldMatrix(matWorld)
                lngLast = Now.Ticks
            End If

            Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
            ' The gear appears only if this call raises BeginFFRenderingPass, because that handler
            ' is where the mesh is drawn.
            mobjMatSys.RenderEffect("StandardCBX")

            Dim strText As String = ("Click or press any key to exit...")
            DrawingHelpers.DrawText(strText, 50, 50)

            Graphics.EndScene(True, Filter.None, -1)

            ' Pumps window messages so the Click and KeyDown handlers can run inside this tight
            ' loop.
            System.Windows.Forms.Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub
    Protected Overrides Sub DoCleanUp()
        Dim strP1 As String = My.Computer.FileSystem.CurrentDirectory
        Dim strP As String = My.Computer.FileSystem.GetParentPath(strP1)
        ' Dropping the WithEvents reference also detaches its Handles subscriptions.
        mobjMatSys = Nothing

        ' Guarded because cleanup may run when base initialisation never created the form.
        If Not mobjForm Is Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        ' Only Windowed is forwarded; software mode and the D16 depth format are fixed, whatever
        ' the caller passes.
        MyBase.DoInit(Windowed, False, DepthFormat.D16)

        mobjForm.Text = GetName() & " Example"

        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        mobjMatSys = New MaterialSystem(Graphics.GetCurrentD3DDevice())
        ' Loading happens right after construction, so the LoadTexture handler must already be
        ' wired, which the WithEvents field ensures.
        mobjMatSys.LoadMaterial(LoadResource("FFMaterials.xml", STR_XMaterialSystem_Tester))

        Dim decl As VertexDeclaration
        Dim objDevice As Device
        Dim veElems() As VertexElement
        Dim objGearMesh As New DXTools.Mesh()

        ' Must match both the cloned mesh layout below and the vertex declaration at the end of
        ' DoInit.
        Graphics.SetVertexFormat(VertexFormats.Position Or VertexFormats.Texture1)

        With objGearMesh
            Dim objTempMesh As Microsoft.DirectX.Direct3D.Mesh = Microsoft.DirectX.Direct3D.Mesh.FromStream(LoadResource("Gear.X", "DX9Tools_Tester."), MeshFlags.Managed, Graphics.GetCurrentD3DDevice())
            ' Cloning reduces the mesh to position plus one texture coordinate, matching the
            ' 20-byte vertex described by the declaration.
            .Mesh = objTempMesh.Clone(MeshFlags.Managed, VertexFormats.Position Or VertexFormats.Texture1, Graphics.GetCurrentD3DDevice())

            ' The source mesh is only needed to produce the clone, so it is released at once.
            objTempMesh.Dispose()
            objTempMesh = Nothing
        End With

        ' Stored under "Gear"; the render-pass handler fetches it by this exact key.
        Meshes.AddMesh("Gear", objGearMesh)


        ' Lighting is off, so colour comes only from the material and its textures.
        Lights.EnableLighting(False)

        Viewports.SetViewportBackgroundColor(System.Drawing.Color.SlateBlue)

        ' Add a camera
        Cameras.AddCamera("Cam", 0, 0, -150, 0, 0, 0, 0, 1, 0, Math.PI / 2, 1, 10000, True)

        ' Three slots: position, texture coordinate, and the required terminator.
        veElems = New VertexElement(2) {}

        veElems(0) = New VertexElement(0, 0, DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, 0)
        ' Offset 12 follows the three 4-byte floats of the position.
        veElems(1) = New VertexElement(0, 12, DeclarationType.Float2, DeclarationMethod.Default, DeclarationUsage.TextureCoordinate, 0)
        veElems(2) = VertexElement.VertexDeclarationEnd

        objDevice = Graphics.GetCurrentD3DDevice()
        decl = New VertexDeclaration(objDevice, veElems)
        objDevice.VertexDeclaration = decl
    End Sub
    ''' <summary>
    ''' Both input handlers close the form, which ends the Run loop.
    ''' </summary>
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub
    Public Shadows Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return ("Demonstrates how to use the MaterialSystem class that loads a fixed function based material.")
    End Function
    Public Shadows Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function
    Public Shadows Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return ("Material System Tester (Fixed Function)")
    End Function
    ''' <summary>
    ''' Draws only subset 0, so the gear mesh is treated as a single subset.
    ''' </summary>
    Private Sub mobjMatSys_BeginFFRenderingPass(ByVal sender As Object, ByVal e As FFRenderPassEventArgs) Handles mobjMatSys.BeginFFRenderingPass
        Meshes.ReturnMesh("Gear").Mesh.DrawSubset(0)
    End Sub
    ''' <summary>
    ''' Called when the material needs a texture; it must either set T or set Cancel.
    ''' </summary>
    Private Sub mobjMatSys_LoadTexture(ByVal File As String, ByRef T As Microsoft.DirectX.Direct3D.BaseTexture, ByRef Cancel As Boolean) Handles mobjMatSys.LoadTexture
        Dim Tr As BaseTexture = Nothing
        Try
            ' Only the file name is kept, so any directory in the material's path is ignored and
            ' the file is looked up among embedded resources under this project's prefix.
            Tr = TextureLoader.FromStream(Graphics.GetCurrentD3DDevice(), LoadResource(System.IO.Path.GetFileName(File), STR_XMaterialSystem_Tester))
            T = Tr
        Catch
            ' Any load failure is reported as a cancel; T is left as it was.
            Cancel = True
        End Try
    End Sub
End Class

''' <summary>
''' Matches the class above except for a shader-support notice and texture loading through
''' LoadResourceImage.
''' </summary>
Public Class MaterialSystemEditor
    Inherits BaseExample
    Implements IExample

    Private WithEvents mobjMatSys As MaterialSystem
    Private Const STR_XMaterialSystem_Tester As String = "xMaterialSystem_Tester."

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()

        ' Checked once, for adapter 0's hardware device, before the loop; it only changes the
        ' on-screen text.
        Dim blnSoftwareRender As Boolean = Not General.SupportsShaders(DeviceType.Hardware, 0)

        Dim lngLast As Long
        Dim sngAngle As Single

        Do While mobjForm.Created
            Dim matWorld As Matrix

            If Now.Ticks > lngLast + 333333 Then
                matWorld = Matrix.Identity
                sngAngle += 1 * Math.PI / 180
                matWorld = matWorld * Matrix.RotationYawPitchRoll(sngAngle, sngAngle, 0)
                GraphicsHelpers.SetWorldMatrix(matWorld)
                lngLast = Now.Ticks
            End If

            Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
            mobjMatSys.RenderEffect("StandardCBX")

            Dim strText As String = ("Click or press any key to exit...")
            ' With this line the overlay text becomes two lines.
            If blnSoftwareRender Then strText &= vbCrLf & "Using software device!"
            DrawingHelpers.DrawText(strText, 50, 50)

            Graphics.EndScene(True, Filter.None, -1)

            System.Windows.Forms.Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub
    Protected Overrides Sub DoCleanUp()
        Dim strP1 As String = My.Computer.FileSystem.CurrentDirectory
        Dim strP As String = My.Computer.FileSystem.GetParentPath(strP1)
        ' Releases the material system before the base class tears down the device it was built
        ' on.
        mobjMatSys = Nothing

        If Not mobjForm Is Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub
    ''' <summary>
    ''' Same setup as the first class: same material file, mesh, camera and vertex declaration.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed, False, DepthFormat.D16)

        mobjForm.Text = GetName() & " Example"

        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        mobjMatSys = New MaterialSystem(Graphics.GetCurrentD3DDevice())
        mobjMatSys.LoadMaterial(LoadResource("FFMaterials.xml", STR_XMaterialSystem_Tester))

        Dim decl As VertexDeclaration
        Dim objDevice As Device
        Dim veElems() As VertexElement
        Dim objGearMesh As New DXTools.Mesh()

        Graphics.SetVertexFormat(VertexFormats.Position Or VertexFormats.Texture1)

        With objGearMesh
            Dim objTempMesh As Microsoft.DirectX.Direct3D.Mesh = Microsoft.DirectX.Direct3D.Mesh.FromStream(LoadResource("Gear.X", "DX9Tools_Tester."), MeshFlags.Managed, Graphics.GetCurrentD3DDevice())
            .Mesh = objTempMesh.Clone(MeshFlags.Managed, VertexFormats.Position Or VertexFormats.Texture1, Graphics.GetCurrentD3DDevice())

            objTempMesh.Dispose()
            objTempMesh = Nothing
        End With

        Meshes.AddMesh("Gear", objGearMesh)


        Lights.EnableLighting(False)

        Viewports.SetViewportBackgroundColor(System.Drawing.Color.SlateBlue)

        ' Add a camera
        Cameras.AddCamera("Cam", 0, 0, -150, 0, 0, 0, 0, 1, 0, Math.PI / 2, 1, 10000, True)

        veElems = New VertexElement(2) {}

        veElems(0) = New VertexElement(0, 0, DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, 0)
        veElems(1) = New VertexElement(0, 12, DeclarationType.Float2, DeclarationMethod.Default, DeclarationUsage.TextureCoordinate, 0)
        veElems(2) = VertexElement.VertexDeclarationEnd

        objDevice = Graphics.GetCurrentD3DDevice()
        decl = New VertexDeclaration(objDevice, veElems)
        objDevice.VertexDeclaration = decl
    End Sub
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub
    Public Shadows Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return ("Demonstrates how to use the MaterialSystem class that loads a fixed function based material.")
    End Function
    Public Shadows Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function
    Public Shadows Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return ("Material System Editor")
    End Function
    ''' <summary>
    ''' The gear is drawn from this event handler.
    ''' </summary>
    Private Sub mobjMatSys_BeginFFRenderingPass(ByVal sender As Object, ByVal e As FFRenderPassEventArgs) Handles mobjMatSys.BeginFFRenderingPass
        Meshes.ReturnMesh("Gear").Mesh.DrawSubset(0)
    End Sub
    Private Sub mobjMatSys_LoadTexture(ByVal File As String, ByRef T As Microsoft.DirectX.Direct3D.BaseTexture, ByRef Cancel As Boolean) Handles mobjMatSys.LoadTexture
        Dim Tr As BaseTexture = Nothing
        Try
            ' Unlike the first class, the texture comes back already loaded from
            ' LoadResourceImage; as there, only the bare file name is used.
            Tr = LoadResourceImage(System.IO.Path.GetFileName(File), STR_XMaterialSystem_Tester)
            T = Tr
        Catch
            ' Cancel tells the material system that no texture was produced.
            Cancel = True
        End Try
    End Sub
End Class
