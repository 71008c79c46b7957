Imports DXTools
Imports xMaterialSystem
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class MainForm
    ''' <summary>
    ''' Each GUID keys this form's device, mesh, light or camera in the shared DXTools registries,
    ''' so these keys are unique to this form.
    ''' </summary>
    Private mstrGraphics As String = Guid.NewGuid.ToString
    Private mstrMesh As String = Guid.NewGuid.ToString
    Private mstrLight As String = Guid.NewGuid.ToString
    Private mstrCamera As String = Guid.NewGuid.ToString
    Private WithEvents MS As MaterialSystem
    Private mobjFlyCamera As FlyAroundCamera

    ''' <summary>
    ''' The timer stops first so no tick renders after the mesh, camera or light is removed; the
    ''' device is shut down only after those three are gone.
    ''' </summary>
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        tmrRender.Stop()
        Meshes.RemoveMesh(mstrMesh)
        Cameras.RemoveCamera(mstrCamera)
        Lights.RemoveLight(mstrLight)
        Graphics.ShutdownGraphics(mstrGraphics, True)
        mobjFlyCamera.Dispose()
        mobjFlyCamera = Nothing
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'just to make sure the settings are loaded
        My.Settings.Reload()
        Me.Show()
        ' The material panel gets the same key so it works against this device.
        FfMaterial1.mstrGraphics = mstrGraphics
        Graphics.InitGraphics(mstrGraphics, pbArea, True, 640, 480, Direct3D.Format.X8R8G8B8, DepthFormat.D16, -1, False)
        Graphics.SetCurrentDevice(mstrGraphics)
        With Graphics.ReturnD3DDevice(mstrGraphics)
            'create a handler for device lost
            AddHandler .DeviceLost, AddressOf devlost
            'create a handler for device reset
            AddHandler .DeviceReset, AddressOf devreset
            'create a handler for device resizing
            AddHandler .DeviceResizing, AddressOf devresizing
        End With
        'set the background color of the viewport to the color stored in the settings
        Viewports.SetViewportBackgroundColor("{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}", My.Settings.ViewportBackgroundColor)
        'load a mesh
        GeoHelpers.LoadMesh(mstrMesh, LoadResource("Gear.X"), CustomFFVertex.Format, MeshFlags.Managed)
        'add light
        Lights.AddLight(mstrLight, LightHelpers.CreateDirectionalLight(0, 0, -100, 0, 0, 1, Drawing.Color.White), True)
        'init the material system
        MS = New MaterialSystem(Graphics.ReturnD3DDevice(mstrGraphics))
        'add additional textures
        Dim objGearMesh As DXTools.Mesh = Meshes.ReturnMesh(mstrMesh)
        Dim vecPos As Vector3
        Dim vecSize As Vector3
        Dim aryVerts() As CustomFFVertex = objGearMesh.Mesh.LockVertexBuffer(GetType(CustomFFVertex), LockFlags.None, New Integer() {objGearMesh.Mesh.NumberVertices})
        ' Copy set 0 into sets 1 to 7, so a pass reading any of the eight coordinate sets gets the
        ' gear's own UVs.
        For i As Integer = 0 To aryVerts.Length - 1
            aryVerts(i).Texture1 = aryVerts(i).Texture0
            aryVerts(i).Texture2 = aryVerts(i).Texture0
            aryVerts(i).Texture3 = aryVerts(i).Texture0
            aryVerts(i).Texture4 = aryVerts(i).Texture0
            aryVerts(i).Texture5 = aryVerts(i).Texture0
            aryVerts(i).Texture6 = aryVerts(i).Texture0
            aryVerts(i).Texture7 = aryVerts(i).Texture0
        Next
        Geometry.ComputeBoundingBox(aryVerts, CustomFFVertex.Format, vecPos, vecSize)
        objGearMesh.Mesh.UnlockVertexBuffer()
        'Setup the camera for the mesh
        Dim boundsize As Vector3 = Vector3.Subtract(vecSize, vecPos)
        ' The first triple equals boundsize except that Z is reduced by the box width. For (4,2,2)
        ' that gives (4,2,-2) against (4,2,2). PI / 2 is 90 degrees.
        Cameras.AddCamera(mstrCamera, boundsize.X, boundsize.Y, (boundsize.Z - (vecSize.X - vecPos.X)), boundsize.X, boundsize.Y, boundsize.Z, 0, 1, 0, CSng(Math.PI / 2), 1, 10000, True)
        mobjFlyCamera = New FlyAroundCamera(pbArea, mstrCamera, 8, Windows.Forms.MouseButtons.Left)
        'start the rendering time
        tmrRender.Start()

    End Sub
    Private Sub devlost(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub devreset(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only the selected tab's material reloads its pass textures here; materials in other tabs
        ' are not touched.
        Dim objTab As CustomTabPage = tcFiles.SelectedTab
        If objTab IsNot Nothing Then
            Dim objMat As BaseMaterial = MS.Materials(objTab.Material)
            If TypeOf objMat Is xMaterialSystem.FFMaterial Then
                Dim objFFMat As xMaterialSystem.FFMaterial = objMat
                For Each objPass As CustomFFRenderPass In objFFMat.Passes
                    objPass.ReloadTexture(mstrGraphics)
                Next
                objFFMat = Nothing
            ElseIf TypeOf objMat Is xMaterialSystem.Material Then
            End If
        End If
    End Sub

    Private Sub devresizing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    End Sub

    ''' <summary>
    ''' Searches every loaded assembly for PrePend &amp; ResourceName. The first match wins, and
    ''' Nothing means no assembly has it.
    ''' </summary>
    Private Function LoadResource(ByVal ResourceName As String, Optional ByVal PrePend As String = "xMaterialSystemEditor.") As System.IO.MemoryStream
        Dim stmFileStream As System.IO.Stream = Nothing
        Dim intFileLength As Integer
        Dim aryFileData() As Byte
        Dim intBytesRead As Integer

        'locate the resource
        For Each objAssembly As System.Reflection.Assembly In System.AppDomain.CurrentDomain.GetAssemblies
            stmFileStream = objAssembly.GetManifestResourceStream(PrePend & ResourceName)
            If stmFileStream IsNot Nothing Then
                Exit For
            End If
        Next
        'exit if not found
        If stmFileStream Is Nothing Then
            Return Nothing
        End If
        'calc the length of the resource
        intFileLength = stmFileStream.Length
        'setup the byte array
        ReDim aryFileData(intFileLength - 1)
        'load the resource int the byte array
        intBytesRead = stmFileStream.Read(aryFileData, 0, stmFileStream.Length)
        stmFileStream.Close()
        'return the memory stream
        Return New System.IO.MemoryStream(aryFileData, 0, intBytesRead)
    End Function
    ''' <summary>
    ''' Renders one frame per tick. Lights and camera are applied before the scene begins so the
    ''' material draws with them.
    ''' </summary>
    Private Sub tmrRender_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRender.Tick
        Dim objMatrix As Matrix = Matrix.Identity

        'setup the world matrix
        objMatrix.Multiply(Matrix.Scaling(1, 1, 1))
        objMatrix.Multiply(Matrix.RotationYawPitchRoll(0, 0, 0))
        ' Scaling and rotation are identities, so only this translation counts; a 371x360 client
        ' area gives (185.5, 180, 0).
        objMatrix.Multiply(Matrix.Translation(pbArea.ClientRectangle.Width / 2, pbArea.ClientSize.Height / 2, 0))
        GraphicsHelpers.SetWorldMatrix(mstrGraphics, objMatrix)
        'turn on lighting
        Lights.EnableLighting(mstrGraphics, True)
        'set the ambient light color
        Lights.SetAmbientLighting(mstrGraphics, Drawing.Color.White)
        'apply lights
        Lights.ApplyEnabledLights()
        'set the veiw and projection matricies
        Cameras.ApplyCamera(mstrCamera)
        Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
        ' With no tabs open, the material name passed is String.Empty.
        MS.RenderEffect(GetCurrentMaterial)
        Graphics.EndScene(True, Direct3D.Filter.None, -1)

    End Sub
    ''' <summary>
    ''' Assumes every tab is a CustomTabPage; any other page type makes the CType throw.
    ''' </summary>
    Private Function GetCurrentMaterial() As String
        If tcFiles.TabCount = 0 Then Return String.Empty
        Return CType(tcFiles.SelectedTab, CustomTabPage).Material
    End Function
    ''' <summary>
    ''' Each pass the material system begins draws the gear once; these handlers only supply the
    ''' geometry.
    ''' </summary>
    Private Sub MS_BeginFFRenderingPass(ByVal sender As Object, ByVal e As xMaterialSystem.FFRenderPassEventArgs) Handles MS.BeginFFRenderingPass
        DXTools.DrawingHelpers.DrawMesh(mstrMesh, False, False)
    End Sub

    Private Sub MS_BeginRenderingPass(ByVal sender As Object, ByVal e As xMaterialSystem.RenderPassEventArgs) Handles MS.BeginRenderingPass
        DXTools.DrawingHelpers.DrawMesh(mstrMesh, False, False)
    End Sub

    Private Sub MS_LoadEffectFile(ByVal filename As String, ByRef Value As System.IO.Stream) Handles MS.LoadEffectFile
    End Sub

    Private Sub MS_LoadIncludeFile(ByVal includeType As Direct3D.IncludeType, ByVal filename As String, ByRef Value As System.IO.Stream) Handles MS.LoadIncludeFile
    End Sub

    Private Sub MS_LoadTexture(ByVal File As String, ByRef T As Direct3D.BaseTexture, ByRef Cancel As Boolean) Handles MS.LoadTexture
    End Sub

    Private Sub MS_SetupEffect(ByVal sender As Object, ByVal e As xMaterialSystem.Effect) Handles MS.SetupEffect
    End Sub
    Private Sub NewToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripButton.Click
        NewToolStripMenuItem_Click(sender, e)
    End Sub
    Private Sub NewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
        Using objCreateForm As New NewMaterial
            If objCreateForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim objTab As New CustomTabPage
                Dim objFFMat As xMaterialSystem.FFMaterial
                tcFiles.TabPages.Add(objTab)
                objTab.Material = GetUniqueMaterialMame()
                objTab.Text = objTab.Material
                ' Hidden first so a new shader material does not leave the previous material's FF
                ' panel showing.
                FfMaterial1.Hide()
                If objCreateForm.rdoFFMaterial.Checked Then
                    objFFMat = New xMaterialSystem.FFMaterial
                    MS.Materials.Add(objTab.Material, objFFMat)
                    FfMaterial1.Show()
                    FfMaterial1.Material = objFFMat
                End If
                If objCreateForm.rdoMaterial.Checked Then
                    MS.Materials.Add(objTab.Material, New xMaterialSystem.Material)
                End If
                tcFiles.SelectedTab = objTab
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Yields "Untitled", then "Untitled0", "Untitled1" and so on; with "Untitled" and "Untitled0"
    ''' taken it returns "Untitled1".
    ''' </summary>
    Private Function GetUniqueMaterialMame() As String
        If MS.Materials.ContainsKey("Untitled") Then
            Dim intMatCount As Integer
            Do While MS.Materials.ContainsKey("Untitled" & intMatCount.ToString)
                intMatCount += 1
            Loop
            Return "Untitled" & intMatCount.ToString
        Else
            Return "Untitled"
        End If
    End Function
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub tcFiles_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tcFiles.Selected
        Dim objTab As CustomTabPage
        Select Case e.Action
            Case TabControlAction.Selected
                objTab = e.TabPage
                ' The side panel edits the selected tab's material; only fixed-function materials
                ' have one. A tab is selected while it is added, before its material is set.
                If objTab IsNot Nothing AndAlso objTab.Material IsNot Nothing Then
                    Dim objFFMat As xMaterialSystem.FFMaterial = TryCast(MS.Materials(objTab.Material), xMaterialSystem.FFMaterial)
                    FfMaterial1.Visible = objFFMat IsNot Nothing
                    If objFFMat IsNot Nothing Then FfMaterial1.Material = objFFMat
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Clicks move focus to the viewport, away from the tabs and side panel.
    ''' </summary>
    Private Sub pbArea_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbArea.MouseDown
        pbArea.Focus()
    End Sub

    Private Sub pbArea_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbArea.MouseUp
        pbArea.Focus()
    End Sub
End Class
