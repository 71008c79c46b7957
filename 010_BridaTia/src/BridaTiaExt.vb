Namespace Global.BridaTiaExt

    ''' <summary>
    ''' What the editor may tell the user through the splash screen while it starts.
    ''' </summary>
    Public Interface ISplashGUI
        Property Maximum() As Integer
        Property Percentage() As Integer
        Property StatusText() As String
        Property StatusColor() As System.Drawing.Color
    End Interface

    ''' <summary>
    ''' The editor object; My.Application creates it at start-up and disposes it at shutdown.
    ''' </summary>
    Public Class BridaTia
        Implements IDisposable

        Private mblnDisposed As Boolean

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

End Namespace
