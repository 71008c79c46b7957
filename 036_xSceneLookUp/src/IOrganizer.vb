Option Explicit On
Option Strict On
Option Infer Off

''' <summary>Represents an Organizer.</summary>
<CLSCompliant(True)> _
Public Interface IOrganizer
    ''' <summary>Approximates the Bounds property, occurring before the value changes.</summary>
    Event BeforeBoundsChanged As BeforeBoundsChangedEventHandler

    ''' <summary>Handles events raised when the value of the the Bounds property is about to change.</summary>
    Delegate Sub BeforeBoundsChangedEventHandler(ByVal sender As Object, ByVal e As BoundingBoxChangeEventArgs)

    ''' <summary>Approximates the Bounds property, occurring after the value changes.</summary>
    Event AfterBoundsChanged As AfterBoundsChangedEventHandler

    ''' <summary>Handles events raised when the value of the the Bounds property has changed.</summary>
    Delegate Sub AfterBoundsChangedEventHandler(ByVal sender As Object, ByVal e As BoundingBoxEventArgs)

    ''' <summary>Gets or sets the bounding box.</summary>
    Property Bounds() As IBoundingBox

    ''' <summary>Gets a List of Entries starting at the specified coordinate.</summary>
    ''' <param name="X">The X-axis position of the entry in the coordinate system.</param>
    ''' <param name="Y">The Y-axis position of the entry in the coordinate system.</param>
    ''' <param name="Z">The Z-axis position of the entry in the coordinate system.</param>
    ''' <returns>A List of Entries containing the entries replying to the query.</returns>
    ''' <remarks>This method is for every organizer (except dimension-less ones) but available for dimension-less ones also (with a loose in speed due to calling conversion).</remarks>
    Function GetEntries(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As List(Of IEntry)

    ''' <summary>Gets a List of Entries upon the specified area.</summary>
    ''' <param name="X1">The first value of X-axis position of the entry in the coordinate system.</param>
    ''' <param name="Y1">The first value of Y-axis position of the entry in the coordinate system.</param>
    ''' <param name="Z1">The first value of Z-axis position of the entry in the coordinate system.</param>
    ''' <param name="X2">The second value of X-axis position of the entry in the coordinate system.</param>
    ''' <param name="Y2">The second value of Y-axis position of the entry in the coordinate system.</param> 
    ''' <param name="Z2">The second value of Z-axis position of the entry in the coordinate system.</param>
    ''' <param name="IsBoundingBox">If true the X1 Y1 Z1 and X2 Y2 Z2 are considered minimum X,Y,Z and maximum X,Y,Z.</param>
    ''' <returns>A List of entries containing the entries upon the specified coordinate area.</returns>
    Function GetEntries(ByVal X1 As Single, ByVal Y1 As Single, ByVal Z1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Z2 As Single, ByVal IsBoundingBox As Boolean) As List(Of IEntry)

    ''' <summary>Gets a List of Entries starting upon the bounds of the provided Entry.</summary>
    ''' <param name="Area">The object implementing IBoundingBox interface to search area.</param>
    ''' <returns>A list of Entries conteined in the provided area.</returns>
    Function GetEntries(ByVal Area As IBoundingBox) As List(Of IEntry)

    ''' <summary> Returns a list of every entry in the organizer.</summary>
    ''' <returns>A list of every entry in the organizer.</returns>
    Function GetAllEntries() As List(Of IEntry)

    ''' <summary> Approximates the AddEntry method, occurring before the entry is added.</summary>
    Event BeforeAddEntry As BeforeAddEntryEventHandler

    ''' <summary>Handles events raised when an entry is about to be added by the AddEntry Method.</summary>
    Delegate Sub BeforeAddEntryEventHandler(ByVal sender As Object, ByVal e As EntryEventArgs)

    ''' <summary>Approximates the AddEntry Method, occurring after the entry is added.</summary>
    Event AfterAddEntry As AfterAddEntryEventHandler

    ''' <summary>Handles events raised when an entry has been added by the AddEntry Method.</summary>
    Delegate Sub AfterAddEntryEventHandler(ByVal sender As Object, ByVal e As EntryEventArgs)

    ''' <summary>Adds an element to the organizer.</summary>
    ''' <param name="Entry">The entry to add to the organizer index.</param>
    Sub AddEntry(ByVal Entry As IEntry)
End Interface
