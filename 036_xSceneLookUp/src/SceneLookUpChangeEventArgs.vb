' Pairs the xSceneLookUp from before a change with the one after it inside a CancelEventArgs, so
' handlers can compare them and set Cancel to block the change. The Cancel overloads pass the flag
' to the base, the others leave it False, and then both values are assigned through the
' properties.
#Region "Imports"

Imports System
Imports System.ComponentModel


#End Region

<CLSCompliant(True)> _
Public Class SceneLookUpChangeEventArgs : Inherits CancelEventArgs


#Region "Properties"

#Region "Properties: Implementation"

    Protected Friend msngOldValue As xSceneLookUp
    Protected Friend msngNewValue As xSceneLookUp

#End Region


    Public Property OldValue() As xSceneLookUp
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As xSceneLookUp)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As xSceneLookUp
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As xSceneLookUp)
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


    Public Sub New(ByVal OldValue As xSceneLookUp, ByVal NewValue As xSceneLookUp)
        Me.New()

        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub


    ''' <summary>
    ''' Me.New(Cancel) must open the constructor, so the flag is set before either value.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As xSceneLookUp, ByVal NewValue As xSceneLookUp)
        Me.New(Cancel)

        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

#End Region

End Class
