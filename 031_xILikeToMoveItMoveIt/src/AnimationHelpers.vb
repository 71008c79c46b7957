Public Module AnimationHelpers
	''' <summary>
	''' Builds a singles track
	''' </summary>
	''' <param name="T">The track to read</param>
	''' <param name="CurrentTime">The current time</param>
	Public Function GetTrackValue(ByVal T As ITrack(Of Long), ByVal CurrentTime As Long) As Single
		' Track everything in microseconds

		' Determine what the next data point in time is
		If T Is Nothing Then
			Return 0
		Else
			' Read before the index may advance below.
			Dim lngNextKeyTime As Long = T.GetNextKey.Time

			' If the current time past the next point in time 
			If CurrentTime > (T.BaseTime + lngNextKeyTime) Then
				' Increase the start point by increasing the current key index
				T.CurrentKeyIndex += 1
			End If

			' If the track ends
			If T.CurrentKeyIndex > T.Count - 1 Then
				' If the track is set to play once then return the last value ever, it's done
				If T.PlayStyle And TrackPlayStyle.Once Then
					' Once is tested first, so when it is set together with Looping the track
					' stays on its last key.
					T.CurrentKeyIndex = T.Count - 1
					Return T.GetLastKey.Value

					' If the track is to loop then take it back to the start
				ElseIf T.PlayStyle And TrackPlayStyle.Looping Then
					T.CurrentKeyIndex = 0

					' Looping restarts the track timeline at the current moment.
					T.BaseTime = CurrentTime
					CurrentTime -= T.GetLastKey.Time
				End If
			End If

			' Assume we're starting a new track here on the first time
			Dim CurrentKeyValue As Single = T.GetCurrentKey.Value

			' If markers are to be used stop at the 
			If T.PlayStyle And TrackPlayStyle.KeyLock Then
				Return CurrentKeyValue

				' If it's linear track then track it linerly
			ElseIf T.PlayStyle And TrackPlayStyle.Linear Then
				' Start at this key and end at the next keys time
				Dim lngCurrentTickTime As Long = T.GetCurrentKey.Time
				Dim lngNextTickTime As Long = T.GetNextKey.Time

				' Step the time based on the track
				Dim NextKeyValue As Single = T.GetNextKey.Value

				' Step based on current time
				Dim fltStep As Single
				' Target - Base
				' Current - Base
				fltStep = (CurrentTime - (T.BaseTime + lngCurrentTickTime)) / (lngNextTickTime - lngCurrentTickTime)
				' Equal key times divide by zero: 0/0 is NaN and x/0 is Infinity, and both
				' become a step of 0.
				If Single.IsNaN(fltStep) Then fltStep = 0
				If Single.IsInfinity(fltStep) Then fltStep = 0

				' Clamp it to 0..1
				If fltStep < 0 Then fltStep = 0
				' For example, BaseTime 1000, current key 0, next key 500 and CurrentTime 1250
				' give a step of 0.5, halfway between the two values.
				If fltStep > 1 Then fltStep = 1

				' Take the keys first points and add a percentage of the last point
				Return CurrentKeyValue + ((NextKeyValue - CurrentKeyValue) * fltStep)
			End If

			' With neither KeyLock nor Linear set, the current key's value is held.
			Return CurrentKeyValue
		End If
	End Function


	Public Function BuildTimeKeys(ByVal StartTime As Long, ByVal KeyCount As Integer, ByVal TimeBetweenKeys As Long) As Long()
		' Zero spacing is allowed and gives keys that all share StartTime.
		If KeyCount <= 0 Then Return Nothing
		If TimeBetweenKeys < 0 Then Return Nothing

		Dim R(KeyCount - 1) As Long
		Dim i As Integer
		For i = 0 To R.Length - 1
			' For example, StartTime 100, KeyCount 3 and spacing 50 give 100, 150 and 200.
			R(i) = StartTime + (i * TimeBetweenKeys)
		Next
		Return R
	End Function

End Module
