Imports System.Collections.Generic
Imports Microsoft.DirectX.Direct3D

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : Light
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This class represents a light
''' </summary>
''' -----------------------------------------------------------------------------
Public Class Light

    ' Variables
    Public D3DLight As New Microsoft.DirectX.Direct3D.Light
    ''' <summary>
    ''' Key of this light in Lights.mobjLights. SetActive refuses to run until it is set.
    ''' </summary>
    Friend mstrName As String
    ''' <summary>
    ''' Flag only. The active dictionary is kept in step by SetActive, AddLight, RemoveLight and the
    ''' Name setter.
    ''' </summary>
    Friend mblnActive As Boolean = False

    ''' ----------------------------------------------------------------------------
    ''' Function	: SetActive
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Toggles the active status of a light
    ''' </summary>
    ''' <param name="Value">If the light is active or not</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function SetActive(ByVal Value As Boolean) As Boolean

        ' Some safety checks
        If mstrName Is Nothing Then Return False
        If Lights.mobjActiveLights Is Nothing Then Return False
        ' An unchanged state succeeds at once, without touching the device or the active list.
        If Me.mblnActive = Value Then Return True

        ' Activating needs an initialized device for the slot cap check. Deactivating does not.
        If Value Then
            ' Check wether already in list, if so return success
            If Lights.mobjActiveLights.ContainsKey(mstrName) Then Return True

            ' Check wether DX9 is initialized
            If Graphics.mblnHasBeenInit = False Then Return False

            ' Check wether more than maximum
            If Lights.mobjActiveLights.Count >= Graphics.mobjDevice.DeviceCaps.MaxActiveLights Then
                ' The cap is the device's MaxActiveLights. The reason is left in the shared
                ' last-error object for GetLastError.
                General.SpecifyError("SetAsActive", "No availible slot for light!")
                Return False
            End If

            ' Add to active lights
            Lights.mobjActiveLights.Add(mstrName, Me)

        Else

            ' Remove from active lights
            If Lights.mobjActiveLights.ContainsKey(mstrName) Then Lights.mobjActiveLights.Remove(mstrName)

        End If

        ' Save state
        Me.mblnActive = Value

        Return True
    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: IsActive
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns wether the light is active or not
    ''' </summary>
    ''' <returns>True if active,otherwise false</returns>
    ''' ----------------------------------------------------------------------------
    Public Function IsActive() As Boolean

        Return mblnActive

    End Function

#Region " DD8T Source "

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            ' Validate Value
            If Value Is Nothing Then
                Throw New System.ArgumentNullException("Value")
            End If
            If Value.Trim = String.Empty Then
                Throw New System.ArgumentNullException("Value")
            End If

            ' A name held by another light is refused before any entry is touched.
            If Lights.mobjLights IsNot Nothing AndAlso Lights.mobjLights.ContainsKey(Value) AndAlso _
               Lights.mobjLights.Item(Value) IsNot Me Then
                Throw New System.ArgumentException("A light with this name already exists.", "Value")
            End If

            ' Remove object by its old key, if possible
            ' => Will not be called if Lights.mobjLights == Nothing
            If Lights.mobjLights IsNot Nothing AndAlso _
               mstrName IsNot Nothing Then

                If Lights.mobjLights.ContainsKey(mstrName) Then
                    Lights.mobjLights.Remove(mstrName)
                End If

                ' Only an active light can have an entry under its old key in the active list.
                If Me.mblnActive And _
                   Lights.mobjActiveLights.ContainsKey(mstrName) Then
                    Lights.mobjActiveLights.Remove(mstrName)
                End If

            End If

            ' Save new key
            mstrName = Value

            ' Re-add object by its new key, if possible
            ' => Will not be called if Lights.mobjLights == Nothing
            If Lights.mobjLights IsNot Nothing Then
                ' Add throws ArgumentException when another light already uses the new name.
                Lights.mobjLights.Add(mstrName, Me)

                ' Add or remove from active lights, if necessary;
                ' This is necessary so that the reference stays valid 
                ' (=> Re-add under the new key)
                If Me.mblnActive Then Lights.mobjActiveLights(mstrName) = Me

            End If
        End Set
    End Property

#End Region

End Class

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : Lights
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This module contains all functions to access the internal Lights
''' storage.
''' </summary>
''' -----------------------------------------------------------------------------
Public Module Lights

#Region " DX9T6 Source "
    ' Variables
    ' Internal Dictionaries that hold all Lights
    Friend mobjLights As New Dictionary(Of String, Light)
    ''' <summary>
    ''' Subset of mobjLights under the same names. Its enumeration order decides which device light
    ''' slot each light gets.
    ''' </summary>
    Friend mobjActiveLights As New Dictionary(Of String, Light)
    ''' <summary>
    ''' Holds a name, not a reference, so GetCurrentLight returns Nothing once that name is removed
    ''' or the store is cleared.
    ''' </summary>
    Friend mstrCurrentLight As String = String.Empty
#End Region

    ''' ----------------------------------------------------------------------------
    ''' Function	: UpdateActiveLights
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the active lights in the light buffer.
    ''' </summary>
    ''' <returns>True if successfull,otherwise false.</returns>
    ''' ----------------------------------------------------------------------------
    Public Function UpdateActiveLights() As Boolean

        ' Process if DX9 has been initialized
        If Graphics.mblnHasBeenInit Then
            ' Slots are filled from 0 upward, one per active light. Slots at or above the active
            ' count are not touched here and keep their previous state.
            Dim intIndex As Integer = 0
            For Each lightItem As KeyValuePair(Of String, Light) In mobjActiveLights
                Dim lightTemp As Microsoft.DirectX.Direct3D.Light = Graphics.mobjDevice.Lights(intIndex)
                ' Copies the stored description into the device light at this slot. Later edits to
                ' D3DLight reach the device only on the next call.
                lightTemp.FromLight(lightItem.Value.D3DLight)
                Graphics.mobjDevice.Lights(intIndex).Enabled = True
                Graphics.mobjDevice.Lights(intIndex).Update()
                intIndex += 1
            Next lightItem
            ' Also succeeds with no active lights, in which case no slot is touched.
            Return True
        Else
            Return False
        End If

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: SetActiveLight
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Toggles the active state of a light
    ''' </summary>
    ''' <param name="Name">The name of the light</param>
    ''' <param name="Value">If the light shall be active or not</param>
    ''' <returns>True if successfull, otherwise false</returns>
    ''' ----------------------------------------------------------------------------
    Public Function SetActiveLight(ByVal Name As String, ByVal Value As Boolean) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjLights.ContainsKey(Name) Then Return False

        ' Sets the flag only. Neither the active dictionary nor the device cap is checked, unlike
        ' Light.SetActive.
        mobjLights.Item(Name).mblnActive = Value
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveAllLights
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes all lights from storage
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub RemoveAllLights(Optional ByVal RemoveActiveLights As Boolean = False)

        ' With the default False, the active list keeps its lights and UpdateActiveLights still
        ' sends them to the device. mstrCurrentLight is also kept.
        mobjLights.Clear()
        If RemoveActiveLights = True Then
            RemoveAllActiveLights()
        End If

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveAllActiveLights
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes all active lights
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub RemoveAllActiveLights()

        mobjActiveLights.Clear()

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetNumberOfLights
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the number of lights in storage
    ''' </summary>
    ''' <returns>Total number of objects</returns>
    ''' ----------------------------------------------------------------------------  
    Public Function GetNumberOfLights() As Integer

        Return mobjLights.Count

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetNumberOfActiveLights
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the number of active lights.
    ''' </summary>
    ''' <returns>Number of active lights</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetNumberOfActiveLights() As Integer

        Return mobjActiveLights.Count

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetCurrentLight
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a reference to the current light
    ''' </summary>
    ''' <returns>The requested Light object</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetCurrentLight() As Light

        ' Nothing is returned when the current name is no longer a key, for example after
        ' RemoveAllLights.
        If Not mobjLights.ContainsKey(mstrCurrentLight) Then Return Nothing

        Return mobjLights.Item(mstrCurrentLight)

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: SetCurrentLight
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the current light to a specific light from storage
    ''' </summary>
    ''' <param name="Name">The name of the light</param>
    ''' <returns>True in case of success, otherwise false</returns>
    ''' ----------------------------------------------------------------------------
    Public Function SetCurrentLight(ByVal Name As String) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjLights.ContainsKey(Name) Then Return False

        mstrCurrentLight = Name
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveLight
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes a light from storage
    ''' </summary>
    ''' <param name="Name">The name of the light</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function RemoveLight(ByVal Name As String) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjLights.ContainsKey(Name) Then Return False

        ' The current-light name and the active entry are cleared first, so neither refers to a
        ' name that is no longer stored.
        If Name = mstrCurrentLight Then mstrCurrentLight = String.Empty
        If mobjActiveLights.ContainsKey(Name) Then mobjActiveLights.Remove(Name)

        mobjLights.Remove(Name)

        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: AddLight
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds a new light
    ''' </summary>
    ''' <param name="Name">Name of the object</param>
    ''' <param name="Value">The light description as Light class</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function AddLight(ByVal Name As String, ByVal Value As Light) As Boolean

        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) Then Return False

        Value.mstrName = Name
        ' An already active light joins the active list here without the MaxActiveLights check
        ' that SetActive makes.
        If Value.mblnActive Then mobjActiveLights.Add(Name, Value)
        mobjLights.Add(Name, Value)

        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: SetLight
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Modifies an existing light
    ''' </summary>
    ''' <param name="Name">The name of the object</param>
    ''' <param name="Value">The new light description as Light class</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function SetLight(ByVal Name As String, ByVal Value As Light) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjLights.ContainsKey(Name) Then Return False

        ' Only the stored object and Value's own name change. The active list may still hold the
        ' previous object under this name.
        mobjLights.Item(Name) = Value
        If Value IsNot Nothing Then Value.mstrName = Name

        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetLight
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Reads the Light class 
    ''' </summary>
    ''' <param name="Name">The name of the object</param>
    ''' <param name="Value">Returns a reference to the Light class</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetLight(ByVal Name As String, ByRef Value As Light) As Boolean

        If Name Is Nothing Then Return False
        If Not mobjLights.ContainsKey(Name) Then Return False

        Value = mobjLights.Item(Name)
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: SetAmbientLighting
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the overall ambient lighting (as the Color struct of .NET)
    ''' </summary>
    ''' <param name="Color">New Ambient Lighting, as a .NET color struct</param>
    ''' <returns>True if success, otherwise false</returns>
    ''' ----------------------------------------------------------------------------
    Public Function SetAmbientLighting(ByVal Color As System.Drawing.Color) As Boolean

        If Graphics.mblnHasBeenInit = False Then Return False

        ' Written to the device render state only; this module keeps no copy.
        Graphics.mobjDevice.RenderState.Ambient = Color

        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetAmbientLighting
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the overall ambient lighting (as the Color struct of .NET)
    ''' </summary>
    ''' <param name="Value">Returns a reference to the Color value</param>
    ''' <returns>True if success, otherwise false</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetAmbientLighting(ByRef Value As System.Drawing.Color) As Boolean

        If Graphics.mblnHasBeenInit = False Then Return False

        ' Read back from the device, so this returns False before initialization rather than a
        ' stored value.
        Value = Graphics.mobjDevice.RenderState.Ambient

        Return True

    End Function

End Module
