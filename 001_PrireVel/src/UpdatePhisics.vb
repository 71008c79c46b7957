''' <summary>
''' Physics engine task added during startup. It holds the game reference until it is disposed.
''' </summary>
Public Class UpdatePhisics
    Inherits IxdaTra.Utility.BaseEngineTask
    Implements IDisposable

    Private mobjGame As PrireVel

    Public Sub New(ByVal Game As PrireVel)
        mobjGame = Game
    End Sub

    Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first Dispose releases the game reference; repeated calls change nothing
        ' further.
        If Not Me.disposedValue Then
            If disposing Then
                mobjGame = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
