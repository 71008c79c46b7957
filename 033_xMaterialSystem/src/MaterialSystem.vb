' Loads effect and material definitions from XML and renders with them on a Direct3D device. Each
' effect is compiled into mobjD3DEffects under a generated GUID and wrapped in an Effect stored by
' its XML name in mobjEffects. Materials refer to effects by that XML name, so an effect must be
' loaded before any shader material that uses it. Shader materials keep one recorded parameter
' block per pass index, applied by RenderEffect. Fixed-function materials keep FFRenderPass
' objects applied one per texture stage. The host supplies textures, effect streams and include
' files through events, and draws its geometry in a per-pass event; Dispose releases pools,
' materials and both effect dictionaries.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.IO
Imports System.Xml


Partial Public Class MaterialSystem
    Implements IDisposable

#Region "Properties"


#Region "Variables"

    ''' <summary>
    ''' Keyed by pool name. Effects that name the same pool share one instance. LoadEffect(Node)
    ''' creates pools on first use; the Key overloads only look them up.
    ''' </summary>
    Private mobjPools As Dictionary(Of String, Direct3D.EffectPool)
    ''' <summary>
    ''' Keyed by the effect's XML name, which is what Material.Effect holds. Each wrapper's
    ''' EffectName is the GUID key of its compiled effect in mobjD3DEffects.
    ''' </summary>
    Protected Friend mobjEffects As Dictionary(Of String, Effect)
    ''' <summary>
    ''' Keys are either GUIDs from the XML path or caller keys from the Key overloads. Effects
    ''' loaded by key get no wrapper in mobjEffects, so materials cannot refer to them.
    ''' </summary>
    Protected Friend mobjD3DEffects As Dictionary(Of String, Direct3D.Effect)

    ''' <summary>
    ''' Holds both FFMaterial and Material, so lookups cast to the kind they need. Each name appears
    ''' once.
    ''' </summary>
    Protected Friend mobjMaterials As Dictionary(Of String, BaseMaterial)

    Protected Friend mobjDevice As Direct3D.Device

    ''' <summary>
    ''' WithEvents so mobjIncLoader_LoadIncludeFile can forward its event to the host. The same
    ''' loader is passed to every effect compile.
    ''' </summary>
    Protected Friend WithEvents mobjIncLoader As IncludeLoader
    Protected Friend msngDefaultColor As Direct3D.ColorValue
    Protected Friend mstrDefaultTechnique As String

#End Region

#End Region

    ''' <summary>
    ''' Effects are compiled and textures created on this device.
    ''' </summary>
    Public Sub New(ByVal Device As Direct3D.Device)
        ' All dictionaries are created here, so lookups never meet Nothing until Dispose clears
        ' them.
        mobjDevice = Device
        mobjPools = New Dictionary(Of String, Direct3D.EffectPool)
        mobjEffects = New Dictionary(Of String, Effect)
        mobjD3DEffects = New Dictionary(Of String, Direct3D.Effect)
        mobjMaterials = New Dictionary(Of String, BaseMaterial)
        mobjIncLoader = New IncludeLoader
    End Sub

#Region "Functions"
    ''' <summary>
    ''' Each "pass" child goes to the ParsePass overload for the material's runtime type, compared
    ''' trimmed and case-insensitively. Path is forwarded only for fixed-function passes, because
    ''' only they fall back to loading texture files from disk. Other material types are skipped
    ''' without error.
    ''' </summary>
    Protected Friend Sub ParsePasses(ByVal Node As XmlNode, ByVal Mat As BaseMaterial, ByVal Path As String)

        For Each Child As XmlNode In Node.ChildNodes
            If Child.Name.Trim.ToLower = "pass" Then
                If TypeOf Mat Is FFMaterial Then
                    ParsePass(Child, CType(Mat, FFMaterial), Path)
                ElseIf TypeOf Mat Is Material Then
                    ParsePass(Child, CType(Mat, Material))
                End If
            End If
        Next Child

    End Sub

    ''' <summary>
    ''' A value with a comma is rejected because Enum.Parse would otherwise combine it as flags. A
    ''' numeric string such as "4" is cast as it is, with no check that it names a member. A name is
    ''' matched ignoring case. On False, Op keeps its previous value; callers ignore the result, so
    ''' bad input leaves the pass default.
    ''' </summary>
    Private Function SetTextureOp(ByRef Op As Direct3D.TextureOperation, ByVal Val As String) As Boolean

        If Val.Contains(",") Then Return False

        If IsNumeric(Val) Then
            Op = CInt(Val)
        Else
            Dim temp As TextureOperation
            Try
                temp = CInt(System.Enum.Parse(GetType(TextureOperation), Val, True))
            Catch
                Return False
            End Try

            Op = temp

        End If

        Return True
    End Function

    ''' <summary>
    ''' Follows the same rules as SetTextureOp, but for TextureArgument: commas are rejected,
    ''' numbers are cast unchecked, names are matched ignoring case, and Arg is unchanged on
    ''' failure.
    ''' </summary>
    Private Function SetTextureArg(ByRef Arg As Direct3D.TextureArgument, ByVal Val As String) As Boolean
        If Val.Contains(",") Then Return False
        If IsNumeric(Val) Then
            Arg = CInt(Val)
        Else

            Dim temp As TextureArgument

            Try
                temp = CInt(System.Enum.Parse(GetType(TextureArgument), Val, True))
            Catch
                Return False
            End Try

            Arg = temp

        End If

        Return True
    End Function


    ''' <summary>
    ''' Reads the attributes r, g, b and a (or red, green, blue, alpha) on a 0 to 255 scale, as
    ''' xFrippery layouts write colours; a missing channel is 0 and a missing alpha is opaque.
    ''' Returns False when the element has none of them.
    ''' </summary>
    Protected Friend Function ParseColorAttributes(ByVal Node As XmlNode, ByRef Value As ColorValue) As Boolean
        ' A starts at 255 so a missing alpha scales to 1.0. R, G and B start at 0.
        Dim R, G, B As Single
        Dim A As Single = 255
        Dim Found As Boolean = False

        ' Or, unlike OrElse, evaluates both lookups, so when both "r" and "red" are present the
        ' later "red" wins. Found collects hits across all four channels. For example, r="255"
        ' g="128" gives (1.0, about 0.502, 0, 1.0).
        Found = ParseForAttributeValue(Node, "r", R) Or ParseForAttributeValue(Node, "red", R) Or Found
        Found = ParseForAttributeValue(Node, "g", G) Or ParseForAttributeValue(Node, "green", G) Or Found
        Found = ParseForAttributeValue(Node, "b", B) Or ParseForAttributeValue(Node, "blue", B) Or Found
        Found = ParseForAttributeValue(Node, "a", A) Or ParseForAttributeValue(Node, "alpha", A) Or Found

        ' When nothing is found, Value is left untouched and the caller keeps its previous colour.
        If Found Then Value = New ColorValue(R / 255.0F, G / 255.0F, B / 255.0F, A / 255.0F)
        Return Found
    End Function

    ''' <summary>
    ''' Reads one fixed-function pass. Its index is its texture stage, so passes are numbered 0, 1,
    ''' 2... in order. Child elements carry the names of the FFRenderPass properties: the stage
    ''' operations and arguments as TextureOperation/TextureArgument names or numbers, the colours
    ''' Diffuse/Ambient/Emissive/Specular as colour attributes, SpecularSharpness value="",
    ''' TextureRepeat and TextureOffset u="" v="", and Texture with a file name. The texture comes
    ''' from the LoadTexture event; when no handler supplies one, a file of that name beside the
    ''' material file (Path) is loaded.
    ''' </summary>
    Protected Friend Sub ParsePass(ByVal Node As XmlNode, ByVal Mat As FFMaterial, ByVal Path As String)
        If Not Node.Name.ToLower.Trim = "pass" Then Exit Sub

        ' Index must equal the current pass count. With two passes already loaded, index 2 is
        ' accepted, 1 throws as a duplicate and 3 throws as out of order. A non-numeric index
        ' leaves the seed of -1, so it is rejected as negative.
        Dim Index As Integer = -1
        If Not ParseForAttributeValue(Node, "index", Index) Then
            Throw New ArgumentNullException("index", "No index attribute could be aquired from the pass element.")
        ElseIf Index < 0 Then
            Throw New ArgumentOutOfRangeException("index", "The index value for the pass was less then 0. Pass indexes need to be greater than or equal to zero.")
        ElseIf Index < Mat.Passes.Count Then
            Throw New ArgumentException("A pass with the same index has already been added.", "Index")
        ElseIf Index > Mat.Passes.Count Then
            Throw New ArgumentOutOfRangeException("index", "Fixed function passes are texture stages and need to be numbered 0, 1, 2... in order.")
        End If

        Dim FFPass As New FFRenderPass
        For Each Child As XmlNode In Node.ChildNodes
            ' Operations, arguments and the texture name come from the element text. Colours,
            ' sharpness and vectors come from attributes instead.
            Dim Val As String = Child.InnerText.Trim
            Dim CVal As ColorValue
            Dim U, V As Single

            Select Case Child.Name.ToLower.Trim
                ' The result is ignored, so an unparsable value leaves the FFRenderPass default in
                ' place.
                Case "coloroperation" : SetTextureOp(FFPass.mintColorOperation, Val)
                Case "alphaoperation" : SetTextureOp(FFPass.mintAlphaOperation, Val)
                Case "colorargument0" : SetTextureArg(FFPass.mintColorArgument0, Val)
                Case "colorargument1" : SetTextureArg(FFPass.mintColorArgument1, Val)
                Case "colorargument2" : SetTextureArg(FFPass.mintColorArgument2, Val)
                Case "alphaargument0" : SetTextureArg(FFPass.mintAlphaArgument0, Val)
                Case "alphaargument1" : SetTextureArg(FFPass.mintAlphaArgument1, Val)
                Case "alphaargument2" : SetTextureArg(FFPass.mintAlphaArgument2, Val)
                Case "resultargument" : SetTextureArg(FFPass.mintResultArgument, Val)
                Case "diffuse" : If ParseColorAttributes(Child, CVal) Then FFPass.D3DMaterial.DiffuseColor = CVal
                Case "ambient" : If ParseColorAttributes(Child, CVal) Then FFPass.D3DMaterial.AmbientColor = CVal
                Case "emissive" : If ParseColorAttributes(Child, CVal) Then FFPass.D3DMaterial.EmissiveColor = CVal
                Case "specular" : If ParseColorAttributes(Child, CVal) Then FFPass.D3DMaterial.SpecularColor = CVal
                Case "specularsharpness"
                    ' Seeded with the current value, so a non-numeric value attribute leaves
                    ' sharpness unchanged.
                    Dim S As Single = FFPass.SpecularSharpness
                    If ParseForAttributeValue(Child, "value", S) Then FFPass.SpecularSharpness = S
                Case "texturerepeat"
                    ' U and V are seeded from the current vector, so an element with only u="2"
                    ' changes X and keeps Y.
                    U = FFPass.mobjTextureRepeat.X : V = FFPass.mobjTextureRepeat.Y
                    ParseForAttributeValue(Child, "u", U)
                    ParseForAttributeValue(Child, "v", V)
                    FFPass.mobjTextureRepeat = New Vector2(U, V)
                ' Both spellings of the element name are accepted.
                Case "textureoffset", "textureoffsett"
                    U = FFPass.mobjTextureOffset.X : V = FFPass.mobjTextureOffset.Y
                    ParseForAttributeValue(Child, "u", U)
                    ParseForAttributeValue(Child, "v", V)
                    FFPass.mobjTextureOffset = New Vector2(U, V)
                Case "texture"
                    Dim T As BaseTexture = Nothing
                    Dim Cancel As Boolean = False

                    ' As for shader passes, exceptions from the host's handler are swallowed and
                    ' Cancel leaves the pass without a texture.
                    Try
                        RaiseEvent LoadTexture(Val, T, Cancel)
                    Catch
                    End Try

                    ' When the handler supplies nothing and no file exists beside the material,
                    ' mobjTexture becomes Nothing. A later texture element therefore replaces an
                    ' earlier one either way.
                    If Not Cancel Then
                        If T Is Nothing AndAlso System.IO.File.Exists(System.IO.Path.Combine(Path, Val)) Then
                            T = TextureLoader.FromFile(mobjDevice, System.IO.Path.Combine(Path, Val))
                        End If
                        FFPass.mobjTexture = T
                    End If
            End Select
        Next Child

        ' Appended last, so its list position equals the index checked above.
        Mat.Passes.Add(FFPass)
    End Sub

    ''' <summary>
    ''' Records the values in one pass's children as a parameter block and stores it in
    ''' Mat.Parameters under the pass index. RenderEffect applies that block before BeginPass for
    ''' the same index. Indexes need not be contiguous here, unlike fixed-function passes.
    ''' Mat.Effect must already be a key of mobjEffects or the lookup below throws; LoadMaterial
    ''' checks this first.
    ''' </summary>
    Protected Friend Sub ParsePass(ByVal Node As XmlNode, ByVal Mat As Material)
        If Not Node.Name.ToLower.Trim = "pass" Then Exit Sub

        Dim Eff As Direct3D.Effect = Nothing
        Eff = Me.mobjEffects(Mat.Effect).Effect

        Dim Index As Integer = -1
        If Not ParseForAttributeValue(Node, "index", Index) Then
            Throw New ArgumentNullException("index", "No index attribute could be aquired from the pass element.")
        ElseIf Index < 0 Then
            Throw New ArgumentOutOfRangeException("index", "The index value for the pass was less then 0. Pass indexes need to be greater than or equal to zero.")
        ElseIf Mat.Parameters.ContainsKey(Index) Then
            Throw New ArgumentException("A pass with the same index has already been added.", "Index")
        End If

        Dim ParmCount As Integer = 0
        For Each ParamNode As XmlNode In Node.ChildNodes
            ' Child element names are the effect's top-level parameter names, since the parent
            ' handle passed is Nothing. Children whose name yields no handle are skipped.
            Dim EH As Direct3D.EffectHandle = Eff.GetParameter(Nothing, ParamNode.Name)

            If Not EH Is Nothing Then

                Dim TypeVal As String = String.Empty

                ' A missing type attribute gives an empty string, which matches no case, so the
                ' child is skipped.
                TypeVal = DoGetAttributeValue(ParamNode, "type")

                Select Case TypeVal.Trim.ToLower
                    Case "color"
                        ' The block is begun on the first recognised parameter only, so a pass
                        ' without any records nothing. ParmCount also grows when the value fails
                        ' to parse, so a recorded block can set fewer values than it counts.
                        If ParmCount = 0 Then Eff.BeginParameterBlock()

                        Dim CVal As ColorValue

                        If ParseColorAttributes(ParamNode, CVal) Then
                            Eff.SetValue(EH, CVal)
                        End If
                        ParmCount += 1

                    Case "float", "single"
                        If ParmCount = 0 Then Eff.BeginParameterBlock()

                        Dim FVal As Single = 0.0F
                        If ParseForAttributeValue(ParamNode, "value", FVal) Then
                            Eff.SetValue(EH, FVal)
                        End If

                        ParmCount += 1

                    Case "texture", "image", "bitmap"
                        If ParmCount = 0 Then Eff.BeginParameterBlock()

                        ' Raise the new thing!
                        Dim t As BaseTexture = Nothing
                        Dim Cancel As Boolean = False

                        Try
                            ' The raw, untrimmed element text is the name. There is no file
                            ' fallback here: if the handler returns nothing and does not cancel,
                            ' Nothing is set on the parameter.
                            RaiseEvent LoadTexture(ParamNode.InnerText, t, Cancel)
                        Catch
                        End Try

                        If Not Cancel Then
                            Eff.SetValue(EH, t)
                        End If
                        ParmCount += 1

                End Select

            End If

        Next ParamNode

        ' EndParameterBlock runs only if a block was begun, keeping Begin and End paired. A pass
        ' with no recognised parameters gets no Parameters entry, and nothing is applied for that
        ' index.
        If ParmCount > 0 Then
            Dim Parm As Direct3D.EffectHandle
            Parm = Eff.EndParameterBlock
            Mat.Parameters.Add(Index, Parm)

        End If

    End Sub

    ''' <summary>
    ''' Reads the pixel and vertex shader descriptions from a pass's children into new Shader
    ''' objects returned ByRef. If a kind appears twice, the later element wins.
    ''' </summary>
    Protected Friend Sub ParseEffectPasses(ByVal Node As XmlNode, ByRef VertexShader As Shader, ByRef _
                                           PixelShader As Shader)
        If Not Node.Name.ToLower.Trim = "pass" Then Exit Sub

        Dim Eff As Direct3D.Effect = Nothing

        Dim Index As Integer = -1
        If Not ParseForAttributeValue(Node, "index", Index) Then
            Throw New ArgumentNullException("index", "No index attribute could be aquired from the pass element.")
        ElseIf Index = -1 Then
            Throw New ArgumentOutOfRangeException("index", "The index value for the pass was less then 1. Pass indexes need to be greater than or equal to zero.")
        End If

        Dim TmpVS As Shader = Nothing
        Dim TmpPS As Shader = Nothing

        For Each ParamNode As XmlNode In Node.ChildNodes
            Select Case ParamNode.Name.ToLower.Trim
                Case "pixelshader", "ps"
                    ParseShader(ParamNode, TmpPS)
                Case "vertexshader", "vs"
                    ParseShader(ParamNode, TmpVS)
            End Select
        Next ParamNode

        ' Both outputs are always overwritten, so a shader kind absent from the pass comes back as
        ' Nothing.
        VertexShader = TmpVS
        PixelShader = TmpPS

    End Sub


    ''' <summary>
    ''' Attribute names are compared trimmed and ignoring case, and the first match wins. A missing
    ''' attribute and an empty value both give String.Empty, and every ParseForAttributeValue
    ''' overload treats both as absent.
    ''' </summary>
    Friend Function DoGetAttributeValue(ByVal Node As XmlNode, ByVal Name As String) As String
        Dim Result As String = String.Empty
        For Each Att As XmlAttribute In Node.Attributes
            Dim val As String = Att.Name.Trim.ToLower
            If val = Name.Trim.ToLower Then
                Result = Att.Value
                Exit For
            End If
        Next Att
        Return Result
    End Function

    ''' <summary>
    ''' CBool accepts "True"/"False" in any case and numeric text, where "0" is False and other
    ''' numbers are True. Text like "yes" throws InvalidCastException.
    ''' </summary>
    Protected Friend Function ParseForAttributeValue(ByVal Node As XmlNode, ByVal Name As String, ByRef Value As _
                                                     Boolean) As Boolean
        Dim StrVal As String
        StrVal = DoGetAttributeValue(Node, Name)

        If StrVal = String.Empty Then
            Return False
        End If

        Value = CBool(StrVal)
        Return True
    End Function

    ''' <summary>
    ''' Returns True whenever the attribute is present, even if its text is not numeric; in that
    ''' case Value keeps what the caller passed in. That is why callers seed Value, as ParsePass
    ''' seeds the index with -1. CInt rounds to even, so "2.5" gives 2.
    ''' </summary>
    Protected Friend Function ParseForAttributeValue(ByVal Node As XmlNode, ByVal Name As String, ByRef Value As _
                                                     Integer) As Boolean

        Dim StrVal As String
        StrVal = DoGetAttributeValue(Node, Name)

        If StrVal = String.Empty Then
            Return False
        End If

        Dim IntVal As Integer = Value
        If IsNumeric(StrVal) Then IntVal = CInt(StrVal)

        Value = IntVal

        Return True
    End Function

    ''' <summary>
    ''' Follows the same rule as the Integer overload: present but non-numeric text returns True and
    ''' keeps the seed. For example, "abc" keeps the old value and "0.5" sets 0.5. IsNumeric and
    ''' CSng both follow the current culture.
    ''' </summary>
    Protected Friend Function ParseForAttributeValue(ByVal Node As XmlNode, ByVal Name As String, ByRef Value As _
                                                     Single) As Boolean

        Dim StrVal As String
        StrVal = DoGetAttributeValue(Node, Name)

        If StrVal = String.Empty Then
            Return False
        End If

        Dim SngVal As Single = Value
        If IsNumeric(StrVal) Then SngVal = CSng(StrVal)

        Value = SngVal

        Return True
    End Function

    ''' <summary>
    ''' Collects the version, file and entrymethod child texts, untrimmed, with the last of each
    ''' winning. New Version throws when the version text is missing, empty or not dotted numbers
    ''' such as "2.0".
    ''' </summary>
    Protected Friend Function ParseShader(ByVal Node As XmlNode, ByRef S As Shader) As Boolean

        Dim Version As String = String.Empty
        Dim FileName As String = String.Empty
        Dim EntryMethod As String = String.Empty

        For Each Child As XmlNode In Node.ChildNodes
            Select Case Child.Name.Trim.ToLower
                Case "version"
                    Version = Child.InnerText
                Case "file"
                    FileName = Child.InnerText
                Case "entrymethod"
                    EntryMethod = Child.InnerText
                Case Else
                    'Nothing...
            End Select
        Next Child

        ' Set the properties of the shader
        Dim SH As New Shader
        SH.mobjVersion = New Version(Version)
        SH.mstrFile = FileName
        SH.mstrEntryMethod = EntryMethod

        S = SH
    End Function

#End Region

#Region "Effect Loading"


    ''' <summary>
    ''' The reader is closed in Finally, so the file is released even when parsing or compiling
    ''' throws.
    ''' </summary>
    Public Overloads Sub LoadEffect(ByVal FXFile As String, Optional ByVal Flags As Direct3D.ShaderFlags = _
                          Direct3D.ShaderFlags.None)
        Dim SR As StreamReader = New StreamReader(FXFile)

        Try
            LoadEffect(SR.BaseStream, Flags)
        Finally
            SR.Close()
            SR.Dispose()
            SR = Nothing
        End Try
    End Sub

    Public Overloads Sub LoadEffect(ByVal FileStream As System.IO.Stream, Optional ByVal Flags As Direct3D.ShaderFlags = _
                          Direct3D.ShaderFlags.None)
        Dim Doc As New XmlDocument
        ' With no resolver, DTDs and external entities named in the document are not fetched.
        Doc.XmlResolver = Nothing

        Doc.Load(FileStream)


        ' Any other root element loads nothing and raises no error. Flags is passed to each
        ' "effect" element, whether it is the root or a child of an "effects" root.
        Select Case Doc.DocumentElement.Name.ToLower.Trim
            Case "effects"
                For Each Child As XmlNode In Doc.DocumentElement.ChildNodes
                    LoadEffect(Child, Flags)
                Next Child
            Case "effect"
                LoadEffect(Doc.DocumentElement, Flags)
        End Select

        Doc = Nothing
    End Sub

    ''' <summary>
    ''' Name and file are required. An effect name already loaded is skipped without error, so the
    ''' first definition wins. File.Exists resolves relative paths against the current directory. A
    ''' file not found there must come as a stream from a LoadEffectFile handler, or a
    ''' NullReferenceException is thrown.
    ''' </summary>
    Protected Friend Overloads Sub LoadEffect(ByVal Node As XmlNode, Optional ByVal Flags As Direct3D.ShaderFlags = _
                                    Direct3D.ShaderFlags.None)
        If Not Node.Name.ToLower.Trim = "effect" Then Exit Sub

        Dim EffectName, EffectFile, TechniqueName, PoolName As String
        EffectName = String.Empty
        EffectFile = String.Empty
        TechniqueName = String.Empty
        PoolName = String.Empty

        Dim Export As XmlNode = Nothing

        For Each Child As XmlNode In Node.ChildNodes

            Select Case Child.Name.ToLower.Trim
                Case "name"
                    EffectName = Child.InnerText.Trim()
                Case "file"
                    EffectFile = Child.InnerText.Trim()
                Case "technique"
                    TechniqueName = Child.InnerText.Trim()
                Case "pool"
                    PoolName = Child.InnerText.Trim()
                Case Else
                    'ignore
            End Select
        Next Child


        If EffectName = String.Empty Then Throw New ArgumentNullException("name", "The name of a effect was missing or empty.")
        If EffectFile = String.Empty Then Throw New ArgumentNullException("effect", "The filename for the effect was missing or empty.")

        If Me.mobjEffects.ContainsKey(EffectName) Then
            Exit Sub
        End If

        Dim FS As System.IO.Stream = Nothing
        If Not System.IO.File.Exists(EffectFile) Then
            Try
                RaiseEvent LoadEffectFile(EffectFile, FS)
            Catch
            End Try
            If FS Is Nothing Then Throw New System.NullReferenceException("LoadEffectFile event did not return a stream.")
        End If

        ' A fresh GUID keys the compiled effect, so it never collides in mobjD3DEffects with other
        ' GUID-keyed entries.
        Dim Guid As String = System.Guid.NewGuid.ToString

        Dim EP As Direct3D.EffectPool = Nothing

        Try

            If Not PoolName = String.Empty Then
                ' Effects naming the same pool share the instance kept in the dictionary.
                If Me.mobjPools.ContainsKey(PoolName) Then
                    EP = mobjPools(PoolName)
                Else
                    EP = New Direct3D.EffectPool
                    mobjPools.Add(PoolName, EP)
                End If

            End If

            Dim FX As Direct3D.Effect
            If FS Is Nothing Then
                ' mobjIncLoader resolves #include directives through the LoadIncludeFile event.
                ' Any failure is rethrown below as FileLoadException with the original as inner
                ' exception.
                FX = Direct3D.Effect.FromFile(mobjDevice, EffectFile, mobjIncLoader, Nothing, Flags, EP)
            Else
                FX = Direct3D.Effect.FromStream(mobjDevice, FS, mobjIncLoader, Nothing, Flags, EP)
            End If

            Me.mobjD3DEffects.Add(Guid, FX)

        Catch ex As Exception
            If FS Is Nothing Then
                Throw New System.IO.FileLoadException("Error loading effect file.", EffectFile, ex)
            Else
                Throw New System.IO.FileLoadException("Error loading effect from stream.", ex)
            End If
        End Try

        ' The wrapper is registered only after a successful compile. Path.Combine leaves a rooted
        ' EffectFile unchanged and otherwise prefixes the current directory. An empty
        ' TechniqueName is passed to SetTechnique as it is.
        Dim E As New Effect(Me)
        E.EffectName = Guid
        E.File = System.IO.Path.Combine(System.IO.Directory.GetCurrentDirectory, EffectFile)
        E.SetTechnique(TechniqueName)
        E.mstrPool = PoolName
        mobjEffects.Add(EffectName, E)
    End Sub

#End Region

#Region "Material Loading"

    ''' <summary>Loads materials from a file into the class.</summary>
    ''' <param name="MaterialFile">The location of the file containing the materials to be loaded.</param>
    ''' <remarks></remarks>
    Public Sub LoadMaterial(ByVal MaterialFile As String)
        Dim SR As StreamReader = New StreamReader(MaterialFile)

        Try
            ' The material file's directory becomes Path, so texture files named in it are looked
            ' for beside it.
            DoLoadMaterial(SR.BaseStream, Path.GetDirectoryName(MaterialFile))
        Finally
            SR.Close()
            SR.Dispose()
            SR = Nothing
        End Try
    End Sub

    Private Sub DoLoadMaterial(ByVal MaterialStream As System.IO.Stream, ByVal Path As String)

        If MaterialStream Is Nothing Then Throw New ArgumentNullException("MaterialStream")

        Dim Doc As New XmlDocument
        Doc.XmlResolver = Nothing
        Doc.Load(MaterialStream)
        Dim RootName As String = Doc.DocumentElement.Name.ToLower.Trim

        ' Any other root loads nothing and raises no error. Children of "materials" that are not
        ' "material" elements are skipped by LoadMaterial(Node).
        If RootName = "materials" Then
            For Each Child As XmlNode In Doc.DocumentElement.ChildNodes
                LoadMaterial(Child, Path)
            Next Child
        ElseIf RootName = "material" Then
            LoadMaterial(Doc.DocumentElement, Path)
        End If

        Doc = Nothing
    End Sub

    ''' <summary>Loads materials from a stream into the class.</summary>
    ''' <param name="MaterialStream">The stream containing the materials file.</param>
    ''' <remarks></remarks>
    Public Sub LoadMaterial(ByVal MaterialStream As System.IO.Stream, ByVal Path As String)
        DoLoadMaterial(MaterialStream, Path)
    End Sub

    ''' <summary>Loads materials from a stream; texture files they name are looked for in the
    ''' current directory.</summary>
    Public Sub LoadMaterial(ByVal MaterialStream As System.IO.Stream)
        DoLoadMaterial(MaterialStream, String.Empty)
    End Sub


    ''' <summary>
    ''' Builds one material from a "material" element and registers it by name. The fixedfunction
    ''' attribute picks FFMaterial or Material. A shader material whose effect is not loaded is
    ''' skipped without error. A name that is already registered throws instead of replacing the
    ''' existing material.
    ''' </summary>
    Protected Friend Sub LoadMaterial(ByVal Node As XmlNode, ByVal Path As String)
        If Not Node.Name.ToLower.Trim = "material" Then Exit Sub

        Dim MaterialName, EffectName As String
        Dim FixedFunc As Boolean
        Dim Child As XmlNode

        MaterialName = String.Empty
        EffectName = String.Empty
        FixedFunc = False

        ' The value goes through CBool, so "true" or "1" selects fixed function and text such as
        ' "yes" throws.
        If Not ParseForAttributeValue(Node, "fixedfunction", FixedFunc) Then
            'if no attribute found then FixedFunc will stay false
            FixedFunc = False
        End If

        For Each Child In Node.ChildNodes
            Select Case Child.Name.ToLower.Trim
                Case "name"
                    ' Unlike effect XML, these texts are not trimmed. "<effect> Glow </effect>"
                    ' does not match an effect named "Glow", and the material is then skipped.
                    MaterialName = Child.InnerText
                Case "effect"
                    EffectName = Child.InnerText
                Case Else
                    'Nothing...
            End Select
        Next Child

        If MaterialName = String.Empty Then Throw New ArgumentNullException("name", "The name of a material was missing or empty.")

        If FixedFunc Then
            Dim ffMat As FFMaterial = New FFMaterial

            ' Passes, including texture loads, are parsed before the duplicate check, so that work
            ' happens even when the name then throws.
            Me.ParsePasses(Node, ffMat, Path)


            If Me.mobjMaterials.ContainsKey(MaterialName) Then
                Throw New NotImplementedException("Need to implement loading duplicate materials error handling")
            Else
                mobjMaterials.Add(MaterialName, ffMat)
            End If
        Else

            If EffectName = String.Empty Then Throw New ArgumentNullException("effect", "The name of a material was missing or empty.")



            ' This check must come before ParsePasses, because ParsePass(Material) indexes
            ' mobjEffects directly and would throw for an unknown effect.
            If Not Me.mobjEffects.ContainsKey(EffectName) Then
                Exit Sub
            End If

            Dim Mat As New Material
            Mat.Effect = EffectName

            Me.ParsePasses(Node, Mat, Path)

            If Me.mobjMaterials.ContainsKey(MaterialName) Then
                Throw New NotImplementedException("Need to implement loading duplicate materials error handling")
            Else
                mobjMaterials.Add(MaterialName, Mat)
            End If
        End If
    End Sub

#End Region

#Region "Events"

    Public Event BeginRenderingPass(ByVal sender As Object, ByVal e As RenderPassEventArgs)
    Public Event BeginFFRenderingPass(ByVal sender As Object, ByVal e As FFRenderPassEventArgs)

    ''' <summary>
    ''' Raised while parsing passes. File is the name as written. A handler supplies the texture
    ''' through T, or sets Cancel to leave the stage or parameter untouched.
    ''' </summary>
    Public Event LoadTexture(ByVal File As String, ByRef T As BaseTexture, ByRef Cancel As Boolean)
    ''' <summary>
    ''' Forwarded from IncludeLoader during effect compiles. The stream a handler sets in Value goes
    ''' to the compiler, and it stays Nothing if no handler sets it.
    ''' </summary>
    Public Event LoadIncludeFile(ByVal includeType As IncludeType, ByVal filename As String, ByRef Value As IO.Stream)
    ''' <summary>
    ''' Raised only when the effect file is not found on disk. The handler must return a stream in
    ''' Value.
    ''' </summary>
    Public Event LoadEffectFile(ByVal filename As String, ByRef Value As IO.Stream)

    ''' <summary>
    ''' Raised once per shader render, after the technique is set and before Effect.Begin, so
    ''' handlers can set per-frame parameters.
    ''' </summary>
    Public Event SetupEffect(ByVal sender As Object, ByVal e As Effect)

#End Region

#Region "Methods"

    Public Function MaterialExists(ByVal Name As String) As Boolean
        Return mobjMaterials.ContainsKey(Name)
    End Function

    Public Function EffectExists(ByVal Name As String) As Boolean
        Return mobjEffects.ContainsKey(Name)
    End Function

#Region "Fetch"
    ''' <summary>
    ''' Returns the live dictionary, so changes made through it affect lookups and rendering.
    ''' </summary>
    Public ReadOnly Property Materials() As Dictionary(Of String, BaseMaterial)
        Get
            Return mobjMaterials
        End Get
    End Property

    ''' <summary>
    ''' These keys are GUIDs or caller keys from the Key overloads, not the XML effect names used by
    ''' materials.
    ''' </summary>
    Public ReadOnly Property Effects() As Dictionary(Of String, Direct3D.Effect)
        Get
            Return mobjD3DEffects
        End Get
    End Property

    ''' <summary>
    ''' An unknown name throws KeyNotFoundException. A material of the other kind throws
    ''' InvalidCastException from CType.
    ''' </summary>
    Public Function GetFFMaterial(ByVal Name As String) As FFMaterial
        Dim Mat As BaseMaterial = mobjMaterials(Name)

        Return CType(Mat, FFMaterial)
    End Function

    Public Function GetMaterial(ByVal Name As String) As Material
        Dim Mat As BaseMaterial = mobjMaterials(Name)

        Return CType(Mat, Material)
    End Function

#End Region

#End Region

#Region "Pool"

    ''' <summary>
    ''' The live dictionary. A pool added here becomes usable by name in LoadEffect(Key, ..., Pool).
    ''' </summary>
    Public ReadOnly Property EffectPools() As Dictionary(Of String, Direct3D.EffectPool)
        Get
            Return mobjPools
        End Get
    End Property

#End Region

#Region "Misc"

    Public Property DefaultColor() As Direct3D.ColorValue
        Get
            Return msngDefaultColor
        End Get
        Set(ByVal value As Direct3D.ColorValue)
            msngDefaultColor = value
        End Set
    End Property

    Public Property DefaultTechnique() As String
        Get
            Return mstrDefaultTechnique
        End Get
        Set(ByVal value As String)
            mstrDefaultTechnique = value
        End Set
    End Property

    ''' <summary>
    ''' Only later compiles, texture loads and renders use a new device. Effects and textures
    ''' already created keep the device they were made on.
    ''' </summary>
    Public Property Device() As Direct3D.Device
        Get
            Return mobjDevice
        End Get
        Set(ByVal value As Direct3D.Device)
            mobjDevice = value
        End Set
    End Property

#End Region

#Region "New RenderingCode"

#Region "loading"

    ''' <summary>
    ''' The Key overloads compile straight into mobjD3DEffects under Key, with no Effect wrapper.
    ''' Such effects can be reached through Effects but not through materials.
    ''' </summary>
    Public Overloads Sub LoadEffect(ByVal Key As String, ByVal EffectStream As System.IO.Stream, ByVal Flags As _
                                    Direct3D.ShaderFlags)

        LoadEffect(Key, EffectStream, Flags, String.Empty)

    End Sub

    Public Overloads Sub LoadEffect(ByVal Key As String, ByVal EffectFile As String, ByVal Flags As _
                                    Direct3D.ShaderFlags)
        LoadEffect(Key, EffectFile, Flags, String.Empty)

    End Sub

    Public Overloads Sub LoadEffect(ByVal Key As String, ByVal EffectStream As System.IO.Stream, ByVal Flags As _
                                    Direct3D.ShaderFlags, ByVal Pool As String)

        Dim Eff As Direct3D.Effect
        Try
            Dim EP As Direct3D.EffectPool = Nothing
            ' An unknown pool name throws here and, like a creation failure, reaches the caller.
            If Not String.IsNullOrEmpty(Pool) Then EP = mobjPools.Item(Pool)

            Eff = Direct3D.Effect.FromStream(mobjDevice, EffectStream, mobjIncLoader, Nothing, Flags, EP)
        Catch
            ' Rethrows the original exception with its stack intact.
            Throw
        End Try
        ' Added only after a successful compile. A Key already present throws ArgumentException
        ' here, after the compile has run.
        mobjD3DEffects.Add(Key, Eff)
    End Sub

    Public Overloads Sub LoadEffect(ByVal Key As String, ByVal EffectFile As String, ByVal Flags As _
                                    Direct3D.ShaderFlags, ByVal Pool As String)
        Dim SR As StreamReader = New StreamReader(EffectFile)

        Try
            LoadEffect(Key, SR.BaseStream, Flags, Pool)
        Finally
            SR.Close()
            SR.Dispose()
            SR = Nothing
        End Try

    End Sub

#End Region

#Region "Render"

    ''' <summary>
    ''' With no passes, every texture stage the device supports is cleared, so textures bound
    ''' earlier do not carry over into the host's draw. Otherwise it applies up to the count
    ''' Mat.Begin returns, raises the event once per applied pass, and stops early when MoveNext
    ''' returns False.
    ''' </summary>
    Public Overloads Sub RenderEffect(ByVal sender As Object, ByVal Mat As FFMaterial)
        If Mat.Passes.Count = 0 AndAlso Not mobjDevice Is Nothing AndAlso Not mobjDevice.Disposed Then

            For i As Integer = 0 To mobjDevice.DeviceCaps.MaxSimultaneousTextures - 1
                mobjDevice.SetTexture(i, Nothing)
            Next

        End If
        Dim Passes As Integer = Mat.Begin
        For i As Integer = 0 To Passes - 1
            Mat.Apply(i, mobjDevice)

            ' The host draws once for each pass applied. Handler exceptions are swallowed.
            Dim ea As New FFRenderPassEventArgs(Mat)
            Try
                RaiseEvent BeginFFRenderingPass(sender, ea)
            Catch
            End Try

            If Not Mat.MoveNext() Then Exit For
        Next i
        Mat.End()
    End Sub

    ''' <summary>
    ''' Sets the wrapper's technique on each call, then for each pass i applies the block recorded
    ''' for index i before BeginPass. The host draws in the event between BeginPass and EndPass. If
    ''' Begin returns 2 and only index 1 has a block, pass 0 runs with current values. Blocks for
    ''' indexes at or beyond Count are never applied.
    ''' </summary>
    Public Overloads Sub RenderEffect(ByVal sender As Object, ByVal Mat As Material, ByVal Flags As Direct3D.FX)

        Dim Eff As Direct3D.Effect = Nothing
        ' Throws KeyNotFoundException if the material's effect is no longer registered.
        Dim E As Effect = mobjEffects(Mat.Effect)
        Eff = E.Effect
        Eff.Technique = E.Technique

        Try
            RaiseEvent SetupEffect(sender, E)
        Catch
        End Try

        Dim Count As Integer = Eff.Begin(Flags)
        For i As Integer = 0 To Count - 1
            If Mat.Parameters.ContainsKey(i) Then
                Eff.ApplyParameterBlock(Mat.Parameters(i))
            End If

            Dim ea As New RenderPassEventArgs(Mat, E, E.Technique)
            Eff.BeginPass(i)
            Try
                RaiseEvent BeginRenderingPass(sender, ea)
            Catch
            End Try

            Eff.EndPass()
            ea = Nothing

        Next i
        Eff.End()
    End Sub

    ''' <summary>
    ''' Only shader materials render through this overload; an FFMaterial name does nothing. An
    ''' unknown name throws, because there is no ContainsKey check here, unlike the flagless
    ''' overload.
    ''' </summary>
    Public Overloads Sub RenderEffect(ByVal sender As Object, ByVal Material As String, ByVal Flags As Direct3D.FX)
        Dim EffM As BaseMaterial = mobjMaterials(Material)
        If TypeOf EffM Is Material Then
            Me.RenderEffect(sender, CType(EffM, Material), Flags)
        Else
        End If

    End Sub

    ''' <summary>
    ''' Only fixed-function materials render through this overload. Nothing, empty and unknown names
    ''' return quietly, and shader materials are ignored.
    ''' </summary>
    Public Overloads Sub RenderEffect(ByVal sender As Object, ByVal Material As String)
        If Material Is Nothing Or Material = String.Empty Then
            Exit Sub
        End If
        If Not Me.mobjMaterials.ContainsKey(Material) Then
            Exit Sub
        End If

        Dim EffM As BaseMaterial = mobjMaterials(Material)

        If TypeOf EffM Is FFMaterial Then
            Me.RenderEffect(sender, CType(EffM, FFMaterial))
        Else

        End If
    End Sub

    ''' <summary>
    ''' The system itself is passed as sender to the per-pass events.
    ''' </summary>
    Public Overloads Sub RenderEffect(ByVal Material As String, ByVal Flags As Direct3D.FX)
        Me.RenderEffect(Me, Material, Flags)
    End Sub

    Public Overloads Sub RenderEffect(ByVal Material As String)
        Me.RenderEffect(Me, Material)
    End Sub

#End Region

#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' Passes the host's stream back through Value to IncludeLoader.Open.
    ''' </summary>
    Private Sub mobjIncLoader_LoadIncludeFile(ByVal includeType As IncludeType, ByVal filename As String, ByRef Value As IO.Stream) Handles mobjIncLoader.LoadIncludeFile
        RaiseEvent LoadIncludeFile(includeType, filename, Value)
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes pools, then materials, then effect wrappers, then compiled effects, and sets
        ' each dictionary to Nothing. After this, any load or render call fails with
        ' NullReferenceException. disposedValue makes a second call do nothing.
        If Not Me.disposedValue Then
            If disposing Then
            End If

            For Each P As Direct3D.EffectPool In mobjPools.Values
                P.Dispose()
            Next P
            mobjPools.Clear()
            mobjPools = Nothing

            For Each M As BaseMaterial In mobjMaterials.Values
                M.Dispose()
            Next M
            mobjMaterials.Clear()
            mobjMaterials = Nothing

            For Each E As Effect In mobjEffects.Values
                E.Dispose()
            Next E
            mobjEffects.Clear()
            mobjEffects = Nothing

            For Each E As Direct3D.Effect In mobjD3DEffects.Values
                E.Dispose()
            Next E
            mobjD3DEffects.Clear()
            mobjD3DEffects = Nothing

            ' The device is released but not disposed.
            mobjDevice = Nothing
            mobjIncLoader = Nothing
        End If

        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region


    ''' <summary>
    ''' The effect compiler calls Open for each #include. Open raises LoadIncludeFile and returns
    ''' whatever stream a handler set, or Nothing if none did.
    ''' </summary>
    Protected Friend Class IncludeLoader
        Inherits Include


        Public Event LoadIncludeFile(ByVal includeType As IncludeType, ByVal filename As String, ByRef Value As _
                                     System.IO.Stream)


        Public Overrides Function Open(ByVal includeType As IncludeType, ByVal filename As String) As IO.Stream
            Dim IS1 As Stream = Nothing

            RaiseEvent LoadIncludeFile(includeType, filename, IS1)

            Return IS1
        End Function

    End Class


End Class
