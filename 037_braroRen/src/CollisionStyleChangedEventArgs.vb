' Carries the old and requested CollisionStyle to BeforeStyleChanged handlers. Because it inherits
' CancelEventArgs, a handler can set Cancel to make the sphere classes' Style setters drop the
' change. If the change goes ahead, those setters store NewValue, so a handler may also substitute
' a different style.
Imports System.ComponentModel

Public Class CollisionStyleChangedEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Protected Friend msngOldValue As CollisionStyle
    Protected Friend msngNewValue As CollisionStyle

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor, so Cancel starts False and only a handler can set
    ''' it.
    ''' </summary>
    Public Sub New(ByVal OldValue As CollisionStyle, ByVal NewValue As CollisionStyle)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As CollisionStyle, ByVal NewValue As CollisionStyle)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

#End Region

#Region "Public Properties"

    Property OldValue() As CollisionStyle
        Get
            Return msngOldValue
        End Get
        Set(ByVal value As CollisionStyle)
            msngOldValue = value
        End Set
    End Property

    Property NewValue() As CollisionStyle
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As CollisionStyle)
            msngNewValue = Value
        End Set
    End Property

#End Region

End Class
