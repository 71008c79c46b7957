Imports System.IO
Imports Microsoft.DirectX.Direct3D
Public Module General

    ''' <summary>
    ''' Loads an embedded resouce into a memory stream.
    ''' </summary>
    ''' <param name="ResourceName">Name of embedded resouce.</param>
    ''' <param name="PrePend">PrePend path to the embedded resouce (most likely the Name's name space.</param>
    Public Function LoadResource(ByVal ResourceName As String, Optional ByVal PrePend As String = "DX9Tools_Tester.") As MemoryStream
        ' Every loaded assembly is searched and the first match wins, so a same-named resource in
        ' an earlier assembly hides later ones. Returns Nothing when no assembly holds PrePend &
        ' ResourceName.
        Dim Stm As Stream = Nothing

        For Each Asm As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies
            Stm = Asm.GetManifestResourceStream(PrePend & ResourceName)
            If Stm IsNot Nothing Then Exit For
        Next

        If Stm Is Nothing Then Return Nothing

        ' The buffer is sized to the full stream length; a zero-length resource gives an empty
        ' array.
        Dim Buf(0 To CInt(Stm.Length - 1)) As Byte
        Dim Count As Integer = Stm.Read(Buf, 0, CInt(Stm.Length))
        Stm.Close()
        ' Count limits the stream to the bytes actually read, even if Read returned fewer than
        ' Length.
        Dim MS As New MemoryStream(Buf, 0, Count)
        Return MS

    End Function

    ''' <summary>
    ''' Loads an embedded image from the resources.
    ''' </summary>
    ''' <param name="ResourceImageName">Name of image to load.</param>
    ''' <param name="PrePend">Optional PrePend path to image (most likely name's namespace.</param>
    ''' <returns>A direct3d texture.</returns>
    Public Function LoadResourceImage(ByVal ResourceImageName As String, Optional ByVal PrePend As String = "DX9Tools_Tester.") As Texture
        Dim MS As MemoryStream = LoadResource(ResourceImageName, PrePend)

        If MS Is Nothing Then Return Nothing
        ' Zeros for width, height and mip levels take the size from the image and build the full
        ' mip chain; a color key of 0 turns keying off.
        Dim Txtr As Texture = TextureLoader.FromStream(DXTools.Graphics.GetCurrentD3DDevice, MS, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.Linear, Filter.Linear, 0)
        MS.Close()
        MS = Nothing
        Return Txtr

    End Function

    ''' <summary>
    ''' Loads an embedded image from the resources.
    ''' </summary>
    ''' <param name="ResourceImageName">Name of image to load.</param>
    ''' <param name="ColorKey">Color key of image.</param>
    ''' <param name="PrePend">Optional PrePend path to image (most likely name's namespace.</param>
    ''' <returns>A direct3d texture.</returns>
    ''' <remarks>Colors should have full transparency.</remarks>
    Public Function LoadResourceImage(ByVal ResourceImageName As String, ByVal ColorKey As Color, Optional ByVal PrePend As String = "DX9Tools_Tester.") As Texture
        Dim MS As MemoryStream = LoadResource(ResourceImageName, PrePend)

        If MS Is Nothing Then Return Nothing
        ' Row and Col are passed as width and height; 0 takes the size from the image.
        Const Row As Integer = 0
        Const Col As Integer = 0
        ' The key is compared as a full 32-bit ARGB value, alpha included, and matching pixels
        ' become transparent black.
        Dim Txtr As Texture = TextureLoader.FromStream(DXTools.Graphics.GetCurrentD3DDevice, MS, Row, Col, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.Linear, Filter.Linear, ColorKey.ToArgb)
        MS.Close()
        MS = Nothing
        Return Txtr

    End Function

End Module
