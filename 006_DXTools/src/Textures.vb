' Keeps Direct3D textures of every kind in one module-wide dictionary of BaseTexture keyed by
' name, and binds them to texture stages of the current device. Members that need a device look up
' Graphics.mstrCurrentDevice in mobjDevices, report a missing one through General.SpecifyError and
' return False or Nothing. The LoadTexture overloads only create textures and never store them, so
' the result must go through AddTexture before ApplyTexture or the lookups can find it by name.
' One fixed GUID string acts as a reserved name: ApplyTexture treats it like Nothing and clears
' the stage, while AddTexture, CreateRenderTargetTexture and TextureExists refuse it.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Guid
Imports DXTools.General
Imports System.IO

'''<group>Textures</group>
'''<summary>Collection of functions and members for use with textures.</summary>
Public Module Textures
#Region " Variables "
    ' Vars
    Friend mobjTextures As New Dictionary(Of String, BaseTexture)
#End Region

    ''' <summary>
    ''' Returns False without touching the device when it is uninitialised or the name is not
    ''' stored. Stage goes unchecked to SetTexture.
    ''' </summary>
    Public Function ApplyTexture(ByVal Stage As Integer, ByVal Name As String) As Boolean
        If mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) = False Then
            General.SpecifyError("DXTools.Textures.ApplyTexture", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices.Item(Graphics.mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            ' The reserved name, or Nothing, unbinds whatever texture the stage held, and this
            ' counts as success.
            If Name = "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}" Or Name Is Nothing Then
                .mobjDevice.SetTexture(Stage, Nothing)
                Return True
            Else
                If mobjTextures.ContainsKey(Name) = False Then Return False
                .mobjDevice.SetTexture(Stage, mobjTextures.Item(Name))
                Return True
            End If
        End With
    End Function
    ''' <summary>
    ''' Binds the given object directly, so it need not be in the dictionary; passing Nothing clears
    ''' the stage.
    ''' </summary>
    Public Function ApplyTexture(ByVal Stage As Integer, ByVal Texture As Texture) As Boolean
        If mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) = False Then
            General.SpecifyError("DXTools.Textures.ApplyTexture", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices.Item(Graphics.mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.SetTexture(Stage, Texture)
            Return True
        End With
    End Function
    ''' <summary>
    ''' Like ChangeSurfaceName, this moves the same object to a new key. It also rejects Nothing for
    ''' either name, so Dictionary never receives a null key.
    ''' </summary>
    Public Function ChangeTextureName(ByRef Name As String, ByVal Value As String) As Boolean
        If Name Is Nothing Then Return False
        If Value Is Nothing Then Return False
        If mobjTextures.ContainsKey(Name) = False Then Return False
        If mobjTextures.ContainsKey(Value) = True Then Return False
        Dim ObjTemp As BaseTexture = mobjTextures.Item(Name)
        mobjTextures.Remove(Name)
        mobjTextures.Add(Value, ObjTemp)
        Return True
    End Function
    ''' <summary>
    ''' An empty dictionary yields a zero-length array, not Nothing.
    ''' </summary>
    Public Function GetTextureNames(ByRef Names() As String) As Boolean
        Names = Nothing
        ReDim Names(0 To mobjTextures.Count - 1)
        mobjTextures.Keys.CopyTo(Names, 0)
        Return True
    End Function
    ''' <summary>
    ''' These explicit-device overloads ignore the current device and the dictionary, and let loader
    ''' exceptions reach the caller. Zeros for size and mip levels and Format.Unknown leave those
    ''' choices to TextureLoader, the managed pool keeps a copy in system memory, and Color.Black
    ''' makes opaque black pixels transparent.
    ''' </summary>
    Public Function LoadTexture(ByVal Device As Device, ByVal File As String) As Texture
        Return TextureLoader.FromFile(Device, File, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.None, Filter.None, Color.Black.ToArgb)
    End Function
    Public Function LoadTexture(ByVal Device As Device, ByVal File As String, ByVal ColorKey As Color) As Texture
        Return TextureLoader.FromFile(Device, File, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.None, Filter.None, ColorKey.ToArgb)
    End Function
    ''' <summary>
    ''' One Filter value is used both for the image and for its mipmaps.
    ''' </summary>
    Public Function LoadTexture(ByVal Device As Device, ByVal File As String, ByVal Filter As Filter) As Texture
        Return TextureLoader.FromFile(Device, File, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter, Filter, Color.Black.ToArgb)
    End Function
    Public Function LoadTexture(ByVal Device As Device, ByVal File As String, ByVal Filter As Filter, ByVal ColorKey As Color) As Texture
        Return TextureLoader.FromFile(Device, File, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter, Filter, ColorKey.ToArgb)
    End Function
    ''' <summary>
    ''' Info is filled by the loader with the source image's width, height, format and similar data.
    ''' </summary>
    Public Function LoadTexture(ByVal Device As Device, ByVal File As String, ByRef Info As ImageInformation) As Texture
        Return TextureLoader.FromFile(Device, File, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.None, Filter.None, Color.Black.ToArgb, Info)
    End Function
    Public Function LoadTexture(ByVal Device As Device, ByVal File As String, ByVal ColorKey As Color, ByRef Info As ImageInformation) As Texture
        Return TextureLoader.FromFile(Device, File, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.None, Filter.None, ColorKey.ToArgb, Info)
    End Function
    Public Function LoadTexture(ByVal Device As Device, ByVal File As String, ByVal Filter As Filter, ByRef Info As ImageInformation) As Texture
        Return TextureLoader.FromFile(Device, File, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter, Filter, Color.Black.ToArgb, Info)
    End Function
    Public Function LoadTexture(ByVal Device As Device, ByVal File As String, ByVal Filter As Filter, ByVal ColorKey As Color, ByRef Info As ImageInformation) As Texture
        Return TextureLoader.FromFile(Device, File, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter, Filter, ColorKey.ToArgb, Info)
    End Function
    ''' <summary>
    ''' Checks only that the current device is registered, then reads the file's header first, so
    ''' the texture is created at the file's own width, height and format. The default ColorKey 0
    ''' applies no color key, and any failure is reported and returns Nothing.
    ''' </summary>
    Public Function LoadTexture(ByVal Filename As String, Optional ByVal MipLevels As Integer = 0, Optional ByVal Filter As Filter = Direct3D.Filter.Linear, Optional ByVal MipFilter As Filter = Direct3D.Filter.Linear, Optional ByVal ColorKey As Integer = 0) As Texture
        If Graphics.mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            General.SpecifyError("DXTools.Textures.LoadTexture", "A device with that name has not been initilized yet!")
            Return Nothing
        Else
            With Graphics.mobjDevices.Item(mstrCurrentDevice)
                Dim objTexture As Texture
                Try
                    ' A missing or unreadable file throws here, before any texture is created.
                    Dim Info As ImageInformation = TextureLoader.ImageInformationFromFile(Filename)
                    objTexture = TextureLoader.FromFile(.mobjDevice, Filename, Info.Width, Info.Height, MipLevels, Usage.None, Info.Format, Pool.Managed, Filter, MipFilter, ColorKey)
                Catch ex As Exception
                    General.SpecifyError(ex.Source, ex.Message)
                    Return Nothing
                End Try
                Return objTexture
            End With
        End If
    End Function
    ''' <summary>
    ''' Unlike the file-name overload, this passes zero sizes and Format.Unknown, so the loader
    ''' chooses the dimensions and format from the stream's data.
    ''' </summary>
    Public Function LoadTexture(ByVal Stream As Stream, Optional ByVal MipLevels As Integer = 0, Optional ByVal Filter As Filter = Direct3D.Filter.Linear, Optional ByVal MipFilter As Filter = Direct3D.Filter.Linear, Optional ByVal ColorKey As Integer = 0) As Texture
        ' Error Check
        If mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) = False Then
            General.SpecifyError("DXTools.Textures.LoadTexture", "A device with that name has not been initilized yet!")
            Return Nothing
        Else
            ' Get the device object
            With mobjDevices.Item(Graphics.mstrCurrentDevice)
                ' Try to load the texture
                Dim Temp As Texture
                Try
                    Temp = TextureLoader.FromStream(.mobjDevice, Stream, 0, 0, MipLevels, Usage.None, Format.Unknown, Pool.Managed, Filter, MipFilter, ColorKey)
                Catch ex As Exception : General.SpecifyError(ex.Source, ex.Message) : Return Nothing : End Try
                Return Temp
            End With
        End If
    End Function
    Public Function GetNumberOfTextures() As Integer
        Return mobjTextures.Count
    End Function
    ''' <summary>
    ''' Nothing entries are skipped, so a null stored through AddTexture does not stop the loop.
    ''' </summary>
    Public Sub RemoveAllTextures(Optional ByVal CallDispose As Boolean = True)
        If CallDispose = True Then
            For Each m_Temporary As BaseTexture In mobjTextures.Values
                If m_Temporary Is Nothing = False Then m_Temporary.Dispose()
            Next
        End If
        mobjTextures.Clear()
    End Sub
    ''' <summary>
    ''' Disposes by default before removing. Pass False when the texture is still used elsewhere,
    ''' such as bound to a stage or held by other code.
    ''' </summary>
    Public Function RemoveTexture(ByVal Name As String, Optional ByVal CallDispose As Boolean = True) As Boolean
        If Name Is Nothing Then Return False
        If mobjTextures.ContainsKey(Name) = False Then Return False
        If CallDispose = True AndAlso mobjTextures.Item(Name) Is Nothing = False Then mobjTextures.Item(Name).Dispose()
        mobjTextures.Remove(Name)
        Return True
    End Function
    ''' <summary>
    ''' A Nothing value is allowed; only the key is validated.
    ''' </summary>
    Public Function AddTexture(ByVal Name As String, ByVal Value As BaseTexture) As Boolean
        If Name = "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}" Then Return False
        If Name Is Nothing Then Return False
        If mobjTextures.ContainsKey(Name) = True Then Return False
        mobjTextures.Add(Name, Value)
        Return True
    End Function
    ''' <summary>
    ''' Rejects a negative NumLevels. Zero goes to the Texture constructor unchanged, and the size
    ''' is taken as given.
    ''' </summary>
    Public Function CreateRenderTargetTexture(ByVal Name As String, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal NumLevels As Integer = 0) As Boolean
        If mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) = False Then
            General.SpecifyError("DXTools.Textures.CreateRenderTargetTexture", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices.Item(Graphics.mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            If NumLevels < 0 Then Return False
            If Name = "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}" Then Return False
            If Name Is Nothing Then Return False
            If mobjTextures.ContainsKey(Name) = True Then Return False
            Dim m_Temp As Texture
            Try
                ' Render-target usage requires Pool.Default, and the format copies the back buffer
                ' so the texture can replace it as a target.
                m_Temp = New Texture(.mobjDevice, Width, Height, NumLevels, Usage.RenderTarget, .mobjDevice.PresentationParameters.BackBufferFormat, Pool.Default)
            Catch ex As Exception
                General.SpecifyError(ex.Source, ex.Message)
                Return False
            End Try
            mobjTextures.Add(Name, m_Temp)
            Return True
        End With
    End Function
    ''' <summary>
    ''' Any exception during the checks gives False instead of propagating.
    ''' </summary>
    Public Function TextureExists(ByVal Name As String) As Boolean
        Try
            If Name = "{21DB2A97-2A36-4d45-9A94-3F5C95CDD764}" Then Return False
            If Name Is Nothing Then Return False
            Return mobjTextures.ContainsKey(Name)
        Catch
            Return False
        End Try
    End Function
    Public Function GetTexture(ByVal Name As String, ByRef Value As BaseTexture) As Boolean
        Try
            If Name Is Nothing Then Return False
            If mobjTextures.ContainsKey(Name) = False Then Return False
            Value = mobjTextures.Item(Name)
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An entry of another texture type, for example a CubeTexture, returns False and leaves Value
    ''' unchanged.
    ''' </summary>
    Public Function GetTexture(ByVal Name As String, ByRef Value As Texture) As Boolean
        Try
            If Name Is Nothing Then Return False
            If mobjTextures.ContainsKey(Name) = False Then Return False
            If TypeOf (mobjTextures.Item(Name)) Is Texture Then Value = mobjTextures.Item(Name) Else Return False
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Function GetTexture(ByVal Name As String, ByRef Value As CubeTexture) As Boolean
        Try
            If Name Is Nothing Then Return False
            If mobjTextures.ContainsKey(Name) = False Then Return False
            If TypeOf (mobjTextures.Item(Name)) Is CubeTexture Then Value = mobjTextures.Item(Name) Else Return False
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Function GetTexture(ByVal Name As String, ByRef Value As VolumeTexture) As Boolean
        Try
            If Name Is Nothing Then Return False
            If mobjTextures.ContainsKey(Name) = False Then Return False
            If TypeOf (mobjTextures.Item(Name)) Is VolumeTexture Then Value = mobjTextures.Item(Name) Else Return False
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Function ReturnBaseTexture(ByVal Name As String) As BaseTexture
        Try
            If Name Is Nothing Then Return Nothing
            If mobjTextures.ContainsKey(Name) = False Then Return Nothing
            Return mobjTextures.Item(Name)
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing when the name is Nothing or unknown, when the entry is another texture type,
    ''' or when an exception occurs.
    ''' </summary>
    Public Function ReturnTexture(ByVal Name As String) As Texture
        Try
            If Name Is Nothing Then Return Nothing
            If mobjTextures.ContainsKey(Name) = False Then Return Nothing
            If TypeOf (mobjTextures.Item(Name)) Is Texture Then Return DirectCast(mobjTextures.Item(Name), Texture)
        Catch
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Follows ReturnTexture, but keeps only entries that are a CubeTexture.
    ''' </summary>
    Public Function ReturnCubeTexture(ByVal Name As String) As CubeTexture
        Try
            If Name Is Nothing Then Return Nothing
            If mobjTextures.ContainsKey(Name) = False Then Return Nothing
            If TypeOf (mobjTextures.Item(Name)) Is CubeTexture Then Return DirectCast(mobjTextures.Item(Name), CubeTexture)
        Catch
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Follows ReturnTexture, but keeps only entries that are a VolumeTexture.
    ''' </summary>
    Public Function ReturnVolumeTexture(ByVal Name As String) As VolumeTexture
        Try
            If Name Is Nothing Then Return Nothing
            If mobjTextures.ContainsKey(Name) = False Then Return Nothing
            If TypeOf (mobjTextures.Item(Name)) Is VolumeTexture Then Return DirectCast(mobjTextures.Item(Name), VolumeTexture)
        Catch
        End Try
        Return Nothing
    End Function
End Module
