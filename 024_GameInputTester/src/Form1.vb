''' <summary>
''' Launcher form in which each of the six buttons opens one test dialog modally, with this form as
''' its owner. Every dialog is built inside a Using block, so it is disposed as soon as ShowDialog
''' returns. This is needed because a form shown with ShowDialog is only hidden when it closes, not
''' disposed. The launcher keeps no state between clicks, so each click creates a fresh dialog.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Using objForm As DeviceAvailible = New DeviceAvailible
            objForm.ShowDialog(Me)
        End Using

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Using objForm As AvailibleDevices = New AvailibleDevices
            objForm.ShowDialog(Me)
        End Using

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Using objForm As KeyboardTest = New KeyboardTest
            objForm.ShowDialog(Me)
        End Using

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Using objForm As MouseTest = New MouseTest
            objForm.ShowDialog(Me)
        End Using

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Using objForm As JoystickTest = New JoystickTest
            objForm.ShowDialog(Me)
        End Using

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

        Using objForm As ActionManagerTest = New ActionManagerTest
            objForm.ShowDialog(Me)
        End Using

    End Sub

End Class
