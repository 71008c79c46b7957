''' <summary>
''' Holds UserAction objects by string key and re-raises each stored action's start, change and stop
''' events as its own events with the same action name, device and value. Both Add overloads call
''' the base add first, so if it throws, no handler is attached. Both Remove overloads detach the
''' handlers before the base removal; the key overload detaches only when the key is present, and
''' the pair overload throws ArgumentNullException when the value is Nothing. Each forwarder wraps
''' RaiseEvent in an empty Try/Catch, so an exception from any listener is swallowed there and never
''' reaches the UserAction that raised the event.
''' </summary>
Public Class UserActionDictionary
    Inherits CommonBaseTypes.GenericDictionary(Of String, UserAction)

    Public Event ActionStart(ByVal [Action] As String, ByVal Device As String, ByVal Value As Integer)
    Public Event ActionChanged(ByVal [Action] As String, ByVal Device As String, ByVal Value As Integer)
    Public Event ActionStop(ByVal [Action] As String, ByVal Device As String)

    Public Overrides Sub Add(ByVal item As System.Collections.Generic.KeyValuePair(Of String, UserAction))
        MyBase.Add(item)
        AddHandler item.Value.ActionStart, AddressOf Me.DoActionStart
        AddHandler item.Value.ActionChanged, AddressOf Me.DoActionChanged
        AddHandler item.Value.ActionStop, AddressOf Me.DoActionStop
    End Sub
    Public Overrides Sub Add(ByVal Key As String, ByVal item As UserAction)
        MyBase.Add(Key, item)
        AddHandler item.ActionStart, AddressOf Me.DoActionStart
        AddHandler item.ActionChanged, AddressOf Me.DoActionChanged
        AddHandler item.ActionStop, AddressOf Me.DoActionStop
    End Sub
    Public Overrides Function Remove(ByVal item As System.Collections.Generic.KeyValuePair(Of String, UserAction)) As Boolean
        If item.Value Is Nothing Then Throw New ArgumentNullException("Item.Value")
        RemoveHandler item.Value.ActionStart, AddressOf Me.DoActionStart
        RemoveHandler item.Value.ActionChanged, AddressOf Me.DoActionChanged
        RemoveHandler item.Value.ActionStop, AddressOf Me.DoActionStop
        Return MyBase.Remove(item)
    End Function
    Public Overrides Function Remove(ByVal item As String) As Boolean
        If Me.ContainsKey(item) Then
            RemoveHandler Me.Item(item).ActionStart, AddressOf Me.DoActionStart
            RemoveHandler Me.Item(item).ActionChanged, AddressOf Me.DoActionChanged
            RemoveHandler Me.Item(item).ActionStop, AddressOf Me.DoActionStop
        End If
        Return MyBase.Remove(item)
    End Function
    Private Sub DoActionStart(ByVal [Action] As String, ByVal Device As String, ByVal Value As Integer)
        Try
            RaiseEvent ActionStart([Action], Device, Value)
        Catch
        End Try
    End Sub
    Private Sub DoActionChanged(ByVal [Action] As String, ByVal Device As String, ByVal Value As Integer)
        Try
            RaiseEvent ActionChanged([Action], Device, Value)
        Catch
        End Try
    End Sub
    Private Sub DoActionStop(ByVal [Action] As String, ByVal Device As String)
        Try
            RaiseEvent ActionStop([Action], Device)
        Catch
        End Try
    End Sub

End Class
