''' <summary>
''' A set of keys distributed over a dimension of time
''' </summary>
Public Class Animation(Of TTime, TKey)
	Implements IDisposable, ICloneable, IAnimation, IAnimationComponent(Of TTime, TKey)

	Public Event AfterRemoved(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TKey))
	Public Event AfterEnabledChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Boolean)) Implements IAnimation.AfterEnabledChanged

	Public Event AfterInterpolationChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Interpolation)) Implements IAnimation.AfterInterpolationChanged
	Public Event AfterPlayStyleChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of AnimationPlayStyle)) Implements IAnimation.AfterPlayStyleChanged

	''' <summary>
	''' Each Before event gets args whose Cancel flag the sender checks after raising it; setting
	''' Cancel aborts the change, and exceptions thrown by any handler are swallowed, so they never
	''' stop the operation.
	''' </summary>
	Public Event BeforeEnabledChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Boolean)) Implements IAnimation.BeforeEnabledChange
	Public Event BeforePlayStyleChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of AnimationPlayStyle)) Implements IAnimation.BeforePlayStyleChange

	Public Event BeforeInterpolationChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of Interpolation)) Implements IAnimation.BeforeInterpolationChange


	Public Event BeforeReset(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TTime))
	Public Event AfterReset(ByVal Sender As Object, ByVal e As EventArgs)
	Public Event BeforeRemove(ByVal Sender As Object, ByVal e As ValueEventArgs(Of TKey))

	Protected Friend LastTime As Long

	' The one demensional vartables
	Protected Friend mobjSngVaribles As Dictionary(Of TKey, ITrack(Of TTime)) = New Dictionary(Of TKey, ITrack(Of TTime))

	''' <summary>
	''' Resests the animation to start at the given second
	''' </summary>
	''' <param name="TheTime">Time in microseconds to set the start of the animation to</param>
	Public Overridable Sub Reset(ByVal TheTime As TTime)

		' The same args object is reused after raising, so a BeforeReset handler can veto the
		' reset by setting Cancel.
		Dim e As ValueEventArgs(Of TTime) = New ValueEventArgs(Of TTime)(TheTime)
		Try
			RaiseEvent BeforeReset(Me, e)
		Catch
		End Try
		If e.Cancel Then Exit Sub

		Dim Item As ITrack(Of TTime)
		' Every track is reset to the same time, so all tracks restart together; with no tracks
		' only the two events fire.
		For Each Item In mobjSngVaribles.Values
			Item.Reset(TheTime)
		Next
		e = Nothing
		Try
			RaiseEvent AfterReset(Me, New EventArgs)
		Catch
		End Try
	End Sub


#Region "Animation Properties"

	Protected Friend mblnEnabled As Boolean = True
	''' <summary>
	''' Gets or sets whether the animation is planed enabled
	''' </summary>
	Public Property Enabled() As Boolean Implements IAnimation.Enabled
		Get
			Return mblnEnabled
		End Get
		Set(ByVal Value As Boolean)
			' The args carry the old and new values; the stored field takes e.NewValue after
			' handlers run, not Value directly.
			Dim e As ValueChangedEventArgs(Of Boolean) = New ValueChangedEventArgs(Of Boolean)(mblnEnabled, Value)
			Try
				RaiseEvent BeforeEnabledChange(Me, e)
			Catch
			End Try
			' A cancelled change leaves mblnEnabled untouched and raises no AfterEnabledChanged.
			If e.Cancel Then Exit Property

			mblnEnabled = e.NewValue
			e = Nothing
			Try
				' The After event reports the value actually stored, read back from the field.
				RaiseEvent AfterEnabledChanged(Me, New ValueEventArgs(Of Boolean)(mblnEnabled))
			Catch
			End Try
		End Set
	End Property

	Protected Friend mintPlayStyle As AnimationPlayStyle = AnimationPlayStyle.Loop
	''' <summary>
	''' Gets or sets what the animation should do once it reaches the last key
	''' </summary>
	Public Property PlayStyle() As AnimationPlayStyle Implements IAnimation.PlayStyle
		Get
			Return mintPlayStyle
		End Get
		Set(ByVal Value As AnimationPlayStyle)
			' Same before, cancel, store, after sequence as Enabled, applied to the play style.
			Dim e As ValueChangedEventArgs(Of AnimationPlayStyle) = New ValueChangedEventArgs(Of AnimationPlayStyle)(mintPlayStyle, Value)
			Try
				RaiseEvent BeforePlayStyleChange(Me, e)
			Catch
			End Try
			If e.Cancel Then Exit Property

			mintPlayStyle = e.NewValue
			e = Nothing
			Try
				RaiseEvent AfterPlayStyleChanged(Me, New ValueEventArgs(Of AnimationPlayStyle)(mintPlayStyle))
			Catch
			End Try
		End Set
	End Property

	Protected Friend mintInterpolationMode As Interpolation = Interpolation.Linear
	''' <summary>
	''' Gets or sets how the keys should be interpolated used at runtime
	''' </summary>
	Public Property Interpolation() As Interpolation Implements IAnimation.Interpolation
		Get
			Return mintInterpolationMode
		End Get
		Set(ByVal Value As Interpolation)
			' Same cancellable sequence as Enabled; the mode is stored here and not pushed into
			' any track by this class.
			Dim e As ValueChangedEventArgs(Of Interpolation) = New ValueChangedEventArgs(Of Interpolation)(mintInterpolationMode, Value)
			Try
				RaiseEvent BeforeInterpolationChange(Me, e)
			Catch
			End Try
			If e.Cancel Then Exit Property

			mintInterpolationMode = e.NewValue
			e = Nothing
			Try
				RaiseEvent AfterInterpolationChanged(Me, New ValueEventArgs(Of Interpolation)(mintInterpolationMode))
			Catch
			End Try
		End Set
	End Property


	''' <summary>
	''' Number of keyed tracks; GetKeys sizes its array from it.
	''' </summary>
	Public ReadOnly Property Count() As Integer
		Get
			Dim intCount As Integer = 0
			intCount += mobjSngVaribles.Count

			Return intCount
		End Get
	End Property

#End Region

	Public Overridable Function Remove(ByVal Key As TKey) As Boolean
		Dim blnResult As Boolean = False
		' A Nothing key returns False at once, before any event is raised.
		If Key Is Nothing Then Return blnResult
		Dim e As ValueEventArgs(Of TKey) = New ValueEventArgs(Of TKey)(Key)
		Try
			RaiseEvent BeforeRemove(Me, e)
		Catch
		End Try
		' A cancelled removal returns False and skips AfterRemoved.
		If e.Cancel Then
			e = Nothing
			Return False
		End If

		If mobjSngVaribles.ContainsKey(Key) Then
			mobjSngVaribles.Remove(Key)
			blnResult = True
		End If

		' AfterRemoved fires with the original args whether or not the key existed; the return
		' value is what tells the caller something was removed.
		Try
			RaiseEvent AfterRemoved(Me, e)
		Catch
		End Try
		e = Nothing

		Return blnResult
	End Function

	''' <summary>
	''' Gets the type of the value for the given key
	''' </summary>
	Overridable Function GetItemType(ByVal Key As TKey) As System.Type
		' Reports the declared track interface type for any present key, not the runtime type of
		' the stored track; Nothing when the key is absent.
		If mobjSngVaribles.ContainsKey(Key) Then
			Return GetType(ITrack(Of TTime))
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Gets the value for the given key
	''' </summary>
	Overridable Function GetItem(ByVal Key As TKey) As Object
		' Returns the stored ITrack as Object, or Nothing for a missing key instead of throwing as
		' the dictionary indexer would.
		If mobjSngVaribles.ContainsKey(Key) Then
			Return mobjSngVaribles(Key)
		End If

		Return Nothing
	End Function

	''' <summary>
	'''  Gets whether a key has been put in a given value
	''' </summary>
	Overridable Function ContainsKey(ByVal Key As TKey) As Boolean
		If mobjSngVaribles.ContainsKey(Key) Then Return True
		Return False
	End Function

	''' <summary>
	''' Gets an array of keys held in the value
	''' </summary>
	Overridable Function GetKeys() As TKey()
		' With zero tracks Count - 1 is -1, which gives an empty array, and the copy below is
		' skipped.
		Dim K(Count - 1) As TKey
		Dim I As Integer = 0

		If mobjSngVaribles.Count > 0 Then
			' Keys are copied in the dictionary's enumeration order starting at index 0.
			mobjSngVaribles.Keys.CopyTo(K, I)
			I += mobjSngVaribles.Count
		End If

		Return K
	End Function

#Region " IDisposable Support "
	''' <summary>
	''' Disposes all tracks and values
	''' </summary>
	Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose
		' Calls the private overload with True, then tells the GC no finalizer pass is needed.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	Private disposed As Boolean = False
	Private Overloads Sub Dispose(ByVal disposing As Boolean)
		' The flag makes repeat calls a no-op; after the first call the dictionary reference is
		' Nothing.
		If Not Me.disposed Then
			If disposing Then
				' Only empties and releases the dictionary; Dispose is not called on the tracks
				' themselves.
				mobjSngVaribles.Clear()
				mobjSngVaribles = Nothing
			End If
		End If
		Me.disposed = True
	End Sub
#End Region

	''' <summary>
	''' Use the ITrack.Clone() method to clone all tracks and values held in the collection
	''' </summary>
	Function Clone() As Object Implements ICloneable.Clone
		' Settings are copied straight into the fields, so the new instance raises no Before or
		' After events; it also starts with no handlers attached.
		Dim e As Animation(Of TTime, TKey) = New Animation(Of TTime, TKey)
		e.LastTime = LastTime
		e.mintInterpolationMode = mintInterpolationMode
		e.mblnEnabled = mblnEnabled
		e.mintPlayStyle = mintPlayStyle

		Dim O As TKey
		For Each O In mobjSngVaribles.Keys
			' Keys are shared, but each track is duplicated via its own Clone, so the copy's
			' tracks can change without touching these.
			e.mobjSngVaribles.Add(O, CType(mobjSngVaribles.Item(O).Clone(), ITrack(Of TTime)))
		Next

		Return e
	End Function

	<System.Diagnostics.DebuggerStepThrough()> _
	Public Sub Add(ByVal Key As TKey, ByVal Value As ITrack(Of TTime)) Implements IAnimationComponent(Of TTime, TKey).Add
		' Goes straight to the dictionary, so a duplicate or Nothing key throws and no events are
		' raised.
		mobjSngVaribles.Add(Key, Value)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> _
	Sub Remove1(ByVal Key As TKey) Implements IAnimationComponent(Of TTime, TKey).Remove
		' Interface version of Remove; it drops the Boolean result but still raises the remove
		' events.
		Remove(Key)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> _
	Public Function TryGetValue(ByVal Key As TKey, ByRef Value As ITrack(Of TTime)) As Boolean Implements IAnimationComponent(Of TTime, TKey).TryGetValue
		' When the key is missing, Value is set to Nothing and False is returned.
		Return mobjSngVaribles.TryGetValue(Key, Value)
	End Function

	<System.Diagnostics.DebuggerStepThrough()> _
	Function ContainsKey1(ByVal Key As TKey) As Boolean Implements IAnimationComponent(Of TTime, TKey).ContainsKey
		' Routes to the overridable ContainsKey so subclasses that override it are honoured
		' through the interface.
		Return Me.ContainsKey(Key)
	End Function

	<System.Diagnostics.DebuggerStepThrough()> _
	Public Function ContainsValue(ByVal Value As ITrack(Of TTime)) As Boolean Implements IAnimationComponent(Of TTime, TKey).ContainsValue
		' Compares stored tracks using the dictionary's default equality, which is a linear scan
		' over the values.
		Return mobjSngVaribles.ContainsValue(Value)
	End Function

	<System.Diagnostics.DebuggerStepThrough()> _
	Public Sub SetValue(ByVal Key As TKey, ByVal Value As ITrack(Of TTime)) Implements IAnimationComponent(Of TTime, TKey).SetValue
		' The indexer setter adds the key if absent or replaces the existing track, with no events
		' raised either way.
		mobjSngVaribles.Item(Key) = Value
	End Sub

End Class
