Option Strict On
Option Explicit On
Option Infer Off

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Owns the single Direct3D device shared by every manager. The flags enforce the call order:
''' InitGraphics first, then BeginScene/EndScene and BeginSpriteRender/EndSpriteRender, and
''' ShutdownGraphics last.
''' </summary>
Public Module Graphics

  ''' <summary>
  ''' Holds reference to the rendering device.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mobjDevice As Microsoft.DirectX.Direct3D.Device

  ''' <summary>
  ''' Keeps track of whether the project is operating in windowed mode (TRUE) or full-screen (FALSE).
  ''' </summary>
  ''' <remarks></remarks>
  Friend mblnWindowedMode As Boolean

  ''' <summary>
  ''' Keeps track of whether or not a scene has been started.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mblnBeginScene As Boolean

  ''' <summary>
  '''  Keeps track of whether or not a batch of sprites have begun rendering.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mblnBeginSprites As Boolean

  ''' <summary>
  '''  Keeps track of a lost device. 
  ''' </summary>
  ''' <remarks></remarks>
  Friend mblnDeviceLost As Boolean

  ''' <summary>
  ''' Sets or returns the drawing color for D3DFont objects.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mobjDrawColor As Color

  ''' <summary>
  ''' Internal reference to D3D Sprite object used for all font rendering.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mobjSprite As Microsoft.DirectX.Direct3D.Sprite

  ''' <summary>
  ''' Keeps track of a graphics object being initialized.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mblnHasBeenInit As Boolean

  ''' <summary>
  ''' Stores a reference to the control that is being used as the render target.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mobjRenderTargetControl As Control

  ''' <summary>
  ''' Stores the present parameters (for device resetting).
  ''' </summary>
  ''' <remarks></remarks>
  Friend mobjPresent As PresentParameters

  ''' <summary>
  ''' This is a default string value used to identify that no texture is to be applied.
  ''' </summary>
  ''' <remarks></remarks>
  Public Const NOTEXTURE As String = "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}"

  ''' <summary>
  ''' InitGraphics sets this to target plus depth buffer. ClearScene passes it to Device.Clear.
  ''' </summary>
  Friend mintClearFlags As Microsoft.DirectX.Direct3D.ClearFlags
  Friend mintZDepth As Integer
  Friend mintStencil As Integer

  ''' <summary>
  ''' The default is 0x0. Until SetMinimumBackBufferSize is called, MinimumSizeCheck never cancels a
  ''' resize.
  ''' </summary>
  Private mobjMinimumBBSize As Size
  Private mobjDefaultState As Microsoft.DirectX.Direct3D.StateBlock

  ''' <summary>
  ''' Returns the minimum size for the back buffer.
  ''' </summary>
  ''' <returns>
  ''' Status as a result of this call.
  ''' </returns>
  ''' <remarks></remarks>
  Public Function GetMinimumBackBufferSize() As Size
    Return mobjMinimumBBSize
  End Function

  ''' <summary>
  ''' Sets the minimum size for the back buffer.
  ''' </summary>
  ''' <param name="Value">
  ''' A "Size" Structure containing a requested minimum back buffer size.
  ''' </param>
  ''' <returns>
  ''' Status as a result of this call.
  ''' </returns>
  ''' <remarks>
  ''' If the minimum values are respectively less than one, returns a false.  Otherwise, the
  ''' Minimum Back Buffer Size instance will be set to the value parameter.
  ''' </remarks>
  Public Function SetMinimumBackBufferSize(ByVal Value As Size) As Boolean
    ' Each dimension must be at least 1. For example 0x100 is rejected and the previous minimum is
    ' kept.
    If Value.Width < 1 Then
      Return False
    ElseIf Value.Height < 1 Then
      Return False
    Else
      mobjMinimumBBSize = Value
      Return True
    End If
  End Function

  ''' <summary>
  '''   Applies the specified vertex buffer to the specified stream index of the hardware
  '''   device.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the vertex buffer to apply to the hardware device.  If the vertex buffer
  '''   does not exist, the hardware state of the specified stream will retain the previous
  '''   vertex buffer reference.
  ''' </param>
  ''' <param name="Stream">
  '''   Index of the stream to apply the vertex buffer to.
  ''' </param>
  ''' <param name="Value">
  '''   Vertex buffer to apply to the specified stream index.  It is assumed that the vertex
  '''   buffer has been properly initialized before being passed to this function.
  ''' </param>
  ''' <param name="OffsetInBytes">
  '''   Optional parameter that defines the offset in bytes where the hardware device will
  '''   start reading vertex data for this stream.
  ''' </param>
  ''' <returns>
  '''   True if the hardware state of the specified stream was updated to reference the 
  '''   specified vertex buffer.  False if "Name" represents a Nothing value or if the
  '''   specified vertex buffer can not be located in the vertex buffer class library.
  ''' </returns>
  ''' <remarks></remarks>
  Public Function SetVertexBuffer(ByVal Name As String, _
                                  ByVal Stream As Integer, _
                                  ByVal Value As VertexBuffer, _
                         Optional ByVal OffsetInBytes As Integer = 0) As Boolean
    ' The dictionary is only consulted to confirm Name is registered. The buffer bound to the
    ' stream is the one passed in Value.
    If Name Is Nothing Then
      Return False
    ElseIf VertexBuffers.mobjVertexBuffers.ContainsKey(Name) = False Then
      Return False
    Else
      mobjDevice.SetStreamSource(Stream, Value.Buffer, OffsetInBytes)
      Return True
    End If
  End Function

  ''' <summary>
  '''   Applies the current camera object's view and projector matrices to the current 
  '''   device.
  ''' </summary>
  ''' <returns>
  '''   True if the camera is properly applied to the device.  False if the graphic object
  '''   has not yet been initialized or if the cameras class library is currently empty.
  ''' </returns>
  Public Function ApplyCamera() As Boolean
    Return ApplyCamera(Cameras.mintCurrentCamera)
  End Function

  ''' <summary>
  '''   Applies a specific camera from the camera class library to the hardware device.
  ''' </summary>
  ''' <param name="Index">
  '''   Index of the camera to apply to the device from the cameras class library.
  ''' </param>
  ''' <returns>
  '''   True if the camera is properly applied to the device.  False if the graphic object
  '''   has not yet been initialized or if the desired index is out of bounds of the class
  '''   libraries.
  ''' </returns>
  Public Function ApplyCamera(ByVal Index As Integer) As Boolean
    ' Index must fall within 0 to Count - 1 of the camera list.
    If mblnHasBeenInit = False Then
      Return False
    ElseIf Index < 0 Then
      Return False
    ElseIf Index > Cameras.mobjCameras.Count - 1 Then
      Return False
    Else
      Dim objCamera As Cameras.Camera = Cameras.mobjCameras(Index)
      ' Left-handed view from the camera's position toward its target, with Orientation as the up
      ' vector.
      Dim ViewMatrix As Matrix = Matrix.LookAtLH(objCamera.mobjPosition.TargetPosition, _
                                                 objCamera.mobjTarget.TargetPosition, _
                                                 objCamera.Orientation)
      mobjDevice.Transform.View = ViewMatrix
      Dim Aspect As Single
      Dim Viewport As Viewport
      ' The aspect comes from the current viewport; 800x600 gives 1.333. The division is floating
      ' point, so a zero height yields an infinite value, not an exception.
      Viewport = Viewports.mobjViewports(Viewports.mstrCurrentViewport)
      Aspect = CSng(Viewport.D3DViewport.Width / Viewport.D3DViewport.Height)
      mobjDevice.Transform.Projection = _
        Matrix.PerspectiveFovLH(objCamera.FieldOfView, _
                                Aspect, _
                                objCamera.NearPlane, _
                                objCamera.FarPlane)
      Return True
    End If
  End Function

  ''' <summary>
  '''   Applies the specified texture to a given texture stage of the hardware device.
  ''' </summary>
  ''' <param name="Stage">
  '''   Index of the texture stage to apply the texture to.
  ''' </param>
  ''' <param name="Name">
  '''   Name of the texture to apply to the hardware device.
  ''' </param>
  ''' <returns>
  '''   True if the specified texture stage in the hardware is set to point to the 
  '''   specified texture.  False if the object has not yet been initialized, if "Name" 
  '''   represents a Nothing value or if the specified texture can not be found in the
  '''   textures class library and is not equal to Graphics.NOTEXTURE.
  ''' </returns>
  Public Function SetTexture(ByVal Stage As Integer, ByVal Name As String) As Boolean
    ' NOTEXTURE is matched before the dictionary lookup, so it unbinds the stage without being a
    ' registered texture.
    If mblnHasBeenInit = False Then
      Return False
    ElseIf Name Is Nothing Then
      Return False
    ElseIf Name = Graphics.NOTEXTURE Then
      mobjDevice.SetTexture(Stage, Nothing)
      Return True
    Else
      If Textures.mobjTextures.ContainsKey(Name) = False Then
        Return False
      Else
        mobjDevice.SetTexture(Stage, Textures.mobjTextures(Name))
        Return True
      End If
    End If
  End Function

  ''' <summary>
  '''   Applies the specified material to the specified hardware device.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the material to apply to the specified hardware device.
  ''' </param>
  ''' <returns>
  '''   True if the specified material is set to the hardware device.  False if the object has
  '''   not yet been initialized, if "Name" represents a Nothing value or if the specified
  '''   material can not be located in the materials class library.
  ''' </returns>
  Public Function SetMaterial(ByVal Name As String) As Boolean
    If mblnHasBeenInit = False Then
      Return False
    ElseIf Name Is Nothing Then
      Return False
    ElseIf Materials.mobjMaterials.ContainsKey(Name) = False Then
      Return False
    Else
      ' The material structure held in c is assigned to the device's material state.
      mobjDevice.Material = Materials.mobjMaterials(Name).c
      Return True
    End If
  End Function

  ''' <summary>
  '''   Draws text on the screen using the default font.
  ''' </summary>
  ''' <param name="Text">
  '''   String we want to render.
  ''' </param>
  ''' <param name="X">
  '''   Horizontal (x) coordinate to draw the text.
  ''' </param>
  ''' <param name="Y">
  '''   Vertical (y) coordinate to draw the text.
  ''' </param>
  ''' <returns>
  '''   True if the text is sucessfully drawn to the back buffer.  False if the object has
  '''   not yet been initialized, if we are not currently within the sprite render cycle, if
  '''   the default font can not be located within the fonts class libraries dictionary or if
  '''   it is currently NULLed in the class libraries dictionary.
  ''' </returns>
  Public Function DrawText(ByVal Text As String, ByVal X As Integer, ByVal Y As Integer) As Boolean
    ' This key is the default font that InitGraphics creates.
    Return DrawText("{AD5C68F3-F72C-499f-AA28-CA4E9F2C8C3B}", Text, X, Y)
  End Function

  ''' <summary>
  '''   Draws text on the screen using the specified font.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the font to use when rendering the text.
  ''' </param>
  ''' <param name="Text">
  '''   String we want to render.
  ''' </param>
  ''' <param name="X">
  '''   Horizontal (x) coordinate to draw the text.
  ''' </param>
  ''' <param name="Y">
  '''   Vertical (y) coordinate to draw the text.
  ''' </param>
  ''' <returns>
  '''   True if the text is sucessfully drawn to the back buffer.  False if the object has
  '''   not yet been initialized, if we are not currently within the sprite render cycle, if
  '''   "Name" represents a nothing value, if the specified font can not be located within
  '''   the fonts class libraries dictionary or if the named font is currently NULLed in the
  '''   class libraries dictionary (meaning that the font object could not be created during
  '''   device initilization or reset).
  ''' </returns>
  Public Function DrawText(ByVal Name As String, _
                           ByVal Text As String, _
                           ByVal X As Integer, _
                           ByVal Y As Integer) As Boolean
    ' Text goes through the shared sprite, so it is drawn only between BeginSpriteRender and
    ' EndSpriteRender.
    If mblnHasBeenInit = False Then
      Return False
    ElseIf mblnBeginSprites = False Then
      Return False
    ElseIf Name Is Nothing Then
      Return False
    ElseIf Fonts.mobjFonts.ContainsKey(Name) = False Then
      Return False
    Else
      Dim objFont As Font = Fonts.mobjFonts(Name)
      ' A font whose D3DFont was disposed or never created is skipped with False.
      If objFont.D3DFont Is Nothing Then
        Return False
      Else
        objFont.D3DFont.DrawText(mobjSprite, Text, X, Y, mobjDrawColor)
        Return True
      End If
    End If
  End Function

  ''' <summary>
  '''   Draws the named mesh in the meshes class library to the back buffer.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the mesh object to render.
  ''' </param>
  ''' <returns>
  '''   True if the mesh is sucessfully drawn to the back buffer.  False if the object has
  '''   not yet been initialized, if "Name" represents a Nothing reference, or if the named
  '''   mesh can not be located in the meshes class libraries dictionary.
  ''' </returns>
  ''' <remarks>
  '''   An effort is made to set the material and texture for each subset of the mesh.  An
  '''   exception thrown in this set is caught and dropped as it normally occurs when a no
  '''   texture is recorded for a given subset.
  ''' </remarks>
  Public Function DrawMesh(ByVal Name As String) As Boolean
    If mblnHasBeenInit = False Then
      Return False
    ElseIf Name Is Nothing Then
      Return False
    ElseIf Meshes.mobjMeshes.ContainsKey(Name) = False Then
      Return False
    Else
      Dim objMesh As Mesh
      objMesh = Meshes.mobjMeshes(Name)
      With mobjDevice
        Dim intLoop As Integer
        ' The vertex format is taken from the mesh's own vertex buffer so the device reads its
        ' vertices with the matching layout.
        .VertexFormat = objMesh.mobjMesh.VertexBuffer.Description.VertexFormat
        For intLoop = 0 To objMesh.mobjMesh.NumberAttributes - 1
          ' An exception while fetching or applying this subset's material or texture is
          ' swallowed. The subset is still drawn with whatever the device already had bound.
          Try
            SetMaterial(objMesh.mobjMaterials(intLoop))
            SetTexture(0, objMesh.mobjTextures(intLoop))
          Catch ex As Exception

          End Try
          objMesh.mobjMesh.DrawSubset(intLoop)
        Next
      End With
      Return True
    End If
  End Function

  ''' <summary>
  '''   Copies the source data contained in the vertex buffer to the back buffer.
  ''' </summary>
  ''' <param name="Name">
  '''   Name of the of the vertex buffer to be rendered to the backbuffer.  If the name
  '''   Is Nothing or if it can not be located in the vertex buffer class libaries than
  '''   False will be returned.
  ''' </param>
  ''' <returns>
  '''   True if we are currently within a BeginScene/EndScene cycle of the Graphics Object
  '''   and the source data has been written to the back buffer.  
  '''   
  '''   False if we are not currently within a BeginScene/EndScene cycle, if the desired
  '''   vertex buffer can not be located within vertex buffer class library, or if the
  '''   draw operation failed.
  ''' </returns>
  Public Function DrawVertexBuffer(ByVal Name As String) As Boolean
    Dim objVB As VertexBuffer
    ' Drawing is refused outside BeginScene/EndScene.
    If mblnBeginScene = False Then
      Return False
    Else
      objVB = Nothing
    End If
    If Name Is Nothing Then
      Return False
    ElseIf VertexBuffers.mobjVertexBuffers.ContainsKey(Name) = False Then
      Return False
    Else
      objVB = VertexBuffers.mobjVertexBuffers(Name)
    End If
    ' A registered entry with no buffer is reported as a failed draw.
    If objVB.Buffer Is Nothing Then
      Return False
    Else
      Try
        With mobjDevice
          ' Format, stream and draw call all come from the entry. Any device exception in these
          ' three steps becomes a False result.
          .VertexFormat = objVB.Buffer.Description.VertexFormat
          .SetStreamSource(objVB.StreamIndex, objVB.Buffer, objVB.StreamOffset)
          .DrawPrimitives(objVB.PrimitiveType, objVB.StartVertex, objVB.PrimitiveCount)
        End With
      Catch Ex As Exception
        Return False
      End Try
      Return True
    End If
  End Function

  Public Function GetClearFlags() As Microsoft.DirectX.Direct3D.ClearFlags
    Return mintClearFlags
  End Function
  Public Sub SetClearFlags(ByVal Value As Microsoft.DirectX.Direct3D.ClearFlags)
    mintClearFlags = Value
  End Sub

  Public Function GetZDepthClear() As Integer
    Return mintZDepth
  End Function
  Public Sub SetZDepthClear(ByVal Value As Integer)
    mintZDepth = Value
  End Sub

  Public Function GetStencilClear() As Integer
    Return mintStencil
  End Function
  Public Sub SetStencilClear(ByVal Value As Integer)
    mintStencil = Value
  End Sub

  ''' <summary>
  ''' Return the internal D3D Hardware Device reference.
  ''' </summary>
  ''' <returns>Device object</returns>
  ''' <remarks></remarks>
  Public Function GetD3DDevice() As Microsoft.DirectX.Direct3D.Device
    Return mobjDevice
  End Function

  ''' <summary>
  ''' Return the internal D3D Sprite reference.
  ''' </summary>
  ''' <returns>D3D Sprite Object</returns>
  ''' <remarks></remarks>
  Public Function GetD3DSprite() As Microsoft.DirectX.Direct3D.Sprite
    Return mobjSprite
  End Function

  ''' <summary>
  '''   Stores a new Color that will be used when drawing text to the back buffer.
  ''' </summary>
  ''' <param name="DrawColor">
  '''   Draw color to be used for all subsequent draw operations of text.
  ''' </param>
  ''' <remarks>
  '''   Graphics does not attempt to validate this value that hardware will use this as the
  '''   vertex diffuse value for each of the vertices in the rendered text.
  ''' </remarks>
  Public Sub SetDrawColor(ByVal DrawColor As Color)
    mobjDrawColor = DrawColor
  End Sub

  ''' <summary>
  '''   Returns the current draw color that is used for rendering text.
  ''' </summary>
  ''' <returns>
  '''   The current draw color.
  ''' </returns>
  Public Function GetDrawColor() As Color
    Return mobjDrawColor
  End Function

  ''' <summary>
  ''' Shutdown the graphics portion of the foundation.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ShutdownGraphics()
    General.Log("Graphics-ShutdownGraphics Started", False, 16, 90, True, True)
    Try
      ' Exit Try still runs Finally, so the init flag is always cleared.
      If mblnHasBeenInit = False Then Exit Try
      ' Resources created on the device are released before the sprite, the state block and the
      ' device itself.
      Fonts.RemoveAllFonts(True)
      Meshes.RemoveAllMeshes(True)
      Textures.RemoveAllTextures(True)
      VertexBuffers.RemoveAllVertexBuffers(True)
      mobjPresent = Nothing
      mobjSprite.Dispose()
      mobjSprite = Nothing

      ' The handler is detached before the device is disposed.
      RemoveHandler mobjDevice.DeviceResizing, AddressOf MinimumSizeCheck

      mobjDefaultState.Dispose()
      mobjDefaultState = Nothing

      mobjDevice.Dispose()
      mobjDevice = Nothing
    Catch
      '  Just want to trap out incase our shutdown has already occured and
      '  for some reason a call is made to the shutdown function.
    Finally
      ' This runs on every path, so InitGraphics can run again even after a shutdown that stopped
      ' partway.
      mblnHasBeenInit = False
    End Try
    General.Log("Graphics-ShutdownGraphics Completed", False, 16, 90, True, True)
  End Sub

  ''' <summary>
  ''' Begins the rendering of sprites.
  ''' </summary>
  ''' <param name="Flags">
  ''' Flags controlling save states for sprite rendering.
  ''' </param>
  ''' <returns>
  ''' True if successful, false if sprite rendering has already begun.
  ''' </returns>
  ''' <remarks></remarks>
  Public Function BeginSpriteRender(ByVal Flags As Direct3D.SpriteFlags) As Boolean
    ' Sprite batches do not nest. A second Begin returns False without touching the sprite.
    If mblnBeginSprites = True Then Return False
    mobjSprite.Begin(Flags)
    mblnBeginSprites = True
    Return True
  End Function

  ''' <summary>
  ''' Draw a sprite.
  ''' </summary>
  ''' <param name="Texture">Name of the texture to be drawn on the sprite.</param>
  ''' <param name="Position">Position of the image on the screen.</param>
  ''' <returns>True if successful, false if there was an error.</returns>
  ''' <remarks></remarks>
  Public Function DrawSprite(ByVal Texture As String, ByVal Position As Point) As Boolean
    If mblnBeginSprites = False Then Return False
    If Textures.mobjTextures.ContainsKey(Texture) = False Then Return False
    ' Drawn with the default point as rotation centre, no rotation and a white tint, so the
    ' texture colours are not modulated.
    mobjSprite.Draw2D(Textures.mobjTextures(Texture), New Point, 0.0F, Position, Color.White)
    Return True
  End Function

  ''' <summary>
  ''' End the rendering of sprites and apply any changes that have been drawn.
  ''' </summary>
  ''' <returns>True if successful, false if the End was called without begin.</returns>
  ''' <remarks></remarks>
  Public Function EndSpriteRender() As Boolean
    ' Calling End without Begin returns False and leaves the sprite alone.
    If mblnBeginSprites = False Then Return False
    mobjSprite.End()
    mblnBeginSprites = False
    Return True
  End Function

  Public Function EnableLighting(ByVal LightingOn As Boolean) As Boolean
    ' Lighting cannot be changed before the device exists.
    If mblnHasBeenInit = False Then Return False
    mobjDevice.RenderState.Lighting = LightingOn
    Return True
  End Function

  Public Function IsLightingEnabled() As Boolean
    ' False here means either lighting is off or graphics are not initialised.
    If mblnHasBeenInit = False Then Return False
    Return mobjDevice.RenderState.Lighting
  End Function

  ''' <summary>
  ''' Function used to check for the device resizing.
  ''' </summary>
  ''' <param name="sender">Object</param>
  ''' <param name="e">System.ComponentModel.CancelEventArgs</param>
  ''' <remarks>Cancel event to stop the device from resizing.</remarks>
  Private Sub MinimumSizeCheck(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    ' Cancelling keeps the back buffer at its old size when either client dimension falls below
    ' the minimum. With a 320x240 minimum, a 400x200 client is cancelled.
    If mobjRenderTargetControl.ClientSize.Width < mobjMinimumBBSize.Width Then e.Cancel = True
    If mobjRenderTargetControl.ClientSize.Height < mobjMinimumBBSize.Height Then e.Cancel = True

    Dim objViewport As Viewport
    If e.Cancel = False Then
      ' Only the default viewport's size follows the client area. Other viewports keep their
      ' rectangles.
      objViewport = Viewports.mobjViewports(Viewports.DEFAULTVIEWPORT)
      objViewport.D3DViewport.Width = mobjRenderTargetControl.ClientSize.Width
      objViewport.D3DViewport.Height = mobjRenderTargetControl.ClientSize.Height
    End If
  End Sub


  ''' <summary>
  ''' Returns the graphics state to the default state.
  ''' </summary>
  ''' <returns>
  ''' True on success or false if there is an error
  ''' </returns>
  ''' <remarks></remarks>
  Public Function RestoreDefaultGraphicsState() As Boolean
    Try
      ' Reapplies the state captured right after the device was created. An apply failure is
      ' reported as False.
      mobjDefaultState.Apply()
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  '''    Initialises DirectX objects and will create a device.
  ''' </summary>
  ''' <param name="Target">A control in the windows form to use for the target.</param>
  ''' <param name="Windowed">True if in windowed mode, false for fullscreen</param>
  ''' <param name="Width">Width of the screen if in fullscreen mode.</param>
  ''' <param name="Height">Height of the screen if in fullscreen mode.</param>
  ''' <param name="Format">The color mode for the screen.</param>
  ''' <param name="Depth">The depth buffer format.</param>
  ''' <returns>True if it is a success, false if failure.</returns>
  ''' <remarks></remarks>
  Public Function InitGraphics(ByVal Target As Control, _
                               ByVal Windowed As Boolean, _
                               Optional ByVal Width As Integer = 640, _
                               Optional ByVal Height As Integer = 480, _
                               Optional ByVal Format As Format = Format.X8R8G8B8, _
                               Optional ByVal Depth As DepthFormat = DepthFormat.D16) As Boolean

    General.Log("Graphics-InitGraphics Started", False, 16, 90, True, True)

    ' A second init is refused until ShutdownGraphics clears the flag.
    If mblnHasBeenInit = True Then Return False

    'First set the present object.
    mobjPresent = Nothing

    mobjPresent = New PresentParameters

    mobjPresent.Windowed = Windowed
    mobjPresent.AutoDepthStencilFormat = Depth
    mobjPresent.EnableAutoDepthStencil = True
    ' Discard lets the back buffer contents be dropped after Present, so every frame must be fully
    ' redrawn.
    mobjPresent.SwapEffect = SwapEffect.Discard

    ' In windowed mode width, height and format stay unset. Direct3D then sizes the back buffer
    ' from the target control's client area and uses the desktop format.
    If Windowed = False Then
      mobjPresent.BackBufferWidth = Width
      mobjPresent.BackBufferHeight = Height
      mobjPresent.BackBufferFormat = Format
    End If

    Dim Adapter As Integer = Manager.Adapters.Default.Adapter
    ' Vertex processing starts as software. It is upgraded to hardware, and then to a pure device,
    ' only when the caps report support.
    Dim CreateFlags As CreateFlags = Direct3D.CreateFlags.SoftwareVertexProcessing
    Dim objCaps As Caps = Manager.GetDeviceCaps(Adapter, DeviceType.Hardware)

    Dim result As Integer ' just to capture result of call
    If Manager.CheckDepthStencilMatch(Adapter, DeviceType.Hardware, Format, Format, Depth, result) Then
    Else
    End If

    If objCaps.DeviceCaps.SupportsHardwareTransformAndLight = True Then
      CreateFlags = Direct3D.CreateFlags.HardwareVertexProcessing
    End If

    If objCaps.DeviceCaps.SupportsPureDevice = True Then
      CreateFlags = CreateFlags Or Direct3D.CreateFlags.PureDevice
    End If

    ' Any device still held is disposed before a new one replaces it.
    If mobjDevice IsNot Nothing Then mobjDevice.Dispose()
    mobjDevice = Nothing

    Try

      mobjDevice = New Microsoft.DirectX.Direct3D.Device(Adapter, _
                                                         DeviceType.Hardware, _
                                                         Target, _
                                                         CreateFlags, _
                                                         mobjPresent)

    Catch ex As Exception
      ' On failure the device stays Nothing and the init flag stays False, so the call can be
      ' retried.
      Return False
    End Try

    '  Hook the DeviceResizing event on our device.
    AddHandler mobjDevice.DeviceResizing, AddressOf MinimumSizeCheck

    ' The capture is taken before anything changes device state. RestoreDefaultGraphicsState
    ' reapplies this snapshot.
    mobjDefaultState = New Direct3D.StateBlock(mobjDevice, Direct3D.StateBlockType.All)
    mobjDefaultState.Capture()

    ' One sprite serves DrawText and DrawSprite alike.
    mobjSprite = New Microsoft.DirectX.Direct3D.Sprite(mobjDevice)
    mobjRenderTargetControl = Target
    mintClearFlags = ClearFlags.Target Or ClearFlags.ZBuffer

    ' Create default viewport.
    If Viewports.mobjViewports.ContainsKey(Viewports.DEFAULTVIEWPORT) = False Then
      ' Created only when absent, spanning the device's initial viewport. It also becomes the
      ' current viewport.
      Dim objViewport As New Viewport
      objViewport.BackgroundColor = Color.Black
      objViewport.D3DViewport = mobjDevice.Viewport
      objViewport.mstrName = Viewports.DEFAULTVIEWPORT
      Viewports.mobjViewports.Add(Viewports.DEFAULTVIEWPORT, objViewport)
      Viewports.mstrCurrentViewport = Viewports.DEFAULTVIEWPORT
    End If

    ' Create default font.
    If Fonts.mobjFonts.ContainsKey("{AD5C68F3-F72C-499f-AA28-CA4E9F2C8C3B}") = False Then
      ' Created only when absent, as 12 point Arial on the new device, and made the current font.
      Dim objFont As New Font
      objFont.D3DFont = New Microsoft.DirectX.Direct3D.Font(mobjDevice, New System.Drawing.Font("Arial", 12.0!))
      objFont.mstrName = "{AD5C68F3-F72C-499f-AA28-CA4E9F2C8C3B}"
      Fonts.mobjFonts.Add("{AD5C68F3-F72C-499f-AA28-CA4E9F2C8C3B}", objFont)
      Fonts.mstrCurrentFont = "{AD5C68F3-F72C-499f-AA28-CA4E9F2C8C3B}"
    End If


    ' Set last, so every guarded entry point refuses work until all of the objects above exist.
    mblnHasBeenInit = True

    General.Log("Graphics-InitGraphics Completed", False, 16, 90, True, True)

    Return True
  End Function

  ''' <summary>
  ''' Checks for depth match.
  ''' </summary>
  ''' <param name="depthFmt">The depth format.</param>
  ''' <param name="adapterFmt">The adapter format.</param>
  ''' <param name="backbufferFmt">The back buffer format.</param>
  ''' <param name="result"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function IsDepthFormatOK(ByVal depthFmt As DepthFormat, _
                                  ByVal adapterFmt As Format, _
                                  ByVal backbufferFmt As Format, _
                                  ByRef result As Integer) As Boolean
    Dim Adapter As AdapterInformation = Manager.Adapters.Default
    ' Both checks must pass. First the format must be usable as a depth-stencil surface on the
    ' adapter, then it must match this adapter and back buffer format pair.
    Dim hr As Boolean = Manager.CheckDeviceFormat(Adapter.Adapter, _
                                                  DeviceType.Hardware, _
                                                  adapterFmt, _
                                                  Usage.DepthStencil, _
                                                  ResourceType.Surface, _
                                                  depthFmt, _
                                                  result)
    If hr = True Then
      hr = Manager.CheckDepthStencilMatch(Adapter.Adapter, _
                                          DeviceType.Hardware, _
                                          adapterFmt, _
                                          backbufferFmt, _
                                          depthFmt, _
                                          result)
      If hr = True Then Return True
    End If
    Return False
  End Function

  Public Function ClearScene(Optional ByVal ZDepth As Single = 1.0, _
                             Optional ByVal Stencil As Integer = 0) As Boolean

    ' Clears with the current viewport's background colour. A depth of 1.0 is the far end of the
    ' usual 0 to 1 range.
    If mblnHasBeenInit = False Then Return False
    mobjDevice.Clear(mintClearFlags, Viewports.mobjViewports(Viewports.mstrCurrentViewport).BackgroundColor, ZDepth, Stencil)
    Return True

  End Function

  Public Function BeginScene(Optional ByVal DoClear As Boolean = True) As Boolean
    ' Scenes do not nest. The flag is checked before the init flag and before any device call.
    If mblnBeginScene = True Then Return False
    If mblnHasBeenInit = False Then Return False
    ' The viewport is set before clearing, so Clear only touches the current viewport's rectangle.
    mobjDevice.Viewport = Viewports.mobjViewports(Viewports.mstrCurrentViewport).D3DViewport
    If DoClear = True Then ClearScene()

    mobjDevice.BeginScene()

    '  Set up the camera, if one is being used.
    If Cameras.mintCurrentCamera >= 0 Then
      Dim tmpCamera As Cameras.Camera = Cameras.mobjCameras(Cameras.mintCurrentCamera)
      ' Set the view matrix.
      mobjDevice.Transform.View = Matrix.LookAtLH(tmpCamera.TargetPosition, _
                                                  tmpCamera.LookAt, _
                                                  tmpCamera.Orientation)
      ' Set the projection matrix.  Find "the aspect ratio" of the current viewport.
      Dim Aspect As Single
      Dim tmpViewport As Viewport
      tmpViewport = Viewports.mobjViewports(Viewports.mstrCurrentViewport)
      Aspect = CSng(tmpViewport.D3DViewport.Width / tmpViewport.D3DViewport.Height)
      '  Now set the projection into the device...
      mobjDevice.Transform.Projection = Matrix.PerspectiveFovLH(tmpCamera.FieldOfView, _
                                                                 Aspect, _
                                                                 tmpCamera.NearPlane, _
                                                                 tmpCamera.FarPlane)
    End If

    '  It is now time to set the device camera (if any)...
    ApplyCamera()

    ' The current material is applied only when its name is registered. An empty or removed name
    ' leaves the device material untouched.
    If Materials.mobjMaterials.ContainsKey(Materials.mstrCurrentMaterial) = True Then
      'We want to check to make sure that the current default material is actually equal to
      'something because we could create a scene with nothing defined and assume that all
      'of the models would already have a material set.
      mobjDevice.Material = Materials.mobjMaterials(Materials.mstrCurrentMaterial).c
    End If

    ' Set only after all device calls above have returned.
    mblnBeginScene = True

    Return True
  End Function

  Public Sub EndScene(Optional ByVal DoPresent As Boolean = True)
    ' EndScene without a matching BeginScene is ignored.
    If mblnBeginScene = False Then Exit Sub

    mobjDevice.EndScene()
    ' The flag is cleared before presenting, so a failed Present does not block the next
    ' BeginScene.
    mblnBeginScene = False
    If DoPresent = True Then PresentScene()

  End Sub

  Public Function PresentScene() As Boolean
    'this just does a check for inititlization.
    If mblnHasBeenInit = False Then Return False
    ' While the device is lost, Present is skipped until ResetGraphics succeeds.
    If mblnDeviceLost = True Then Return False
    ' We want to trap an exception here for the situation where we call present to the graphics
    ' card and no device on the card exists.  This occurs where the user's hardware does not
    ' have a graphics card supporting the interface that this project is compiled to work with.
    ' In DirectX 8, this gave a runtime error.  In DirectX 9, the error appears to suppressed.
    ' In either event, I've added a catch method here to avoid a fault with non-compliant 
    ' graphics cards.
    Try
      ' Any exception marks the device lost, which routes later frames through ResetGraphics.
      mobjDevice.Present()
    Catch ex As Exception
      'Setting it to true, we'll try resetting the graphics system.
      mblnDeviceLost = True
      Return False
    End Try
    'If we get here, there should be no exceptions present and the device is in order.
    mblnDeviceLost = False
    Return True

  End Function

  Public Function GraphicsDeviceIsLost() As Boolean
    ' An uninitialised device is reported as lost so callers stop rendering.
    If mblnHasBeenInit = False Then Return True
    Return mblnDeviceLost
  End Function

  Public Function ResetGraphics() As Boolean
    ' Work is done only when the device is both initialised and lost. Otherwise the call reports
    ' True without touching the device.
    If mblnHasBeenInit = True And mblnDeviceLost = True Then
      '  Check the cooperative level to see if it's okay to render.
      Dim intResult As Integer
      Try

        '  ManagedDirectX 9 sometimes proves VERY VERY picky when it comes to it's error
        '  handling.  The function we're using to test the cooperative level .. i.e., the
        '  function that the various examples say to use, sometimes defied logic by crashing
        '  out, refusing to return the result, but throwing a debug error.
        '  I tried placing this error in a Try/Catch block only to find that it didn't return 
        '  an exception.  Accordingly, I added the second lines of code to force that check.
        mobjDevice.TestCooperativeLevel()
      Catch ex As DeviceNotResetException
        'The device is ready to be reset, so continue on to the reset below.
      Catch ex As Exception
        'Either way, an exception is now called...
        Return False
      End Try
      Try
        ' A True result means the device is usable again, so the lost flag is cleared. The listed
        ' code returns False and keeps the lost flag set, so the caller must retry later.
        If mobjDevice.CheckCooperativeLevel(intResult) = True Then
          'The device is usable again without a reset, so just forcibly return
          'a result from the entire function.
          mblnDeviceLost = False
          Return True
        ElseIf intResult = &H88760868 Then
          '  Either way, if the coop level can't be returned, I'm just going to similarly
          '  return a false value.
          Return False
        End If
      Catch ex As Exception
        Return False
      End Try
      ' Reset reuses the saved present parameters. The windowed back buffer therefore sizes itself
      ' again from the control.
      Try
        '  Ok .. if we get down here, it's cool to reset the device.
        mobjDevice.Reset(New PresentParameters() {mobjPresent})
      Catch ex As Exception
        Return False
      End Try
      '  At this point, everything is reset.  We are no longer considered to have a lost
      '  device and everything is in working order.
      mblnDeviceLost = False
    End If
    ' Also reached when no reset was needed.
    Return True
  End Function

  Public Function BeginSceneHasBeenCalled() As Boolean
    Return mblnBeginScene
  End Function

  Public Function GraphicsHaveBeenInitilized() As Boolean
    Return mblnHasBeenInit
  End Function
End Module
