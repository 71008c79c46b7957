Option Explicit On
Option Strict On
Option Infer Off

''' <summary>Instances of classes that implement this interface provide a bounding box for Entries.</summary>
<CLSCompliant(True)> _
Public Interface IBoundingBox
    ''' <summary>Approximates the <c>MinX</c> property, occurring before the value changes.</summary>
    Event BeforeMinXChanged As BeforeMinXChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MinX</c> property is about to change.</summary>
    Delegate Sub BeforeMinXChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>MinX</c> property, occurring after the value changes.</summary>
    Event AfterMinXChanged As AfterMinXChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MinX</c> property has changed.</summary>
    Delegate Sub AfterMinXChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    ''' <summary>
    ''' Every bounding property has its own Before and After events. The Before handler receives
    ''' change args, and the After handler receives only the resulting value.
    ''' </summary>
    Property MinX() As Single

    ''' <summary>Approximates the <c>MinY</c> property, occurring before the value changes.</summary>
    Event BeforeMinYChanged As BeforeMinYChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MinY</c> property is about to change.</summary>    
    Delegate Sub BeforeMinYChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>MinY</c> property, occurring after the value changes.</summary>
    Event AfterMinYChanged As AfterMinYChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MinY</c> property has changed.</summary>   
    Delegate Sub AfterMinYChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    ''' <summary>
    ''' The interface does not require MinY to be at most MaxY. The same holds on the other
    ''' axes, so an implementation or caller has to keep that order itself.
    ''' </summary>
    Property MinY() As Single

    ''' <summary>Approximates the <c>MaxX</c> property, occurring before the value changes.</summary>
    Event BeforeMaxXChanged As BeforeMaxXChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MaxX</c> property is about to change.</summary>
    Delegate Sub BeforeMaxXChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>MaxX</c> property, occurring after the value changes.</summary>
    Event AfterMaxXChanged As AfterMaxXChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MaxX</c> property has changed.</summary>
    Delegate Sub AfterMaxXChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    ''' <summary>
    ''' IOrganizer.GetEntries(Area) takes an IBoundingBox as its search area. Because IEntry
    ''' inherits this interface, an entry's own box can be passed there.
    ''' </summary>
    Property MaxX() As Single

    ''' <summary>Approximates the <c>MaxY</c> property, occurring before the value changes.</summary>
    Event BeforeMaxYChanged As BeforeMaxYChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MaxY</c> property is about to change.</summary>    
    Delegate Sub BeforeMaxYChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>MaxY</c> property, occurring after the value changes.</summary>
    Event AfterMaxYChanged As AfterMaxYChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MaxY</c> property has changed.</summary>   
    Delegate Sub AfterMaxYChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    ''' <summary>
    ''' GetEntries with IsBoundingBox set to True expects its first three values to be minimums
    ''' and the last three maximums. Each Min and Max pair maps onto those arguments.
    ''' </summary>
    Property MaxY() As Single

    ''' <summary>Approximates the <c>MaxZ</c> property, occurring before the value changes.</summary>
    Event BeforeMaxZChanged As BeforeMaxZChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MaxZ</c> property is about to change.</summary> 
    Delegate Sub BeforeMaxZChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>MaxZ</c> property, occurring after the value changes.</summary>
    Event AfterMaxZChanged As AfterMaxZChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MaxZ</c> property has changed.</summary> 
    Delegate Sub AfterMaxZChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    ''' <summary>
    ''' The Z bounds are part of the contract even for entries that were queued with only X and
    ''' Y.
    ''' </summary>
    Property MaxZ() As Single

    ''' <summary>Approximates the <c>MinZ</c> property, occurring before the value changes.</summary>
    Event BeforeMinZChanged As BeforeMinZChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MinZ</c> property is about to change.</summary>     
    Delegate Sub BeforeMinZChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>Approximates the <c>MinZ</c> property, occurring after the value changes.</summary>
    Event AfterMinZChanged As AfterMinZChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <c>MinZ</c> property has changed.</summary>
    Delegate Sub AfterMinZChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    ''' <summary>
    ''' MinZ is declared last, after MaxZ, unlike X and Y. Code that walks members in
    ''' declaration order sees that order.
    ''' </summary>
    Property MinZ() As Single
End Interface
