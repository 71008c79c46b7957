''' <summary>An example xCoreEngine.</summary>
Public Class BaseEngine
	Inherits xCoreEngine.xCoreEngine

       ''' <summary>
       ''' Name-keyed registry of the engine's components, used by BaseInput and Example1 to find
       ''' the renderer.
       ''' </summary>
       Protected Friend mobjVaribles As VaribleList(Of String)

       ''' <summary>
       ''' BaseInput and Example1 fetch the renderer under vRENDERER, so renaming a key here breaks
       ''' those lookups.
       ''' </summary>
       Public Const vRENDERER As String = "Renderer"
       Public Const vINPUT As String = "Input"
       Public Const vIDLE As String = "Idle"

       Public ReadOnly Property Varibles() As VaribleList(Of String)
           Get
               Return mobjVaribles
           End Get
       End Property

       Public Overrides Sub Dispose()
           If Disposed Then Return 'the base class can only be dispose once!

           MyBase.Dispose()

           If Not mobjVaribles Is Nothing Then mobjVaribles.Dispose()
           mobjVaribles = Nothing
       End Sub

       Public Sub New()


           ' The registry must exist before any component is registered under its key below.
           mobjVaribles = New VaribleList(Of String)()

           'Add the base engine game componets.
           Dim mobjRenderer As New BaseRenderer()
           Components.Add(mobjRenderer, True)
           mobjVaribles.Add(vRENDERER, mobjRenderer)

           Dim mobjInput As New BaseInput()
           Components.Add(mobjInput, True)
           mobjVaribles.Add(vINPUT, mobjInput)

           Dim mobjIdle As New Idle()
           Components.Add(mobjIdle, True)
           mobjVaribles.Add(vIDLE, mobjIdle)

           'To ensure that all componets have completed thier inital load..
           Components.Swap(mobjInput, mobjRenderer) 'Because BaseRenderer does not like being second.
       End Sub
   End Class
