''' <summary>
''' Pairs an IEntry with up to three Single coordinates. The one- and two-coordinate constructors
''' chain to the four-argument one, so any Y or Z left out becomes zero.
''' </summary>
<CLSCompliant(True)> _
Public Structure QueueEntry

    Public Entry As IEntry
    Public X As Single
    Public Y As Single
    Public Z As Single

#Region " Constructors "

    Public Sub New(ByVal Entry As IEntry, ByVal X As Single)
        Me.New(Entry, X, 0, 0)
    End Sub

    Public Sub New(ByVal Entry As IEntry, ByVal X As Single, ByVal Y As Single)
        Me.New(Entry, X, Y, 0)
    End Sub

    Public Sub New(ByVal Entry As IEntry, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.Entry = Entry
        Me.X = X
        Me.Y = Y
        Me.Z = Z
    End Sub

#End Region

End Structure
