''' <summary>
''' Defines a class with basic command extender support and other basic engine facilities. 
''' </summary>
''' <remarks></remarks>
Public Class BaseCommands
    Inherits xGameConsole.GenericCommands.BaseCommands

    Protected Friend mobjEngine As GameEngine
    Public Property Engine() As GameEngine
        Get
            Return mobjEngine
        End Get
        Set(ByVal value As GameEngine)
            mobjEngine = value
        End Set
    End Property
    ''' <summary>
    ''' Engine is Nothing after a disconnect until something sets it again, as the engine does
    ''' when the extender is loaded.
    ''' </summary>
    Public Overrides Sub OnDisconnect()
        MyBase.OnDisconnect()

        mobjEngine = Nothing
    End Sub
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        mobjEngine = Nothing
    End Sub

End Class
