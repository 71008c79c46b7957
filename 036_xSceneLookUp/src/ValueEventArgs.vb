' Carries one QueueEntry inside a CancelEventArgs, so a handler can read Value and set Cancel to
' refuse the action.
#Region "Imports"

Imports System
Imports System.ComponentModel


#End Region

Public Class ValueEventArgs : Inherits CancelEventArgs


#Region "Properties"

#Region "Properties: Implementation"

    Protected Friend msngValue As QueueEntry

#End Region


    Public Property Value() As QueueEntry
        Get
            Return msngValue
        End Get
        Set(ByVal Value As QueueEntry)
            msngValue = Value
        End Set
    End Property

#End Region


#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub New(ByVal Cancel As Boolean)
        MyBase.new(Cancel)
    End Sub


    Public Sub New(ByVal NewValue As QueueEntry)
        Me.New()

        Value = NewValue
    End Sub


    ''' <summary>
    ''' The chained call must come first, so Cancel is set before Value, which takes the entry
    ''' unchecked.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As QueueEntry)
        Me.New(Cancel)

        Value = NewValue
    End Sub

#End Region

End Class
