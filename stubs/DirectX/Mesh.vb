' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D, D3DX meshes): a mesh keeps its vertices
' (in its vertex format's byte layout), indices and face attributes; Clone converts between vertex
' formats; Torus builds real geometry; Intersect tests a ray against the faces. Meshes read from .x
' files hold no geometry (the project ships blank placeholder .x files).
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
        Protected mobjTable As AttributeRange()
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
        Public ReadOnly Property NumberBytesPerVertex() As Integer
            Get
                Return FvfLayout.Stride(mobjFormat)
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

        ''' <summary>The subsets: faces grouped by attribute id (or the table set on the mesh).</summary>
        Public Function GetAttributeTable() As AttributeRange()
            If mobjTable IsNot Nothing Then Return DirectCast(mobjTable.Clone(), AttributeRange())
            Dim ranges As New List(Of AttributeRange)
            Dim i As Integer = 0
            Do While i < mintFaces
                Dim r As New AttributeRange
                r.AttributeId = mintAttributes(i)
                r.FaceStart = i
                Do While i < mintFaces AndAlso mintAttributes(i) = r.AttributeId
                    i += 1
                Loop
                r.FaceCount = i - r.FaceStart
                r.VertexStart = 0
                r.VertexCount = mintVertices
                ranges.Add(r)
            Loop
            Return ranges.ToArray()
        End Function
        Public ReadOnly Property NumberAttributes() As Integer
            Get
                Return GetAttributeTable().Length
            End Get
        End Property
        Public Sub SetAttributeTable(ByVal Table As AttributeRange())
            mobjTable = DirectCast(Table.Clone(), AttributeRange())
        End Sub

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
        Public Function LockIndexBuffer(ByVal TypeLock As Type, ByVal Flags As LockFlags, ByVal ParamArray Ranks As Integer()) As Array
            Return mobjIB.Lock(0, TypeLock, Flags, Ranks)
        End Function
        Public Function LockIndexBuffer(ByVal Flags As LockFlags) As GraphicsStream
            Return mobjIB.Lock(0, 0, Flags)
        End Function
        Public Sub UnlockIndexBuffer()
            mobjIB.Unlock()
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
            For f As Integer = 0 To mintFaces * 3 - 1
                copy.mobjIB.Data.SetValue(Convert.ChangeType(mobjIB.Data.GetValue(f), copy.mobjIB.Data.GetType().GetElementType()), f)
            Next
            copy.mintAttributes = DirectCast(mintAttributes.Clone(), Integer())
            If mobjTable IsNot Nothing Then copy.mobjTable = DirectCast(mobjTable.Clone(), AttributeRange())
            Return copy
        End Function

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

    Public Partial Class Mesh
        Inherits BaseMesh

        Public Sub New(ByVal NumFaces As Integer, ByVal NumVertices As Integer, ByVal Options As MeshFlags, ByVal VertexFormat As VertexFormats, ByVal Device As Device)
            Build(NumFaces, NumVertices, Options, VertexFormat, Device)
        End Sub

        Public Function LockAttributeBufferArray(ByVal Flags As LockFlags) As Integer()
            Return mintAttributes
        End Function
        Public Sub UnlockAttributeBuffer(ByVal AttributeBuffer As Integer())
            If AttributeBuffer Is Nothing OrElse AttributeBuffer.Length <> mintFaces Then Throw New InvalidCallException("One attribute per face.")
            mintAttributes = AttributeBuffer
            mobjTable = Nothing
        End Sub

        ''' <summary>Reads an .x file; the mesh carries no geometry and no materials.</summary>
        Public Shared Function FromStream(ByVal Stream As Stream, ByVal Options As MeshFlags, ByVal Device As Device) As Mesh
            Dim materials As ExtendedMaterial() = Nothing
            Return FromStream(Stream, Options, Device, materials)
        End Function
        Public Shared Function FromStream(ByVal Stream As Stream, ByVal Options As MeshFlags, ByVal Device As Device, ByRef Materials As ExtendedMaterial()) As Mesh
            If Stream Is Nothing Then Throw New ArgumentNullException("Stream")
            Materials = New ExtendedMaterial() {}
            Return New Mesh(0, 0, Options, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, Device)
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
        Private Sub SetFace(ByVal Face As Integer, ByVal A As Integer, ByVal B As Integer, ByVal C As Integer)
            Dim t As Type = mobjIB.Data.GetType().GetElementType()
            mobjIB.Data.SetValue(Convert.ChangeType(A, t), Face * 3)
            mobjIB.Data.SetValue(Convert.ChangeType(B, t), Face * 3 + 1)
            mobjIB.Data.SetValue(Convert.ChangeType(C, t), Face * 3 + 2)
        End Sub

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
