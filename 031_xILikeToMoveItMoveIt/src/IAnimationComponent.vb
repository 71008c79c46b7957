''' <summary>
''' Keyed collection contract that maps TKey keys to tracks over the TTime time type, with add,
''' lookup, replace, remove and membership checks.
''' </summary>
Public Interface IAnimationComponent(Of TTime, TKey)
    Sub Add(ByVal Key As TKey, ByVal Value As ITrack(Of TTime))
    Function TryGetValue(ByVal Key As TKey, ByRef Value As ITrack(Of TTime)) As Boolean
    Sub Remove(ByVal Key As TKey)
    Sub SetValue(ByVal Key As TKey, ByVal Value As ITrack(Of TTime))

    Function ContainsKey(ByVal Key As TKey) As Boolean
    Function ContainsValue(ByVal Value As ITrack(Of TTime)) As Boolean
End Interface
