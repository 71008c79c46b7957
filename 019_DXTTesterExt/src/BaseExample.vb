' Gives example programs a shared base. DoInit builds a fixed dialog form, or a borderless
' full-screen one, starts graphics on it and creates a default font. DoCleanUp undoes this by
' shutting down graphics, releasing stored resources and closing the form. LoadResource copies an
' embedded resource from any loaded assembly into a MemoryStream. Both LoadResourceImage overloads
' turn that stream into a managed texture on the current device, so DoInit must run before them.
Imports Microsoft.DirectX
Imports DXTools

Public MustInherit Class BaseExample
    Protected Friend Const DEFAULTFONT As String = "Default"
    Protected Friend mobjForm As Form

Protected Friend Overridable Function LoadResource(ByVal ResourceName As String, Optional ByVal PrePend As String = "DX9Tools_Tester.") As IO.MemoryStream

    Dim res As IO.Stream = Nothing

    ' Assemblies are searched in the order the domain returns them, and the first match wins, so a
    ' same-named resource in a later assembly is ignored.
    For Each Assembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies
        res = Assembly.GetManifestResourceStream(PrePend & ResourceName)
        If Not res Is Nothing Then ' check if stream is there 
            Exit For
        End If
    Next

    If res Is Nothing Then
        Return Nothing
    End If

    ' The upper bound of Length - 1 gives exactly Length bytes, and iCount limits the MemoryStream
    ' to what the single Read call actually filled.
    Dim buff(res.Length - 1) As Byte
    Dim iCount As Integer = res.Read(buff, 0, res.Length)
    res.Close()

    ' write the required bytes to the MemoryStream
    Dim ms As New IO.MemoryStream(buff, 0, iCount)

    Return ms

End Function

Protected Friend Overridable Function LoadResourceImage(ByVal ResourceImageName As String, Optional ByVal PrePend As String = "DX9Tools_Tester.") As Direct3D.Texture
Dim ms As IO.MemoryStream = LoadResource(ResourceImageName, PrePend)
If ms Is Nothing Then Return Nothing

' Zero width, height and mip levels let the loader take sizes from the image and build a full mip
' chain, and a color key of 0 turns keying off.
Dim tex As Direct3D.Texture = Direct3D.TextureLoader.FromStream(Graphics.GetCurrentD3DDevice, ms, 0, 0, _
    0, Direct3D.Usage.None, Direct3D.Format.Unknown, Direct3D.Pool.Managed, Direct3D.Filter.Linear, _
    Direct3D.Filter.Linear, 0)
ms.close
ms = Nothing

Return tex
End Function

Protected Friend Overridable Function LoadResourceImage(ByVal ResourceImageName As String, ByVal ColorKey As Drawing.Color, Optional ByVal PrePend As String = "DX9Tools_Tester.") As Direct3D.Texture
    Dim ms As IO.MemoryStream = LoadResource(ResourceImageName, PrePend)
    If ms Is Nothing Then Return Nothing

    Dim tex As Direct3D.Texture = Direct3D.TextureLoader.FromStream(Graphics.GetCurrentD3DDevice, ms, 0, 0, _
        0, Direct3D.Usage.None, Direct3D.Format.Unknown, Direct3D.Pool.Managed, Direct3D.Filter.Linear, _
        Direct3D.Filter.Linear, ColorKey.ToArgb)
    ms.close
    ms = Nothing

    Return tex
End Function

Protected Overridable Sub DoCleanUp()
    ' Graphics are shut down before the form they were created on is closed and disposed.
    ShutdownGraphics(True)
    General.RemoveAllStoredResources(True)
    
    If Not mobjForm Is Nothing Then
        mobjForm.Close()
        mobjForm.Dispose()
    End If
    mobjForm = Nothing

    System.GC.Collect()
End Sub

Protected Overridable Sub DoInit(Optional ByVal Windowed As Boolean = True, _
Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
    Dim iY As Integer
    Dim iX As Integer
    mobjForm = New Form
    With mobjForm
        .AutoScaleDimensions = New Drawing.Size(5, 13)
        .ClientSize = New System.Drawing.Size(622, 466)
        .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        .MaximizeBox = False
        .MinimizeBox = False
        .StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        .Name = "Main"
        .Text = "DX9Tools Example App"
    End With

    ' The display size is read in both modes and passed to InitGraphics, but only full-screen
    ' resizes the form to it.
    iX = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Width
    iY = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Height
    If Not Windowed Then
        mobjForm.Size = New Drawing.Size(iX, iY)
        mobjForm.ControlBox = False
        mobjForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        mobjForm.Text = ""
    End If
    mobjForm.Show()
    mobjForm.Focus()

    ' The form is shown first so its window exists when graphics start on it.
    Call InitGraphics("Main", mobjForm, Windowed, iX, iY, Direct3D.Format.X8R8G8B8, Depth, -1, Software)

    With Graphics.GetCurrentD3DDevice
        .RenderState.SpecularEnable = False
    End With
    Call SetViewportBackgroundColor(Drawing.Color.Black)
    ' The font is stored under DEFAULTFONT so subclasses can draw text with it by that name.
    Call CreateFont(DEFAULTFONT, New Drawing.Font(Drawing.FontFamily.GenericSansSerif, 12), True, Nothing)
End Sub

End Class
