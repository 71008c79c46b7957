' Checks whether the hardware offers a display mode. The Direct3D overloads all funnel into the
' (AdapterIndex, Width, Height, Format) version. That version scans the adapter's supported modes
' for the format and matches only width and height, so refresh rate is ignored. Size, SizeF and
' bit-depth overloads convert their arguments first, with 16 mapping to R5G6B5 and 32 to X8R8G8B8.
' A separate DirectDraw overload walks a device's modes and matches resolution and RGB bit count
' instead.
Imports System.Drawing
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectDraw

Public Module GraphicsHelpers
    ' GraphicsHelpers
    ' Checks to see if a display mode is available.
    ' 12/6/05 updated to fix problem with
    ' the refresh rates not matching.
    Public Function ModeAvailible( _
       ByVal AdapterIndex As Integer, _
       ByVal Width As Integer, _
       ByVal Height As Integer, _
       ByVal Format As Format) As Boolean

        Dim Mode As DisplayMode
        Dim Modes As IEnumerator

        ' Get the adapter.
        Dim Adapter As AdapterInformation
        ' AdapterIndex must name an installed adapter, since no range check precedes this lookup.
        Adapter = Manager.Adapters(AdapterIndex)

        ' Only modes of the requested format are enumerated. Reset places the enumerator before
        ' the first mode so MoveNext visits each one.
        Modes = Adapter.SupportedDisplayModes(Format).GetEnumerator()
        Modes.Reset()
        While Modes.MoveNext()
            Mode = CType(Modes.Current, DisplayMode)
            ' we don't care about refresh right now.
            If (Mode.Format = Format And _
               Mode.Width = Width And _
               Mode.Height = Height) Then

                Return True
            End If
        End While

        Modes = Nothing
        Adapter = Nothing
        Return False
    End Function
    ' GraphicsHelpers
    ' Overload of ModeAvailible
    Public Function ModeAvailible( _
      ByVal AdapterIndex As Integer, _
      ByVal Size As Size, _
      ByVal Format As Format) As Boolean

        Return ModeAvailible(AdapterIndex, Size.Width, Size.Height, Format)
    End Function
    ' GraphicsHelpers
    ' Overload of ModeAvailible.
    Public Function ModeAvailible( _
       ByVal AdapterIndex As Integer, _
       ByVal Size As SizeF, _
       ByVal Format As Format) As Boolean

        ' CInt rounds halves to even: a width of 799.5 becomes 800, and 800.5 also becomes 800.
        Return ModeAvailible(AdapterIndex, CInt(Size.Width), CInt(Size.Height), Format)
    End Function
    ' GraphicsHelpers
    ' Overload of ModeAvailible.
    Public Function ModeAvailible( _
       ByVal AdapterIndex As Integer, _
       ByVal Width As Integer, _
       ByVal Height As Integer, _
       ByVal BitDepth As Integer) As Boolean

        ' Any other depth, such as 24, throws ArgumentException instead of returning False.
        Select Case BitDepth
            Case 16
                Return ModeAvailible(AdapterIndex, Width, Height, Microsoft.DirectX.Direct3D.Format.R5G6B5)
            Case 32
                Return ModeAvailible(AdapterIndex, Width, Height, Microsoft.DirectX.Direct3D.Format.X8R8G8B8)
            Case Else
                Throw New ArgumentException("Bad value passed. Only 16 or 32 is acceptable.", "BitDepth")
        End Select
    End Function
    ' GraphicsHelpers
    ' Overload of ModeAvailible.
    Public Function ModeAvailible( _
       ByVal AdapterIndex As Integer, _
       ByVal Size As Size, _
       ByVal BitDepth As Integer) As Boolean

        Select Case BitDepth
            Case 16
                Return ModeAvailible(AdapterIndex, Size.Width, Size.Height, Microsoft.DirectX.Direct3D.Format.R5G6B5)
            Case 32
                Return ModeAvailible(AdapterIndex, Size.Width, Size.Height, Microsoft.DirectX.Direct3D.Format.X8R8G8B8)
            Case Else
                Throw New ArgumentException("Bad value passed. Only 16 or 32 is acceptable.", "BitDepth")
        End Select
    End Function
    ' GraphicsHelpers
    ' Overload of ModeAvailible.
    Public Function ModeAvailible( _
      ByVal AdapterIndex As Integer, _
      ByVal Size As SizeF, _
      ByVal BitDepth As Integer) As Boolean

        Select Case BitDepth
            Case 16
                Return ModeAvailible(AdapterIndex, CInt(Size.Width), CInt(Size.Height), Microsoft.DirectX.Direct3D.Format.R5G6B5)
            Case 32
                Return ModeAvailible(AdapterIndex, CInt(Size.Width), CInt(Size.Height), Microsoft.DirectX.Direct3D.Format.X8R8G8B8)
            Case Else
                Throw New ArgumentException("Bad value passed. Only 16 or 32 is acceptable.", "BitDepth")
        End Select
    End Function
    ' GraphicsHelpers
    ' Overload of ModeAvailible.
    Public Function ModeAvailible( _
       ByVal AdapterIndex As Integer, _
       ByVal Mode As DisplayMode) As Boolean

        ' The mode's refresh rate is dropped, for the reason given in the base overload.
        Return GraphicsHelpers.ModeAvailible(AdapterIndex, Mode.Width, Mode.Height, Mode.Format)
    End Function
    ' Checks to see if a display mode is available.
    Public Function ModeAvailible( _
       ByVal Device As Microsoft.DirectX.DirectDraw.Device, _
       ByVal Width As Integer, _
       ByVal Height As Integer, _
       ByVal BitCount As Integer) As Boolean

        ' This uses the DirectDraw device's own mode list, not a Direct3D adapter.
        Dim myDDModesCollection As New DisplayModesCollection(Device)
        Dim myDDMode As SurfaceDescription
        Dim myDDPixelFormat As PixelFormat
        ' Loop through all valid modes.
        For Each myDDMode In myDDModesCollection
            ' Resolution is checked first, then the bit count from the pixel format. For example,
            ' a 1024x768 mode with RgbBitCount 32 satisfies BitCount 32 but not 16, and any 16-bit
            ' layout satisfies 16.
            If myDDMode.Width = Width And _
            myDDMode.Height = Height Then
                ' Resolution is availible,
                ' check to see if pixel format is correct.
                myDDPixelFormat = myDDMode.PixelFormatStructure
                If myDDPixelFormat.RgbBitCount = BitCount Then
                    Return True
                End If
            End If
        Next
        ' Reached only when no listed mode has both the resolution and the bit count.
        Return False

    End Function

End Module
