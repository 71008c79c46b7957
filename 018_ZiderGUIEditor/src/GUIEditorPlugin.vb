''' <summary>
''' Plugin that, on connecting, rejects a missing engine, opens the editor form and makes the form's
''' picture area the engine's control, adding an idle render task only if the engine has none yet.
''' The inherited engine field is used only after the base OnConnect runs. Disposal closes any open
''' form, and disconnecting stops the engine.
''' </summary>
Public Class GUIEditorPlugin
    Inherits MelleNor.BasePlugin

    Protected Friend mobjForm As GUIEditorForm

    Public Overrides Sub OnConnect(ByVal Engine As MelleNor.ZiderGameEngine)
        If Engine Is Nothing Then
            Throw New ArgumentNullException("Engine")
        End If
        MyBase.OnConnect( Engine )
        mobjForm = New GUIEditorForm( Engine )
        mobjForm.Show
        mobjEngine.Control = mobjForm.pbArea

        If mobjEngine.Components.GetComponent(GetType(MelleNor.IdleTask)) Is Nothing Then
            mobjEngine.Components.Add(New MelleNor.IdleTask(Engine, MelleNor.IdleTask.IdleFunction.onRender), True)
        End If
    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If mobjForm IsNot Nothing Then
            mobjForm.Close
        End If
        mobjForm = Nothing
    End Sub
    Public Overrides Sub OnDisconnect()
        MyBase.OnDisconnect()
        mobjEngine.StopRunning
    End Sub
End Class
