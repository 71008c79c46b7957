' Keeps a module-wide registry of named Font objects together with the text-drawing state shared
' across calls: a boundary rectangle, a DrawTextFormat that starts as NoClip, and the name of the
' current font. Fonts are added, replaced, looked up and removed by name. SetCurrentFont accepts
' only a registered name, and GetCurrentFont resolves that name again on every call.
Imports Microsoft.DirectX.Direct3D
Public Module Fonts
    Friend mobjCurrentFontBoundary As Drawing.Rectangle
    Public Const DEFAULTFONT As String = "{AD5C68F3-F72C-499f-AA28-CA4E9F2C8C3B}"
    Friend mobjFonts As New Dictionary(Of String, Font)
    ''' <summary>
    ''' Starts empty, so GetCurrentFont returns Nothing until SetCurrentFont succeeds, unless a font
    ''' was registered under the empty name.
    ''' </summary>
    Friend mstrCurrentFont As String = String.Empty
    Friend mobjCurrentFontTextFormat As DrawTextFormat = DrawTextFormat.NoClip
    Public Function GetFontBoundary() As Drawing.Rectangle
        Return mobjCurrentFontBoundary
    End Function
    Public Sub SetFontBoundary(ByVal Value As Drawing.Rectangle)
        mobjCurrentFontBoundary = Value
    End Sub
    Public Function GetFontFormatting() As DrawTextFormat
        Return mobjCurrentFontTextFormat
    End Function
    Public Sub SetFontFormatting(ByVal Value As DrawTextFormat)
        mobjCurrentFontTextFormat = Value
    End Sub
    Public Function GetNumberOfFonts() As Integer
        Return mobjFonts.Count
    End Function
    ''' <summary>
    ''' With CallDispose False the fonts are only unlisted, and disposing them is left to the
    ''' caller. The current font name is kept either way.
    ''' </summary>
    Public Sub RemoveAllFonts(Optional ByVal CallDispose As Boolean = True)
        If CallDispose = True Then
            Dim myFont As KeyValuePair(Of String, Font)
            For Each myFont In mobjFonts
                myFont.Value.Dispose()
            Next
        End If
        mobjFonts.Clear()
    End Sub
    Public Function GetCurrentFont() As Font
        ' The stored name may point to a removed font, so the lookup is repeated each time;
        ' re-adding a font under that name makes it current again.
        If mobjFonts.ContainsKey(mstrCurrentFont) = False Then Return Nothing
        Return mobjFonts.Item(mstrCurrentFont)
    End Function
    Public Function SetCurrentFont(ByVal Name As String) As Boolean
        ' Nothing is rejected up front because the dictionary throws on a Nothing key.
        If Name Is Nothing Then Return False
        If mobjFonts.ContainsKey(Name) = False Then Return False
        mstrCurrentFont = Name
        Return True
    End Function
    Public Function RemoveFont(ByVal Name As String) As Boolean
        If Name Is Nothing Then Return False
        If mobjFonts.ContainsKey(Name) = False Then Return False
        mobjFonts.Remove(Name)
        Return True
    End Function
    Public Function AddFont(ByVal Name As String, ByVal Value As Font) As Boolean
        If Name Is Nothing Then Return False
        If mobjFonts.ContainsKey(Name) = True Then Return False
        ' The key is written into the font itself. Duplicates fail here; SetFont is the replacing
        ' path and needs the name to exist already.
        Value.mstrName = Name
        mobjFonts.Add(Name, Value)
        Return True
    End Function
    Public Function SetFont(ByVal Name As String, ByVal Value As Font) As Boolean
        If Name Is Nothing Then Return False
        If mobjFonts.ContainsKey(Name) = False Then Return False
        Value.mstrName = Name
        mobjFonts.Item(Name) = Value
        Return True
    End Function
    ''' <summary>
    ''' On failure Value is left untouched, so callers must check the result.
    ''' </summary>
    Public Function GetFont(ByVal Name As String, ByRef Value As Font) As Boolean
        If Name Is Nothing Then Return False
        If mobjFonts.ContainsKey(Name) = False Then Return False
        Value = mobjFonts.Item(Name)
        Return True
    End Function
End Module
