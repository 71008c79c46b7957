' Physics object subclass that holds a mesh name string and implements the disposable pattern. The
' public Dispose runs the private overload once and then suppresses finalization.
Imports IxdaTra
Imports xSceneLookUp
Imports xSceneLookUp.Octree
Imports IxdaTra.Rendering
Imports IxdaTra.Utility
Imports xSceneLookUp.Octree.Trees
Imports IxdaTra.Interfaces.Video
Imports clsCbxTimer
Imports xSceneLookUp.Sweep_and_Prune

Public Class Brush
    Inherits xSomatic.PhisicsObject
    Implements IDisposable


    Protected Friend mobjMesh As String

    ''' <summary>
    ''' Standard IDisposible Code
    ''' </summary>
    ''' <remarks></remarks>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Standard IDisposible Code
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposed = False Then
            If disposing = True Then

            End If

        End If
        ' Set outside both checks, so any later call finds it True and skips the body.
        disposed = True
    End Sub
    Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose
        ' True marks disposal requested from code rather than from a finalizer.
        Dispose(True)
        ' Finalization is suppressed because disposal has already run here.
        GC.SuppressFinalize(Me)
    End Sub
End Class
