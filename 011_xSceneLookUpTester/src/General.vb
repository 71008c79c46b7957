''' <summary>
''' Declares the selection modes the tester cycles through when querying the organizer.
''' </summary>
Public Module General

    Public Enum AquireType
        All = 0
        Point = 1
        Line = 2
        Box = 3
    End Enum

End Module
