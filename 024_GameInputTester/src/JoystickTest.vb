' Opens the first listed device that is not the mouse or keyboard as a GameInput.Joystick and logs
' its axis and button events to a list box. A one-shot System.Timers.Timer drives the polling:
' each Elapsed polls and captures the device under a lock, then restarts the timer while the form
' is alive. Every event handler appends a line, and CleanList then trims the list. Closing the
' form disposes the timer first and then the joystick.
Imports System.Timers

Public Class JoystickTest

    Private WithEvents mobjInput As GameInput.Joystick
    Private WithEvents mobjTimer As Timer

#Region "Form Level Events"

    ''' <summary>
    ''' Load calls Me.Show before it creates the timer, so Activated can fire while the field is
    ''' still Nothing.
    ''' </summary>
    Private Sub JoystickTest_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If Me.mobjTimer IsNot Nothing Then
            Me.mobjTimer.Start()
        End If

    End Sub

    Private Sub JoystickTest_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' The timer is stopped before the joystick is disposed, so it cannot schedule another poll
        ' of a disposed device. Setting both fields to Nothing makes the null checks in Activated
        ' and Elapsed skip them.
        If (Me.mobjTimer IsNot Nothing) Then
            Me.mobjTimer.Stop()
            Me.mobjTimer.Dispose()
        End If

        Me.mobjTimer = Nothing

        If (Me.mobjInput IsNot Nothing) Then
            Me.mobjInput.Dispose()
        End If

        Me.mobjInput = Nothing

    End Sub

    Private Sub JoystickTest_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case Windows.Forms.Keys.Escape
                Me.Close()
        End Select

    End Sub

    Private Sub JoystickTest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Show()
        Me.Focus()

        ' Names are trimmed and lower-cased before they are compared, and the lower-cased name is
        ' what goes to the Joystick constructor. For the list "Keyboard", "Mouse", "Gamepad 1",
        ' the first two are skipped and "gamepad 1" is opened. An empty list leaves the field
        ' Nothing.
        For Each strDeviceName As String In GameInput.Manager.GetListOfAvailibleDevices
            strDeviceName = strDeviceName.Trim.ToLower
            Select Case strDeviceName
                Case "mouse", "keyboard"
                    ' Do nothing...
                Case Else
                    ' Get the first joystick, or gamepad device.
                    Me.mobjInput = New GameInput.Joystick(strDeviceName, Me, True, True)
                    Exit For
            End Select
        Next

        If (Me.mobjInput Is Nothing) Then
            MessageBox.Show("No joystick could be found!")
            Me.Close()
        Else
            Me.mobjInput.SetMinMaxValues(-100, 100)

            ' Prevent errors that arise from the amount of data being queued.
            Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
            Me.mobjTimer = New Timer
            ' Elapsed runs on this form's thread: list updates from the timer thread hang Mono's WinForms.
            Me.mobjTimer.SynchronizingObject = Me
            Me.mobjTimer.Interval = 10.0
            ' With AutoReset off, the timer fires once per Start. Elapsed restarts it only after
            ' its poll finishes, so polls never overlap, and each starts 10 ms after the previous
            ' one ends.
            Me.mobjTimer.AutoReset = False
            Me.mobjTimer.Start()
        End If

    End Sub

#End Region

#Region "Timer Events"

    ''' <summary>
    ''' Capture runs only when Poll returns True, and it is what raises the input events handled
    ''' below. If an exception is thrown before the restart, the chain stops until Activated starts
    ''' the timer again.
    ''' </summary>
    Private Sub mobjTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mobjTimer.Elapsed

        Try
            If (Me.mobjInput IsNot Nothing) Then
                SyncLock Me.mobjInput
                    If Me.mobjInput.Poll Then
                        Me.mobjInput.Capture()
                    End If
                End SyncLock
            End If

            If Not Me.Disposing AndAlso Me.Created Then
                Me.mobjTimer.Start()
            End If
        Catch
            ' Do nothing with the error... Don't even try to log it.
        End Try

    End Sub

#End Region

#Region "Input Methods"

    Private Sub mobjInput_AxisChanged(ByVal Axis As GameInput.Joystick.Axis, ByVal Component As GameInput.Joystick.AxisComponent, ByVal Index As Integer, ByVal Value As Integer) Handles mobjInput.AxisChanged

        ' This is a dead zone: values from -9 to 9 are dropped, so 9 is skipped and -10 is logged.
        If Math.Abs(Value) < 10 Then
            Return
        End If

        Me.lbItems.Items.Add(String.Concat("Axis: ", Axis.ToString, " Component: ", Component.ToString, " Index: ", Index.ToString, " Value: ", Value.ToString))
        Me.CleanList()

    End Sub

    Private Sub mobjInput_ButtonPressed(ByVal ButtonIndex As Integer) Handles mobjInput.ButtonPressed

        Me.lbItems.Items.Add(String.Concat("ButtonPressed: ", ButtonIndex.ToString))
        Me.CleanList()

    End Sub

    Private Sub mobjInput_ButtonReleased(ByVal ButtonIndex As Integer) Handles mobjInput.ButtonReleased

        Me.lbItems.Items.Add(String.Concat("ButtonReleased: ", ButtonIndex.ToString))
        Me.CleanList()

    End Sub

    ''' <summary>
    ''' Each entry's ToString is followed by a space, so buttons 0 and 3 give "ButtonsDown: 0 3 ",
    ''' and an empty list gives "ButtonsDown: ".
    ''' </summary>
    Private Sub mobjInput_ButtonsDown(ByVal Buttons As GameInput.ButtonList) Handles mobjInput.ButtonsDown

        Dim strButtonString As String = String.Empty
        For i As Integer = 0 To Buttons.Count - 1
            strButtonString &= Buttons(i).ToString & Space(1)
        Next
        Me.lbItems.Items.Add(String.Concat("ButtonsDown: ", strButtonString))
        Me.CleanList()

    End Sub

    Private Sub mobjInput_ButtonsUp(ByVal Buttons As GameInput.ButtonList) Handles mobjInput.ButtonsUp

        Dim strButtonString As String = String.Empty
        For i As Integer = 0 To Buttons.Count - 1
            strButtonString &= Buttons(i).ToString & Space(1)
        Next
        Me.lbItems.Items.Add(String.Concat("ButtonsUp: ", strButtonString))
        Me.CleanList()

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Each handler calls this after adding one line, so the list holds at most 101 items on entry.
    ''' The oldest items are removed from the top until 100 remain, and then the last item is
    ''' selected so the newest entry stays in view.
    ''' </summary>
    Private Sub CleanList()

        While Me.lbItems.Items.Count > 100
            Me.lbItems.Items.RemoveAt(0)
        End While

        Me.lbItems.SelectedIndex = Me.lbItems.Items.Count - 1

    End Sub

#End Region

End Class
