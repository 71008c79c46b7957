Public Class MainForm

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        Me.Hide()

        ' The game runs inside this call; the menu is shown again only after it returns and the
        ' game is disposed.
        Dim Game As New PrireVel()
        Game.PlayTheGame()
        Game.Dispose()
        Game = Nothing

        Me.Show()
    End Sub

    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    Private Sub GotButtonFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuit.GotFocus, btnPlay.GotFocus, btnOptions.GotFocus, btnHelp.GotFocus, btnCredits.GotFocus
        ' if focus gets set to one of the buttons, then set it back to the form 
        ' so pressing spacebar or enter or whatever does not start games, etc
        Me.Focus()
    End Sub
End Class
