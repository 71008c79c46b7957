''' <summary>
''' Provides a camera.
''' </summary>
Public Class Camera

End Class
