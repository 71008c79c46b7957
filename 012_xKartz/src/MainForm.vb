''' <summary>
''' The main menu form.
''' </summary>
Public Class MainForm

    Private Sub btnPlay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlay.Click

        ' The menu stays hidden until PlayTheGame returns, then shows again.
        Me.Hide()
        Dim _game As New Blockanoidz()
        _game.PlayTheGame()
        ' Dispose closes the game's window and releases its device, as 001's menu does.
        _game.Dispose()

        _game = Nothing

        Me.Show()

    End Sub

    Private Sub btnQuit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuit.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Moves the focus from the button to the form.
    ''' </summary>
    Private Sub GotButtonFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuit.GotFocus, btnPlay.GotFocus, btnOptions.GotFocus, btnCredits.GotFocus, btnHelp.GotFocus

        ' Any menu button that gets focus hands it straight back to the form.
        Me.Focus()

    End Sub

End Class
