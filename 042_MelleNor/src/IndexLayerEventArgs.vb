' Cancellable event arguments carrying a Layer and an integer index, both writable so handlers can
' change them. The constructor overloads combine an initial Cancel flag, a layer and an index.
' Anything not given keeps its default: Cancel False, Value Nothing and Index 0.
Imports System.ComponentModel

Public Class IndexLayerEventArgs
    Inherits CancelEventArgs

    Protected Friend msngValue As Layer
    Protected Friend mintIndex As Integer

    Public Property Value() As Layer
        Get
            Return msngValue
        End Get
        Set(ByVal value As Layer)
            msngValue = value
        End Set
    End Property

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

    ''' <summary>
    ''' Calls the base constructor directly and leaves Value as Nothing.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal Index As Integer)
        MyBase.new(Cancel)
        mintIndex = Index
    End Sub

    ''' <summary>
    ''' Leaves Cancel False, since the parameterless constructor is chained.
    ''' </summary>
    Public Sub New(ByVal NewValue As Layer, ByVal Index As Integer)
        Me.new
        Value = NewValue
        mintIndex = Index
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Layer, ByVal Index As Integer)
        Me.new(Cancel)
        Value = NewValue
        mintIndex = Index
    End Sub
End Class
