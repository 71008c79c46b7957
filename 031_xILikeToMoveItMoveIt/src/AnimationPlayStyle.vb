''' <summary>
''' Chooses between repeating an animation cycle (Loop) and playing it once.
''' </summary>
Public Enum AnimationPlayStyle
    [Loop] = 0
    PlayOnce = 1
End Enum
