Imports System.Windows.Forms
Imports Microsoft.DirectX.DirectInput

''' <summary>BaseInput provides the basic functionality for all of the DirectInput implementations.
''' It provides a layer of abstraction on the DirectInput and collects the most commonly used functionality
''' into a single class. It also serves as a template for writing new implementation.</summary>
Public MustInherit Class BaseInput
	Implements IDisposable

#Region "Events"
	''' <summary>
	''' Each Before event passes Cancel ByRef; a handler sets it True to veto the change.
	''' </summary>
	Public Event BeforeControlChange(ByRef Cancel As Boolean, ByVal OldValue As Control, ByVal NewValue As Control)
	Public Event ControlChanged(ByVal OldValue As Control, ByVal NewValue As Control)

	Public Event BeforeCapture(ByRef Cancel As Boolean)
	Public Event CaptureCanceled()
	Public Event AfterCapture()

	Public Event BeforeExclusiveChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
	Public Event ExclusiveChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)

	Public Event BeforeDeviceChange(ByRef Cancel As Boolean, ByVal OldValue As Device, ByVal NewValue As Device)
	Public Event DeviceChanged(ByVal OldValue As Device, ByVal NewValue As Device)

	Public Event BeforeForegroundChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
	Public Event ForegroundChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)

	Public Event BeforeAutoAquireOnActivateChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
	Public Event AutoAquireOnActivateChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)
#End Region

#Region "Protected Members"
	Protected Friend mobjDevice As Device = Nothing
	''' <summary>
	''' WithEvents moves the GotFocus handler to whatever control is assigned, including Nothing.
	''' </summary>
	Protected Friend WithEvents mobjControl As Control
	Protected Friend mblnExclusive As Boolean = False
	''' <summary>
	''' While True, the device is acquired each time the bound control gains focus.
	''' </summary>
	Protected Friend mblnAutoAquireOnFocus As Boolean = True

	' Specifies whether to acquire the device in the foreground or background.
	Protected Friend mblnForeground As Boolean = True

	' The flags passed into Device.SetCooperativeLevel.
	Protected Friend mintCoopFlags As CooperativeLevelFlags

	' Flag to detect redundant calls to Dispose.
	Protected disposedValue As Boolean = False
#End Region

#Region "Properties"
	Public Overridable Property AutoAquireOnFocus() As Boolean
		Get
			Return mblnAutoAquireOnFocus
		End Get
		Set(ByVal Value As Boolean)
			If disposedValue Then
				Throw New ObjectDisposedException(Me.GetType().FullName)
			End If

			' No change.
			If Value = Me.mblnAutoAquireOnFocus Then Return

			' Raise the before event and get out if canceled.
			Dim blnCancel As Boolean = False
			' A handler exception is swallowed and later handlers are skipped; Cancel keeps any
			' value set before the throw.
			Try
				RaiseEvent BeforeAutoAquireOnActivateChange(blnCancel, Me.mblnAutoAquireOnFocus, Value)
			Catch
			End Try
			If blnCancel Then Return

			' Change the value and raise the appropriate events
			Dim blnOldValue As Boolean = Me.mblnAutoAquireOnFocus
			' Stored before the event fires, so handlers read the new value through the property.
			Me.mblnAutoAquireOnFocus = Value
			Try
				RaiseEvent AutoAquireOnActivateChanged(blnOldValue, Me.mblnAutoAquireOnFocus)
			Catch
			End Try
		End Set
	End Property
	Public Overridable Property Device() As Device
		Get
			Return Me.mobjDevice
		End Get
		Set(ByVal Value As Device)
			If disposedValue Then
				Throw New ObjectDisposedException( Me.GetType().FullName )
			End If

			' No change.
			If Value Is Me.mobjDevice Then Return

			' Raise before event and get out if canceled.
			Dim Cancel As Boolean = False

			Try
				RaiseEvent BeforeDeviceChange(Cancel, Me.mobjDevice, Value)
			Catch
			End Try
			If Cancel Then Return

			' Change the value and raise change event.
			Dim OldValue As Device = Me.mobjDevice
			' The previous device is not disposed here; it is handed to DeviceChanged as OldValue.
			Me.mobjDevice = Value
			RebuildFlags()
			Try
				RaiseEvent DeviceChanged(OldValue, Me.mobjDevice)
			Catch
			End Try
		End Set
	End Property
	Public Overridable Property Exclusive() As Boolean
		Get
			Return Me.mblnExclusive
		End Get
		Set(ByVal Value As Boolean)
			If disposedValue Then
				Throw New ObjectDisposedException( Me.GetType().FullName )
			End If

			' No change.
			If Value = Me.mblnExclusive Then Return

			' Raise the before event and get out if canceled.
			Dim Cancel As Boolean = False
			Try
				RaiseEvent BeforeExclusiveChange(Cancel, Me.mblnExclusive, Value)
			Catch
			End Try
			If Cancel Then Return

			' Change the value and flags, and raise change event.
			Dim OldValue As Boolean = Me.mblnExclusive
			Me.mblnExclusive = Value
			' Cooperative flags depend on Exclusive, so they are rebuilt before listeners are
			' told.
			RebuildFlags()
			Try
				RaiseEvent ExclusiveChanged(OldValue, Me.mblnExclusive)
			Catch
			End Try
		End Set
	End Property

	Public Overridable Property Foreground() As Boolean
		Get
			Return mblnForeground
		End Get
		Set(ByVal Value As Boolean)
			If disposedValue Then
				Throw New ObjectDisposedException( Me.GetType().FullName )
			End If

			' No change.
			If Value = Me.mblnForeground Then Return

			' Raise the before event and get out if canceled.
			Dim Cancel As Boolean = False

			Try
				RaiseEvent BeforeForegroundChange(Cancel, Me.mblnForeground, Value)
			Catch
			End Try
			If Cancel Then Return

			' Change the value and raise change events.
			Dim OldValue As Boolean = Me.mblnForeground
			Me.mblnForeground = Value
			' Cooperative flags depend on Foreground, so they are rebuilt before listeners are
			' told.
			RebuildFlags()
			Try
				RaiseEvent ForegroundChanged(OldValue, Me.mblnForeground)
			Catch
			End Try
		End Set
	End Property

	Public Overridable Property Control() As Control
		Get
			Return mobjControl
		End Get
		Set(ByVal Value As Control)
			If disposedValue Then
				Throw New ObjectDisposedException( Me.GetType().FullName )
			End If

			' No change.
			If Value Is Me.mobjControl Then Return

			' Raise the before change event and get out if canceled.
			Dim Cancel As Boolean = False

			Try
				RaiseEvent BeforeControlChange(Cancel, Me.mobjControl, Value)
			Catch
			End Try
			If Cancel Then Return

			' Change the value and flags, and raise the change event.
			Dim OldValue As Control = Me.mobjControl
			Me.mobjControl = Value
			' SetCooperativeLevel takes the window handle, so the level is reapplied for the new
			' control.
			RebuildFlags()
			Try
				RaiseEvent ControlChanged(OldValue, Me.mobjControl)
			Catch
			End Try
		End Set
	End Property

	''' <summary>
	''' Maps the two booleans to one of four flag pairs; for example, Exclusive True with Foreground
	''' False gives Exclusive Or Background.
	''' </summary>
	Protected Overridable Sub RebuildFlags()
		' Build the cooperative level flags.
		If mblnExclusive Then
			If mblnForeground Then
				mintCoopFlags = CooperativeLevelFlags.Exclusive Or CooperativeLevelFlags.Foreground
			Else
				mintCoopFlags = CooperativeLevelFlags.Exclusive Or CooperativeLevelFlags.Background
			End If
		Else
			If mblnForeground Then
				mintCoopFlags = CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Foreground
			Else
				mintCoopFlags = CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background
			End If
		End If

		' All failures are swallowed, so a rejected level leaves mintCoopFlags holding flags the
		' device never accepted.
		Try
			' Set the cooperative level.
			mobjDevice.Unacquire()
			mobjDevice.SetCooperativeLevel(mobjControl, mintCoopFlags)
		Catch ex As UnsupportedException
			' If the UnsupportException is trapped it must be at design time.
		Catch
		End Try
		' The level can only change while the device is released, so it is taken again here.
		Try
			mobjDevice.Acquire()
		Catch
		End Try
	End Sub
#End Region

#Region "Public Methods"

	''' <summary>Polls the device if necessary.</summary>
	Public Function Poll() As Boolean
		' Some devices do not require polling as
		' they are interrupt driven.
		If mobjDevice Is Nothing Then Return False
		' Only InputException is caught; any other exception reaches the caller.
		Try
			' Poll the device to update its state.
			mobjDevice.Poll()
		Catch ex As InputException
			' DInput is telling us that the input stream has been
			' interrupted. We aren't tracking any state between polls, so
			' we don't have any special reset that needs to be done.
			' We just re-acquire and try again.
			If TypeOf ex Is NotAcquiredException Or TypeOf ex Is InputLostException Then
				' If input is lost then acquire and keep trying.
				Try
					' A successful reacquire still returns True even though this poll gathered no
					' fresh state.
					mobjDevice.Acquire()
				Catch
					' False means either no device or a failed reacquire.
					Return False
				End Try
			End If
		End Try
		Return True
	End Function

	Protected Friend Sub RaiseBeforeCapture(ByRef Cancel As Boolean)
		' Reset so a value the caller passed in cannot cancel the capture by itself.
		Cancel = False
		Try
			RaiseEvent BeforeCapture(Cancel)
		Catch
		End Try
	End Sub
	''' <summary>
	''' Events can only be raised in this class, so derived Capture code uses these helpers.
	''' </summary>
	Protected Friend Sub RaiseAfterCapture()
		Try
			RaiseEvent AfterCapture()
		Catch
		End Try
	End Sub
	Protected Friend Sub RaiseCaptureCanceled()
		Try
			RaiseEvent CaptureCanceled()
		Catch
		End Try
	End Sub
#End Region

#Region "Disposable Interface"
	' This code added by Visual Basic to correctly implement the disposable pattern.
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				FreeDirectInput()
			End If
		End If
		' Set on both paths, so later setter calls throw ObjectDisposedException even after
		' Dispose(False).
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

#Region "Dependency Mediator"
	Private Sub mobjControl_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles mobjControl.GotFocus
		' Focused is checked as well, so acquisition happens only while the control actually holds
		' focus; failures are ignored.
		If Not (mobjDevice Is Nothing) AndAlso mblnAutoAquireOnFocus AndAlso mobjControl.Focused Then
			Try
				mobjDevice.Acquire()
			Catch
			End Try
		End If
	End Sub
#End Region

#Region "Private Methods"
	Protected Overridable Sub FreeDirectInput()
		' If the device is not null then unacquire and dispose.
		If Nothing <> mobjDevice Then
			' Unacquire comes before Dispose so the device is released before its object goes
			' away.
			mobjDevice.Unacquire()
			mobjDevice.Dispose()
			mobjDevice = Nothing
		End If
	End Sub
#End Region

#Region "MustOverride"
	''' <summary>
	''' Implemented by each concrete device to read its current input state.
	''' </summary>
	Public MustOverride Function Capture() As Boolean

#End Region

End Class
