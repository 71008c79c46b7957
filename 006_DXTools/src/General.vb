''' <summary>
''' Holds one error report. The constructor is Friend, so only this library creates instances.
''' </summary>
Public Class DX9TError
    Public Source As String
    Public Message As String

    Friend Sub New()
    End Sub
End Class

Public Module General
    ''' <summary>
    ''' There is a single instance, and SpecifyError overwrites it. Callers holding the result of
    ''' GetLastError see later errors.
    ''' </summary>
    Friend mobjLastError As New DX9TError
    Friend gobjEvents As New Events

    'We force the shader version number so that we don't check for the Device. This is simply to speed up processing in DX9T
    Public Function SupportsShaders(Optional ByVal DevType As Microsoft.DirectX.Direct3D.DeviceType = Microsoft.DirectX.Direct3D.DeviceType.Hardware, Optional ByVal Adapter As Integer = 0) As Boolean
        Dim objGCaps As Microsoft.DirectX.Direct3D.Caps
        Dim sReqVersion As New Version(1, 0)

        ' Get the capabilities of the graphics card
        objGCaps = Microsoft.DirectX.Direct3D.Manager.GetDeviceCaps(Adapter, DevType)

        ' Check whether it is capable of at least 1.0
        Return objGCaps.VertexShaderVersion.CompareTo(sReqVersion) >= 0 And objGCaps.PixelShaderVersion.CompareTo(sReqVersion) >= 0
    End Function

    ''' <summary>
    ''' True when the default adapter's vertex and pixel shaders are at least version 1.MinorVersion,
    ''' so 0 asks for 1.0 shaders (as SupportsShaders does) and 1 for 1.1.
    ''' </summary>
    Public Function CheckForShaderSupport(ByVal DevType As Microsoft.DirectX.Direct3D.DeviceType, ByVal MinorVersion As Integer) As Boolean
        Dim objGCaps As Microsoft.DirectX.Direct3D.Caps
        Dim sReqVersion As New Version(1, MinorVersion)

        objGCaps = Microsoft.DirectX.Direct3D.Manager.GetDeviceCaps(Microsoft.DirectX.Direct3D.Manager.Adapters.Default.Adapter, DevType)

        Return objGCaps.VertexShaderVersion.CompareTo(sReqVersion) >= 0 And objGCaps.PixelShaderVersion.CompareTo(sReqVersion) >= 0
    End Function

    'get the vertex shader version
    Public Function GetVertexShaderVersion(Optional ByVal DevType As Microsoft.DirectX.Direct3D.DeviceType = Microsoft.DirectX.Direct3D.DeviceType.Hardware, Optional ByVal Adapter As Integer = 0) As Version
        Dim objGCaps As Microsoft.DirectX.Direct3D.Caps
        objGCaps = Microsoft.DirectX.Direct3D.Manager.GetDeviceCaps(Adapter, DevType)
        Return objGCaps.VertexShaderVersion
    End Function

    'get the pixel shader version
    Public Function GetPixelShaderVersion(Optional ByVal DevType As Microsoft.DirectX.Direct3D.DeviceType = Microsoft.DirectX.Direct3D.DeviceType.Hardware, Optional ByVal Adapter As Integer = 0) As Version
        Dim objGCaps As Microsoft.DirectX.Direct3D.Caps
        objGCaps = Microsoft.DirectX.Direct3D.Manager.GetDeviceCaps(Adapter, DevType)
        Return objGCaps.PixelShaderVersion
    End Function

    'return the events and event model for the application
    Public Function GetEvents() As Events
        Return gobjEvents
    End Function

    'report the values, this is an internal function because we don't allow reporting from the application level
    Friend Sub Log(ByVal Message As String, Optional ByVal MultiLine As Boolean = False, Optional ByVal CategorySpacing As Integer = 16, Optional ByVal UTSpacing As Integer = 90, Optional ByVal WriteCategory As Boolean = True, Optional ByVal WriteUTStamp As Boolean = True)
        'create the tracing system, we determine the columns to use and work out some math
        Dim iSpace As Integer = CategorySpacing - Application.ProductName.Length + 2

        'this places the Category separator
        Dim sPadding As String = IIf(iSpace < 0, "", Space(iSpace)).ToString
        ' With CategorySpacing 16 and a 10-character product name, 16 - 10 + 2 = 8 spaces come
        ' before the message. A product name longer than 18 characters gives no padding.
        sPadding &= Message

        'this places the Unviersal Time stamp
        iSpace = iSpace + UTSpacing - sPadding.Length
        ' The stamp lands at column first-padding + UTSpacing. For example, 8 + 90 - 28 = 70
        ' spaces follow a 20-character message, so the stamp starts at 98.
        If WriteUTStamp = True Then
            ' A message too long for its column gets the stamp directly after it, with no gap.
            If iSpace < 0 Then iSpace = 0
            sPadding = sPadding & IIf(iSpace < 0, "", Space(iSpace)).ToString & Now.ToUniversalTime.ToString
        End If

        'write out the lines to the stream
        Dim sCat As String = Nothing
        ' When WriteCategory is False, the category passed is Nothing.
        If WriteCategory = True Then sCat = Application.ProductName
        If MultiLine = True Then
            Trace.Write(sPadding & ControlChars.CrLf, sCat)
        Else
            Trace.WriteLine(sPadding, sCat)
        End If
    End Sub

    'remove all resources stored in the DXTools system
    Public Sub RemoveAllStoredResources(Optional ByVal CallDispose As Boolean = True)
        'remove all stored resources in the Graphics system
        Cameras.RemoveAllCameras()
        Materials.RemoveAllMaterials()
        Viewports.RemoveAllViewports()
        ' Lights always gets True, whatever CallDispose is.
        Lights.RemoveAllLights(True)
        VertexBuffers.RemoveAllVertexBuffers(CallDispose)
        Fonts.RemoveAllFonts(CallDispose)
        Meshes.RemoveAllMeshes(CallDispose)
        Textures.RemoveAllTextures(CallDispose)
        Surfaces.RemoveAllSurfaces(CallDispose)
        ' Devices are shut down only after every resource collection has been cleared.
        RenderToSurfaces.RemoveAllRenderToSurface(CallDispose)

        'remove all devices (objects) supported by the Graphics module
        Graphics.ShutdownAllGraphics(CallDispose)
    End Sub

    'return the last error reported
    Public Function GetLastError() As DX9TError
        Return mobjLastError
    End Function

    'update the reporting element
    Friend Sub SpecifyError(Optional ByVal Source As String = "", Optional ByVal Message As String = "")
        ' Both fields are overwritten every time. Omitted arguments store empty strings.
        mobjLastError.Source = Source
        mobjLastError.Message = Message
    End Sub

End Module
