' Builds vertex arrays for simple shapes and loads meshes into the library's shared tables. The
' geometry builders take a rectangle, points or a texture and return plain Vector3 or Vector2
' arrays. The strip builders can also hand back texture coordinates through a ByRef array. Many
' short overloads only turn a Rectangle into a RectangleF or fill in defaults before calling the
' full version. Mesh loading looks up a device name in Graphics.mobjDevices and reads the stream
' twice, first to learn its vertex format and then to apply it. It then registers the mesh, its
' materials and its texture names under the given name.
#Region "Imports"

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.Direct3D.Geometry
Imports Managed = Microsoft.DirectX.Direct3D
Imports Drawing = System.Drawing
Imports IO = System.IO

#End Region

Public Module GeoHelpers

#Region "Public Functions"
    ''' <summary>
    ''' Every GenerateHeightMap overload ends in the Texture version that takes Scaling and both
    ''' skips. Left-out values default to a scaling of (1, 1, 1) and a skip of 1, so each pixel
    ''' becomes one point and its brightness of 0 to 255 becomes the height directly.
    ''' </summary>
    Public Function GenerateHeightMap(ByVal HeightMap As String, ByRef Width As Integer, ByRef Height As Integer) As Vector3()

        Return GenerateHeightMap(HeightMap, New Vector3(1, 1, 1), 1, 1, Width, Height)

    End Function

    Public Function GenerateHeightMap(ByVal HeightMap As Managed.Texture, ByRef Width As Integer, ByRef Height As Integer) As Vector3()

        Return GenerateHeightMap(HeightMap, New Vector3(1, 1, 1), 1, 1, Width, Height)

    End Function

    Public Function GenerateHeightMap(ByVal HeightMap As String, ByVal Scaling As Vector3, ByRef Width As Integer, ByRef Height As Integer) As Vector3()

        ' Textures.ReturnTexture turns the name into a texture first; if that gives Nothing, the
        ' main overload throws ArgumentNullException.
        Return GenerateHeightMap(Textures.ReturnTexture(HeightMap), Scaling, 1, 1, Width, Height)

    End Function

    Public Function GenerateHeightMap(ByVal HeightMap As Managed.Texture, ByVal Scaling As Vector3, ByRef Width As Integer, ByRef Height As Integer) As Vector3()

        Return GenerateHeightMap(HeightMap, Scaling, 1, 1, Width, Height)

    End Function

    Public Function GenerateHeightMap(ByVal HeightMap As String, ByVal PixelSkipX As Integer, ByVal PixelSkipY As Integer, ByRef Width As Integer, ByRef Height As Integer) As Vector3()

        Return GenerateHeightMap(HeightMap, New Vector3(1, 1, 1), PixelSkipX, PixelSkipY, Width, Height)

    End Function

    Public Function GenerateHeightMap(ByVal HeightMap As Managed.Texture, ByVal PixelSkipX As Integer, ByVal PixelSkipY As Integer, ByRef Width As Integer, ByRef Height As Integer) As Vector3()

        Return GenerateHeightMap(HeightMap, New Vector3(1, 1, 1), PixelSkipX, PixelSkipY, Width, Height)

    End Function

    Public Function GenerateHeightMap(ByVal HeightMap As String, ByVal Scaling As Vector3, ByVal PixelSkipX As Integer, ByVal PixelSkipY As Integer, ByRef Width As Integer, ByRef Height As Integer) As Vector3()

        Return GenerateHeightMap(Textures.ReturnTexture(HeightMap), Scaling, PixelSkipX, PixelSkipY, Width, Height)

    End Function

    ''' <summary>
    ''' Returns a new array and leaves Vertexes untouched. Each vertex goes through
    ''' MathHelpers.RotateAroundAxis with the same Axis, Rotation and YawPitchRoll. An empty input
    ''' gives an empty result, and Nothing fails on Vertexes.Length.
    ''' </summary>
    Public Function RotateVertexes(ByVal Axis As Vector3, ByVal Rotation As Vector3, ByVal Vertexes() As Vector3, Optional ByVal YawPitchRoll As Boolean = True) As Vector3()


        Dim mi As Integer

        Dim NewVerts(Vertexes.Length - 1) As Vector3


        For mi = 0 To Vertexes.Length - 1

            NewVerts(mi) = DXTools.MathHelpers.RotateAroundAxis(Axis, Vertexes(mi), Rotation, YawPitchRoll)

        Next

        Return NewVerts

    End Function


    ''' <summary>
    ''' Builds a flat ring as a triangle list, one segment per pass. Each of the Rings passes covers
    ''' DegreePerRing degrees, starting from StartDegree, and emits two triangles that join the
    ''' inner and outer radius at the segment's start and end angles. For example StartDegree 0,
    ''' DegreePerRing 90 and Rings 4 give four quarter segments that close a full ring in 24
    ''' vertices.
    ''' </summary>
    Public Function CreateDonut(ByVal Rect As Drawing.RectangleF, ByVal InnerRadius As Single, ByVal OuterRadius As Single, ByVal StartDegree As Single, _
    ByVal DegreePerRing As Single, ByVal Rings As Integer) As Vector3()


        Dim NumTris As Integer
        Dim RingLength As Single

        Dim VertArr() As Vector3
        Dim n As Integer

        Dim BaseVert As Vector3
        Dim TopVert As Vector3
        Dim BaseVertRotVect As Vector3
        Dim BaseVertRotVectTemp As Vector3
        Dim TopVertRotVect As Vector3
        Dim TopVertRotVectTemp As Vector3
        Dim OldBaseVertRot As Vector3
        Dim OldTopVertRot As Vector3

        Dim i As Integer

        ' At least two segments are required; with fewer, the call throws before anything is
        ' allocated.
        If Rings < 2 Then Throw New ArgumentOutOfRangeException("Rings", Rings, "Rings parameter must be 2 or heigher.")

        NumTris = Rings * 2

        ' Six vertices per segment: Rings times two triangles times three vertices.
        VertArr = New Vector3(NumTris * 3 - 1) {}

        ' Both edge points start on the Y axis at their radius and are swung into place by
        ' rotating only the third angle component, converted to radians.
        BaseVert = New Vector3(0, InnerRadius, 0)
        TopVert = New Vector3(0, OuterRadius, 0)

        RingLength = StartDegree

        For i = 0 To Rings - 1

            OldBaseVertRot = New Vector3
            BaseVertRotVect = MathHelpers.RotateAroundAxis(OldBaseVertRot, BaseVert, New Vector3(DegreeToRadian(0), DegreeToRadian(0), DegreeToRadian(RingLength)))

            OldBaseVertRot = New Vector3
            OldTopVertRot = New Vector3(DegreeToRadian(0), DegreeToRadian(0), DegreeToRadian(RingLength))
            TopVertRotVect = MathHelpers.RotateAroundAxis(OldBaseVertRot, TopVert, OldTopVertRot)

            OldBaseVertRot = New Vector3
            BaseVertRotVectTemp = MathHelpers.RotateAroundAxis(OldBaseVertRot, BaseVert, New Vector3(DegreeToRadian(0), DegreeToRadian(0), DegreeToRadian(RingLength + DegreePerRing)))

            OldTopVertRot = New Vector3
            TopVertRotVectTemp = MathHelpers.RotateAroundAxis(OldTopVertRot, TopVert, New Vector3(DegreeToRadian(0), DegreeToRadian(0), DegreeToRadian(RingLength + DegreePerRing)))

            ' The first triangle is inner start, outer start, inner end. The second reuses inner
            ' end and outer start and adds outer end, so the pair covers the quad with no gap.
            VertArr(n) = BaseVertRotVect
            VertArr(n + 1) = TopVertRotVect
            VertArr(n + 2) = BaseVertRotVectTemp

            VertArr(n + 3) = BaseVertRotVectTemp
            VertArr(n + 4) = TopVertRotVect
            VertArr(n + 5) = TopVertRotVectTemp

            ' RingLength holds the running start angle, so segment i begins at StartDegree plus i
            ' times DegreePerRing.
            RingLength += DegreePerRing

            n += 6

        Next

        Return VertArr

    End Function

    ''' <summary>
    ''' Assembles six faces from CreatePlane grids, each turned by its own angle set through
    ''' MathHelpers.RotateAroundAxis and then offset by Center. An X-Y face at depth -Size.Z/2 is
    ''' used twice, a Z-Y face at -Size.X/2 twice and an X-Z face at -Size.Y/2 twice. Rows, Columns
    ''' and Stacks set the grid for each pair, so the total is 12 × (Rows × Columns + Rows × Stacks
    ''' + Stacks × Columns) vertices; with all three at 1 that is 36.
    ''' </summary>
    Public Function CreateBox(ByVal Center As Vector3, ByVal Size As Vector3, ByVal Rows As Integer, ByVal Columns As Integer, ByVal Stacks As Integer) As Vector3()

        Dim NumVerts As Integer
        Dim VertArr() As Vector3
        Dim n As Integer
        Dim halfSize As Vector3 = New Vector3(Size.X / 2, Size.Y / 2, Size.Z / 2)

        Dim i As Integer

        Dim CurrentRect As Drawing.RectangleF
        Dim PlaneVerts() As Vector3

        'top
        CurrentRect = New Drawing.RectangleF(-halfSize.X, -halfSize.Y, Size.X, Size.Y)
        PlaneVerts = CreatePlane(CurrentRect, Rows, Columns, -halfSize.Z)

        ' The array first holds just one face. Each later face enlarges it with ReDim Preserve,
        ' and n keeps counting across faces, so writes carry on where the previous face ended.
        NumVerts = PlaneVerts.Length * 1


        VertArr = New Vector3(NumVerts - 1) {}

        For i = 0 To PlaneVerts.Length - 1

            VertArr(n) = MathHelpers.RotateAroundAxis(New Vector3, PlaneVerts(i), New Vector3(DegreeToRadian(0), DegreeToRadian(0), DegreeToRadian(0)))
            ' Add changes the stored array element itself, so the rotation happens around the
            ' origin and the Center offset comes after it.
            VertArr(n).Add(Center)

            n += 1

        Next

        'bottom
        ReDim Preserve VertArr(VertArr.Length + PlaneVerts.Length - 1)

        For i = 0 To PlaneVerts.Length - 1

            VertArr(n) = MathHelpers.RotateAroundAxis(New Vector3, PlaneVerts(i), New Vector3(DegreeToRadian(180), DegreeToRadian(0), DegreeToRadian(0)))
            VertArr(n).Add(Center)

            n += 1

        Next

        ' For the side pair, the rectangle spans Z by Y, so Stacks takes the place of Columns, and
        ' the plane sits at -Size.X/2 before rotation.
        CurrentRect = New Drawing.RectangleF(-halfSize.Z, -halfSize.Y, Size.Z, Size.Y)
        PlaneVerts = CreatePlane(CurrentRect, Rows, Stacks, -halfSize.X)


        ReDim Preserve VertArr(VertArr.Length + PlaneVerts.Length - 1)

        For i = 0 To PlaneVerts.Length - 1

            VertArr(n) = MathHelpers.RotateAroundAxis(New Vector3, PlaneVerts(i), New Vector3(DegreeToRadian(90), DegreeToRadian(0), DegreeToRadian(0)))
            VertArr(n).Add(Center)

            n += 1

        Next

        ReDim Preserve VertArr(VertArr.Length + PlaneVerts.Length - 1)

        For i = 0 To PlaneVerts.Length - 1

            VertArr(n) = MathHelpers.RotateAroundAxis(New Vector3, PlaneVerts(i), New Vector3(DegreeToRadian(270), DegreeToRadian(0), DegreeToRadian(0)))
            VertArr(n).Add(Center)

            n += 1

        Next

        ' The last pair is an X by Z rectangle with Stacks as rows and Columns as columns, placed
        ' at -Size.Y/2. It is turned through the second angle component rather than the first.
        CurrentRect = New Drawing.RectangleF(-halfSize.X, -halfSize.Z, Size.X, Size.Z)
        PlaneVerts = CreatePlane(CurrentRect, Stacks, Columns, -halfSize.Y)

        ReDim Preserve VertArr(VertArr.Length + PlaneVerts.Length - 1)

        For i = 0 To PlaneVerts.Length - 1

            VertArr(n) = MathHelpers.RotateAroundAxis(New Vector3, PlaneVerts(i), New Vector3(DegreeToRadian(0), DegreeToRadian(90), DegreeToRadian(0)))
            VertArr(n).Add(Center)

            n += 1

        Next

        ReDim Preserve VertArr(VertArr.Length + PlaneVerts.Length - 1)

        For i = 0 To PlaneVerts.Length - 1

            VertArr(n) = MathHelpers.RotateAroundAxis(New Vector3, PlaneVerts(i), New Vector3(DegreeToRadian(0), DegreeToRadian(270), DegreeToRadian(0)))
            VertArr(n).Add(Center)

            n += 1

        Next

        Return VertArr

    End Function


    Public Function CreatePlane(ByVal Rect As Drawing.Rectangle, ByVal Rows As Integer, ByVal Columns As Integer, Optional ByVal Depth As Single = 0) As Vector3()

        Return CreatePlane(New Drawing.RectangleF(Rect.Left, Rect.Top, Rect.Width, Rect.Height), Rows, Columns, Depth)

    End Function

    ''' <summary>
    ''' Overloads without a Device name use Graphics.mstrCurrentDevice, and those without a Format
    ''' read the format from the mesh itself. Every path ends in the version taking Device, Stream
    ''' and Format.
    ''' </summary>
    Public Function LoadMesh(ByVal Name As String, ByVal Filename As String, Optional ByVal MeshFlags As MeshFlags = Managed.MeshFlags.Managed) As Boolean

        Return LoadMesh(Graphics.mstrCurrentDevice, Name, Filename, MeshFlags)

    End Function


    ''' <summary>
    ''' The file is opened only to reach its underlying stream, which is closed once loading
    ''' returns.
    ''' </summary>
    Public Function LoadMesh(ByVal Device As String, ByVal Name As String, ByVal Filename As String, Optional ByVal MeshFlags As MeshFlags = Managed.MeshFlags.Managed) As Boolean

        Dim S As IO.StreamReader

        S = New IO.StreamReader(Filename)

        LoadMesh = LoadMesh(Device, Name, S.BaseStream, MeshFlags)

        S.Close()
        S = Nothing

    End Function

    Public Function LoadMesh(ByVal Name As String, ByVal Stream As IO.Stream, Optional ByVal MeshFlags As MeshFlags = Managed.MeshFlags.Managed) As Boolean

        Return LoadMesh(Graphics.mstrCurrentDevice, Name, Stream, MeshFlags)

    End Function

    ''' <summary>
    ''' Loads the stream's mesh once only to learn its vertex format, then rewinds and loads it
    ''' again with that format, so the stream must allow setting Position.
    ''' </summary>
    Public Function LoadMesh(ByVal Device As String, ByVal Name As String, ByVal Stream As IO.Stream, Optional ByVal MeshFlags As MeshFlags = Managed.MeshFlags.Managed) As Boolean

        Dim mfnVertexFormats As VertexFormats
        Dim mtmpMesh As Managed.Mesh

        Dim mlngMeshStart As Long
        Dim mobjGraphicsDevice As GraphicsDevice

        ' An unknown device name is reported through SpecifyError and returns False rather than
        ' throwing.
        If Not Graphics.mobjDevices.ContainsKey(Device) Then
            SpecifyError("DXTools.GeoHelpers.LoadMesh", "A device with that name has not been initilized yet!")
            Return False
        End If

        mobjGraphicsDevice = Graphics.mobjDevices(Device)

        'Get Verts Info
        mlngMeshStart = Stream.Position

        ' This first mesh is disposed as soon as its VertexFormat has been read; only the format
        ' is kept.
        mtmpMesh = Managed.Mesh.FromStream(Stream, MeshFlags, mobjGraphicsDevice.mobjDevice)
        mfnVertexFormats = mtmpMesh.VertexFormat

        mtmpMesh.Dispose()
        mtmpMesh = Nothing

        'Reset Stream Position
        Stream.Position = mlngMeshStart

        'Load Mesh With Verts Info
        LoadMesh = LoadMesh(Device, Name, Stream, mfnVertexFormats, MeshFlags)

    End Function

    Public Function LoadMesh(ByVal Name As String, ByVal Stream As IO.Stream, _
    ByVal Format As VertexFormats, Optional ByVal MeshFlags As MeshFlags = Managed.MeshFlags.Managed) As Boolean

        Return LoadMesh(Graphics.mstrCurrentDevice, Name, Stream, Format, MeshFlags)

    End Function


    ''' <summary>
    ''' Loads a mesh with its materials and registers them under Name. It returns False without
    ''' touching the tables when the device is unknown, when it is not yet initialised
    ''' (mblnHasBeenInit), or when Name is already in Meshes.mobjMeshes, so a duplicate name never
    ''' replaces an existing mesh.
    ''' </summary>
    Public Function LoadMesh(ByVal Device As String, ByVal Name As String, ByVal Stream As IO.Stream, _
    ByVal Format As VertexFormats, Optional ByVal MeshFlags As MeshFlags = Managed.MeshFlags.Managed) As Boolean

        Dim tempMat As Managed.ExtendedMaterial

        Dim j As Integer
        Dim tmpMtrlPath() As Managed.ExtendedMaterial
        Dim tstMesh As Mesh

        Dim tmpMesh As Managed.Mesh
        Dim tmpMatName As String

        Dim btxTexture As Managed.BaseTexture
        Dim tmpTexName As String

        Dim mobjGraphicsDevice As GraphicsDevice

        If Not Graphics.mobjDevices.ContainsKey(Device) Then
            SpecifyError("DXTools.GeoHelpers.LoadMesh", "A device with that name has not been initilized yet!")
            Return False
        End If

        mobjGraphicsDevice = Graphics.mobjDevices(Device)

        With mobjGraphicsDevice
            If Not .mblnHasBeenInit Then Return False
        End With

        If Meshes.mobjMeshes.ContainsKey(Name) Then Return False

        tempMat = New Managed.ExtendedMaterial
        tmpMtrlPath = Nothing
        tstMesh = New Mesh

        ' Reading starts at the stream's current Position; FromStream also fills tmpMtrlPath with
        ' the file's extended materials.
        tmpMesh = Managed.Mesh.FromStream(Stream, MeshFlags, mobjGraphicsDevice.mobjDevice, tmpMtrlPath)

        ' The stored mesh is a clone in the requested vertex format; the loaded original is
        ' disposed right after cloning.
        tstMesh.Mesh = tmpMesh.Clone(MeshFlags, Format, mobjGraphicsDevice.mobjDevice)

        tmpMesh.Dispose()
        tmpMesh = Nothing


        ' Each material j is stored as Name_Materialj, for example "Tree_Material0", and listed in
        ' mobjMaterials in file order.
        For j = 0 To tmpMtrlPath.Length - 1

            tempMat = tmpMtrlPath(j)

            tmpMatName = Name & "_Material" & j.ToString

            Materials.AddMaterial(tmpMatName, tempMat.Material3D, False)
            tstMesh.mobjMaterials.Add(tmpMatName)

            ' Only materials with a non-empty texture file name add a texture entry. So
            ' mobjTextures can be shorter than mobjMaterials, and its indexes need not match the
            ' material indexes.
            If Not tempMat.TextureFilename Is Nothing AndAlso Not tempMat.TextureFilename = String.Empty Then

                btxTexture = Nothing
                ' tmpTexName is set before the event call; whatever it holds after DoLoadMesh
                ' returns is the name recorded for the texture.
                tmpTexName = "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}"

                gobjEvents.DoLoadMesh(Name, tempMat.TextureFilename, btxTexture, tmpTexName)

                tstMesh.mobjTextures.Add(tmpTexName)

            End If

        Next

        ' The mesh entry appears only after every material has been processed.
        Meshes.AddMesh(Name, tstMesh)

        Return True

    End Function

    ''' <summary>
    ''' The default ellipse has 359 points one degree apart starting at 0, so it ends at 358
    ''' degrees, one step short of the start.
    ''' </summary>
    Public Function GenerateEllipsePoints(ByVal R As Drawing.RectangleF) As Vector2()

        Return GenerateEllipsePoints(R, 359, Geometry.DegreeToRadian(1), Geometry.DegreeToRadian(0))

    End Function


    Public Function GenerateEllipsePoints(ByVal R As Drawing.Rectangle, ByRef Pts As Vector2()) As Vector2()

        Return GenerateEllipsePoints(New Drawing.RectangleF(R.Left, R.Top, R.Width, R.Height))

    End Function


    Public Function GenerateEllipsePoints(ByVal R As Drawing.Rectangle, ByVal NumPoints As Integer, ByVal DegPerPoint As Single, ByVal StartDeg As Single) As Vector2()

        Return GenerateEllipsePoints(New Drawing.RectangleF(R.Left, R.Top, R.Width, R.Height), NumPoints, DegPerPoint, StartDeg)

    End Function


    Public Function BuildVertRectangleStrip(ByVal Rect As Drawing.Rectangle, ByVal StripCount As Integer) As Vector3()

        Return BuildVertRectangleStrip(New Drawing.RectangleF(Rect.Left, Rect.Top, Rect.Width, Rect.Height), StripCount, Nothing)

    End Function

    Public Function BuildVertRectangleStrip(ByVal Rect As Drawing.Rectangle, ByVal StripCount As Integer, ByRef tVerts As Vector2()) As Vector3()

        Return BuildVertRectangleStrip(New Drawing.RectangleF(Rect.Left, Rect.Top, Rect.Width, Rect.Height), StripCount, tVerts)

    End Function

    Public Function BuildVertRectangleStrip(ByVal Rect As Drawing.RectangleF, ByVal StripCount As Integer) As Vector3()

        Return BuildVertRectangleStrip(Rect, StripCount, Nothing)

    End Function

    Public Function BuildHorizRectangleStrip(ByVal Rect As Drawing.Rectangle, ByVal StripCount As Integer) As Vector3()

        Return BuildHorizRectangleStrip(New Drawing.RectangleF(Rect.Left, Rect.Top, Rect.Width, Rect.Height), StripCount, Nothing)

    End Function

    Public Function BuildHorizRectangleStrip(ByVal Rect As Drawing.Rectangle, ByVal StripCount As Integer, ByRef tVerts As Vector2()) As Vector3()

        Return BuildHorizRectangleStrip(New Drawing.RectangleF(Rect.Left, Rect.Top, Rect.Width, Rect.Height), StripCount, tVerts)

    End Function

    Public Function BuildHorizRectangleStrip(ByVal Rect As Drawing.RectangleF, ByVal StripCount As Integer) As Vector3()

        Return BuildHorizRectangleStrip(Rect, StripCount, Nothing)

    End Function


    ''' <summary>
    ''' Returns PointCount evenly spaced points from V1 to V2, both ends included, by linear
    ''' interpolation with t = index / (PointCount - 1).
    ''' </summary>
    Public Function BuildLinePoints(ByVal V1 As Vector3, ByVal V2 As Vector3, ByVal PointCount As Integer) As Vector3()

        Dim mlngCtr As Integer
        Dim mvctPts() As Vector3

        ' Fewer than two points cannot hold both ends.
        If PointCount < 2 Then Throw New ArgumentOutOfRangeException("PointCount")

        ReDim mvctPts(PointCount - 1)

        mlngCtr = 0

        ' The loop stops once the index reaches PointCount - 1 (t = 1), and that last slot is then
        ' set to V2 exactly. With PointCount 3 the points are V1, the midpoint (t = 0.5) and V2.
        Do Until mlngCtr / (PointCount - 1) = 1
            mvctPts(mlngCtr) = Vector3.Lerp(V1, V2, mlngCtr / (PointCount - 1))
            mlngCtr += 1
        Loop

        mvctPts(mvctPts.Length - 1) = V2

        Return mvctPts

    End Function

    ''' <summary>
    ''' Same steps as the Vector3 version, in two dimensions.
    ''' </summary>
    Public Function BuildLinePoints(ByVal V1 As Vector2, ByVal V2 As Vector2, ByVal PointCount As Integer) As Vector2()

        Dim mlngCtr As Integer
        Dim mvctPts() As Vector2

        If PointCount < 2 Then Throw New ArgumentOutOfRangeException("PointCount")

        ReDim mvctPts(PointCount - 1)

        mlngCtr = 0

        Do Until mlngCtr / (PointCount - 1) = 1
            mvctPts(mlngCtr) = Vector2.Lerp(V1, V2, mlngCtr / (PointCount - 1))
            mlngCtr += 1
        Loop

        mvctPts(mvctPts.Length - 1) = V2

        Return mvctPts

    End Function


    ''' <summary>
    ''' The texture coordinates are computed but not handed back.
    ''' </summary>
    Public Function BuildCylinderStrip(ByVal Position As Vector3, ByVal Radius As Single, ByVal StripCount As Integer, ByVal Height As Single) As Vector3()

        Return BuildCylinderStrip(Position, Radius, StripCount, Height, Nothing)

    End Function

    ''' <summary>
    ''' Reads the first level of the texture as a height map: every PixelSkipX-th pixel of every
    ''' PixelSkipY-th row becomes a point (column, brightness, row) times Scaling, row by row.
    ''' Width and Height return the number of points across and down.
    ''' </summary>
    Public Function GenerateHeightMap(ByVal HeightMap As Managed.Texture, ByVal Scaling As Vector3, ByVal PixelSkipX As Integer, ByVal PixelSkipY As Integer, ByRef Width As Integer, ByRef Height As Integer) As Vector3()

        If HeightMap Is Nothing Then Throw New ArgumentNullException("HeightMap")
        ' A skip below 1 would make the loops step by zero or backwards, so it is rejected up
        ' front.
        If PixelSkipX < 1 Then Throw New ArgumentOutOfRangeException("PixelSkipX")
        If PixelSkipY < 1 Then Throw New ArgumentOutOfRangeException("PixelSkipY")

        Dim Desc As SurfaceDescription = HeightMap.GetLevelDescription(0)
        ' Locks level 0 read-only and reads it as Desc.Width × Desc.Height integers, one per
        ' pixel, indexed row by row below.
        Dim Pixels() As Integer = CType(HeightMap.LockRectangle(GetType(Integer), 0, LockFlags.ReadOnly, Desc.Width * Desc.Height), Integer())
        Dim Verts() As Vector3
        Dim Pixel As Drawing.Color
        Dim n As Integer

        ' Counts the sampled columns and rows the same way the loops step. A width of 256 with
        ' PixelSkipX 2 gives 255 \ 2 + 1 = 128 points, at X = 0, 2, …, 254.
        Width = (Desc.Width - 1) \ PixelSkipX + 1
        Height = (Desc.Height - 1) \ PixelSkipY + 1
        Verts = New Vector3(Width * Height - 1) {}

        For Y As Integer = 0 To Desc.Height - 1 Step PixelSkipY
            For X As Integer = 0 To Desc.Width - 1 Step PixelSkipX
                ' Each integer is read as a packed ARGB colour.
                Pixel = Drawing.Color.FromArgb(Pixels(Y * Desc.Width + X))
                ' Height is the mean of red, green and blue, and widening R to Integer first keeps
                ' the byte sum (up to 765) from overflowing. A pixel (200, 100, 0) gives 100 ×
                ' Scaling.Y. X and Z are the pixel's column and row times Scaling.
                Verts(n) = New Vector3(X * Scaling.X, (CInt(Pixel.R) + Pixel.G + Pixel.B) / 3.0F * Scaling.Y, Y * Scaling.Z)
                n += 1
            Next
        Next

        ' The level stays locked while sampling and is released just before returning.
        HeightMap.UnlockRectangle(0)
        Return Verts

    End Function

    ''' <summary>
    ''' Builds a flat grid as a triangle list at Z = Depth: Rows by Columns cells across Rect, two
    ''' clockwise triangles (six vertices) per cell.
    ''' </summary>
    Public Function CreatePlane(ByVal Rect As Drawing.RectangleF, ByVal Rows As Integer, ByVal Columns As Integer, Optional ByVal Depth As Single = 0) As Vector3()

        If Rows < 1 Then Throw New ArgumentOutOfRangeException("Rows", Rows, "Rows parameter must be 1 or heigher.")
        If Columns < 1 Then Throw New ArgumentOutOfRangeException("Columns", Columns, "Columns parameter must be 1 or heigher.")

        ' Six vertices per cell. For example Rect (0, 0, 10, 10) with Rows 2 and Columns 5 gives
        ' cells 2 wide and 5 high and 60 vertices.
        Dim VertArr(Rows * Columns * 6 - 1) As Vector3
        Dim CellW As Single = Rect.Width / Columns
        Dim CellH As Single = Rect.Height / Rows
        Dim X0, Y0, X1, Y1 As Single
        Dim n As Integer

        For R As Integer = 0 To Rows - 1
            For C As Integer = 0 To Columns - 1
                ' Cell corners are the rectangle's origin plus whole cell steps, so the grid ends
                ' at the far edges up to float rounding.
                X0 = Rect.Left + C * CellW : X1 = X0 + CellW
                Y0 = Rect.Top + R * CellH : Y1 = Y0 + CellH
                ' The first triangle is (X0,Y0), (X0,Y1), (X1,Y0) and the second is (X1,Y0),
                ' (X0,Y1), (X1,Y1); the two share the cell's diagonal.
                VertArr(n) = New Vector3(X0, Y0, Depth)
                VertArr(n + 1) = New Vector3(X0, Y1, Depth)
                VertArr(n + 2) = New Vector3(X1, Y0, Depth)
                VertArr(n + 3) = New Vector3(X1, Y0, Depth)
                VertArr(n + 4) = New Vector3(X0, Y1, Depth)
                VertArr(n + 5) = New Vector3(X1, Y1, Depth)
                n += 6
            Next
        Next

        Return VertArr

    End Function

    ''' <summary>
    ''' NumPoints points on the ellipse inside R, the first at angle StartDeg and each next one
    ''' DegPerPoint further on; both angles are in radians, as the short overload passes them.
    ''' </summary>
    Public Function GenerateEllipsePoints(ByVal R As Drawing.RectangleF, ByVal NumPoints As Integer, ByVal DegPerPoint As Single, ByVal StartDeg As Single) As Vector2()

        If NumPoints < 1 Then Throw New ArgumentOutOfRangeException("NumPoints")

        Dim Pts(NumPoints - 1) As Vector2
        ' The centre and half-sizes of R give the ellipse radii. For R (0, 0, 100, 50) the centre
        ' is (50, 25), angle 0 lands on (100, 25) and angle π/2 lands on (50, 50).
        Dim CenterX As Single = R.Left + R.Width / 2
        Dim CenterY As Single = R.Top + R.Height / 2
        Dim Angle As Double

        For i As Integer = 0 To NumPoints - 1
            Angle = StartDeg + i * DegPerPoint
            Pts(i) = New Vector2(CSng(CenterX + R.Width / 2 * Math.Cos(Angle)), CSng(CenterY + R.Height / 2 * Math.Sin(Angle)))
        Next

        Return Pts

    End Function

    ''' <summary>
    ''' Cuts Rect into StripCount vertical slices and returns a triangle strip over them: a top and a
    ''' bottom vertex at each slice edge, left to right. tVerts gets the matching texture coordinates.
    ''' </summary>
    Public Function BuildVertRectangleStrip(ByVal Rect As Drawing.RectangleF, ByVal StripCount As Integer, ByRef tVerts As Vector2()) As Vector3()

        If StripCount < 1 Then Throw New ArgumentOutOfRangeException("StripCount")

        Dim Verts((StripCount + 1) * 2 - 1) As Vector3
        Dim X As Single

        tVerts = New Vector2(Verts.Length - 1) {}
        ' The loop runs StripCount + 1 times, giving 2 × (StripCount + 1) vertices. Rect (0, 0,
        ' 10, 4) with StripCount 2 gives X = 0, 5, 10 and U = 0, 0.5, 1, with V 0 on the top
        ' vertex and 1 on the bottom one.
        For i As Integer = 0 To StripCount
            X = Rect.Left + Rect.Width * i / StripCount
            Verts(i * 2) = New Vector3(X, Rect.Top, 0)
            Verts(i * 2 + 1) = New Vector3(X, Rect.Bottom, 0)
            tVerts(i * 2) = New Vector2(CSng(i / StripCount), 0)
            tVerts(i * 2 + 1) = New Vector2(CSng(i / StripCount), 1)
        Next

        Return Verts

    End Function

    ''' <summary>
    ''' Cuts Rect into StripCount horizontal slices and returns a triangle strip over them: a left
    ''' and a right vertex at each slice edge, top to bottom. tVerts gets the texture coordinates.
    ''' </summary>
    Public Function BuildHorizRectangleStrip(ByVal Rect As Drawing.RectangleF, ByVal StripCount As Integer, ByRef tVerts As Vector2()) As Vector3()

        If StripCount < 1 Then Throw New ArgumentOutOfRangeException("StripCount")

        Dim Verts((StripCount + 1) * 2 - 1) As Vector3
        Dim Y As Single

        tVerts = New Vector2(Verts.Length - 1) {}
        ' The same layout turned on its side: each slice edge gives a left then a right vertex. V
        ' runs from 0 at the top to 1 at the bottom, and U is 0 on the left and 1 on the right.
        For i As Integer = 0 To StripCount
            Y = Rect.Top + Rect.Height * i / StripCount
            Verts(i * 2) = New Vector3(Rect.Left, Y, 0)
            Verts(i * 2 + 1) = New Vector3(Rect.Right, Y, 0)
            tVerts(i * 2) = New Vector2(0, CSng(i / StripCount))
            tVerts(i * 2 + 1) = New Vector2(1, CSng(i / StripCount))
        Next

        Return Verts

    End Function

    ''' <summary>
    ''' A triangle strip around an upright cylinder standing on Position: a bottom and a top vertex
    ''' at each of StripCount + 1 steps round the circle (the last closes it). tVerts gets the
    ''' texture coordinates.
    ''' </summary>
    Public Function BuildCylinderStrip(ByVal Position As Vector3, ByVal Radius As Single, ByVal StripCount As Integer, ByVal Height As Single, ByRef tVerts As Vector2()) As Vector3()

        ' Fewer than three steps round the circle cannot enclose any area around the axis.
        If StripCount < 3 Then Throw New ArgumentOutOfRangeException("StripCount")

        Dim Verts((StripCount + 1) * 2 - 1) As Vector3
        Dim Angle As Double

        tVerts = New Vector2(Verts.Length - 1) {}
        ' StripCount 4 gives angles of 0, 90, 180, 270 and 360 degrees, or ten vertices. The last
        ' pair repeats the first position but carries U = 1, so the texture wraps once.
        For i As Integer = 0 To StripCount
            Angle = 2 * Math.PI * i / StripCount
            ' The circle lies in the X-Z plane around Position, and each top vertex copies the
            ' bottom one raised by Height.
            Verts(i * 2) = New Vector3(CSng(Position.X + Radius * Math.Cos(Angle)), Position.Y, CSng(Position.Z + Radius * Math.Sin(Angle)))
            Verts(i * 2 + 1) = New Vector3(Verts(i * 2).X, Position.Y + Height, Verts(i * 2).Z)
            ' V is 1 at the base and 0 at the top.
            tVerts(i * 2) = New Vector2(CSng(i / StripCount), 1)
            tVerts(i * 2 + 1) = New Vector2(CSng(i / StripCount), 0)
        Next

        Return Verts

    End Function

#End Region


End Module
