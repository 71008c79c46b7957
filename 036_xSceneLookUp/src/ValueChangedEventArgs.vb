' Reports a change from one QueueEntry to another as a CancelEventArgs, so a handler sees OldValue
' and NewValue and can set Cancel to reject it. Each constructor sets Cancel through a base
' constructor before it assigns the two entries.
#Region "Imports"

Imports System
Imports System.ComponentModel


#End Region

Public Class ValueChangedEventArgs : Inherits CancelEventArgs


#Region "Properties"

#Region "Properties: Implementation"

    ''' <summary>
    ''' Protected Friend fields let subclasses and code in this assembly write the entries directly,
    ''' and Nothing is accepted for either.
    ''' </summary>
    Protected Friend msngOldValue As QueueEntry
    Protected Friend msngNewValue As QueueEntry

#End Region


    Public Property OldValue() As QueueEntry
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As QueueEntry)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As QueueEntry
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As QueueEntry)
            msngNewValue = Value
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


    Public Sub New(ByVal OldValue As QueueEntry, ByVal NewValue As QueueEntry)
        Me.New()

        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub


    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As QueueEntry, ByVal NewValue As QueueEntry)
        Me.New(Cancel)

        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

#End Region

End Class
