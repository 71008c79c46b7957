Imports System.ComponentModel
Imports System.IO

Imports MelleNor.My.Resources.Resources

''' <summary>
''' Wraps My.Settings so each change can be vetoed beforehand and announced afterwards. Values
''' are written to My.Settings in memory; this class never calls My.Settings.Save.
''' </summary>
Public Class GameSettings
	Implements IDisposable

#Region "Fields"

	''' <summary>The current screen size for the renderer</summary>
	Public Function ScreenWidth() As Integer
		Return My.Settings.ScreenWidth
	End Function
	Public Function ScreenHeight() As Integer
		Return My.Settings.ScreenHeight
	End Function
	''' <summary>
	''' This property is read-only because a size change must go through SetScreenSize, so that
	''' width and height pass one veto together.
	''' </summary>
	Public ReadOnly Property ScreenSize As Size
		Get
			Return (New Size(My.Settings.ScreenWidth, My.Settings.ScreenHeight))
		End Get
	End Property

	''' <summary>The number of colors available at the same time in the 3D/Rendering engine</summary>
	Public Property ColorDepth As Integer
		Get
			Return My.Settings.ColorDepth
		End Get
		Set(ByVal Value As Integer)
			Dim lintOld As Integer = My.Settings.ColorDepth
			' An unchanged value returns early, so no Before or Changed event fires.
			If (Value = lintOld) Then Return

			Dim lblnCancel As Boolean = False

			' A handler may set Cancel to True through ByRef to veto the change. An exception
			' from a handler is swallowed, so the change still goes ahead unless an earlier
			' handler already set Cancel. Handlers after the one that threw are not called.
			Try
				RaiseEvent BeforeColorDepthChange(lblnCancel, My.Settings.ColorDepth, Value)
			Catch
			End Try
			If lblnCancel Then Return

			' Any Integer is stored; the setter does not restrict which depths are allowed.
			My.Settings.ColorDepth = Value

			' The Changed event is raised only after the new value is stored. Its exceptions
			' are swallowed too, so a failing listener never undoes or blocks the change.
			Try
				RaiseEvent ColorDepthChanged(lintOld, My.Settings.ColorDepth)
			Catch
			End Try
		End Set
	End Property
	''' <summary>Tells if the game should start windowed. If set to False, the game will go into Full Screen Mode at startup.</summary>
	Public Property StartWindowed As Boolean
		Get
			Return My.Settings.StartWindowed
		End Get
		Set(ByVal Value As Boolean)
			Dim lblnOld As Boolean = My.Settings.StartWindowed
			If (Value = lblnOld) Then Return

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeStartWindowedChange(lblnCancel, My.Settings.StartWindowed, Value)
			Catch
			End Try
			If lblnCancel Then Return

			My.Settings.StartWindowed = Value

			Try
				RaiseEvent StartWindowedChanged(lblnOld, My.Settings.StartWindowed)
			Catch
			End Try
		End Set
	End Property

	Public Property SupportWebsite As String
		Get
			Return My.Settings.SupportWebsite
		End Get
		Set(ByVal Value As String)
			' Unlike the other setters, there is no equality check here. Assigning the current
			' value still raises both events.
			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeSupportWebsiteChange(lblnCancel, My.Settings.SupportWebsite, Value)
			Catch
			End Try
			If lblnCancel Then Exit Property

			' The old value is read after the Before event, so if a Before handler wrote this
			' setting, the Changed event reports that value as the old one.
			Dim lstrOldValue As String = My.Settings.SupportWebsite
			My.Settings.SupportWebsite = Value

			Try
				RaiseEvent SupportWebsiteChanged(lstrOldValue, My.Settings.SupportWebsite)
			Catch
			End Try
		End Set
	End Property
#Region "Very Important Relative Path"
	''' <summary>The path where the game's Materials are stored, this is a relative path and is not expected to be rooted by any means, it will be joined with "." in a special way to create a complete absolute path</summary>
	Public Property MaterialPath As String
		Get
			Return My.Settings.MaterialPath
		End Get
		Set(ByVal Value As String)
#Region "Checks"
			Dim lstrOldValue As String = My.Settings.MaterialPath
			' The root check runs before the equality check, so a rooted value throws even if
			' it equals the stored one. Path.IsPathRooted treats "\Textures" and "C:Textures"
			' as rooted, so both are rejected while "Textures" or "..\Textures" pass. Nothing
			' is not rooted, so it is accepted. The exception is logged before it is thrown.
			If Path.IsPathRooted(Value) Then
				Dim lobjEx As New ArgumentOutOfRangeException("value", ThePathCannotBeRooted)
				My.Application.Log.WriteException(lobjEx)
				Throw lobjEx
			ElseIf (Value = lstrOldValue) Then
				Return
			End If
#End Region

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeMaterialPathChange(lblnCancel, lstrOldValue, Value)
			Catch
			End Try
			If lblnCancel Then Return

			Dim lstrPrevValue As String = lstrOldValue
			My.Settings.MaterialPath = Value

			Try
				RaiseEvent MaterialPathChanged(lstrPrevValue, My.Settings.MaterialPath)
			Catch
			End Try
		End Set
	End Property
	''' <summary>The path where the game's Meshs/Models are stored, this is a relative path and is not expected to be rooted by any means, it will be joined with "." in a special way to create a complete absolute path</summary>
	Public Property MeshPath As String
		Get
			Return My.Settings.MeshPath
		End Get
		Set(ByVal Value As String)
#Region "Checks"
			Dim lstrOldValue As String = My.Settings.MeshPath
			If Path.IsPathRooted(Value) Then
				Dim lobjEx As New ArgumentOutOfRangeException("value", ThePathCannotBeRooted)
				My.Application.Log.WriteException(lobjEx)
				Throw lobjEx
			ElseIf (Value = lstrOldValue) Then
				Return
			End If
#End Region

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeMeshPathChange(lblnCancel, lstrOldValue, Value)
			Catch
			End Try
			If lblnCancel Then Return

			Dim lstrPrevValue As String = lstrOldValue
			My.Settings.MeshPath = Value

			Try
				RaiseEvent MeshPathChanged(lstrPrevValue, My.Settings.MeshPath)
			Catch
			End Try
		End Set
	End Property
	''' <summary>The path where the game's Textures/Images are kept, this is a relative path and is not expected to be rooted by any means, it will be joined with "." in a special way to create a complete absolute path</summary>
	Public Property TexturePath As String
		Get
			Return My.Settings.TexturePath
		End Get
		Set(ByVal Value As String)
#Region "Checks"
			Dim lstrOldValue As String = My.Settings.TexturePath
			If Path.IsPathRooted(Value) Then
				Dim lobjEx As New ArgumentOutOfRangeException("value", ThePathCannotBeRooted)
				My.Application.Log.WriteException(lobjEx)
				Throw lobjEx
			ElseIf (Value = lstrOldValue) Then
				Return
			End If
#End Region

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeTexturePathChange(lblnCancel, lstrOldValue, Value)
			Catch
			End Try
			If lblnCancel Then Return

			Dim lstrPrevValue As String = lstrOldValue
			My.Settings.TexturePath = Value

			Try
				RaiseEvent TexturePathChanged(lstrPrevValue, My.Settings.TexturePath)
			Catch
			End Try
		End Set
	End Property
	''' <summary>The path where the where the game is searching for it's game file(s) for various purposes, this is a relative path and is not expected to be rooted by any means, it will be joined with "." in a special way to create a complete absolute path</summary>
	Public Property GamePath As String
		Get
			Return My.Settings.GamePath
		End Get
		Set(ByVal Value As String)
#Region "Checks"
			Dim lstrOldValue As String = My.Settings.GamePath
			If Path.IsPathRooted(Value) Then
				Dim lobjEx As New ArgumentOutOfRangeException("value", ThePathCannotBeRooted)
				My.Application.Log.WriteException(lobjEx)
				Throw lobjEx
			ElseIf (Value = lstrOldValue) Then
				Return
			End If
#End Region

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeGamePathChange(lblnCancel, lstrOldValue, Value)
			Catch
			End Try
			If lblnCancel Then Return

			Dim lstrPrevValue As String = lstrOldValue
			My.Settings.GamePath = Value

			Try
				RaiseEvent GamePathChanged(lstrPrevValue, My.Settings.GamePath)
			Catch
			End Try
		End Set
	End Property
	''' <summary>The file in game path the game should load and run at start (allways full path)</summary>
	Public Property GameFile As String
		Get
			Return My.Settings.GameFile
		End Get
		Set(ByVal Value As String)
#Region "Checks"
			Dim lstrOldValue As String = My.Settings.GameFile
			' This is the reverse of the folder paths: the value must be rooted. Nothing and
			' "game.dat" throw here, while "C:\Game\game.dat" passes. No check ties the file
			' to GamePath.
			If Not Path.IsPathRooted(Value) Then
				Dim lobjEx As New ArgumentOutOfRangeException("value", ThePathMustBeRooted)
				My.Application.Log.WriteException(lobjEx)
				Throw lobjEx
			ElseIf (Value = lstrOldValue) Then
				Return
			End If
#End Region

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeGameFileChange(lblnCancel, lstrOldValue, Value)
			Catch
			End Try
			If lblnCancel Then Return

			Dim lstrPrevValue As String = lstrOldValue
			My.Settings.GameFile = Value

			Try
				RaiseEvent GameFileChanged(lstrPrevValue, My.Settings.GameFile)
			Catch
			End Try
		End Set
	End Property
	''' <summary>The path where World/Map files can be found</summary>
	Public Property MapPath As String
		Get
			Return My.Settings.MapPath
		End Get
		Set(ByVal Value As String)
#Region "Checks"
			Dim lstrOldValue As String = My.Settings.MapPath
			If Path.IsPathRooted(Value) Then
				Dim lobjEx As New ArgumentOutOfRangeException("value", ThePathCannotBeRooted)
				My.Application.Log.WriteException(lobjEx)
				Throw lobjEx
			ElseIf (Value = lstrOldValue) Then
				Return
			End If
#End Region

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeMapPathChange(lblnCancel, lstrOldValue, Value)
			Catch
			End Try
			If lblnCancel Then Return

			Dim lstrPrevValue As String = lstrOldValue
			My.Settings.MapPath = Value

			Try
				RaiseEvent MapPathChanged(lstrPrevValue, My.Settings.MapPath)
			Catch
			End Try
		End Set
	End Property
	''' <summary>The path where the location of the compiled BinDL Scripts are stored</summary>
	Public Property ScriptsPath As String
		Get
			' The public name is ScriptsPath, but the stored setting is named ScriptPath.
			Return My.Settings.ScriptPath
		End Get
		Set(ByVal Value As String)
#Region "Checks"
			Dim lstrOldValue As String = My.Settings.ScriptPath
			If Path.IsPathRooted(Value) Then
				Dim lobjEx As New ArgumentOutOfRangeException("value", ThePathCannotBeRooted)
				My.Application.Log.WriteException(lobjEx)
				Throw lobjEx
			ElseIf (Value = lstrOldValue) Then
				Return
			End If
#End Region

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeScriptsPathChange(lblnCancel, lstrOldValue, Value)
			Catch
			End Try
			If lblnCancel Then Return

			Dim lstrPrevValue As String = lstrOldValue
			My.Settings.ScriptPath = Value

			Try
				RaiseEvent ScriptsPathChanged(lstrPrevValue, My.Settings.ScriptPath)
			Catch
			End Try
		End Set
	End Property
	''' <summary>The path where the GUI Menu files are stored (they store all the info about Menu objects)</summary>
	Public Property MenuPath As String
		Get
			Return My.Settings.MenuPath
		End Get
		Set(ByVal Value As String)
#Region "Checks"
			Dim lstrOldValue As String = My.Settings.MenuPath
			If Path.IsPathRooted(Value) Then
				Dim lobjEx As New ArgumentOutOfRangeException("value", ThePathCannotBeRooted)
				My.Application.Log.WriteException(lobjEx)
				Throw lobjEx
			ElseIf (Value = lstrOldValue) Then
				Return
			End If
#End Region

			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeMenuPathChange(lblnCancel, lstrOldValue, Value)
			Catch
			End Try
			If lblnCancel Then Return

			Dim lstrPrevValue As String = lstrOldValue
			My.Settings.MenuPath = Value

			Try
				RaiseEvent MenuPathChanged(lstrPrevValue, My.Settings.MenuPath)
			Catch
			End Try
		End Set
	End Property
#End Region

	Public Property GameTitle As String
		Get
			Return My.Settings.GameTitle
		End Get
		Set(ByVal Value As String)
			Dim lblnCancel As Boolean = False

			Try
				RaiseEvent BeforeGameTitleChange(lblnCancel, My.Settings.GameTitle, Value)
			Catch
			End Try
			' Exit Property is equivalent to Return here: a cancelled change leaves the
			' setting untouched.
			If lblnCancel Then Exit Property

			' As with SupportWebsite, the old value is captured after the Before handlers have
			' run.
			Dim lstrOldValue As String = My.Settings.GameTitle
			My.Settings.GameTitle = Value

			Try
				RaiseEvent GameTitleChanged(lstrOldValue, My.Settings.GameTitle)
			Catch
			End Try
		End Set
	End Property

	''' <summary>
	''' Width and height are vetoed and announced together as one Size. The change goes ahead if
	''' either differs, for example 800x600 to 800x720. No range check is made, so zero or
	''' negative sizes are stored as given.
	''' </summary>
	Public Sub SetScreenSize(ByVal Value As Size)
		If (My.Settings.ScreenWidth = Value.Width) AndAlso (My.Settings.ScreenHeight = Value.Height) Then
			Exit Sub
		End If

		Dim lobjOld As Size = (New Size(My.Settings.ScreenWidth, My.Settings.ScreenHeight))

		Dim lblnCancel As Boolean = False

		Try
			RaiseEvent BeforeScreenSizeChange(lblnCancel, lobjOld, Value)
		Catch
		End Try
		If lblnCancel Then Exit Sub

		' Width is written before height. The pair is only consistent once both lines have
		' run.
		My.Settings.ScreenWidth = Value.Width
		My.Settings.ScreenHeight = Value.Height

		Try
			' This event passes the Size argument, while the other Changed events read the
			' value back from My.Settings.
			RaiseEvent ScreenSizeChanged(lobjOld, Value)
		Catch
		End Try
	End Sub
#Region "Events"
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeColorDepthChange(ByRef Cancel As Boolean, ByVal OldValue As Integer, ByVal NewValue As Integer)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeGameFileChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeGamePathChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeGameTitleChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeMapPathChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeMaterialPathChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeMenuPathChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeMeshPathChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeScreenSizeChange(ByRef Cancel As Boolean, ByVal OldValue As Size, ByVal NewValue As Size)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeScriptsPathChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeStartWindowedChange(ByRef Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeSupportWebsiteChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs before the value changes, you can cancel the event and cause the value to not change</summary>
	Public Event BeforeTexturePathChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)

	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event ColorDepthChanged(ByVal OldValue As Integer, ByVal NewValue As Integer)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event GameFileChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event GamePathChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event GameTitleChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event MapPathChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event MaterialPathChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event MenuPathChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event MeshPathChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event ScreenSizeChanged(ByVal OldValue As Size, ByVal NewValue As Size)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event ScriptsPathChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event StartWindowedChanged(ByVal OldValue As Boolean, ByVal NewValue As Boolean)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event SupportWebsiteChanged(ByVal OldValue As String, ByVal NewValue As String)
	''' <summary>Occurs when the value has changed, showing the old and the new value</summary>
	Public Event TexturePathChanged(ByVal OldValue As String, ByVal NewValue As String)
#End Region
#End Region

#Region "Advanced settings"
	''' <summary>
	''' This instance is owned by the class and is disposed with it. After Dispose, this field
	''' and AdditionalSettings return Nothing.
	''' </summary>
	Protected Friend mobjAdditionalSettings As New VaribleCollection
	Public ReadOnly Property AdditionalSettings As VaribleCollection
		Get
			Return mobjAdditionalSettings
		End Get
	End Property
#End Region

#Region "IDisposable Support"
	Private disposedValue As Boolean = False        ' To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		' The disposing flag guards only the managed cleanup. disposedValue is set on every
		' call, so a second Dispose does nothing.
		If Not Me.disposedValue Then
			If disposing Then
				mobjAdditionalSettings.Dispose()
				mobjAdditionalSettings = Nothing
			End If
		End If
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region
End Class
