''' <summary>
''' Owns one LayerCollection. Outside code can use it through Layers but cannot replace it.
''' </summary>
Public Class Map
	Implements IDisposable

#Region " Properties "

	Protected Friend WithEvents mobjLayers As New LayerCollection

#End Region

#Region " Public Properties "

	Public ReadOnly Property Layers() As LayerCollection
		Get
			Return mobjLayers
		End Get
	End Property

#End Region

#Region " IDisposable Support "

	'Flag to detect redundant calls
	Private disposedValue As Boolean = False

	'This Sub disposes Objects.
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then

				' The flag is set before Clear so Clear runs with it on.
				mobjLayers.CallDisposeOnItems = True
				mobjLayers.Clear()
				' After disposal, Layers returns Nothing.
				mobjLayers = Nothing

			End If
		End If
		Me.disposedValue = True
	End Sub

	'This Sub gets called when developer wishes to dispose the object in code. Not overridable, so the cleanup is consistent.
	Public Sub Dispose() Implements IDisposable.Dispose
		'Do not change. Calls Dispose(disposing As Boolean), which has the cleanup-procedures.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

End Class
