' Shows the identity details of the first display adapter as text until the user clicks or presses
' any key. Run reads the adapter information and rebuilds the text every frame. DoInit and
' DoCleanUp add and remove the two handlers that close the form, which ends the loop.
Imports DXTTesterExt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports COM = System.Runtime.InteropServices.ComTypes

Public Class CardInfo
    Inherits BaseExample
    Implements IExample

    Public Sub Run() Implements IExample.Run
        Dim Txt As String
        Dim Adapt As AdapterInformation

        DoInit()

        Do While mobjForm.Created
            DXTools.Graphics.BeginScene()

            ' Only adapter 0 is shown, and its information is queried again on every frame.
            Adapt = Manager.Adapters(0)
            ' Every field is appended on its own line, followed by the exit hint.
            With Adapt.Information
                Txt = String.Empty
                Txt &= "Adapter: " & Adapt.Adapter.ToString() & vbNewLine
                Txt &= "Discription: " & .Description & vbNewLine
                Txt &= "DeviceID: " & .DeviceId.ToString() & vbNewLine
                Txt &= "DeviceIdentifier: " & .DeviceIdentifier.ToString() & vbNewLine
                Txt &= "DeviceName: " & .DeviceName & vbNewLine
                Txt &= "DriverName: " & .DriverName & vbNewLine
                Txt &= "DriverVersion: " & .DriverVersion.ToString() & vbNewLine
                Txt &= "Revision: " & .Revision & vbNewLine
                Txt &= "SubSystemID: " & .SubSystemId & vbNewLine
                Txt &= "VendorID: " & .VendorId & vbNewLine
                Txt &= "WhqlLevel: " & .WhqlLevel & vbNewLine
                Txt &= "Click or press any key to exit..."
            End With
            DXTools.DrawingHelpers.DrawText(Txt, 50, 50)

            DXTools.Graphics.EndScene()
            Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' Guarded so cleanup also works when the form was never created.
        If mobjForm IsNot Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If
        MyBase.DoCleanUp()
    End Sub

    Protected Overloads Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = DepthFormat.D16)
        ' The optional arguments are not passed on, so the base runs with its own defaults.
        MyBase.DoInit()
        mobjForm.Text = "D3D VideoCard Info Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub
    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates how to get info about your video card."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New Drawing.Bitmap(Me.GetType(), "VidCardInfo.png")
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Video Card Information"
    End Function
End Class
