' Cancellable event arguments holding the current and proposed IRender. The properties named
' NewInterval and OldInterval get and set the new and old renderer fields. DoChangeRenderer
' returns only Cancel, so a replacement renderer set by a handler is not passed back through it.
Imports System.ComponentModel

Public Class RendererEventArgs
    Inherits CancelEventArgs

    Protected Friend mobjOldRenderer, mobjNewRenderer As IRender

    Public Property NewInterval() As IRender
        Get
            Return mobjNewRenderer
        End Get
        Set(ByVal value As IRender)
            mobjNewRenderer = value
        End Set
    End Property

    Public Property OldInterval() As IRender
        Get
            Return mobjOldRenderer
        End Get
        Set(ByVal value As IRender)
            mobjOldRenderer = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        mobjOldRenderer = Nothing
        mobjNewRenderer = Nothing
        Cancel = False
    End Sub

    Public Sub New(ByVal OldValue As IRender, ByVal NewValue As IRender)
        Me.New()
        mobjOldRenderer = OldValue
        mobjNewRenderer = NewValue
    End Sub
End Class
