' Shows keyboard activity from a GameInput Keyboard as lines in a list. Load creates the device
' and a one-shot 10 ms timer. Each Elapsed tick polls the device and re-arms the timer. The key
' handlers add one line each and call CleanList to cap the list. FormClosed stops the timer before
' disposing the device.
Imports GameInput

Public Class KeyboardTest
    Private WithEvents mobjInput As Keyboard
    Private WithEvents mobjTimer As System.Timers.Timer

    Private Sub KeyboardTest_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The timer is Nothing until Load creates it and again after FormClosed, so this restarts
        ' polling only while the form is set up.
        If mobjTimer IsNot Nothing Then
            mobjTimer.Start()
        End If
    End Sub

    Private Sub KeyboardTest_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The timer is stopped before the device is disposed, so no later tick polls a disposed
        ' device.
        mobjTimer.Stop()
        mobjTimer.Dispose()
        mobjTimer = Nothing

        mobjInput.Dispose()
        mobjInput = Nothing
    End Sub

    Private Sub KeyboardTest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Show()
        Focus()

        mobjInput = New Keyboard(Me, False, True)

        'timer runs on another thread so it can update this form
        CheckForIllegalCrossThreadCalls = False

        mobjTimer = New System.Timers.Timer
        ' Elapsed runs on this form's thread: list updates from the timer thread hang Mono's WinForms.
        mobjTimer.SynchronizingObject = Me
        mobjTimer.Interval = 10
        ' This is a one-shot timer that Elapsed re-arms itself, so a tick starts only after the
        ' previous poll finishes and ticks never overlap.
        mobjTimer.AutoReset = False
        mobjTimer.Start()
    End Sub

    Private Sub mobjTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mobjTimer.Elapsed
        If mobjInput IsNot Nothing Then
            SyncLock mobjInput
                ' Capture runs only when Poll returns True.
                If mobjInput.Poll Then
                    mobjInput.Capture()
                End If
            End SyncLock
        End If

        ' The timer is re-armed only while the form exists and is not being disposed, so the chain
        ' ends with the form.
        If Not Disposing AndAlso Created Then
            mobjTimer.Start()
        End If
    End Sub

    Private Sub mobjInput_KeyPressed(ByVal Key As Microsoft.DirectX.DirectInput.Key) Handles mobjInput.KeyPressed
        lbItems.Items.Add("KeyPressed: " & Key.ToString)
        CleanList()
    End Sub

    Private Sub mobjInput_KeyReleased(ByVal Key As Microsoft.DirectX.DirectInput.Key) Handles mobjInput.KeyReleased
        lbItems.Items.Add("KeyReleased: " & Key.ToString)
        CleanList()
    End Sub

    Private Sub mobjInput_KeysDown(ByVal Keys As GameInput.KeyList) Handles mobjInput.KeysDown
        ' Each key is followed by a space, and an empty list gives just the label.
        Dim tKeys As String = String.Empty

        For I As Integer = 0 To Keys.Count - 1
            tKeys &= Keys(I).ToString & " "
        Next

        lbItems.Items.Add("KeysDown: " & tKeys)
        CleanList()
    End Sub

    Private Sub mobjInput_KeysUp(ByVal Keys As GameInput.KeyList) Handles mobjInput.KeysUp
        Dim tKeys As String = String.Empty

        For I As Integer = 0 To Keys.Count - 1
            tKeys &= Keys(I).ToString & " "
        Next

        lbItems.Items.Add("KeysUp: " & tKeys)
        CleanList()
    End Sub

    Private Sub CleanList()
        ' Removes the oldest entries from the top until at most 100 remain, then selects the last
        ' one so the newest line stays in view. For example, 101 items become 100, with index 99
        ' selected.
        While lbItems.Items.Count > 100
            lbItems.Items.RemoveAt(0)
        End While

        lbItems.SelectedIndex = lbItems.Items.Count - 1
    End Sub
End Class
