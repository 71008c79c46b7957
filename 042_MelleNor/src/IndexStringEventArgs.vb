' Cancellable event arguments pairing a string with an index, used by CamerasCollection for insert
' and remove events. After the Before event, Insert reads both properties back and Remove reads
' only Value. RemoveAt removes at its original index whatever a handler changes.
Imports System.ComponentModel

Public Class IndexStringEventArgs
    Inherits CancelEventArgs

    Protected Friend mstrValue As String
    Protected Friend mintIndex As Integer

    Public Property Value() As String
        Get
            Return mstrValue
        End Get
        Set(ByVal value As String)
            mstrValue = value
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

    Public Sub New(ByVal NewValue As String)
        Me.new
        Value = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As String)
        Me.new(Cancel)
        Value = NewValue
    End Sub

    ''' <summary>
    ''' Sets only Cancel and Index; Value stays Nothing.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal Index As Integer)
        MyBase.new(Cancel)
        mintIndex = Index
    End Sub

    ''' <summary>
    ''' Leaves Cancel False through the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal NewValue As String, ByVal Index As Integer)
        Me.new
        Value = NewValue
        mintIndex = Index
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As String, ByVal Index As Integer)
        Me.new(Cancel)
        Value = NewValue
        mintIndex = Index
    End Sub
End Class
