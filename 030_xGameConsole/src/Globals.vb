' Joins strings from a StringCollection or a String array into one separated string, and copies a
' StringCollection into a String array. Each StringArrayToString overload skips items before
' StartIndex, and the overloads that take Count also stop at the end of the input. Each one puts
' the separator before every item and drops the first character at the end.
Option Strict On

Public Delegate Sub LoadExtenderException(ByVal e As Exception)
Public Delegate Sub RenderConsole()

#Region " Helper Functions "

Public Module Helpers
    ''' <summary>
    ''' Joins from StartIndex through the last item. For {"a","b","c"} with StartIndex 1, the buffer
    ''' becomes " b c" and "b c" is returned. A StartIndex past the end skips the loop and returns
    ''' an empty string.
    ''' </summary>
    Public Function StringArrayToString(ByVal Values As System.Collections.Specialized.StringCollection, _
                                        ByVal StartIndex As Integer, _
                                        Optional ByVal Separator As Char = " "c) As String
        If Values Is Nothing Then Return String.Empty
        If Values.Count = 0 Then Return String.Empty

        Dim strTextBuffer As String = String.Empty

        For I As Integer = StartIndex To Values.Count - 1

            strTextBuffer &= Separator & Values(I)

        Next I

        ' Each value is added with a leading Separator, so dropping the first character removes it.
        Return If(strTextBuffer.Length > 0, strTextBuffer.Substring(1), strTextBuffer)
    End Function

    Public Function StringArrayToString(ByVal Values As System.Collections.Specialized.StringCollection, _
                                        ByVal StartIndex As Integer, _
                                        ByVal Count As Integer, _
                                        Optional ByVal Separator As Char = " "c) As String
        If Values Is Nothing Then Return String.Empty
        If Values.Count = 0 Then Return String.Empty

        Dim strTextBuffer As String = String.Empty

        ' Count sets the range, but the end check below caps it at the last item. For three items
        ' with StartIndex 1 and Count 5, the loop exits at I = 3 and returns "b c". A Count of
        ' zero or less runs no iterations.
        For I As Integer = StartIndex To StartIndex + Count - 1

            'If we hit the end, exit...
            If I > Values.Count - 1 Then Exit For

            strTextBuffer &= Separator & Values(I)

        Next I

        Return If(strTextBuffer.Length > 0, strTextBuffer.Substring(1), strTextBuffer)
    End Function

    ''' <summary>
    ''' Unlike the StringArrayToString overloads, SC is not checked for Nothing here. An empty
    ''' collection gives a zero-length array, so Join returns an empty string.
    ''' </summary>
    Public Function StringCollectionToString(ByVal SC As System.Collections.Specialized.StringCollection, _
                                             Optional ByVal Separator As String = " ") As String
        Dim values() As String = Nothing

        ' An upper bound of Count - 1 gives exactly Count slots, which CopyTo fills from index 0.
        ReDim values(SC.Count - 1)

        SC.CopyTo(values, 0)

        Return String.Join(Separator, values)

    End Function

    Public Function StringCollectionToArray(ByVal SC As System.Collections.Specialized.StringCollection) As String()
        Dim values() As String = Nothing

        ReDim values(SC.Count - 1)

        SC.CopyTo(values, 0)

        Return values

    End Function

    Public Function StringArrayToString(ByVal Values() As String, _
                                        ByVal StartIndex As Integer, _
                                        ByVal Count As Integer, _
                                        Optional ByVal Separator As Char = " "c) As String
        If Values Is Nothing Then Return String.Empty
        If Values.Length = 0 Then Return String.Empty

        Dim strTextBuffer As String = String.Empty

        For I As Integer = StartIndex To StartIndex + Count - 1

            'If we hit the end, exit...
            If I > Values.Length - 1 Then Exit For

            strTextBuffer &= Separator & Values(I)

        Next I

        Return If(strTextBuffer.Length > 0, strTextBuffer.Substring(1), strTextBuffer)
    End Function

    Public Function StringArrayToString(ByVal Values() As String, _
                                        ByVal StartIndex As Integer, _
                                        Optional ByVal Separator As Char = " "c) As String
        If Values Is Nothing Then Return String.Empty
        If Values.Length = 0 Then Return String.Empty

        Dim strTextBuffer As String = String.Empty

        For I As Integer = StartIndex To Values.Length - 1

            strTextBuffer &= Separator & Values(I)

        Next I

        Return If(strTextBuffer.Length > 0, strTextBuffer.Substring(1), strTextBuffer)
    End Function

End Module

#End Region
