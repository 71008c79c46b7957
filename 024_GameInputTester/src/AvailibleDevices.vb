' Fills the list box with the device names from Manager.GetListOfAvailibleDevices when the form
' loads.
Imports GameInput

Public Class AvailibleDevices

    Private Sub AvailibleDevices_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Devices As System.Collections.Specialized.StringCollection
        Devices = Manager.GetListOfAvailibleDevices()
        For Each Device As String In Devices
            lbItems.Items.Add(Device)
        Next
    End Sub

End Class
