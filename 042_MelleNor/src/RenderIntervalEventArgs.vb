' Cancellable event arguments holding the previous and requested render interval, both defaulting
' to 60 and both writable. DoChangeRenderInterval returns only the Cancel flag, so a change a
' handler makes to NewInterval is not passed back through it.
Imports System.ComponentModel

Public Class RenderIntervalEventArgs
    Inherits CancelEventArgs

    Protected Friend mintOldInterval As Integer = 60
    Protected Friend mintNewInterval As Integer = 60

    Public Property NewInterval() As Integer
        Get
            Return mintNewInterval
        End Get
        Set(ByVal value As Integer)
            mintNewInterval = value
        End Set
    End Property

    Public Property OldInterval() As Integer
        Get
            Return mintOldInterval
        End Get
        Set(ByVal value As Integer)
            mintOldInterval = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        Cancel = False
    End Sub

    Public Sub New(ByVal OldValue As Integer, ByVal NewValue As Integer)
        Me.New()
        mintOldInterval = OldValue
        mintNewInterval = NewValue
    End Sub
End Class
