' Holds Direct3D surfaces in one module-wide dictionary keyed by name, so other code can register,
' create, look up, rename and release them by string. CreateRenderTargetSurface looks up the
' current device in mobjDevices through Graphics.mstrCurrentDevice and stores the new surface
' under the given name; the other members touch only the dictionary. Names stay unique: adding
' under a taken name, or renaming onto one, returns False rather than replacing the entry.
Imports System
Imports System.Collections.Generic
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTools.General


'''<group>Surfaces</group>
'''<summary>Collection of functions and members for use with surfaces.</summary>
Public Module Surfaces
#Region " Variables "
    ' Vars
    Friend mobjSurfaces As New Dictionary(Of String, Surface)
#End Region

    ''' <summary>
    ''' The surface object is moved, not copied: it is removed under the old key and added under the
    ''' new one. Renaming a name to itself fails, because the check on Value finds the existing key.
    ''' </summary>
    Public Function ChangeSurfaceName(ByRef Name As String, ByVal Value As String) As Boolean
        Dim ObjTemp As Surface
        If mobjSurfaces.ContainsKey(Name) = False Then Return False
        If mobjSurfaces.ContainsKey(Value) = True Then Return False
        ObjTemp = mobjSurfaces.Item(Name)
        mobjSurfaces.Remove(Name)
        mobjSurfaces.Add(Value, ObjTemp)
        Return True
    End Function
    ''' <summary>
    ''' With no surfaces, ReDim gives bounds 0 To -1, which is a zero-length array, and the call
    ''' still returns True.
    ''' </summary>
    Public Function GetSurfaceNames(ByRef Names() As String) As Boolean
        Names = Nothing
        ReDim Names(0 To mobjSurfaces.Count - 1)
        mobjSurfaces.Keys.CopyTo(Names, 0)
        Return True
    End Function
    Public Function GetNumberOfSurfaces() As Integer
        Return mobjSurfaces.Count
    End Function
    ''' <summary>
    ''' With CallDispose False the surfaces are only forgotten, and whoever still holds references
    ''' must dispose them.
    ''' </summary>
    Public Sub RemoveAllSurfaces(Optional ByVal CallDispose As Boolean = True)
        If CallDispose = True Then
            For Each m_Temporary As Surface In mobjSurfaces.Values
                m_Temporary.Dispose()
            Next
        End If
        mobjSurfaces.Clear()
    End Sub
    ''' <summary>
    ''' Only drops the dictionary entry; unlike RemoveAllSurfaces it never calls Dispose, so the
    ''' caller still owns the surface.
    ''' </summary>
    Public Function RemoveSurface(ByVal Name As String) As Boolean
        If mobjSurfaces.ContainsKey(Name) = False Then Return False
        mobjSurfaces.Remove(Name)
        Return True
    End Function
    ''' <summary>
    ''' A Nothing name is rejected up front because Dictionary keys cannot be null.
    ''' </summary>
    Public Function AddSurface(ByVal Name As String, ByVal Value As Surface) As Boolean
        If Name Is Nothing Then Return False
        If mobjSurfaces.ContainsKey(Name) = True Then Return False
        mobjSurfaces.Add(Name, Value)
        Return True
    End Function
    ''' <summary>
    ''' A missing device is reported through SpecifyError. An uninitialised device or a taken name
    ''' returns False without any report.
    ''' </summary>
    Public Function CreateRenderTargetSurface(ByVal Name As String, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal Fmt As Direct3D.Format = 0, Optional ByVal MS As MultiSampleType = 0, Optional ByVal mCount As Integer = 0, Optional ByVal Lockable As Boolean = False) As Boolean
        If mobjDevices.ContainsKey(Graphics.mstrCurrentDevice) = False Then
            General.SpecifyError("DXTools.Surfaces.CreateRenderTargetSurface", "A device with that name has not been initilized yet!")
            Return False
        End If
        With mobjDevices.Item(Graphics.mstrCurrentDevice)
            If .mblnHasBeenInit = False Then Return False
            If mobjSurfaces.ContainsKey(Name) = True Then Return False
            Dim m_Temp As Surface
            Try
                ' A Fmt of 0 means "not given", so the device's back-buffer format is used, which
                ' makes the surface match the screen.
                If Fmt = 0 Then Fmt = .Device.PresentationParameters.BackBufferFormat
                m_Temp = .Device.CreateRenderTarget(Width, Height, Fmt, MS, mCount, Lockable)
            Catch ex As Exception
                General.SpecifyError(ex.Source, ex.Message)
                Return False
            End Try
            ' The entry is added only after creation succeeds, so a failed CreateRenderTarget
            ' leaves the dictionary unchanged.
            mobjSurfaces.Add(Name, m_Temp)
            Return True
        End With
    End Function
    Public Function SurfaceExists(ByVal Name As String) As Boolean
        Return mobjSurfaces.ContainsKey(Name)
    End Function
    ''' <summary>
    ''' Value is left untouched when the name is unknown.
    ''' </summary>
    Public Function GetSurface(ByVal Name As String, ByRef Value As Surface) As Boolean
        If mobjSurfaces.ContainsKey(Name) = False Then Return False
        Value = mobjSurfaces.Item(Name)
        Return True
    End Function
    ''' <summary>
    ''' Returns Nothing for an unknown name, so callers cannot tell that apart from a stored
    ''' Nothing.
    ''' </summary>
    Public Function ReturnSurface(ByVal Name As String) As Surface
        If mobjSurfaces.ContainsKey(Name) = False Then Return Nothing
        Return mobjSurfaces.Item(Name)
    End Function
End Module
