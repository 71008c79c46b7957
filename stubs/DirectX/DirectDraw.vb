' Stand-in for Managed DirectX 9 (Microsoft.DirectX.DirectDraw): only the display-mode list, which
' holds the screen's current mode.
Imports System.Windows.Forms

Namespace Microsoft.DirectX.DirectDraw

    Public Partial Class Device
        Implements IDisposable
        Public Sub New()
        End Sub
        Public Sub SetCooperativeLevel(ByVal Window As Control, ByVal Flags As Integer)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Partial Structure PixelFormat
        Public RgbBitCount As Integer
        Public RBitMask As Integer
        Public GBitMask As Integer
        Public BBitMask As Integer
    End Structure

    Public Partial Structure SurfaceDescription
        Public Width As Integer
        Public Height As Integer
        Public RefreshRate As Integer
        Public PixelFormatStructure As PixelFormat
    End Structure

    Public Partial Class DisplayModesCollection
        Implements IEnumerable
        Private mobjModes As New List(Of SurfaceDescription)

        Public Sub New(ByVal Device As Device)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            ' Lists one mode only: the primary screen's size, with the refresh rate fixed at 60
            ' and 8-8-8 masks at any depth, whereas real DirectDraw enumerates every mode the
            ' adapter offers.
            Dim mode As New SurfaceDescription
            mode.Width = Screen.PrimaryScreen.Bounds.Width
            mode.Height = Screen.PrimaryScreen.Bounds.Height
            mode.RefreshRate = 60
            mode.PixelFormatStructure.RgbBitCount = Screen.PrimaryScreen.BitsPerPixel
            mode.PixelFormatStructure.RBitMask = &HFF0000
            mode.PixelFormatStructure.GBitMask = &HFF00
            mode.PixelFormatStructure.BBitMask = &HFF
            mobjModes.Add(mode)
        End Sub
        Public ReadOnly Property Count() As Integer
            Get
                Return mobjModes.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mobjModes.GetEnumerator()
        End Function
    End Class

End Namespace
