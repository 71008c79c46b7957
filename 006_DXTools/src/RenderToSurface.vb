' Defines a Sprite3D record and a name-keyed registry of Direct3D RenderToSurface helpers.
' Creation builds each helper from the current graphics device's back buffer format. The other
' routines only add, rename, look up, count or remove entries. Only RemoveAllRenderToSurface
' disposes what it drops.
Imports Microsoft.DirectX.Direct3D


''' <summary>
''' Plain data holder for a sprite placed in 3D, naming its texture by string.
''' </summary>
Public Structure Sprite3D
    Public Position As Microsoft.DirectX.Vector3
    Public Center As Microsoft.DirectX.Vector3
    Public Rectangle As System.Drawing.Rectangle
    Public Visible As Boolean
    Public Color As System.Drawing.Color
    Public Texture As String

    ''' <summary>
    ''' Only Position and Visible are set. The default parameterless form leaves Visible False, so
    ''' use this constructor for sprites that should show.
    ''' </summary>
    Public Sub New(ByVal Position As Microsoft.DirectX.Vector3)
        Me.Position = Position
        Me.Visible = True

    End Sub

End Structure

Public Module RenderToSurfaces


    Friend mobjRTS As New Dictionary(Of String, RenderToSurface)

    ''' <summary>
    ''' Name is ByRef but never reassigned here; the same object moves to the new key.
    ''' </summary>
    Public Function ChangeRenderToSurfaceName(ByRef Name As String, ByVal Value As String) As Boolean


        If mobjRTS.ContainsKey(Name) = False Then Return False
        If mobjRTS.ContainsKey(Value) = True Then Return False

        Dim tmpRenderToSurface As RenderToSurface = mobjRTS.Item(Name)
        mobjRTS.Remove(Name)
        mobjRTS.Add(Value, tmpRenderToSurface)

        Return True

    End Function

    Public Function GetRenderToSurfaceNames(ByRef Names() As String) As Boolean

        Names = Nothing
        ReDim Names(0 To (mobjRTS.Count - 1))
        mobjRTS.Keys.CopyTo(Names, 0)

        Return True

    End Function


    Public Function GetNumberOfRenderToSurfaces() As Integer

        Return mobjRTS.Count

    End Function

    ''' <summary>
    ''' Entries already disposed are skipped, so none is disposed twice; the table is cleared even
    ''' when CallDispose is False.
    ''' </summary>
    Public Sub RemoveAllRenderToSurface(Optional ByVal CallDispose As Boolean = True)

        If CallDispose = True Then
            For Each tmpRTS As RenderToSurface In mobjRTS.Values
                If tmpRTS.Disposed = False Then
                    tmpRTS.Dispose()
                End If
            Next
        End If

        mobjRTS.Clear()

    End Sub

    ''' <summary>
    ''' Removal does not dispose the helper; the caller owns it afterwards.
    ''' </summary>
    Public Function RemoveRenderToSurface(ByVal Name As String) As Boolean

        If mobjRTS.ContainsKey(Name) = False Then Return False
        mobjRTS.Remove(Name)
        Return True

    End Function

    Public Function AddRenderToSurface(ByVal Name As String, ByVal Value As RenderToSurface) As Boolean

        If mobjRTS.ContainsKey(Name) = True Then Return False
        mobjRTS.Add(Name, Value)
        Return True

    End Function

    ''' <summary>
    ''' Needs an initialised current device, and the surface takes that device's back buffer format.
    ''' A duplicate name is only checked after the device checks and fails without calling
    ''' SpecifyError.
    ''' </summary>
    Public Function CreateRenderToSurface(ByVal Name As String, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal DepthStencil As Boolean = False, Optional ByVal DepthFormat As DepthFormat = DepthFormat.D16) As Boolean

        Dim tmpRenderToSurface As RenderToSurface
        Dim tmpDevice As GraphicsDevice

        If mobjDevices.ContainsKey(mstrCurrentDevice) = False Then
            SpecifyError("DXTools.RenderToSurfaces.CreateRenderToSurface", "A device with that name has not been initilized yet!")
            Return False
        End If


        tmpDevice = mobjDevices.Item(mstrCurrentDevice)

        If tmpDevice.mblnHasBeenInit = False Then
            Return False
        End If

        If mobjRTS.ContainsKey(Name) = True Then Return False

        tmpRenderToSurface = New RenderToSurface(tmpDevice.mobjDevice, Width, Height, tmpDevice.mobjDevice.PresentationParameters.BackBufferFormat, DepthStencil, DepthFormat)
        mobjRTS.Add(Name, tmpRenderToSurface)

        Return True


    End Function

    Public Function RenderToSurfaceExists(ByVal Name As String) As Boolean

        Return mobjRTS.ContainsKey(Name)

    End Function

    Public Function GetRenderToSurface(ByVal Name As String, ByRef Value As RenderToSurface) As Boolean

        If mobjRTS.ContainsKey(Name) = False Then Return False
        Value = mobjRTS.Item(Name)
        Return True

    End Function

    Public Function ReturnRenderToSurface(ByVal Name As String) As RenderToSurface

        If mobjRTS.ContainsKey(Name) = False Then Return Nothing
        Return mobjRTS.Item(Name)

    End Function


End Module
