''' <summary>
''' One track key, pairing a time of type TTime with a Single value; each change raises a Before
''' event whose args allow Cancel, then an After event.
''' </summary>
Public Interface IKey(Of TTime)
    Property Time() As TTime
    Property Value() As Single
    Event BeforeValueChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Single))
    Event AfterValueChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Single))
    Event BeforeTimeChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of TTime))
    Event AfterTimeChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TTime))
End Interface
