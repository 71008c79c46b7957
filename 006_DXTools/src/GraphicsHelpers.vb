' Helpers that act on the device registered in Graphics.mobjDevices under
' Graphics.mstrCurrentDevice, or under a given name, plus matrix builders and texture-size
' queries. Each function that touches a device does so directly or through an overload, and
' follows the same path: an unknown key calls SpecifyError and returns False, a device whose
' mblnHasBeenInit is False returns False without any message, and otherwise device state is read
' or written and True is returned. The BuildMatrix overloads all funnel into the thirteen-argument
' form, which fills in zero axes and identity bases. Getters hand values back through ByRef
' parameters, which are left untouched whenever False is returned.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTools.Graphics

Public Module GraphicsHelpers
#Region "Capture Screenshot"
    ''' <summary>
    ''' Saves the back buffer of the current device as a screenshot of the specified graphic type
    ''' </summary>
    ''' <param name="Filename">Filename to save to</param>
    ''' <param name="ImageFormat">Graphic format type to save to</param>
    ''' <returns>True if successful, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function CaptureScreenshot(ByVal Filename As String, ByVal ImageFormat As ImageFileFormat) As Boolean
        ' The current device name must already be a key in the registry; an unknown name is
        ' reported through SpecifyError rather than thrown.
        If Graphics.mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.CaptureScreenshot", "A device with that name has not been initilized yet!")
            Return False
        End If
        With Graphics.mobjDevices(Graphics.mstrCurrentDevice)
            ' An uninitialised device fails quietly. A capture is also refused while
            ' mblnBeginScene is set, so it must be taken between scenes, after the frame has been
            ' ended.
            If .mblnHasBeenInit = False Then Return False
            If .mblnBeginScene = True Then Return False

            Try 'Attempt to execute tasks
                With .mobjDevice
                    ' GetBackBuffer(0, 0, Mono) takes the first back buffer of the first swap
                    ' chain. The Using block releases the surface reference even when Save throws.
                    Using objSurface As Direct3D.Surface = .GetBackBuffer(0, 0, BackBufferType.Mono)
                        SurfaceLoader.Save(Filename, ImageFormat, objSurface)
                    End Using
                End With
            Catch ex As Exception 'Use try/catch so we can catch criticl exceptions.
                ' Any failure while fetching or saving, such as an unwritable path, becomes a
                ' False result instead of an exception reaching the caller.
                Return False
            End Try
        End With
        Return True
    End Function

    Public Function CaptureScreenshot(ByVal Filename As String) As Boolean
        ' With no format given, the image is written as a bitmap.
        Return CaptureScreenshot(Filename, ImageFileFormat.Bmp)
    End Function
#End Region

#Region "Matrix Helpers"
    ''' <summary>
    ''' Multiply appends each matrix on the right, and DirectX transforms row vectors, so the steps
    ''' apply in source order: scale, shift by Axis, rotate, add Translation, then Base. Example:
    ''' point (0,0,0), Axis (1,0,0), yaw (RotationY) of pi/2, Translation (5,0,0). The point moves
    ''' to (1,0,0), turns about Y to (0,0,-1), and ends at (5,0,-1).
    ''' </summary>
    Public Function BuildMatrix(ByVal AxisX As Single, ByVal AxisY As Single, ByVal AxisZ As Single, _
    ByVal ScaleX As Single, ByVal ScaleY As Single, ByVal ScaleZ As Single, _
    ByVal TranslationX As Single, ByVal TranslationY As Single, ByVal TranslationZ As Single, _
    ByVal RotationX As Single, ByVal RotationY As Single, ByVal RotationZ As Single, _
    ByVal Base As Matrix) As Matrix
        'We use an identity matrix as a base
        Dim objMatrix As Matrix = Matrix.Identity

        ' Scaling comes first, so the later offsets and translation are not stretched by
        ' ScaleX/Y/Z.
        objMatrix.Multiply(Matrix.Scaling(ScaleX, ScaleY, ScaleZ))
        'The axis is a temporary offset from the (0, 0, 0)
        objMatrix.Multiply(Matrix.Translation(AxisX, AxisY, AxisZ))
        'We rotate the matrix around this temporary axis; yaw turns about Y and pitch about X
        objMatrix.Multiply(Matrix.RotationYawPitchRoll(RotationY, RotationX, RotationZ))

        'Now lets translate back to our real origin coordinates
        objMatrix.Multiply(Matrix.Translation(TranslationX, TranslationY, TranslationZ))

        'And finally apply any transformations to our base matrix
        objMatrix.Multiply(Base)
        ' Base was multiplied last, so its transform acts on the already positioned geometry. For
        ' example, a parent object's matrix places this child relative to the parent.
        Return objMatrix
    End Function

    'Does the same thing as BuildMatrix() without the use of a base matrix
    Public Function BuildMatrix(ByVal AxisX As Single, ByVal AxisY As Single, ByVal AxisZ As Single, _
    ByVal ScaleX As Single, ByVal ScaleY As Single, ByVal ScaleZ As Single, _
    ByVal TranslationX As Single, ByVal TranslationY As Single, ByVal TranslationZ As Single, _
    ByVal RotationX As Single, ByVal RotationY As Single, ByVal RotationZ As Single) As Matrix
        ' Passing Matrix.Identity as Base leaves the composed result unchanged, since any matrix
        ' times identity is itself.
        Return BuildMatrix(AxisX, AxisY, AxisZ, ScaleX, ScaleY, ScaleZ, _
        TranslationX, TranslationY, TranslationZ, RotationX, RotationY, RotationZ, Matrix.Identity)
    End Function

    'Does the same thing as above however it uses vectors
    Public Function BuildMatrix(ByVal Axis As Vector3, ByVal Scale As Vector3, _
    ByVal Translation As Vector3, ByVal Rotation As Vector3, ByVal Base As Matrix) As Matrix
        ' The vector forms pass X, Y and Z through in order, so Rotation.X, .Y and .Z turn about
        ' the same axes as in the scalar form.
        Return BuildMatrix(Axis.X, Axis.Y, Axis.Z, Scale.X, Scale.Y, Scale.Z, _
        Translation.X, Translation.Y, Translation.Z, Rotation.X, Rotation.Y, Rotation.Z, Base)
    End Function

    ''' <summary>
    ''' The vector form without a base, again using an identity Base.
    ''' </summary>
    Public Function BuildMatrix(ByVal Axis As Vector3, ByVal Scale As Vector3, _
    ByVal Translation As Vector3, ByVal Rotation As Vector3) As Matrix
        Return BuildMatrix(Axis.X, Axis.Y, Axis.Z, Scale.X, Scale.Y, Scale.Z, _
        Translation.X, Translation.Y, Translation.Z, Rotation.X, Rotation.Y, Rotation.Z, Matrix.Identity)
    End Function

    ''' <summary>
    ''' A zero axis makes the axis translation an identity step, so rotation happens about the
    ''' origin right after scaling.
    ''' </summary>
    Public Function BuildMatrix(ByVal ScaleX As Single, ByVal ScaleY As Single, ByVal ScaleZ As Single, _
    ByVal TranslationX As Single, ByVal TranslationY As Single, ByVal TranslationZ As Single, _
    ByVal RotationX As Single, ByVal RotationY As Single, ByVal RotationZ As Single, _
    ByVal Base As Matrix) As Matrix
        ' The literal zeros fill AxisX/Y/Z of the full overload.
        Return BuildMatrix(0, 0, 0, ScaleX, ScaleY, ScaleZ, _
        TranslationX, TranslationY, TranslationZ, RotationX, RotationY, RotationZ, Base)
    End Function

    ''' <summary>
    ''' No axis offset and an identity base, so the result is just scale, rotate, translate.
    ''' </summary>
    Public Function BuildMatrix(ByVal ScaleX As Single, ByVal ScaleY As Single, ByVal ScaleZ As Single, _
    ByVal TranslationX As Single, ByVal TranslationY As Single, ByVal TranslationZ As Single, _
    ByVal RotationX As Single, ByVal RotationY As Single, ByVal RotationZ As Single) As Matrix
        Return BuildMatrix(0, 0, 0, ScaleX, ScaleY, ScaleZ, _
        TranslationX, TranslationY, TranslationZ, RotationX, RotationY, RotationZ, Matrix.Identity)
    End Function

    ''' <summary>
    ''' The vector equivalent of the zero-axis form, keeping the caller's Base.
    ''' </summary>
    Public Function BuildMatrix(ByVal Scale As Vector3, ByVal Translation As Vector3, _
    ByVal Rotation As Vector3, ByVal Base As Matrix) As Matrix
        Return BuildMatrix(0, 0, 0, Scale.X, Scale.Y, Scale.Z, _
        Translation.X, Translation.Y, Translation.Z, Rotation.X, Rotation.Y, Rotation.Z, Base)
    End Function

    ''' <summary>
    ''' The simplest form: vector scale, translation and rotation about the origin, with no base.
    ''' </summary>
    Public Function BuildMatrix(ByVal Scale As Vector3, ByVal Translation As Vector3, _
    ByVal Rotation As Vector3) As Matrix
        Return BuildMatrix(0, 0, 0, Scale.X, Scale.Y, Scale.Z, _
        Translation.X, Translation.Y, Translation.Z, Rotation.X, Rotation.Y, Rotation.Z, Matrix.Identity)
    End Function
#End Region

#Region "Texture Sizing"
    ''' <summary>
    ''' Textures.ReturnTexture gives Nothing for a name that has not been loaded; then False is
    ''' returned and Value keeps its old contents.
    ''' </summary>
    Public Function GetTextureWidth(ByVal Name As String, ByRef Value As Integer, _
    Optional ByVal MipMap As Integer = 0) As Boolean
        'First make sure the texture has been loaded
        Dim objTexture As Texture = Textures.ReturnTexture(Name)
        If objTexture Is Nothing Then Return False

        ' MipMap picks the surface level, and each level halves the previous size. A 256-wide
        ' texture reports 256 at level 0 and 64 at level 2. Using releases the surface reference
        ' that GetSurfaceLevel hands out.
        Using objSurface As Direct3D.Surface = objTexture.GetSurfaceLevel(MipMap)
            Value = objSurface.Description.Width
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Same lookup as GetTextureWidth, but reading the surface height.
    ''' </summary>
    Public Function GetTextureHeight(ByVal Name As String, ByRef Value As Integer, _
    Optional ByVal MipMap As Integer = 0) As Boolean
        'First make sure the texture has been loaded
        Dim objTexture As Texture = Textures.ReturnTexture(Name)
        If objTexture Is Nothing Then Return False

        Using objSurface As Direct3D.Surface = objTexture.GetSurfaceLevel(MipMap)
            Value = objSurface.Description.Height
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Reads both dimensions from one surface description, avoiding a second texture lookup and
    ''' surface fetch.
    ''' </summary>
    Public Function GetTextureSize(ByVal Name As String, _
    ByRef Size As Size, Optional ByVal MipMap As Integer = 0) As Boolean
        Dim objTexture As Texture = Textures.ReturnTexture(Name)
        If objTexture Is Nothing Then Return False
        Using objSurface As Direct3D.Surface = objTexture.GetSurfaceLevel(MipMap)
            With objSurface.Description
                Size = New Size(.Width, .Height)
            End With
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Same as the Size overload, but split into two ByRef integers.
    ''' </summary>
    Public Function GetTextureSize(ByVal Name As String, _
    ByRef Width As Integer, ByRef Height As Integer, Optional ByVal MipMap As Integer = 0) As Boolean
        Dim objTexture As Texture = Textures.ReturnTexture(Name)
        If objTexture Is Nothing Then Return False
        Using objSurface As Direct3D.Surface = objTexture.GetSurfaceLevel(MipMap)
            With objSurface.Description
                Width = .Width
                Height = .Height
            End With
        End Using
        Return True
    End Function
#End Region

#Region "Set Texture Transform"
    ''' <summary>
    ''' Sets the texture-transform flags of a single texture stage on the current device. Stage
    ''' indexes the device's TextureState collection directly.
    ''' </summary>
    Public Function SetTextureTransform(ByVal Stage As Integer, ByVal Value As TextureTransform) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetTextureTransform", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.TextureState(Stage).TextureTransform = Value
        End With
        Return True
    End Function

    ''' <summary>
    ''' Reads back the texture-transform flags of the given stage; Value is only written when True
    ''' is returned.
    ''' </summary>
    Public Function GetTextureTransform(ByVal Stage As Integer, ByRef Value As TextureTransform) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.GetTextureTransform", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            Value = .mobjDevice.TextureState(Stage).TextureTransform
        End With
        Return True
    End Function
#End Region

#Region "Set Texture Address"
    ''' <summary>
    ''' Sets U and V addressing independently, for example Wrap across and Clamp down, on the
    ''' sampler at index Stage.
    ''' </summary>
    Public Function SetTextureAddress(ByVal Stage As Integer, ByVal U As TextureAddress, ByVal V As TextureAddress) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetTextureAddress", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.SamplerState(Stage).AddressU = U
            .mobjDevice.SamplerState(Stage).AddressV = V
        End With
        Return True
    End Function

    ''' <summary>
    ''' Applies one addressing mode to both U and V of the sampler.
    ''' </summary>
    Public Function SetTextureAddress(ByVal Stage As Integer, ByVal Value As TextureAddress) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetTextureAddress", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.SamplerState(Stage).AddressU = Value
            .mobjDevice.SamplerState(Stage).AddressV = Value
        End With
        Return True
    End Function
#End Region

#Region "SetTransform Helpers"
    ''' <summary>
    ''' A general setter that accepts any TransformType, where the functions below each target one
    ''' fixed matrix.
    ''' </summary>
    Public Function SetTransform(ByVal Transform As TransformType, ByVal Value As Matrix) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetTransform", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.SetTransform(Transform, Value)
        End With
        Return True
    End Function

    ''' <summary>
    ''' Targets the current device by passing mstrCurrentDevice to the named overload.
    ''' </summary>
    Public Function SetWorldMatrix(ByVal Value As Matrix) As Boolean
        Return SetWorldMatrix(mstrCurrentDevice, Value)
    End Function

    ''' <summary>
    ''' Named overload, letting the world matrix of a device other than the current one be set.
    ''' </summary>
    Public Function SetWorldMatrix(ByVal Name As String, ByVal Value As Matrix) As Boolean
        If mobjDevices.ContainsKey(Name) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetWorldMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(Name)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.Transform.World = Value
        End With
        Return True
    End Function

    ''' <summary>
    ''' TransformType defaults to the first texture stage.
    ''' </summary>
    Public Function SetTextureMatrix(ByVal Value As Matrix, _
    Optional ByVal TransformType As TransformType = TransformType.Texture0) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetTextureMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            ' Only the eight texture transform types are mapped to a device property.
            Select Case TransformType
                Case TransformType.Texture0 : .mobjDevice.Transform.Texture0 = Value
                Case TransformType.Texture1 : .mobjDevice.Transform.Texture1 = Value
                Case TransformType.Texture2 : .mobjDevice.Transform.Texture2 = Value
                Case TransformType.Texture3 : .mobjDevice.Transform.Texture3 = Value
                Case TransformType.Texture4 : .mobjDevice.Transform.Texture4 = Value
                Case TransformType.Texture5 : .mobjDevice.Transform.Texture5 = Value
                Case TransformType.Texture6 : .mobjDevice.Transform.Texture6 = Value
                Case TransformType.Texture7 : .mobjDevice.Transform.Texture7 = Value
                ' Any other type, such as World or View, returns False without touching the device
                ' and without calling SpecifyError.
                Case Else : Return False
            End Select
        End With
        Return True
    End Function

    ''' <summary>
    ''' Replaces the view (camera) matrix of the current device.
    ''' </summary>
    Public Function SetViewMatrix(ByVal Value As Matrix) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetViewMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.Transform.View = Value
        End With
        Return True
    End Function

    ''' <summary>
    ''' Forwards to the named overload with the current device.
    ''' </summary>
    Public Function SetProjectionMatrix(ByVal Value As Matrix) As Boolean
        Return SetProjectionMatrix(mstrCurrentDevice, Value)
    End Function

    ''' <summary>
    ''' Builds an orthographic projection from Rect for the current device; the default depth range
    ''' runs from 0 to 10000.
    ''' </summary>
    Public Function SetProjectionMatrix(ByVal Rect As RectangleF, _
    Optional ByVal NearPlane As Single = 0, Optional ByVal FarPlane As Single = 10000) As Boolean
        Return SetProjectionMatrix(mstrCurrentDevice, Rect, NearPlane, FarPlane)
    End Function

    ''' <summary>
    ''' Integer-rectangle form, forwarded with the current device.
    ''' </summary>
    Public Function SetProjectionMatrix(ByVal Rect As Rectangle, _
    Optional ByVal NearPlane As Single = 0, Optional ByVal FarPlane As Single = 10000) As Boolean
        Return SetProjectionMatrix(mstrCurrentDevice, Rect, NearPlane, FarPlane)
    End Function

    ''' <summary>
    ''' Stores a caller-built projection matrix unchanged on the named device.
    ''' </summary>
    Public Function SetProjectionMatrix(ByVal Name As String, ByVal Value As Matrix) As Boolean
        If mobjDevices.ContainsKey(Name) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetProjectionMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(Name)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.Transform.Projection = Value
        End With
        Return True
    End Function

    ''' <summary>
    ''' Rect.Bottom is passed as the bottom edge and Rect.Top as the top. For Rect (0,0,800,600),
    ''' y=600 maps to the bottom of clip space and y=0 to the top, so y grows downward as in pixel
    ''' coordinates. Depth from NearPlane to FarPlane maps onto 0 to 1.
    ''' </summary>
    Public Function SetProjectionMatrix(ByVal Name As String, ByVal Rect As RectangleF, _
    Optional ByVal NearPlane As Single = 0, Optional ByVal FarPlane As Single = 10000) As Boolean
        If mobjDevices.ContainsKey(Name) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetProjectionMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(Name)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.Transform.Projection = _
            Matrix.OrthoOffCenterLH(Rect.Left, Rect.Right, Rect.Bottom, Rect.Top, NearPlane, FarPlane)
        End With
        Return True
    End Function

    ''' <summary>
    ''' Same projection built from an integer Rectangle; its edges widen to Single when passed to
    ''' OrthoOffCenterLH.
    ''' </summary>
    Public Function SetProjectionMatrix(ByVal Name As String, ByVal Rect As Rectangle, _
    Optional ByVal NearPlane As Single = 0, Optional ByVal FarPlane As Single = 10000) As Boolean
        If mobjDevices.ContainsKey(Name) = False Then
            SpecifyError("DXTools.GraphicsHelpers.SetProjectionMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(Name)
            If .mblnHasBeenInit = False Then Return False
            .mobjDevice.Transform.Projection = _
            Matrix.OrthoOffCenterLH(Rect.Left, Rect.Right, Rect.Bottom, Rect.Top, NearPlane, FarPlane)
        End With
        Return True
    End Function

    ''' <summary>
    ''' Reads the current device's world matrix into Value; on any False result Value is left as it
    ''' was.
    ''' </summary>
    Public Function GetWorldMatrix(ByRef Value As Matrix) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.GetWorldMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            Value = .mobjDevice.Transform.World
        End With
        Return True
    End Function

    ''' <summary>
    ''' Reads the current device's view matrix through the same checks.
    ''' </summary>
    Public Function GetViewMatrix(ByRef Value As Matrix) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.GetViewMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            Value = .mobjDevice.Transform.View
        End With
        Return True
    End Function

    ''' <summary>
    ''' Reads the current device's projection matrix, which may have been set by any
    ''' SetProjectionMatrix overload.
    ''' </summary>
    Public Function GetProjectionMatrix(ByRef Value As Matrix) As Boolean
        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.GraphicsHelpers.GetProjectionMatrix", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices(mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            Value = .mobjDevice.Transform.Projection
        End With
        Return True
    End Function
#End Region

End Module
