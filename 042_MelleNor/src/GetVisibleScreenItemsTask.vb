' Engine task that rebuilds the renderer's item list on each run. It clears the list, then appends
' the entries that each layer's organizer returns for GetEntries(0, 0, 0).
Imports IxdaTra.Utility
Imports System.Collections.Generic
Imports xSceneLookUp.Octree
Imports xSceneLookUp
Imports IxdaTra.Rendering

Public Class GetVisibleScreenItemsTask
    Inherits BaseEngineTask
    Private mobjEngine As ZiderGameEngine

    Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
        mobjEngine.Renderer.RenderItems.Clear()
        Dim objListItems(999) As IEntry
        For Each l As Layer In mobjEngine.Layers
            Dim lst As List(Of IEntry) = l.Organizer.GetEntries(0, 0, 0)
            ' The buffer starts at 1000 slots and grows only for a larger layer; Take copies just
            ' this layer's count, because slots past it may still hold a previous layer's entries.
            If objListItems.Length < lst.Count Then ReDim objListItems(lst.Count - 1)
            lst.CopyTo(0, objListItems, 0, lst.Count)
            mobjEngine.Renderer.RenderItems.AddRange(objListItems.Take(lst.Count))
        Next
    End Sub
    Public Sub New(ByVal Engine As ZiderGameEngine)
        mobjEngine = Engine
    End Sub
End Class
