' Cancellable event arguments that describe changing the string at an index from an old value to a
' new one. All three properties are writable. The indexer setter of CamerasCollection reads only
' NewValue back after BeforeChange, so changes a handler makes to OldValue or Index have no effect
' there.
Imports System.ComponentModel
''' <summary>
''' Marks the type CLS compliant, so the compiler warns if a public member exposes a non-CLS type.
''' </summary>
<CLSCompliant(True)> _
Public Class IndexStringChangeEventArgs
    Inherits CancelEventArgs

    Protected Friend msngOldValue As String
    Protected Friend msngNewValue As String
    Protected Friend mintIndex As Integer

    Public Property OldValue() As String
        Get
            Return msngOldValue
        End Get
        Set(ByVal value As String)
            msngOldValue = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return mintIndex
        End Get
        Set(ByVal value As Integer)
            mintIndex = value
        End Set
    End Property

    Public Property NewValue() As String
        Get
            Return msngNewValue
        End Get
        Set(ByVal value As String)
            msngNewValue = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.new(Cancel)
    End Sub


    ''' <summary>
    ''' Overloads without an index leave Index at 0, which is indistinguishable from the first
    ''' position.
    ''' </summary>
    Public Sub New(ByVal OldValue As String, ByVal NewValue As String)
        Me.new
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub


    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
        Me.new(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    ''' <summary>
    ''' Sets only Cancel and Index; both strings stay Nothing.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal Index As Integer)
        MyBase.new(Cancel)
        mintIndex = Index
    End Sub

    Public Sub New(ByVal OldValue As String, ByVal NewValue As String, ByVal Index As Integer)
        Me.new
        Me.OldValue = OldValue
        Me.NewValue = NewValue
        mintIndex = Index
    End Sub

    ''' <summary>
    ''' Chains to the Cancel constructor before filling in the strings and index, so all four values
    ''' are set.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String, ByVal Index As Integer)
        Me.new(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
        mintIndex = Index
    End Sub
End Class
