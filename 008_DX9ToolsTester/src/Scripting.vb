' Holds collections for script variables and commands and reads a script file line by line. Each
' line is split into a command word and its space-separated arguments.
Imports System.Collections.Specialized
Imports System.IO

Public Class Scripting

    Private mobjVaribles As New StringCollection
    Private mobjCommands As New StringCollection

#Region "Structures"
    Private Structure Command
        Dim Method As String
    End Structure
#End Region

#Region "Commands"
#End Region

#Region "Constructor"
    Sub New()

    End Sub
#End Region

#Region "Load Script"

#End Region

#Region "Execute"
    Public Function Execute() As Boolean


        ' Iterates the stored commands in insertion order, and the function returns the default
        ' value False.
        For Each strCommand As String In mobjCommands

        Next

    End Function
#End Region

#Region "Load"
    Public Function LoadScript(ByVal File As String, Optional ByVal Append As Boolean = False) As Boolean

        Dim objFileRead As New StreamReader(File)

        While objFileRead.Peek <> -1

            Dim strCode As String = objFileRead.ReadLine.Trim

            ' The first space ends the command word, and a line with no space is taken whole as
            ' the command.
            Dim intStart As Integer = strCode.IndexOf(" ")

            Dim strAccepts As String
            Dim strArgs() As String

            If intStart <> -1 Then

                ' The argument text keeps its leading space, so for "addanimation a b" the array
                ' strArgs is "", "a", "b".
                strAccepts = strCode.Substring(intStart)

                strArgs = strAccepts.Split(New Char() {" "c})

                strCode = strCode.Substring(0, intStart)

            End If

            ' Matching is case-insensitive, so "AddAnimation" and "addanimation" select the same
            ' case.
            Select Case strCode.ToLower
                Case "addanimation"
            End Select

        End While

        objFileRead.Close()
        objFileRead = Nothing

    End Function

#End Region

End Class
