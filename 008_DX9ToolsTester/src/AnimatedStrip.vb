' Animates a rectangle across a 6-by-2 grid of 84-by-105 cells and draws the "Sprite" texture with
' it every frame. DoInit builds four looping tracks on one shared key array. It registers them by
' name in an Animation and binds each one to a field of R through a BindList. Run captures the
' timer, has the BindList write the current track values into R, and then draws. Form_KeyDown
' resets the animation or switches the tracks between looping and playing once.
Option Strict On
Option Explicit On

Imports DXTTesterExt
Imports lanlaFen
Imports xILikeToMoveItMoveIt
Imports Microsoft.DirectX

Public Class AnimatedStrip
	Inherits DXTTesterExt.BaseExample
	Implements DXTTesterExt.IExample

	''' <summary>
	''' Captured once per frame in Run; its elapsed time drives both the bindings and the Space-key
	''' reset.
	''' </summary>
	Dim mobjTimer As HiResolutionTimer
	Dim mobjAni As Animation(Of Long, String)
	''' <summary>
	''' Each binding pairs a track with a named field of R, and Update writes the current values
	''' there.
	''' </summary>
	Dim mobjSingleBindList As BindList(Of Long)

	''' <summary>
	''' Plain fields that the bindings set by name, so Left, Top, Width and Height must match the
	''' strings given to mobjSingleBindList.Add.
	''' </summary>
	Private Class Rect
		Public Left As Single
		Public Top As Single
		Public Width As Single
		Public Height As Single

		Public Function ToRectangleF() As System.Drawing.RectangleF
			Return New System.Drawing.RectangleF(Left, Top, Width, Height)
		End Function
	End Class

	Private R As Rect = New Rect()

	Protected Overrides Sub DoCleanUp()
		mobjTimer = Nothing
		RemoveHandler mobjForm.Click, AddressOf Form_Click
		RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
		mobjSingleBindList.Dispose()
		mobjSingleBindList = Nothing
		mobjAni.Dispose()
		mobjAni = Nothing
		MyBase.DoCleanUp()
	End Sub

	Protected Overrides Sub DoInit( _
		Optional ByVal Windowed As Boolean = True, _
		Optional ByVal Software As Boolean = False, _
		Optional ByVal Depth As Microsoft.DirectX.Direct3D.DepthFormat = Direct3D.DepthFormat.D16 _
	)
		' Only Windowed is passed on; software mode is always False and the depth format always
		' D16, whatever the caller gives.
		MyBase.DoInit(Windowed, False, Direct3D.DepthFormat.D16)
		mobjForm.Text = "Animated Strip Example"

		DXTools.Textures.AddTexture("Sprite", LoadResourceImage("Turkey.png", "DX9Tools_Tester."))
		DXTools.Lights.EnableLighting(False)
		DXTools.Graphics.SetCullMode(Direct3D.Cull.None)

		'Create these only once and re-use over and over and over and... you get the point
		mobjAni = New Animation(Of Long, String)()
		mobjSingleBindList = New BindList(Of Long)()

		'Start creating the animation
		Dim TrackL As New Track(Of Long)() 'Figures out Left side of rectangle
		Dim Trackt As New Track(Of Long)() 'Figures out Top side of rectangle
		Dim trackW As New Track(Of Long)() 'Figures out Width of rectangle
		Dim trackH As New Track(Of Long)() 'Figures out Height of rectangle

		'Add playstyle
		TrackL.PlayStyle = TrackPlayStyle.Loop
		Trackt.PlayStyle = TrackPlayStyle.Loop
		trackW.PlayStyle = TrackPlayStyle.Loop
		trackh.PlayStyle = trackplaystyle.Loop

		mobjTimer = New HiResolutionTimer()

		' All four tracks are given this one key array, so the value at each key index lines up
		' across them.
		Dim TimeKeys() As Long = AnimationHelpers.BuildTimeKeys(0, 12, _
			CLng(mobjTimer.GetTimeInfo(TimeInformation.ElapsedTicks) / 30))

		' Left walks from 0 to 420 in steps of 84 twice, while Top is 0 for the first six keys and
		' 105 for the last six. The seventh key (index 6) therefore gives Left 0 and Top 105, the
		' first cell of the second row.
		TrackL.Add(TimeKeys, _
			0.0F, 84.0F, 168.0F, 252.0F, 336.0F, 420.0F, _
			0.0F, 84.0F, 168.0F, 252.0F, 336.0F, 420.0F _
			)

		Trackt.Add(TimeKeys, _
			0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, _
			105.0F, 105.0F, 105.0F, 105.0F, 105.0F, 105.0F _
			)

		' Width and Height stay constant, so only the cell's position changes.
		trackW.Add(TimeKeys, _
			84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F, _
			84.0F, 84.0F, 84.0F, 84.0F, 84.0F, 84.0F _
			)

		trackH.Add(TimeKeys, _
			105.0F, 105.0F, 105.0F, 105.0F, 105.0F, 105.0F, _
			105.0F, 105.0F, 105.0F, 105.0F, 105.0F, 105.0F _
			)

		' Form_KeyDown looks tracks up by these exact strings, so a lookup must match the spelling
		' used here.
		mobjAni.Add("Left", TrackL)
		mobjAni.Add("Top", Trackt)
		mobjAni.Add("Wigth", trackW)
		mobjAni.Add("Height", trackH)

		'Create our single binding list
		mobjSingleBindList.Add(R, "Left", TrackL, AddressOf AnimationHelpers.GetTrackValue)
		mobjSingleBindList.Add(R, "Top", Trackt, AddressOf AnimationHelpers.GetTrackValue)
		mobjSingleBindList.Add(R, "Width", trackW, AddressOf AnimationHelpers.GetTrackValue)
		mobjSingleBindList.Add(R, "Height", trackH, AddressOf AnimationHelpers.GetTrackValue)

		'Add our event handlers
		AddHandler mobjForm.Click, AddressOf Form_Click
		AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
	End Sub

	Private Sub Form_Click(ByVal sender As Object, ByVal e As EventArgs)
		mobjForm.Close()
	End Sub

	Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
		' Set to Nothing so each is assigned before TryGetValue fills it by reference.
		Dim L, Ti, W, H As ITrack(Of Long)
		L = Nothing
		Ti = Nothing
		W = Nothing
		H = Nothing

		Select Case e.KeyCode
			Case Keys.Escape
				mobjForm.Close()

			Case Keys.Space
				' The same clock Run updates the bindings with.
				mobjAni.Reset(mobjTimer.GetTimeInfo(TimeInformation.ElapsedTime))

			Case Keys.O
				mobjAni.TryGetValue("Left", L)
				mobjAni.TryGetValue("Top", Ti)
				mobjAni.TryGetValue("Wigth", W)
				mobjAni.TryGetValue("Height", H)

				L.PlayStyle = TrackPlayStyle.Once
				Ti.PlayStyle = TrackPlayStyle.Once
				W.PlayStyle = TrackPlayStyle.Once
				H.PlayStyle = TrackPlayStyle.Once

			Case Keys.L
				mobjAni.TryGetValue("Left", L)
				mobjAni.TryGetValue("Top", Ti)
				mobjAni.TryGetValue("Wigth", W)
				mobjAni.TryGetValue("Height", H)

				L.PlayStyle = TrackPlayStyle.Loop
				Ti.PlayStyle = TrackPlayStyle.Loop
				W.PlayStyle = TrackPlayStyle.Loop
				H.PlayStyle = TrackPlayStyle.Loop
		End Select
	End Sub

	Public Sub Run() Implements IExample.Run
		DoInit()

		Dim text As String = "Press Escape or click to exit" & vbCrLf
		text &= "Spacebar resets animation to begining." & vbCrLf
		text &= "O Key sets play style to play once" & vbCrLf
		text &= "L Key sets play style to loop" & vbCrLf

		' Created turns False once the form closes through Escape or a click, which ends the loop
		' and leads to DoCleanUp.
		Do While mobjForm.Created
			' Captured before elapsed time is read, so the bindings and the drawing share this
			' frame's timestamp.
			mobjTimer.CaptureTime()
			'Update our animation and bindings
			mobjSingleBindList.Update(mobjTimer.GetTimeInfo(TimeInformation.ElapsedTime), True)

			DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
			DXTools.DrawingHelpers.BeginSpriteRender(Direct3D.SpriteFlags.AlphaBlend Or Direct3D.SpriteFlags.SortDepthBackToFront)
			' R now holds the values written by this frame's Update.
			DXTools.DrawingHelpers.DrawSprite("Sprite", R.ToRectangleF(), 0.0F, 0.0F)
			DXTools.DrawingHelpers.EndSpriteRender()
			DXTools.DrawingHelpers.DrawText(text, 0, 120)
			DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)
			' Pumps window messages so Form_Click and Form_KeyDown get to run between frames.
			Application.DoEvents()
		Loop

		DoCleanUp()
	End Sub

	Public Function GetDescription() As String Implements IExample.GetDescription
		Return "Demonstrates code that uses the Animation features provided by DXTools."
	End Function

	Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
		' Loads AniStrip.png from the assembly's embedded resources, named relative to this type's
		' namespace.
		Return New System.Drawing.Bitmap(Me.GetType(), "AniStrip.png")
	End Function

	Public Function GetName() As String Implements IExample.GetName
		Return "Animated Strip"
	End Function

End Class
