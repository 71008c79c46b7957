Imports DXTools
Imports DXTTesterExt
Imports Timers = lanlaFen

Imports DX = Microsoft.DirectX

Imports System.IO
Partial Public Class ScreenShot
    Inherits BaseExample
    Implements IExample
#Region " Fields "
    'We need the background image to move the same distance as the character moves.
    'The observed difference between the background movement and the character is determined
    'by their size ratio.
    'In our case, the background is not the same size as the character, so there must be some movement 
    'between the two.
    Dim BackgroundSize As Size
    Dim CharacterSize As Size
    ''' <summary>
    ''' Mouse position in client pixels. The loop copies it to the character every frame, and
    ''' the timer reads it to scroll the view.
    ''' </summary>
    Dim MousePos As DX.Vector2

    'We'll start by ViewX and ViewY at the center of the playing field,
    'as defined by the background image size
    Dim mView As DX.Vector2

    'We also have a character that exists in this world.  It begins in the same
    'position as the view.
    Dim mChar As DX.Vector2

    'To avoid having the character walk to close to the edge of the view, we will
    'define a border region.
    Const BorderSize As Integer = 100

    ''' <summary>
    ''' Cycled by the F key and also used as the capture file's extension.
    ''' </summary>
    Dim Format As DX.Direct3D.ImageFileFormat
    Private WithEvents mobjTimer As Timers.IntervalUpdate
#End Region

#Region " Public Methods "
    Public Sub Run() Implements IExample.Run
        DoInit(True, False, DX.Direct3D.DepthFormat.D16)
        Dim dev As DX.Direct3D.Device
        While mobjForm.Created
            'Call of clarity
            mChar = MousePos
            ' The character takes the mouse position before the timer runs, so any scroll this
            ' frame uses the same point the character is drawn at.
            mobjTimer.Update()

            'Start Scene
            Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            'Lets clarify our device by setting it to the cureent D3D device
            dev = Graphics.GetCurrentD3DDevice

            'Wrap our texture
            GraphicsHelpers.SetTextureTransform(0, DX.Direct3D.TextureTransform.Count2)

            'Ensure that tiling is enabled...
            GraphicsHelpers.SetTextureAddress(0, DX.Direct3D.TextureAddress.Mirror)

            'Since we've already taken care of tiling the textures by
            '... setting the TextureTransformFlags, we just need to 
            'set our world matrix to simply scale our texture to the
            'correct width
            GraphicsHelpers.SetTransform(DX.Direct3D.TransformType.Texture0, DX.Matrix.Scaling(BackgroundSize.Width / 256.0F, 1, 1))

            'Render the Background with the brush
            'Render the background and character by offset from the mView
            'point.  Flip it with the negative.
            GraphicsHelpers.SetWorldMatrix(GraphicsHelpers.BuildMatrix(BackgroundSize.Width, BackgroundSize.Height, 1, mView.X, mView.Y, 0, 0, 0, 0))
            ' Mirror addressing and the texture scale must be set before this draw and undone
            ' before the character, which uses the same Brush buffer. The U scale is
            ' BackgroundSize.Width / 256, so a 1024-wide background multiplies U by 4.
            DrawingHelpers.DrawVertexBuffer("Brush", "Back", 0)


            'Set the texture address back to wrapping
            GraphicsHelpers.SetTextureAddress(0, DX.Direct3D.TextureAddress.Wrap)

            'Since we've already taken care of resetting the textures by
            '... setting the TextureTransformFlags, we just need to 
            '... identify the world matrix to indicate no transformation,
            '... Note: The world matrix needs to be reset since it has
            '... been transformed to scale the tiled background texture.
            GraphicsHelpers.SetTransform(DX.Direct3D.TransformType.Texture0, DX.Matrix.Identity())

            'Render our Character
            GraphicsHelpers.SetWorldMatrix(GraphicsHelpers.BuildMatrix(CharacterSize.Width, CharacterSize.Height, 1, mChar.X - CharacterSize.Width / 2.0F, mChar.Y - CharacterSize.Height / 2.0F, 0, 0, 0, 0))
            ' Wrap and an identity texture transform were restored above so the character is
            ' not tiled. Half its size is subtracted to centre it on mChar: a 64-by-64
            ' character at (300, 200) starts at (268, 168).
            DrawingHelpers.DrawVertexBuffer("Brush", "Char", 0)


            'Draw the border lines
            GraphicsHelpers.SetWorldMatrix(DX.Matrix.Identity)
            Graphics.SetDrawColor(Color.Green)

            DrawingHelpers.BeginLineDrawing()
            ' Inset 100 pixels from each client edge. The timer scrolls while the mouse is
            ' inside this band.
            DrawingHelpers.DrawRectangle(BorderSize, BorderSize, mobjForm.ClientSize.Width - BorderSize, mobjForm.ClientSize.Height - BorderSize)
            DrawingHelpers.EndLineDrawing()

            'Print some directions.
            Dim Msg As String = "Press R to reset the screen" & vbNewLine
            Msg &= "Press Spacebar to take a screen shot" & vbNewLine
            Msg &= "Press F to change image save format" & vbNewLine
            Msg &= "Use Left mouse button move the character." & vbNewLine
            Msg &= "Current image save format: " & Format.ToString & vbNewLine
            Graphics.SetDrawColor(Color.Yellow)
            DrawingHelpers.DrawText(Msg, 0, 0)


            'End Scene
            Graphics.EndScene(True, DX.Direct3D.Filter.None, -1)
            ' Pumps messages so key, mouse and close events run. The projection for the next
            ' frame is then rebuilt from the current client size.
            Windows.Forms.Application.DoEvents()


            GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
        End While

        DoCleanUp()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Holds the time of the last Space press between calls. It is updated on every Space
        ' press, even skipped ones, so holding Space with key repeat faster than 250 ms never
        ' captures again until the key is released.
        Static Counter As Long
        Select Case e.KeyCode
            Case Keys.Escape
                mobjForm.Close()

            Case Keys.R
                'Reset the view
                mView.Y = mobjForm.ClientSize.Height / 2.0F - BackgroundSize.Height / 2.0F
                ' Client height 600 with a 2048-by-1200 background gives Y -300 and X -1024.
                mView.X = -(BackgroundSize.Width / 2.0F)

            Case Keys.F
                'Change the output format
                Dim FormatNum As Integer = Format
                FormatNum += 1
                ' Steps through enum values from 0 up to Dib and wraps to 0, so this relies on
                ' those values being consecutive.
                If FormatNum > DX.Direct3D.ImageFileFormat.Dib Then FormatNum = 0
                Format = FormatNum

            Case Keys.Space
                'Take Screen Shot
                If DateAndTime.Now.Ticks - Counter > System.TimeSpan.FromMilliseconds(250).Ticks Then
                    ' The file is named Capture plus the format name, in the executable
                    ' folder, so each format overwrites only its own earlier capture. The old
                    ' file is deleted first so a failed capture leaves no stale image behind.
                    Dim Filepath As String  'The file path

                    'The folder chosen here is the executable folder.
                    Filepath = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "Capture." & Format.ToString)

                    'Delete the old file if it exists.  We add a new line here to seperate the 
                    'functionality of screen shot capturing from performing miscelaneous 
                    'file managment tasks.
                    If File.Exists(Filepath) = True Then File.Delete(Filepath)
                    If GraphicsHelpers.CaptureScreenshot(Filepath, Format) = True Then
                        MsgBox("Saved as file " & Filepath, MsgBoxStyle.Information)
                    Else
                        MsgBox("Problems capturing screenshot.", MsgBoxStyle.Information)
                    End If
                End If

                Counter = Now.Ticks
        End Select
    End Sub
#Region " Private Methods "
    ''' <summary>
    ''' "Brush" is a unit square with texture coordinates 0 to 1, scaled to the background and to
    ''' the character when drawn. The background is 2048 by 1200 and the character 64 by 64; the
    ''' view starts as R resets it and the character in the middle of the window. The timer
    ''' scrolls about 30 times a second.
    ''' </summary>
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DX.Direct3D.DepthFormat = DX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed, Software, Depth)
        mobjForm.Text = GetName() & " Example"
        AddHandler mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown

        Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))
        Textures.AddTexture("Char", LoadResourceImage("CBX.png", "DX9Tools_Tester."))
        Dim Verts() As DX.Direct3D.CustomVertex.PositionTextured = {New DX.Direct3D.CustomVertex.PositionTextured(0, 0, 1, 0, 0), _
            New DX.Direct3D.CustomVertex.PositionTextured(1, 0, 1, 1, 0), New DX.Direct3D.CustomVertex.PositionTextured(1, 1, 1, 1, 1), _
            New DX.Direct3D.CustomVertex.PositionTextured(0, 1, 1, 0, 1)}
        DXTools.VertexBuffers.CreateVertexBuffer("Brush", GetType(DX.Direct3D.CustomVertex.PositionTextured), Verts, DX.Direct3D.Usage.None, DX.Direct3D.Pool.Managed, DX.Direct3D.PrimitiveType.TriangleFan)
        Lights.EnableLighting(False)
        Graphics.SetCullMode(DX.Direct3D.Cull.None)

        BackgroundSize = New Size(2048, 1200)
        CharacterSize = New Size(64, 64)
        mView = New DX.Vector2(-(BackgroundSize.Width / 2.0F), mobjForm.ClientSize.Height / 2.0F - BackgroundSize.Height / 2.0F)
        MousePos = New DX.Vector2(mobjForm.ClientSize.Width / 2.0F, mobjForm.ClientSize.Height / 2.0F)
        mobjTimer = New Timers.IntervalUpdate(System.TimeSpan.FromMilliseconds(33).Ticks)

        GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0, 10000)
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' Setting the WithEvents field to Nothing also detaches Timer_IntervalEllapsed.
        mobjTimer.Dispose()
        mobjTimer = Nothing
        RemoveHandler mobjForm.MouseMove, AddressOf Me.Form_MouseMove
        RemoveHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown
        MyBase.DoCleanup()
    End Sub

#End Region
#Region " Event handlers "
    ' A left button drag moves the character.
    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then MousePos = New DX.Vector2(e.X, e.Y)
    End Sub
    ''' <summary>
    ''' Scrolls the view horizontally by how far the mouse sits inside the left or right band,
    ''' on every interval while it stays there. With client width 800, mouse X 750 moves the
    ''' view by -50 per tick and mouse X 40 by +60.
    ''' </summary>
    Private Sub Timer_IntervalEllapsed() Handles mobjTimer.IntervalEllapsed
        'Looping background
        'Here we define how to handle when our character moves to close 
        'to the end of the view. 
        'First we handle if the character leaves the left hand edge of the screen
        If MousePos.X < BorderSize Then
            'The view also moves by this distance.
            mView.X += BorderSize - MousePos.X
        End If

        'Next is to handle if the character leaves the right edge of the screen
        If MousePos.X > mobjForm.ClientSize.Width - BorderSize Then
            'The view also moves by this distance.
            mView.X += -(MousePos.X - (mobjForm.ClientSize.Width - BorderSize))
        End If
    End Sub
#End Region
    
#End Region

    Public Function GetName() As String Implements IExample.GetName
        Return "Ortho Panning with Screen Shot"
    End Function

    Public Function GetImage() As Image Implements IExample.GetImage
        Return New Bitmap(Me.GetType, "ScreenShot.png")
    End Function

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates an example of a 2D side scroller using 3D geometry and a OrthoOffCenterLH projection matrix. Also demonstrates the use of the CaptureScreenshot method provided by DXTools."
    End Function

End Class
