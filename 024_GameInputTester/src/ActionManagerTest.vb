' Loads action definitions from a chosen XML file into an ActionManager and logs its ActionStart,
' ActionChanged and ActionStop events to a list box. A one-shot 10 ms timer drives polling: each
' Elapsed calls Capture while holding a lock on the manager, then restarts the timer while the
' form exists. Opening the file dialog stops polling and activation restarts it. Closing the form
' stops and disposes the timer before it unacquires and disposes the manager.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.DirectInput
Imports System
Imports GameInput
Imports System.Threading
Imports System.Timers
Public Class ActionManagerTest
    Private WithEvents mobjAM As ActionManager
    Private WithEvents mobjTimer As System.Timers.Timer

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles Button1.Click
        ' Stopping first keeps Capture from running against the actions while they are cleared and
        ' reloaded.
        mobjTimer.Stop()
        Dim OFD As New OpenFileDialog
        Try
            OFD.Filter = "ActionFiles *.xml|*.xml|All Files|*.*"
            If OFD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                mobjAM.Actions.Clear()
                mobjAM.Load(OFD.FileName, True, True)
                ' The button stays disabled after a successful load, so actions can be loaded only
                ' once per form; a cancelled dialog leaves it enabled.
                Me.Button1.Enabled = False

            End If
        Finally
            If OFD IsNot Nothing Then OFD.Dispose()
        End Try
        ' Polling resumes here: without a window manager (Mono under Xvfb) closing the dialog
        ' raises no Activated, and the form never holds the focus itself.
        Me.ActionManagerTest_Activated(Me, Nothing)
    End Sub

    Private Sub ActionManagerTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        Me.Show()
        Me.Focus()
        Application.DoEvents()
        mobjAM = New ActionManager(Me)
        Control.CheckForIllegalCrossThreadCalls = False
        mobjTimer = New System.Timers.Timer
        ' Elapsed runs on this form's thread: list updates from the timer thread hang Mono's WinForms.
        mobjTimer.SynchronizingObject = Me
        mobjTimer.Interval = 10
        ' Each tick fires once and is restarted only after Capture returns, so ticks never overlap
        ' and the real period is 10 ms plus the Capture time.
        mobjTimer.AutoReset = False
        mobjTimer.Start()
    End Sub

    Private Sub ActionManagerTest_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Activated
        If mobjTimer IsNot Nothing Then mobjTimer.Start()
    End Sub

    Private Sub ActionManagerTest_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) _
        Handles MyBase.FormClosed
        If mobjTimer IsNot Nothing Then
            mobjTimer.Stop()
            mobjTimer.Dispose()
        End If
        mobjTimer = Nothing
        If mobjAM IsNot Nothing Then
            mobjAM.Unaquire()
            mobjAM.Dispose()
        End If
        mobjAM = Nothing
    End Sub

    Private Sub mobjTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) _
         Handles mobjTimer.Elapsed
        Try
            If mobjAM IsNot Nothing Then
                SyncLock mobjAM
                    Call mobjAM.Capture()
                End SyncLock
            End If
            ' An exception from Capture skips this restart and is swallowed by the empty Catch, so
            ' polling halts until the next Activated.
            If Not Me.Disposing AndAlso Me.Created Then
                mobjTimer.Start()
            End If
        Catch
        End Try
    End Sub

    Private Sub mobjAM_ActionChanged(ByVal Action As String, ByVal Device As String, ByVal Value As Integer) _
        Handles mobjAM.ActionChanged
        lbItems.Items.Add("ActionChanged: Action-" + Action + " Device-" + Device + " Value-" + Value.ToString)
        Call CleanList()
    End Sub

    Private Sub mobjAM_ActionStart(ByVal Action As String, ByVal Device As String, ByVal Value As Integer) _
        Handles mobjAM.ActionStart
        lbItems.Items.Add("ActionStart: Action-" + Action + " Device-" + Device + " Value-" + Value.ToString)
        Call CleanList()
    End Sub

    Private Sub mobjAM_ActionStop(ByVal Action As String, ByVal Device As String) _
        Handles mobjAM.ActionStop
        lbItems.Items.Add("ActionStop: Action-" + Action + " Device-" + Device)
        Call CleanList()
    End Sub

    ''' <summary>
    ''' Drops the oldest entries until at most 100 remain, then selects the last entry so the list
    ''' scrolls to the newest event.
    ''' </summary>
    Private Sub CleanList()
        Do While lbItems.Items.Count > 100
            lbItems.Items.RemoveAt(0)
        Loop
        lbItems.SelectedIndex = lbItems.Items.Count - 1
    End Sub
End Class
