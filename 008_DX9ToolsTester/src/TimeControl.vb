' Animates a sprite rectangle from keyframe tracks on a clock whose speed the user can change.
' DoInit builds four looping tracks, stores them by name in mobjAni and binds each to a field of R
' through mobjSingleBindList. Each frame, Run advances TCtrl from the system clock, pushes its
' current time through the bind list into R, and draws the sprite with R. Form_KeyDown changes
' TCtrl.TimeStep, resets the animation, or switches the tracks between once and loop, finding them
' by the names DoInit used.
Imports lanlaFen
Imports Microsoft.VisualBasic
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput
Imports System.Drawing
Imports System.Windows.Forms
Imports DXTTesterExt

Public Class TimeControl
    Inherits BaseExample
    Implements IExample

    ''' <summary>
    ''' Run feeds it Now.Ticks each frame and reads CurrentTime; the + and - keys adjust its
    ''' TimeStep.
    ''' </summary>
    Private TCtrl As lanlaFen.TimeController
    ''' <summary>
    ''' Tracks stored by name; Form_KeyDown must ask for the exact keys added in DoInit.
    ''' </summary>
    Private mobjAni As xILikeToMoveItMoveIt.Animation(Of Long, String)
    Private mobjSingleBindList As xILikeToMoveItMoveIt.BindList(Of Long)

    ''' <summary>
    ''' Plain public fields that the bind list targets by the names given in DoInit.
    ''' </summary>
    Private Class Rect
        Public Left As Single
        Public Top As Single
        Public Width As Single
        Public Height As Single

        Public Function ToRectangleF() As RectangleF
            Return New RectangleF(Left, Top, Width, Height)
        End Function
    End Class

    ''' <summary>
    ''' The one rectangle all four bindings write into and Run draws from.
    ''' </summary>
    Private R As New Rect()


#Region " Constructor(s) / Destructor "

#End Region

#Region " Methods "

#End Region

#Region " Overrides "

    Protected Overrides Sub DoCleanUp()
        TCtrl = Nothing
        ' Handlers are removed before the base teardown.
        RemoveHandler mobjForm.Click, AddressOf Form_Click
        RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
        ' Disposed and cleared so a later DoInit builds fresh ones.
        mobjSingleBindList.Dispose()
        mobjSingleBindList = Nothing
        mobjAni.Dispose()
        mobjAni = Nothing
        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
        MyBase.DoInit(Windowed)

        mobjForm.Text = "Time Control Example"

        DXTools.Textures.AddTexture("Sprite", LoadResourceImage("Turkey.png", "DX9Tools_Tester."))

        DXTools.Lights.EnableLighting(False)
        DXTools.Graphics.SetCullMode(Cull.None)

        mobjAni = New xILikeToMoveItMoveIt.Animation(Of Long, String)()
        mobjSingleBindList = New xILikeToMoveItMoveIt.BindList(Of Long)()

        Dim trkLeft As New xILikeToMoveItMoveIt.Track(Of Long)()
        Dim trkTop As New xILikeToMoveItMoveIt.Track(Of Long)()
        Dim trkWidth As New xILikeToMoveItMoveIt.Track(Of Long)()
        Dim trkHeight As New xILikeToMoveItMoveIt.Track(Of Long)()
        ' All tracks start looping; the O and L keys switch them later.
        trkLeft.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Loop
        trkTop.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Loop
        trkWidth.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Loop
        trkHeight.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Loop

        ' Twelve keys, one for each value in every array below: Left steps 0 to 420 by 84 twice,
        ' Top is 0 for six keys then 105 for six, and Width and Height stay 84 and 105, so R walks
        ' six columns by two rows of 84 by 105 cells and the seventh key gives (0, 105).
        Dim TimeKeys() As Long = xILikeToMoveItMoveIt.AnimationHelpers.BuildTimeKeys(0, 12, 333333)

        'left
        trkLeft.Add(TimeKeys, New Single() {0.0F, 84.0F, 168.0F, 252.0F, 336.0F, 420.0F, 0.0F, 84.0F, 168.0F, 252.0F, 336.0F, 420.0F})

        'top
        trkTop.Add(TimeKeys, New Single() {0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 105.0F, 105.0F, 105.0F, 105.0F, 105.0F, 105.0F})

        'width
        trkWidth.Add(TimeKeys, New Single() {84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F})

        'height
        trkHeight.Add(TimeKeys, New Single() {105.0F, 105.0F, 105.0F, 105.0F, 105.0F, 105.0F, 105.0F, _
                                        105.0F, 105.0F, 105.0F, 105.0F, 105.0F})

        ' These keys are what Form_KeyDown passes to TryGetValue, Wigth included.
        mobjAni.Add("Left", trkLeft)
        mobjAni.Add("Top", trkTop)
        mobjAni.Add("Wigth", trkWidth)
        mobjAni.Add("Height", trkHeight)
        ' Each binding names the R field, the source track and the callback that reads that track
        ' at a given time.
        mobjSingleBindList.Add(R, "Left", trkLeft, New xILikeToMoveItMoveIt.ValueBinder(Of Long).GetTrackValueCallback(AddressOf xILikeToMoveItMoveIt.AnimationHelpers.GetTrackValue))
        mobjSingleBindList.Add(R, "Top", trkTop, New xILikeToMoveItMoveIt.ValueBinder(Of Long).GetTrackValueCallback(AddressOf xILikeToMoveItMoveIt.AnimationHelpers.GetTrackValue))
        mobjSingleBindList.Add(R, "Width", trkWidth, New xILikeToMoveItMoveIt.ValueBinder(Of Long).GetTrackValueCallback(AddressOf xILikeToMoveItMoveIt.AnimationHelpers.GetTrackValue))
        mobjSingleBindList.Add(R, "Height", trkHeight, New xILikeToMoveItMoveIt.ValueBinder(Of Long).GetTrackValueCallback(AddressOf xILikeToMoveItMoveIt.AnimationHelpers.GetTrackValue))

        AddHandler mobjForm.Click, AddressOf Form_Click
        AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

        ' Created last; Run updates it before anything reads its time.
        TCtrl = New lanlaFen.TimeController()
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
        mobjForm.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim Wigth As xILikeToMoveItMoveIt.ITrack(Of Long) = Nothing
        Dim Height As xILikeToMoveItMoveIt.ITrack(Of Long) = Nothing
        Dim Left As xILikeToMoveItMoveIt.ITrack(Of Long) = Nothing
        Dim Top As xILikeToMoveItMoveIt.ITrack(Of Long) = Nothing

        Select Case e.KeyCode
            Case Keys.Escape
                mobjForm.Close()
            Case Keys.Add
                ' Each press changes the step by 0.01.
                TCtrl.TimeStep += 0.01F
            Case Keys.Subtract
                TCtrl.TimeStep -= 0.01F
                ' Clamped at zero so time can stop but not run backwards: a step of 0.005 would
                ' fall to -0.005 and become 0.
                If TCtrl.TimeStep <= 0 Then
                    TCtrl.TimeStep = 0
                End If
            Case Keys.Space
                ' Reset gets the same clock the bind list reads, so the restart is measured from
                ' the frame now shown.
                mobjAni.Reset(TCtrl.CurrentTime)
            Case Keys.O
                ' The TryGetValue results are not used; the assignments below rely on all four
                ' names having been added in DoInit.
                Dim isLeft As Boolean = mobjAni.TryGetValue("Left", Left)
                Dim isTop As Boolean = mobjAni.TryGetValue("Top", Top)
                Dim isWidth As Boolean = mobjAni.TryGetValue("Wigth", Wigth)
                Dim isHeight As Boolean = mobjAni.TryGetValue("Height", Height)
                Left.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Once
                Top.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Once
                Wigth.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Once
                Height.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Once
            Case Keys.L
                ' Same lookups as for O, then every track is set back to looping.
                Dim isLeft As Boolean = mobjAni.TryGetValue("Left", Left)
                Dim isTop As Boolean = mobjAni.TryGetValue("Top", Top)
                Dim isWidth As Boolean = mobjAni.TryGetValue("Wigth", Wigth)
                Dim isHeight As Boolean = mobjAni.TryGetValue("Height", Height)
                Left.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Loop
                Top.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Loop
                Wigth.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Loop
                Height.PlayStyle = xILikeToMoveItMoveIt.TrackPlayStyle.Loop
        End Select
    End Sub

#End Region

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        DoInit()

        Dim strMsg As String = vbCrLf & "Press Escape or click to exit" & vbCrLf
        strMsg &= "Spacebar resets animation to begining." & vbCrLf
        strMsg &= "O Key sets play style to play once" & vbCrLf
        strMsg &= "L Key sets play style to loop" & vbCrLf
        strMsg &= "+ Makes time speed up" & vbCrLf
        strMsg &= "- Makes time slow down" & vbCrLf

        While mobjForm.Created
            ' Advance the clock, then push its time into R, so the sprite drawn below matches this
            ' frame.
            TCtrl.Update(Now.Ticks)

            mobjSingleBindList.Update(TCtrl.CurrentTime)

            DXTools.Graphics.BeginScene()

            ' Alpha blending lets transparent parts of the sprite image show what is behind.
            DXTools.DrawingHelpers.BeginSpriteRender(SpriteFlags.SortDepthBackToFront Or SpriteFlags.AlphaBlend)
            DXTools.DrawingHelpers.DrawSprite("Sprite", R.ToRectangleF())
            DXTools.DrawingHelpers.EndSpriteRender()

            ' TimeStep is printed first so each + or - press shows at once.
            DXTools.DrawingHelpers.DrawText("TimeStep: " & TCtrl.TimeStep.ToString() & strMsg, 10, 120)

            DXTools.Graphics.EndScene()

            Application.DoEvents()
        End While

        DoCleanUp()
    End Sub

#Region " Implemented Members "

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates code that how to manipulate time by changing it's speed and still mataining fluid animation."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return New Bitmap(Me.GetType, "AniStrip.png")
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "Time Control"
    End Function

#End Region

End Class
