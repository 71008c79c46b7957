' Attribute that carries one Boolean flag. The constructor always overwrites the field's default
' of True.
Option Strict On

Public Class VisibleToUsers
    Inherits Attribute

    Private mblnVisible As Boolean = True
    Public ReadOnly Property Visible() As Boolean
        Get
            Return mblnVisible
        End Get
    End Property

    Public Sub New(ByVal Visible As Boolean)
        MyBase.New()
        mblnVisible = Visible
    End Sub

End Class
