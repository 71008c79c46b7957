' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D, the D3DX helpers): Font, Sprite, Line,
' RenderToSurface, RenderToEnvironmentMap, Effect and the vertex layouts. Font.DrawText and Sprite.Draw
' paint into the device's current render target with plain GDI; Effect keeps the values set on it.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Microsoft.DirectX.Direct3D

    Public Partial Class Font
        Implements IDisposable
        Private mobjDevice As Device
        Private mobjFont As System.Drawing.Font
        Private mblnDisposed As Boolean

        Public Sub New(ByVal Device As Device, ByVal Font As System.Drawing.Font)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            If Font Is Nothing Then Throw New ArgumentNullException("Font")
            mobjDevice = Device
            mobjFont = DirectCast(Font.Clone(), System.Drawing.Font)
        End Sub
        ''' <summary>
        ''' Only Height, Weight (700 or more gives bold), Italic and FaceName shape the GDI font in
        ''' this stub. Width, MipLevels, CharSet, OutputPrecision, Quality and PitchAndFamily are
        ''' ignored, unlike D3DX, which builds its font from all of them.
        ''' </summary>
        Public Sub New(ByVal Device As Device, ByVal Height As Integer, ByVal Width As Integer, ByVal Weight As Integer, ByVal MipLevels As Integer, ByVal Italic As Boolean, ByVal CharSet As Integer, ByVal OutputPrecision As Integer, ByVal Quality As Integer, ByVal PitchAndFamily As Integer, ByVal FaceName As String)
            Me.New(Device, New System.Drawing.Font(FaceName, Math.Max(1, Math.Abs(Height)), If(Weight >= 700, FontStyle.Bold, FontStyle.Regular) Or If(Italic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Pixel))
        End Sub

        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        ''' <summary>The GDI font the text is drawn with.</summary>
        Public ReadOnly Property Description() As System.Drawing.Font
            Get
                Return mobjFont
            End Get
        End Property

        ''' <summary>
        ''' The Sprite argument is ignored and the text is painted with GDI through the device. D3DX
        ''' instead draws glyph textures through Direct3D, batched into the sprite when one is
        ''' given.
        ''' </summary>
        Public Function DrawText(ByVal Sprite As Sprite, ByVal Text As String, ByVal Rect As Rectangle, ByVal Format As DrawTextFormat, ByVal Color As Color) As Integer
            If mblnDisposed Then Throw New ObjectDisposedException("Font")
            Dim area As Rectangle = Rect
            If (Format And DrawTextFormat.CalculateRect) <> 0 Then Return MeasureString(Sprite, Text, Format, Color).Height
            If area.Width <= 0 OrElse area.Height <= 0 OrElse (Format And DrawTextFormat.NoClip) <> 0 Then
                Dim size As Rectangle = MeasureString(Sprite, Text, Format, Color)
                area.Size = New Size(Math.Max(area.Width, size.Width), Math.Max(area.Height, size.Height))
            End If
            mobjDevice.PaintText(mobjFont, Text, area, Format, Color)
            Return MeasureString(Sprite, Text, Format, Color).Height
        End Function
        Public Function DrawText(ByVal Sprite As Sprite, ByVal Text As String, ByVal Rect As Rectangle, ByVal Format As DrawTextFormat, ByVal Color As Integer) As Integer
            Return DrawText(Sprite, Text, Rect, Format, System.Drawing.Color.FromArgb(Color))
        End Function
        Public Function DrawText(ByVal Sprite As Sprite, ByVal Text As String, ByVal Pos As Point, ByVal Color As Color) As Integer
            Return DrawText(Sprite, Text, Pos.X, Pos.Y, Color)
        End Function
        Public Function DrawText(ByVal Sprite As Sprite, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal Color As Color) As Integer
            Dim size As Rectangle = MeasureString(Sprite, Text, DrawTextFormat.None, Color)
            Return DrawText(Sprite, Text, New Rectangle(X, Y, size.Width, size.Height), DrawTextFormat.NoClip, Color)
        End Function
        Public Function DrawText(ByVal Sprite As Sprite, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal Color As Integer) As Integer
            Return DrawText(Sprite, Text, X, Y, System.Drawing.Color.FromArgb(Color))
        End Function

        Public Function MeasureString(ByVal Sprite As Sprite, ByVal Text As String, ByVal Format As DrawTextFormat, ByVal Color As Color) As Rectangle
            If String.IsNullOrEmpty(Text) Then Return Rectangle.Empty
            Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
                Dim s As SizeF = g.MeasureString(Text, mobjFont)
                Return New Rectangle(0, 0, CInt(Math.Ceiling(s.Width)), CInt(Math.Ceiling(s.Height)))
            End Using
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            If mblnDisposed Then Return
            mobjFont.Dispose()
            mblnDisposed = True
        End Sub
    End Class

    ''' <summary>Draws textures into the render target at their position (no rotation or scaling).</summary>
    Public Partial Class Sprite
        Implements IDisposable
        Private mobjDevice As Device
        Private mblnBegun As Boolean
        Private mblnDisposed As Boolean
        Private mobjTransform As Matrix = Matrix.Identity

        Public Sub New(ByVal Device As Device)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            mobjDevice = Device
        End Sub
        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        Public Property Transform() As Matrix
            Get
                Return mobjTransform
            End Get
            Set(ByVal value As Matrix)
                mobjTransform = value
            End Set
        End Property
        ''' <summary>
        ''' Flags are ignored here. In Managed DirectX, SpriteFlags choose alpha blending, sorting
        ''' and state saving for the batch.
        ''' </summary>
        Public Sub Begin(ByVal Flags As SpriteFlags)
            If mblnBegun Then Throw New InvalidCallException("Sprite.Begin called twice.")
            mblnBegun = True
        End Sub
        Public Sub [End]()
            If Not mblnBegun Then Throw New InvalidCallException("Sprite.End without Begin.")
            mblnBegun = False
        End Sub
        ''' <summary>
        ''' Does nothing in this stub. The real Sprite submits its batched sprites to the device
        ''' here.
        ''' </summary>
        Public Sub Flush()
        End Sub
        ''' <summary>
        ''' Only the M41 and M42 translation of Transform is applied, unlike the real Sprite, which
        ''' applies the whole matrix including rotation and scale. Any texture that is not a plain
        ''' Texture draws nothing.
        ''' </summary>
        Private Sub Paint(ByVal Texture As BaseTexture, ByVal SourceRect As Rectangle, ByVal X As Single, ByVal Y As Single, ByVal Color As Color)
            If Not mblnBegun Then Throw New InvalidCallException("Sprite.Draw outside Begin/End.")
            If Texture Is Nothing OrElse TypeOf Texture IsNot Texture Then Return
            Dim level As Surface = DirectCast(Texture, Texture).GetSurfaceLevel(0)
            If SourceRect.IsEmpty Then SourceRect = New Rectangle(0, 0, level.Description.Width, level.Description.Height)
            Dim target As Surface = mobjDevice.GetRenderTarget(0)
            If target Is Nothing OrElse target Is level Then Return
            Using img As Bitmap = level.ToBitmap()
                target.PaintImage(img, SourceRect, New Rectangle(CInt(X + mobjTransform.M41), CInt(Y + mobjTransform.M42), SourceRect.Width, SourceRect.Height), Color)
            End Using
        End Sub
        Public Sub Draw(ByVal SrcTexture As Texture, ByVal SrcRectangle As Rectangle, ByVal Center As Vector3, ByVal Position As Vector3, ByVal Color As Color)
            Paint(SrcTexture, SrcRectangle, Position.X - Center.X, Position.Y - Center.Y, Color)
        End Sub
        Public Sub Draw(ByVal SrcTexture As Texture, ByVal SrcRectangle As Rectangle, ByVal Center As Vector3, ByVal Position As Vector3, ByVal Color As Integer)
            Draw(SrcTexture, SrcRectangle, Center, Position, System.Drawing.Color.FromArgb(Color))
        End Sub
        Public Sub Draw(ByVal SrcTexture As Texture, ByVal Center As Vector3, ByVal Position As Vector3, ByVal Color As Integer)
            Paint(SrcTexture, Rectangle.Empty, Position.X - Center.X, Position.Y - Center.Y, System.Drawing.Color.FromArgb(Color))
        End Sub
        ''' <summary>
        ''' DestinationSize, RotationCenter and RotationAngle are ignored, so the sprite is neither
        ''' scaled nor rotated, unlike the real Draw2D.
        ''' </summary>
        Public Sub Draw2D(ByVal SrcTexture As Texture, ByVal SrcRectangle As Rectangle, ByVal DestinationSize As SizeF, ByVal RotationCenter As PointF, ByVal RotationAngle As Single, ByVal Position As PointF, ByVal Color As Color)
            Paint(SrcTexture, SrcRectangle, Position.X, Position.Y, Color)
        End Sub
        Public Sub Draw2D(ByVal SrcTexture As Texture, ByVal RotationCenter As PointF, ByVal RotationAngle As Single, ByVal Position As PointF, ByVal Color As Color)
            Paint(SrcTexture, Rectangle.Empty, Position.X, Position.Y, Color)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

    Public Partial Class Line
        Implements IDisposable
        Private mobjDevice As Device
        Private mblnBegun As Boolean
        Private mblnDisposed As Boolean
        ''' <summary>
        ''' These settings are stored, but the stub's Draw never reads them.
        ''' </summary>
        Public Width As Single = 1
        Public Pattern As Integer = -1
        Public PatternScale As Single = 1
        Public Antialias As Boolean
        Public GlLines As Boolean

        Public Sub New(ByVal Device As Device)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            mobjDevice = Device
        End Sub
        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        Public Sub Begin()
            If mblnBegun Then Throw New InvalidCallException("Line.Begin called twice.")
            mblnBegun = True
        End Sub
        Public Sub [End]()
            mblnBegun = False
        End Sub
        ''' <summary>
        ''' Only checks for Nothing and draws nothing. The D3DX Line rasterizes the polyline using
        ''' Width, Pattern and Antialias.
        ''' </summary>
        Public Sub Draw(ByVal VertexList As Vector2(), ByVal Color As Color)
            If VertexList Is Nothing Then Throw New ArgumentNullException("VertexList")
        End Sub
        Public Sub Draw(ByVal VertexList As Vector2(), ByVal Color As Integer)
            Draw(VertexList, System.Drawing.Color.FromArgb(Color))
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

    ''' <summary>Points the device at a surface between BeginScene and EndScene.</summary>
    Public Partial Class RenderToSurface
        Implements IDisposable
        Private mobjDevice As Device
        Private mobjSaved As Surface
        Private mobjSavedViewport As Viewport
        Private mblnDisposed As Boolean
        Private mintWidth, mintHeight As Integer
        Private mobjFormat As Format

        ''' <summary>
        ''' DepthStencil and DepthStencilFormat are ignored. The size and format are kept but never
        ''' checked against the surface passed to BeginScene, whereas D3DX creates a matching depth
        ''' stencil when asked.
        ''' </summary>
        Public Sub New(ByVal Device As Device, ByVal Width As Integer, ByVal Height As Integer, ByVal Format As Format, ByVal DepthStencil As Boolean, ByVal DepthStencilFormat As DepthFormat)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            mobjDevice = Device
            mintWidth = Width : mintHeight = Height : mobjFormat = Format
        End Sub
        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        Public Sub BeginScene(ByVal Surface As Surface)
            BeginScene(Surface, Nothing)
        End Sub
        Public Sub BeginScene(ByVal Surface As Surface, ByVal Viewport As Viewport)
            If Surface Is Nothing Then Throw New ArgumentNullException("Surface")
            If mobjSaved IsNot Nothing Then Throw New InvalidCallException("RenderToSurface.BeginScene called twice.")
            mobjSaved = mobjDevice.GetRenderTarget(0)
            mobjSavedViewport = mobjDevice.Viewport
            mobjDevice.SetRenderTarget(0, Surface)
            If Viewport.Width > 0 AndAlso Viewport.Height > 0 Then mobjDevice.Viewport = Viewport
            mobjDevice.BeginScene()
        End Sub
        ''' <summary>
        ''' MipFilter is ignored. D3DX uses it to filter the target's lower mip levels after the
        ''' scene.
        ''' </summary>
        Public Sub EndScene(ByVal MipFilter As Filter)
            If mobjSaved Is Nothing Then Throw New InvalidCallException("RenderToSurface.EndScene without BeginScene.")
            mobjDevice.EndScene()
            mobjDevice.SetRenderTarget(0, mobjSaved)
            mobjDevice.Viewport = mobjSavedViewport
            mobjSaved = Nothing
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

    ''' <summary>Points the device at each face of a cube texture in turn.</summary>
    Public Partial Class RenderToEnvironmentMap
        Implements IDisposable
        Private mobjDevice As Device
        Private mobjCube As CubeTexture
        Private mobjSaved As Surface
        Private mblnInFace As Boolean
        Private mblnDisposed As Boolean

        ''' <summary>
        ''' Size, MipLevels, Format and the depth stencil arguments are all ignored in this stub.
        ''' </summary>
        Public Sub New(ByVal Device As Device, ByVal Size As Integer, ByVal MipLevels As Integer, ByVal Format As Format, ByVal DepthStencil As Boolean, ByVal DepthStencilFormat As DepthFormat)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            mobjDevice = Device
        End Sub
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        Public Sub BeginCube(ByVal CubeTexture As CubeTexture)
            If CubeTexture Is Nothing Then Throw New ArgumentNullException("CubeTexture")
            mobjCube = CubeTexture
            mobjSaved = mobjDevice.GetRenderTarget(0)
        End Sub
        Public Sub Face(ByVal Face As CubeMapFace, ByVal MipFilter As Integer)
            If mobjCube Is Nothing Then Throw New InvalidCallException("Face outside BeginCube/End.")
            If mblnInFace Then mobjDevice.EndScene()
            mobjDevice.SetRenderTarget(0, mobjCube.GetCubeMapSurface(Face, 0))
            mobjDevice.BeginScene()
            mblnInFace = True
        End Sub
        ''' <summary>
        ''' MipFilter is ignored here and in Face. D3DX uses it to fill the lower mip levels of each
        ''' cube face.
        ''' </summary>
        Public Sub [End](ByVal MipFilter As Integer)
            If mblnInFace Then mobjDevice.EndScene()
            mblnInFace = False
            If mobjSaved IsNot Nothing Then mobjDevice.SetRenderTarget(0, mobjSaved)
            mobjCube = Nothing
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

#Region "Effects"
    Public Partial Class EffectHandle
        Private mstrName As String
        Private Sub New(ByVal Name As String)
            mstrName = Name
        End Sub
        Public ReadOnly Property Name() As String
            Get
                Return mstrName
            End Get
        End Property
        Public Shared Function FromString(ByVal Name As String) As EffectHandle
            If Name Is Nothing Then Return Nothing
            Return New EffectHandle(Name)
        End Function
        Public Shared Widening Operator CType(ByVal Name As String) As EffectHandle
            Return FromString(Name)
        End Operator
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is EffectHandle AndAlso DirectCast(obj, EffectHandle).mstrName = mstrName
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return If(mstrName, "").GetHashCode()
        End Function
        Public Overrides Function ToString() As String
            Return mstrName
        End Function
    End Class

    Public Partial Class EffectPool
        Implements IDisposable
        ''' <summary>
        ''' The pool shares nothing. Effects created with the same pool do not share parameter
        ''' values as they do in D3DX.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Supplies the files an effect #includes.</summary>
    Public MustInherit Partial Class Include
        Public Overridable Function Open(ByVal IncludeType As IncludeType, ByVal FileName As String) As Stream
            Return Nothing
        End Function
        Public Overridable Sub Close(ByVal Data As Stream)
            If Data IsNot Nothing Then Data.Close()
        End Sub
    End Class

    ''' <summary>Keeps the parameter values set on an effect so they read back.</summary>
    Public Partial Class BaseEffect
        Implements IDisposable
        ''' <summary>
        ''' Values kept here are only read back through GetValue and never reach a shader on the
        ''' device.
        ''' </summary>
        Protected mobjValues As New Dictionary(Of String, Object)
        Protected mblnDisposed As Boolean
        Private mobjBlock As Dictionary(Of String, Object)

        Protected Sub Store(ByVal Parameter As EffectHandle, ByVal Value As Object)
            If Parameter Is Nothing Then Throw New ArgumentNullException("Parameter")
            If mblnDisposed Then Throw New ObjectDisposedException("Effect")
            mobjValues(Parameter.Name) = Value
            If mobjBlock IsNot Nothing Then mobjBlock(Parameter.Name) = Value
        End Sub
        Public Function GetValue(ByVal Parameter As EffectHandle) As Object
            If Parameter Is Nothing OrElse Not mobjValues.ContainsKey(Parameter.Name) Then Return Nothing
            Return mobjValues(Parameter.Name)
        End Function
        Public Function GetValueFloat(ByVal Parameter As EffectHandle) As Single
            Return CSng(GetValue(Parameter))
        End Function
        Public Function GetValueColor(ByVal Parameter As EffectHandle) As ColorValue
            Return DirectCast(GetValue(Parameter), ColorValue)
        End Function

        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As Matrix)
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As Matrix())
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As Single)
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As Single())
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As Integer)
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As Boolean)
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As ColorValue)
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As ColorValue())
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As Vector4)
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As Vector4())
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As BaseTexture)
            Store(Parameter, Value)
        End Sub
        Public Sub SetValue(ByVal Parameter As EffectHandle, ByVal Value As String)
            Store(Parameter, Value)
        End Sub

        ''' <summary>Values set until EndParameterBlock are recorded into the block.</summary>
        Public Sub BeginParameterBlock()
            If mobjBlock IsNot Nothing Then Throw New InvalidCallException("A parameter block is open already.")
            mobjBlock = New Dictionary(Of String, Object)
        End Sub
        Public Function EndParameterBlock() As EffectHandle
            If mobjBlock Is Nothing Then Throw New InvalidCallException("No parameter block is open.")
            Dim handle As EffectHandle = EffectHandle.FromString("{block " & Guid.NewGuid().ToString() & "}")
            mobjValues(handle.Name) = mobjBlock
            mobjBlock = Nothing
            Return handle
        End Function
        Public Sub ApplyParameterBlock(ByVal ParameterBlock As EffectHandle)
            Dim block As Dictionary(Of String, Object) = TryCast(GetValue(ParameterBlock), Dictionary(Of String, Object))
            If block Is Nothing Then Throw New InvalidCallException("Unknown parameter block.")
            For Each kv As KeyValuePair(Of String, Object) In block
                mobjValues(kv.Key) = kv.Value
            Next
        End Sub

        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

    ''' <summary>An effect file: its techniques are read from the source text; it runs one pass per technique.</summary>
    Public Partial Class Effect
        Inherits BaseEffect
        Private mobjDevice As Device
        Private mobjTechniques As New List(Of String)
        Private mobjTechnique As EffectHandle
        Private mintPass As Integer = -1
        Private mblnBegun As Boolean

        ''' <summary>
        ''' The source is not compiled: only technique names are scanned, so syntax errors raise
        ''' nothing. The factory methods below also ignore SkipConstants, Flags and Pool.
        ''' </summary>
        Private Sub New(ByVal Device As Device, ByVal Source As String, ByVal IncludeFile As Include, ByVal BaseFolder As String)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            mobjDevice = Device
            Source = Expand(Source, IncludeFile, BaseFolder, 0)
            For Each m As Match In Regex.Matches(Source, "\btechnique\s+(\w+)", RegexOptions.IgnoreCase)
                mobjTechniques.Add(m.Groups(1).Value)
            Next
            If mobjTechniques.Count > 0 Then mobjTechnique = EffectHandle.FromString(mobjTechniques(0))
        End Sub

        ''' <summary>Puts the text of each #include in its place, read through IncludeFile or from BaseFolder.</summary>
        Private Shared Function Expand(ByVal Source As String, ByVal IncludeFile As Include, ByVal BaseFolder As String, ByVal Depth As Integer) As String
            If Depth > 16 Then Throw New InvalidCallException("Effect includes nest too deeply.")
            Return Regex.Replace(Source, "^\s*#include\s*([""<])([^"">]+)["">]", _
                Function(m As Match) As String
                    Dim name As String = m.Groups(2).Value
                    Dim text As String
                    If IncludeFile IsNot Nothing Then
                        Dim data As Stream = IncludeFile.Open(If(m.Groups(1).Value = "<", IncludeType.System, IncludeType.Local), name)
                        If data Is Nothing Then Throw New InvalidCallException("Cannot open include file " & name)
                        text = New StreamReader(data).ReadToEnd()
                        IncludeFile.Close(data)
                    Else
                        Dim path As String = IO.Path.Combine(BaseFolder, name)
                        If Not File.Exists(path) Then Throw New FileNotFoundException("Effect include file not found.", path)
                        text = File.ReadAllText(path)
                    End If
                    Return Expand(text, IncludeFile, BaseFolder, Depth + 1)
                End Function, RegexOptions.Multiline)
        End Function
        Private Shared Function Folder(ByVal File As String) As String
            Return IO.Path.GetDirectoryName(IO.Path.GetFullPath(File))
        End Function

        Private Shared Function ReadSource(ByVal Data As Stream) As String
            If Data Is Nothing Then Throw New ArgumentNullException("Data")
            Using reader As New StreamReader(Data)
                Return reader.ReadToEnd()
            End Using
        End Function
        Private Shared Function ReadSource(ByVal File As String) As String
            If Not IO.File.Exists(File) Then Throw New FileNotFoundException("Effect file not found.", File)
            Return IO.File.ReadAllText(File)
        End Function

        Public Shared Function FromFile(ByVal Device As Device, ByVal SourceFile As String, ByVal IncludeFile As Include, ByVal SkipConstants As String, ByVal Flags As ShaderFlags, ByVal Pool As EffectPool) As Effect
            Return New Effect(Device, ReadSource(SourceFile), IncludeFile, Folder(SourceFile))
        End Function
        Public Shared Function FromFile(ByVal Device As Device, ByVal SourceFile As String, ByVal IncludeFile As Include, ByVal Flags As ShaderFlags, ByVal Pool As EffectPool) As Effect
            Return New Effect(Device, ReadSource(SourceFile), IncludeFile, Folder(SourceFile))
        End Function
        ''' <summary>
        ''' CompilationErrors is always empty, since nothing is compiled.
        ''' </summary>
        Public Shared Function FromFile(ByVal Device As Device, ByVal SourceFile As String, ByVal IncludeFile As Include, ByVal SkipConstants As String, ByVal Flags As ShaderFlags, ByVal Pool As EffectPool, ByRef CompilationErrors As String) As Effect
            CompilationErrors = ""
            Return New Effect(Device, ReadSource(SourceFile), IncludeFile, Folder(SourceFile))
        End Function
        Public Shared Function FromStream(ByVal Device As Device, ByVal Data As Stream, ByVal IncludeFile As Include, ByVal SkipConstants As String, ByVal Flags As ShaderFlags, ByVal Pool As EffectPool) As Effect
            Return New Effect(Device, ReadSource(Data), IncludeFile, Environment.CurrentDirectory)
        End Function
        Public Shared Function FromStream(ByVal Device As Device, ByVal Data As Stream, ByVal IncludeFile As Include, ByVal Flags As ShaderFlags, ByVal Pool As EffectPool) As Effect
            Return New Effect(Device, ReadSource(Data), IncludeFile, Environment.CurrentDirectory)
        End Function
        Public Shared Function FromStream(ByVal Device As Device, ByVal Data As Stream, ByVal IncludeFile As Include, ByVal SkipConstants As String, ByVal Flags As ShaderFlags, ByVal Pool As EffectPool, ByRef CompilationErrors As String) As Effect
            CompilationErrors = ""
            Return New Effect(Device, ReadSource(Data), IncludeFile, Environment.CurrentDirectory)
        End Function
        Public Shared Function FromString(ByVal Device As Device, ByVal SourceData As String, ByVal IncludeFile As Include, ByVal SkipConstants As String, ByVal Flags As ShaderFlags, ByVal Pool As EffectPool) As Effect
            Return New Effect(Device, SourceData, IncludeFile, Environment.CurrentDirectory)
        End Function

        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        Public Property Technique() As EffectHandle
            Get
                Return mobjTechnique
            End Get
            Set(ByVal value As EffectHandle)
                If value Is Nothing Then Throw New ArgumentNullException("Technique")
                If mobjTechniques.Count > 0 AndAlso Not mobjTechniques.Contains(value.Name) Then Throw New InvalidCallException("No technique " & value.Name)
                mobjTechnique = value
            End Set
        End Property
        Public Function GetTechnique(ByVal Index As Integer) As EffectHandle
            If Index < 0 OrElse Index >= mobjTechniques.Count Then Return Nothing
            Return EffectHandle.FromString(mobjTechniques(Index))
        End Function
        Public Function GetTechnique(ByVal Name As String) As EffectHandle
            If Not mobjTechniques.Contains(Name) Then Return Nothing
            Return EffectHandle.FromString(Name)
        End Function
        ''' <summary>
        ''' Never checks that the parameter exists, so any name gives a handle. The real effect
        ''' looks the name up among its compiled parameters.
        ''' </summary>
        Public Function GetParameter(ByVal Parent As EffectHandle, ByVal Name As String) As EffectHandle
            If Parent Is Nothing Then Return EffectHandle.FromString(Name)
            Return EffectHandle.FromString(Parent.Name & "." & Name)
        End Function

        ''' <summary>Starts the technique; the number of passes (one) is returned.</summary>
        Public Function Begin(ByVal Flags As FX) As Integer
            If mblnDisposed Then Throw New ObjectDisposedException("Effect")
            If mblnBegun Then Throw New InvalidCallException("Effect.Begin called twice.")
            mblnBegun = True
            Return 1
        End Function
        Public Sub BeginPass(ByVal Pass As Integer)
            If Not mblnBegun Then Throw New InvalidCallException("BeginPass outside Begin/End.")
            If Pass <> 0 Then Throw New InvalidCallException("The effect has one pass.")
            mintPass = Pass
        End Sub
        ''' <summary>
        ''' Does nothing in this stub. The real Effect uploads parameter changes made inside a pass
        ''' to the device here.
        ''' </summary>
        Public Sub CommitChanges()
        End Sub
        Public Sub EndPass()
            If mintPass < 0 Then Throw New InvalidCallException("EndPass without BeginPass.")
            mintPass = -1
        End Sub
        Public Sub [End]()
            If Not mblnBegun Then Throw New InvalidCallException("Effect.End without Begin.")
            mblnBegun = False
            mintPass = -1
        End Sub
    End Class
#End Region

#Region "Vertex layouts"
    Public Partial Class CustomVertex
        Private Sub New()
        End Sub

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure PositionColored
            Public X, Y, Z As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Diffuse
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(PositionColored))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal c As Integer)
                Me.X = x : Me.Y = y : Me.Z = z : Color = c
            End Sub
            Public Sub New(ByVal pos As Vector3, ByVal c As Integer)
                Me.New(pos.X, pos.Y, pos.Z, c)
            End Sub
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure PositionColoredTextured
            Public X, Y, Z As Single
            Public Color As Integer
            Public Tu, Tv As Single
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Diffuse Or VertexFormats.Texture1
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(PositionColoredTextured))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal c As Integer, ByVal u As Single, ByVal v As Single)
                Me.X = x : Me.Y = y : Me.Z = z : Color = c : Tu = u : Tv = v
            End Sub
            Public Sub New(ByVal pos As Vector3, ByVal c As Integer, ByVal u As Single, ByVal v As Single)
                Me.New(pos.X, pos.Y, pos.Z, c, u, v)
            End Sub
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure PositionTextured
            Public X, Y, Z As Single
            Public Tu, Tv As Single
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Texture1
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(PositionTextured))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal u As Single, ByVal v As Single)
                Me.X = x : Me.Y = y : Me.Z = z : Tu = u : Tv = v
            End Sub
            Public Sub New(ByVal pos As Vector3, ByVal u As Single, ByVal v As Single)
                Me.New(pos.X, pos.Y, pos.Z, u, v)
            End Sub
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure PositionNormal
            Public X, Y, Z As Single
            Public Nx, Ny, Nz As Single
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(PositionNormal))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal nx As Single, ByVal ny As Single, ByVal nz As Single)
                Me.X = x : Me.Y = y : Me.Z = z : Me.Nx = nx : Me.Ny = ny : Me.Nz = nz
            End Sub
            Public Sub New(ByVal pos As Vector3, ByVal nor As Vector3)
                Me.New(pos.X, pos.Y, pos.Z, nor.X, nor.Y, nor.Z)
            End Sub
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
            Public Property Normal() As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(ByVal value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure PositionNormalTextured
            Public X, Y, Z As Single
            Public Nx, Ny, Nz As Single
            Public Tu, Tv As Single
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(PositionNormalTextured))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal nx As Single, ByVal ny As Single, ByVal nz As Single, ByVal u As Single, ByVal v As Single)
                Me.X = x : Me.Y = y : Me.Z = z : Me.Nx = nx : Me.Ny = ny : Me.Nz = nz : Tu = u : Tv = v
            End Sub
            Public Sub New(ByVal pos As Vector3, ByVal nor As Vector3, ByVal u As Single, ByVal v As Single)
                Me.New(pos.X, pos.Y, pos.Z, nor.X, nor.Y, nor.Z, u, v)
            End Sub
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
            Public Property Normal() As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(ByVal value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure PositionNormalColored
            Public X, Y, Z As Single
            Public Nx, Ny, Nz As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(PositionNormalColored))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal nx As Single, ByVal ny As Single, ByVal nz As Single, ByVal c As Integer)
                Me.X = x : Me.Y = y : Me.Z = z : Me.Nx = nx : Me.Ny = ny : Me.Nz = nz : Color = c
            End Sub
            Public Property Position() As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure TransformedColored
            Public X, Y, Z, Rhw As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Diffuse
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(TransformedColored))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal rhw As Single, ByVal c As Integer)
                Me.X = x : Me.Y = y : Me.Z = z : Me.Rhw = rhw : Color = c
            End Sub
        End Structure

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure TransformedColoredTextured
            Public X, Y, Z, Rhw As Single
            Public Color As Integer
            Public Tu, Tv As Single
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Diffuse Or VertexFormats.Texture1
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(TransformedColoredTextured))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal rhw As Single, ByVal c As Integer, ByVal u As Single, ByVal v As Single)
                Me.X = x : Me.Y = y : Me.Z = z : Me.Rhw = rhw : Color = c : Tu = u : Tv = v
            End Sub
        End Structure

        <StructLayout(LayoutKind.Sequential)> Public Partial Structure TransformedTextured
            Public X, Y, Z, Rhw As Single
            Public Tu, Tv As Single
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Texture1
            Public Shared ReadOnly Property StrideSize() As Integer
                Get
                    Return Marshal.SizeOf(GetType(TransformedTextured))
                End Get
            End Property
            Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal rhw As Single, ByVal u As Single, ByVal v As Single)
                Me.X = x : Me.Y = y : Me.Z = z : Me.Rhw = rhw : Tu = u : Tv = v
            End Sub
        End Structure
    End Class
#End Region

End Namespace
