''' <summary>
''' Cancelable event data naming a task and the position it is inserted at; DoInsertTask builds one
''' for BeforeTaskInserted, reading back only Cancel, and a fresh one for TaskInserted.
''' </summary>
Public Class TaskInsertedEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Private mobjTask As IEngineTask
    Public Property Task() As IEngineTask
        Get
            Return mobjTask
        End Get
        Set(ByVal value As IEngineTask)
            mobjTask = value
        End Set
    End Property
    Private mintIndex As Integer
    Public Property Index() As Integer
        Get
            Return mintIndex
        End Get
        Set(ByVal value As Integer)
            mintIndex = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Index is the position asked for, which can differ from the index DoInsertTask returns when
    ''' the task was already listed.
    ''' </summary>
    Public Sub New(ByVal Index As Integer, ByVal T As IEngineTask)
        Me.New()
        mobjTask = T
        mintIndex = Index
    End Sub
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub
    Public Sub New(ByVal Cancel As Boolean, ByVal Index As Integer, ByVal T As IEngineTask)
        Me.New(Cancel)
        mobjTask = T
        mintIndex = Index
    End Sub
End Class
