' Holds a single xSceneLookUp in a CancelEventArgs, where a handler reads Value and may set Cancel
' to turn the related action down.
#Region "Imports"

Imports System
Imports System.ComponentModel


#End Region

<CLSCompliant(True)> _
Public Class SceneLookUpEventArgs : Inherits CancelEventArgs


#Region "Properties"

#Region "Properties: Implementation"

    Protected Friend msngValue As xSceneLookUp

#End Region


    Public Property Value() As xSceneLookUp
        Get
            Return msngValue
        End Get
        Set(ByVal Value As xSceneLookUp)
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


    ''' <summary>
    ''' Cancel stays at the base default of False, and NewValue is stored as given, Nothing
    ''' included.
    ''' </summary>
    Public Sub New(ByVal NewValue As xSceneLookUp)
        Me.New()

        Value = NewValue
    End Sub


    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As xSceneLookUp)
        Me.New(Cancel)

        Value = NewValue
    End Sub

#End Region

End Class
