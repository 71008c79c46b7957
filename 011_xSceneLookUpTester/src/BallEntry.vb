''' <summary>
''' A ball in the strip example: an organizer entry that also knows its radius.
''' </summary>
Public Class BallEntry
    Inherits xSceneLookUp.Entry

    Private msngRadius As Single

    Public Property Radius() As Single
        Get
            Return msngRadius
        End Get
        Set(ByVal value As Single)
            msngRadius = value
        End Set
    End Property

    Public Sub New(ByVal Radius As Single, ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
        MyBase.New(X, Y, Z, MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        msngRadius = Radius
    End Sub

End Class
