''' <summary>
''' Cancelable event data naming two tasks along with the Cancel flag from CancelEventArgs; each
''' constructor chains to a base constructor and then fills whichever fields it receives.
''' </summary>
Public Class TasksSwappedEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Private mobjTask1 As IEngineTask
    Public Property Task1() As IEngineTask
        Get
            Return mobjTask1
        End Get
        Set(ByVal value As IEngineTask)
            mobjTask1 = value
        End Set
    End Property
    Private mobjTask2 As IEngineTask
    Public Property Task2() As IEngineTask
        Get
            Return mobjTask2
        End Get
        Set(ByVal value As IEngineTask)
            mobjTask2 = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal T1 As IEngineTask, ByVal T2 As IEngineTask)
        Me.New()
        mobjTask1 = T1
        mobjTask2 = T2
    End Sub
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub
    ''' <summary>
    ''' Stores Task1 and Task2 in the order given, with no check that they differ or are set.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal T1 As IEngineTask, ByVal T2 As IEngineTask)
        Me.New(Cancel)
        mobjTask1 = T1
        mobjTask2 = T2
    End Sub
End Class
