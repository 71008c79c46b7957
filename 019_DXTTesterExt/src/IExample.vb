''' <summary>
''' Each example exposes a Run entry point and its name, description and image.
''' </summary>
Public Interface IExample
 Sub Run()
 Function GetDescription() As String
 Function GetName() As String

 Function GetImage() As Drawing.Image
End Interface
