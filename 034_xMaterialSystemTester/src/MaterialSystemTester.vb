' Runs a demo that draws a rotating gear mesh through a material system, whose effects, materials,
' include files and textures all come from embedded resources. Run calls DoInit to set up the
' device, form events, material system, gear mesh, camera and vertex declaration. It then loops
' while the form exists, turning the world matrix and rendering the "StandardCBX" effect each
' frame. The material system calls back through its events: SetupEffect uploads the
' world-view-projection matrix, BeginRenderingPass draws the gear, and the load events return
' resource streams. A click or key press closes the form, which ends the loop, and DoCleanUp then
' runs.
Option Explicit On
Option Strict On

Imports DirectX = Microsoft.DirectX
Imports D3D = Microsoft.DirectX.Direct3D
Imports System.Windows.Forms
Imports System.Reflection.Assembly

Public Class MaterialSystemTester
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    '-- Constants
    Private Const STR_XMaterialSystem_Tester As String = "xMaterialSystem_Tester."

    '-- Public Methods
    Public Sub Run() Implements DXTTesterExt.IExample.Run
        '-- Initialize
        DoInit()
        mobjForm.Show()

        '-- Render
        Dim lngLast As Long
        Dim fltAngle As Single
        Dim matWorld As DirectX.Matrix
        Dim strDraw As String

        ' Checked once before the loop and used only to add the software notice to the on-screen
        ' text; DoInit makes the same check to pick the device type.
        Dim blnSoftware As Boolean = Not DXTools.General.SupportsShaders(D3D.DeviceType.Hardware, 0)

        ' Application.DoEvents at the end of each pass lets Form_Click and Form_KeyDown run, and
        ' closing the form ends this loop.
        Do While mobjForm.Created
            ' Ticks count 100 ns, so 333333 ticks is about 33 ms. The rotation therefore advances
            ' at most about 30 times a second, one degree each time, whatever the frame rate.
            If Now.Ticks > (lngLast + 333333) Then
                matWorld = DirectX.Matrix.Identity
                fltAngle = CSng(fltAngle + Math.PI / 180)
                matWorld *= DirectX.Matrix.RotationYawPitchRoll(fltAngle, fltAngle, 0)
                DXTools.GraphicsHelpers.SetWorldMatrix(matWorld)

                lngLast = Now.Ticks
            End If

            '-- Render the Gear with our wonderful material system.
            DXTools.Graphics.BeginScene(, , "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
            ' The gear is drawn in the BeginRenderingPass handler, not here, and SetupEffect
            ' supplies the matrix the effect needs.
            mobjMatSys.RenderEffect("StandardCBX", D3D.FX.None)

            strDraw = "Click or press any key to exit..."
            If blnSoftware Then strDraw &= (ControlChars.NewLine & "Using software device!")
            DXTools.DrawingHelpers.DrawText(strDraw, 50, 50)

            DXTools.Graphics.EndScene()

            '-- MessageLoop
            Application.DoEvents()
        Loop

        '-- Cleanup
        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        Dim strStartingPath As String = My.Computer.FileSystem.CurrentDirectory
        strStartingPath = My.Computer.FileSystem.GetParentPath(strStartingPath)

        '-- Cleanup MatSys
        mobjMatSys = Nothing

        '-- Cleanup MV
        If mobjForm Is Nothing = False Then
            ' Detaches the handlers added in DoInit so the form keeps no references to this
            ' instance before base cleanup runs.
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As D3D.DepthFormat = D3D.DepthFormat.D16)
        '-- Base Initialize
        MyBase.DoInit(Windowed, Not DXTools.General.SupportsShaders(D3D.DeviceType.Hardware, 0), D3D.DepthFormat.D16)
        mobjForm.Text = GetName() & " Example"

        '-- Setup Events
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        '-- Setup MatSys
        mobjMatSys = New xMaterialSystem.MaterialSystem(DXTools.Graphics.GetCurrentD3DDevice)
        ' Effect and include files named inside the XML are supplied by the LoadEffectFile and
        ' LoadIncludeFile handlers, using the same resource prefix.
        mobjMatSys.LoadEffect(LoadResource("Effects.xml", STR_XMaterialSystem_Tester), D3D.ShaderFlags.None)
        mobjMatSys.LoadMaterial(LoadResource("Materials.xml", STR_XMaterialSystem_Tester))

        '-- Load Gear meshes.
        Dim M As New DXTools.Mesh

        '-- Create and load the mesh.
        DXTools.Graphics.SetVertexFormat(D3D.VertexFormats.Position Or D3D.VertexFormats.Texture1)
        ' The gear resource uses the "DX9Tools_Tester." prefix, unlike the effect and material
        ' files.
        Dim objTempMesh As D3D.Mesh = D3D.Mesh.FromStream(LoadResource("Gear.X", "DX9Tools_Tester."), D3D.MeshFlags.Managed, DXTools.Graphics.GetCurrentD3DDevice)

        '-- Cloning Mesh in case we need to change their format
        M.Mesh = objTempMesh.Clone(D3D.MeshFlags.Managed, D3D.VertexFormats.Position Or D3D.VertexFormats.Texture1, DXTools.Graphics.GetCurrentD3DDevice)

        ' Only the clone is kept, registered as "Gear" for BeginRenderingPass, so the loaded
        ' original can be released.
        objTempMesh.Dispose()
        objTempMesh = Nothing

        DXTools.Meshes.AddMesh("Gear", M)

        '-- Setup ViewPort
        DXTools.Viewports.SetViewportBackgroundColor(System.Drawing.Color.SlateBlue)

        '-- Add Cam.
        DXTools.Cameras.AddCamera("Cam", 0, 0, -150, 0, 0, 0, 0, 1, 0, CSng(Math.PI / 2), 1, 10000)

        '-- VertexDef
        Dim veElems(2) As D3D.VertexElement
        veElems(0) = New D3D.VertexElement(0, 0, D3D.DeclarationType.Float3, D3D.DeclarationMethod.Default, D3D.DeclarationUsage.Position, 0)
        ' Position is three floats of 4 bytes, so texture coordinates start at offset 12, giving
        ' 20 bytes per vertex and matching the Position Or Texture1 format of the cloned mesh.
        veElems(1) = New D3D.VertexElement(0, 12, D3D.DeclarationType.Float2, D3D.DeclarationMethod.Default, D3D.DeclarationUsage.TextureCoordinate, 0)
        veElems(2) = D3D.VertexElement.VertexDeclarationEnd

        '-- Set VertexFormat
        Dim objDevice As D3D.Device = DXTools.Graphics.GetCurrentD3DDevice
        objDevice.VertexDeclaration = New D3D.VertexDeclaration(objDevice, veElems)
    End Sub

    Public Sub LoadTextureHandler(ByVal File As String, ByRef T As DirectX.Direct3D.BaseTexture)

    End Sub

    '-- Private Methods
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

    '-- Public Properties
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to use the MaterialSystem class."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Material System Tester"
    End Function

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to this object.
    ''' </summary>
    Private WithEvents mobjMatSys As xMaterialSystem.MaterialSystem

    Private Sub mobjMatSys_BeginRenderingPass(ByVal sender As Object, ByVal e As xMaterialSystem.RenderPassEventArgs) Handles mobjMatSys.BeginRenderingPass
        ' Draws only subset 0 of the gear on each pass the material system begins.
        DXTools.Meshes.ReturnMesh("Gear").Mesh.DrawSubset(0)
    End Sub

    Private Sub mobjMatSys_LoadEffectFile(ByVal filename As String, ByRef Value As System.IO.Stream) Handles mobjMatSys.LoadEffectFile
        Dim newStream As System.IO.Stream = LoadResource(filename, STR_XMaterialSystem_Tester)
        Value = newStream
    End Sub

    Private Sub mobjMatSys_LoadIncludeFile(ByVal includeType As Microsoft.DirectX.Direct3D.IncludeType, ByVal filename As String, ByRef Value As System.IO.Stream) Handles mobjMatSys.LoadIncludeFile
        Dim newStream As System.IO.Stream = LoadResource(filename, STR_XMaterialSystem_Tester)
        Value = newStream
    End Sub

    Private Sub mobjMatSys_LoadTexture(ByVal File As String, ByRef T As Microsoft.DirectX.Direct3D.BaseTexture, ByRef Cancel As Boolean) Handles mobjMatSys.LoadTexture
        '-- NOTE: The TextureLoader class may not load an image with an 8 bit alpha channel.

        Dim objTexture As D3D.BaseTexture = Nothing

        Try
            ' Only the file name part of the path is used to find the resource. On any failure
            ' Cancel is set and T is left unassigned.
            objTexture = D3D.TextureLoader.FromStream(DXTools.Graphics.GetCurrentD3DDevice, LoadResource(System.IO.Path.GetFileName(File), "DX9Tools_Tester."))
            T = objTexture
        Catch
            Cancel = True
        End Try
    End Sub

    Private Sub mobjMatSys_SetupEffect(ByVal sender As Object, ByVal e As xMaterialSystem.Effect) Handles mobjMatSys.SetupEffect
        Dim objDevice As D3D.Device = DXTools.Graphics.GetCurrentD3DDevice
        Dim matWVP As DirectX.Matrix = DirectX.Matrix.Identity

        ' Combined in world, view, projection order from the device's current transforms, which
        ' SetWorldMatrix and the camera set.
        matWVP = objDevice.Transform.World * objDevice.Transform.View * objDevice.Transform.Projection
        e.Effect.SetValue("WorldViewProjectionMatrix", matWVP)
    End Sub
End Class
