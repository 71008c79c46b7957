''' <summary>
''' Represents the basic functionality of any class that implements the concept of a track.
''' </summary>
''' <typeparam name="TTime">The type of values that represent time or distance.</typeparam>
Public Interface ITrack(Of TTime)
    Inherits IBaseTrack(Of TTime)

#Region "Properties"
    ''' <summary>
    ''' Holds a TrackPlayStyle flag set; values combine with Or, so CycleLerp is Looping (2) Or
    ''' Linear (4), giving 6.
    ''' </summary>
    Property PlayStyle() As TrackPlayStyle
    Property Enabled() As Boolean
    ''' <summary>
    ''' Uses the same TTime type as key times and the Reset argument.
    ''' </summary>
    Property BaseTime() As TTime
    Property CurrentKeyIndex() As Integer
    ReadOnly Property EndOfTrack() As Boolean
    ReadOnly Property StartOfTrack() As Boolean
    ReadOnly Property Count() As Integer
    ''' <summary>
    ''' Each Get...Key function returns an IKey, which pairs a TTime time with a Single value.
    ''' </summary>
    Function GetCurrentKey() As IKey(Of TTime)
    Function GetPreviousKey() As IKey(Of TTime)
    Function GetNextKey() As IKey(Of TTime)
    Function GetLastKey() As IKey(Of TTime)
#End Region

#Region "Events"
    ''' <summary>
    ''' Each Before event passes ValueChangedEventArgs, a CancelEventArgs carrying the old and new
    ''' values; each After event passes ValueEventArgs carrying the new value.
    ''' </summary>
    Event BeforeEnabledChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Boolean))
    Event AfterEnabledChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Boolean))
    Event BeforeBaseTimeChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of TTime))
    Event AfterBaseTimeChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TTime))
    Event BeforePlayStyleChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of TrackPlayStyle))
    Event AfterPlayStyleChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TrackPlayStyle))
    Event BeforeCurrentKeyIndexChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Integer))
    Event AfterCurrentKeyIndexChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Integer))

#End Region

End Interface
