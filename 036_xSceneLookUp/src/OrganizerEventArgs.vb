' Carries one IOrganizer in a CancelEventArgs, so a handler can read it and set Cancel to refuse
' the action it belongs to.
#Region "Imports"

Imports System
Imports System.ComponentModel


#End Region

<CLSCompliant(True)> _
Public Class OrganizerEventArgs : Inherits CancelEventArgs


#Region "Properties"

#Region "Properties: Implementation"

    ''' <summary>
    ''' Protected Friend lets subclasses and code in this assembly set the value without the
    ''' property, and no null check is made.
    ''' </summary>
    Protected Friend msngValue As IOrganizer

#End Region


    Public Property Value() As IOrganizer
        Get
            Return msngValue
        End Get
        Set(ByVal Value As IOrganizer)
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


    Public Sub New(ByVal NewValue As IOrganizer)
        Me.New()

        Value = NewValue
    End Sub


    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As IOrganizer)
        Me.New(Cancel)

        Value = NewValue
    End Sub

#End Region

End Class
