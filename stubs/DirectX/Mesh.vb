' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D, D3DX meshes): a mesh keeps its vertices
' (in its vertex format's byte layout), indices and face attributes; Clone converts between vertex
' formats; Torus builds real geometry; Intersect tests a ray against the faces. Text .x files are read
' for their meshes and materials.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX.Direct3D

    Public Partial Structure ExtendedMaterial
        Public Material3D As Material
        Public TextureFilename As String
    End Structure

    Public Partial Structure IntersectInformation
        Public FaceIndex As Integer
        Public U As Single
        Public V As Single
        Public Dist As Single
    End Structure

    Public Partial Class BaseMesh
        Implements IDisposable
        Protected mobjDevice As Device
        Protected mobjVB As VertexBuffer
        Protected mobjIB As IndexBuffer
        Protected mintAttributes As Integer()
        Protected mobjFormat As VertexFormats
        Protected mobjFlags As MeshFlags
        Protected mintVertices As Integer
        Protected mintFaces As Integer
        Private mblnDisposed As Boolean

        Protected Sub Build(ByVal Faces As Integer, ByVal Vertices As Integer, ByVal Flags As MeshFlags, ByVal Format As VertexFormats, ByVal Device As Device)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            If Faces < 0 OrElse Vertices < 0 Then Throw New InvalidCallException("Negative mesh size.")
            mobjDevice = Device
            mobjFlags = Flags
            mobjFormat = Format
            mintVertices = Vertices
            mintFaces = Faces
            mobjVB = New VertexBuffer(GetType(Byte), Math.Max(1, Vertices * FvfLayout.Stride(Format)), Device, Usage.None, Format, Pool.Managed)
            mobjIB = New IndexBuffer(If((Flags And MeshFlags.Use32Bit) <> 0, GetType(Integer), GetType(Short)), Math.Max(1, Faces * 3), Device, Usage.None, Pool.Managed)
            ReDim mintAttributes(Math.Max(0, Faces - 1))
            If Faces = 0 Then mintAttributes = New Integer() {}
        End Sub

        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        Public ReadOnly Property NumberVertices() As Integer
            Get
                Return mintVertices
            End Get
        End Property
        Public ReadOnly Property NumberFaces() As Integer
            Get
                Return mintFaces
            End Get
        End Property
        Public ReadOnly Property VertexFormat() As VertexFormats
            Get
                Return mobjFormat
            End Get
        End Property
        Public ReadOnly Property Options() As MeshFlags
            Get
                Return mobjFlags
            End Get
        End Property
        Public ReadOnly Property VertexBuffer() As VertexBuffer
            Get
                Return mobjVB
            End Get
        End Property
        Public ReadOnly Property IndexBuffer() As IndexBuffer
            Get
                Return mobjIB
            End Get
        End Property
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property

        ''' <summary>The subsets: one per attribute id in use, in id order.</summary>
        Public Function GetAttributeTable() As AttributeRange()
            ' Each call builds the table from the per-face attributes, and an id's faces need not
            ' be adjacent. FaceStart is its first face and FaceCount counts all of its faces,
            ' while VertexCount is every vertex of the mesh. For example, attributes {0, 1, 0}
            ' give id 0 a FaceStart of 0 and a FaceCount of 2, a range that also covers face 1.
            ' D3DX table entries describe contiguous face and vertex ranges.
            Dim ranges As New SortedDictionary(Of Integer, AttributeRange)
            For i As Integer = 0 To mintFaces - 1
                Dim r As AttributeRange
                If Not ranges.TryGetValue(mintAttributes(i), r) Then
                    r.AttributeId = mintAttributes(i)
                    r.FaceStart = i
                    r.VertexCount = mintVertices
                End If
                r.FaceCount += 1
                ranges(mintAttributes(i)) = r
            Next
            Return New List(Of AttributeRange)(ranges.Values).ToArray()
        End Function
        Public ReadOnly Property NumberAttributes() As Integer
            Get
                Return GetAttributeTable().Length
            End Get
        End Property

        ''' <summary>
        ''' This method only counts the faces whose attribute equals the id and hands that count to
        ''' the device's DrawSubsetCount, so a missing id still makes the call with 0; D3DX instead
        ''' issues an indexed draw of the subset's faces with the device's current state.
        ''' </summary>
        Public Sub DrawSubset(ByVal AttributeId As Integer)
            Dim count As Integer = 0
            For Each a As Integer In mintAttributes
                If a = AttributeId Then count += 1
            Next
            mobjDevice.DrawSubsetCount(count)
        End Sub

        Public Function LockVertexBuffer(ByVal TypeLock As Type, ByVal Flags As LockFlags, ByVal ParamArray Ranks As Integer()) As Array
            Return mobjVB.Lock(0, TypeLock, Flags, Ranks)
        End Function
        Public Function LockVertexBuffer(ByVal Flags As LockFlags) As GraphicsStream
            Return mobjVB.Lock(0, 0, Flags)
        End Function
        Public Sub UnlockVertexBuffer()
            mobjVB.Unlock()
        End Sub

        Friend Function VertexBytes() As Byte()
            Return RawData.ToBytes(mobjVB.Data)
        End Function
        Friend Function FaceIndex(ByVal Face As Integer, ByVal Corner As Integer) As Integer
            Return Convert.ToInt32(mobjIB.Data.GetValue(Face * 3 + Corner))
        End Function

        ''' <summary>A copy in another vertex format; elements both formats have are carried over.</summary>
        Public Function Clone(ByVal Options As MeshFlags, ByVal VertexFormat As VertexFormats, ByVal Device As Device) As Mesh
            Dim copy As New Mesh(mintFaces, mintVertices, Options, VertexFormat, Device)
            copy.mobjVB.SetData(FvfLayout.Relayout(VertexBytes(), mintVertices, mobjFormat, VertexFormat), 0, LockFlags.None)
            copy.mobjIB.SetData(mobjIB.Data, 0, LockFlags.None)
            copy.mintAttributes = DirectCast(mintAttributes.Clone(), Integer())
            Return copy
        End Function

        ''' <summary>Whether a ray meets a face of the mesh (the nearest hit is reported).</summary>
        Public Function Intersect(ByVal RayPos As Vector3, ByVal RayDir As Vector3) As Boolean
            Dim hit As IntersectInformation
            Return Intersect(RayPos, RayDir, hit)
        End Function
        Public Function Intersect(ByVal RayPos As Vector3, ByVal RayDir As Vector3, ByRef ClosestHit As IntersectInformation) As Boolean
            Dim bytes As Byte() = VertexBytes()
            Dim stride As Integer = FvfLayout.Stride(mobjFormat)
            Dim found As Boolean = False
            ClosestHit.Dist = Single.MaxValue
            For f As Integer = 0 To mintFaces - 1
                Dim p(2) As Vector3
                For c As Integer = 0 To 2
                    Dim o As Integer = FaceIndex(f, c) * stride
                    p(c) = New Vector3(BitConverter.ToSingle(bytes, o), BitConverter.ToSingle(bytes, o + 4), BitConverter.ToSingle(bytes, o + 8))
                Next
                Dim e1 As Vector3 = Vector3.Subtract(p(1), p(0)), e2 As Vector3 = Vector3.Subtract(p(2), p(0))
                Dim pv As Vector3 = Vector3.Cross(RayDir, e2)
                Dim det As Single = Vector3.Dot(e1, pv)
                If Math.Abs(det) < 0.000001F Then Continue For
                Dim tv As Vector3 = Vector3.Subtract(RayPos, p(0))
                Dim u As Single = Vector3.Dot(tv, pv) / det
                If u < 0 OrElse u > 1 Then Continue For
                Dim qv As Vector3 = Vector3.Cross(tv, e1)
                Dim v As Single = Vector3.Dot(RayDir, qv) / det
                If v < 0 OrElse u + v > 1 Then Continue For
                Dim t As Single = Vector3.Dot(e2, qv) / det
                If t >= 0 AndAlso t < ClosestHit.Dist Then
                    found = True
                    ClosestHit.FaceIndex = f : ClosestHit.U = u : ClosestHit.V = v : ClosestHit.Dist = t
                End If
            Next
            Return found
        End Function
        ''' <summary>
        ''' This only sets the Disposed flag, and nothing shown here checks it, so the buffers keep
        ''' their data and the mesh can still be used. Disposing a real Mesh releases its native
        ''' D3DX mesh.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

    Public Partial Class Mesh
        Inherits BaseMesh

        Public Sub New(ByVal NumFaces As Integer, ByVal NumVertices As Integer, ByVal Options As MeshFlags, ByVal VertexFormat As VertexFormats, ByVal Device As Device)
            Build(NumFaces, NumVertices, Options, VertexFormat, Device)
        End Sub


        ''' <summary>Reads a text .x file: its vertices, faces, attributes and materials.</summary>
        Public Shared Function FromStream(ByVal Stream As Stream, ByVal Options As MeshFlags, ByVal Device As Device) As Mesh
            Dim materials As ExtendedMaterial() = Nothing
            Return FromStream(Stream, Options, Device, materials)
        End Function
        Public Shared Function FromStream(ByVal Stream As Stream, ByVal Options As MeshFlags, ByVal Device As Device, ByRef Materials As ExtendedMaterial()) As Mesh
            If Stream Is Nothing Then Throw New ArgumentNullException("Stream")
            ' Only text .x files are read here. Any other stream gives a mesh with no vertices or
            ' faces, and each Mesh object keeps its own coordinates. D3DXLoadMeshFromX also reads
            ' binary and compressed files and applies the enclosing frame transforms when it
            ' merges the meshes.
            Dim x As New XFileReader(New StreamReader(Stream).ReadToEnd())
            Dim format As VertexFormats = VertexFormats.Position Or If(x.HasNormals, VertexFormats.Normal, 0) Or If(x.HasTexCoords, VertexFormats.Texture1, 0)
            Dim m As New Mesh(x.Attributes.Count, x.Positions.Count, Options, format, Device)
            Dim verts(x.Positions.Count - 1) As CustomVertex.PositionNormalTextured
            For i As Integer = 0 To verts.Length - 1
                verts(i) = New CustomVertex.PositionNormalTextured(x.Positions(i), x.Normals(i), x.TexCoords(i).X, x.TexCoords(i).Y)
            Next
            If verts.Length > 0 Then
                m.mobjVB.SetData(FvfLayout.Relayout(RawData.ToBytes(verts), verts.Length, CustomVertex.PositionNormalTextured.Format, format), 0, LockFlags.None)
            End If
            For f As Integer = 0 To x.Attributes.Count - 1
                m.SetFace(f, x.Faces(f * 3), x.Faces(f * 3 + 1), x.Faces(f * 3 + 2))
                m.mintAttributes(f) = x.Attributes(f)
            Next
            ' A file without materials gets one default grey material.
            If x.Materials.Count = 0 AndAlso x.Attributes.Count > 0 Then
                Dim mat As New ExtendedMaterial
                mat.Material3D.DiffuseColor = New ColorValue(0.5F, 0.5F, 0.5F)
                x.Materials.Add(mat)
            End If
            Materials = x.Materials.ToArray()
            Return m
        End Function
        Public Shared Function FromFile(ByVal Filename As String, ByVal Options As MeshFlags, ByVal Device As Device) As Mesh
            Dim materials As ExtendedMaterial() = Nothing
            Return FromFile(Filename, Options, Device, materials)
        End Function
        Public Shared Function FromFile(ByVal Filename As String, ByVal Options As MeshFlags, ByVal Device As Device, ByRef Materials As ExtendedMaterial()) As Mesh
            If Not File.Exists(Filename) Then Throw New FileNotFoundException("Mesh file not found.", Filename)
            Using fs As New FileStream(Filename, FileMode.Open, FileAccess.Read)
                Return FromStream(fs, Options, Device, Materials)
            End Using
        End Function

        ''' <summary>A torus around the Z axis, with positions and normals.</summary>
        Public Shared Function Torus(ByVal Device As Device, ByVal InnerRadius As Single, ByVal OuterRadius As Single, ByVal Sides As Integer, ByVal Rings As Integer) As Mesh
            If Sides < 3 OrElse Rings < 3 Then Throw New InvalidCallException("A torus needs 3 sides and 3 rings.")
            Dim m As New Mesh(Sides * Rings * 2, Sides * Rings, MeshFlags.Managed, CustomVertex.PositionNormal.Format, Device)
            Dim verts(Sides * Rings - 1) As CustomVertex.PositionNormal
            For r As Integer = 0 To Rings - 1
                Dim theta As Double = r * 2 * Math.PI / Rings
                For s As Integer = 0 To Sides - 1
                    Dim phi As Double = s * 2 * Math.PI / Sides
                    Dim dist As Double = OuterRadius + InnerRadius * Math.Cos(phi)
                    verts(r * Sides + s) = New CustomVertex.PositionNormal(CSng(dist * Math.Cos(theta)), CSng(dist * Math.Sin(theta)), CSng(InnerRadius * Math.Sin(phi)), _
                        CSng(Math.Cos(phi) * Math.Cos(theta)), CSng(Math.Cos(phi) * Math.Sin(theta)), CSng(Math.Sin(phi)))
                Next
            Next
            m.mobjVB.SetData(RawData.ToBytes(verts), 0, LockFlags.None)
            Dim f As Integer = 0
            For r As Integer = 0 To Rings - 1
                Dim r2 As Integer = (r + 1) Mod Rings
                For s As Integer = 0 To Sides - 1
                    Dim s2 As Integer = (s + 1) Mod Sides
                    m.SetFace(f, r * Sides + s, r2 * Sides + s, r2 * Sides + s2) : f += 1
                    m.SetFace(f, r * Sides + s, r2 * Sides + s2, r * Sides + s2) : f += 1
                Next
            Next
            Return m
        End Function
        Friend Sub SetFace(ByVal Face As Integer, ByVal A As Integer, ByVal B As Integer, ByVal C As Integer)
            Dim t As Type = mobjIB.Data.GetType().GetElementType()
            mobjIB.Data.SetValue(Convert.ChangeType(A, t), Face * 3)
            mobjIB.Data.SetValue(Convert.ChangeType(B, t), Face * 3 + 1)
            mobjIB.Data.SetValue(Convert.ChangeType(C, t), Face * 3 + 2)
        End Sub

    End Class

    ''' <summary>Sizes of flexible vertex formats.</summary>
    Public Partial Class VertexInformation
        Public Shared Function GetFormatSize(ByVal Format As VertexFormats) As Integer
            ' Every texture set counts as two floats here, because Elements adds 8 bytes per set.
            ' D3DX also reads the per-set texture coordinate size bits of the format, which allow
            ' sets of one, three or four floats.
            Return FvfLayout.Stride(Format)
        End Function
    End Class

    ''' <summary>
    ''' Reads text .x files: every Mesh object (its vertices, faces, MeshNormals, MeshTextureCoords
    ''' and MeshMaterialList with Material and TextureFilename) goes into one mesh; frame transforms
    ''' are not applied. Binary .x files give an empty mesh.
    ''' </summary>
    Friend Class XFileReader
        Private Class XObject
            Public Kind As String = ""
            Public Numbers As New List(Of Double)
            Public Strings As New List(Of String)
            Public Children As New List(Of XObject)
        End Class

        Private mobjTokens As New List(Of String)
        Private mintPos As Integer
        Private mobjNamed As New Dictionary(Of String, XObject)(StringComparer.OrdinalIgnoreCase)

        Public Positions As New List(Of Vector3)
        Public Normals As New List(Of Vector3)
        Public TexCoords As New List(Of Vector2)
        Public Faces As New List(Of Integer)
        Public Attributes As New List(Of Integer)
        Public Materials As New List(Of ExtendedMaterial)
        Public HasNormals, HasTexCoords As Boolean

        Public Sub New(ByVal Source As String)
            If Not Source.StartsWith("xof ") OrElse Source.Length < 16 OrElse Source.Substring(8, 4) <> "txt " Then Return
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Source.Substring(16), _
                "(?://[^\n]*|#[^\n]*)|""(?<s>[^""]*)""|(?<t>[{};,])|(?<t>[^\s{};,""]+)")
            Do While m.Success
                If m.Groups("s").Success Then
                    mobjTokens.Add("""" & m.Groups("s").Value)
                ElseIf m.Groups("t").Success Then
                    mobjTokens.Add(m.Groups("t").Value)
                End If
                m = m.NextMatch()
            Loop
            Dim top As New List(Of XObject)
            Do While mintPos < mobjTokens.Count
                Dim o As XObject = ReadObject()
                If o IsNot Nothing Then top.Add(o)
            Loop
            For Each o As XObject In top
                Collect(o)
            Next
        End Sub

        ''' <summary>Kind [name] { numbers, strings, child objects, {references} }</summary>
        Private Function ReadObject() As XObject
            Dim o As New XObject
            o.Kind = mobjTokens(mintPos) : mintPos += 1
            If o.Kind = "{" Then
                ' A reference to a named object: { Name }
                Dim name As String = mobjTokens(mintPos)
                mintPos += 2
                If mobjNamed.ContainsKey(name) Then Return mobjNamed(name)
                Return Nothing
            End If
            If mintPos < mobjTokens.Count AndAlso mobjTokens(mintPos) <> "{" Then
                mobjNamed(mobjTokens(mintPos)) = o
                mintPos += 1
            End If
            mintPos += 1
            Do While mintPos < mobjTokens.Count AndAlso mobjTokens(mintPos) <> "}"
                Dim t As String = mobjTokens(mintPos)
                Dim value As Double
                If t = ";" OrElse t = "," Then
                    mintPos += 1
                ElseIf t.StartsWith("""") Then
                    o.Strings.Add(t.Substring(1)) : mintPos += 1
                ElseIf Double.TryParse(t, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then
                    o.Numbers.Add(value) : mintPos += 1
                Else
                    Dim child As XObject = ReadObject()
                    If child IsNot Nothing Then o.Children.Add(child)
                End If
            Loop
            mintPos += 1
            Return o
        End Function

        Private Sub Collect(ByVal o As XObject)
            If String.Equals(o.Kind, "Mesh", StringComparison.OrdinalIgnoreCase) Then
                AddMesh(o)
            Else
                For Each c As XObject In o.Children
                    Collect(c)
                Next
            End If
        End Sub

        Private Sub AddMesh(ByVal o As XObject)
            Dim n As List(Of Double) = o.Numbers
            Dim baseVertex As Integer = Positions.Count
            Dim firstFace As Integer = Attributes.Count
            Dim count As Integer = CInt(n(0))
            For i As Integer = 0 To count - 1
                Positions.Add(New Vector3(CSng(n(1 + i * 3)), CSng(n(2 + i * 3)), CSng(n(3 + i * 3))))
                Normals.Add(New Vector3)
                TexCoords.Add(New Vector2)
            Next
            ' Faces of more than three corners are split into a fan; each triangle remembers its face.
            Dim p As Integer = 1 + count * 3
            Dim faceCount As Integer = CInt(n(p)) : p += 1
            Dim triangleFace As New List(Of Integer)
            For f As Integer = 0 To faceCount - 1
                Dim corners As Integer = CInt(n(p))
                For c As Integer = 1 To corners - 2
                    Faces.Add(baseVertex + CInt(n(p + 1))) : Faces.Add(baseVertex + CInt(n(p + 1 + c))) : Faces.Add(baseVertex + CInt(n(p + 2 + c)))
                    Attributes.Add(0)
                    triangleFace.Add(f)
                Next
                p += corners + 1
            Next
            Dim firstMaterial As Integer = Materials.Count
            For Each c As XObject In o.Children
                Dim cn As List(Of Double) = c.Numbers
                Select Case c.Kind.ToLowerInvariant()
                    Case "meshnormals"
                        HasNormals = True
                        Dim nn As Integer = CInt(cn(0))
                        Dim q As Integer = 1 + nn * 3
                        Dim nf As Integer = CInt(cn(q)) : q += 1
                        ' Each corner's normal goes to the corner's vertex.
                        Dim vq As Integer = 1 + count * 3 + 1
                        For f As Integer = 0 To Math.Min(nf, faceCount) - 1
                            Dim corners As Integer = CInt(cn(q))
                            For k As Integer = 0 To corners - 1
                                Dim ni As Integer = CInt(cn(q + 1 + k))
                                Normals(baseVertex + CInt(n(vq + 1 + k))) = New Vector3(CSng(cn(1 + ni * 3)), CSng(cn(2 + ni * 3)), CSng(cn(3 + ni * 3)))
                            Next
                            q += corners + 1
                            vq += CInt(n(vq)) + 1
                        Next
                    Case "meshtexturecoords"
                        HasTexCoords = True
                        For i As Integer = 0 To Math.Min(CInt(cn(0)), count) - 1
                            TexCoords(baseVertex + i) = New Vector2(CSng(cn(1 + i * 2)), CSng(cn(2 + i * 2)))
                        Next
                    Case "meshmateriallist"
                        Dim faceIds As Integer = CInt(cn(1))
                        For t As Integer = 0 To triangleFace.Count - 1
                            Dim f As Integer = Math.Min(triangleFace(t), faceIds - 1)
                            If f >= 0 Then Attributes(firstFace + t) = firstMaterial + CInt(cn(2 + f))
                        Next
                        For Each mat As XObject In c.Children
                            Materials.Add(ToMaterial(mat))
                        Next
                End Select
            Next
        End Sub

        Private Shared Function ToMaterial(ByVal o As XObject) As ExtendedMaterial
            ' Material: face colour RGBA; power; specular RGB; emissive RGB; TextureFilename child.
            Dim result As New ExtendedMaterial
            Dim n As List(Of Double) = o.Numbers
            If n.Count >= 11 Then
                result.Material3D.DiffuseColor = New ColorValue(CSng(n(0)), CSng(n(1)), CSng(n(2)), CSng(n(3)))
                result.Material3D.AmbientColor = result.Material3D.DiffuseColor
                result.Material3D.SpecularSharpness = CSng(n(4))
                result.Material3D.SpecularColor = New ColorValue(CSng(n(5)), CSng(n(6)), CSng(n(7)))
                result.Material3D.EmissiveColor = New ColorValue(CSng(n(8)), CSng(n(9)), CSng(n(10)))
            End If
            For Each c As XObject In o.Children
                If String.Equals(c.Kind, "TextureFilename", StringComparison.OrdinalIgnoreCase) AndAlso c.Strings.Count > 0 Then
                    result.TextureFilename = c.Strings(0)
                End If
            Next
            Return result
        End Function
    End Class

    ''' <summary>The byte layout of a flexible vertex format.</summary>
    Friend Module FvfLayout
        ''' <summary>Element names in layout order with their sizes.</summary>
        Function Elements(ByVal Format As VertexFormats) As List(Of KeyValuePair(Of String, Integer))
            Dim list As New List(Of KeyValuePair(Of String, Integer))
            Dim pos As Integer = Format And VertexFormats.PositionMask
            Select Case pos
                Case VertexFormats.Position : list.Add(New KeyValuePair(Of String, Integer)("P", 12))
                Case VertexFormats.Transformed, VertexFormats.PositionW : list.Add(New KeyValuePair(Of String, Integer)("P", 16))
                Case VertexFormats.PositionBlend1, VertexFormats.PositionBlend2, VertexFormats.PositionBlend3, VertexFormats.PositionBlend4, VertexFormats.PositionBlend5
                    list.Add(New KeyValuePair(Of String, Integer)("P", 12))
                    list.Add(New KeyValuePair(Of String, Integer)("B", 4 * ((pos - VertexFormats.PositionBlend1) \ 2 + 1)))
            End Select
            If (Format And VertexFormats.Normal) <> 0 Then list.Add(New KeyValuePair(Of String, Integer)("N", 12))
            If (Format And VertexFormats.PointSize) <> 0 Then list.Add(New KeyValuePair(Of String, Integer)("S", 4))
            If (Format And VertexFormats.Diffuse) <> 0 Then list.Add(New KeyValuePair(Of String, Integer)("D", 4))
            If (Format And VertexFormats.Specular) <> 0 Then list.Add(New KeyValuePair(Of String, Integer)("Sp", 4))
            Dim tex As Integer = (Format And VertexFormats.TextureCountMask) >> 8
            For t As Integer = 0 To tex - 1
                list.Add(New KeyValuePair(Of String, Integer)("T" & t, 8))
            Next
            Return list
        End Function
        Function Stride(ByVal Format As VertexFormats) As Integer
            Dim total As Integer = 0
            For Each e As KeyValuePair(Of String, Integer) In Elements(Format)
                total += e.Value
            Next
            Return total
        End Function
        ''' <summary>Vertices in the source layout re-laid in the target layout; missing elements are zero.</summary>
        Function Relayout(ByVal Source As Byte(), ByVal Count As Integer, ByVal FromFormat As VertexFormats, ByVal ToFormat As VertexFormats) As Byte()
            Dim src As List(Of KeyValuePair(Of String, Integer)) = Elements(FromFormat)
            Dim dst As List(Of KeyValuePair(Of String, Integer)) = Elements(ToFormat)
            Dim sStride As Integer = Stride(FromFormat), dStride As Integer = Stride(ToFormat)
            Dim result(Math.Max(1, Count * dStride) - 1) As Byte
            Dim dOff As Integer = 0
            For Each d As KeyValuePair(Of String, Integer) In dst
                Dim sOff As Integer = 0
                For Each s As KeyValuePair(Of String, Integer) In src
                    If s.Key = d.Key Then
                        For v As Integer = 0 To Count - 1
                            Buffer.BlockCopy(Source, v * sStride + sOff, result, v * dStride + dOff, Math.Min(s.Value, d.Value))
                        Next
                    End If
                    sOff += s.Value
                Next
                dOff += d.Value
            Next
            Return result
        End Function
    End Module

End Namespace
