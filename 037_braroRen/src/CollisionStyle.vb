''' <summary>
''' How a collision shape treats a body that moves against it.
''' </summary>
Public Enum CollisionStyle
    ''' <summary>Takes no part in collisions.</summary>
    None
    ''' <summary>A moving body may not enter it.</summary>
    KeepOutside
    ''' <summary>A moving body inside it may not leave it.</summary>
    KeepInside
    ''' <summary>Its faces may not be crossed from either side.</summary>
    Solid
    ''' <summary>A moving body; others may not enter it.</summary>
    Dynamic
End Enum
