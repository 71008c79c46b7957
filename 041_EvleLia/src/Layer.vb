''' <summary>
''' Represents one named, positioned, showable layer of entities, bound to an engine, a scene lookup
''' and an organizer. Every property setter follows one protocol: raise a cancellable Before event,
''' store the value, raise an after event. Exceptions from handlers are swallowed at both points, so
''' a throwing handler neither blocks nor undoes the change. SceneManager and Organizer read the
''' value they store back from the event args after the Before event. Dispose drops the entity list
''' and references, and it disposes the scene lookup only when CallSceneManagerDispose is True.
''' </summary>
Public Class Layer
	Implements IDisposable

#Region " Internal Variables "

	''' <summary>
	''' Entities on this layer. Dispose only empties and drops the list; it never disposes the
	''' entities.
	''' </summary>
	Protected Friend mobjEntities As New List(Of IEntity)

	Protected Friend mstrName As String = String.Empty
	Protected Friend msngPositionX As Single
	Protected Friend msngPositionY As Single
	Protected Friend msngPositionZ As Single

	Protected Friend mblnVisible As Boolean = True

	''' <summary>
	''' True by default, so Dispose also disposes the scene lookup. Set it False to keep the lookup
	''' alive past this layer.
	''' </summary>
	Protected Friend mblnCallSceneManagerDispose As Boolean = True

	''' <summary>
	''' Set once by the constructor and cleared only in Dispose.
	''' </summary>
	Protected Friend mobjEngine As MelleNor.ZiderGameEngine

	Protected Friend mobjSceneManager As xSceneLookUp.xSceneLookUp

	Protected Friend mobjOrganizer As xSceneLookUp.IOrganizer

#End Region

#Region " Events "

#Region " Name "

	Public Event BeforeNameChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	Public Event NameChanged(ByVal OldValue As String, ByVal NewValue As String)

#End Region

#Region " Position "

#Region " Position X "

	Public Event BeforePositionXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Public Event PositionXChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Position Y "

	Public Event BeforePositionYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Public Event PositionYChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Position Z "

	Public Event BeforePositionZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Public Event PositionZChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#End Region

#Region " Visible "

	Public Event BeforeVisibleChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
	Public Event VisibleChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)

#End Region

#Region " Organizer "

	Public Event AfterOrganizerChange(ByVal sender As Object, ByVal e As xSceneLookUp.OrganizerEventArgs)
	Public Event BeforeOrganizerChange(ByVal sender As Object, ByVal e As xSceneLookUp.OrganizerChangeEventArgs)

#End Region

#Region " Scene Manager "

	Public Event AfterSceneManagerChange(ByVal sender As Object, ByVal e As xSceneLookUp.SceneLookUpEventArgs)
	Public Event BeforeSceneManagerChange(ByVal sender As Object, ByVal e As xSceneLookUp.SceneLookUpChangeEventArgs)

#End Region

#End Region

#Region " Public Properties "

	Public Property CallSceneManagerDispose() As Boolean
		Get
			Return mblnCallSceneManagerDispose
		End Get
		Set(ByVal value As Boolean)
			mblnCallSceneManagerDispose = value
		End Set
	End Property

	Public Property Visible() As Boolean
		Get
			Return mblnVisible
		End Get
		Set(ByVal value As Boolean)

			' A handler that throws is ignored, but a Cancel it set before throwing still counts,
			' because blnCancel is passed by reference. A throw also stops any handlers after it.
			Dim blnCancel As Boolean = False
			Try
				RaiseEvent BeforeVisibleChange(blnCancel, mblnVisible, value)
			Catch
			End Try
			If blnCancel = True Then Exit Property

			' Captured so VisibleChanged can report the old value after the field is overwritten.
			' Setting the same value still raises both events: True to True gives
			' VisibleChanged(True, True).
			Dim blnOldValue As Boolean = mblnVisible

			'Perform our value change
			mblnVisible = value

			'Afterwards, notify that change took place
			Try
				RaiseEvent VisibleChanged(blnOldValue, value)
			Catch
			End Try

		End Set
	End Property

	Public Property SceneManager() As xSceneLookUp.xSceneLookUp
		Get
			Return mobjSceneManager
		End Get
		Set(ByVal value As xSceneLookUp.xSceneLookUp)
			' The args carry the current and requested lookup. Cancel and NewValue are read from
			' them after the Before event, not from value.
			Dim objEventArgs As New xSceneLookUp.SceneLookUpChangeEventArgs(mobjSceneManager, value)

			'First, notify that the change can still be aborted
			Try
				RaiseEvent BeforeSceneManagerChange(Me, objEventArgs)
			Catch
			End Try
			' On Cancel nothing is stored and no after event is raised.
			If objEventArgs.Cancel = True Then
				objEventArgs = Nothing
				Exit Property
			End If

			'Perform our value change
			mobjSceneManager = objEventArgs.NewValue
			objEventArgs = Nothing

			'Afterwards notify that the change did occur
			Try
				' The after args carry only the new lookup, not the old one.
				RaiseEvent AfterSceneManagerChange(Me, New xSceneLookUp.SceneLookUpEventArgs(mobjSceneManager))
			Catch
			End Try

		End Set
	End Property

	Public Property Organizer() As xSceneLookUp.IOrganizer
		Get
			Return mobjOrganizer
		End Get
		Set(ByVal value As xSceneLookUp.IOrganizer)
			' Same protocol as SceneManager. The stored organizer comes from the args' NewValue,
			' and the after event reports only the new organizer.
			Dim objEventArgs As New xSceneLookUp.OrganizerChangeEventArgs(mobjOrganizer, value)

			'First, notify that the change can still be aborted
			Try
				RaiseEvent BeforeOrganizerChange(Me, objEventArgs)
			Catch
			End Try
			If objEventArgs.Cancel = True Then
				objEventArgs = Nothing
				Exit Property
			End If

			'Perform our value change
			mobjOrganizer = objEventArgs.NewValue
			objEventArgs = Nothing

			'Afterwards notify that the change did occur
			Try
				RaiseEvent AfterOrganizerChange(Me, New xSceneLookUp.OrganizerEventArgs(mobjOrganizer))
			Catch
			End Try

		End Set
	End Property

	''' <summary>
	''' Overridable. An override that skips MyBase.PositionX also skips both events and the field.
	''' </summary>
	Public Overridable Property PositionX() As Single
		Get
			Return msngPositionX
		End Get
		Set(ByVal value As Single)

			' Example: moving from 0 to 5 raises BeforePositionXChange(False, 0, 5), then
			' PositionXChanged(0, 5), unless a handler sets Cancel.
			Dim blnCancel As Boolean = False
			Try
				RaiseEvent BeforePositionXChange(blnCancel, msngPositionX, value)
			Catch
			End Try
			If blnCancel = True Then Exit Property

			Dim sngOldValue As Single = msngPositionX

			'Perform our value change
			msngPositionX = value

			'Afterwards, notify that change took place
			Try
				RaiseEvent PositionXChanged(sngOldValue, value)
			Catch
			End Try

		End Set
	End Property

	Public Overridable Property PositionY() As Single
		Get
			Return msngPositionY
		End Get
		Set(ByVal value As Single)

			' Same steps as PositionX, and no range check is made on the value.
			Dim blnCancel As Boolean = False
			Try
				RaiseEvent BeforePositionYChange(blnCancel, msngPositionY, value)
			Catch
			End Try
			If blnCancel = True Then Exit Property

			Dim sngOldValue As Single = msngPositionY

			'Perform our value change
			msngPositionY = value

			'Afterwards, notify that change took place
			Try
				RaiseEvent PositionYChanged(sngOldValue, value)
			Catch
			End Try

		End Set
	End Property

	Public Overridable Property PositionZ() As Single
		Get
			Return msngPositionZ
		End Get
		Set(ByVal value As Single)

			' Same steps again for Z, with handler exceptions swallowed before and after the
			' store.
			Dim blnCancel As Boolean = False
			Try
				RaiseEvent BeforePositionZChange(blnCancel, msngPositionZ, value)
			Catch
			End Try
			If blnCancel = True Then Exit Property

			Dim sngOldValue As Single = msngPositionZ

			'Perform our value change
			msngPositionZ = value

			'Afterwards, notify that change took place
			Try
				RaiseEvent PositionZChanged(sngOldValue, value)
			Catch
			End Try

		End Set
	End Property

	Public Property Name() As String
		Get
			Return mstrName
		End Get
		Set(ByVal value As String)

			' No check is made on the value, so Nothing or an empty string reaches the events and
			' the field as given.
			Dim blnCancel As Boolean = False
			Try
				RaiseEvent BeforeNameChange(blnCancel, mstrName, value)
			Catch
			End Try
			If blnCancel = True Then Exit Property

			Dim strOldValue As String = mstrName

			'Perform our value change
			mstrName = value

			'Afterwards, notify that change took place
			Try
				RaiseEvent NameChanged(strOldValue, value)
			Catch
			End Try

		End Set
	End Property

#End Region

#Region " Constructors "

	''' <summary>
	''' Only code in this assembly can create a layer. The engine is stored without a Nothing check.
	''' </summary>
	Friend Sub New(ByVal Engine As MelleNor.ZiderGameEngine)
		MyBase.new()
		mobjEngine = Engine
	End Sub

#End Region

#Region " IDisposable Support "

	'Flag to detect redundant calls
	Private disposedValue As Boolean = False

	'This Sub disposes Objects.
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Cleanup runs once, and later calls only set the flag again.
		If Not Me.disposedValue Then
			If disposing Then

				'Clear objects collection
				mobjEntities.Clear()
				mobjEntities = Nothing
				mobjEngine = Nothing

				If mblnCallSceneManagerDispose = True AndAlso mobjSceneManager IsNot Nothing Then mobjSceneManager.Dispose()
				mobjSceneManager = Nothing
				' The organizer reference is dropped but not disposed, unlike the scene lookup.
				mobjOrganizer = Nothing

			End If
		End If
		Me.disposedValue = True
	End Sub

	'This Sub gets called when developer wishes to dispose the object in code. Not overridable, so the cleanup is consistent.
	Public Sub Dispose() Implements IDisposable.Dispose
		'Do not change. Calls Dispose(disposing As Boolean), which has the cleanup-procedures.
		Dispose(True)
		' Tells the garbage collector that no finalization is needed for this object.
		GC.SuppressFinalize(Me)
	End Sub

#End Region

End Class
