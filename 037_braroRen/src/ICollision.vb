''' <summary>
''' A collision shape with a style. The Before event may cancel the change or replace NewValue.
''' </summary>
Public Interface ICollision
    Event BeforeStyleChanged(ByVal sender As Object, ByVal e As CollisionStyleChangedEventArgs)
    Event AfterStyleChanged(ByVal sender As Object, ByVal e As CollisionStyleEventArgs)
    Property Style() As CollisionStyle
End Interface
