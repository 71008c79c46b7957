''' <summary>
''' Plugs this game into the MelleNor engine. Initilize runs the base setup, then creates a
''' DXRenderer and installs it on the engine. Terminate reverses this: it stops and detaches the
''' renderer, disposes the map, and calls the base class last. The one Map is created with the
''' instance and exposed through Map.
''' </summary>
Public Class EvleLia
	Inherits MelleNor.BaseGame

#Region " Constants "

	Public Const EvleLiaUniqueID As String = "EvleLia"

#End Region

#Region " Internal Variables "

	Protected Friend WithEvents mobjMap As New Map

	Protected Friend mobjRenderer As MelleNor.IRender

#End Region

#Region " Public Properties "

	Public ReadOnly Property Renderer() As MelleNor.IRender
		Get
			Return mobjRenderer
		End Get
	End Property

#End Region

#Region " UniquePluginInformation "

	Public Overrides ReadOnly Property Description() As String
		Get
			Return My.Resources.GameDescription
		End Get
	End Property

	Public Overrides ReadOnly Property UniqueID() As String
		Get
			Return EvleLiaUniqueID
		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
			Return My.Resources.GameTitle
		End Get
	End Property

#End Region

#Region " Public Methods "

	Public Overrides Sub Initilize(ByVal Engine As MelleNor.ZiderGameEngine)
		' Checked first, so nothing is set up when no engine is given.
		If Engine Is Nothing Then Throw New ArgumentNullException("Engine")
		MyBase.Initilize(Engine)

		mobjRenderer = New DXRenderer(Me, Engine)
		Engine.Renderer = mobjRenderer
	End Sub

	Public Overrides Sub Terminate()
		' Requires a prior Initilize, since mobjRenderer is only assigned there.
		mobjRenderer.Terminate()
		mobjEngine.Renderer = Nothing
		mobjRenderer = Nothing

		mobjMap.Dispose()
		' Clearing the field lets Dispose skip the map after Terminate has already disposed it.
		mobjMap = Nothing

		' Last, because it clears the engine reference used above.
		MyBase.Terminate()
	End Sub

	Public ReadOnly Property Map() As Map
		Get
			Return mobjMap
		End Get
	End Property

#End Region

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)

		If mobjMap IsNot Nothing Then mobjMap.Dispose()
		mobjMap = Nothing
	End Sub

	Public Sub New()
		MyBase.new()
	End Sub

End Class
