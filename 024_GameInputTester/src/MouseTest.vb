' Shows mouse activity from a GameInput Mouse in a list, with one line per button press or release
' and per X, Y or Z axis change. The form sets up a one-shot 10 ms timer that polls the device the
' same way the keyboard tester does. Here the whole tick runs inside a Try that discards any
' exception. FormClosed tears down the timer and then the device, and checks each one for Nothing,
' so closing before Load finishes does not fail. Pressing Escape closes the form.
Imports GameInput

Public Class MouseTest
    Private WithEvents mobjInput As Mouse
    Private WithEvents mobjTimer As System.Timers.Timer

    Private Sub MouseTest_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If mobjTimer IsNot Nothing Then
            mobjTimer.Start()
        End If
    End Sub

    Private Sub MouseTest_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' The null checks let this run safely even if Load never created the timer or the device.
        If mobjTimer IsNot Nothing Then
            mobjTimer.Stop()
            mobjTimer.Dispose()
        End If
        mobjTimer = Nothing

        If mobjInput IsNot Nothing Then
            mobjInput.Dispose()
        End If
        mobjInput = Nothing
    End Sub

    Private Sub MouseTest_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape is the only key handled. Close raises FormClosed, which releases the timer and
        ' the device.
        Select Case e.KeyCode
            Case Keys.Escape
                Close()
        End Select
    End Sub

    Private Sub MouseTest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Show()
        Focus()

        mobjInput = New Mouse(Me, True, True)

        'timer runs on another thread so it can update this form
        CheckForIllegalCrossThreadCalls = False

        mobjTimer = New System.Timers.Timer
        ' Elapsed runs on this form's thread: list updates from the timer thread hang Mono's WinForms.
        mobjTimer.SynchronizingObject = Me
        mobjTimer.Interval = 10
        ' AutoReset is False, so the timer fires once per Start. Elapsed starts it again, which
        ' keeps ticks from overlapping.
        mobjTimer.AutoReset = False
        mobjTimer.Start()
    End Sub

    Private Sub mobjTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mobjTimer.Elapsed
        ' Every exception is discarded. The restart call sits inside the Try, so an exception
        ' thrown before it ends the polling chain until Activated starts the timer again.
        Try
            If mobjInput IsNot Nothing Then
                SyncLock mobjInput
                    If mobjInput.Poll Then
                        mobjInput.Capture()
                    End If
                End SyncLock
            End If

            ' The timer restarts only while the form is created and not being disposed. This stops
            ' polling after the form closes.
            If Not Disposing AndAlso Created Then
                mobjTimer.Start()
            End If
        Catch
            'do nothing, just hope it goes away
        End Try
    End Sub

    Private Sub mobjInput_ButtonPressed(ByVal ButtonIndex As Integer) Handles mobjInput.ButtonPressed
        lbItems.Items.Add("ButtonPressed: " & ButtonIndex.ToString)
        CleanList()
    End Sub

    Private Sub mobjInput_ButtonReleased(ByVal ButtonIndex As Integer) Handles mobjInput.ButtonReleased
        lbItems.Items.Add("ButtonReleased: " & ButtonIndex.ToString)
        CleanList()
    End Sub

    Private Sub mobjInput_ButtonsDown(ByVal Buttons As GameInput.ButtonList) Handles mobjInput.ButtonsDown
        Dim tButtons As String = String.Empty
        ' Each button index is followed by a space, so "1 3 " is listed for buttons 1 and 3, and
        ' an empty list gives just the label.
        For I As Integer = 0 To Buttons.Count - 1
            tButtons &= Buttons(I).ToString & " "
        Next

        lbItems.Items.Add("ButtonsDown: " & tButtons)
        CleanList()
    End Sub

    Private Sub mobjInput_ButtonsUp(ByVal Buttons As GameInput.ButtonList) Handles mobjInput.ButtonsUp
        Dim tButtons As String = String.Empty
        For I As Integer = 0 To Buttons.Count - 1
            tButtons &= Buttons(I).ToString & " "
        Next

        lbItems.Items.Add("ButtonsUp: " & tButtons)
        CleanList()
    End Sub

    Private Sub CleanList()
        ' Keeps at most 100 lines by removing them from the top, then selects the last one so the
        ' newest entry stays visible.
        While lbItems.Items.Count > 100
            lbItems.Items.RemoveAt(0)
        End While

        lbItems.SelectedIndex = lbItems.Items.Count - 1
    End Sub

    Private Sub mobjInput_XAxisChanged(ByVal Value As Integer) Handles mobjInput.XAxisChanged
        ' Each change to an axis value adds its own line, so mouse movement quickly fills the list
        ' up to the 100-line cap.
        lbItems.Items.Add("XAxis: " & Value.ToString)
        CleanList()
    End Sub

    Private Sub mobjInput_YAxisChanged(ByVal Value As Integer) Handles mobjInput.YAxisChanged
        lbItems.Items.Add("YAxis: " & Value.ToString)
        CleanList()
    End Sub

    Private Sub mobjInput_ZAxisChanged(ByVal Value As Integer) Handles mobjInput.ZAxisChanged
        lbItems.Items.Add("ZAxis: " & Value.ToString)
        CleanList()
    End Sub
End Class
