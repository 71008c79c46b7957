Option Explicit On
Option Strict On
Option Infer Off

''''''''
' Interface for an object that renders a graphic (eg: global renderer)
' and provides the Render method
Public Interface IRenderer
    ''' <summary>
    ''' Matches the EventHandler signature, so Render can be attached directly to an event.
    ''' </summary>
    Sub Render(ByVal sender As Object, ByVal e As EventArgs)
End Interface
