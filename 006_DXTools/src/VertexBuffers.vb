Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Imports System.Collections.Generic

''' <summary>
''' Maintains all the vertex buffers.
''' </summary>
''' <remarks></remarks>
Public Module VertexBuffers

#Region " Implementation "

  ''' <summary>
  ''' Keyed by name. The same name is copied into each wrapper's mstrName when it is created or
  ''' added.
  ''' </summary>
  Friend mobjVertexBuffers As New Dictionary(Of String, VertexBuffer)

  ''' <summary>
  ''' Sets the Primitive Type associated with a Vertex Buffer.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer.</param>
  ''' <param name="Value">The primitive type to set.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks></remarks>
  Public Function SetVertexBufferPrimitiveType(ByRef Name As String, ByVal Value As PrimitiveType) As Boolean

    ' Check to see if the value already exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Get the Vertex Buffer
    Dim VB As VertexBuffer = mobjVertexBuffers.Item(Name)

    ' Set the item
    VB.PrimitiveType = Value

    ' VB is not written back to the dictionary, so this change and the setters below rely on
    ' VertexBuffer being a reference type.
    Return (True)

  End Function

  ''' <summary>
  ''' Sets the stream offset on a Vertex Buffer.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer.</param>
  ''' <param name="Value">The stream offset.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks>Default to zero, used for custom shaders.</remarks>
  Public Function SetVertexBufferStreamOffset(ByRef Name As String, ByVal Value As Integer) As Boolean

    ' Check to see if the value already exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Get the Vertex Buffer
    Dim VB As VertexBuffer = mobjVertexBuffers.Item(Name)

    ' Set the item
    VB.StreamOffset = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Sets the stream index on a Vertex Buffer.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer.</param>
  ''' <param name="Value">The stream index.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks>Default to zero, used for custom shaders.</remarks>
  Public Function SetVertexBufferStreamIndex(ByRef Name As String, ByVal Value As Integer) As Boolean

    ' Check to see if the value already exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Get the Vertex Buffer
    Dim VB As VertexBuffer = mobjVertexBuffers.Item(Name)

    ' Set the item
    VB.StreamIndex = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Sets the primitive count on a Vertex Buffer.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer.</param>
  ''' <param name="Value">The primitive count.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks></remarks>
  Public Function SetVertexBufferPrimitiveCount(ByRef Name As String, ByVal Value As Integer) As Boolean

    ' Check to see if the value already exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Get the Vertex Buffer
    Dim VB As VertexBuffer = mobjVertexBuffers.Item(Name)

    ' Set the item
    VB.PrimitiveCount = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Sets the starting vertex on a Vertex Buffer.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer.</param>
  ''' <param name="Value">The starting vertex.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks>Default to zero, used for custom shaders.</remarks>
  Public Function SetVertexBufferStartVertex(ByRef Name As String, ByVal Value As Integer) As Boolean

    ' Check to see if the value already exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Get the Vertex Buffer
    Dim VB As VertexBuffer = mobjVertexBuffers.Item(Name)

    ' Set the item
    VB.StartVertex = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Changes the name of a vertex buffer.
  ''' </summary>
  ''' <param name="Name">The name of the VertexBuffer.</param>
  ''' <param name="Value">The new name of the VertexBuffer.</param>
  ''' <returns>status of the actions.</returns>
  ''' <remarks></remarks>
  Public Function ChangeVertexBufferName(ByRef Name As String, ByVal Value As String) As Boolean

    ' Check to see if the value already exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)
    ' This is checked before Remove, so a taken name leaves the old entry in place.
    If mobjVertexBuffers.ContainsKey(Value) = True Then Return (False)

    ' Get the vertex buffer
    Dim VB As VertexBuffer = mobjVertexBuffers.Item(Name)

    ' Remove the item
    mobjVertexBuffers.Remove(Name)

    ' Add the item again
    mobjVertexBuffers.Add(Value, VB)
    VB.mstrName = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Gets all the names of the available VertexBuffers
  ''' </summary>
  ''' <param name="Names">Array of names to recieve.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks>Resizes the array to perform the action</remarks>
  Public Function GetVertexBufferNames(ByRef Names() As String) As Boolean

    Names = Nothing

    ' With no buffers the bounds are 0 To -1, which gives an empty array rather than Nothing.
    ReDim Names(0 To mobjVertexBuffers.Count - 1)

    ' Copy the Keys in place
    mobjVertexBuffers.Keys.CopyTo(Names, 0)

    Return (True)

  End Function

  ''' <summary>
  ''' Returns the number of vertex buffers.
  ''' </summary>
  ''' <returns>Number of vertex buffers loaded.</returns>
  ''' <remarks></remarks>
  Public Function GetNumberOfVertexBuffers() As Integer

    Return (mobjVertexBuffers.Count)

  End Function

  ''' <summary>
  ''' Removes all VertexBuffers.
  ''' </summary>
  ''' <remarks>Call Dispose if it is safe to do so.</remarks>
  Public Sub RemoveAllVertexBuffers(Optional ByVal CallDispose As Boolean = True)

    ' Dispose is on by default here but off by default in RemoveVertexBuffer. Pass False while the
    ' buffers are still used elsewhere.
    If CallDispose = True Then
      Dim Buffer As VertexBuffer
      For Each Buffer In mobjVertexBuffers.Values
        Buffer.Dispose()
      Next Buffer
    End If

    ' The list is cleared only after the loop, since changing the dictionary while enumerating
    ' Values would throw.
    mobjVertexBuffers.Clear()

  End Sub

  ''' <summary>
  ''' Removes a vertex buffer from the vertex buffer list.
  ''' </summary>
  ''' <param name="Name">Name of vertex buffer to remove</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks>Will fail if the vertex buffer does not exist.</remarks>
  Public Function RemoveVertexBuffer(ByVal Name As String, Optional ByVal CallDispose As Boolean = False) As Boolean

    ' Make sure the values are here
    If Name Is Nothing Then Return (False)
    ' The Nothing check comes first because ContainsKey throws ArgumentNullException for a Nothing
    ' key.
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Check to see if we should call dispose
    If CallDispose Then mobjVertexBuffers.Item(Name).Buffer.Dispose()

    ' Remove it
    mobjVertexBuffers.Remove(Name)

    Return (True)

  End Function

  ''' <summary>
  ''' Creates a new VertexBuffer.
  ''' </summary>
  ''' <param name="Name">Name of new vertex buffer.</param>
  ''' <param name="VertType">The format of the vertex buffer.</param>
  ''' <param name="Verts">The vertices to use.</param>
  ''' <param name="Usage">The usage of the vertex buffer.</param>
  ''' <param name="Pool">The pool of the vertex buffer.</param>
  ''' <param name="pType">The primitve type of the vertex buffer.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks></remarks>
  Public Function CreateVertexBuffer(ByVal Name As String, ByVal VertType As Type, ByVal Verts As System.Array, ByVal Usage As Usage, ByVal Pool As Pool, ByVal pType As PrimitiveType) As Boolean

    ' Make sure the values do not already exist
    If Name Is Nothing Then Return (False)
    If mobjVertexBuffers.ContainsKey(Name) = True Then Return (False)

    ' Create a new vertex buffer
    Dim VB As New VertexBuffer
    Dim VBF As Microsoft.DirectX.Direct3D.VertexFormats

    ' Get the format of the buffer
    Try
      ' The format is read by reflection from a public field named Format on the first vertex. An
      ' empty or Nothing array, an element type without that field, or a value that will not
      ' convert to VertexFormats all throw here and give False.
      VBF = CType(Verts.GetValue(0).GetType().GetField("Format").GetValue(Verts.GetValue(0)), Microsoft.DirectX.Direct3D.VertexFormats)
    Catch
      Return (False)
    End Try

    ' Get the vertex buffer
    VB.Buffer = New Microsoft.DirectX.Direct3D.VertexBuffer(VertType, Verts.Length, GetCurrentD3DDevice(), Usage, VBF, Pool)
    ' All vertices are copied at offset 0 with no lock flags. The buffer is created and filled
    ' before the entry is added, so an exception from either leaves the list unchanged.
    Try
      VB.Buffer.SetData(Verts, 0, 0)
    Catch
      VB.Buffer.Dispose()
      Throw
    End Try

    VB.mstrName = Name

    VB.PrimitiveType = pType
    ' The count is derived from the primitive type and the vertex count of the first dimension.
    VB.PrimitiveCount = GeneralHelpers.GetPrimitiveCount(pType, Verts.GetLength(0))

    ' Add it
    mobjVertexBuffers.Add(Name, VB)

    Return (True)


  End Function

  ''' <summary>
  ''' Creates a new VertexBuffer drawn as a triangle list.
  ''' </summary>
  ''' <param name="Name">Name of vertex buffer to create.</param>
  ''' <param name="VertType">The format of the vertex buffer.</param>
  ''' <param name="Verts">The vetices to use.</param>
  ''' <param name="Usage">The usage of the vertex buffer.</param>
  ''' <param name="Pool">The pool of the vertex buffer.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks></remarks>
  Public Function CreateVertexBuffer(ByVal Name As String, ByVal VertType As Type, ByVal Verts As System.Array, ByVal Usage As Usage, ByVal Pool As Pool) As Boolean

    ' TriangleList is the default primitive type.
    Return (CreateVertexBuffer(Name, VertType, Verts, Usage, Pool, PrimitiveType.TriangleList))

  End Function

  ''' <summary>
  ''' Adds a custom VertexBuffer to the vertex buffer list.
  ''' </summary>
  ''' <param name="Name">Name of vertex buffer to add.</param>
  ''' <param name="Value">An instance of the vertex buffer object.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks></remarks>
  Public Function AddVertexBuffer(ByVal Name As String, ByVal Value As VertexBuffer) As Boolean

    ' Make sure the values do not already exist
    If Name Is Nothing Then Return (False)
    ' A taken name returns False rather than replacing the existing buffer.
    If mobjVertexBuffers.ContainsKey(Name) = True Then Return (False)

    ' Value must not be Nothing, because its mstrName is set before it is stored.
    Value.mstrName = Name

    ' Add it
    mobjVertexBuffers.Add(Name, Value)

    Return (True)

  End Function

  ''' <summary>
  ''' Checks to see if a vertex buffer exists.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer to check.</param>
  ''' <returns>True if it exists, false if it doesn't.</returns>
  ''' <remarks></remarks>
  Public Function VertexBufferExists(ByVal Name As String) As Boolean

    ' A Nothing name throws ArgumentNullException from the dictionary instead of returning False.
    Return (mobjVertexBuffers.ContainsKey(Name))

  End Function

  ''' <summary>
  ''' Sets a vertex buffer to the selected stream.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer to set.</param>
  ''' <param name="Stream">The stream to send the vertex buffer to.</param>
  ''' <param name="Value">The vertex buffer object to use.</param>
  ''' <param name="OffsetInBytes">The number of bytes from the beginning to skip.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks>Mainly used for custom shaders.</remarks>
  Public Function ApplyVertexBuffer(ByVal Name As String, ByVal Stream As Integer, ByVal Value As VertexBuffer, Optional ByVal OffsetInBytes As Integer = 0) As Boolean

    ' Make sure the current device has been initilized
    If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
      General.SpecifyError("DXTools.VertexBuffers.ApplyVertexBuffer", "A device with that name has not been initilized yet!")
      Return (False)
    End If

    ' Name is only checked for existence. The stream is fed from Value's buffer rather than the
    ' stored entry, and outside any Try, so device errors reach the caller.
    Dim GD As GraphicsDevice = mobjDevices.Item(mstrCurrentDevice)

    ' Make sure it exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Update the stream
    GD.mobjDevice.SetStreamSource(Stream, Value.Buffer, OffsetInBytes)

    Return (True)

  End Function

  ''' <summary>
  ''' Sets a vertex buffer to use the settings as it was set.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer to use.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks>Meant for internal purposes only.</remarks>
  Public Function ApplyVertexBuffer(ByVal Name As String) As Boolean

    ' Make sure the current device has been initilized
    If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
      General.SpecifyError("DXTools.VertexBuffers.ApplyVertexBuffer", "A device with that name has not been initilized yet!")
      Return (False)
    End If

    Dim GD As GraphicsDevice = mobjDevices.Item(mstrCurrentDevice)

    ' Make sure it exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Get the Vertex Buffer
    Dim VB As VertexBuffer = mobjVertexBuffers.Item(Name)

    ' Set the item
    Try
      ' This uses the stream index and offset stored on the entry. Any exception from the device
      ' is reported as False.
      GD.mobjDevice.SetStreamSource(VB.StreamIndex, VB.Buffer, VB.StreamOffset)
    Catch
      Return (False)
    End Try

    Return (True)

  End Function

  ''' <summary>
  ''' Sets the VertexBuffer in the list to the values in the provided value.
  ''' </summary>
  ''' <param name="Name">The name of the vertex buffer to alter.</param>
  ''' <param name="Value">The new value to set into the list.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks></remarks>
  Public Function SetVertexBuffer(ByVal Name As String, ByVal Value As VertexBuffer) As Boolean

    ' Check to see if the value already exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' The replacement is stored as given, and its mstrName is not set to Name.
    mobjVertexBuffers.Item(Name) = Value

    Return (True)

  End Function

  ''' <summary>
  ''' Gets the settings of a vertex buffer.
  ''' </summary>
  ''' <param name="Name">Name of the vertex buffer.</param>
  ''' <param name="Value">The settings to recieve.</param>
  ''' <returns>Status of the actions.</returns>
  ''' <remarks></remarks>
  Public Function GetVertexBuffer(ByVal Name As String, ByRef Value As VertexBuffer) As Boolean

    ' Check to see if the value already exists
    If mobjVertexBuffers.ContainsKey(Name) = False Then Return (False)

    ' Value receives the stored object. On failure it keeps what the caller passed in.
    Value = mobjVertexBuffers.Item(Name)

    Return (True)

  End Function

  ''' <summary>
  ''' Returns a reference to the selected vertex buffer.
  ''' </summary>
  ''' <param name="Name">Name of VetexBuffer.</param>
  ''' <returns>A reference to the selected vertex buffer.</returns>
  ''' <remarks>Returns nothing if it does not exist.</remarks>
  Public Function ReturnVertexBuffer(ByVal Name As String) As VertexBuffer

    If Not mobjVertexBuffers.ContainsKey(Name) Then Return Nothing

    Return mobjVertexBuffers.Item(Name)

  End Function

#End Region

End Module
