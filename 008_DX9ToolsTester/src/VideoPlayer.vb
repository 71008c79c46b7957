' Plays a video file centred on the example form and repeats it. DoInit creates the Video, hosts
' it in a PictureBox sized to the video and starts playback. Run pumps window messages while the
' form exists and seeks back to the start whenever the position reaches the duration. DoCleanUp
' disposes the video and removes the handlers. Space pauses and resumes, S stops, and Escape or a
' click closes the form, which ends the loop.
Imports DXTTesterExt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.AudioVideoPlayback
Public Class VideoPlayer
    Inherits BaseExample
    Implements IExample

    Private Vid As Video

    Public Sub Run() Implements IExample.Run

        DoInit()

        While mobjForm.Created

            ' Repeats the video by seeking back to position 0 whenever the current position equals
            ' the duration.
            If Vid.CurrentPosition = Vid.Duration Then Vid.SeekCurrentPosition(0, SeekPositionFlags.AbsolutePositioning)
            Application.DoEvents()

        End While

        DoCleanUp()


    End Sub

    Protected Overrides Sub DoCleanUp()
        Vid.Dispose()
        Vid = Nothing

        If mobjForm Is Nothing = False Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        End If

        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)
        ' The Software and Depth arguments are not passed on; the base always receives False and
        ' D16.
        MyBase.DoInit(Windowed, False, Direct3D.DepthFormat.D16)
        mobjForm.Text = GetName() & " Example"
        mobjForm.BackColor = Color.Black
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        ' The path is relative to the working directory, the program's folder, where the build puts
        ' Media; False keeps the video from starting on load.
        Vid = New Video(IO.Path.Combine("Media", "VBNET.avi"), False)

        Dim Pic As New PictureBox()
        mobjForm.Controls.Add(Pic)
        Dim S As Size = mobjForm.ClientSize
        ' Making the PictureBox the owner renders the video inside it, and the box is then sized
        ' to the video's frame size.
        Vid.Owner = Pic
        Pic.Size = Vid.Size
        ' Centres the box: a client area of 800 by 600 with a 320 by 240 video gives a location of
        ' (240, 180).
        Pic.Location = New Point(mobjForm.ClientSize.Width \ 2 - Pic.Size.Width \ 2, mobjForm.ClientSize.Height \ 2 - (Pic.Size.Height \ 2))
        ' Rewinds to the first frame and starts playback.
        Vid.Stop()
        Vid.SeekCurrentPosition(0, SeekPositionFlags.AbsolutePositioning)
        Vid.Play()


    End Sub


    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)

        'Exit
        mobjForm.Close()

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode

            Case Keys.Space
                'Pause
                If Vid.Playing Then Vid.Pause() Else If Vid.Paused Then Vid.Play()
            Case Keys.S
                'Stop
                Vid.Stop()
                ' Rewinds to the first frame; playback stays stopped.
                Vid.SeekCurrentPosition(0, SeekPositionFlags.AbsolutePositioning)
            Case Keys.Escape
                mobjForm.Close()
        End Select
    End Sub

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates how to create a simple video player."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Simple Video Player"
    End Function
End Class
