''' <summary>
''' Tracks keyboard state for a Windows Forms control and maps actions of any type T to keys.
''' KeyDown and KeyUp on the attached control set entries in a Keys-to-Boolean table. Queries read
''' that table either by key or through the key bound to an action. A key never seen is added as not
''' pressed the first time it is queried, so queries also grow the state table. Dispose clears both
''' tables and drops the control, so no other member may be used after it.
''' </summary>
Public Class HandleKB(Of T)
    Implements IDisposable

    Protected Friend mobjKeyBinds As New Dictionary(Of T, Keys)
    Protected Friend mobjKeyStates As New Dictionary(Of Keys, Boolean)

    Private WithEvents mobjControl As Control

    ''' <summary>
    ''' Because the field is declared WithEvents, assigning a new control moves the KeyDown and
    ''' KeyUp handlers from the old control to the new one.
    ''' </summary>
    Public Property Control() As Control
        Get
            Return mobjControl
        End Get
        Set(ByVal value As Control)
            mobjControl = value
        End Set
    End Property

    ''' <summary>
    ''' Dictionary.Item throws KeyNotFoundException for an action with no binding. Check IsBinded
    ''' first, or use GetKeyBind, which returns Keys.None instead.
    ''' </summary>
    Public Function GeyState(ByVal Action As T) As Boolean
        Dim Key As Keys = mobjKeyBinds.Item(Action)
        If mobjKeyStates.ContainsKey(Key) = False Then mobjKeyStates.Add(Key, False)
        Return mobjKeyStates.Item(Key)
    End Function

    Public Function GeyState(ByVal Key As Keys) As Boolean
        If mobjKeyStates.ContainsKey(Key) = False Then mobjKeyStates.Add(Key, False)
        Return mobjKeyStates.Item(Key)
    End Function

    Public Function GetPressedKeys() As Dictionary(Of Keys, Boolean)
        Return DoGetKeyList(True)
    End Function

    Public Function GetUnpressedKeys() As Dictionary(Of Keys, Boolean)
        Return DoGetKeyList(False)
    End Function

    ''' <summary>
    ''' Builds a set of bound keys whose state equals KeyState; the True value is only a marker. A
    ''' key bound to two actions, such as Space for both Jump and Fire, appears once because the key
    ''' itself is the dictionary key.
    ''' </summary>
    Private Function DoGetKeyList(ByVal KeyState As Boolean) As Dictionary(Of Keys, Boolean)
        Dim objKeys As New Dictionary(Of Keys, Boolean)
        For Each Key As T In mobjKeyBinds.Keys
            Dim Bind As Keys = mobjKeyBinds.Item(Key)
            If mobjKeyStates.ContainsKey(Bind) = False Then mobjKeyStates.Add(Bind, False)
            If mobjKeyStates.Item(Bind) = KeyState Then objKeys.Item(Bind) = True
        Next
        Return objKeys
    End Function
    ''' <summary>
    ''' Binding an action again replaces its previous key. Several actions may share one key.
    ''' </summary>
    Public Sub Bind(ByVal Action As T, ByVal Key As Keys)
        If mobjKeyBinds.ContainsKey(Action) = True Then mobjKeyBinds.Remove(Action)
        mobjKeyBinds.Add(Action, Key)
    End Sub

    Public Function IsBinded(ByVal Action As T) As Boolean
        Return mobjKeyBinds.ContainsKey(Action)
    End Function

    Public Function GetKeyBind(ByVal Action As T) As Keys
        If mobjKeyBinds.ContainsKey(Action) = True Then Return mobjKeyBinds.Item(Action)
        Return Keys.None
    End Function

    Public Sub Unbind(ByVal Action As T)
        If mobjKeyBinds.ContainsKey(Action) Then mobjKeyBinds.Remove(Action)
    End Sub

    Public Sub New(ByVal Ctrl As Control)
        Control = Ctrl
    End Sub


#Region "IDisposable Support"
    ''' <summary>
    ''' Once this is set, later Dispose calls skip the clearing, so they never touch the
    ''' dictionaries after they have been set to Nothing.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            mobjKeyBinds.Clear()
            mobjKeyBinds = Nothing

            mobjKeyStates.Clear()
            mobjKeyStates = Nothing
            mobjControl = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

#Region " Control Events "
    Private Sub mobjControl_KeyWasPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjControl.KeyDown
        ' Auto-repeat while a key is held raises KeyDown again, which only keeps the entry True.
        If mobjKeyStates.ContainsKey(e.KeyCode) = False Then mobjKeyStates.Add(e.KeyCode, True)
        mobjKeyStates.Item(e.KeyCode) = True
    End Sub

    Private Sub mobjControl_KeyWasReleased(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjControl.KeyUp
        If mobjKeyStates.ContainsKey(e.KeyCode) = False Then mobjKeyStates.Add(e.KeyCode, False)
        mobjKeyStates.Item(e.KeyCode) = False
    End Sub
#End Region

End Class
