' Wraps the IOrganizer from before a change and the one after it in a CancelEventArgs, so a
' handler can inspect both and set Cancel to stop the change. Each constructor first runs a base
' constructor, which fixes Cancel, then stores the pair through the properties without checks, so
' Nothing is kept as given.
#Region "Imports"

Imports System
Imports System.ComponentModel


#End Region

<CLSCompliant(True)> _
Public Class OrganizerChangeEventArgs : Inherits CancelEventArgs


#Region "Properties"

#Region "Properties: Implementation"

    Protected Friend msngOldValue As IOrganizer
    Protected Friend msngNewValue As IOrganizer

#End Region


    Public Property OldValue() As IOrganizer
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As IOrganizer)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As IOrganizer
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As IOrganizer)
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


    ''' <summary>
    ''' Cancel starts False here, the default of the parameterless CancelEventArgs constructor.
    ''' </summary>
    Public Sub New(ByVal OldValue As IOrganizer, ByVal NewValue As IOrganizer)
        Me.New()

        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub


    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As IOrganizer, ByVal NewValue As IOrganizer)
        Me.New(Cancel)

        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

#End Region

End Class
