Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' This class contains low level, or main routines available for
''' working with graphics available within your applications.
''' </summary>
Public Module Graphics
	''' <summary>
	''' The NOTEXTURE entry is used to "clear" out any textures that you might
	''' want to apply on either meshes or just textures, or fonts and so on.  If you
	''' use this entry name when applying textures to said objects, then you are just
	''' specifying that you want to use no textures, but to use the last drawn color.
	''' </summary>
	Public Const NOTEXTURE As String = "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}"
	''' <summary>
	''' Default line width.  This can and should be changed to suit your particular
	''' needs when you use line in your application.
	''' </summary>
	Public Const DEFAULTLINEWIDTH As Single = 1
	''' <summary>
	''' Stores the default graphics state.  That is, this object directly represents
	''' what the starting state for your graphics device should be.  You can manipulate
	''' this state by accessing <see cref="StateBlock.Capture" /> or any of the other
	''' "set render states" methods.
	''' </summary>
	Private mobjDefaultState As StateBlock

       ''' <summary>
       ''' Contains all device objects used within this library.
       ''' </summary>
       ''' <remarks></remarks>
	Friend mobjDevices As New Dictionary(Of String, GraphicsDevice)
       ''' <summary>
       ''' When we call <see cref="DXTools.Graphics.BeginScene(System.String, System.String, System.Int32, System.Boolean, System.Boolean, System.String)" />
       ''' this will be set to the currently active rendering surface.  Do not access this variable directly.
       ''' </summary>
       ''' <remarks></remarks>
	Friend mstrRTSName As String = ""

	''' <summary>
	''' Color for all primitives to be named as such.  Includes: sprites, fonts, lines, etc.
	''' </summary>
	''' <remarks></remarks>
	Friend mobjDrawColor As Color = Color.White
	''' <summary>
	''' When you call <see cref="DXTools.Graphics.InitGraphics(System.String, System.Windows.Forms.Control, Microsoft.DirectX.Direct3D.Device, Microsoft.DirectX.Direct3D.PresentParameters)" /> 
	''' The variable strCurrentName hold the name of the DirectX device.  See the class definition at the top of the ".vb" file for details on what makes
	''' up a graphics device.
	''' </summary>
	Friend mstrCurrentDevice As String = String.Empty
	''' <summary>
	''' Contains all temporary surfaces that could have been created during our rendering surface (render to surface) process.  Because the RTS will
	''' draw to a surface directly off of the surface, we need to physically destroy that temp surface when we call <see cref="DXTools.Graphics.EndScene" />.
	''' </summary>
	''' <remarks></remarks>
	Friend mobjTempSurfaces As New ArrayList
       ''' <summary>
       ''' Retrieves the graphics device that is currently active.  Do not access directly.
       ''' </summary>
       ''' <returns></returns>
       ''' <remarks></remarks>
	Public Function GetCurrentDevice() As GraphicsDevice
		' Unlike GetCurrentGraphicsDevice, this returns Nothing without reporting an error, so
		' it can be used to probe for a device.
		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			Return Nothing
		End If

		Return mobjDevices.Item(mstrCurrentDevice)
	End Function
	''' <summary>
	''' This is empty when no device has been registered or after ShutdownAllGraphics, and it is
	''' not checked against the table.
	''' </summary>
	Public Function GetCurrentDeviceName() As String
		Return mstrCurrentDevice
	End Function

       ''' <summary>
       ''' When Multiple graphics devices have been created, you can use this method to
       ''' switch active devices on the fly.  This method can be fairly cpu intensive
       ''' so use it with care.
       ''' </summary>
       ''' <param name="Name">Name of the device you want to switch too.</param>
       ''' <returns>True if successfull, false otherwise.</returns>
       ''' <remarks>
       ''' <para>You can also manipulate this devices graphics state buffer by calling 
       ''' <see cref="DXTools.Graphics.RestoreDefaultGraphicsState" /> to restore the 
       ''' "default" graphics state to a particular device after switching to that device.</para>
       ''' </remarks>
	Public Function SetCurrentDevice(ByVal Name As String) As Boolean
		' This check is needed because Dictionary.ContainsKey throws ArgumentNullException on
		' a null key. Keeping mstrCurrentDevice non-null lets every other method pass it to
		' ContainsKey unchecked.
		If Name Is Nothing Then
			Return False
		End If

		If Not mobjDevices.ContainsKey(Name) Then
			Return False
		End If

		' Only the name changes; no render state, viewport or camera is applied to the new
		' device here.
		mstrCurrentDevice = Name
		Return True

	End Function

       ''' <summary>
       ''' Returns the current clear flags used when clearing the screen.
       ''' </summary>
       ''' <returns>Returns a member of clear flags enumeration.</returns>
       ''' <remarks></remarks>
	Public Function GetClearFlags() As ClearFlags

		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.GetClearFlags", "A device with that name has not been initilized yet!")
			' Return Nothing on an enum gives its zero value, so a missing device reads as no
			' clear flags at all.
			Return Nothing
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)
		Return objDevice.mintClearFlags


	End Function
       ''' <summary>
       ''' Setups the current flags that will be used when clearing the screen with 
       ''' the specified background color.
       ''' </summary>
       ''' <param name="Value">Flags to set.</param>
       ''' <returns>True if value was set, false otherwise.</returns>
       ''' <remarks>
       ''' <para>Use this to change the default configuration settings for your application.</para>
       ''' </remarks>
	Public Function SetClearFlags(ByVal Value As ClearFlags) As Boolean
		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.SetClearFlags", "A device with that name has not been initilized yet!")
			Return False
		End If

		mobjDevices.Item(mstrCurrentDevice).mintClearFlags = Value
		Return True

	End Function
       ''' <summary>
       ''' Returns the current Z depth value used when clearing the screen.
       ''' </summary>
       ''' <remarks></remarks>
	Public Function ReturnZDepthClear() As Single
		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.GetZDepthClear", "A device with that name has not been initilized yet!")
			' This returns 0 when no device exists, which is also a valid depth, so callers
			' cannot tell failure from a real value.
			Return Nothing
		End If

		Return mobjDevices.Item(mstrCurrentDevice).msngZDepth

	End Function
       ''' <summary>
       ''' Setps the current Z Depth value used when clearing the screen.
       ''' </summary>
       ''' <param name="Value">Valid values range between 0.0 and 1.0</param>
       ''' <returns>True if the value was set, false otherwise.</returns>
       ''' <remarks></remarks>
	Public Function SetZDepthClear(ByVal Value As Single) As Boolean
		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.SetZDepthClear", "A device with that name has not been initilized yet!")
			Return False
		End If

		mobjDevices.Item(mstrCurrentDevice).msngZDepth = Value
		Return True

	End Function
	''' <summary>
	''' Gets the current stencil buffer value.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function ReturnStencilClear() As Integer
           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetStencilClear", "A device with that name has not been initilized yet!")
               ' This returns 0 when no device exists, which is also a valid stencil value.
               Return Nothing
           End If

           Return mobjDevices.Item(mstrCurrentDevice).mintStencil

       End Function
	''' <summary>
	''' Sets the given stencel buffer value.
	''' </summary>
	''' <param name="Value">Stencil value.</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
       Public Function SetStencilClear(ByVal Value As Integer) As Boolean

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.SetStencilClear", "A device with that name has not been initilized yet!")
               Return False
           End If

           mobjDevices.Item(mstrCurrentDevice).mintStencil = Value
           Return True

       End Function
       ''' <summary>
       ''' Returns the currently active Direct3D device.
       ''' </summary>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Function ReturnD3DDevice(ByVal DeviceName As String) As Direct3D.Device
           ' The name is explicit here; passing Nothing throws from ContainsKey.
           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.ReturnD3DDevice", "A device with that name has not been initilized yet!")
               Return Nothing
           End If

           Return mobjDevices.Item(DeviceName).mobjDevice

       End Function
	''' <summary>
	''' Returns the current active graphics device.  Do not modify directly.
	''' </summary>
	''' <param name="DeviceName"></param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function ReturnGraphicsDevice(ByVal DeviceName As String) As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.ReturnGraphicsDevice", "A device with that name has not been initilized yet!")
               Return Nothing
           End If

           Return mobjDevices.Item(DeviceName)
       End Function
	''' <summary>
	''' Returns the current active graphics device.  Do not modify directly.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetCurrentD3DDevice() As Device
		Return ReturnD3DDevice(mstrCurrentDevice)
	End Function
	''' <summary>
	''' Returns the current active graphics device.  Do not modify directly.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function GetCurrentGraphicsDevice() As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetCurrentGraphicsDevice", "A device with that name has not been initilized yet!")
               Return Nothing
           End If

           Return mobjDevices.Item(mstrCurrentDevice)
       End Function
	''' <summary>
	''' Retrieve the current present parameters for our device.  You should not
	''' manipulate these values directly, but rather you should use GraphicsDevice.CreatePresentParameters
	''' method to create new present parameters.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function GetD3DPresentParameters() As PresentParameters
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetD3DPresentParameters", "A device with that name has not been initilized yet!")
               Return Nothing
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)
           ' The parameters are read from the live device, so after ResetGraphics they reflect
           ' what the device was reset with.
           Return objDevice.mobjDevice.PresentationParameters
       End Function

	''' <summary>
	''' This method will retrieve the current d3d sprite object.  A sprite object is used to render
	''' objects to the screen using 2dimentional coordinates (x,y) instead of 3d coordinates (x,y,z). The 
	''' parameters passed for the x and y coordinates are in actual screen size.  This makes it very easy 
	''' to position an object for the screen.
	''' </summary>
	''' <returns>Returns a valid Sprite object upon success, or Nothing on failure.</returns>
	''' <remarks></remarks>
	Public Function GetD3DSprite() As Direct3D.Sprite

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetD3DSprite", "A device with that name has not been initilized yet!")
               Return Nothing
           End If

           Return mobjDevices.Item(mstrCurrentDevice).mobjSprite
       End Function
	''' <summary>
	''' Returns the current direct 3d line drawing object that is used when you call
	''' Lines.DrawLine for the current graphics device.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function ReturnD3DLine() As Direct3D.Line

           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.ReturnD3DLine", "A device with that name has not been initilized yet!")
               Return Nothing
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)
           Return objDevice.mobjLine
       End Function

	''' <summary>
	''' Retrieves the current direct 3d line drawing object that is use when you call
	''' Lines.DrawLine for the current graphics device.
	''' </summary>
	''' <param name="L"></param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function GetD3DLine(ByRef L As Direct3D.Line) As Boolean

           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetD3DLine", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)
           ' L is assigned only on success; on failure it keeps the caller's value.
           L = objDevice.mobjLine
           Return True
       End Function
	''' <summary>
	''' Takes a valid color and sets the current draw color used for rendering all
	''' non-textured primitives.
	''' </summary>
	''' <param name="DrawColor">Specifies the drawing color to set.</param>
	''' <remarks></remarks>
       Public Sub SetDrawColor(ByVal DrawColor As Color)

           mobjDrawColor = DrawColor

       End Sub
	''' <summary>
	''' gets the current draw color based on what was set with <see cref="DXTools.Graphics.SetDrawColor" />.  By default, this is colors white.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function GetDrawColor() As Color

           Return mobjDrawColor

       End Function

       ''' <summary>
       ''' Set the current width of pixels to draw a thick line.  This line width
       ''' will then be used whenever you call Lines.DrawLine.
       ''' </summary>
       ''' <param name="Value">Value contains the width of pixels.</param>
       ''' <returns>True if the value was updated or set, false otherwise.</returns>
       ''' <remarks></remarks>
	Public Function SetLineWidth(ByVal Value As Single) As Boolean

           Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.SetLineWidth", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)

		' The line object only exists between DoInit and ShutdownGraphics. Uninitialised
		' devices fail here quietly, without SpecifyError.
		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		objDevice.mobjLine.Width = Value

		objDevice = Nothing
		Return True
	End Function
	''' <summary>
	''' Retrieves the current size of the line width that used.
	''' </summary>
	''' <param name="Value">Used to return the current line width.</param>
	''' <returns>True if value was retrieved, false otherwise.</returns>
	''' <remarks></remarks>
	Public Function GetLineWidth(ByRef Value As Single) As Boolean
		' On any False return, Value is left as the caller passed it.
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.GetLineWidth", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		Value = objDevice.mobjLine.Width

		objDevice = Nothing
		Return True
	End Function
       ''' <summary>
       ''' Specifies a pattern scale when drawing lines using Lines.DrawLine.
       ''' </summary>
       ''' <param name="Value">Pattern scale to set.</param>
       ''' <returns>True if successfull, false otherwise.</returns>
       ''' <remarks></remarks>
	Public Function SetLinePatternScale(ByVal Value As Single) As Boolean

		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.SetLinePatternScale", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		objDevice.mobjLine.PatternScale = Value

		objDevice = Nothing
		Return True
	End Function
	''' <summary>
	''' Retrieves the current line pattern scale.
	''' </summary>
	''' <param name="Value">Current scale value.</param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function GetLinePatternScale(ByRef Value As Single) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetLinePatternScale", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           Value = objDevice.mobjLine.PatternScale

           objDevice = Nothing
           Return True
       End Function
	''' <summary>
	''' Set's the line from to be used when drawing with Lines.DrawLine.
	''' </summary>
	''' <param name="Value"></param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function SetLinePattern(ByVal Value As Integer) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.SetLinePattern", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           objDevice.mobjLine.Pattern = Value

           objDevice = Nothing
           Return True
       End Function
	''' <summary>
	''' Obtains the current line drawing form that is used when drawing with Lines.DrawLine.
	''' </summary>
	''' <param name="Value"></param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function GetLinePattern(ByRef Value As Integer) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetLinePattern", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           Value = objDevice.mobjLine.Pattern

           objDevice = Nothing
           Return True
       End Function
       ''' <summary>
       ''' Calls <see cref="DXTools.Viewports.RemoveAllViewports" />, 
       ''' <see cref="DXTools.Textures.RemoveAllTextures" />, 
       ''' <see cref="DXTools.Surfaces.RemoveAllSurfaces" />, 
       ''' <see cref="DXTools.RenderToSurfaces.RemoveAllRenderToSurface" />, <see cref="DXTools.Sprites.RemoveAllSprites" />, 
       ''' and <see cref="DXTools.Meshes.RemoveAllMeshes" /> for ALL 
       ''' graphics devices and then calls <see cref="DXTools.Graphics.ShutdownGraphics(System.String, System.Boolean)" /> to release
       ''' the actual device(s).
       ''' </summary>
       ''' <param name="CallDispose">Tells the method whether or not to actually call Dispose on the device or not.  This is most useful
       ''' when you receive a device reset event and need to have some clean-up done.</param>
       ''' <returns></returns>
       ''' <remarks></remarks>
	Public Function ShutdownAllGraphics(Optional ByVal CallDispose As Boolean = True) As Boolean
		Dim lngCount As Integer
		Dim strNames() As String = Nothing

		' With CallDispose False nothing is released; the devices and their resources are only
		' dropped from the table.
		If CallDispose Then
			' The names are copied into an array first because ShutdownGraphics removes each
			' entry from mobjDevices. Removing from a Dictionary while enumerating its keys
			' throws.
			GetDeviceNames(strNames)

			' With no devices, GetDeviceNames yields an empty array and this loop does not
			' run.
			For lngCount = 0 To strNames.Length - 1
				Graphics.ShutdownGraphics(strNames(lngCount), CallDispose)
			Next
		End If

		' This is cleared here as well, because ShutdownGraphics only empties it when the last
		' device goes.
		mstrCurrentDevice = String.Empty
		mobjDevices.Clear()
		Return True
	End Function
       ''' <summary>
       ''' At program termination, Calls <see cref="DXTools.Viewports.RemoveAllViewports" />, <see cref="DXTools.Textures.RemoveAllTextures" />, 
       ''' <see cref="DXTools.Surfaces.RemoveAllSurfaces" />, <see cref="DXTools.RenderToSurfaces.RemoveAllRenderToSurface" />, 
       ''' <see cref="DXTools.Sprites.RemoveAllSprites" />, and <see cref="DXTools.Meshes.RemoveAllMeshes" /> and
       ''' releases all global variables initilized with InitGraphics.
       ''' </summary>
       ''' <param name="Name">Name of the device to shutdown.</param>
       ''' <param name="DisposeDevice">Tells the method whether to call Dispose on the device or not.  Defaults to True.</param>
       ''' <returns>True if all resources where released successfully.</returns>
       ''' <remarks></remarks>
	Public Function ShutdownGraphics(ByVal Name As String, Optional ByVal DisposeDevice As Boolean = True) As Boolean

		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(Name) Then
			SpecifyError("DXTools.Graphics.ShutdownGraphics", "No device with that name has been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(Name)

		Try

			' A registered but uninitialised device skips all releases and is still removed
			' from the table below.
			If Not objDevice.mblnHasBeenInit Then
				Exit Try
			End If

			' Dependent resources are released before the line, sprite and device they were
			' created on.
			Fonts.RemoveAllFonts(True)
			Meshes.RemoveAllMeshes(True)
			Textures.RemoveAllTextures(True)
			Surfaces.RemoveAllSurfaces(True)
			VertexBuffers.RemoveAllVertexBuffers(True)
			RenderToSurfaces.RemoveAllRenderToSurface(True)
			objDevice.mobjLine.Dispose()
			objDevice.mobjLine = Nothing
			objDevice.mobjSprite.Dispose()
			objDevice.mobjSprite = Nothing
			' This detaches the handler added in DoInit, so the Direct3D device stops calling
			' back into this GraphicsDevice.
			RemoveHandler objDevice.mobjDevice.DeviceResizing, AddressOf objDevice.MinimumSizeCheck

			' The shared default state block is disposed here even when other devices remain.
			' RestoreDefaultGraphicsState then returns False until another device is
			' initialised.
			If Not mobjDefaultState Is Nothing Then
				mobjDefaultState.Dispose()
			End If

			mobjDefaultState = Nothing

			' With DisposeDevice False the Direct3D device stays alive for whoever owns it,
			' but this library still drops its reference.
			If DisposeDevice Then
				objDevice.mobjDevice.Dispose()
			End If

			objDevice.mobjDevice = Nothing
			objDevice.mobjRenderTargetControl = Nothing


		Catch
			' There were no steps to take here...
		End Try

		' This is reached even when a release above threw, so the name is always removed and
		' can be reused by InitGraphics.
		objDevice.mblnHasBeenInit = False
		mobjDevices.Remove(Name)

		' Only when the last device goes is the current name reset; otherwise it keeps its
		' value.
		If mobjDevices.Count = 0 Then
			mstrCurrentDevice = String.Empty
		End If

		objDevice = Nothing
		Return True
	End Function
	''' <summary>
	''' Shutsdown the current graphics device.  Releases the device from memory should DisposeDevice be true.
	''' </summary>
	''' <param name="DisposeDevice">Tries to call Dispose() on the device itself.</param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function ShutdownGraphics(Optional ByVal DisposeDevice As Boolean = True) As Boolean
           Return ShutdownGraphics(mstrCurrentDevice, DisposeDevice)
       End Function
       ''' <summary>
       ''' Set's the current culling mode for rending.  This defines how to actually cull vertexes from being drawn.
       ''' </summary>
       ''' <param name="Value">One of the values from cull.</param>
       ''' <returns>True if successfull, false otherwise.</returns>
       ''' <remarks>
       ''' <para>Internally calls <see cref="Microsoft.DirectX.Direct3D.Device.RenderState" />.</para>
       ''' </remarks>
	Public Function SetCullMode(ByVal Value As Cull) As Boolean

		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.SetCullMode", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' This affects only the current device; other devices keep their own cull mode.
		objDevice.mobjDevice.RenderState.CullMode = Value

		objDevice = Nothing
		Return True
	End Function

       ''' <summary>
       ''' Sets the vertex format to use used when drawing the various primitives.
       ''' </summary>
       ''' <param name="Value">Vertex to set.</param>
       ''' <returns>True if successful, false otherwise.</returns>
       ''' <remarks></remarks>
	Public Function SetVertexFormat(ByVal Value As VertexFormats) As Boolean

		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.SetVertexFormat", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' The format stays in force on this device for later draws until it is set again.
		objDevice.mobjDevice.VertexFormat = Value

		objDevice = Nothing
		Return True
	End Function
       ''' <summary>
       ''' Retrieves the current culling mode for rending.
       ''' </summary>
       ''' <param name="Value">Contains the current vertex format mode.</param>
       ''' <returns>True if successful, false otherwise.</returns>
       ''' <remarks>
       ''' <para>Internally calls <see cref="Microsoft.DirectX.Direct3D.Device.RenderState" />.</para>
       ''' </remarks>
	Public Function GetCullMode(ByRef Value As Cull) As Boolean

		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.GetCullMode", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		Value = objDevice.mobjDevice.RenderState.CullMode

		objDevice = Nothing
		Return True
	End Function
       ''' <summary>
       ''' Restricts all drawing operations to the current specified "scissor" rectangle.  This allows you to,
       ''' for example create a graveyard inside your games.
       ''' </summary>
       ''' <param name="Value">Target receptical.</param>
       ''' <returns>True if successfull, false otherwise.</returns>
       ''' <remarks></remarks>
       Public Function GetScissorRectangle(ByRef Value As Rectangle) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetScissorRectangle", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           Value = objDevice.mobjDevice.ScissorRectangle

           objDevice = Nothing
           Return True
       End Function
	''' <summary>
	''' Sets the current fill mode (solid, line, point) used when rendering any of the primitives.
	''' </summary>
	''' <param name="Value">Fill mode.</param>
	''' <returns>True if value was set, false otherwise.</returns>
	''' <remarks></remarks>
       Public Function SetFillMode(ByVal Value As FillMode) As Boolean

           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.SetFillMode", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           objDevice.mobjDevice.RenderState.FillMode = Value

           objDevice = Nothing
           Return True
       End Function
	''' <summary>
	''' Specifies a scissor rectangle for being able to limit the range of all drawing operations.
	''' </summary>
	''' <param name="Value">Rectangle.</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
       Public Function SetScissorRectangle(ByVal Value As Rectangle) As Boolean
           Return SetScissorRectangle(mstrCurrentDevice, Value)
       End Function
	''' <summary>
	''' Specifies a scissor rectangle for being able to limit the range of all drawing operations for a specified device.
	''' </summary>
	''' <param name="Name">Name of device.</param>
	''' <param name="Value">Rectangle to use.</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
	Public Function SetScissorRectangle(ByVal Name As String, ByVal Value As Rectangle) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(Name) Then
               SpecifyError("DXTools.Graphics.SetScissorRectangle", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(Name)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           ' The rectangle applies to the named device only; other devices keep their own.
           objDevice.mobjDevice.ScissorRectangle = Value

           objDevice = Nothing
           Return True
       End Function

       ''' <summary>
       ''' Specifies the scissor rectangle as a RectangleF which needs the values converted to Rectangle values.
       ''' </summary>
       ''' <param name="Name">Name of the device.</param>
       ''' <param name="Value">Value to set as RectangleF version.</param>
       ''' <returns></returns>
       ''' <remarks></remarks>
	Public Function SetScissorRectangle(ByVal Name As String, ByVal Value As RectangleF) As Boolean
           Dim objDevice As GraphicsDevice
           Dim recValue As Rectangle

           If Not mobjDevices.ContainsKey(Name) Then
               SpecifyError("DXTools.Graphics.SetScissorRectangle", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(Name)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           ' CInt rounds to nearest with halves to even, so 10.5 becomes 10, 11.5 becomes 12, and
           ' a width of 99.6 becomes 100. Left 10.4 and Width 10.4 give 10 and 10, so Right ends
           ' at 20 rather than 20.8.
           recValue = New Rectangle(CInt(Value.Left), CInt(Value.Top), CInt(Value.Width), CInt(Value.Height))

           ' Only the rectangle is set. Nothing in this module turns on the scissor test render
           ' state, and without it the rectangle does not clip.
           objDevice.mobjDevice.ScissorRectangle = recValue

           objDevice = Nothing
           Return True

       End Function
	''' <summary>
	''' Sets the scissor rectangle.
	''' </summary>
	''' <param name="Value"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function SetScissorRectangle(ByVal Value As RectangleF) As Boolean
           Return SetScissorRectangle(mstrCurrentDevice, Value)
       End Function
	''' <summary>
	''' Enables/disables the z buffer.
	''' </summary>
	''' <param name="Value">True to enable, false to disable.</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
       Public Function EnableZBuffer(ByVal Value As Boolean) As Boolean
           Return EnableZBuffer(mstrCurrentDevice, Value)
       End Function
	''' <summary>
	''' Enables/disables the Z Buffer.
	''' </summary>
	''' <param name="Name">Name of device</param>
	''' <param name="Value">Value to set.</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
       Public Function EnableZBuffer(ByVal Name As String, ByVal Value As Boolean) As Boolean

           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(Name) Then
               SpecifyError("DXTools.Graphics.EnablezBuffer", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(Name)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           ' Turning the z buffer off does not stop ClearScene clearing it, since the clear flags
           ' keep ZBuffer unless changed with SetClearFlags.
           objDevice.mobjDevice.RenderState.ZBufferEnable = Value

           objDevice = Nothing
           Return True
       End Function
	''' <summary>
	''' Checks for the Z Buffer.
	''' </summary>
	''' <param name="Value">True means it's enabled, false means it's disabled.</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
       Public Function IsZBufferEnabled(ByRef Value As Boolean) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.IsZBufferEnabled", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           Value = objDevice.mobjDevice.RenderState.ZBufferEnable

           objDevice = Nothing
           Return True
       End Function
	''' <summary>
	''' Returns the current fill mode.
	''' </summary>
	''' <param name="Value">Value to return the fillmode within.</param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function GetFillMode(ByRef Value As FillMode) As Boolean

           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
               SpecifyError("DXTools.Graphics.GetFillMode", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(mstrCurrentDevice)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           Value = objDevice.mobjDevice.RenderState.FillMode

           objDevice = Nothing
           Return True
       End Function
	''' <summary>
	''' Returns the current fill mode.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ReturnFillMode() As FillMode
		Return ReturnFillMode(mstrCurrentDevice)
	End Function
	''' <summary>
	''' Returns the fill mode of the given device.
	''' </summary>
	''' <param name="Name"></param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function ReturnFillMode(ByVal Name As String) As FillMode

           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(Name) Then
               SpecifyError("DXTools.Graphics.ReturnFillMode", "A device with that name has not been initilized yet!")
               Return Nothing
           End If

           objDevice = mobjDevices.Item(Name)

           If Not objDevice.mblnHasBeenInit Then
               Return Nothing
           End If

           Return objDevice.mobjDevice.RenderState.FillMode
       End Function

	''' <summary>
	''' Returns the current cull mode.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ReturnCullMode() As Cull
		Return ReturnCullMode(mstrCurrentDevice)
	End Function
       ''' <summary>
       ''' Returns the current cull mode.
       ''' </summary>
       ''' <param name="Name">Name of the device.</param>
       ''' <returns>Returns a valid cull mode or Nothing on failue.</returns>
       ''' <remarks></remarks>
	Public Function ReturnCullMode(ByVal Name As String) As Cull

           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(Name) Then
               SpecifyError("DXTools.Graphics.ReturnCullMode", "A device with that name has not been initilized yet!")
               Return Nothing
           End If

           objDevice = mobjDevices.Item(Name)

           If Not objDevice.mblnHasBeenInit Then
               Return Nothing
           End If

           Return objDevice.mobjDevice.RenderState.CullMode
       End Function
       ''' <summary>
       ''' Restores the original default graphics state.
       ''' </summary>
       ''' <returns>True if default was restored, false otherwise.</returns>
       ''' <remarks></remarks>
	Public Function RestoreDefaultGraphicsState() As Boolean
		Try

			' This throws, and so returns False, when no device has been initialised or the
			' last one was shut down, because the block is then Nothing.
			mobjDefaultState.Apply()

		Catch OBJex As Exception
			Return False
		End Try

		Return True
	End Function
	''' <summary>
	''' This wraps a Direct3D device created elsewhere. Present is only checked for Nothing; the
	''' device keeps whatever parameters it was created with.
	''' </summary>
	Public Function InitGraphics(ByVal Name As String, ByVal Target As Control, ByVal Device As Device, ByVal Present As PresentParameters) As Boolean


		Dim objDevice As GraphicsDevice
		Dim objNewDevice As GraphicsDevice

		' Names must be unique; a duplicate is refused before anything is touched.
		If mobjDevices.ContainsKey(Name) Then
			SpecifyError("DXTools.Graphics.InitGraphics", "A device with that name already exists!")
			Return False
		End If

		objNewDevice = New GraphicsDevice

		With objNewDevice
			If .mblnHasBeenInit Then
				Return False
			End If

			If Target Is Nothing Then
				Return False
			End If

			If Device Is Nothing Then
				Return False
			End If

			If Present Is Nothing Then
				Return False
			End If

			.mobjDevice = Device
			.mobjRenderTargetControl = Target
		End With

		objDevice = objNewDevice
		objDevice.mstrName = Name

		' DoInit attaches the resize handler and creates the line and sprite on the supplied
		' device, so that device must already be usable.
		DoInit(objDevice)

		' The first device registered becomes current; later ones must be selected with
		' SetCurrentDevice.
		If mstrCurrentDevice.Trim = "" Then
			mstrCurrentDevice = Name
		End If

		' The device is added only after DoInit returns, so an exception there leaves nothing
		' registered.
		mobjDevices.Add(Name, objDevice)
		Return True
	End Function

	''' <summary>
	''' The InitGraphics need to be called just before you call any graphics output functions
	''' within your program.  This method will initilize Direct3D and setup a simple default 
	''' environment for you (640x480)
	''' </summary>
	''' <param name="Name">Name of the device to create.  This name will need to be unique for each and every
	''' instance.</param>
	''' <param name="Target">Specifies the handle for the object that all graphics functions will ultimatly 
	''' be drawn to.  This is typically a picture box control (From System.Windows.Forms namespace) or you
	''' can also use a form object if so desired.  If you don't specify a target, then DirectX will
	''' by default draw to the form itself (the full extent of the form) without any border or title bars.  This
	''' can be useful if you want to display your game in fullscreen or windowed mode, but don't want to use a
	''' special fullscreen mode.
	''' </param>
	''' <param name="Windowed">True if you want to initilize windowed mode for your application, false otherwise</param>
	''' <param name="Width">Width of surface to create.  This is the same as the backbuffer for your device.  If you are
	''' using this an initilizing a windowed application, it is ignored.</param>
	''' <param name="Height">Same as width.. except with the height.  ignored if windowed.</param>
	''' <param name="Format">Unless defined in another way, the default format (32bits) of your adapter
	''' will be the back buffer format.  This parameter allows you to change that.</param>
	''' <param name="Depth">Depth stencil format.</param>
	''' <param name="Adapter">Default to -1, which uses Manager.Adapters(Orindal.Default).  It is safe to change this to
	''' something else however based on what you retrieve from calling Manager.Adapters return default properties.</param>
	''' <param name="Software">Default to false which uses hardware rendering, else set to true to use a reference device.  
	''' Be careful here.  Most of the code I've written, and samples do NOT support a software rendering device.  Make sure
	''' you change this if and only if you have done your homework with regards to rendering environments.</param>
	''' <returns>On success, true is returned, else false.</returns>
	''' <remarks></remarks>
	''' <include file="CustomComments.xml" path="/XmlDocs/Example[@Name='Example1']/*"/>
	Public Function InitGraphics(ByVal Name As String, ByVal Target As Control, _
							ByVal Windowed As Boolean, _
	   Optional ByVal Width As Integer = 640, _
	   Optional ByVal Height As Integer = 480, _
	   Optional ByVal Format As Format = Format.X8R8G8B8, _
	   Optional ByVal Depth As DepthFormat = DepthFormat.D16, _
	   Optional ByVal Adapter As Integer = -1, _
	   Optional ByVal Software As Boolean = False) As Boolean

		Dim objDevice As GraphicsDevice
		Dim objNewDevice As GraphicsDevice
		Dim objDevCaps As DeviceCaps
		Dim CreateFlags As CreateFlags
		Dim DeviceType As DeviceType
		Dim pps As PresentParameters
		Dim objCapabilities As Caps

		' Make sure the name is unique...
		If mobjDevices.ContainsKey(Name) Then
			' A duplicate name is refused before any Direct3D device is created.
			SpecifyError("DXTools.Graphics.InitGraphics", "A device with that name already exists!")
			Return False
		End If

		objNewDevice = New GraphicsDevice

		With objNewDevice
			' Make sure we aren't trying to initilize the same
			' object twice
			If .mblnHasBeenInit Then
				Return False
			End If

			If Target Is Nothing Then
				Return False
			End If

			pps = New PresentParameters
			pps.Windowed = Windowed
			pps.AutoDepthStencilFormat = Depth
			pps.EnableAutoDepthStencil = True
			' This keeps the device single-threaded, so all calls into it must come from one
			' thread.
			pps.ForceNoMultiThreadedFlag = True
			' With Discard, the back buffer contents are undefined after each Present, so
			' every frame must be fully redrawn.
			pps.SwapEffect = SwapEffect.Discard
			' Immediate presentation does not wait for the vertical retrace. Frames can tear,
			' but Present never blocks on the refresh rate.
			pps.PresentationInterval = PresentInterval.Immediate

			' Setup windowed mode only if we do want it
			If Windowed = False Then
				' In windowed mode width, height and format stay unset, so the Width, Height
				' and Format arguments are ignored and the back buffer follows the target
				' control.
				pps.BackBufferWidth = Width
				pps.BackBufferHeight = Height
				pps.BackBufferFormat = Format
			End If

			.Presentparameters = pps
			' Software vertex processing is the fallback. It is replaced below only when the
			' adapter reports hardware transform and lighting.
			CreateFlags = CreateFlags.SoftwareVertexProcessing
			DeviceType = Direct3D.DeviceType.Hardware

			' Change only if instructed
			If Software Then
				DeviceType = Direct3D.DeviceType.Reference
			End If

			' A negative Adapter means the default adapter. Caps are read for the same device
			' type that will be created, so the vertex processing choice matches it.
			If Adapter < 0 Then
				objCapabilities = Manager.GetDeviceCaps(Manager.Adapters.Default.Adapter, DeviceType)
			Else
				objCapabilities = Manager.GetDeviceCaps(Adapter, DeviceType)
			End If

			objDevCaps = objCapabilities.DeviceCaps

			If objDevCaps.SupportsHardwareTransformAndLight Then
				CreateFlags = CreateFlags.HardwareVertexProcessing
			End If

			If Not .mobjDevice Is Nothing Then
				.mobjDevice.Dispose()
			End If

			.mobjDevice = Nothing

			' Attempt to recreate a device default
			' of hardware usage...
			Try
				If Adapter < 0 Then
					' For the default adapter the device is created on
					' objCapabilities.MasterAdapterOrdinal.
					.mobjDevice = New Device(objCapabilities.MasterAdapterOrdinal, _
								   DeviceType, _
								   Target, _
								   CreateFlags, _
								   pps)
				Else
					.mobjDevice = New Device(Adapter, _
								   DeviceType, _
								   Target, _
								   CreateFlags, _
								   pps)
				End If


			Catch ex As Exception
				' Any creation failure returns False with nothing registered and without
				' SpecifyError.
				Return False
			End Try

			.mobjRenderTargetControl = Target
		End With

		objDevice = objNewDevice
		objDevice.mstrName = Name

		' As in the other overload, DoInit runs before the device is added to the table.
		DoInit(objDevice)

		If mstrCurrentDevice.Trim = "" Then
			mstrCurrentDevice = Name
		End If

		mobjDevices.Add(Name, objDevice)
		Return True
	End Function
	''' <summary>
	''' Returns true if a requested depth format is OK for the requested adapter and back buffer format.
	''' </summary>
	''' <param name="depthFmt"></param>
	''' <param name="adapterFmt"></param>
	''' <param name="backbufferFmt"></param>
	''' <param name="result"></param>
	''' <returns></returns>
	''' <remarks></remarks>
       Public Function IsDepthFormatOK( _
         ByVal depthFmt As Direct3D.DepthFormat, _
         ByVal adapterFmt As Direct3D.Format, _
         ByVal backbufferFmt As Direct3D.Format, _
         ByRef result As Integer, _
	  Optional ByVal Adapter As Integer = 0) As Boolean

           Dim aInfo As Direct3D.AdapterInformation

           ' Valid ordinals run from 0 to Adapters.Count − 1; with two adapters, 0 and 1 pass and
           ' 2 is refused.
           If Adapter < 0 Or Adapter > Manager.Adapters.Count - 1 Then
               SpecifyError("DXTools.Graphics.IsDepthFormatOK", "Adapter value out of range.")
               Return False
           End If

           aInfo = Manager.Adapters(Adapter)

           ' Verify that the depth format exists
           If Manager.CheckDeviceFormat( _
             aInfo.Adapter, _
             DeviceType.Hardware, _
             adapterFmt, _
             Usage.DepthStencil, _
             ResourceType.Surface, _
             depthFmt, _
             result) = True Then
               ' Verify that the depth format is compatible
               If Manager.CheckDepthStencilMatch( _
                 aInfo.Adapter, _
                 DeviceType.Hardware, _
                 adapterFmt, _
                 backbufferFmt, _
                 depthFmt, _
                 result) = True Then
                   ' Both checks must pass: the first asks whether the format can be a
                   ' depth-stencil surface on this adapter at all, the second whether it can pair
                   ' with this back buffer format. Both use DeviceType.Hardware, and result holds
                   ' the code from the last check that ran.
                   Return True
               End If
           End If
           Return False
       End Function

	Private Sub DoInit(ByVal GFX As GraphicsDevice)

           ' ShutdownGraphics removes this handler again. Running DoInit twice on one object
           ' would attach it twice.
           AddHandler GFX.mobjDevice.DeviceResizing, AddressOf GFX.MinimumSizeCheck
           ' There is one default state block for the whole module, not one per device. Each
           ' DoInit replaces it with a capture of the device being initialised, so
           ' RestoreDefaultGraphicsState always applies to the most recently initialised device.
           mobjDefaultState = New StateBlock(GFX.mobjDevice, StateBlockType.All)
           ' The capture happens before the render states further down are set. Restoring it
           ' brings back the device's states as they were at creation, not the culling and
           ' blending chosen below.
           mobjDefaultState.Capture()

		Dim objViewport As Viewport
		Dim Device As Device

		If Not GFX.mobjLine Is Nothing Then
			GFX.mobjLine.Dispose()
		End If

		GFX.mobjLine = Nothing
		' The line and sprite are bound to this device and are disposed in ShutdownGraphics
		' before the device itself.
		GFX.mobjLine = New Direct3D.Line(GFX.mobjDevice)

		If Not GFX.mobjSprite Is Nothing Then
			GFX.mobjSprite.Dispose()
		End If

		GFX.mobjSprite = Nothing
		GFX.mobjSprite = New Sprite(GFX.mobjDevice)

		' Default clear flags are the target and the z buffer
		GFX.mintClearFlags = ClearFlags.Target Or ClearFlags.ZBuffer


		' The draw colour is module-wide, so initialising a second device resets it to white
		' for the first device as well.
		mobjDrawColor = Color.White

		' Setup default viewport for this device
           If Not Viewports.mobjViewports.ContainsKey("{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}") Then
               ' The default viewport is shared by every device and is added only once. Its
               ' viewport rectangle comes from the first device initialised, and later devices
               ' reuse it.
               objViewport = New Viewport
               objViewport.BackgroundColor = Color.Black
               objViewport.Viewport = GFX.mobjDevice.Viewport
               objViewport.mstrName = "{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}"
               Viewports.mobjViewports.Add("{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}", objViewport)
           End If

           ' Every initialisation makes the default viewport current again, replacing any
           ' viewport a caller had selected.
           Viewports.mstrCurrentViewport = "{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}"


		Device = GFX.mobjDevice

		With Device
			.RenderState.ZBufferEnable = True
			' Counter-clockwise culling drops triangles whose vertices appear
			' counter-clockwise on screen, so geometry must be wound clockwise to be seen.
			.RenderState.CullMode = Cull.CounterClockwise
			.RenderState.FillMode = FillMode.Solid
			' This is source-over blending: result = src × srcAlpha + dest × (1 − srcAlpha).
			' With srcAlpha 0.25, a source channel of 200 over a destination of 40 gives 200 ×
			' 0.25 + 40 × 0.75 = 80.
			.RenderState.AlphaBlendEnable = True
			.RenderState.SourceBlend = Blend.SourceAlpha
			.RenderState.DestinationBlend = Blend.InvSourceAlpha
		End With

		' The flags are set last, so a device only counts as initialised once its line, sprite
		' and render states exist. All scene flags start cleared.
		GFX.mblnHasBeenInit = True
		GFX.mblnDeviceLost = False
		GFX.mblnBeginScene = False
		GFX.mblnBeginSprites = False

	End Sub
	''' <summary>
	''' Returns the total number of graphics devices that have been created
	''' with this library.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetNumberOfDevices() As Integer
		Return mobjDevices.Count
	End Function
	''' <summary>
	''' Returns a list of all available devices by string name.
	''' </summary>
	''' <param name="Names"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetDeviceNames(ByRef Names() As String) As Boolean
           Names = Nothing
		' With Count 0 this is ReDim Names(-1), which gives a zero-length array rather than
		' Nothing.
		ReDim Names(mobjDevices.Count - 1)
		' The order follows the dictionary's key enumeration, not necessarily the order in
		' which devices were created.
		mobjDevices.Keys.CopyTo(Names, 0)
		Return True
	End Function
	''' <summary>
	''' Sets the source alpha value to use when using alpha blending.
	''' </summary>
	''' <param name="Value">Blending option</param>
	''' <returns>True is set, False otherwise.</returns>
	''' <remarks>		 
	''' <para>For example to setup alpha blending with the source image or color being "transparent," you would specify
	''' <code>Blend.SourceAlpha</code></para>
	''' </remarks>
	Public Function SetAlphaSourceBlend(ByVal Value As Blend) As Boolean
           Return SetAlphaSourceBlend(mstrCurrentDevice, Value)
       End Function
	''' <summary>
	'''Sets the source alpha value to use when using alpha blending for a specific graphics device.
	''' </summary>
	''' <param name="DeviceName">Name of the specific device</param>
	''' <param name="Value">Blending option</param>
	''' <returns>True is set, False otherwise.</returns>
	''' <para>For example to setup alpha blending with the source image or color being "transparent," you would specify
	''' <code>Blend.SourceAlpha</code></para>
	''' <remarks></remarks>
	Public Function SetAlphaSourceBlend(ByVal DeviceName As String, ByVal Value As Blend) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.SetAlphaSourceBlend", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' AlphaSourceBlend is the separate alpha-channel factor, a different state from the
		' SourceBlend set in DoInit.
		objDevice.mobjDevice.RenderState.AlphaSourceBlend = Value

		objDevice = Nothing
		Return True
	End Function
	''' <summary>
	''' Gets the current source alpha blending option
	''' </summary>
	''' <param name="Value"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetAlphaSourceBlend(ByRef Value As Blend) As Boolean
           Return GetAlphaSourceBlend(mstrCurrentDevice, Value)
       End Function
	''' <summary>
	'''Gets the current source alpha blending option for a specific device
	''' </summary>
	''' <param name="DeviceName">Name of the specific device</param>
	''' <param name="Value"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetAlphaSourceBlend(ByVal DeviceName As String, ByRef Value As Blend) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.GetAlphaSourceBlend", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		Value = objDevice.mobjDevice.RenderState.AlphaSourceBlend

		objDevice = Nothing
		Return True
	End Function
	''' <summary>
	''' Sets the destination alpha blending option to use when using alpha blending
	''' </summary>
	''' <param name="Value">Value</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function SetAlphaDestinationBlend(ByVal Value As Blend) As Boolean
           Return SetAlphaDestinationBlend(mstrCurrentDevice, Value)
       End Function
	''' <summary>
	''' Sets the source alpha blending option to use when using alpha blending on a specific device
	''' </summary>
	''' <param name="DeviceName">Name of the specific device</param>
	''' <param name="Value">Value</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function SetAlphaDestinationBlend(ByVal DeviceName As String, ByVal Value As Blend) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.SetAlphaDestinationBlend", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' AlphaDestinationBlend is the separate alpha-channel factor, a different state from
		' the DestinationBlend set in DoInit.
		objDevice.mobjDevice.RenderState.AlphaDestinationBlend = Value

		objDevice = Nothing
		Return True
	End Function
	''' <summary>
	''' Gets the alpha destination blending option
	''' </summary>
	''' <param name="Value">Value</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetAlphaDestinationBlend(ByRef Value As Blend) As Boolean
           Return GetAlphaDestinationBlend(mstrCurrentDevice, Value)
       End Function
	''' <summary>
	''' Gets the current source alpha blending option for a specific device
	''' </summary>
	''' <param name="DeviceName">Name of the specific device</param>
	''' <param name="Value">Value</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetAlphaDestinationBlend(ByVal DeviceName As String, ByRef Value As Blend) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.GetAlphaDestinationBlend", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		Value = objDevice.mobjDevice.RenderState.AlphaDestinationBlend

		objDevice = Nothing
		Return True
	End Function
	''' <summary>
	''' Enables alpha blending
	''' </summary>
	''' <param name="Value">True enables alpha blending and false disables alpha blending.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function EnableAlphaBlending(ByVal Value As Boolean) As Boolean
           Return EnableAlphaBlending(mstrCurrentDevice, Value)
       End Function
	''' <summary>
	''' Enables alpha blending for a specific device
	''' </summary>
	''' <param name="DeviceName">Name of the specific device</param>
	''' <param name="Value">True enables alpha blending and false disables alpha blending.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function EnableAlphaBlending(ByVal DeviceName As String, ByVal Value As Boolean) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.EnableAlphaBlending", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' This is the same AlphaBlendEnable state that DoInit turns on for every new device.
		objDevice.mobjDevice.RenderState.AlphaBlendEnable = Value

		objDevice = Nothing
		Return True
	End Function

	''' <summary>
	''' Checks to see if the current graphics device has alpha blending enabled
	''' </summary>
	''' <returns>True if it's enabled. False for everything else or if an error occured.</returns>
	''' <remarks></remarks>
	Public Function IsAlphaBlendingEnabled() As Boolean
           Return IsAlphaBlendingEnabled(mstrCurrentDevice)
       End Function
	''' <summary>
	''' Checks to see if a device has alpha blending enabled
	''' </summary>
	''' <param name="DeviceName">Name of the specific device</param>
	''' <returns>True if it's enabled. False for everything else or if an error occured.</returns>
	''' <remarks></remarks>
	Public Function IsAlphaBlendingEnabled(ByVal DeviceName As String) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.IsAlphaBlendingEnabled", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		Return objDevice.mobjDevice.RenderState.AlphaBlendEnable
	End Function
       ''' <summary>
       ''' Clears all texturing stages that could possibly still have
       ''' undisposed textures active in the textures slots (if SetTexture was overridden).
       ''' </summary>
       ''' <returns>True if successful, false otherwise.</returns>
       ''' <remarks></remarks>
	Public Function ClearTextures() As Boolean
		Dim lngCount As Integer

		Try
			' With no current device, GetCurrentD3DDevice returns Nothing and the first member
			' access throws, which is turned into False.
			With GetCurrentD3DDevice()
				' Stages 0 to MaxSimultaneousTextures − 1 are unbound; with a limit of 8 that
				' is stages 0 to 7.
				For lngCount = 0 To .DeviceCaps.MaxSimultaneousTextures - 1
					.SetTexture(lngCount, Nothing)
				Next
			End With
		Catch

			Return False
		End Try

		Return True
	End Function
	''' <summary>
	''' Clears all texturing stages that could possibly still have undisposed vertex buffers active in the vertex buffers.
	''' </summary>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
	Public Function ClearVertexBuffers() As Boolean
		Dim lngCount As Integer

		Try
			With GetCurrentD3DDevice()
				' Streams 0 to MaxStreams − 1 are unbound. The zero offset is needed by the
				' call but has no effect with a Nothing buffer.
				For lngCount = 0 To .DeviceCaps.MaxStreams - 1
					.SetStreamSource(lngCount, Nothing, 0)
				Next
			End With
		Catch

			Return False
		End Try

		Return True
	End Function
	''' <summary>
	''' Clears out the index buffer just in case certain index buffers were bound.
	''' </summary>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
	Public Function ClearIndexBuffer() As Boolean
           Try
               ' With no current device, this throws on the Nothing reference and returns False.
               GetCurrentD3DDevice.Indices = Nothing
           Catch

               Return False
           End Try

           Return True
       End Function

	''' <summary>
	''' Calls device.Clear using the current device's default values.
	''' </summary>
	''' <returns></returns>
	''' Current device is used.
	''' <remarks></remarks>
	Public Function ClearScene() As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.ClearScene", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' This fails without an error when the current viewport name is not registered.
		If Not Viewports.mobjViewports.ContainsKey(Viewports.mstrCurrentViewport) Then
			Return False
		End If

		' The clear uses the per-device depth and stencil set with SetZDepthClear and
		' SetStencilClear, and the colour of the current viewport.
		objDevice.mobjDevice.Clear(objDevice.mintClearFlags, Viewports.mobjViewports(Viewports.mstrCurrentViewport).BackgroundColor, objDevice.msngZDepth, objDevice.mintStencil)
		Return True
	End Function
	''' <summary>
	''' Calls device.Clear using the current values.
	''' </summary>
	''' <param name="ZDepth">Value should be a value between 0.0 and 1.0</param>
	''' <param name="Stencil">Defines the clear value to store in the stencil buffer.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ClearScene(ByVal ZDepth As Single, ByVal Stencil As Integer) As Boolean
		Return ClearScene(mstrCurrentDevice, Viewports.mstrCurrentViewport, ZDepth, Stencil)
	End Function
	''' <summary>
	''' Calls device.Clear using the current default color values.
	''' </summary>
	''' <param name="DeviceName">The current device.</param>
	''' <param name="ZDepth">Value should be a value between 0.0 and 1.0</param>
	''' <param name="Stencil">Defines the clear value to store in the stencil buffer.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ClearScene(ByVal DeviceName As String, Optional ByVal ZDepth As Single = 1, Optional ByVal Stencil As Integer = 0) As Boolean
		Return ClearScene(DeviceName, Viewports.mstrCurrentViewport, ZDepth, Stencil)
	End Function

	''' <summary>
	''' Calls device.Clear using the current default color values.
	''' </summary>
	''' <param name="DeviceName">The current device.</param>
	''' <param name="Viewport">The Viewport name.</param>
	''' <param name="ZDepth">Value should be a value between 0.0 and 1.0</param>
	''' <param name="Stencil">Defines the clear value to store in the stencil buffer.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ClearScene(ByVal DeviceName As String, ByVal Viewport As String, Optional ByVal ZDepth As Single = 1, Optional ByVal Stencil As Integer = 0) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.ClearScene", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		If Not Viewports.mobjViewports.ContainsKey(Viewport) Then
			Return False
		End If

		' The depth and stencil passed in override the per-device stored values for this one
		' clear only.
		objDevice.mobjDevice.Clear(objDevice.mintClearFlags, Viewports.mobjViewports(Viewport).BackgroundColor, ZDepth, Stencil)
		Return True
	End Function
       ''' <summary>
       ''' Calls device.Clear using the specified values.
       ''' </summary>
       ''' <param name="ClearColor"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
	Public Function ClearScene(ByVal ClearColor As Color) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
			SpecifyError("DXTools.Graphics.ClearScene", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(mstrCurrentDevice)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' Unlike the overloads that take a name, this one does not require the current
		' viewport to exist.
		objDevice.mobjDevice.Clear(objDevice.mintClearFlags, ClearColor, objDevice.msngZDepth, objDevice.mintStencil)
		Return True
	End Function
	''' <summary>
	''' Calls device.Clear using the specified values.
	''' </summary>
	''' <param name="ClearColor"></param>
	''' <param name="ZDepth">Value should be a value between 0.0 and 1.0</param>
	''' <returns></returns>
	''' <remarks></remarks>
	''' <param name="Stencil">Defines the clear value to store in the stencil buffer.</param>
	Public Function ClearScene(ByVal ClearColor As Color, ByVal ZDepth As Single, ByVal Stencil As Integer) As Boolean
		Return ClearScene(mstrCurrentDevice, Viewports.mstrCurrentViewport, ClearColor, ZDepth, Stencil)
	End Function
	''' <summary>
	''' Calls device.Clear using the specified values.
	''' </summary>
	''' <param name="DeviceName"></param>
	''' <param name="ClearColor"></param>
	''' <param name="ZDepth">Value should be a value between 0.0 and 1.0</param>
	''' <returns></returns>
	''' <remarks></remarks>
	''' <param name="Stencil">Defines the clear value to store in the stencil buffer.</param>
	Public Function ClearScene(ByVal DeviceName As String, ByVal ClearColor As Color, Optional ByVal ZDepth As Single = 1, Optional ByVal Stencil As Integer = 0) As Boolean
		Return ClearScene(DeviceName, Viewports.mstrCurrentViewport, ClearColor, ZDepth, Stencil)
	End Function
	''' <summary>
	''' Calls device.Clear using the specified values.
	''' </summary>
	''' <param name="DeviceName"></param>
	''' <param name="Viewport">The Viewport name.</param>
	''' <param name="ClearColor"></param>
	''' <param name="ZDepth">Value should be a value between 0.0 and 1.0</param>
	''' <returns></returns>
	''' <remarks></remarks>
	''' <param name="Stencil">Defines the clear value to store in the stencil buffer.</param>
	Public Function ClearScene(ByVal DeviceName As String, ByVal Viewport As String, ByVal ClearColor As Color, Optional ByVal ZDepth As Single = 1, Optional ByVal Stencil As Integer = 0) As Boolean
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.ClearScene", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' The viewport only has to exist; the colour passed in is used, not the viewport's
		' background.
		If Not Viewports.mobjViewports.ContainsKey(Viewport) Then
			Return False
		End If

		objDevice.mobjDevice.Clear(objDevice.mintClearFlags, ClearColor, ZDepth, Stencil)
		Return True
	End Function
	''' <summary>
	''' This method will begin a scene on a specific texture within a rendering to texture 
	''' context.  If the clear flag is true, then it will also clear the screen using the
	''' background color for the current Viewport.  The current scene name must be a valid
	''' texture name, with the exception of the "NOTEXTURE" name constant.
	''' </summary>
	''' <param name="RTSName">Specifies the object to use as the rendering to texture surface or RTS.</param>
	''' <param name="TextureName">Specify a texture that has been created as the rendering surface.  You must
	''' have actually set the render target for this texture or you will get errors.</param>
	''' <param name="Level">Specifies the mip level to use as the surface. Default is 0.</param>
	''' <param name="DoClear">Clears the surface with the background color. Default true.</param>
	''' <param name="ClearTextures">Set to true to clear the textures from the texture stage when calling BeginScene. Default false.</param>
	''' <param name="Viewport">Viewport to render with. Default is the current default Viewport "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}".</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <exception cref="System.ArgumentOutOfRangeException">Is thrown if the mip level is too great.</exception>
	''' <remarks></remarks>
	''' <include file="CustomComments.xml" path="/XmlDocs/Example[@Name='Example2']/*"/>
	Public Function BeginScene(ByVal RTSName As String, ByVal TextureName As String, Optional ByVal Level As Integer = 0, Optional ByVal DoClear As Boolean = True, Optional ByVal ClearTextures As Boolean = False, Optional ByVal Viewport As String = "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}") As Boolean
		Return BeginScene(mstrCurrentDevice, RTSName, TextureName, Level, DoClear, ClearTextures, Viewport)
	End Function
	''' <summary>
	''' This method will begin a scene on a specific texture within a rendering to texture 
	''' context.  If the clear flag is true, then it will also clear the screen using the
	''' background color for the current Viewport.  The current scene name must be a valid
	''' texture name, with the exception of the "NOTEXTURE" name constant.
	''' </summary>
	''' <param name="DeviceName">Work device.</param>
	''' <param name="RTSName">Specifies the object to use as the rendering to texture surface or RTS.</param>
	''' <param name="TextureName">Specify a texture that has been created as the rendering surface.  You must
	''' have actually set the render target for this texture or you will get errors.</param>
	''' <param name="Level">Specifies the mip level to use as the surface. Default is 0.</param>
	''' <param name="DoClear">Clears the surface with the background color. Default true.</param>
	''' <param name="ClearTextures">Set to true to clear the textures from the texture stage when calling BeginScene. Default false.</param>
	''' <param name="Viewport">Viewport to render with. Default is the current default Viewport "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}".</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <exception cref="System.ArgumentOutOfRangeException">Is thrown if the mip level is too great.</exception>
	''' <remarks></remarks>
	''' <include file="CustomComments.xml" path="/XmlDocs/Example[@Name='Example2']/*"/>
	Public Function BeginScene(ByVal DeviceName As String, ByVal RTSName As String, ByVal TextureName As String, Optional ByVal Level As Integer = 0, Optional ByVal DoClear As Boolean = True, Optional ByVal ClearTextures As Boolean = False, Optional ByVal Viewport As String = "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}") As Boolean
		Dim objRTS As RenderToSurface
		Dim objSurface As Surface
		Dim objTexture As Texture
		Dim objDevice As GraphicsDevice
		Dim objViewport As Viewport
		Dim desc As SurfaceDescription

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.BeginScene", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		' Check to see if we have already begun a regular
		' scene or if we can initilize a new RTS scene
		If objDevice.mblnBeginScene Or objDevice.mblnBeginSceneRTS Then
			' A device may hold only one open scene at a time, plain or render-to-surface. A
			' second BeginScene before EndScene returns False.
			Return False
		End If

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		' Invalid range value for level specified
		' Do I really need this check since it's going to
		' be done for me to some extent in the
		' GetSurfaceLevel call that's made?
		If Level < 0 Then
			Return False
		End If

		objRTS = RenderToSurfaces.ReturnRenderToSurface(RTSName)

		If objRTS Is Nothing Then
			SpecifyError("DXTools.Graphics.BeginScene", "RenderToSurface '" & RTSName & "' does not exist!")
			Return False
		End If

		objTexture = Textures.ReturnTexture(TextureName)

		If objTexture Is Nothing Then
			SpecifyError("DXTools.Graphics.BeginScene", "Texture '" & TextureName & "' does not exist or is not of the right type!")
			Return False
		End If

		' Get the surface
		objSurface = objTexture.GetSurfaceLevel(Level)
		' Only surfaces that get as far as the render-to-surface BeginScene are added to
		' mobjTempSurfaces for EndScene to dispose.
		desc = objSurface.Description

		' Make sure it's a render target...
		If (desc.Usage And Microsoft.DirectX.Direct3D.Usage.RenderTarget) = 0 Then
			' Usage is a bit field, so the test masks out the RenderTarget bit. A texture
			' created without it cannot be drawn into.
			SpecifyError("DXTools.Graphics.BeginScene", "Texture '" & TextureName & "' is not a RenderTarget!")
			Return False
		End If

		' The default argument is a sentinel meaning the current viewport, and any other name
		' must be registered. If the current viewport itself is missing, the dictionary lookup
		' throws KeyNotFoundException.
		If Viewport = "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}" Then
			objViewport = Viewports.mobjViewports(Viewports.mstrCurrentViewport)
		Else
			If Not Viewports.mobjViewports.ContainsKey(Viewport) Then
				Return False
			End If
			objViewport = Viewports.mobjViewports(Viewport)
		End If

		If DoClear Then
			' The clear runs before the render-to-surface scene starts, through ClearScene
			' with depth 1 and stencil 0.
			ClearScene(DeviceName, objViewport.BackgroundColor, 1, 0)
		End If


		' The viewport's stored Direct3D viewport is handed to the render-to-surface scene.
		objRTS.BeginScene(objSurface, objViewport.Viewport)
		' The surface is kept so EndScene can dispose it once the scene is finished.
		mobjTempSurfaces.Add(objSurface)

		Cameras.ApplyCamera()
		' Set Material...
		If Materials.mobjMaterials.ContainsKey(Materials.mstrCurrentMaterial) Then
			' When the current material name is not registered, the device keeps whatever
			' material it had.
			Dim objMat As Microsoft.DirectX.Direct3D.Material = Materials.mobjMaterials(Materials.mstrCurrentMaterial)
			objDevice.mobjDevice.Material = objMat
		End If

		If ClearTextures Then
			' Graphics.ClearTextures acts on the current device, which is not necessarily
			' DeviceName.
			Graphics.ClearTextures()
		End If

		' Both flags are set so EndScene takes the render-to-surface path.
		objDevice.mblnBeginScene = True
		objDevice.mblnBeginSceneRTS = True
		' mstrRTSName is module-wide, so it holds only the last render-to-surface begun on any
		' device.
		mstrRTSName = RTSName
		Return True
	End Function
	''' <summary>
	''' This method is used to begin normal scenes on a primary surface.  It doesn't do RTS scene
	''' references to the BeginScene routines of device. 
	''' </summary>
	''' <param name="DoClear">Clears the surface with the background color. Default true.</param>
	''' <param name="ClearTextures">Set to true to clear the textures from the texture stage when calling BeginScene. Default false.</param>
	''' <param name="Viewport">Viewport to render with. Default is the current default Viewport. "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}"</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
	''' <include file="CustomComments.xml" path="/XmlDocs/Example[@Name='Example3']/*"/>
	Public Function BeginScene(Optional ByVal DoClear As Boolean = True, Optional ByVal ClearTextures As Boolean = False, Optional ByVal Viewport As String = "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}") As Boolean
		Return BeginScene(mstrCurrentDevice, DoClear, ClearTextures, Viewport)
	End Function
	''' <summary>
	''' This method is used to begin normal scenes on a primary surface.  It doesn't do RTS scene
	''' references to the BeginScene routines of device. 
	''' </summary>
	''' <param name="DeviceName">Name of the device that is assocated with this call.</param>
	''' <param name="DoClear">Clears the surface with the background color. Default true.</param>
	''' <param name="ClearTextures">Set to true to clear the textures from the texture stage when calling BeginScene. Default false.</param>
	''' <param name="Viewport">Viewport to render with. Default is the current default Viewport. "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}"</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <remarks></remarks>
	''' <include file="CustomComments.xml" path="/XmlDocs/Example[@Name='Example3']/*"/>
	Public Function BeginScene(ByVal DeviceName As String, Optional ByVal DoClear As Boolean = True, Optional ByVal ClearTextures As Boolean = False, Optional ByVal Viewport As String = "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}") As Boolean
		Dim lngCount As Integer
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.BeginScene", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		' Check to see if we have already begun a regular
		' scene or if we can initilize a new RTS scene
		If objDevice.mblnBeginScene Or objDevice.mblnBeginSceneRTS Then
			' A plain scene is refused while either kind of scene is open on this device.
			Return False
		End If

		If Not objDevice.mblnHasBeenInit Then
			Return False
		End If

		If Viewport = "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}" Then
			' The sentinel applies the current viewport directly. A named viewport goes
			' through Viewports.ApplyViewport, whose False aborts before any scene is begun.
			objDevice.mobjDevice.Viewport = Viewports.mobjViewports(Viewports.mstrCurrentViewport).Viewport
		Else
			If Not Viewports.ApplyViewport(Viewport) Then
				Return False
			End If
		End If

		If DoClear Then
			' Clearing happens before Device.BeginScene, using the device's stored depth and
			' stencil values.
			ClearScene(DeviceName)
		End If

		objDevice.mobjDevice.BeginScene()
		Cameras.ApplyCamera()
		' Set Material...
		If Materials.mobjMaterials.ContainsKey(Materials.mstrCurrentMaterial) Then
			Dim objMat As Microsoft.DirectX.Direct3D.Material = Materials.mobjMaterials(Materials.mstrCurrentMaterial)
			objDevice.mobjDevice.Material = objMat
		End If

		If ClearTextures Then
               ' Here the loop bound is MaxTextureBlendStages on DeviceName's own device.
               ' Graphics.ClearTextures instead uses MaxSimultaneousTextures on the current
               ' device.
               For lngCount = 0 To objDevice.mobjDevice.DeviceCaps.MaxTextureBlendStages - 1
                   objDevice.mobjDevice.SetTexture(lngCount, Nothing)
               Next
           End If

           ' This marks a plain scene, so EndScene calls Device.EndScene rather than the
           ' render-to-surface end.
           objDevice.mblnBeginSceneRTS = False
           objDevice.mblnBeginScene = True
           Return True
       End Function

       ''' <summary>
       ''' EndScene is just a routine I have set up to assist.  The Device.Present routine just does not cut
       ''' it when working with DirectX 8.  The sheer fact that DirectX Basic uses caritian coordinates instead of polar,
       ''' makes a mess to the architectual design and safeguarding of the device.  Meaning the device can get lost
       ''' making so you cannot restore any device data once the user hides the window or changes modes.  So this method
       ''' should be called within your code after you have completed calling EndScene.
       ''' </summary>
       ''' <param name="DoPresent">Tells the method if it needs to try and present the scene or not.  If the
       ''' device is lost, then this option is ignored.</param>
       ''' <param name="Filter">If you specify a rendertarget on a EndScene, then DirectX downsample the targeted surface
       ''' to the current backbuffer of the primary surface.  This option tells the EndScene method which filtering method to use
       ''' when downsampling the texture to the back buffer.  If you are NOT using EndScene in this manner, you can ignore this 
       ''' option.</param>
       ''' <param name="RemoveTempSurfacesCount">If you have done a BeginScene on a specific RTS texture surface, then you
       ''' have created a temp surface.  What EndScene will do is either delete all temp surfaces, or specify how many
       ''' surfaces to delete when you specify this parameter.  Just don't try and shoot yourself in the foot... I guess
       ''' you might want to do this in some special case to delay delete of surfaces for what ever reason.  It's your call
       ''' for whatever crack head reason you see this option to be useful for.</param>
       ''' <returns>True if successful, false otherwise.</returns>
       ''' <exception cref="DirectXException">GraphicsDeviceLostException</exception>
       ''' <exception cref="DirectXException">GraphicsDeviceNotReset</exception>
       ''' <remarks></remarks>
       ''' <include file="CustomComments.xml" path="/XmlDocs/Example[@Name='Example3']/*"/>
       Public Function EndScene(Optional ByVal DoPresent As Boolean = True, Optional ByVal Filter As Filter = Filter.None, Optional ByVal RemoveTempSurfacesCount As Integer = -1) As Boolean
           Return EndScene(mstrCurrentDevice, DoPresent, Filter, RemoveTempSurfacesCount)
       End Function
	''' <summary>
	''' EndScene is just a routine I have set up to assist.  The Device.Present routine just does not cut
	''' it when working with DirectX 8.  The sheer fact that DirectX Basic uses caritian coordinates instead of polar,
	''' makes a mess to the architectual design and safeguarding of the device.  Meaning the device can get lost
	''' making so you cannot restore any device data once the user hides the window or changes modes.  So this method
	''' should be called within your code after you have completed calling EndScene.
	''' </summary>
	''' <param name="DeviceName">Name of the device to call EndScene with.</param>
	''' <param name="DoPresent">Tells the method if it needs to try and present the scene or not.  If the
	''' device is lost, then this option is ignored.</param>
	''' <param name="Filter">If you specify a rendertarget on a EndScene, then DirectX downsample the targeted surface
	''' to the current backbuffer of the primary surface.  This option tells the EndScene method which filtering method to use
	''' when downsampling the texture to the back buffer.  If you are NOT using EndScene in this manner, you can ignore this 
	''' option.</param>
	''' <param name="RemoveTempSurfacesCount">If you have done a BeginScene on a specific RTS texture surface, then you
	''' have created a temp surface.  What EndScene will do is either delete all temp surfaces, or specify how many
	''' surfaces to delete when you specify this parameter.  Just don't try and shoot yourself in the foot... I guess
	''' you might want to do this in some special case to delay delete of surfaces for what ever reason.  It's your call
	''' for whatever crack head reason you see this option to be useful for.</param>
	''' <returns>True if successful, false otherwise.</returns>
	''' <exception cref="DirectXException">GraphicsDeviceLostException</exception>
	''' <exception cref="DirectXException">GraphicsDeviceNotReset</exception>
	''' <remarks></remarks>
	''' <include file="CustomComments.xml" path="/XmlDocs/Example[@Name='Example3']/*"/>
	Public Function EndScene(ByVal DeviceName As String, Optional ByVal DoPresent As Boolean = True, Optional ByVal Filter As Filter = Filter.None, Optional ByVal RemoveTempSurfacesCount As Integer = -1) As Boolean
		Dim lngCount As Integer
		Dim objRTS As RenderToSurface
		Dim objSurface As Surface
		Dim objDevice As GraphicsDevice

		If Not mobjDevices.ContainsKey(DeviceName) Then
			SpecifyError("DXTools.Graphics.EndScene", "A device with that name has not been initilized yet!")
			Return False
		End If

		objDevice = mobjDevices.Item(DeviceName)

		' Without an open scene, nothing is ended or presented.
		If Not objDevice.mblnBeginScene Then
			Return False
		End If

		If objDevice.mblnBeginSprites Then
			' The sprite batch has to end before the scene it draws into ends.
			objDevice.mobjSprite.End()
		End If

		If objDevice.mblnBeginSceneRTS Then
			' The lookup uses the module-wide name stored by the last render-to-surface
			' BeginScene on any device.
			If RenderToSurfaces.mobjRTS.ContainsKey(mstrRTSName) Then
				objRTS = RenderToSurfaces.mobjRTS.Item(mstrRTSName)

				' Do endscene for this object
				objRTS.EndScene(Filter)

				' A negative count means all temp surfaces. Surfaces are disposed oldest first
				' from index 0; with three in the list and a count of 2, the first two go and
				' one stays.
				If RemoveTempSurfacesCount < 0 Then
					RemoveTempSurfacesCount = mobjTempSurfaces.Count()
				End If

				For lngCount = 0 To RemoveTempSurfacesCount - 1
					' A count larger than the list stops once the list is empty instead of
					' failing.
					If mobjTempSurfaces.Count = 0 Then
						Exit For
					End If

					objSurface = CType(mobjTempSurfaces.Item(0), Surface)
					objSurface.Dispose()
					mobjTempSurfaces.Item(0) = Nothing
					' mobjTempSurfaces is module-wide, so this can dispose surfaces added by a
					' render-to-surface scene on another device.
					mobjTempSurfaces.RemoveAt(0)
					objSurface = Nothing
				Next
			Else
				SpecifyError("DXTools.Graphics.EndScene", "(" & mstrRTSName & ") RenderToSurface no longer exists within the collection!")
				' On this path the scene flags stay set, so this device refuses a new
				' BeginScene until an EndScene succeeds.
				Return False
			End If
		Else
			' Just call end scene for the device
			objDevice.mobjDevice.EndScene()
		End If

		' The flags are cleared before presenting, so a failed Present still leaves the scene
		' closed.
		objDevice.mblnBeginSceneRTS = False
		objDevice.mblnBeginScene = False
		objDevice.mblnBeginSprites = False

		If DoPresent Then
			' The result of PresentScene is ignored, and EndScene returns True even if
			' presentation failed. Check IsDeviceLost afterwards.
			PresentScene(DeviceName)
		End If

		Return True
	End Function
       ''' <summary>
       ''' This reports the flag set by PresentScene, not a fresh query of the device.
       ''' </summary>
       Public Function IsDeviceLost() As Boolean
           Return IsDeviceLost(mstrCurrentDevice)
       End Function

       Public Function IsDeviceLost(ByVal DeviceName As String) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.IsDeviceLost", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(DeviceName)

           ' For a registered but uninitialised device this returns the stored flag, whereas
           ' GraphicsDeviceIsLost then returns True.
           Return objDevice.mblnDeviceLost
       End Function
       Public Function PresentScene() As Boolean
           Return PresentScene(mstrCurrentDevice)
       End Function

       Public Function PresentScene(ByVal DeviceName As String) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.PresentScene", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(DeviceName)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           ' Once a device is flagged lost, Present is not attempted again until ResetGraphics
           ' clears the flag.
           If objDevice.mblnDeviceLost Then
               Return False
           End If

           Try
               objDevice.mobjDevice.Present()

           Catch ex As Exception
               ' Any exception from Present is taken as a lost device.
               objDevice.mblnDeviceLost = True
               Return False

           End Try

           objDevice.mblnDeviceLost = False
           Return True
       End Function

       ''' <summary>
       ''' This presents into Ctrl's window instead of the control the device was created on.
       ''' </summary>
       Public Function PresentScene(ByVal Ctrl As Control) As Boolean
           Return Graphics.PresentScene(mstrCurrentDevice, Ctrl)
       End Function

       Public Function PresentScene(ByVal DeviceName As String, ByVal Ctrl As Control) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.PresentScene", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(DeviceName)

           If Not objDevice.mblnHasBeenInit Then
               Return False
           End If

           If objDevice.mblnDeviceLost Then
               Return False
           End If

           Try
               objDevice.mobjDevice.Present(Ctrl)
           Catch ex As Exception
               objDevice.mblnDeviceLost = True
               Return False
           End Try

           objDevice.mblnDeviceLost = False
           Return True
       End Function

       Public Function GraphicsDeviceIsLost(ByVal DeviceName As String) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.GraphicsDeviceIsLost", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(DeviceName)

           If objDevice.mblnHasBeenInit Then
               Return objDevice.mblnDeviceLost
           End If

           ' A registered device that is not initialised counts as lost here. An unknown name
           ' returns False after SpecifyError.
           Return True
       End Function
       Public Function GraphicsDeviceIsLost() As Boolean
           Return GraphicsDeviceIsLost(mstrCurrentDevice)
       End Function

       Public Function ResetGraphics() As Boolean
           Return ResetGraphics(mstrCurrentDevice)
       End Function

       Public Function ResetGraphics(ByVal DeviceName As String) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.ResetGraphics", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(DeviceName)

           ' Only an initialised device that is flagged lost is touched. Every other registered
           ' device returns True without any work, and an unknown name returns False.
           If objDevice.mblnHasBeenInit And objDevice.mblnDeviceLost Then
               Dim intMessages As Integer

               Try
                   Try
                       ' A device that is ready to be reset goes on to the reset below. Any other
                       ' exception ends the attempt with False, leaving the device flagged lost for
                       ' a later retry.
                       objDevice.mobjDevice.TestCooperativeLevel()
                   Catch ex As DeviceNotResetException
                   Catch ex As Exception
                       Return False
                   End Try

                   If objDevice.mobjDevice.CheckCooperativeLevel(intMessages) = False Then
                       ' D3DERR_DEVICENOTRESET
                       If intMessages = -2005530520 Then
                           Return False
                       End If
                   Else
                       ' The device is usable again without a reset.
                       objDevice.mblnDeviceLost = False
                       Return True
                   End If
               Catch ex As Exception
                   Return False
               End Try

               Try
                   ' The device is reset with its own current present parameters, so size and
                   ' format stay as they were.
                   objDevice.mobjDevice.Reset(objDevice.mobjDevice.PresentationParameters)
               Catch ex As Exception
                   Return False
               End Try

               ' The flag is cleared only after Reset succeeds, which lets PresentScene run
               ' again.
               objDevice.mblnDeviceLost = False
           End If


           Return True
       End Function

       Public Function BeginSceneHasBeenCalled() As Boolean
           Return BeginSceneHasBeenCalled(mstrCurrentDevice)
       End Function

       Public Function BeginSceneHasBeenCalled(ByVal DeviceName As String) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.BeginSceneHasBeenCalled", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(DeviceName)

           ' This is True for both plain and render-to-surface scenes, since the
           ' render-to-surface BeginScene sets both flags.
           Return objDevice.mblnBeginScene
       End Function

       Public Function BeginSceneRTSHasBeenCalled() As Boolean
           Return Graphics.BeginSceneRTSHasBeenCalled(mstrCurrentDevice)
       End Function

       Public Function BeginSceneRTSHasBeenCalled(ByVal DeviceName As String) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.BeginSceneRTSHasBeenCalled", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(DeviceName)

           Return objDevice.mblnBeginSceneRTS
       End Function

       Public Function GraphicsHaveBeenInitilized() As Boolean
           Return GraphicsHaveBeenInitilized(mstrCurrentDevice)
       End Function

       Public Function GraphicsHaveBeenInitilized(ByVal DeviceName As String) As Boolean
           Dim objDevice As GraphicsDevice

           If Not mobjDevices.ContainsKey(DeviceName) Then
               SpecifyError("DXTools.Graphics.GraphicsHaveBeenInitilized", "A device with that name has not been initilized yet!")
               Return False
           End If

           objDevice = mobjDevices.Item(DeviceName)

           ' After ShutdownGraphics the name is gone from the table, so this returns False
           ' through the name check and reports an error.
           Return objDevice.mblnHasBeenInit
       End Function

   End Module
