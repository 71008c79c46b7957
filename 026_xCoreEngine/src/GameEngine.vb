''' <summary>
''' A base engine class that allows for support to general console extenders. 
''' </summary>
''' <remarks>This object is derived from xCoreEngine</remarks>
Public Class GameEngine
    Inherits xCoreEngine

    Protected Friend mobjGameVars As VaribleList(Of String)

    ''' <summary>
    ''' Implements basic avtive loop that runs until exit is called
    ''' </summary>
    ''' <remarks></remarks>
    Overloads Sub Run()
        MyBase.Run()
    End Sub

    ''' <summary>
    ''' Returns A list of varible#/string values
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GameVaribles() As VaribleList(Of String)
        Get
            Return mobjGameVars
        End Get
    End Property
    Protected Overridable Function DoValidateVaribleName(ByVal VaribleName As String) As Boolean
        'Return false on:
        'null or empty string
        'strings with spaces
        'Strings with leading/trailing Space characters

        If VaribleName Is Nothing Or VaribleName = String.Empty Then Return False
        If VaribleName Like "* *" Then Return False
        If VaribleName Like " *" Then Return False
        If VaribleName Like "* " Then Return False
        If Not VaribleName Like "[a-zA-Z]*" Then Return False

        Dim I As Integer
        ' Only letters, digits and underscores pass, and the first character must be a letter:
        ' "score_2" is valid, while "2score" and "_x" are not.
        For I = 0 To VaribleName.Length - 1
            If VaribleName(I) Like "[a-z]" Then
            ElseIf VaribleName(I) Like "[A-Z]" Then
            ElseIf VaribleName(I) Like "[0-9]" Then
                'Names cannot start with numbers
                If I = 0 Then Return False
            ElseIf VaribleName(I) Like "_" Then
                'Names cannot start with underscores
                If I = 0 Then Return False
            Else
                Return False
            End If
        Next

        Return True
    End Function
    Public Sub New()
        MyBase.new()
        ' Created after the base constructor, so anything the base constructor reaches sees
        ' mobjGameVars as Nothing.
        mobjGameVars = New VaribleList(Of String)
    End Sub
    ''' <summary>
    ''' Extenders deriving from this part's BaseCommands are given this engine; others are left
    ''' alone.
    ''' </summary>
    Private Sub GameEngine_ConsoleExtenderLoaded(ByVal e As xGameConsole.ICommandExtender) Handles Me.ConsoleExtenderLoaded
        Dim bc As BaseCommands = TryCast(e, BaseCommands)
        If bc IsNot Nothing Then bc.Engine = Me
    End Sub
    Overrides Sub Dispose()
        MyBase.Dispose()
        ' After disposal GameVaribles returns Nothing.
        mobjGameVars = Nothing
    End Sub

End Class
