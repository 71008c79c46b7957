Imports NUnit.Framework
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

<TestFixture>
Public Class MaterialTests

    Private Shared ReadOnly DataDir As String = IO.Path.Combine("Data", "material")
    Private mobjForm As Form
    Private mobjDevice As Device
    Private mobjTexture As Texture
    Private mobjEvents As List(Of String)
    Private mobjSetupEffect As xMaterialSystem.Effect
    ''' <summary>
    ''' WithEvents lets the Handles clauses below answer the material system's load requests and
    ''' record its render events in mobjEvents.
    ''' </summary>
    Private WithEvents MS As xMaterialSystem.MaterialSystem

    <SetUp>
    Public Sub SetUp()
        mobjForm = New Form
        Dim pp As New PresentParameters
        pp.Windowed = True
        pp.SwapEffect = SwapEffect.Discard
        mobjDevice = New Device(0, DeviceType.Hardware, mobjForm, CreateFlags.SoftwareVertexProcessing, pp)
        ' This 4 by 4 managed texture is what the LoadTexture handler returns for Handler.png, so
        ' the tests can compare it by reference.
        mobjTexture = New Texture(mobjDevice, 4, 4, 1, Usage.None, Format.A8R8G8B8, Pool.Managed)
        mobjEvents = New List(Of String)
        MS = New xMaterialSystem.MaterialSystem(mobjDevice)
    End Sub

    <TearDown>
    Public Sub TearDown()
        ' MS is cleared before the device is disposed, which detaches the WithEvents handlers from
        ' the old material system.
        MS = Nothing
        mobjDevice.Dispose()
        mobjForm.Dispose()
    End Sub

    <Test>
    Public Sub ShaderMaterialLoadsAndRendersOnePassAtATime()
        ' Effect files named in Effects.xml are opened through the LoadEffectFile handler below,
        ' relative to DataDir.
        MS.LoadEffect(IO.File.OpenRead(IO.Path.Combine(DataDir, "Effects.xml")), ShaderFlags.None)
        MS.LoadMaterial(IO.File.OpenRead(IO.Path.Combine(DataDir, "Materials.xml")))
        Assert.IsTrue(MS.EffectExists("Tinted"))
        Assert.AreEqual(1, MS.GetMaterial("Orange").Parameters.Count)

        MS.RenderEffect(Me, "Orange", FX.None)
        ' The texture is requested first, then the effect is set up, and a single pass is begun.
        Assert.AreEqual(New String() {"texture Handler.png", "setup", "pass"}, mobjEvents.ToArray())
        ' The effect recorded by the SetupEffect handler exposes the Direct3D effect whose
        ' technique and parameters the material set.
        Dim Eff As Direct3D.Effect = mobjSetupEffect.Effect
        Assert.AreEqual("Tint", Eff.Technique.Name)
        Assert.AreEqual(New ColorValue(1.0F, 0.2F, 0.0F, 1.0F), Eff.GetValueColor("TintColor"))
        Assert.AreEqual(0.5F, Eff.GetValueFloat("Strength"))
        ' AreSame confirms that the handler's texture object itself was bound.
        Assert.AreSame(mobjTexture, Eff.GetValue("BaseTexture"))

        ' A material that sets parameters for its second pass only renders too.
        MS.LoadMaterial(New IO.MemoryStream(Text.Encoding.UTF8.GetBytes("<material><name>Late</name><effect>Tinted</effect><pass index=""1""><Strength type=""float"" value=""0.5""/></pass></material>")))
        mobjEvents.Clear()
        MS.RenderEffect(Me, "Late", FX.None)
        CollectionAssert.Contains(mobjEvents, "pass")
    End Sub

    <Test>
    Public Sub FixedFunctionMaterialAppliesEveryPass()
        ' This overload takes a path, so textures that no handler supplies can be read from the
        ' material file's folder.
        MS.LoadMaterial(IO.Path.Combine(DataDir, "FFMaterials.xml"))
        Dim Mat As xMaterialSystem.FFMaterial = MS.GetFFMaterial("TwoStages")
        Assert.AreEqual(2, Mat.Passes.Count)
        With Mat.Passes(0)
            Assert.AreSame(mobjTexture, .Texture)
            Assert.AreEqual(TextureOperation.SelectArg1, .ColorOperation)
            Assert.AreEqual(TextureArgument.TextureColor, .ColorArgument1)
            ' Colours are compared as ARGB values, because Color's own equality also compares
            ' whether a colour is named.
            Assert.AreEqual(Drawing.Color.Red.ToArgb(), .Diffuse.ToArgb())
            Assert.AreEqual(8.0F, .SpecularSharpness)
        End With
        ' No handler gave Beside.png: it is read from beside the material file. A pass without
        ' repeat maps its texture once.
        With Mat.Passes(1)
            Assert.IsNotNull(.Texture)
            Assert.AreEqual(TextureOperation.Modulate, .ColorOperation)
            Assert.AreEqual(New Vector2(1, 1), .TextureRepeat)
        End With

        mobjEvents.Clear()
        MS.RenderEffect(Me, "TwoStages")
        ' One draw per pass, each after its stage is set.
        Assert.AreEqual(New String() {"ff 1", "ff 2"}, mobjEvents.ToArray())
        ' State from the last pass stays on the device, so stage 1's colour operation is still
        ' Modulate.
        Assert.AreEqual(TextureOperation.Modulate, mobjDevice.TextureState(1).ColorOperation)
        Dim Tex0 As Matrix = mobjDevice.Transform.Texture0
        ' In a Direct3D texture matrix, M11 and M22 scale and M41 and M42 translate. Stage 0 is
        ' therefore scaled by 2 and 3 and shifted by 0.5 and 0.25.
        Assert.AreEqual(New Single() {2, 3, 0.5F, 0.25F}, New Single() {Tex0.M11, Tex0.M22, Tex0.M41, Tex0.M42})
    End Sub

    Private Sub MS_LoadEffectFile(ByVal filename As String, ByRef Value As IO.Stream) Handles MS.LoadEffectFile
        ' The file name is taken as relative to DataDir, and the opened stream goes back through
        ' the ByRef Value.
        Value = IO.File.OpenRead(IO.Path.Combine(DataDir, filename))
    End Sub

    Private Sub MS_LoadTexture(ByVal File As String, ByRef T As BaseTexture, ByRef Cancel As Boolean) Handles MS.LoadTexture
        mobjEvents.Add("texture " & File)
        ' Only Handler.png is answered. For any other name, T stays as given and Cancel is
        ' untouched, so the material system loads that file itself.
        If File = "Handler.png" Then T = mobjTexture
    End Sub

    Private Sub MS_SetupEffect(ByVal sender As Object, ByVal e As xMaterialSystem.Effect) Handles MS.SetupEffect
        mobjEvents.Add("setup")
        mobjSetupEffect = e
    End Sub

    Private Sub MS_BeginRenderingPass(ByVal sender As Object, ByVal e As xMaterialSystem.RenderPassEventArgs) Handles MS.BeginRenderingPass
        mobjEvents.Add("pass")
    End Sub

    Private Sub MS_BeginFFRenderingPass(ByVal sender As Object, ByVal e As xMaterialSystem.FFRenderPassEventArgs) Handles MS.BeginFFRenderingPass
        Dim Stages As Integer = 0
        ' This counts the textures bound on stages 0 and 1 as the pass begins, which gives the
        ' number after "ff" in the log.
        If mobjDevice.GetTexture(0) IsNot Nothing Then Stages += 1
        If mobjDevice.GetTexture(1) IsNot Nothing Then Stages += 1
        mobjEvents.Add("ff " & Stages)
    End Sub

End Class
