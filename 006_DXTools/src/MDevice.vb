' Pairs a DirectInput device with an initialized flag and a Vector3 position.
Imports Microsoft.directx
Imports Microsoft.directx.directinput


Public Class MDevice
    Friend mobjDevice As Device
    Friend mblnMouseInitilized As Boolean = False
    Friend mobjMousePosition As Microsoft.directx.Vector3
End Class
