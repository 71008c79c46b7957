' Holds one input binding: each constructor fixes the device kind that Source reports and sets
' only the matching field. The input manager reads Source and flips Pressed when a start or stop
' is detected.
Imports Microsoft.DirectX.DirectInput

Public Class InputSource

    Public Enum Direction
        None = 0
        GreaterThen = 1
        LessThen = 2
    End Enum

    Public Enum SourceType
        None = 0
        Keyboard = 1
        Mouse = 2
        Joystick = 3
    End Enum

    Public Sub New(ByVal Keyboard As Key)
        Me.mintSource = SourceType.Keyboard
        Me.Keyboard = Keyboard
    End Sub

    Public Sub New(ByVal Mouse As MouseOffset)
        Me.mintSource = SourceType.Mouse
        Me.Mouse = Mouse
    End Sub

    Public Sub New(ByVal Joystick As JoystickOffset)
        Me.mintSource = SourceType.Joystick
        Me.Joystick = Joystick
    End Sub

    ''' <summary>
    ''' Read-only through Source, so a binding's device kind cannot change after construction.
    ''' </summary>
    Private mintSource As SourceType = SourceType.None
    Public Keyboard As Key
    Public Joystick As JoystickOffset
    Public Mouse As MouseOffset
    ''' <summary>
    ''' None treats any nonzero axis value as pressed; GreaterThen and LessThen need a positive or
    ''' negative value.
    ''' </summary>
    Public AxisDirection As Direction = Direction.None
    Public Pressed As Boolean = False

    Public ReadOnly Property Source() As SourceType
        Get
            Return Me.mintSource
        End Get
    End Property

End Class
