' Cancellable event arguments carrying a single writable Layer. Constructors set an initial Cancel
' flag, the layer, or both, with Cancel defaulting to False and Value to Nothing.
Imports System.ComponentModel

Public Class LayerEventArgs
    Inherits CancelEventArgs

    Protected Friend msngValue As Layer


    Public Property Value() As Layer
        Get
            Return msngValue
        End Get
        Set(ByVal value As Layer)
            msngValue = value
        End Set
    End Property


    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.new(Cancel)

    End Sub

    Public Sub New(ByVal NewValue As Layer)
        Me.new
        Value = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Layer)
        Me.new(Cancel)
        Value = NewValue
    End Sub


End Class
