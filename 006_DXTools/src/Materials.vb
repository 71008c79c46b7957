' Keeps a name-keyed table of Direct3D materials plus the name of one current material, and pushes
' materials onto graphics devices from the shared device table. Adding, renaming, editing and
' removing touch only the table. SetCurrentMaterial, ApplyMaterial and GetDeviceMaterial look up a
' device by the current device name or a given one, require its init flag, then read or write the
' device's Material. Most name parameters accept the CURRENTMATERIAL constant, which is swapped
' for the current name before the lookup.
Imports Microsoft.DirectX.Direct3D


Public Module Materials

    ''' <summary>
    ''' Keys use the default case-sensitive comparer, so "Red" and "red" are separate entries.
    ''' </summary>
    Friend mobjMaterials As New Dictionary(Of String, Material)
    ''' <summary>
    ''' Name of the current material, String.Empty when none is chosen; GetCurrentMaterial checks it
    ''' against the table before returning it.
    ''' </summary>
    Friend mstrCurrentMaterial As String = String.Empty
    ''' <summary>
    ''' Sentinel accepted in place of a material name to mean whichever material is current.
    ''' </summary>
    Public Const CURRENTMATERIAL As String = "{F87014B2-BE03-4282-A7FF-24033E9F60C9}"


    ''' <summary>
    ''' Puts the given Material straight on the current device without touching the table or the
    ''' current name. SpecifyError is called only when no device has the current device name; an
    ''' uninitialised device just returns False.
    ''' </summary>
    Public Function SetCurrentMaterial(ByVal Material As Microsoft.DirectX.Direct3D.Material) As Boolean

        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.Materials.SetCurrentMaterial", "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim mobjDevice As GraphicsDevice

        mobjDevice = mobjDevices.Item(mstrCurrentDevice)

        If mobjDevice.mblnHasBeenInit = False Then
            Return False
        End If

        mobjDevice.mobjDevice.Material = Material

        Return True

    End Function

    ''' <summary>
    ''' Moves the same Material to a new key, and fails with no change if the old name is missing or
    ''' the new one is taken. Since Name is ByRef, passing CURRENTMATERIAL leaves the caller's
    ''' variable holding the resolved name.
    ''' </summary>
    Public Function ChangeMaterialName(ByRef Name As String, ByVal Value As String) As Boolean

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = False Then Return False
        If mobjMaterials.ContainsKey(Value) = True Then Return False

        Dim tmpMaterial As Material = mobjMaterials.Item(Name)
        mobjMaterials.Remove(Name)
        mobjMaterials.Add(Value, tmpMaterial)

        Return True

    End Function

    ''' <summary>
    ''' With an empty table the bounds 0 To -1 give a zero-length array, not Nothing; always returns
    ''' True.
    ''' </summary>
    Public Function GetMaterialNames(ByRef Names() As String) As Boolean

        Names = Nothing
        ReDim Names(0 To (mobjMaterials.Count - 1))
        mobjMaterials.Keys.CopyTo(Names, 0)

        Return True

    End Function

    Public Function GetCurrentMaterial() As String

        If mobjMaterials.ContainsKey(mstrCurrentMaterial) = False Then
            Return Nothing
        Else
            Return mstrCurrentMaterial
        End If

    End Function

    ''' <summary>
    ''' Makes a stored material current and, unless ApplyMaterial is False, puts it on the current
    ''' device. The device lookup runs first, so a missing device fails even when nothing is to be
    ''' applied. The current name is set before the init check, so a False from an uninitialised
    ''' device still leaves Name current.
    ''' </summary>
    Public Function SetCurrentMaterial(ByVal Name As String, Optional ByVal ApplyMaterial As Boolean = True) As Boolean

        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.Materials.SetCurrentMaterial", "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim mobjDevice As GraphicsDevice

        mobjDevice = mobjDevices.Item(mstrCurrentDevice)

        If Name = CURRENTMATERIAL Then
            Name = mstrCurrentMaterial
        End If

        If mobjMaterials.ContainsKey(Name) = False Then Return False
        mstrCurrentMaterial = Name

        If ApplyMaterial = True Then
            If mobjDevice.mblnHasBeenInit = False Then
                SpecifyError("", "Graphics have not been init!")
                Return False
            End If

            mobjDevice.mobjDevice.Material = mobjMaterials.Item(Name)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Both single-argument ApplyMaterial overloads target the current device.
    ''' </summary>
    Public Function ApplyMaterial(ByVal Name As String) As Boolean

        Return ApplyMaterial(mstrCurrentDevice, Name)

    End Function


    Public Function ApplyMaterial(ByVal Color As System.Drawing.Color) As Boolean

        Return ApplyMaterial(mstrCurrentDevice, Color)

    End Function


    ''' <summary>
    ''' Applies a stored material to the named device without changing which one is current; the
    ''' name is checked before the init flag.
    ''' </summary>
    Public Function ApplyMaterial(ByVal DeviceName As String, ByVal Name As String) As Boolean

        If mobjDevices.ContainsKey(DeviceName) = False Then
            SpecifyError("DXTools.Materials.ApplyMaterial", "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim mobjDevice As GraphicsDevice

        mobjDevice = mobjDevices.Item(DeviceName)

        If Name = CURRENTMATERIAL Then
            Name = mstrCurrentMaterial
        End If

        If mobjMaterials.ContainsKey(Name) = False Then Return False

        If mobjDevice.mblnHasBeenInit = False Then
            Return False
        End If

        mobjDevice.mobjDevice.Material = mobjMaterials.Item(Name)

        Return True


    End Function


    ''' <summary>
    ''' Builds a temporary Material with Ambient and Diffuse both set to the colour and the other
    ''' fields at their defaults; it is not stored in the table.
    ''' </summary>
    Public Function ApplyMaterial(ByVal DeviceName As String, ByVal Color As System.Drawing.Color) As Boolean

        If mobjDevices.ContainsKey(DeviceName) = False Then
            SpecifyError("DXTools.Materials.ApplyMaterial", "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim mobjDevice As GraphicsDevice

        mobjDevice = mobjDevices.Item(DeviceName)

        If mobjDevice.mblnHasBeenInit = False Then
            Return False
        End If


        Dim tmpMaterial As New Microsoft.DirectX.Direct3D.Material
        tmpMaterial.Ambient = Color
        tmpMaterial.Diffuse = Color

        mobjDevice.mobjDevice.Material = tmpMaterial


        Return True


    End Function

    ''' <summary>
    ''' Sets the given Material as is, after the same device checks.
    ''' </summary>
    Public Function ApplyMaterial(ByVal DeviceName As String, ByVal Material As Microsoft.DirectX.Direct3D.Material) As Boolean

        If mobjDevices.ContainsKey(DeviceName) = False Then
            SpecifyError("DXTools.Materials.ApplyMaterial", "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim mobjDevice As GraphicsDevice

        mobjDevice = mobjDevices.Item(DeviceName)

        If mobjDevice.mblnHasBeenInit = False Then
            Return False
        End If

        mobjDevice.mobjDevice.Material = Material

        Return True

    End Function

    Public Function GetNumberOfMaterials() As Integer

        Return mobjMaterials.Count

    End Function

    ''' <summary>
    ''' Leaves mstrCurrentMaterial as it is; GetCurrentMaterial then returns Nothing because the key
    ''' is gone.
    ''' </summary>
    Public Sub RemoveAllMaterials()

        mobjMaterials.Clear()

    End Sub

    ''' <summary>
    ''' Deleting the current material clears the current name, so the next AddMaterial makes its
    ''' material current.
    ''' </summary>
    Public Function RemoveMaterial(ByVal Name As String) As Boolean

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = False Then Return False

        If Name = mstrCurrentMaterial Then mstrCurrentMaterial = String.Empty
        mobjMaterials.Remove(Name)

        Return True

    End Function

    ''' <summary>
    ''' The first material added while no name is current becomes current, and SetAsCurrent forces
    ''' it. Example: with none current, adding "red" makes "red" current, and adding "blue" with
    ''' SetAsCurrent False keeps "red".
    ''' </summary>
    Public Function AddMaterial(ByVal Name As String, ByVal Material As Microsoft.DirectX.Direct3D.Material, Optional ByVal SetAsCurrent As Boolean = False) As Boolean

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = True Then Return False

        mobjMaterials.Add(Name, Material)

        If mstrCurrentMaterial = String.Empty Then
            mstrCurrentMaterial = Name
        End If

        If SetAsCurrent = True Then
            mstrCurrentMaterial = Name
        End If

        Return True

    End Function

    ''' <summary>
    ''' Emissive and Specular are fixed to white and SpecularSharpness to 1.0; only Diffuse and
    ''' Ambient come from the caller.
    ''' </summary>
    Public Function AddMaterial(ByVal Name As String, ByVal Diffuse As System.Drawing.Color, ByVal Ambient As System.Drawing.Color, Optional ByVal SetAsCurrent As Boolean = False) As Boolean

        Dim tmpMaterial As New Material

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = True Then  'if already created return false
            Return False
        End If

        tmpMaterial.Diffuse = Diffuse
        tmpMaterial.Ambient = Ambient
        tmpMaterial.Emissive = System.Drawing.Color.White
        tmpMaterial.Specular = System.Drawing.Color.White
        tmpMaterial.SpecularSharpness = 1.0F

        'create material and add to collection
        mobjMaterials.Add(Name, tmpMaterial)

        If mstrCurrentMaterial = String.Empty Then
            mstrCurrentMaterial = Name
        End If

        If SetAsCurrent = True Then
            mstrCurrentMaterial = Name
        End If

        Return True


    End Function

    ''' <summary>
    ''' Only builds and returns the Material; nothing is stored or applied.
    ''' </summary>
    Public Function CreateMaterial(ByVal Diffuse As System.Drawing.Color, ByVal Ambient As System.Drawing.Color, ByVal Emmisive As System.Drawing.Color, ByVal Specular As System.Drawing.Color, ByVal SpecularSharpness As Single) As Microsoft.DirectX.Direct3D.Material

        Dim tmpMaterial As New Material

        tmpMaterial.Diffuse = Diffuse
        tmpMaterial.Ambient = Ambient
        tmpMaterial.Emissive = Emmisive
        tmpMaterial.Specular = Specular
        tmpMaterial.SpecularSharpness = SpecularSharpness

        Return tmpMaterial


    End Function


    ''' <summary>
    ''' As the two-colour overload, but Ambient is white as well.
    ''' </summary>
    Public Function AddMaterial(ByVal Name As String, ByVal Diffuse As System.Drawing.Color, Optional ByVal SetAsCurrent As Boolean = False) As Boolean

        Dim tmpMaterial As New Material

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = True Then  'if already created return false
            Return False
        End If

        tmpMaterial.Diffuse = Diffuse
        tmpMaterial.Ambient = System.Drawing.Color.White
        tmpMaterial.Emissive = System.Drawing.Color.White
        tmpMaterial.Specular = System.Drawing.Color.White
        tmpMaterial.SpecularSharpness = 1.0F

        'create material and add to collection
        mobjMaterials.Add(Name, tmpMaterial)

        If mstrCurrentMaterial = String.Empty Then
            mstrCurrentMaterial = Name
        End If

        If SetAsCurrent = True Then
            mstrCurrentMaterial = Name
        End If

        Return True

    End Function

    ''' <summary>
    ''' Takes every field from the caller, under the same duplicate and current-name rules.
    ''' </summary>
    Public Function AddMaterial(ByVal Name As String, ByVal Diffuse As System.Drawing.Color, ByVal Ambient As System.Drawing.Color, ByVal Emmisive As System.Drawing.Color, ByVal Specular As System.Drawing.Color, ByVal SpecularSharpness As Single, Optional ByVal SetAsCurrent As Boolean = False) As Boolean

        Dim tmpMaterial As New Material

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = True Then  'if already created return false
            Return False
        End If

        tmpMaterial.Diffuse = Diffuse
        tmpMaterial.Ambient = Ambient
        tmpMaterial.Emissive = Emmisive
        tmpMaterial.Specular = Specular
        tmpMaterial.SpecularSharpness = SpecularSharpness

        'create material and add to collection
        mobjMaterials.Add(Name, tmpMaterial)

        If mstrCurrentMaterial = String.Empty Then
            mstrCurrentMaterial = Name
        End If

        If SetAsCurrent = True Then
            mstrCurrentMaterial = Name
        End If

        Return True


    End Function

    ''' <summary>
    ''' On an unknown name Value keeps whatever the caller passed in.
    ''' </summary>
    Public Function GetMaterial(ByVal Name As String, ByRef Value As Microsoft.DirectX.Direct3D.Material) As Boolean

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = False Then Return False

        Value = mobjMaterials.Item(Name)
        Return True

    End Function


    ''' <summary>
    ''' Replaces the stored entry only; a copy already applied to a device stays there until
    ''' ApplyMaterial runs again.
    ''' </summary>
    Public Function SetMaterial(ByVal Name As String, ByVal Value As Microsoft.DirectX.Direct3D.Material) As Boolean

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = False Then Return False

        mobjMaterials.Item(Name) = Value
        Return True

    End Function

    ''' <summary>
    ''' Emissive, Specular and SpecularSharpness come from the stored entry. The edited local is
    ''' written back under the same key so the change is kept in the table.
    ''' </summary>
    Public Function SetMaterial(ByVal Name As String, ByVal Diffuse As System.Drawing.Color, ByVal Ambient As System.Drawing.Color, Optional ByVal SetAsCurrent As Boolean = False) As Boolean

        Dim tmpMaterial As New Material

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = False Then  'if not found return false
            Return False
        End If

        tmpMaterial = mobjMaterials.Item(Name)

        tmpMaterial.Diffuse = Diffuse
        tmpMaterial.Ambient = Ambient
        mobjMaterials.Item(Name) = tmpMaterial

        If SetAsCurrent = True Then
            mstrCurrentMaterial = Name
        End If

        Return True

    End Function

    ''' <summary>
    ''' Unlike AddMaterial, unknown names fail, and no material becomes current unless SetAsCurrent
    ''' is True.
    ''' </summary>
    Public Function SetMaterial(ByVal Name As String, ByVal Diffuse As System.Drawing.Color, ByVal Ambient As System.Drawing.Color, ByVal Emmisive As System.Drawing.Color, ByVal Specular As System.Drawing.Color, ByVal SpecularSharpness As Single, Optional ByVal SetAsCurrent As Boolean = False) As Boolean

        Dim tmpMaterial As New Material

        If Name = CURRENTMATERIAL Then Name = mstrCurrentMaterial

        If mobjMaterials.ContainsKey(Name) = False Then  'if not found return false
            Return False
        End If

        tmpMaterial = mobjMaterials.Item(Name)

        tmpMaterial.Diffuse = Diffuse
        tmpMaterial.Ambient = Ambient
        tmpMaterial.Emissive = Emmisive
        tmpMaterial.Specular = Specular
        tmpMaterial.SpecularSharpness = SpecularSharpness
        mobjMaterials.Item(Name) = tmpMaterial

        If SetAsCurrent = True Then
            mstrCurrentMaterial = Name
        End If

        Return True


    End Function

    ''' <summary>
    ''' Returns what the current device holds now. This can differ from the stored current material
    ''' after a colour or raw Material has been applied.
    ''' </summary>
    Public Function GetDeviceMaterial(ByRef Value As Microsoft.DirectX.Direct3D.Material) As Boolean


        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.Materials.GetDeviceMaterial", "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim mobjDevice As GraphicsDevice

        mobjDevice = mobjDevices.Item(mstrCurrentDevice)

        If mobjDevice.mblnHasBeenInit = False Then
            Return False
        End If

        Value = mobjDevice.mobjDevice.Material

        Return True

    End Function


End Module
