' Opens its own fixed-size window and redraws it in a loop using only GDI+. Each frame is built in
' a 32-bit back-buffer bitmap: the bitmap is cleared to black, the FPS reading is drawn on it, and
' a CheckBox that sits on no form is rendered into it with DrawToBitmap. The finished frame is
' then copied onto the window in one DrawImage call. DoInit must run first, because it creates the
' form, the window Graphics, the back buffer, the image table and an animation track bound to
' XValue. The loop runs until a click or key closes the form, and then DoCleanUp disposes those
' same objects.
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms
Public Class DotNETGfx
    Implements DXTTesterExt.IExample

    Dim mobjForm As Form
    ''' <summary>
    ''' Back buffer the size of the client area; each frame is composed here and shown with a single
    ''' copy, so partial drawing never reaches the window.
    ''' </summary>
    Dim BB As Bitmap
    ''' <summary>
    ''' Images read by ReadImg, keyed by name, each stored as packed ARGB values indexed (x, y).
    ''' </summary>
    Dim Imgs As Dictionary(Of String, Integer(,))
    Dim mobjFPS As lanlaFen.FPSCounter
    ''' <summary>
    ''' Graphics on the form's client area, taken once in DoInit and used every frame to present BB.
    ''' </summary>
    Dim GFX As Graphics
    Dim mobjAni As xILikeToMoveItMoveIt.Animation(Of Long, String)
    Dim mobjSingleBindList As xILikeToMoveItMoveIt.BindList(Of Long)
    ''' <summary>
    ''' Public so the bind list can set it by name; the track built in DoInit moves it back and
    ''' forth across the client width.
    ''' </summary>
    Public XValue As Single

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit(True)
        ' The CheckBox is not placed on any form; it exists only to be rendered into BB through
        ' DrawToBitmap.
        Dim CBX As New CheckBox
        With CBX
            .Checked = True
            .Text = "Checkbox here"
            .Visible = True
            .Show()
        End With

        Dim Controls As New List(Of Control)
        Controls.Add(CBX)
        ' Target area in BB for each control: 100 x 50 pixels with its corner at (50, 40).
        Dim r As New Rectangle(50, 40, 100, 50)
        ' Created becomes False once a click or key handler closes the form, which ends the loop.
        While mobjForm.Created
            ' Advances the animation by wall-clock ticks (100 ns units) and writes the current
            ' track value into XValue.
            mobjSingleBindList.Update(Now.Ticks, True)
            Dim Ctrl As Control
            ' A short-lived Graphics over BB clears it and draws the FPS text, and it is disposed
            ' every frame so none accumulate.
            With Graphics.FromImage(BB)
                .Clear(Color.Black)
                .DrawString("FPS: " & mobjFPS.FPS.ToString, mobjForm.Font, Brushes.White, 0, 0)
                .Dispose()
            End With
            ' Controls are drawn after the clear, so they appear on top of the black background
            ' and the FPS text.
            For Each Ctrl In Controls
                Ctrl.DrawToBitmap(BB, r)
            Next
            GFX.DrawImage(BB, 0, 0)
            ' The counter is fed Now.Ticks, the same 100 ns units as the window length it was
            ' given in DoInit.
            mobjFPS.Update(Now.Ticks)

            ' The loop holds the thread, so this lets the form handle input and close messages
            ' between frames.
            Application.DoEvents()
        End While
        CBX.Dispose()
        CBX = Nothing

        DoCleanUp()
    End Sub

    Private Sub ClearBB()
        Dim bd As System.Drawing.Imaging.BitmapData
        Dim bytes As Integer
        Dim ptr As IntPtr
        Dim Rect As New Rectangle(0, 0, BB.Width, BB.Height)
        bd = BB.LockBits(Rect, System.Drawing.Imaging.ImageLockMode.ReadWrite, BB.PixelFormat)
        ptr = bd.Scan0
        bytes = bd.Stride * BB.Height
        Dim rgbvals As Byte() = New Byte(0 To bytes - 1) {}
        System.Runtime.InteropServices.Marshal.Copy(ptr, rgbvals, 0, bytes)
        Dim nOffset As Integer = bd.Stride \ BB.Width
        For i = 0 To rgbvals.Length - 1 Step nOffset
            rgbvals(i) = 0
            rgbvals(i + 1) = 0
            rgbvals(i + 2) = 0
            rgbvals(i + 3) = 255
        Next i
        System.Runtime.InteropServices.Marshal.Copy(rgbvals, 0, ptr, bytes)
        BB.UnlockBits(bd)
    End Sub

    Private Sub BltToBB(ByVal Img As Integer(,), ByVal X As Integer, ByVal Y As Integer)
        Dim bd As System.Drawing.Imaging.BitmapData
        Dim bytes As Integer
        Dim idx As Integer
        Dim ptr As IntPtr
        Dim Rect As New Rectangle(0, 0, BB.Width, BB.Height)
        bd = BB.LockBits(Rect, System.Drawing.Imaging.ImageLockMode.ReadWrite, BB.PixelFormat)
        ptr = bd.Scan0
        bytes = bd.Stride * BB.Height
        Dim rgbvals As Byte() = New Byte(0 To bytes - 1) {}
        System.Runtime.InteropServices.Marshal.Copy(ptr, rgbvals, 0, bytes)
        idx = 0
        For l = 0 To Img.GetUpperBound(0)
            For k = 0 To Img.GetUpperBound(1)
                Dim pixel = Color.FromArgb(Img(l, k))
                idx = (Y + k) * bd.Stride + (X + l) * (bd.Stride \ bd.Width)
                rgbvals(idx) = pixel.R
                rgbvals(idx + 1) = pixel.G
                rgbvals(idx + 2) = pixel.B
            Next
        Next
        System.Runtime.InteropServices.Marshal.Copy(rgbvals, 0, ptr, bytes)
        BB.UnlockBits(bd)
    End Sub

    ''' <summary>
    ''' Returns the pixels as Result(x, y), with x in the first dimension, so GetUpperBound(0) of
    ''' the result is the width minus 1.
    ''' </summary>
    Private Function ReadImg(ByVal I As Bitmap) As Integer(,)
        Dim bd As System.Drawing.Imaging.BitmapData
        Dim bytes As Integer
        Dim idx As Integer
        Dim ptr As IntPtr
        ' Locked as 32bpp ARGB whatever the file holds, so every pixel is 4 bytes and ToInt32 gives
        ' the packed ARGB value.
        bd = I.LockBits(New Rectangle(0, 0, I.Width, I.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        ptr = bd.Scan0
        bytes = bd.Stride * I.Height
        Dim rgbvals As Byte() = New Byte(0 To bytes - 1) {}
        System.Runtime.InteropServices.Marshal.Copy(ptr, rgbvals, 0, bytes)
        Dim Result As Integer(,) = New Integer(0 To I.Width - 1, 0 To I.Height - 1) {}
        idx = 0
        For j = 0 To I.Width - 1
            For k = 0 To I.Height - 1
                ' Rows are Stride bytes apart and each pixel takes 4 bytes: for x = 3, y = 2 and a
                ' stride of 400, the pixel starts at byte 2 * 400 + 3 * 4 = 812.
                idx = k * bd.Stride + j * 4
                Result(j, k) = System.BitConverter.ToInt32(rgbvals, idx)
            Next
        Next
        I.UnlockBits(bd)
        ReadImg = Result
    End Function

    ''' <summary>
    ''' Expects DoInit to have run, because every field except mobjForm is used here without a null
    ''' check.
    ''' </summary>
    Protected Sub DoCleanUp()
        GFX.Dispose()
        GFX = Nothing
        mobjFPS = Nothing
        Imgs.Clear()
        Imgs = Nothing
        BB.Dispose()
        BB = Nothing
        If mobjForm IsNot Nothing Then
            RemoveHandler mobjForm.Click, AddressOf Form_Click
            RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        End If
        mobjSingleBindList.Dispose()
        mobjSingleBindList = Nothing
        mobjAni.Dispose()
        mobjAni = Nothing
    End Sub

    ''' <summary>
    ''' The order matters: BB is sized from ClientSize, and the track's turning value needs the CBX
    ''' image to be in Imgs already.
    ''' </summary>
    Protected Sub DoInit(Optional ByVal Windowed As Boolean = True)
        mobjForm = New Form

        mobjForm.AutoScaleDimensions = New System.Drawing.Size(5, 13)
        mobjForm.ClientSize = New System.Drawing.Size(622, 466)
        mobjForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        mobjForm.MaximizeBox = False
        mobjForm.MinimizeBox = False
        mobjForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        mobjForm.Name = "Main"
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        GFX = mobjForm.CreateGraphics
        ' 32bpp ARGB, matching the 4-bytes-per-pixel layout that the LockBits code in this class
        ' works with.
        BB = New Bitmap(mobjForm.ClientSize.Width, mobjForm.ClientSize.Height, Imaging.PixelFormat.Format32bppArgb)
        Imgs = New Dictionary(Of String, Integer(,))
        ' The embedded CBX.png is decoded once into packed pixels; below, only its width is read.
        Imgs.Add("CBX", ReadImg(New Bitmap(LoadResource("CBX.png", "DX9Tools_Tester."))))
        mobjAni = New xILikeToMoveItMoveIt.Animation(Of Long, String)
        mobjSingleBindList = New xILikeToMoveItMoveIt.BindList(Of Long)
        Dim mobjTrack1 As New xILikeToMoveItMoveIt.Track(Of Long)
        With mobjTrack1
            .PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.LoopWithReverse
            ' One millisecond is 10,000 ticks, so the keys fall at 0, 60,000,000 and 120,000,000
            ' ticks, which is 0, 6 and 12 seconds.
            Dim Millisecond As Long = TimeSpan.FromMilliseconds(1).Ticks
            ' XValue runs from 0 up to the client width minus the image's last column index, then
            ' back to 0. With the 622-pixel client and a 100-pixel-wide image, the peak is 622 -
            ' 99 = 523.
            .Add(New Long() {0, Millisecond * 6000, Millisecond * 12000}, New Single() {0, mobjForm.ClientSize.Width - Imgs("CBX").GetUpperBound(0), 0})
        End With
        mobjAni.Add("X", mobjTrack1)
        ' Binds the track to XValue by name, so each BindList.Update call in Run sets the field.
        mobjSingleBindList.Add(Me, "XValue", mobjTrack1, AddressOf xILikeToMoveItMoveIt.AnimationHelpers.GetTrackValue)

        ' 10,000,000 ticks of 100 ns make one second, the same span DynamicVB passes as
        ' TimeSpan.FromSeconds(1).Ticks.
        mobjFPS = New lanlaFen.FPSCounter(1000 * 1000 * 10)
        ' Shown without a modal loop, so Run keeps control of the thread and drives each frame
        ' itself.
        mobjForm.Show()
        mobjForm.Focus()
    End Sub

    ''' <summary>
    ''' A click anywhere on the client area closes the form, which ends Run's loop.
    ''' </summary>
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        mobjForm.Close()
    End Sub
    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates how to use .NET to draw graphics on the screen."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return ".NET Graphics"
    End Function

End Class
