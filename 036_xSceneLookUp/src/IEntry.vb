Option Explicit On
Option Strict On
Option Infer Off

''' <summary>Provides a position and a bounding box for this implementing class.</summary>
<CLSCompliant(True)> _
Public Interface IEntry
    Inherits IBoundingBox
    ''' <summary>Approximates the <c>PositionX</c> property, occurring before the value changes.</summary>
    Event BeforePositionXChange As BeforePositionXChangeEventHandler

    ''' <summary>Handles events raised when the value of the the <c>PositionX</c> property is about to change.</summary>
    Delegate Sub BeforePositionXChangeEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>PositionX</c> property, occurring after the value changes.</summary>
    Event AfterPositionXChange As AfterPositionXChangeEventHandler

    ''' <summary>Handles events raised when the value of the the <c>PositionX</c> property has changed.</summary>
    Delegate Sub AfterPositionXChangeEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    ''' <summary>Gets or sets the X-axis position of the entry in the coordinate system.</summary>
    Property PositionX() As Single

    ''' <summary>Approximates the <c>PositionY</c> property, occurring before the value changes.</summary>
    Event BeforePositionYChange As BeforePositionYChangeEventHandler

    ''' <summary>Handles events raised when the value of the the <c>PositionY</c> property is about to change.</summary>
    Delegate Sub BeforePositionYChangeEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>PositionY</c> property, occurring after the value changes.</summary>
    Event AfterPositionYChange As AfterPositionYChangeEventHandler

    ''' <summary>Handles events raised when the value of the the <c>PositionY</c> property has changed.</summary>
    Delegate Sub AfterPositionYChangeEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    ''' <summary>Gets or sets the Y-axis position of the entry in the coordinate system.</summary>
    Property PositionY() As Single

    ''' <summary>Approximates the <c>PositionZ</c> property, occurring before the value changes.</summary>
    Event BeforePositionZChange As BeforePositionZChangeEventHandler

    ''' <summary>Handles events raised when the value of the the <c>PositionZ</c> property is about to change.</summary>
    Delegate Sub BeforePositionZChangeEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>PositionZ</c> property, occurring after the value changes.</summary>
    Event AfterPositionZChange As AfterPositionZChangeEventHandler

    ''' <summary>Handles events raised when the value of the the <c>PositionZ</c> property has changed.</summary>
    Delegate Sub AfterPositionZChangeEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    ''' <summary>Gets or sets the Z-axis position of the entry in the coordinate system.</summary>
    Property PositionZ() As Single
End Interface
