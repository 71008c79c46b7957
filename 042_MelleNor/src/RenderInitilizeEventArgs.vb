''' <summary>
''' Non-cancellable event arguments describing a requested display mode. The defaults are 640 by 480
''' at a colour depth of 32, with Windowed False. Successfull starts False and is writable, so the
''' result reads as failure unless a handler sets it. The width, height and depth constructor forces
''' Windowed False. The Windowed constructor keeps the default 640 by 480 at 32. Every property but
''' Engine has a setter, so handlers may adjust the requested mode on the same object the caller
''' passed in.
''' </summary>
Public Class RenderInitilizeEventArgs
    Inherits EventArgs

    Private mblnWindowed As Boolean
    Private mintWidth As Integer = 640
    Private mintHeight As Integer = 480
    Private mintColorDepth As Integer = 32
    Private mobjEngine As ZiderGameEngine
    Private mblnSuccess As Boolean = False

    Public Property Successfull() As Boolean
        Get
            Return mblnSuccess
        End Get
        Set(ByVal value As Boolean)
            mblnSuccess = value
        End Set
    End Property

    Public Property Windowed() As Boolean
        Get
            Return mblnWindowed
        End Get
        Set(ByVal value As Boolean)
            mblnWindowed = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return mintWidth
        End Get
        Set(ByVal value As Integer)
            mintWidth = value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return mintHeight
        End Get
        Set(ByVal value As Integer)
            mintHeight = value
        End Set
    End Property

    Public Property ColorDepth() As Integer
        Get
            Return mintColorDepth
        End Get
        Set(ByVal value As Integer)
            mintColorDepth = value
        End Set
    End Property

    Public ReadOnly Property Engine() As ZiderGameEngine
        Get
            Return mobjEngine
        End Get

    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Windowed As Boolean)
        MyBase.New()
        mblnWindowed = Windowed
    End Sub
    Public Sub New(ByVal Width As Integer, ByVal Height As Integer, ByVal ColorDepth As Integer)
        MyBase.New()
        mblnWindowed = False
        mintWidth = Width
        mintHeight = Height
        mintColorDepth = ColorDepth
    End Sub
End Class
