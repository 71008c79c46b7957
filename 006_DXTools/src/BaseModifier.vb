''' <summary>
''' Abstract byte-array modifier: subclasses supply Modify, and Enabled starts True.
''' ModifierStack.Modify reads Enabled late-bound and skips the modifier when it is False.
''' </summary>
Public MustInherit Class BaseModifier
    Implements IModifier(Of Byte())

    Private mblnEnabled As Boolean = True

    Public Property Enabled As Boolean
        Get
            Return mblnEnabled
        End Get
        Set(ByVal value As Boolean)
            mblnEnabled = value
        End Set
    End Property

    Public MustOverride Function Modify(Basedata() As Byte) As Byte() Implements IModifier(Of Byte()).Modify

End Class
