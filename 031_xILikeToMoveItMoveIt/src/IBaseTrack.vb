''' <summary>
''' Minimal cloneable track contract: reset to a given time, with events raised before and after.
''' </summary>
Public Interface IBaseTrack(Of TTime)
    Inherits ICloneable
    Event BeforeReset(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TTime))
    Event AfterReset(ByVal Sender As Object, ByVal e As EventArgs)

    Sub Reset(ByVal TheTime As TTime)
End Interface
