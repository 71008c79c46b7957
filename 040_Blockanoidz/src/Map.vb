''' <summary>
''' The game's map. It holds no level data yet: the game creates it and releases it.
''' </summary>
Public Class Map
    Implements IDisposable

    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
