''' <summary>
''' Carries per-call data for a task's Execute: the ticks the task is allotted and the engine
''' running it. DoRunTasks builds one with the engine, and ExecuteTask reuses it for every task in a
''' level, overwriting both values before each call.
''' </summary>
Public Class EngineTaskExecuteEventArgs
    Inherits System.EventArgs
    Implements IIxdaTraReference(Of Engine)
    Protected Friend mlngTotalAllotedExecutionTime As Long
    Protected Friend mobjEngineReference As Engine
    Public Property TotalAllotedExecutionTime() As Long
        Get
            Return mlngTotalAllotedExecutionTime
        End Get
        Set(ByVal value As Long)
            mlngTotalAllotedExecutionTime = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Each overload chains to the parameterless constructor and fills only the fields it is given;
    ''' the others stay 0 or Nothing.
    ''' </summary>
    Public Sub New(ByVal TotalAllotedExecutionTime As Long)
        Me.New()
        mlngTotalAllotedExecutionTime = TotalAllotedExecutionTime
    End Sub
    Public Sub New(ByVal Engine As Engine)
        Me.New()
        mobjEngineReference = Engine
    End Sub
    Public Sub New(ByVal TotalAllotedExecutionTime As Long, ByVal Engine As Engine)
        Me.New()
        mlngTotalAllotedExecutionTime = TotalAllotedExecutionTime
        mobjEngineReference = Engine
    End Sub

    Public Property Engine() As Engine Implements IIxdaTraReference(Of Engine).Engine
        Get
            Return mobjEngineReference
        End Get
        Set(ByVal value As Engine)
            mobjEngineReference = value
        End Set
    End Property
End Class
