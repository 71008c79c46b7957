' Provides immediate-mode drawing of text, meshes, vertex buffers, filled and outlined rectangles,
' lines and sprites on Direct3D devices held in the shared registry Graphics.mobjDevices, plus a
' Font wrapper and a mesh-loading event hook. Nearly every drawing routine resolves a device by
' name, usually Graphics.mstrCurrentDevice, and refuses to draw unless that device's flags show
' the right phase is open. mblnBeginScene guards text, meshes, buffers, fills and single lines,
' mblnBeginLines guards lines and outlines, and mblnBeginSprites guards sprites.
' BeginLineDrawing/EndLineDrawing and BeginSpriteRender/EndSpriteRender set and clear the last two
' flags, so they must bracket the matching draw calls inside a scene. Short overloads fill in the
' current font, format or draw colour and forward to a full overload, and failures return False,
' some after a SpecifyError report and some silently.
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX
Imports System.Drawing

Partial Public Module DrawingHelpers
  
#Region "DrawText"

  ''' <summary>
  ''' Shortest text overload: it uses the current font name and draw colour, then follows the
  ''' overload chain down to the position-and-format version.
  ''' </summary>
  Public Function DrawText(ByVal Text As String, ByVal X As Single, ByVal Y As Single) As Boolean
    'Draw the Text
    Return DrawText(Fonts.mstrCurrentFont, Text, X, Y, Graphics.mobjDrawColor)

  End Function

  Public Function DrawText(ByVal Name As String, ByVal Text As String, ByVal X As Single, ByVal Y As Single) As Boolean
    Return DrawText(Name, Text, X, Y, Graphics.mobjDrawColor)

  End Function

  Public Function DrawText(ByVal Name As String, ByVal Text As String, ByVal Boundary As Rectangle) As Boolean
    Return DrawText(Name, Text, Boundary, Graphics.mobjDrawColor)

  End Function

  Public Function DrawText(ByVal Text As String, ByVal X As Single, ByVal Y As Single, ByVal Color As System.Drawing.Color) As Boolean
    Return DrawText(Fonts.mstrCurrentFont, Text, X, Y, Color)

  End Function

  ''' <summary>
  ''' Supplies Fonts.mobjCurrentFontTextFormat as the format, so the current font's format applies
  ''' even when a different font Name is passed.
  ''' </summary>
  Public Function DrawText(ByVal Name As String, ByVal Text As String, ByVal X As Single, ByVal Y As Single, ByVal Color As System.Drawing.Color) As Boolean
    Return DrawText(Name, Text, X, Y, Fonts.mobjCurrentFontTextFormat, Color)

  End Function

  ''' <summary>
  ''' Full positioned overload; the guards run in a fixed order and any failing one returns False
  ''' before anything is drawn.
  ''' </summary>
  Public Function DrawText(ByVal Name As String, ByVal Text As String, ByVal X As Single, ByVal Y As Single, ByVal Format As DrawTextFormat, ByVal Color As System.Drawing.Color) As Boolean
    'Check params
    If Name Is Nothing Then Return False
    ' An unknown font name fails silently, with no SpecifyError report.
    If Not Fonts.mobjFonts.ContainsKey(Name) Then Return False
    Dim objFont As Font = Fonts.mobjFonts(Name)
    ' A Direct3D font belongs to the device that created it, so the font's recorded device must be
    ' the current one; drawing with another device's font is refused and reported.
    If objFont.mstrDeviceName <> Graphics.mstrCurrentDevice Then
      SpecifyError("DXTools.DrawingHelpers.DrawText", "Current device cannot use this font to draw text because font was not created with device.")
      Return False
    End If
    If Not Graphics.mobjDevices.ContainsKey(objFont.mstrDeviceName) Then
      SpecifyError("DXTools.DrawingHelpers.DrawText", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(objFont.mstrDeviceName)
    ' Text is only drawn while the device's scene is open, as tracked by mblnBeginScene.
    If Not objDevice.mblnBeginScene Then Return False
    ' A disposed Font has D3DFont set to Nothing and is stopped here.
    If objFont.D3DFont Is Nothing Then Return False
    'Draw
    Dim Boundary As Rectangle = New Rectangle(CInt(X), CInt(Y), 1, 1)
    ' The point becomes a 1x1 rectangle whose corner is X, Y rounded by CInt, which rounds halves
    ' to even: X = 2.5 gives 2 and X = 3.5 gives 4. How the text extends from that tiny box
    ' depends on Format.
    objFont.D3DFont.DrawText(Nothing, Text, Boundary, Format, Color)
    Return True

  End Function

  Public Function DrawText(ByVal Name As String, ByVal Text As String, ByVal Boundary As Rectangle, ByVal Color As System.Drawing.Color) As Boolean
    Return DrawText(Name, Text, Boundary, Fonts.mobjCurrentFontTextFormat, Color)

  End Function

  ''' <summary>
  ''' Same guards as the positioned overload, but the caller's rectangle is passed through
  ''' unchanged, so Format's alignment acts within the whole Boundary.
  ''' </summary>
  Public Function DrawText(ByVal Name As String, ByVal Text As String, ByVal Boundary As Rectangle, ByVal Format As DrawTextFormat, ByVal Color As System.Drawing.Color) As Boolean
    'Check params
    If Name Is Nothing Then Return False
    If Not Fonts.mobjFonts.ContainsKey(Name) Then Return False
    Dim objFont As Font = Fonts.mobjFonts(Name)
    If objFont.mstrDeviceName <> Graphics.mstrCurrentDevice Then
      SpecifyError("DXTools.DrawingHelpers.DrawText", "Current device cannot use this font to draw text because font was not created with device.")
      Return False
    End If
    If Not Graphics.mobjDevices.ContainsKey(objFont.mstrDeviceName) Then
      SpecifyError("DXTools.DrawingHelpers.DrawText", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(objFont.mstrDeviceName)
    If Not objDevice.mblnBeginScene Then Return False
    If objFont.D3DFont Is Nothing Then Return False
    'Draw
    objFont.D3DFont.DrawText(Nothing, Text, Boundary, Format, Color)
    Return True

  End Function

#End Region

#Region "DrawMesh"

  ''' <summary>
  ''' Draws on whichever device is current; the overload below takes an explicit device name
  ''' instead.
  ''' </summary>
  Public Function DrawMesh(ByVal Name As String, Optional ByVal UseMaterials As Boolean = True, Optional ByVal UseTextures As Boolean = True, Optional ByVal DrawSubsets As Boolean = True) As Boolean
    Return DrawMesh(Graphics.mstrCurrentDevice, Name, UseMaterials, UseTextures, DrawSubsets)

  End Function

  ''' <summary>
  ''' Draws a mesh.
  ''' </summary>
  ''' <param name="Name">The name of the mesh to draw.</param>
  ''' <param name="UseTextures">Specifies wether to use found textures.</param>
  ''' <returns>True if mesh draws, otherwise false.</returns>
  Public Function DrawMesh(ByVal DeviceName As String, ByVal Name As String, Optional ByVal UseMaterials As Boolean = True, Optional ByVal UseTextures As Boolean = True, Optional ByVal DrawSubsets As Boolean = True) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(DeviceName) Then
      SpecifyError("DXTools.DrawingHelpers.DrawMesh", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(DeviceName)
    ' Returns False silently when no scene is open on the named device or when the mesh name is
    ' unknown.
    If Not objDevice.mblnBeginScene Then Return False
    'Add mesh
    If Not Meshes.mobjMeshes.ContainsKey(Name) Then Return False
    Dim objmesh As Mesh = Meshes.mobjMeshes(Name) ' Get mesh
    With objDevice.mobjDevice
      ' The device's vertex format is taken from the mesh's own vertex buffer before any subset is
      ' drawn.
      .VertexFormat = objmesh.mobjMesh.VertexBuffer.Description.VertexFormat
      If DrawSubsets Then
        ' One pass per attribute-table entry; subset i uses material i and texture i from the
        ' mesh's collections, applied before DrawSubset so each subset is drawn with its own
        ' state.
        For i As Integer = 0 To objmesh.mobjMesh.GetAttributeTable.Length - 1
          If UseMaterials = True Then
            Try
              ' If the material collection is shorter than the attribute table, or ApplyMaterial
              ' throws, the error is reported and the method returns False with the earlier
              ' subsets already drawn.
              ApplyMaterial(objmesh.mobjMaterials(i))
            Catch ex As Exception
              SpecifyError("DXTools.DrawingHelpers.DrawMesh", ex.Message)
              Return False
            End Try
          End If
          If UseTextures = True Then
            Try
              ' Textures always go to stage 0, and failures are handled the same way as material
              ' failures.
              ApplyTexture(0, objmesh.mobjTextures(i))
            Catch ex As Exception
              SpecifyError("DXTools.DrawingHelpers.DrawMesh", ex.Message)
              Return False
            End Try
          End If
          objmesh.mobjMesh.DrawSubset(i)
        Next
      Else
        ' With DrawSubsets False, only subset 0 is drawn and no material or texture is applied, so
        ' it uses whatever device state is already set.
        objmesh.mobjMesh.DrawSubset(0)
      End If

    End With

    Return True

  End Function

#End Region

#Region "DrawVertexBuffer"

  ''' <summary>
  ''' Draws the named buffer on the current device using the stream index, offset, start vertex,
  ''' primitive type and count stored with it; texture stage state is left as it is.
  ''' </summary>
  Public Function DrawVertexBuffer(ByVal Name As String) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawVertexBuffer", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginScene Then Return False
    'Check for Vertex Buffer
    Dim objVertexBuffer As VertexBuffer = Nothing
    If Name Is Nothing Then Return False
    ' Unknown names, and wrappers with no Direct3D buffer, return False without a SpecifyError
    ' report.
    If Not VertexBuffers.mobjVertexBuffers.ContainsKey(Name) Then Return False
    objVertexBuffer = VertexBuffers.mobjVertexBuffers(Name)
    'Check for internal DirectX buffer
    If objVertexBuffer.Buffer Is Nothing Then Return False

    'Draw
    Try
      With objDevice.mobjDevice
        .VertexFormat = objVertexBuffer.Buffer.Description.VertexFormat
        ' Binds the buffer to its stream before DrawPrimitives, which reads vertices from that
        ' stream starting at StartVertex.
        .SetStreamSource(objVertexBuffer.StreamIndex, objVertexBuffer.Buffer, objVertexBuffer.StreamOffset)
        .DrawPrimitives(objVertexBuffer.PrimitiveType, objVertexBuffer.StartVertex, objVertexBuffer.PrimitiveCount)
      End With
    Catch ex As Exception
      ' Any exception from the device calls is swallowed and turned into False without a report.
      Return False
    End Try

    Return True

  End Function

  ''' <summary>
  ''' Sets a texture on the given stage, then delegates to the buffer-only overload; the texture
  ''' stays bound afterwards because nothing here resets the stage.
  ''' </summary>
  Public Function DrawVertexBuffer(ByVal Name As String, ByVal Texture As String, Optional ByVal Stage As Integer = 0) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawVertexBuffer", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginScene Then Return False
    'Check parameters
    If Not VertexBuffers.mobjVertexBuffers.ContainsKey(Name) Then Return False
    ' This fixed marker string means no texture: the stage is cleared with Nothing instead of
    ' being looked up in Textures.mobjTextures.
    If Texture = "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}" Then
      objDevice.mobjDevice.SetTexture(Stage, Nothing)
      Return DrawVertexBuffer(Name)
    End If
    If Not Textures.mobjTextures.ContainsKey(Texture) Then Return False
    'Draw
    objDevice.mobjDevice.SetTexture(Stage, Textures.mobjTextures(Texture))
    Return DrawVertexBuffer(Name)

  End Function

#End Region

#Region "FillRectangle"

  ''' <summary>
  ''' Fills the rectangle from (X1, Y1) to (X2, Y2) with one colour, as a strip of two triangles.
  ''' </summary>
  Public Function FillRectangle(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Color As System.Drawing.Color) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.FillRectangle", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    ' Fills need an open scene but, unlike lines, do not use the line phase.
    If Not objDevice.mblnBeginScene Then Return False
    'Draw
    mobjFillVerts(0) = New CustomVertex.PositionColored(X1, Y1, 0, Color.ToArgb)
    ' Corners go top-left, top-right, bottom-left, bottom-right (for X1 < X2, Y1 < Y2), and a
    ' triangle strip splits them into triangles 0-1-2 and 1-2-3. For (10, 20)-(30, 40), that gives
    ' (10,20),(30,20),(10,40) followed by (30,20),(10,40),(30,40).
    mobjFillVerts(1) = New CustomVertex.PositionColored(X2, Y1, 0, Color.ToArgb)
    mobjFillVerts(2) = New CustomVertex.PositionColored(X1, Y2, 0, Color.ToArgb)
    mobjFillVerts(3) = New CustomVertex.PositionColored(X2, Y2, 0, Color.ToArgb)
    With objDevice.mobjDevice
      ' PositionColored positions are untransformed with Z = 0, so where they land on screen
      ' depends on the device's current transforms.
      .VertexFormat = CustomVertex.PositionColored.Format
      ' Only the first four entries of the shared mobjFillVerts array are written and drawn, and
      ' every call overwrites them.
      .DrawUserPrimitives(PrimitiveType.TriangleStrip, 2, mobjFillVerts)
    End With
    Return True

  End Function

  Public Function FillRectangle(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As Boolean
    Return FillRectangle(X1, Y1, X2, Y2, Graphics.mobjDrawColor)

  End Function

  Public Function FillRectangle(ByVal R As System.Drawing.Rectangle) As Boolean
    ' Rectangle's Right and Bottom are Left + Width and Top + Height, so Rectangle(10, 20, 5, 5)
    ' fills from (10, 20) to (15, 25).
    Return FillRectangle(R.Left, R.Top, R.Right, R.Bottom, Graphics.mobjDrawColor)

  End Function

  Public Function FillRectangle(ByVal R As System.Drawing.Rectangle, ByVal Color As System.Drawing.Color) As Boolean
    Return FillRectangle(R.Left, R.Top, R.Right, R.Bottom, Color)

  End Function

  ''' <summary>
  ''' RectangleF values pass through as Single without any rounding.
  ''' </summary>
  Public Function FillRectangle(ByVal R As System.Drawing.RectangleF) As Boolean
    Return FillRectangle(R.Left, R.Top, R.Right, R.Bottom, Graphics.mobjDrawColor)

  End Function

  Public Function FillRectangle(ByVal R As System.Drawing.RectangleF, ByVal Color As System.Drawing.Color) As Boolean
    Return FillRectangle(R.Left, R.Top, R.Right, R.Bottom, Color)

  End Function

#End Region

#Region "DrawRectangle"

  ''' <summary>
  ''' Outlines need the line phase opened by BeginLineDrawing; the scene flag is not checked here,
  ''' though BeginLineDrawing required it.
  ''' </summary>
  Public Function DrawRectangle(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Color As System.Drawing.Color) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawRectangle", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginLines Then Return False
    'Draw
    With objDevice.mobjLine
      ' Eight points list each side as its own start and end, going top, right, bottom and left,
      ' and all of them go to one Line.Draw call in the given colour.
      Dim Values(7) As Microsoft.DirectX.Vector2
      Values(0) = New Microsoft.DirectX.Vector2(X1, Y1)
      Values(1) = New Microsoft.DirectX.Vector2(X2, Y1)
      Values(2) = New Microsoft.DirectX.Vector2(X2, Y1)
      Values(3) = New Microsoft.DirectX.Vector2(X2, Y2)
      Values(4) = New Microsoft.DirectX.Vector2(X2, Y2)
      Values(5) = New Microsoft.DirectX.Vector2(X1, Y2)
      Values(6) = New Microsoft.DirectX.Vector2(X1, Y2)
      Values(7) = New Microsoft.DirectX.Vector2(X1, Y1)
      .Draw(Values, Color)

    End With
    Return True

  End Function

  ''' <summary>
  ''' The short DrawRectangle overloads check the device themselves, then forward to the coordinate
  ''' overload, using the current draw colour when none is given.
  ''' </summary>
  Public Function DrawRectangle(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawRectangle", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    Return DrawRectangle(X1, Y1, X2, Y2, Graphics.mobjDrawColor)

  End Function

  ''' <summary>
  ''' Integer Rectangle coordinates widen to Single, with Right and Bottom marking the far edges.
  ''' </summary>
  Public Function DrawRectangle(ByVal R As System.Drawing.Rectangle, ByVal Color As System.Drawing.Color) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawRectangle", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    Return DrawRectangle(R.Left, R.Top, R.Right, R.Bottom, Color)

  End Function

  Public Function DrawRectangle(ByVal R As System.Drawing.Rectangle) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawRectangle", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    Return DrawRectangle(R.Left, R.Top, R.Right, R.Bottom, Graphics.mobjDrawColor)

  End Function

  Public Function DrawRectangle(ByVal R As System.Drawing.RectangleF, ByVal Color As System.Drawing.Color) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawRectangle", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    Return DrawRectangle(R.Left, R.Top, R.Right, R.Bottom, Color)

  End Function

  Public Function DrawRectangle(ByVal R As System.Drawing.RectangleF) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawRectangle", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    Return DrawRectangle(R.Left, R.Top, R.Right, R.Bottom, Graphics.mobjDrawColor)

  End Function

#End Region

#Region "DrawLine"

  ''' <summary>
  ''' A single segment needs both an open scene and the line phase; the two points go to the
  ''' device's shared Line object in one Draw call.
  ''' </summary>
  Public Function DrawLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Color As System.Drawing.Color) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawLine", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginScene Then Return False
    If Not objDevice.mblnBeginLines Then Return False
    'Draw
    Dim Values(1) As Vector2
    Values(0) = New Vector2(X1, Y1)
    Values(1) = New Vector2(X2, Y2)
    objDevice.mobjLine.Draw(Values, Color)
    Return True

  End Function

  Public Function DrawLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawLine", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    Return DrawLine(X1, Y1, X2, Y2, Graphics.mobjDrawColor)

  End Function

  ''' <summary>
  ''' Draws a polyline as separate segments from point i to point i + 1, so n points give n - 1
  ''' segments; with zero or one point, nothing is drawn and True is returned.
  ''' </summary>
  Public Function DrawLine(ByVal Values() As Vector2, ByVal Color As System.Drawing.Color) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawLine", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    'Draw the line
    For i As Integer = 0 To Values.Length - 1
      ' Stops at the last point, since it has no successor.
      If i = Values.Length - 1 Then Exit For
      ' The first failing segment ends the call with False, leaving the earlier segments drawn.
      If Not DrawLine(Values(i).X, Values(i).Y, Values(i + 1).X, Values(i + 1).Y, Color) Then Return False
    Next
    Return True

  End Function

  Public Function DrawLine(ByVal Values() As Vector2) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawLine", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    Return DrawLine(Values, Graphics.mobjDrawColor)

  End Function

#End Region

#Region "Lines"

  ''' <summary>
  ''' Opens the line phase on the current device. It is refused when no scene is open, when lines
  ''' are already begun, or while sprite rendering is active.
  ''' </summary>
  Public Function BeginLineDrawing() As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.BeginLineDrawing", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginScene Then Return False
    If objDevice.mblnBeginLines Then Return False
    If objDevice.mblnBeginSprites Then Return False
    'Begin the line drawing.
    objDevice.mobjLine.Begin()
    objDevice.mblnBeginLines = True
    Return True

  End Function

  ''' <summary>
  ''' Pairs with BeginLineDrawing; when no line phase is active, it returns False without touching
  ''' the Line object.
  ''' </summary>
  Public Function EndLineDrawing() As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.EndLineDrawing", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginLines Then Return False
    'End the line drawing.
    objDevice.mobjLine.End()
    objDevice.mblnBeginLines = False
    Return True

  End Function

#End Region

#Region "Sprites"

  ''' <summary>
  ''' Opens sprite rendering, with alpha blending and back-to-front depth sorting by default; a
  ''' second call before EndSpriteRender is refused, and the line phase is not checked here.
  ''' </summary>
  Public Function BeginSpriteRender(Optional ByVal Flags As SpriteFlags = SpriteFlags.AlphaBlend Or SpriteFlags.SortDepthBackToFront) As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.BeginSpriteRender", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginScene Then Return False
    If objDevice.mblnBeginSprites Then Return False
    'Begin sprite rendering.
    objDevice.mobjSprite.Begin(Flags)
    objDevice.mblnBeginSprites = True
    Return True

  End Function

  ''' <summary>
  ''' Draws the part SourceRectangle of a texture unscaled and untinted with its corner at X, Y.
  ''' </summary>
  Public Function DrawSprite(ByVal Texture As String, ByVal SourceRectangle As RectangleF, Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As Boolean
    ' Builds a Sprite2D with unit scale and white colour so the texture's own colours show;
    ' CenterX and CenterY are not assigned here.
    Dim objSprite As Sprite2D
    objSprite.Texture = Texture
    ' Rectangle.Round rounds each of X, Y, Width and Height, so RectangleF(0.4, 0, 31.6, 32)
    ' becomes Rectangle(0, 0, 32, 32).
    objSprite.Rectangle = Rectangle.Round(SourceRectangle)
    objSprite.X = X
    objSprite.Y = Y
    objSprite.ScaleX = 1
    objSprite.ScaleY = 1
    objSprite.Color = Color.White
    Return DrawSprite(objSprite)
  End Function

  ''' <summary>
  ''' Draws one sprite during the sprite phase, scaling it around the source point (CenterX,
  ''' CenterY) and placing that point at (X, Y).
  ''' </summary>
  Public Function DrawSprite(ByVal Sprite As Sprite2D) As Boolean
    ' These Static locals keep their storage across calls and are shared by every caller; each
    ' call overwrites the parts it uses before reading them.
    Static mpntSpriteLocation As Vector3
    Static mpntSpriteScaling As Vector2
    Static mpntSpriteCenter As Vector2
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.DrawSprite", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginSprites Then Return False
    'Check parameters.
    If Not Textures.mobjTextures.ContainsKey(Sprite.Texture) Then Return False
    'Draw the sprite
    mpntSpriteLocation.X = Sprite.X
    mpntSpriteLocation.Y = Sprite.Y
    mpntSpriteScaling.X = Sprite.ScaleX
    mpntSpriteScaling.Y = Sprite.ScaleY
    ' For example, X = 100, CenterX = 16 and ScaleX = 2 give a scaled centre of 32 and a
    ' translation of 68, so source pixel 16 lands at 100 once the image is doubled.
    mpntSpriteCenter.X = Sprite.CenterX * mpntSpriteScaling.X
    mpntSpriteCenter.Y = Sprite.CenterY * mpntSpriteScaling.Y
    mpntSpriteLocation.X -= mpntSpriteCenter.X
    mpntSpriteLocation.Y -= mpntSpriteCenter.Y
    With objDevice.mobjSprite
      ' Scaling is multiplied first, so with Direct3D's row-vector matrices it is applied before
      ' the translation.
      .Transform = Matrix.Scaling(mpntSpriteScaling.X, mpntSpriteScaling.Y, 1) * Matrix.Translation(mpntSpriteLocation.X, mpntSpriteLocation.Y, 0)
      ' The centre and position arguments are zero vectors, so all placement comes from Transform;
      ' a stored texture that is not a Direct3D Texture makes the CType throw.
      .Draw(CType(Textures.mobjTextures(Sprite.Texture), Microsoft.DirectX.Direct3D.Texture), Sprite.Rectangle, New Vector3, New Vector3, Sprite.Color)
      ' Resetting to identity stops this sprite's transform from carrying over to later draws on
      ' the same Sprite object.
      .Transform = Matrix.Identity

    End With
    Return True

  End Function

  ''' <summary>
  ''' Closes the sprite phase opened by BeginSpriteRender, and returns False if none is open.
  ''' </summary>
  Public Function EndSpriteRender() As Boolean
    'Check for device
    If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then
      SpecifyError("DXTools.DrawingHelpers.EndSpriteRender", "A device with that name has not been initilized yet!")
      Return False
    End If
    Dim objDevice As GraphicsDevice = Graphics.mobjDevices(Graphics.mstrCurrentDevice)
    If Not objDevice.mblnBeginSprites Then Return False
    'End sprite rendering.
    objDevice.mobjSprite.End()
    objDevice.mblnBeginSprites = False
    Return True

  End Function

#End Region

#Region "Others"

    ''' <summary>
    ''' Shared scratch array of 360 vertices, of which FillRectangle writes and draws only the first
    ''' four.
    ''' </summary>
    Friend mobjFillVerts(359) As CustomVertex.PositionColored

#End Region

End Module

''' <summary>
''' Lets client code take part in mesh loading: DoLoadMesh raises LoadMesh with a mesh name and
''' texture file name, and handlers may fill the ByRef Texture and TextureName to hand a texture
''' back to the caller.
''' </summary>
Public Class Events

#Region "LoadMesh"

  Public Event LoadMesh(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Microsoft.DirectX.Direct3D.BaseTexture, ByRef TextureName As String)

  ''' <summary>
  ''' Any exception thrown by a handler is swallowed, so the caller continues with whatever Texture
  ''' and TextureName hold at that point; with no handlers attached, both stay as passed in.
  ''' </summary>
  Friend Sub DoLoadMesh(ByVal MeshName As String, ByVal TextureFilename As String, ByRef Texture As Microsoft.DirectX.Direct3D.BaseTexture, ByRef TextureName As String)
    Try
      RaiseEvent LoadMesh(MeshName, TextureFilename, Texture, TextureName)
    Catch
    End Try

  End Sub

#End Region

End Class

''' <summary>
''' Pairs a Direct3D font with a System.Drawing font, records the device that created it, and keeps
''' itself registered in Fonts.mobjFonts under its Name, which is the key DrawText uses to look
''' fonts up.
''' </summary>
Public NotInheritable Class Font : Implements IDisposable

#Region "Font DirectX"

  Friend mstrName As String

  Public Property Name() As String
    Get
      Return Me.mstrName
    End Get
    Set(ByVal Value As String)
      ' Nothing and blank or whitespace-only names are both rejected with ArgumentNullException.
      If Value Is Nothing Then
        Throw New ArgumentNullException("Value")
      End If
      If Value.Trim = String.Empty Then
        Throw New ArgumentNullException("Value")
      End If
      If Not Fonts.mobjFonts Is Nothing Then
        ' Giving a font its own name again passes this check, because the existing entry is this
        ' same object.
        If Fonts.mobjFonts.ContainsKey(Value) AndAlso Fonts.mobjFonts(Value) IsNot Me Then
          Throw New ArgumentException("A font with that name already exists.", "Value")
        End If
        'Remove old name.
        If Me.mstrName IsNot Nothing Then
          ' The old key is removed before the new one is added, so after a rename DrawText finds
          ' the font only under the new name.
          If Fonts.mobjFonts.ContainsKey(Me.mstrName) Then
            Fonts.mobjFonts.Remove(Me.mstrName)
          End If
        End If
      End If
      Me.mstrName = Value
      'Add new name.
      If Not Fonts.mobjFonts Is Nothing Then
        ' When Fonts.mobjFonts is Nothing, the name is stored but never registered, so DrawText
        ' cannot find the font under it.
        Fonts.mobjFonts.Add(Me.mstrName, Me)

      End If
    End Set
  End Property

#End Region

#Region "D3D Font"

    ''' <summary>
    ''' DrawText returns False while this is Nothing, which is also its state after Dispose.
    ''' </summary>
    Public D3DFont As Microsoft.DirectX.Direct3D.Font

#End Region

#Region "Win Font"

    Public WinFont As System.Drawing.Font

#End Region

#Region "Others"

    ''' <summary>
    ''' Name of the device that created D3DFont; DrawText refuses to draw unless it equals
    ''' Graphics.mstrCurrentDevice.
    ''' </summary>
    Friend mstrDeviceName As String

  Private disposed As Boolean = False

  ''' <summary>
  ''' Releases D3DFont only on explicit disposal, and the disposed flag makes later calls do
  ''' nothing; the font stays registered in Fonts.mobjFonts afterwards.
  ''' </summary>
  Private Overloads Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposed Then
      If disposing Then
        'Dispose unmanaged resources.
        If Me.D3DFont IsNot Nothing Then
          Me.D3DFont.Dispose()
        End If
        Me.D3DFont = Nothing
      End If
    End If
    Me.disposed = True
  End Sub

  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  Public ReadOnly Property DeviceName() As String
    Get
      Return Me.mstrDeviceName
    End Get
  End Property

#End Region

End Class
