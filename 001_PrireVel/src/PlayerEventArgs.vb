' Carries a Player through an event that handlers may cancel, with the Cancel flag inherited from
' CancelEventArgs. Value reads and writes the stored player with no checks, so it may be Nothing.
Option Explicit On
Option Strict On

Imports System.ComponentModel

<CLSCompliant(True)> Public Class PlayerEventArgs
    Inherits CancelEventArgs

#Region "Variables"
    Protected Friend mobjPlayer As Player
#End Region

#Region "Properties"

    Public Property Value() As Player
        Get
            Return mobjPlayer
        End Get
        Set(ByVal Value As Player)
            mobjPlayer = Value
        End Set
    End Property

#End Region

#Region "Constructor Methods"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal NewValue As Player)
        Me.New()

        Me.Value = NewValue
    End Sub

    ''' <summary>
    ''' Chains to the Cancel constructor, so the base sets the flag before the player is stored.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Player)
        Me.New(Cancel)

        Me.Value = NewValue
    End Sub

#End Region

End Class
