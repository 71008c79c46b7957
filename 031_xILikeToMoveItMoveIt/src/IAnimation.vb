''' <summary>
''' Represents the basic functionality of any class that implements an animating element.
''' </summary>
Public Interface IAnimation
#Region "Properties"
    ''' <summary>
    ''' Gets or sets a value indicating whether the animating element should apply values at the moment of updates.
    ''' </summary>
    ''' <value><c>True</c> if if the animating element should apply values at the moment of updates;
    ''' otherwise, <c>False</c>.</value>
    Property Enabled As Boolean
    ''' <summary>
    ''' Indicates wheter to play the cycle each time start time is crossed (looping) or only once.
    ''' </summary>
    ''' <value>One of the <see cref="AnimationPlayStyle"/> values.</value>
    Property PlayStyle As AnimationPlayStyle
    ''' <summary>
    ''' This property chooses between Frames and Linear. Like Enabled and PlayStyle, it is paired
    ''' with BeforeInterpolationChange, which carries the old and new values and can be canceled,
    ''' and with AfterInterpolationChanged, which carries only the new value. The raising order and
    ''' the effect of Cancel on this event pair are left to the implementing class.
    ''' </summary>
    Property Interpolation As Interpolation
#End Region

#Region "Events"
    ''' <summary>
    ''' Occurs whenever <see cref="IAnimation"/> is about to change its <see cref="Enabled"/> property.
    ''' </summary>
    ''' <param name="Sender">The sender of the event.</param>
    ''' <param name="e">Contains data concerning the event.</param>
    ''' <remarks>
    ''' This event can be canceled.
    ''' </remarks>
    Event BeforeEnabledChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Boolean))
    ''' <summary>
    ''' Occurs whenever <see cref="IAnimation"/> has changed its <see cref="Enabled"/> property.
    ''' </summary>
    ''' <param name="Sender">The sender of the event.</param>
    ''' <param name="e">Contains data concerning the event.</param>
    Event AfterEnabledChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Boolean))
    ''' <summary>
    ''' Occurs whenever <see cref="IAnimation"/> is about to change its <see cref="PlayStyle"/> property.
    ''' </summary>
    ''' <param name="Sender">The sender of the event.</param>
    ''' <param name="e">Contains data concerning the event.</param>
    ''' <remarks>
    ''' This event can be canceled.
    ''' </remarks>
    Event BeforePlayStyleChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of AnimationPlayStyle))
    ''' <summary>
    ''' Occurs whenever <see cref="IAnimation"/> has changed its <see cref="PlayStyle"/> property.
    ''' </summary>
    ''' <param name="Sender">The sender of the event.</param>
    ''' <param name="e">Contains data concerning the event.</param>
    Event AfterPlayStyleChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of AnimationPlayStyle))
    ''' <summary>
    ''' Occurs whenever <see cref="IAnimation"/> is about to change its <see cref="Interpolation"/> property.
    ''' </summary>
    ''' <param name="Sender">The sender of the event.</param>
    ''' <param name="e">Contains data concerning the event.</param>
    ''' <remarks>
    ''' This event can be canceled.
    ''' </remarks>
    Event BeforeInterpolationChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Interpolation))
    ''' <summary>
    ''' Occurs whenever <see cref="IAnimation"/> has changed its <see cref="Interpolation"/> property.
    ''' </summary>
    ''' <param name="Sender">The sender of the event.</param>
    ''' <param name="e">Contains data concerning the event.</param>
    Event AfterInterpolationChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Interpolation))
#End Region
End Interface
