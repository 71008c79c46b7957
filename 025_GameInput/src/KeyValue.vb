' Tracks one DirectInput key for the Keyboard class. While the key is down, GetValue returns the
' key's numeric code; while it is up, it returns Integer.MinValue, and StateChanged is raised on
' each transition. Keyboard raises KeyPressed and KeyReleased only inside Capture, so the value
' changes only when the keyboard is captured.
Option Explicit On
Option Strict On

Imports Microsoft.DirectX.DirectInput

#Region " KeyValue class "

Public Class KeyValue
    Implements IValue

    Public Event StateChanged() Implements IValue.StateChanged

    Protected Friend WithEvents mobjKB As Keyboard
    Property Keyboard() As Keyboard
        Get
            Return mobjKB
        End Get
        Set(ByVal value As Keyboard)
            mobjKB = value
        End Set
    End Property

    Protected Friend mintKey As Key
    Property Key() As Key
        Get
            Return mintKey
        End Get
        Set(ByVal value As Key)
            mintKey = value
        End Set
    End Property

    Sub New(ByVal KB As Keyboard, ByVal key As Key)
        MyBase.New()
        If KB Is Nothing Then Throw New ArgumentNullException("KB")
        mobjKB = KB
        mintKey = key
    End Sub

    ''' <summary>
    ''' Integer.MinValue marks the released state. The active and inactive StateValue pairs compare
    ''' against it rather than 0, because a pressed key stores its own code.
    ''' </summary>
    Protected Friend mintValue As Integer = Integer.MinValue
    Function GetValue() As Integer Implements IValue.GetValue
        Return mintValue
    End Function

    Function ActiveStateValue() As StateValue Implements IValue.ActiveStateValue
        Return New StateValue(Compare.NotEqualTo, Integer.MinValue)
    End Function

    Function InActiveStateValue() As StateValue Implements IValue.InActiveStateValue
        Return New StateValue(Compare.Equals, Integer.MinValue)
    End Function

    ''' <summary>
    ''' Exceptions from StateChanged handlers are swallowed here, so they cannot escape into
    ''' Keyboard.Capture's loop over the keys.
    ''' </summary>
    Private Sub mobjKB_KeyPressed(ByVal Key As Microsoft.DirectX.DirectInput.Key) Handles mobjKB.KeyPressed
        If Key = mintKey Then
            mintValue = CInt(Key)
            Try
                RaiseEvent StateChanged()
            Catch
            End Try
        End If
    End Sub

    Private Sub mobjKB_KeyReleased(ByVal Key As Microsoft.DirectX.DirectInput.Key) Handles mobjKB.KeyReleased
        If Key = mintKey Then
            mintValue = Integer.MinValue
            Try
                RaiseEvent StateChanged()
            Catch
            End Try
        End If
    End Sub

End Class

#End Region
