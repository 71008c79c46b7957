' Keeps a named registry of Direct3D light settings and pushes the enabled ones onto a graphics
' device. Light wraps one Direct3D light with a name and an enabled flag. The Lights module holds
' two dictionaries keyed by that name: one for every registered light and one for the enabled
' lights. Add, rename, enable and remove update both together. The per-field setters and getters
' touch only the stored settings, and nothing reaches the device until ApplyEnabledLights copies
' the enabled lights into its light slots. Device calls look up a GraphicsDevice in
' Graphics.mobjDevices, defaulting to Graphics.mstrCurrentDevice.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Wraps a Direct3D light in Light together with the name it is registered under in the Lights module
''' and an enabled flag. Lights keeps it in its dictionaries by that name.
''' </summary>
Public Class Light
    'This class used to be passable as the LIGHT type of MS's DX9.
    ' That was a big mistake, that since then has been corrected.
    ' This is the new LIGHT class... yes, the class name is EXACTLY
    ' the same as a DirectX Structure name... hey, just "ADAPT and 
    ' OVERCOME" this issue! Oh yea, I created this years ago, and
    ' just now got around to moving it from old DX code, over to 
    ' the new DX9.


    'This is the DX light
    Public Light As New Microsoft.DirectX.Direct3D.Light()

    'Internal
    Friend mstrName As String
    ''' <summary>
    ''' Should match whether this light's name is in Lights.mobjEnabledLights, because the module's
    ''' methods set both together. Assigning this field on its own leaves ApplyEnabledLights reading
    ''' the dictionary, not the flag.
    ''' </summary>
    Friend mblnEnabled As Boolean = False
    'Public
    Public Function IsActive() As Boolean
        Return mblnEnabled
    End Function
    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then Throw New ArgumentNullException("Value")
            ' Empty or whitespace-only names are refused with the same exception as Nothing, so
            ' every key set through this property has at least one non-space character.
            If Value.Trim = String.Empty Then Throw New ArgumentNullException("Value")
            ' A name already registered to this same object passes the check, so reassigning the
            ' current name is allowed; it is removed and re-added below.
            If Not Lights.mobjLights Is Nothing AndAlso Lights.mobjLights.ContainsKey(Value) _
                AndAlso Not Lights.mobjLights.Item(Value) Is Me Then
                Throw New ArgumentException("A light with that name already exists.", "Value")
            End If

            'Prevent Memory Leaks... and also mess with the System to
            ' to a very (very) high magnitude... by "Cleaning-Up" the 
            ' orphan name...
            If Not Lights.mobjLights Is Nothing Then

                ' mstrName is Nothing for a Light that was never registered, so the first
                ' assignment skips removal and only adds. Setting Name on a new, unregistered
                ' Light therefore registers it in the module.
                If Not mstrName Is Nothing Then
                    'Remove the bad name
                    If Lights.mobjLights.ContainsKey(mstrName) = True Then
                        Lights.mobjLights.Remove(mstrName)
                    End If

                    ' The enabled entry is removed only when the flag says it should be there, so
                    ' a disabled light's rename does not touch the enabled dictionary.
                    If mblnEnabled = True And Lights.mobjEnabledLights.ContainsKey(mstrName) Then
                        Lights.mobjEnabledLights.Remove(mstrName)
                    End If

                End If

            End If

            'Make the name change
            mstrName = Value

            ' A name held by another light was refused above, so this Add cannot throw.
            If Not Lights.mobjLights Is Nothing Then
                'Assign new name
                Lights.mobjLights.Add(mstrName, Me)
                ' Renaming carries the enabled state over: an enabled light renamed from Sun to
                ' Moon ends up keyed by Moon in both dictionaries. Unlike ChangeLightName, this
                ' does not move the module's current-light name.
                If mblnEnabled = True Then
                    Lights.mobjEnabledLights.Add(mstrName, Me)
                End If
            End If

        End Set
    End Property
End Class
''' <summary>
''' Holds the registry shared with Light.Name and the device helpers; every member here reads or
''' writes these module-level fields.
''' </summary>
Public Module Lights
    'A Dictionary of all lights that have been configured with this
    ' class
    Friend mobjLights As New System.Collections.Generic.Dictionary(Of _
                   System.String, Light)
    ''' <summary>
    ''' Lights added or switched on with their enabled flag True, keyed like mobjLights.
    ''' ApplyEnabledLights reads only this dictionary, so its count decides how many device light
    ''' slots are filled.
    ''' </summary>
    Friend mobjEnabledLights As New System.Collections.Generic.Dictionary(Of _
                                System.String, Light)
    'A Dictionary of all enabled lights (used when culling some lights from 
    ' several other lights, or when limiting light rendering (may use this
    ' when using smaller specs then the general 9-level Direct3D specification)


    'A variable to hold the current Light this API is modifying
    Friend mstrCurrentLight As String = String.Empty

    'Is Lighting Enabled?
    Public Function EnableLighting(ByVal LightingOn As Boolean) As Boolean
        ' Overloads without a device name act on Graphics.mstrCurrentDevice and otherwise behave
        ' exactly like the named versions.
        Return EnableLighting(Graphics.mstrCurrentDevice, LightingOn)
    End Function
    Public Function EnableSpecular(ByVal SpecularOn As Boolean) As Boolean
        Return EnableSpecular(Graphics.mstrCurrentDevice, SpecularOn)
    End Function

    'Lighting Enabled
    Public Function EnableLighting(ByVal Name As String, ByVal LightingOn As Boolean) As Boolean
        ' An unknown device name is reported through General.SpecifyError and returns False. A
        ' known device that is not yet initialized returns False without a report. Every device
        ' method in this module uses these same two checks.
        If Graphics.mobjDevices.ContainsKey(Name) = False Then
            General.SpecifyError("DXTools.Lights.EnableLighting", _
                "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim aDevice As GraphicsDevice
        aDevice = Graphics.mobjDevices.Item(Name)
        If aDevice.mblnHasBeenInit = False Then Return False

        ' Written straight to the device render state; nothing is cached here, so
        ' IsLightingEnabled reads it back from the device.
        aDevice.mobjDevice.RenderState.Lighting = LightingOn

        Return True
    End Function
    Public Function EnableSpecular(ByVal Name As String, ByVal SpecularOn As Boolean) As Boolean
        If Graphics.mobjDevices.ContainsKey(Name) = False Then
            General.SpecifyError("DXTools.Lights.EnableSpecular", _
                "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim aDevice As GraphicsDevice
        aDevice = Graphics.mobjDevices.Item(Name)
        If aDevice.mblnHasBeenInit = False Then Return False

        aDevice.mobjDevice.RenderState.SpecularEnable = SpecularOn

        Return True
    End Function

    'Determine if lighting i enabled
    Public Function IsLightingEnabled(ByVal Name As String) As Boolean
        If Graphics.mobjDevices.ContainsKey(Name) = False Then
            General.SpecifyError("DXTools.Lights.IsLightingEnabled", _
                "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim aDevice As GraphicsDevice
        aDevice = Graphics.mobjDevices.Item(Name)
        If aDevice.mblnHasBeenInit = False Then Return False

        ' False comes back both when lighting is off and when the device is missing or
        ' uninitialized, so this result alone cannot tell those cases apart.
        Return aDevice.mobjDevice.RenderState.Lighting

    End Function
    Public Function IsLightingEnabled() As Boolean
        Return IsLightingEnabled(Graphics.mstrCurrentDevice)
    End Function

    'Change the name of a Light
    Public Function ChangeLightName(ByRef Name As String, ByVal Value As String) As Boolean
        ' A Nothing Name or Value makes ContainsKey throw ArgumentNullException rather than return
        ' False.
        If mobjLights.ContainsKey(Name) = False Then Return False
        ' Refusing an existing target name keeps the rename from replacing another light's entry.
        If mobjLights.ContainsKey(Value) = True Then Return False

        Dim olighttemp As Light
        olighttemp = mobjLights.Item(Name)
        mobjLights.Remove(Name)
        mobjLights.Add(Value, olighttemp)
        ' The field is written directly instead of through the Name property. At this point the
        ' new key is already in mobjLights, so the property would call Add on an existing key and
        ' throw.
        olighttemp.mstrName = Value
        If mobjEnabledLights.ContainsKey(Name) = True Then
            mobjEnabledLights.Remove(Name)
            mobjEnabledLights.Add(Value, olighttemp)
        End If
        ' Keeps the current-light selection pointing at the same object after the rename.
        If mstrCurrentLight = Name Then mstrCurrentLight = Value
        Return True

    End Function
    Public Function GetLightNames(ByRef Names() As String) As Boolean
        'fill this dynamic array with all the names of any Light in the System
        Names = Nothing
        ' With no lights this is ReDim Names(-1), an empty array, and True is still returned. The
        ' order of names follows the dictionary's key enumeration.
        ReDim Names(mobjLights.Count - 1)
        mobjLights.Keys.CopyTo(Names, 0)
        Return True
    End Function

    'Turn them all on! {This version uses the Device: "Current"}
    Public Function ApplyEnabledLights() As Boolean
        If Not Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) Then

            General.SpecifyError("DXTools.Lights.ApplyEnabledLights", _
                    "A device with that name has not been initilized yet!")

            Return False
        End If
        Dim alight As Light
        Dim mydevice As GraphicsDevice
        mydevice = Graphics.mobjDevices.Item(Graphics.mstrCurrentDevice)
        If mydevice.mblnHasBeenInit = False Then Return False
        Dim ioffset As Int32 = 0

        Dim mobjLight As Microsoft.DirectX.Direct3D.Light

        ' Enabled lights fill device slots 0, 1, 2 and so on in the dictionary's enumeration
        ' order, so three enabled lights occupy slots 0 to 2. Slots past the last enabled light
        ' are not changed by this call and keep what they held before.
        For Each alight In mobjEnabledLights.Values

            ' Each field is copied separately onto the device's light object, and Update is called
            ' only after all of them are set so the device receives the complete set.
            mobjLight = mydevice.mobjDevice.Lights.Item(ioffset)
            mobjLight.Ambient = alight.Light.Ambient
            mobjLight.Attenuation0 = alight.Light.Attenuation0
            mobjLight.Attenuation1 = alight.Light.Attenuation1
            mobjLight.Attenuation2 = alight.Light.Attenuation2
            mobjLight.Diffuse = alight.Light.Diffuse
            mobjLight.Direction = alight.Light.Direction
            mobjLight.Falloff = alight.Light.Falloff
            mobjLight.InnerConeAngle = alight.Light.InnerConeAngle
            mobjLight.OuterConeAngle = alight.Light.OuterConeAngle
            mobjLight.Position = alight.Light.Position
            mobjLight.Range = alight.Light.Range
            mobjLight.Specular = alight.Light.Specular
            mobjLight.Type = alight.Light.Type
            ' Enabled is forced to True here because membership in mobjEnabledLights is what
            ' selected this light.
            mobjLight.Enabled = True
            mobjLight.Update()
            mobjLight = Nothing
            ioffset += 1
        Next


        Return True

    End Function
    Public Function SetLightEnabled(ByVal Name As String, ByVal Value As Boolean) As Boolean
        If mobjLights.ContainsKey(Name) = False Then
            Return False
        End If

        ' Enabling uses Item assignment, which adds or replaces, so enabling twice does not throw.
        ' Disabling uses Remove, which just returns False for an absent key.
        mobjLights.Item(Name).mblnEnabled = Value
        If Value = True Then
            mobjEnabledLights.Item(Name) = mobjLights.Item(Name)
        Else
            mobjEnabledLights.Remove(Name)
        End If
        Return True
    End Function
    Public Sub RemoveAllLights(Optional ByVal RemoveEnabledLights As Boolean = False)
        ' With the default False, mobjEnabledLights keeps its entries, so ApplyEnabledLights still
        ' uploads them even though GetLight no longer finds them. mstrCurrentLight is not cleared
        ' either.
        mobjLights.Clear()
        If RemoveEnabledLights = True Then
            RemoveAllEnabledLights()
        End If
    End Sub
    Public Sub RemoveAllEnabledLights()
        mobjEnabledLights.Clear()
    End Sub
    Public Function GetNumberOfLights() As Int32
        Return mobjLights.Count
    End Function
    Public Function GetNumberOfEnabledLights() As Int32
        Return mobjEnabledLights.Count
    End Function
    Public Function GetCurrentLight() As Light
        ' Returns Nothing when the stored current name is not registered, for example after
        ' RemoveLight cleared it or RemoveAllLights emptied the registry.
        If mobjLights.ContainsKey(mstrCurrentLight) = False Then
            Return Nothing
        Else
            Return mobjLights.Item(mstrCurrentLight)
        End If
    End Function
    Public Function SetAmbientLighting(ByVal Color As System.Drawing.Color) As Boolean
        Return SetAmbientLighting(Graphics.mstrCurrentDevice, Color)
    End Function
    Public Function SetAmbientLighting(ByVal Name As String, _
                        ByVal Color As System.Drawing.Color) As Boolean
        If Graphics.mobjDevices.ContainsKey(Name) = False Then
            General.SpecifyError("DXTools.Lights.SetAmbientLighting", _
                                    "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim aDevice As GraphicsDevice
        aDevice = Graphics.mobjDevices.Item(Name)
        If aDevice.mblnHasBeenInit = False Then Return False

        ' Ambient is a device render state, not a registered light, so it applies whatever the
        ' enabled-light list holds.
        aDevice.mobjDevice.RenderState.Ambient = Color

        Return True
    End Function
    ''' <summary>
    ''' Only the current device is read; on failure Value is left as the caller passed it.
    ''' </summary>
    Public Function GetAmbientLighting(ByRef Value As System.Drawing.Color) As Boolean
        If Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) = False Then
            General.SpecifyError("DXTools.Lights.GetAmbientLighting", _
                                    "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim aDevice As GraphicsDevice
        aDevice = Graphics.mobjDevices.Item(Graphics.mstrCurrentDevice)
        If aDevice.mblnHasBeenInit = False Then Return False

        Value = aDevice.mobjDevice.RenderState.Ambient
        Return True

    End Function
    Public Function SetCurrentLight(ByVal Name As String) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False
        ' The selection is stored by name, not by object, which is why ChangeLightName and
        ' RemoveLight update or clear it.
        mstrCurrentLight = Name
        Return True
    End Function
    Public Function RemoveLight(ByVal Name As String) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        ' Clearing the selection first makes GetCurrentLight return Nothing instead of looking up
        ' a removed name.
        If Name = mstrCurrentLight Then mstrCurrentLight = String.Empty
        If mobjEnabledLights.ContainsKey(Name) = True Then
            mobjEnabledLights.Remove(Name)
        End If
        mobjLights.Remove(Name)
        Return True


    End Function
    Public Function AddLight(ByVal Name As String, ByVal Value As Microsoft.DirectX.Direct3D.Light, _
                                Optional ByVal Enabled As Boolean = False) As Boolean

        ' A Nothing or duplicate name returns False with nothing changed. The wrapper goes into
        ' the enabled dictionary only when Enabled is True, and it reaches the device on the next
        ' ApplyEnabledLights.
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = True Then Return False

        Dim olightitem As Light = New Light
        ' Fields are set directly instead of through Name, because the property would register the
        ' light itself and the Add below would then meet a duplicate key.
        olightitem.mstrName = Name
        olightitem.Light = Value
        olightitem.mblnEnabled = Enabled
        If olightitem.mblnEnabled = True Then
            mobjEnabledLights.Add(Name, olightitem)
        End If
        mobjLights.Add(Name, olightitem)
        Return True
    End Function
    Public Function AddLight(ByVal Name As String, ByVal Value As Light) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = True Then Return False

        ' A Nothing Value makes this line throw NullReferenceException. If Value is already
        ' registered under another name, that entry stays, so one object can then sit under two
        ' keys while its Name reports only the new one.
        Value.mstrName = Name
        If Value.mblnEnabled = True Then
            mobjEnabledLights.Add(Name, Value)
        End If
        mobjLights.Add(Name, Value)
        Return True
    End Function
    Public Function SetLight(ByVal Name As String, ByVal Value As Light) As Boolean

        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False
        ' Value may be Nothing; the entry then holds Nothing and is dropped from the enabled list.
        mobjLights.Item(Name) = Value
        ' The old entry's enabled state is discarded and rebuilt from Value's own flag, so an
        ' enabled light replaced by a disabled one stops being applied.
        mobjEnabledLights.Remove(Name)
        If Not Value Is Nothing Then
            Value.mstrName = Name
            If Value.mblnEnabled = True Then mobjEnabledLights.Add(Name, Value)
        End If

        Return True

    End Function
    Public Function SetLightPosition(ByVal Name As String, ByVal Value As Microsoft.DirectX.Vector3) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        ' The per-field setters change only the stored settings. The device sees the change after
        ' the next ApplyEnabledLights, and only if the light is enabled.
        mobjLights.Item(Name).Light.Position = Value
        Return True
    End Function
    Public Function SetLightDirection(ByVal Name As String, ByVal Value As Microsoft.DirectX.Vector3) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        mobjLights.Item(Name).Light.Direction = Value
        Return True
    End Function
    Public Function SetLightRange(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        mobjLights.Item(Name).Light.Range = Value
        Return True
    End Function
    Public Function SetLightAttenuation0(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        mobjLights.Item(Name).Light.Attenuation0 = Value
        Return True
    End Function
    Public Function SetLightAttenuation1(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        mobjLights.Item(Name).Light.Attenuation1 = Value
        Return True
    End Function
    Public Function SetLightAttenuation2(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        mobjLights.Item(Name).Light.Attenuation2 = Value
        Return True
    End Function
    Public Function SetLightInnerConeAngle(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        mobjLights.Item(Name).Light.InnerConeAngle = Value
        Return True
    End Function
    Public Function SetLightOuterConeAngle(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        mobjLights.Item(Name).Light.OuterConeAngle = Value
        Return True
    End Function
    Public Function SetLightFalloff(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        mobjLights.Item(Name).Light.Falloff = Value
        Return True
    End Function
    Public Function SetLightAttenuation(ByVal Name As String, _
                        ByVal Value0 As Single, _
                        ByVal Value1 As Single, _
                        ByVal Value2 As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        ' All three terms are written in one call; the single-term setters above change one and
        ' leave the other two as they were.
        mobjLights.Item(Name).Light.Attenuation0 = Value0
        mobjLights.Item(Name).Light.Attenuation1 = Value1
        mobjLights.Item(Name).Light.Attenuation2 = Value2
        Return True
    End Function

    'Properties:->{
    Public Function GetLightPosition(ByVal Name As String, ByRef Value As Microsoft.DirectX.Vector3) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        ' The getters leave Value untouched when they return False, so the result must be checked
        ' before the value is used.
        Value = mobjLights.Item(Name).Light.Position
        Return True
    End Function
    Public Function GetLightDirection(ByVal Name As String, ByRef Value As Microsoft.DirectX.Vector3) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Value = mobjLights.Item(Name).Light.Direction
        Return True
    End Function
    Public Function GetLightRange(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Value = mobjLights.Item(Name).Light.Range
        Return True
    End Function
    Public Function GetLightAttenuation0(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Value = mobjLights.Item(Name).Light.Attenuation0
        Return True
    End Function
    Public Function GetLightAttenuation1(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Value = mobjLights.Item(Name).Light.Attenuation1
        Return True
    End Function
    Public Function GetLightAttenuation2(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Value = mobjLights.Item(Name).Light.Attenuation2
        Return True
    End Function
    Public Function GetLightInnerConeAngle(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Value = mobjLights.Item(Name).Light.InnerConeAngle
        Return True
    End Function
    Public Function GetLightOuterConeAngle(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Value = mobjLights.Item(Name).Light.OuterConeAngle
        Return True
    End Function
    Public Function GetLightFalloff(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Value = mobjLights.Item(Name).Light.Falloff
        Return True
    End Function
    Public Function GetLightAttenuation(ByVal Name As String, _
                        ByRef Attenuation0 As Single, _
                        ByRef Attenuation1 As Single, _
                        ByRef Attenuation2 As Single) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        Attenuation0 = mobjLights.Item(Name).Light.Attenuation0
        Attenuation1 = mobjLights.Item(Name).Light.Attenuation1
        Attenuation2 = mobjLights.Item(Name).Light.Attenuation2
        Return True
    End Function
    Public Function GetLight(ByVal Name As String, ByRef Value As Light) As Boolean
        If Name Is Nothing Then Return False
        If mobjLights.ContainsKey(Name) = False Then Return False

        ' Returns the registered wrapper itself, not a copy, so edits through it change the
        ' registry entry. Assigning its Name property renames it in both dictionaries.
        Value = mobjLights.Item(Name)
        Return True
    End Function
    'Return Traits{
    Public Function ReturnLight(ByVal Name As String) As Light
        ' Same lookup as GetLight, but a missing or Nothing name is signalled by returning
        ' Nothing.
        If Name Is Nothing Then Return Nothing
        If mobjLights.ContainsKey(Name) = False Then Return Nothing

        Return mobjLights.Item(Name)

    End Function
End Module
