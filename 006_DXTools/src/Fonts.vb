Imports Microsoft.DirectX.Direct3D

'<summary>
'Responsible for the handling of fonts. All fonts must be created and removed here. Font boundary information is stored here and not in RenderFont
'to stop restricions on font property changes. This also keeps things in sync with Textures rather than keep referring to external FontTexture class
'which does not fit into the other classes.
'</summary>
Public Module Fonts
    ''' <summary>
    ''' Fonts are keyed by name, and names are unique. AddFont also stores the key in the font's
    ''' mstrName.
    ''' </summary>
    Friend mobjFonts As New Dictionary(Of String, Font)
    Friend mstrCurrentFont As String = String.Empty
    Friend mobjCurrentFontBoundary As System.Drawing.Rectangle
    ''' <summary>
    ''' Text is not clipped to the boundary until SetFontFormatting changes this.
    ''' </summary>
    Friend mobjCurrentFontTextFormat As DrawTextFormat = DrawTextFormat.NoClip
    'also being so pathetic as to leave the font texture/face within the Fonts class is the fact that each device we create should be able to host all fonts, which
    'will need to be supported in a later version, the way fonts are we only have one font per texture!

    'speedy to change the name of a Font
    Public Function ChangeFontName(ByRef Name As String, ByVal Value As String) As Boolean
        'check incase the old value does not exists in fonts
        If mobjFonts.ContainsKey(Name) = False Then Return False

        'check incase the new value already exists in fonts
        If mobjFonts.ContainsKey(Value) = True Then Return False

        'fonts name has been changed
        Dim objTempFont As Font = mobjFonts(Name)
        ' Both names were checked above, so Add cannot throw. The same Font instance moves to the
        ' new key.
        mobjFonts.Remove(Name)
        mobjFonts.Add(Value, objTempFont)
        objTempFont.mstrName = Value
        If mstrCurrentFont = Name Then mstrCurrentFont = Value
        Return True
    End Function

    'this will simply list all the fonts built up in memory and place each one into the array of strings passed
    Public Function GetFontNames(ByRef Names() As String) As Boolean
        'add all the fonts name to the specified array
        Names = Nothing
        ' An empty dictionary gives ReDim Names(0 To -1), a zero-length array. Three fonts give
        ' indices 0 to 2.
        ReDim Names(0 To mobjFonts.Count - 1)
        ' Names come out in dictionary enumeration order, which need not be creation or sorted
        ' order.
        mobjFonts.Keys.CopyTo(Names, 0)
        Return True
    End Function

    'used to create a font for use with rendering
    Public Function CreateFont(ByVal Name As String, ByVal Font As System.Drawing.Font, Optional ByVal MakeCurrent As Boolean = False, Optional ByRef FontReference As Font = Nothing) As Boolean
        ' This uses whichever device name Graphics holds as current.
        Return CreateFont(Graphics.mstrCurrentDevice, Name, Font, MakeCurrent, FontReference)
    End Function

    ''' <summary>
    ''' Returns False when the name is taken, the device is unknown (last error set), or Direct3D
    ''' font creation throws (last error set). A Nothing name throws from ContainsKey instead.
    ''' </summary>
    Public Function CreateFont(ByVal DeviceName As String, ByVal Name As String, ByVal Font As System.Drawing.Font, Optional ByVal MakeCurrent As Boolean = False, Optional ByRef FontReference As Font = Nothing) As Boolean
        'check if the name is already used for a font
        If mobjFonts.ContainsKey(Name) = True Then Return False

        ' The duplicate name is checked first, so a taken name never records an error.
        If Graphics.mobjDevices.ContainsKey(DeviceName) = False Then
            SpecifyError("DXTools.Fonts.CreateFont", "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim objDXTDev As GraphicsDevice = Graphics.mobjDevices(DeviceName)
        'now we are ready to go and create the new font
        Dim objTempFont As New Font
        ' Exceptions are caught here and recorded as the last error.
        Try
            'do the font creation
            objTempFont.D3DFont = New Microsoft.DirectX.Direct3D.Font(objDXTDev.mobjDevice, Font)
            objTempFont.WinFont = Font
            objTempFont.mstrDeviceName = DeviceName
        Catch ex As Exception
            SpecifyError("DXTools.Fonts.CreateFont", ex.Message)
            Return False
        End Try

        ' MakeCurrent and FontReference are applied before AddFont. AddFont cannot refuse, because
        ' the name was already checked.
        If MakeCurrent = True Then mstrCurrentFont = Name
        FontReference = objTempFont

        Return AddFont(Name, objTempFont)
    End Function

    'return the current font boundary
    Public Function GetFontBoundary() As System.Drawing.Rectangle
        Return mobjCurrentFontBoundary
    End Function

    'set the current font boundary
    Public Sub SetFontBoundary(ByVal Value As System.Drawing.Rectangle)
        mobjCurrentFontBoundary = Value
    End Sub

    'return the current text format
    Public Function GetFontFormatting() As DrawTextFormat
        Return mobjCurrentFontTextFormat
    End Function

    'set a new text format to be used when rendering text
    Public Sub SetFontFormatting(ByVal Value As DrawTextFormat)
        mobjCurrentFontTextFormat = Value
    End Sub

    'return the total number of Fonts
    Public Function GetNumberOfFonts() As Integer
        Return mobjFonts.Count
    End Function

    'internal function with ability to comment device name to clear from
    Private Sub RemoveFontEx(ByVal DeviceName As String, Optional ByVal CallDispose As Boolean = True)
        'remove all the fonts for a device
        If Graphics.mobjDevices.ContainsKey(DeviceName) = False Then
            SpecifyError("DXTools.Fonts.RemoveFontEx", "A device with that name has not been initilized yet!")
            Exit Sub
        End If

        Dim objDXTDev As GraphicsDevice = Graphics.mobjDevices(DeviceName)
        Dim objDXDev As Microsoft.DirectX.Direct3D.Device = objDXTDev.mobjDevice

        'cycle through each font and dispose the ones that contains that device
        Dim objList As New List(Of Font)
        For Each obj As Font In mobjFonts.Values
            ' Fonts with no D3D font, or an already disposed one, are skipped and stay in the
            ' collection.
            If obj.D3DFont Is Nothing = False Then
                If obj.D3DFont.Disposed = False Then
                    If obj.D3DFont.Device.Equals(objDXDev) = True Then
                        'this is a match so perform requested operations
                        obj.Dispose()
                        objList.Add(obj)
                    End If
                End If
            End If
        Next

        'now go through and remove the matched ones from the collection
        For Each obj As Font In objList
            ' This removes by the font's Name, not by the key it was found under.
            mobjFonts.Remove(obj.Name)
        Next
        objList.Clear()
        objList = Nothing

        objDXTDev = Nothing
    End Sub

    'remove all fonts from the device
    Public Sub RemoveAllFonts(Optional ByVal CallDispose As Boolean = True)
        'call dispose on the object
        If CallDispose = True Then
            ' Only live D3D fonts are disposed, so nothing is disposed twice. When CallDispose is
            ' False, entries are dropped without disposing.
            For Each objTempFont As Font In mobjFonts.Values
                If objTempFont.D3DFont Is Nothing = False Then
                    If objTempFont.D3DFont.Disposed = False Then
                        objTempFont.Dispose()
                    End If
                End If
            Next
        End If

        'this should automatically remove all fonts
        mobjFonts.Clear()
    End Sub

    'get the current font
    Public Function GetCurrentFont() As Font
        ' Removing fonts never resets mstrCurrentFont, so a stale name returns Nothing here.
        If mobjFonts.ContainsKey(mstrCurrentFont) = False Then Return Nothing

        Return mobjFonts(mstrCurrentFont)
    End Function

    'return the name of the current font
    Public Function GetCurrentFontName() As String
        Return mstrCurrentFont
    End Function

    Public Function SetCurrentFont(ByVal Name As String) As Boolean
        'check some values
        If Name Is Nothing = True Then Return False
        If mobjFonts.ContainsKey(Name) = False Then Return False

        mstrCurrentFont = Name
        Return True
    End Function


    ''' <summary>
    ''' CallDispose defaults to False here, unlike RemoveAllFonts, so the caller keeps ownership.
    ''' The current font name is not cleared.
    ''' </summary>
    Public Function RemoveFont(ByVal Name As String, Optional ByVal CallDispose As Boolean = False) As Boolean
        'check some values
        If Name Is Nothing = True Then Return False
        If mobjFonts.ContainsKey(Name) = False Then Return False

        'destroy the object then remove it from the Collection
        If CallDispose = True Then
            mobjFonts(Name).Dispose()
        End If
        mobjFonts.Remove(Name)
        Return True
    End Function

    'add a new font to the collection
    Public Function AddFont(ByVal Name As String, ByVal Value As Font) As Boolean
        'check some values
        If Name Is Nothing = True Then Return False
        If mobjFonts.ContainsKey(Name) = True Then Return False

        'add to the Collection
        Value.mstrName = Name
        mobjFonts.Add(Name, Value)
        Return True
    End Function

    'change a value in the Collection by it's key
    Public Function SetFont(ByVal Name As String, ByVal Value As Font) As Boolean
        'check some values
        If Name Is Nothing = True Then Return False
        If mobjFonts.ContainsKey(Name) = False Then Return False

        'change the Collection
        mobjFonts(Name) = Value
        If Value IsNot Nothing Then Value.mstrName = Name
        ' The replaced font is not disposed.
        Return True
    End Function

    'returns the font stored under the name
    Public Function GetFont(ByVal Name As String, ByRef Value As Font) As Boolean
        'check the value passed for the key
        If Name Is Nothing = True Then Return False
        If mobjFonts.ContainsKey(Name) = False Then Return False

        'get the value
        Value = mobjFonts(Name)
        Return True
    End Function

    'called to determine whether or not a Font exists already
    Public Function FontExists(ByVal Name As String) As Boolean
        'check the value passed for the key
        If Name Is Nothing = True Then Return False
        Return mobjFonts.ContainsKey(Name)
    End Function

    Public Function ReturnFont(ByVal Name As String) As Font
        If Name Is Nothing = True Then Return Nothing
        If mobjFonts.ContainsKey(Name) = False Then Return Nothing

        Return mobjFonts(Name)
    End Function
End Module
