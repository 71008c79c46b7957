' Holds two integer indexes together with the Cancel flag inherited from CancelEventArgs, so a
' handler that receives it can read both positions and set Cancel.
Imports System.ComponentModel

Public Class KeySwapChangedEventArgs
    Inherits CancelEventArgs
    ''' <summary>
    ''' Protected Friend lets code in this assembly or in derived classes set the indexes directly,
    ''' without the property setters.
    ''' </summary>
    Protected Friend mintIndex1 As Integer
    Protected Friend mintIndex2 As Integer
    Public Property Index1() As Integer
        Get
            Return mintIndex1
        End Get
        Set(ByVal value As Integer)
            mintIndex1 = value
        End Set
    End Property 'Index1
    Public Property Index2() As Integer
        Get
            Return mintIndex2
        End Get
        Set(ByVal value As Integer)
            mintIndex2 = value
        End Set
    End Property 'Index2
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub
    ''' <summary>
    ''' Chains to the parameterless constructor, so Cancel starts False.
    ''' </summary>
    Public Sub New(ByVal Index1 As Integer, ByVal Index2 As Integer)
        Me.New()
        mintIndex1 = Index1
        mintIndex2 = Index2
    End Sub
    Public Sub New(ByVal Cancel As Boolean, ByVal Index1 As Integer, ByVal Index2 As Integer)
        Me.New(Cancel)
        mintIndex1 = Index1
        mintIndex2 = Index2
    End Sub
End Class
