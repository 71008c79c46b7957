''' <summary>An example xCoreEngine.</summary>
Public Class Example1
    Implements DXTTesterExt.IExample

    Protected Friend mobjCore As BaseEngine

    Public Sub Run() Implements DXTTesterExt.IExample.Run
        ' DoInit builds the engine and titles its window; Run hands control to the engine's loop,
        ' and cleanup follows only once Run returns.
        DoInit()

        mobjCore.Run()

        DoCleanUp()
    End Sub

    Protected Sub DoCleanUp()
        ' Disposing the engine also disposes its Varibles list.
        mobjCore.Dispose()
        mobjCore = Nothing
    End Sub

    Protected Sub DoInit()
        mobjCore = New BaseEngine()

        Dim mobjBaseRenderer As BaseRenderer = Nothing
        ' Relies on BaseEngine's constructor having registered the renderer under vRENDERER;
        ' otherwise mobjBaseRenderer stays Nothing.
        mobjCore.Varibles.GetValue(BaseEngine.vRENDERER, mobjBaseRenderer)
        mobjBaseRenderer.GetControl.Text = "xCoreEngine Example 1"
    End Sub

    Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
        Return "Demonstrates basic use xCoreEngine."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
        Return Nothing
    End Function

    Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
        Return "xCoreEngine Example 1"
    End Function
End Class
