''' <summary>
''' Carries one display mode to CheckResolution handlers. Width, height and colour depth are set at
''' construction and exposed read-only. Availible starts False and is the only property with a
''' setter, so a handler answers by setting it on the object the caller passed in. The parameterless
''' constructor leaves all three dimensions at 0.
''' </summary>
Public Class ResolutionEventArgs
    Inherits EventArgs

    Protected Friend mblnAvailible As Boolean = False
    Protected Friend mintWidth As Integer
    Protected Friend mintHeight As Integer
    Protected Friend mintColorDepth As Integer

    Public ReadOnly Property ColorDepth() As Integer
        Get
            Return mintColorDepth
        End Get

    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return mintWidth
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            Return mintHeight
        End Get
    End Property

    Public Property Availible() As Boolean
        Get
            Return mblnAvailible
        End Get
        Set(ByVal value As Boolean)
            mblnAvailible = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal WidthValue As Integer, ByVal HeightValue As Integer, ByVal ColorDepthValue As Integer)
        Me.new
        mintWidth = WidthValue
        mintHeight = HeightValue
        mintColorDepth = ColorDepthValue
    End Sub
End Class
