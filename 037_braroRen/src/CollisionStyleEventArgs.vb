' Carries the already stored CollisionStyle to AfterStyleChanged handlers; the sphere classes
' build it only after the new style has been committed.
Imports System.ComponentModel

''' <summary>
''' Cancel is inherited from CancelEventArgs, but the setters that raise the after-event do not read
''' it back, so setting it does not undo the change.
''' </summary>
Public Class CollisionStyleEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Protected Friend msngValue As CollisionStyle

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal NewValue As CollisionStyle)
        Me.New()
        Value = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As CollisionStyle)
        Me.New(Cancel)
        Value = NewValue
    End Sub

#End Region

#Region "Public Properties"

    Property Value() As CollisionStyle
        Get
            Return msngValue
        End Get
        Set(ByVal value As CollisionStyle)
            msngValue = value
        End Set
    End Property

#End Region

End Class
