' Collects shared Direct3D helpers as module-level functions: color blending, building a normal
' map from a height texture, greyscale conversion, primitive counts, texture-coordinate and
' clamping math, display-mode checks, viewport construction and bit counts for surface and depth
' formats. Most groups are overload families. In each, the thin overloads convert their Size,
' Point, Rectangle or vector arguments and forward to one core overload, so a change in behaviour
' belongs in that core. The texture routines lock level 0 of a texture, copy its bytes into
' arrays, work on them, and write them back before unlocking, all within the same call. The module
' keeps no state between calls. Outside the libraries it imports, it calls only the Textures
' module for lookup and the General module for error reporting.
Imports System.Drawing
Imports System.IO
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Module GeneralHelpers

#Region "Color Functions"

    ' Color functions
    Public Function BlendColor(ByVal C1 As Color, ByVal C2 As Color, ByVal t As Single) As Color
        ' Linearly blend two colors together
        Return Color.FromArgb(Blend(C1.A, C2.A, t), Blend(C1.R, C2.R, t), Blend(C1.G, C2.G, t), Blend(C1.B, C2.B, t))
    End Function
    ''' <summary>
    ''' C1 and C2 are packed 32-bit ARGB values as Color.FromArgb(Integer) reads them, with alpha in
    ''' the top byte. Blending therefore covers all four channels, alpha included.
    ''' </summary>
    Public Function BlendColor(ByVal C1 As Integer, ByVal C2 As Integer, ByVal t As Single) As Color
        ' Linearly blend two colors together
        Return BlendColor(Color.FromArgb(C1), Color.FromArgb(C2), t)
    End Function
    ''' <summary>
    ''' Computes C1 + t * (C2 - C1) per channel: t = 0 gives C1, t = 1 gives C2, and red 100 to 200
    ''' at t = 0.25 gives 125. A t outside 0 to 1 extrapolates, and a channel can leave 0 to 255,
    ''' which Color.FromArgb rejects with an ArgumentException.
    ''' </summary>
    Private Function Blend(ByVal C1 As Integer, ByVal C2 As Integer, ByVal t As Single) As Integer
        ' CInt rounds halves to the even neighbour, so blending 100 to 101 at t = 0.5 gives 100.5
        ' and then 100, not 101.
        Return CInt(C1 + t * (C2 - C1))
    End Function

#End Region

#Region " Texture Functions "

    ''' <summary>
    ''' Looks the name up through Textures.ReturnTexture and, if it is found, rebuilds that texture
    ''' in place as its own normal map. True reports only that the lookup succeeded; the worker
    ''' overload's own return value is not passed on.
    ''' </summary>
    Public Function GenerateNormalMap(ByVal Texture As String, Optional ByVal BumpFactor As Integer = 64) As Boolean
        Dim T As Texture

        T = Textures.ReturnTexture(Texture)
        If T Is Nothing Then
            Return False
        End If

        Call GenerateNormalMap(T, T, BumpFactor)

        Return True
    End Function

    ''' <summary>
    ''' Passes the same texture as both height map and normal map. This works in place because the
    ''' worker reads every height into arrays and unlocks before it writes anything back. Nothing
    ''' gives False without calling the worker.
    ''' </summary>
    Public Function GenerateNormalMap(ByVal Texture As Texture, Optional ByVal BumpFactor As Integer = 64) As Boolean
        If Texture Is Nothing Then
            Return False
        End If

        Call GenerateNormalMap(Texture, Texture, BumpFactor)

        Return True
    End Function

    ''' <summary>
    ''' Both names must resolve. Or evaluates both lookups even when the first one fails, and either
    ''' missing texture gives False before any work is done.
    ''' </summary>
    Public Function GenerateNormalMap(ByVal HeightMap As String, ByVal NormalMap As String, Optional ByVal BumpFactor As Integer = 64) As Boolean
        Dim H, N As Texture

        H = Textures.ReturnTexture(HeightMap)
        N = Textures.ReturnTexture(NormalMap)

        If N Is Nothing Or H Is Nothing Then
            Return False
        End If

        Call GenerateNormalMap(H, N, BumpFactor)

        Return True
    End Function

    ''' <summary>
    ''' Core normal-map builder. It reads level 0 of HeightMap as 4-byte texels, turns each texel
    ''' into a height, derives a surface normal from the texel and its neighbours at i + 1 and j +
    ''' 1, and writes the normal plus the height into level 0 of NormalMap. Any exception, including
    ''' the size-mismatch ones thrown below, is caught, reported through General.SpecifyError and
    ''' turned into False, so callers only see the Boolean.
    ''' </summary>
    Public Function GenerateNormalMap(ByVal HeightMap As Texture, ByVal NormalMap As Texture, Optional ByVal BumpFactor As Integer = 64) As Boolean
        Try
            ' Create temps
            Dim p0 As Vector3()
            ' Three working points per texel: index 0 is the texel itself, 1 its neighbour at i +
            ' 1, and 2 its neighbour at j + 1.
            ReDim p0(2)


            ' Factors below 1 are raised to 1; there is no upper limit.
            If BumpFactor < 1 Then
                BumpFactor = 1
            End If

            Dim Texsize, Texheight As Integer

            ' Only surface level 0 is sized, read and written; any other levels of either texture
            ' are left as they were.
            Texsize = HeightMap.GetSurfaceLevel(0).Description.Width
            Texheight = HeightMap.GetSurfaceLevel(0).Description.Height

            ' Width and height must match because one index pair addresses the same texel in both
            ' buffers. These exceptions do not reach the caller; they end in the Catch below.
            If Not (Texsize = NormalMap.GetSurfaceLevel(0).Description.Width) Then
                Throw New ArithmeticException("The width of HeightMap and NormalMap texture are not the same.")
            End If
            If Not (Texheight = NormalMap.GetSurfaceLevel(0).Description.Height) Then
                Throw New ArithmeticException("The height of HeightMap and NormalMap texture are not the same.")
            End If

            ' The buffers hold four bytes per texel with no gap between rows, so 256 by 256 texels
            ' need 262144 bytes. Bits2 receives the height map and Bits collects the output.
            Dim Bits(Texsize * Texheight * 4 - 1) As Byte
            Dim Bits2(Texsize * Texheight * 4 - 1) As Byte

            Dim HeightValues(Texsize - 1, Texheight - 1) As Byte
            Dim Normals(Texsize - 1, Texheight - 1) As Vector3

            Dim stream As GraphicsStream
            Dim i, j As Integer
            Dim Length As Integer

            ' The height map is locked, read whole and unlocked before the normal map is locked.
            ' The two locks therefore never overlap, which matters when both arguments are the
            ' same texture.
            stream = HeightMap.LockRectangle(0, LockFlags.None)
            Length = stream.Read(Bits2, 0, Bits2.Length)

            stream = Nothing

            HeightMap.UnlockRectangle(0)


            ' CurrentTexel advances four bytes per inner step. Because the inner loop runs over j,
            ' consecutive texels in the buffer go to HeightValues(i, j), HeightValues(i, j + 1)
            ' and so on.
            Dim CurrentTexel As Integer = 0                                         ' Insure that the colors don't run over to the next textel
            For i = 0 To Texsize - 1                    ' First let us get the height map
                For j = 0 To Texheight - 1
                    Dim L As Integer
                    ' The height is the mean of the first three bytes of the texel; the fourth
                    ' byte is ignored. CInt on the first byte makes the sum an Integer, because
                    ' Byte plus Byte stays a Byte and could overflow past 255. For example, 200 +
                    ' 200 + 200 = 600, and 600 / 3 = 200.
                    L = CInt((CInt(Bits2(CurrentTexel)) + Bits2(CurrentTexel + 1) + Bits2(CurrentTexel + 2)) / 3.0F)   ' Grayscale
                    If L > 255 Then         ' Make sure we don"t print error messages
                        L = 255
                    End If
                    If L < 0 Then
                        L = 0
                    End If

                    HeightValues(i, j) = CType(L, Byte)
                    CurrentTexel += 4
                Next
            Next

            ' Each normal comes from two edges leaving the texel, one one step along i and one
            ' along j. Their heights are the stored heights divided by BumpFactor, so a larger
            ' factor gives flatter normals.
            For i = 0 To Texsize - 1
                For j = 0 To Texheight - 1
                    p0(0).X = CSng(i)
                    p0(0).Y = CSng(j)
                    ' VB's "/" on a Byte and an Integer gives a Double, so a height of 128
                    ' with the default BumpFactor 64 gives Z = 2.0. The clamp above keeps
                    ' BumpFactor at 1 or more, so this division stays finite.
                    p0(0).Z = CSng(HeightValues(i, j) / BumpFactor)

                    ' At the last column the missing neighbour counts as height 0. Border texels
                    ' with a nonzero height therefore slope down toward the edge: height 128 with
                    ' factor 64 gives a drop of 2 there.
                    If i + 1 <= Texsize - 1 Then
                        p0(1).X = CSng(i + 1)
                        p0(1).Y = CSng(j)
                        p0(1).Z = CSng(HeightValues(i + 1, j) / BumpFactor)
                    Else
                        p0(1).X = CSng(i + 1)
                        p0(1).Y = CSng(j)
                        p0(1).Z = 0.0F
                    End If

                    ' The last row is treated the same way: the neighbour past the edge counts as
                    ' height 0.
                    If j + 1 <= Texheight - 1 Then
                        p0(2).X = CSng(i)
                        p0(2).Y = CSng(j + 1)
                        p0(2).Z = CSng(HeightValues(i, j + 1) / BumpFactor)
                    Else
                        p0(2).X = CSng(i)
                        p0(2).Y = CSng(j + 1)
                        p0(2).Z = 0.0F
                    End If

                    Dim t1, t2 As Microsoft.DirectX.Vector3
                    ' With unit steps, t1 = (1, 0, dz1) and t2 = (0, 1, dz2), so their cross
                    ' product is (-dz1, -dz2, 1). Example with BumpFactor 64: a height of 128, 192
                    ' to the right and 128 below give Z values 2, 3 and 2, t1 = (1, 0, 1), t2 =
                    ' (0, 1, 0) and a normal of (-1, 0, 1).
                    t1 = Vector3.Subtract(p0(1), p0(0))
                    t2 = Vector3.Subtract(p0(2), p0(0))
                    Normals(i, j) = Vector3.Cross(t1, t2)
                    ' The Z component before normalizing is always 1, so the vector never has zero
                    ' length. The example normal becomes about (-0.707, 0, 0.707).
                    Normals(i, j).Normalize()
                Next
            Next

            ' k walks the output buffer in the same loop order that CurrentTexel used for the
            ' input, so each normal goes back to the texel it came from.
            Dim k As Integer = 0
            For i = 0 To Texsize - 1
                For j = 0 To Texheight - 1

                    ' Each component c in -1 to 1 maps to 127 * c + 128, which lies between 1 and
                    ' 255 and always fits a Byte; a flat texel (0, 0, 1) becomes 255, 128, 128.
                    ' Byte 0 receives Z, byte 1 Y, byte 2 X and byte 3 the height. The example
                    ' normal gives 218, 128 and 38, because CType rounds 217.8 and 38.2 to the
                    ' nearest whole number.
                    Bits(k + 0) = CType((127 * Normals(i, j).Z) + 128, Byte)
                    Bits(k + 1) = CType((127 * Normals(i, j).Y) + 128, Byte)
                    Bits(k + 2) = CType((127 * Normals(i, j).X) + 128, Byte)
                    Bits(k + 3) = HeightValues(i, j)
                    k += 4
                Next
            Next

            stream = NormalMap.LockRectangle(0, LockFlags.None)
            ' The count comes from Bits2.Length, which equals Bits.Length because both buffers
            ' were sized from the same dimensions.
            stream.Write(Bits, 0, Bits2.Length)

            stream = Nothing
            NormalMap.UnlockRectangle(0)

            Bits = Nothing
            Bits2 = Nothing
            HeightValues = Nothing
            Normals = Nothing

        Catch ex As Exception
            ' The full exception text, stack included, is passed to General.SpecifyError under
            ' this method's name before the False result.
            General.SpecifyError("GeneralHelpers.GenerateNormalMap", ex.ToString)
            Return False
        End Try

        Return True
    End Function

    ' Convert existing texture into a greyscale image.
    Public Sub GenerateGreyscaleMap(ByVal Tex As Texture)
        ' Works in place within a single lock on level 0: read, replace each texel with its grey
        ' value, seek back, write, then unlock. There is no Try here, so any exception reaches the
        ' caller.
        Dim Texsize, Texheight As Integer

        Texsize = Tex.GetSurfaceLevel(0).Description.Width
        Texheight = Tex.GetSurfaceLevel(0).Description.Height

        ' create a buffer to hold texture data
        Dim Bits(Texsize * Texheight * 4 - 1) As Byte
        Dim heightmap(Texsize - 1, Texheight - 1) As Byte

        Dim stream As GraphicsStream
        Dim i, j, Length As Integer

        ' Uses the same layout assumption as the normal-map builder: four bytes per texel, packed
        ' without gaps between rows.
        stream = Tex.LockRectangle(0, LockFlags.None)

        Length = stream.Read(Bits, 0, Bits.Length)   ' Read all of the data in and store it in our bits array
        Dim CurrentTexel As Integer = 0               ' Insure that the colors don't run over to the next textel

        For i = 0 To Texsize - 1                                '' First let us get the height map
            For j = 0 To Texheight - 1
                Dim L As Integer
                ' Grayscale
                L = CInt((CInt(Bits(CurrentTexel)) + Bits(CurrentTexel + 1) + Bits(CurrentTexel + 2)) / 3.0F)
                If L > 255 Then         ' Make sure we don"t print error messages
                    L = 255
                End If
                If L < 0 Then
                    L = 0
                End If

                ' Uses the same averaging as the normal map, then writes the grey value to all
                ' four bytes, the fourth included. Bytes 30, 60 and 90 give 60, and the texel
                ' becomes 60, 60, 60, 60.
                heightmap(i, j) = CType(L, Byte)          ' Set the height data to be that value
                Bits(CurrentTexel + 0) = heightmap(i, j)
                Bits(CurrentTexel + 1) = heightmap(i, j)
                Bits(CurrentTexel + 2) = heightmap(i, j)
                Bits(CurrentTexel + 3) = heightmap(i, j)
                CurrentTexel += 4
            Next
        Next

        ' Read left the stream position at the end of the data. Seeking back to the start makes
        ' Write overwrite the texels instead of running past them.
        stream.Seek(0, SeekOrigin.Begin)
        stream.Write(Bits, 0, Bits.Length)
        stream = Nothing
        Tex.UnlockRectangle(0)

        Bits = Nothing
        heightmap = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Converts a vertex count into the primitive count for a topology. A count too small for one
    ''' primitive gives 0, and leftover vertices are dropped by integer division. A type not listed
    ''' reaches End Function and returns 0, the Integer default.
    ''' </summary>
    Public Function GetPrimitiveCount(ByVal pType As PrimitiveType, ByVal VertCount As Integer) As Integer
        Select Case pType

            Case PrimitiveType.PointList
                ' Number of points
                Return VertCount

            ' Each pair makes one line, so 5 vertices give 2 lines and the fifth vertex goes
            ' unused.
            Case PrimitiveType.LineList
                ' (Number of points / 2)
                If VertCount < 2 Then
                    Return 0
                End If
                Return VertCount \ 2

            ' Every vertex after the first adds a segment, so 4 vertices give 3 segments.
            Case PrimitiveType.LineStrip
                ' (Number of points-1)
                If VertCount < 2 Then
                    Return 0
                End If
                Return VertCount - 1

            ' Every vertex after the first two adds a triangle, so 5 vertices give 3 triangles.
            Case PrimitiveType.TriangleStrip, PrimitiveType.TriangleFan
                ' (Number of points-2)
                If VertCount < 3 Then
                    Return 0
                End If
                Return VertCount - 2

            ' Each group of three makes one triangle, so 7 vertices give 2 triangles and the last
            ' vertex is dropped.
            Case PrimitiveType.TriangleList
                ' (Number of points/3)
                If VertCount < 3 Then
                    Return 0
                End If
                Return VertCount \ 3
        End Select
    End Function

#Region " Texture coordinate functions "

    ' Get texture coordinates for a given image and rectangle
    Public Function UVFromRectangle(ByVal ImageWidth As Single, ByVal ImageHeight As Single, ByVal Left As Single, ByVal Top As Single, ByVal Right As Single, ByVal Bottom As Single) As Vector2()
        ' Corners come back as left-bottom, right-bottom, right-top, left-top. Example: a 256 by
        ' 128 image and the rectangle 64, 32 to 128, 96 give (0.25, 0.75), (0.5, 0.75), (0.5,
        ' 0.25) and (0.25, 0.25).
        Dim ReturnValue(3) As Vector2

        ReturnValue(0) = UVFromPoint(ImageWidth, ImageHeight, Left, Bottom)
        ReturnValue(1) = UVFromPoint(ImageWidth, ImageHeight, Right, Bottom)
        ' Index 3 is filled before index 2; only the index each corner lands in matters, not the
        ' order of these statements.
        ReturnValue(3) = UVFromPoint(ImageWidth, ImageHeight, Left, Top)
        ReturnValue(2) = UVFromPoint(ImageWidth, ImageHeight, Right, Top)

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Integer sizes go through a SizeF, so the call resolves to the SizeF-plus-Integer overload,
    ''' which converts the edges to Single.
    ''' </summary>
    Public Function UVFromRectangle(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer, ByVal Left As Integer, ByVal Top As Integer, _
    ByVal Right As Integer, ByVal Bottom As Integer) As Vector2()
        Return UVFromRectangle(New SizeF(ImageWidth, ImageHeight), Left, Top, Right, Bottom)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As Size, ByVal Left As Single, ByVal Top As Single, ByVal Right As Single, ByVal Bottom As Single) As Vector2()
        Return UVFromRectangle(CSng(ImageSize.Width), CSng(ImageSize.Height), Left, Top, Right, Bottom)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As SizeF, ByVal Left As Single, ByVal Top As Single, ByVal Right As Single, ByVal Bottom As Single) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, Left, Top, Right, Bottom)
    End Function
    ''' <summary>
    ''' With all Integer arguments this resolves to the Integer overload above, which in turn goes
    ''' through SizeF.
    ''' </summary>
    Public Function UVFromRectangle(ByVal ImageSize As Size, ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, Left, Top, Right, Bottom)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As SizeF, ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, CSng(Left), CSng(Top), CSng(Right), CSng(Bottom))
    End Function
    ''' <summary>
    ''' A Rectangle's Right and Bottom are Left + Width and Top + Height, so the far corners land on
    ''' the rectangle's outer border.
    ''' </summary>
    Public Function UVFromRectangle(ByVal ImageSize As Size, ByVal R As Rectangle) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, R.Left, R.Top, R.Right, R.Bottom)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As SizeF, ByVal R As Rectangle) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, CSng(R.Left), CSng(R.Top), CSng(R.Right), CSng(R.Bottom))
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As Size, ByVal R As RectangleF) As Vector2()
        Return UVFromRectangle(CSng(ImageSize.Width), CSng(ImageSize.Height), R.Left, R.Top, R.Right, R.Bottom)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As SizeF, ByVal R As RectangleF) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, R.Left, R.Top, R.Right, R.Bottom)
    End Function
    ''' <summary>
    ''' The far corner is Location plus Size. With only Integer parts, this goes to the Integer
    ''' overload.
    ''' </summary>
    Public Function UVFromRectangle(ByVal ImageSize As Size, ByVal Location As Point, ByVal Size As Size) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, Location.X, Location.Y, Location.X + Size.Width, Location.Y + Size.Height)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As Size, ByVal Location As PointF, ByVal Size As Size) As Vector2()
        Return UVFromRectangle(CSng(ImageSize.Width), CSng(ImageSize.Height), Location.X, Location.Y, Location.X + Size.Width, Location.Y + Size.Height)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As Size, ByVal Location As Point, ByVal Size As SizeF) As Vector2()
        Return UVFromRectangle(CSng(ImageSize.Width), CSng(ImageSize.Height), CSng(Location.X), CSng(Location.Y), Location.X + Size.Width, Location.Y + Size.Height)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As Size, ByVal Location As PointF, ByVal Size As SizeF) As Vector2()
        Return UVFromRectangle(CSng(ImageSize.Width), CSng(ImageSize.Height), Location.X, Location.Y, Location.X + Size.Width, Location.Y + Size.Height)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As SizeF, ByVal Location As Point, ByVal Size As Size) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, CSng(Location.X), CSng(Location.Y), CSng(Location.X + Size.Width), CSng(Location.Y + Size.Height))
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As SizeF, ByVal Location As PointF, ByVal Size As Size) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, Location.X, Location.Y, Location.X + Size.Width, Location.Y + Size.Height)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As SizeF, ByVal Location As Point, ByVal Size As SizeF) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, CSng(Location.X), CSng(Location.Y), Location.X + Size.Width, Location.Y + Size.Height)
    End Function
    Public Function UVFromRectangle(ByVal ImageSize As SizeF, ByVal Location As PointF, ByVal Size As SizeF) As Vector2()
        Return UVFromRectangle(ImageSize.Width, ImageSize.Height, Location.X, Location.Y, Location.X + Size.Width, Location.Y + Size.Height)
    End Function

    ' Find texture coordinate (U, V) using a point and the image size
    Public Function UVFromPoint(ByVal ImageWidth As Single, ByVal ImageHeight As Single, ByVal X As Single, ByVal Y As Single) As Vector2
        ' Zero coordinates go straight to 0, so a zero image size cannot turn 0 / 0 into NaN. Any
        ' other coordinate is divided by the size: 64 on a 256-wide image gives 0.25, and points
        ' beyond the image give values above 1.
        Dim ReturnValue As Vector2

        If X = 0 Then
            ReturnValue.X = 0
        Else
            ReturnValue.X = X / ImageWidth
        End If

        If Y = 0 Then
            ReturnValue.Y = 0
        Else
            ReturnValue.Y = Y / ImageHeight
        End If

        Return ReturnValue
    End Function
    Public Function UVFromPoint(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer, ByVal X As Integer, ByVal Y As Integer) As Vector2
        Dim ReturnValue As Vector2

        If X = 0 Then
            ReturnValue.X = 0
        Else
            ' VB's / on two Integers returns a Double, so 64 / 256 yields 0.25 rather than the 0
            ' that integer division would give.
            ReturnValue.X = CSng(X / ImageWidth)
        End If

        If Y = 0 Then
            ReturnValue.Y = 0
        Else
            ReturnValue.Y = CSng(Y / ImageHeight)
        End If

        Return ReturnValue
    End Function
    Public Function UVFromPoint(ByVal ImageSize As SizeF, ByVal P As PointF) As Vector2
        ' Each Size or Point overload only unpacks its arguments. Integer pairs reach the Integer
        ' version and anything with a Single reaches the Single version.
        Return UVFromPoint(ImageSize.Width, ImageSize.Height, P.X, P.Y)
    End Function
    Public Function UVFromPoint(ByVal ImageSize As Size, ByVal P As PointF) As Vector2
        Return UVFromPoint(CSng(ImageSize.Width), CSng(ImageSize.Height), P.X, P.Y)
    End Function
    Public Function UVFromPoint(ByVal ImageSize As SizeF, ByVal P As Point) As Vector2
        Return UVFromPoint(ImageSize.Width, ImageSize.Height, CSng(P.X), CSng(P.Y))
    End Function
    Public Function UVFromPoint(ByVal ImageSize As Size, ByVal P As Point) As Vector2
        Return UVFromPoint(ImageSize.Width, ImageSize.Height, P.X, P.Y)
    End Function

    ' Keep a value within a range
    Public Function RestrictValue(ByVal V As Single, ByVal Min As Single, ByVal Max As Single) As Single
        ' Min is applied before Max, so when Min exceeds Max the result is Max: V = 5, Min = 10,
        ' Max = 3 returns 3.
        If V < Min Then
            V = Min
        End If

        If V > Max Then
            V = Max
        End If

        Return V
    End Function

    ' Keep a vector2 within a given bounding rectangle
    Public Function RestrictVector2(ByVal V As Vector2, ByVal R As RectangleF) As Vector2
        ' The result starts as a copy of V, and each axis is clamped on its own, with the edges
        ' themselves allowed. X = 150 against Left 0 and Right 100 becomes 100, while an in-range
        ' Y keeps its value.
        RestrictVector2 = V

        If V.X < R.Left Then
            RestrictVector2.X = R.Left
        End If

        If V.X > R.Right Then
            RestrictVector2.X = R.Right
        End If

        If V.Y < R.Top Then
            RestrictVector2.Y = R.Top
        End If

        If V.Y > R.Bottom Then
            RestrictVector2.Y = R.Bottom
        End If
    End Function
    ''' <summary>
    ''' Same clamping against an integer Rectangle; its Left, Right, Top and Bottom widen to Single
    ''' when they are assigned.
    ''' </summary>
    Public Function RestrictVector2(ByVal V As Vector2, ByVal R As Rectangle) As Vector2
        RestrictVector2 = V

        If V.X < R.Left Then
            RestrictVector2.X = R.Left
        End If

        If V.X > R.Right Then
            RestrictVector2.X = R.Right
        End If

        If V.Y < R.Top Then
            RestrictVector2.Y = R.Top
        End If

        If V.Y > R.Bottom Then
            RestrictVector2.Y = R.Bottom
        End If
    End Function
    ''' <summary>
    ''' The box runs from L to L + S: L = (10, 20) with S = 100 by 50 clamps X into 10 to 110 and Y
    ''' into 20 to 70.
    ''' </summary>
    Public Function RestrictVector2(ByVal V As Vector2, ByVal L As Point, ByVal S As Size) As Vector2
        RestrictVector2 = V

        If V.X < L.X Then
            RestrictVector2.X = L.X
        End If

        If V.X > L.X + S.Width Then
            RestrictVector2.X = L.X + S.Width
        End If

        If V.Y < L.Y Then
            RestrictVector2.Y = L.Y
        End If

        If V.Y > L.Y + S.Height Then
            RestrictVector2.Y = L.Y + S.Height
        End If
    End Function
    Public Function RestrictVector2(ByVal V As Vector2, ByVal L As PointF, ByVal S As Size) As Vector2
        RestrictVector2 = V

        If V.X < L.X Then
            RestrictVector2.X = L.X
        End If

        If V.X > L.X + S.Width Then
            RestrictVector2.X = L.X + S.Width
        End If

        If V.Y < L.Y Then
            RestrictVector2.Y = L.Y
        End If

        If V.Y > L.Y + S.Height Then
            RestrictVector2.Y = L.Y + S.Height
        End If
    End Function
    Public Function RestrictVector2(ByVal V As Vector2, ByVal L As Point, ByVal S As SizeF) As Vector2
        RestrictVector2 = V

        If V.X < L.X Then
            RestrictVector2.X = L.X
        End If

        If V.X > L.X + S.Width Then
            RestrictVector2.X = L.X + S.Width
        End If

        If V.Y < L.Y Then
            RestrictVector2.Y = L.Y
        End If

        If V.Y > L.Y + S.Height Then
            RestrictVector2.Y = L.Y + S.Height
        End If
    End Function
    ''' <summary>
    ''' Same rule as the other location-and-size variants, with every bound already a Single.
    ''' </summary>
    Public Function RestrictVector2(ByVal V As Vector2, ByVal L As PointF, ByVal S As SizeF) As Vector2
        RestrictVector2 = V

        If V.X < L.X Then
            RestrictVector2.X = L.X
        End If

        If V.X > L.X + S.Width Then
            RestrictVector2.X = L.X + S.Width
        End If

        If V.Y < L.Y Then
            RestrictVector2.Y = L.Y
        End If

        If V.Y > L.Y + S.Height Then
            RestrictVector2.Y = L.Y + S.Height
        End If
    End Function

#End Region

#Region " Display mode detection "

    ' Check for support of a given graphics mode
    Public Function ModeAvailible(ByVal AdapterIndex As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Format As Direct3D.Format) As Boolean
        ' Takes the adapter by index and walks the modes it reports for Format. It returns True on
        ' the first mode whose width, height and format all match; refresh rate is never compared.
        Dim CurrentAdapter As AdapterInformation
        Dim E As System.Collections.IEnumerator
        Dim Mode As DisplayMode

        CurrentAdapter = Microsoft.DirectX.Direct3D.Manager.Adapters(AdapterIndex)
        E = CurrentAdapter.SupportedDisplayModes(Format).GetEnumerator()

        ' Reset places the enumerator before the first element, so the first MoveNext lands on the
        ' first mode.
        E.Reset()
        Do While E.MoveNext()
            Mode = CType(E.Current(), DisplayMode)

            ' And evaluates all three comparisons every time. The format test repeats the filter
            ' already given to SupportedDisplayModes.
            If Mode.Format = Format And Mode.Width = Width And Mode.Height = Height Then
                Return True
            End If
        Loop

        E = Nothing
        CurrentAdapter = Nothing

        Return False
    End Function
    Public Function ModeAvailible(ByVal AdapterIndex As Integer, ByVal Size As Size, ByVal Format As Direct3D.Format) As Boolean
        Return ModeAvailible(AdapterIndex, Size.Width, Size.Height, Format)
    End Function
    ''' <summary>
    ''' CInt rounds halves to even, so a SizeF width of 800.5 is checked as 800.
    ''' </summary>
    Public Function ModeAvailible(ByVal AdapterIndex As Integer, ByVal Size As SizeF, ByVal Format As Direct3D.Format) As Boolean
        Return ModeAvailible(AdapterIndex, CInt(Size.Width), CInt(Size.Height), Format)
    End Function
    ''' <summary>
    ''' Only bit depths 16 and 32 are mapped, to R5G6B5 and X8R8G8B8. Any other depth throws
    ''' ArgumentException instead of returning False.
    ''' </summary>
    Public Function ModeAvailible(ByVal AdapterIndex As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal BitDepth As Integer) As Boolean
        Select Case BitDepth
            Case Is = 16
                Return ModeAvailible(AdapterIndex, Width, Height, Microsoft.DirectX.Direct3D.Format.R5G6B5)

            Case Is = 32
                Return ModeAvailible(AdapterIndex, Width, Height, Microsoft.DirectX.Direct3D.Format.X8R8G8B8)

            Case Else
                Throw New ArgumentException("Bad value passed. Only 16 or 32 is acceptable.", "BitDepth")
        End Select
    End Function
    Public Function ModeAvailible(ByVal AdapterIndex As Integer, ByVal Size As Size, ByVal BitDepth As Integer) As Boolean
        Select Case BitDepth
            Case Is = 16
                Return ModeAvailible(AdapterIndex, Size.Width, Size.Height, Microsoft.DirectX.Direct3D.Format.R5G6B5)

            Case Is = 32
                Return ModeAvailible(AdapterIndex, Size.Width, Size.Height, Microsoft.DirectX.Direct3D.Format.X8R8G8B8)

            Case Else
                Throw New ArgumentException("Bad value passed. Only 16 or 32 is acceptable.", "BitDepth")
        End Select
    End Function
    Public Function ModeAvailible(ByVal AdapterIndex As Integer, ByVal Size As SizeF, ByVal BitDepth As Integer) As Boolean
        Select Case BitDepth
            Case Is = 16
                Return ModeAvailible(AdapterIndex, CInt(Size.Width), CInt(Size.Height), Microsoft.DirectX.Direct3D.Format.R5G6B5)

            Case Is = 32
                Return ModeAvailible(AdapterIndex, CInt(Size.Width), CInt(Size.Height), Microsoft.DirectX.Direct3D.Format.X8R8G8B8)

            Case Else
                Throw New ArgumentException("Bad value passed. Only 16 or 32 is acceptable.", "BitDepth")
        End Select
    End Function
    ''' <summary>
    ''' The mode's own refresh rate plays no part; only its width, height and format are compared.
    ''' </summary>
    Public Function ModeAvailible(ByVal AdapterIndex As Integer, ByVal Mode As DisplayMode) As Boolean
        Return ModeAvailible(AdapterIndex, Mode.Width, Mode.Height, Mode.Format)
    End Function
    ''' <summary>
    ''' DirectDraw variant: it enumerates the device's display modes, matches width and height
    ''' first, and then compares the pixel format's RGB bit count. A count of 16 matches any 16-bit
    ''' layout. A Nothing device throws ArgumentNullException before anything is enumerated.
    ''' </summary>
    Public Function ModeAvailible(ByVal Device As Microsoft.DirectX.DirectDraw.Device, ByVal Width As Integer, ByVal Height As Integer, ByVal BitCount As Integer) As Boolean
        Dim SurfaceDesc As Microsoft.DirectX.DirectDraw.SurfaceDescription
        Dim Collection As Microsoft.DirectX.DirectDraw.DisplayModesCollection
        Dim Desc As Microsoft.DirectX.DirectDraw.PixelFormat

        If Device Is Nothing Then
            Throw New ArgumentNullException("Device")
        End If

        Collection = New Microsoft.DirectX.DirectDraw.DisplayModesCollection(Device)

        For Each SurfaceDesc In Collection
            If SurfaceDesc.Width = Width And SurfaceDesc.Height = Height Then
                Desc = SurfaceDesc.PixelFormatStructure

                If Desc.RgbBitCount = BitCount Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

#End Region

#Region "Viewport Functions.."

    Public Function CreateViewport(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        CreateViewport = New Direct3D.Viewport
        CreateViewport.X = X
        CreateViewport.Y = Y
        CreateViewport.Width = Width
        CreateViewport.Height = Height
        CreateViewport.MinZ = MinZ
        CreateViewport.MaxZ = MaxZ

    End Function

    ''' <summary>
    ''' Without an explicit depth range, this overload sets the range to 0 to 1.
    ''' </summary>
    Public Function CreateViewport(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) As Direct3D.Viewport

        CreateViewport = New Direct3D.Viewport
        CreateViewport.X = X
        CreateViewport.Y = Y
        CreateViewport.Width = Width
        CreateViewport.Height = Height
        CreateViewport.MinZ = 0.0F
        CreateViewport.MaxZ = 1.0F

    End Function

    ''' <summary>
    ''' This overload and those below fill only the fields they are given. The rest keep the
    ''' Viewport structure's default values, not the 0 to 1 depth range set above.
    ''' </summary>
    Public Function CreateViewport(ByVal R As Rectangle) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport

        VP.X = R.X
        VP.Y = R.Y
        VP.Width = R.Width
        VP.Height = R.Height

        Return VP
    End Function

    ''' <summary>
    ''' Convert.ToInt32 rounds to the nearest integer, with halves going to the even neighbour: 10.5
    ''' becomes 10 and 11.5 becomes 12, unlike CInt-free truncation.
    ''' </summary>
    Public Function CreateViewport(ByVal R As RectangleF) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(R.X)
        VP.Y = Convert.ToInt32(R.Y)
        VP.Width = Convert.ToInt32(R.Width)
        VP.Height = Convert.ToInt32(R.Height)
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Point, ByVal S As Size) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        VP.Width = S.Width
        VP.Height = S.Height
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF, ByVal S As Size) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = S.Width
        VP.Height = S.Height
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF, ByVal S As SizeF) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Point, ByVal S As SizeF) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        Return VP

    End Function

    ''' <summary>
    ''' Only the position is set; width, height and depth range stay at their defaults.
    ''' </summary>
    Public Function CreateViewport(ByVal P As Point) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        Return VP
    End Function

    ''' <summary>
    ''' Only the size is set; position and depth range stay at their defaults.
    ''' </summary>
    Public Function CreateViewport(ByVal S As Size) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.Width = S.Width
        VP.Height = S.Height
        Return VP
    End Function

    Public Function CreateViewport(ByVal S As SizeF) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector2) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        Return VP
    End Function

    ''' <summary>
    ''' Only X and Y of the vector are used. Its Z has no effect on the depth range.
    ''' </summary>
    Public Function CreateViewport(ByVal P As Vector3) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector2, ByVal S As Size) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = S.Width
        VP.Height = S.Height
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector3, ByVal S As Size) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = S.Width
        VP.Height = S.Height
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector2, ByVal S As SizeF) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        Return VP

    End Function

    Public Function CreateViewport(ByVal P As Vector3, ByVal S As SizeF) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        Return VP
    End Function

    ''' <summary>
    ''' Copies the rectangle and the depth range unchanged; Convert is needed only for the
    ''' RectangleF form below.
    ''' </summary>
    Public Function CreateViewport(ByVal R As Rectangle, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = R.X
        VP.Y = R.Y
        VP.Width = R.Width
        VP.Height = R.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal R As RectangleF, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(R.X)
        VP.Y = Convert.ToInt32(R.Y)
        VP.Width = Convert.ToInt32(R.Width)
        VP.Height = Convert.ToInt32(R.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Point, ByVal S As Size, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF, ByVal S As Size, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF, ByVal S As SizeF, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Point, ByVal S As SizeF, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Point, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal S As Size, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal S As SizeF, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector2, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector3, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector2, ByVal S As Size, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector3, ByVal S As Size, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport
        Dim V As Direct3D.Viewport
        V.X = Convert.ToInt32(P.X)
        V.Y = Convert.ToInt32(P.Y)
        V.Width = S.Width
        V.Height = S.Height
        V.MinZ = MinZ
        V.MaxZ = MaxZ
        Return V
    End Function

    Public Function CreateViewport(ByVal P As Vector2, ByVal S As SizeF, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector3, ByVal S As SizeF, ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    ''' <summary>
    ''' The Integer depth overloads widen MinZ and MaxZ to Single, so only whole-number ranges such
    ''' as 0 to 1 can be given through them. A call with two Integer literals picks these over the
    ''' Single versions.
    ''' </summary>
    Public Function CreateViewport(ByVal R As Rectangle, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = R.X
        VP.Y = R.Y
        VP.Width = R.Width
        VP.Height = R.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal R As RectangleF, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(R.X)
        VP.Y = Convert.ToInt32(R.Y)
        VP.Width = Convert.ToInt32(R.Width)
        VP.Height = Convert.ToInt32(R.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Point, ByVal S As Size, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF, ByVal S As Size, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF, ByVal S As SizeF, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ

        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Point, ByVal S As SizeF, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Point, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = P.X
        VP.Y = P.Y
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As PointF, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal S As Size, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal S As SizeF, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector2, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector3, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector2, ByVal S As Size, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector3, ByVal S As Size, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = S.Width
        VP.Height = S.Height
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector2, ByVal S As SizeF, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal P As Vector3, ByVal S As SizeF, ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.X = Convert.ToInt32(P.X)
        VP.Y = Convert.ToInt32(P.Y)
        VP.Width = Convert.ToInt32(S.Width)
        VP.Height = Convert.ToInt32(S.Height)
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    ''' <summary>
    ''' Only the depth range is set; position and size stay at their defaults. Two Integer arguments
    ''' resolve to the next overload instead.
    ''' </summary>
    Public Function CreateViewport(ByVal MinZ As Single, ByVal MaxZ As Single) As Direct3D.Viewport
        Dim VP As Direct3D.Viewport
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

    Public Function CreateViewport(ByVal MinZ As Integer, ByVal MaxZ As Integer) As Direct3D.Viewport

        Dim VP As Direct3D.Viewport
        VP.MinZ = MinZ
        VP.MaxZ = MaxZ
        Return VP
    End Function

#End Region

    ''' <summary>
    ''' Reports bits per color channel. Where the channels differ it gives the narrowest, so R5G6B5
    ''' gives 5 and R3G3B2 gives 2. Any format not listed returns 0.
    ''' </summary>
    Public Function ColorChannelBits(ByVal fmt As Microsoft.DirectX.Direct3D.Format) As Integer
        Select Case fmt
            Case Format.R8G8B8, Format.A8R8G8B8, Format.X8R8G8B8
                Return 8
            Case Format.R5G6B5, Format.X1R5G5B5, Format.A1R5G5B5
                Return 5
            Case Format.A4R4G4B4, Format.X4R4G4B4
                Return 4
            Case Format.R3G3B2, Format.A8R3G3B2
                Return 2
            Case Format.A2B10G10R10, Format.A2R10G10B10
                Return 10
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Formats with an X channel or no alpha fall through to 0, for example X8R8G8B8 and R5G6B5.
    ''' </summary>
    Public Function AlphaChannelBits(ByVal fmt As Microsoft.DirectX.Direct3D.Format) As Integer
        Select Case fmt
            Case Format.A8R8G8B8, Format.A8R3G3B2
                Return 8
            Case Format.A1R5G5B5
                Return 1
            Case Format.A4R4G4B4
                Return 4
            Case Format.A2B10G10R10, Format.A2R10G10B10
                Return 2
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Counts depth bits only; padding and stencil bits are left out, so D24X8 and D24S8 both give
    ''' 24. Unlisted formats give 0.
    ''' </summary>
    Public Function DepthBits(ByVal fmt As DepthFormat) As Integer
        Select Case fmt
            Case DepthFormat.D32
                Return 32
            Case DepthFormat.D24S8, DepthFormat.D24X8, DepthFormat.D24X4S4
                Return 24
            Case DepthFormat.D16
                Return 16
            Case DepthFormat.D15S1
                Return 15
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Counts the stencil bits of the combined formats. D24X4S4 gives 4 because its X4 bits are
    ''' padding. Formats without stencil, such as D16 or D32, give 0.
    ''' </summary>
    Public Function StencilBits(ByVal fmt As DepthFormat) As Integer
        Select Case fmt
            Case DepthFormat.D24S8
                Return 8
            Case DepthFormat.D24X4S4
                Return 4
            Case DepthFormat.D15S1
                Return 1
        End Select
        Return 0
    End Function

End Module
