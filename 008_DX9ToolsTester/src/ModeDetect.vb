'
'Demostrates the use of the ModeAvailible function
'

Imports Microsoft.DirectX.Direct3D
Imports DXTools

Public Class ModeDetect
    Inherits DXTTesterExt.BaseExample
    Implements DXTTesterExt.IExample

    ''' <summary>
    ''' Built once in DoInit and drawn unchanged every frame.
    ''' </summary>
    Private Message As String

#Region " BaseExample class implementation implementations "

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit(True, False, DepthFormat.D16)

        Do While mobjForm.Created
            BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            SetDrawColor(Color.Yellow)
            ' Message holds one line per tested mode, each ended by vbNewLine, so the results draw
            ' stacked downward from (50, 50).
            DrawText(Message, 50, 50)

            EndScene(True, Filter.None, -1)

            Application.DoEvents()
        Loop

        DoCleanUp()
    End Sub

#End Region

#Region " Class level methods "

    Protected Overrides Sub DoCleanUp()
        ' These match the AddHandler calls in DoInit.
        RemoveHandler mobjForm.Click, AddressOf Form_Click
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        MyBase.DoCleanUp()
    End Sub

#Region " Event Handlers "

    Private Sub Form_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mobjForm.Close()
    End Sub

#End Region

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit(True, False, DepthFormat.D16)

        mobjForm.Text = "Mode Detect Example"

        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        ' Twelve checks: three resolutions (640x480, 800x600 and 1024x768), each with four
        ' formats. Results are gathered only here, so they stay fixed while the example runs.
        Message = TestMode(640, 480, Format.X8R8G8B8) & vbNewLine
        Message &= TestMode(640, 480, Format.A8R8G8B8) & vbNewLine
        Message &= TestMode(640, 480, Format.R5G6B5) & vbNewLine
        Message &= TestMode(640, 480, Format.R8G8B8) & vbNewLine
        Message &= TestMode(800, 600, Format.X8R8G8B8) & vbNewLine
        Message &= TestMode(800, 600, Format.A8R8G8B8) & vbNewLine
        Message &= TestMode(800, 600, Format.R5G6B5) & vbNewLine
        Message &= TestMode(800, 600, Format.R8G8B8) & vbNewLine
        Message &= TestMode(1024, 768, Format.X8R8G8B8) & vbNewLine
        Message &= TestMode(1024, 768, Format.A8R8G8B8) & vbNewLine
        Message &= TestMode(1024, 768, Format.R5G6B5) & vbNewLine
        Message &= TestMode(1024, 768, Format.R8G8B8) & vbNewLine
    End Sub

    Private Function TestMode(ByVal W As Integer, ByVal H As Integer, ByVal Fmt As Format) As String
        Dim strTemp As String

        ' Fmt.ToString gives the enum member name, so a line reads like 640, 480, X8R8G8B8
        ' followed by the result text.
        strTemp = W.ToString & ", " & H.ToString & ", " & Fmt.ToString

        ' The first argument is always 0; only width, height and format vary between calls.
        If ModeAvailible(0, W, H, Fmt) Then
            Return strTemp & " Is avalible."
        Else
            Return strTemp & " Is not avalible."
        End If
    End Function

#End Region

#Region " IExample implementation "

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates code that uses the ModeAvailible method to dertermin availible display modes."
    End Function

    ' Returns a screenshot of the example in action in order
    ' to display it on the listing form.
    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New System.Drawing.Bitmap(Me.GetType, "ModeDetect.png")
    End Function

    ' Returns the name used for the example. This name will
    ' show up in the list on the listing form.
    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Mode Detect"
    End Function


#End Region

End Class
