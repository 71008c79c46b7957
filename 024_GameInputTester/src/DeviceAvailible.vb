''' <summary>
''' Asks GameInput.Manager whether the device named in the text box is available, passing the check
''' box state as well, shows the answer in the label, then starts a timer whose first tick clears
''' the label and stops it.
''' </summary>
Public Class DeviceAvailible

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        If GameInput.Manager.IsDeviceAvailible(Me.TextBox1.Text, Me.CheckBox1.Checked) Then
            Me.lblResult.Text = "Device Is Availible"
        Else
            Me.lblResult.Text = "Device Is NOT Availible"
        End If

        Me.Timer1.Start()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Me.lblResult.Text = String.Empty
        Me.Timer1.Stop()

    End Sub

End Class
