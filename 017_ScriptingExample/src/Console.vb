Public Class Console
    Inherits System.Windows.Forms.Form

    Private Sub Console_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        'Object "Garbage Collection"
        mobjCM = Nothing
    End Sub

    'Keep the user from closing the console window
    Private Sub Console_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user is cancelled; closes from code or at Windows shutdown still go
        ' through.
        e.Cancel = (e.CloseReason = CloseReason.UserClosing)
    End Sub

    Private Sub txtInput_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtInput.KeyUp
        Select Case e.KeyCode
            Case Keys.Enter
                'CodeStyle guidles says that no one should use the 
                'me operator unless it is to deserniment from a 
                '"variable" with the same name in the scope

                'Name 1 of the pluss points of this design it allows
                'the commands to work on multiply console windows
                'at the same time. (The localizaton doc calls the console
                'window a terminal, which in all reality is a more correct term)

                mobjCM.ExecuteString(Me.txtInput.Text)

                ' Results are not taken from this call; they arrive through AfterCommandExecuted.
                txtInput.Clear()
        End Select
    End Sub

    'Finally writing out the result
    Private Sub mobjCM_CommandExecuted(ByVal Sender As Object, ByVal e As xGameConsole.ReturnValueEventArgs) Handles mobjCM.AfterCommandExecuted
        ' Each result goes on its own line, and a Nothing result appends an empty line.
        txtConsole.AppendText(e.ReturnValue & ControlChars.CrLf)
    End Sub

End Class
