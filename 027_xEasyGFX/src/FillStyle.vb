''' <summary>
''' Defines three named fill modes: Points, Wireframe and Solid.
''' </summary>
Public Enum FillStyle
    Points
    Wireframe
    Solid
End Enum
