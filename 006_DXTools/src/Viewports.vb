Option Explicit On
Option Strict On

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D


''' <summary>
''' Interface with all viewport functionality.
''' </summary>
''' <remarks></remarks>
Public Module Viewports

#Region " Implementation "

  ''' <summary>
  ''' The "Default" viewport.
  ''' </summary>
  ''' <remarks>Do not attempt to delete or change the name of it.</remarks>
  Public Const DEFAULTVIEWPORT As String = "{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}"

  ''' <summary>
  ''' The currently active viewport.
  ''' </summary>
  ''' <remarks></remarks>
  Public Const CURRENTVIEWPORT As String = "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}"

  ''' <summary>
  ''' Holds all Viewports.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mobjViewports As New Dictionary(Of String, Viewport)

  ''' <summary>
  ''' The name of the currently active viewport.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mstrCurrentViewport As String = String.Empty

  ''' <summary>
  ''' Changes the name of a viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ChangeViewportName(ByRef Name As String, ByVal Value As String) As Boolean

    ' Name is ByRef: when the CURRENTVIEWPORT alias is passed, the caller's variable is
    ' overwritten with the real name of the current viewport.
    Dim VP As Viewport

    ' Check to see if this is the current viewport /////////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Make sure this is not the DefaultViewport /////////////////////////
    If Name = DEFAULTVIEWPORT Then
      ' This check runs after the alias is resolved, so the default viewport cannot be renamed
      ' through CURRENTVIEWPORT either.
      Return (False)
    End If

    ' Check to see if we should do the change ///////////////////////////
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ' Both existence checks run before anything is removed, so a False result leaves the
    ' dictionary as it was.
    If mobjViewports.ContainsKey(Value) = True Then
      Return (False)
    End If

    ' Get the Viewport, remove it, and add it back
    VP = mobjViewports.Item(Name)
    ' Dictionary keys cannot change in place, so the same object is removed and re-added under the
    ' new key, and existing references to it keep pointing at the listed entry.
    mobjViewports.Remove(Name)
    mobjViewports.Add(Value, VP)
    VP.mstrName = Value
    If Name = mstrCurrentViewport Then mstrCurrentViewport = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Gets the names of the available Viewports
  ''' </summary>
  ''' <param name="Names"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportNames(ByRef Names() As String) As Boolean

    Names = Nothing

    ' ReDim without Preserve replaces the array. With no viewports the bounds are 0 To -1, which
    ' gives an empty array rather than Nothing.
    ReDim Names(0 To mobjViewports.Count - 1)

    ' Key order follows the dictionary and is not guaranteed to be insertion order.
    mobjViewports.Keys.CopyTo(Names, 0)

    Return (True)

  End Function

  ''' <summary>
  ''' Destroys all of the Viewports.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub RemoveAllViewports()

    ' The default viewport survives the clear: its object is held here and re-added under the same
    ' key afterwards.
    Dim DefVP As Viewport = Nothing

    ' Check to see if we need to get the value of the default viewport
    If mobjViewports.ContainsKey(DEFAULTVIEWPORT) = True Then
      DefVP = mobjViewports.Item(DEFAULTVIEWPORT)
    End If

    ' Clear everything
    mobjViewports.Clear()

    ' Check to see if we need to add a Default Viewport
    If DefVP IsNot Nothing Then
      mobjViewports.Add(DEFAULTVIEWPORT, DefVP)
    End If

    ' The current name is reset to the default even when no default viewport existed, and
    ' GetCurrentViewport then returns Nothing.
    mstrCurrentViewport = DEFAULTVIEWPORT

  End Sub

  ''' <summary>
  ''' Returns the number of viewports. 
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetNumberOfViewports() As Integer

    Return (mobjViewports.Count)

  End Function

  ''' <summary>
  ''' Gets the currently active Viewport.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>Returns nothing if no viewport is active.</remarks>
  Public Function GetCurrentViewport() As Viewport
    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(mstrCurrentViewport) = False Then
      ' This is also reached when the current name does not match any key in the list.
      Return (Nothing)
    End If

    Return (mobjViewports.Item(mstrCurrentViewport))

  End Function

  ''' <summary>
  ''' Sets the currently active Viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="ApplyViewport">Choose wether or not to set it as the current
  ''' viewport.  Setting this to false can be useful if you wish to set it as the
  ''' currently active viewport before the device(s) is initilized and continue on.  This
  ''' value is True by default.</param>
  ''' <returns></returns>
  ''' <remarks>The current device must be setup and called Render before this method is called.  Also, this will
  ''' automatically update the currently active viewport as well to make it operate correctly.</remarks>
  Public Function SetCurrentViewport(ByVal Name As String, Optional ByVal ApplyViewport As Boolean = True) As Boolean

    ' The registered-device check runs even when ApplyViewport is False, so deferring application
    ' still needs the current device to be in mobjDevices. Only the mblnHasBeenInit check is
    ' skipped.
    Dim GD As GraphicsDevice

    ' Make sure the current device has been initilized
    If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
      General.SpecifyError("DXTools.Viewports.SetCurrentViewport", "A device with that name has not been initilized yet!")
      Return (False)
    End If

    ' Get the device
    GD = mobjDevices.Item(mstrCurrentDevice)

    ' Check to see if this is the current viewport ///////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if it the viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ' Make sure everything to set a viewport is here
    If ApplyViewport = True And GD.mblnHasBeenInit = False Then
      ' Returning here leaves the current viewport name unchanged.
      Return (False)
    End If

    ' Set the Viewport into the device ////////////////////////////////
    If ApplyViewport = True Then GD.mobjDevice.Viewport = mobjViewports.Item(Name).Viewport

    ' The current name changes only after every check has passed and, when requested, the device
    ' has received the viewport.
    mstrCurrentViewport = Name

    Return (True)

  End Function

  ''' <summary>
  ''' Removes a Viewport.  Automatically fixes the current viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function RemoveViewport(ByVal Name As String) As Boolean

    ' Check to see if this is the current viewport //////////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Make sure this is not the DefaultViewport /////////////////////////
    If Name = DEFAULTVIEWPORT Then
      Return (False)
    End If

    ' Check to see if the viewport exists ///////////////////////////////
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ' Check to see if we need to replace the currently active viewport //
    If Name = mstrCurrentViewport Then
      ' A removed current viewport hands over to the default name, so the current name does not
      ' keep pointing at the removed entry.
      mstrCurrentViewport = DEFAULTVIEWPORT
    End If

    ' Remove the Viewport ///////////////////////////////////////////////
    mobjViewports.Remove(Name)

    Return (True)

  End Function

  ''' <summary>
  ''' Adds a custom Viewport to the list.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>The Name "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}" is not valid and
  ''' will always return that it could not be made.</remarks>
  Public Function AddViewport(ByVal Name As String, ByVal Value As Viewport) As Boolean

    ' Make sure this is not the CurrentViewport /////////////////////////
    If Name = CURRENTVIEWPORT Then
      ' Both reserved names are refused. CURRENTVIEWPORT is an alias that the other methods
      ' resolve, and the default name belongs to the protected viewport.
      Return (False)
    End If

    ' Make sure this is not the DefaultViewport /////////////////////////
    If Name = DEFAULTVIEWPORT Then
      Return (False)
    End If

    ' Make sure the viewport is not already here
    If mobjViewports.ContainsKey(Name) = True Then
      ' A duplicate name returns False rather than letting Dictionary.Add throw.
      Return (False)
    End If

    ' Add the Viewport
    Value.mstrName = Name
    ' Value is stored by reference, so later changes to the caller's object show in the list.
    ' Value must not be Nothing, since its mstrName is set first.
    mobjViewports.Add(Name, Value)

    Return (True)

  End Function

  ''' <summary>
  ''' Sets a Viewport to a specified value.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function SetViewport(ByVal Name As String, ByVal Value As Viewport) As Boolean

    ' Check to see if this is the current viewport /////////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ' The whole entry is swapped by reference. This also replaces the default viewport's object,
    ' because only its name is guarded.
    mobjViewports.Item(Name) = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Applys a given viewport to the current device.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <returns></returns>
  ''' <remarks>Used to update changes.  This will not set the current Viewport.</remarks>
  Public Function ApplyViewport(ByVal Name As String) As Boolean

    ' This copies the stored settings to the device. The size and position setters below change
    ' only the stored wrapper, so they reach the device only after this call or
    ' SetCurrentViewport.
    Dim GD As GraphicsDevice

    ' Make sure the current device has been initilized
    If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
      General.SpecifyError("DXTools.Viewports.ApplyViewport", "A device with that name has not been initilized yet!")
      Return (False)
    End If

    GD = mobjDevices.Item(mstrCurrentDevice)

    ' Check to see if this is the current viewport ///////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ' The device receives a copy of the Viewport structure, so later edits to it do not affect the
    ' device until the viewport is applied again.
    GD.mobjDevice.Viewport = mobjViewports.Item(Name).Viewport

    Return (True)

  End Function

  ''' <summary>
  ''' Returns a value from a given Viewport
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Returns nothing if the Viewport does not exist.</remarks>
  Public Function GetViewport(ByVal Name As String, ByRef Value As Viewport) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    If mobjViewports.ContainsKey(Name) = False Then
      ' On failure the ByRef Value keeps whatever the caller passed in.
      Return (False)
    End If

    ' The stored object is handed out, not a copy, so changes made through Value alter the listed
    ' viewport.
    Value = mobjViewports.Item(Name)

    Return (True)

  End Function

  ''' <summary>
  ''' Returns a reference to the selected viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <returns></returns>
  ''' <remarks>Returns Nothing of the Viewport does not exist.</remarks>
  Public Function ReturnViewport(ByVal Name As String) As Viewport

    ' CURRENTVIEWPORT is not resolved here and is looked up as a literal key.
    If Not mobjViewports.ContainsKey(Name) Then Return Nothing

    Return mobjViewports.Item(Name)

  End Function

  ''' <summary>
  ''' Sets the Background color of a given viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the Current Viewport.</remarks>
  Public Function SetViewportBackgroundColor(ByVal Value As System.Drawing.Color) As Boolean

    ' This passes the current viewport's real name, so the alias check in the named overload never
    ' applies.
    Return (SetViewportBackgroundColor(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  ''' Sets the background color of a given viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function SetViewportBackgroundColor(ByVal Name As String, ByVal Value As System.Drawing.Color) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ' The colour is kept only on the wrapper. ApplyViewport and SetCurrentViewport send only Viewport to
    ' the device.
    mobjViewports.Item(Name).BackgroundColor = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Gets the background color of a given viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the Current Viewport.</remarks>
  Public Function GetViewportBackgroundColor(ByRef Value As System.Drawing.Color) As Boolean

    ' Value is left unchanged when the current name matches no viewport.
    Return (GetViewportBackgroundColor(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  ''' Gets the background color of a given viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportBackgroundColor(ByVal Name As String, ByRef Value As System.Drawing.Color) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    Value = mobjViewports.Item(Name).BackgroundColor

    Return (True)

  End Function

  ''' <summary>
  ''' Sets the Width of a given viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the Current Viewport.</remarks>
  Public Function SetViewportWidth(ByVal Value As Integer) As Boolean

    Return (SetViewportWidth(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  ''' Sets the Width of a given viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function SetViewportWidth(ByVal Name As String, ByVal Value As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ' Item returns the wrapper object, so this writes straight into its Viewport field and the stored
    ' entry changes without being written back.
    mobjViewports.Item(Name).Viewport.Width = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Gets the Width of a given viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the Current Viewport.</remarks>
  Public Function GetViewportWidth(ByRef Value As Integer) As Boolean

    Return (GetViewportWidth(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  ''' Gets the Width of a given viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportWidth(ByVal Name As String, ByRef Value As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ' As with the other getters, Value is untouched when the lookup fails.
    Value = mobjViewports.Item(Name).Viewport.Width

    Return (True)

  End Function

  ''' <summary>
  ''' Sets the Height of a given viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the Current Viewport.</remarks>
  Public Function SetViewportHeight(ByVal Value As Integer) As Boolean

    Return (SetViewportHeight(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  '''  Sets the height of a given viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function SetViewportHeight(ByVal Name As String, ByVal Value As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    mobjViewports.Item(Name).Viewport.Height = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Gets the Height of a given viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportHeight(ByRef Value As Integer) As Boolean

    Return (GetViewportHeight(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  ''' Gets the Height of a given Viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportHeight(ByVal Name As String, ByRef Value As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    Value = mobjViewports.Item(Name).Viewport.Height

    Return (True)

  End Function

  ''' <summary>
  ''' Sets the XY location of a given viewport.
  ''' </summary>
  ''' <param name="ValueX"></param>
  ''' <param name="ValueY"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the Current Viewport.</remarks>
  Public Function SetViewportXY(ByVal ValueX As Integer, ByVal ValueY As Integer) As Boolean

    Return (SetViewportXY(mstrCurrentViewport, ValueX, ValueY))

  End Function

  ''' <summary>
  ''' Gets the XY location of a given Viewport.
  ''' </summary>
  ''' <param name="ValueX"></param>
  ''' <param name="ValueY"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportXY(ByRef ValueX As Integer, ByRef ValueY As Integer) As Boolean

    Return (GetViewportXY(mstrCurrentViewport, ValueX, ValueY))

  End Function

  ''' <summary>
  ''' Sets the XY location of a given viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="ValueX"></param>
  ''' <param name="ValueY"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function SetViewportXY(ByVal Name As String, ByVal ValueX As Integer, ByVal ValueY As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    mobjViewports.Item(Name).Viewport.X = ValueX
    ' Both writes go to the same stored wrapper, so X and Y change together on the stored entry.
    mobjViewports.Item(Name).Viewport.Y = ValueY

    Return (True)

  End Function

  ''' <summary>
  ''' Gets the XY location of a given Viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="ValueX"></param>
  ''' <param name="ValueY"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportXY(ByVal Name As String, ByRef ValueX As Integer, ByRef ValueY As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    ValueX = mobjViewports.Item(Name).Viewport.X
    ValueY = mobjViewports.Item(Name).Viewport.Y

    Return (True)


  End Function

  ''' <summary>
  ''' Sets the X location of a given Viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the current viewport.</remarks>
  Public Function SetViewportX(ByVal Value As Integer) As Boolean

    Return (SetViewportX(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  '''  Gets the X location of a given Viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportX(ByRef Value As Integer) As Boolean

    Return (GetViewportX(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  '''  Sets the X location of a given Viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function SetViewportX(ByVal Name As String, ByVal Value As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    mobjViewports.Item(Name).Viewport.X = Value

    Return (True)

  End Function

  ''' <summary>
  '''  Gets the X location of a given Viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportX(ByVal Name As String, ByRef Value As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    Value = mobjViewports.Item(Name).Viewport.X

    Return (True)

  End Function

  ''' <summary>
  ''' Sets the Y location of a given Viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the current viewport</remarks>
  Public Function SetViewportY(ByVal Value As Integer) As Boolean

    Return (SetViewportY(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  ''' Gets the Y location of a given Viewport.
  ''' </summary>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks>Operates on the current viewport.</remarks>
  Public Function GetViewportY(ByRef Value As Integer) As Boolean

    Return (GetViewportY(mstrCurrentViewport, Value))

  End Function

  ''' <summary>
  ''' Sets the Y location of a given Viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function SetViewportY(ByVal Name As String, ByVal Value As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    mobjViewports.Item(Name).Viewport.Y = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Gets the Y location of a given viewport.
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetViewportY(ByVal Name As String, ByRef Value As Integer) As Boolean

    ' Check to see if this is the current viewport //////////////////
    If Name = CURRENTVIEWPORT Then
      Name = mstrCurrentViewport
    End If

    ' Check to see if the Viewport exists
    If mobjViewports.ContainsKey(Name) = False Then
      Return (False)
    End If

    Value = mobjViewports.Item(Name).Viewport.Y

    Return (True)

  End Function

#End Region

End Module
