Imports System.Collections.Specialized

''' <summary>
''' The model of the in-game console: the printed lines (Entries, newest first), the line being
''' typed (Entryline), and how far the console is open. A renderer draws it through
''' RenderConsoleMethod; lines entered are run through the CommandManager.
''' </summary>
Public Class Console
    Implements IDisposable

    Public Enum ConsoleState
        Closed
        Opening
        Open
        Closing
    End Enum

    ''' <summary>
    ''' Raised once for each line printed.
    ''' </summary>
    Public Event AfterPrint(ByVal Sender As Object, ByVal e As TextEventArgs)

    Private mobjCommandManager As CommandManager
    Private mobjEntries As New StringCollection
    Private mstrEntryline As String = String.Empty
    Private menmState As ConsoleState = ConsoleState.Closed
    Private msngMaxConsolePercentage As Single = 50.0F
    Private msngCurrentConsolePercentage As Single = 0.0F
    Private msngConsoleSpeed As Single = 1.0F
    Private mintLineHeight As Integer = 12
    Private mobjRenderConsoleMethod As RenderConsole
    ''' <summary>
    ''' Set by AskQuestion; the next line entered answers it instead of being run.
    ''' </summary>
    Private mobjQuestionCallback As CommandCallback
    Private mstrLastResponceToQuestion As String = String.Empty

#Region "Getters and Setters"
    Public Property CommandManager() As CommandManager
        Get
            Return mobjCommandManager
        End Get
        Set(ByVal value As CommandManager)
            mobjCommandManager = value
        End Set
    End Property

    ''' <summary>
    ''' The printed lines, newest first.
    ''' </summary>
    Public ReadOnly Property Entries() As StringCollection
        Get
            Return mobjEntries
        End Get
    End Property

    Public Property Entryline() As String
        Get
            Return mstrEntryline
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = String.Empty
            mstrEntryline = value
        End Set
    End Property

    Public ReadOnly Property LastResponceToQuestion() As String
        Get
            Return mstrLastResponceToQuestion
        End Get
    End Property

    Public Property State() As ConsoleState
        Get
            Return menmState
        End Get
        Set(ByVal value As ConsoleState)
            menmState = value
        End Set
    End Property

    Public ReadOnly Property IsVisible() As Boolean
        Get
            Return menmState <> ConsoleState.Closed
        End Get
    End Property

    ''' <summary>
    ''' How much of the screen height, in percent, the open console takes.
    ''' </summary>
    Public Property MaxConsolePercentage() As Single
        Get
            Return msngMaxConsolePercentage
        End Get
        Set(ByVal value As Single)
            msngMaxConsolePercentage = value
        End Set
    End Property

    Public Property CurrentConsolePercentage() As Single
        Get
            Return msngCurrentConsolePercentage
        End Get
        Set(ByVal value As Single)
            msngCurrentConsolePercentage = value
        End Set
    End Property

    ''' <summary>
    ''' Percent of the screen height the console opens or closes by on each Render.
    ''' </summary>
    Public Property ConsoleSpeed() As Single
        Get
            Return msngConsoleSpeed
        End Get
        Set(ByVal value As Single)
            msngConsoleSpeed = value
        End Set
    End Property

    Public Property LineHeight() As Integer
        Get
            Return mintLineHeight
        End Get
        Set(ByVal value As Integer)
            mintLineHeight = value
        End Set
    End Property

    Public Property RenderConsoleMethod() As RenderConsole
        Get
            Return mobjRenderConsoleMethod
        End Get
        Set(ByVal value As RenderConsole)
            mobjRenderConsoleMethod = value
        End Set
    End Property
#End Region

#Region "Output"
    ''' <summary>
    ''' Each line of Text becomes an entry and raises AfterPrint.
    ''' </summary>
    Public Sub Print(ByVal Text As String)
        If Text Is Nothing Then Text = String.Empty
        For Each strLine As String In Text.Replace(vbCrLf, vbLf).Split(vbLf(0))
            mobjEntries.Insert(0, strLine)
            RaiseEvent AfterPrint(Me, New TextEventArgs(strLine))
        Next
    End Sub

    Public Sub Print(ByVal Text() As String)
        For Each strLine As String In Text
            Print(strLine)
        Next
    End Sub

    Public Sub Print(ByVal Text As StringCollection)
        For Each strLine As String In Text
            Print(strLine)
        Next
    End Sub

    Public Sub PrintBlankLine()
        Print(String.Empty)
    End Sub
#End Region

#Region "Input"
    ''' <summary>
    ''' Adds Text to the entry line (or replaces it when Overwrite is set); with ProcessLine the
    ''' line is then entered.
    ''' </summary>
    Public Sub PrintStringToEnTryLine(ByVal Text As String, ByVal ProcessLine As Boolean, ByVal Overwrite As Boolean)
        If Overwrite Then mstrEntryline = String.Empty
        mstrEntryline &= Text
        If ProcessLine Then ProcessEntryLine(True)
    End Sub

    Public Sub Backspace(ByVal Count As Integer)
        mstrEntryline = mstrEntryline.Substring(0, Math.Max(0, mstrEntryline.Length - Count))
    End Sub

    ''' <summary>
    ''' Enters the entry line: it answers a pending question, or else is echoed (with Echo) and
    ''' run as a command.
    ''' </summary>
    Public Sub ProcessEntryLine(ByVal Echo As Boolean)
        Dim strLine As String = mstrEntryline
        Dim strResult As String
        Dim intPrinted As Integer
        mstrEntryline = String.Empty

        If mobjQuestionCallback IsNot Nothing Then
            Dim objCallback As CommandCallback = mobjQuestionCallback
            mobjQuestionCallback = Nothing
            mstrLastResponceToQuestion = strLine
            intPrinted = mobjEntries.Count
            strResult = objCallback.Invoke(strLine.Split(" "c))
        Else
            If strLine.Trim = String.Empty Then Return
            If Echo Then Print("> " & strLine)
            If mobjCommandManager Is Nothing Then Return

            Dim strName As String = strLine.Trim.Split(" "c)(0)
            If mobjCommandManager.GetCommand(strName) Is Nothing Then
                Print("Unknown command: " & strName)
                Return
            End If
            intPrinted = mobjEntries.Count
            strResult = mobjCommandManager.ExecuteString(strLine)
            ' The commands take /n or -n as their first or last argument to print nothing.
            Dim strWords As String() = strLine.Trim.ToLower.Split(" "c)
            If strWords.Length > 1 AndAlso (strWords(1) = "/n" Or strWords(1) = "-n" Or strWords(strWords.Length - 1) = "/n" Or strWords(strWords.Length - 1) = "-n") Then Return
        End If

        ' A result is printed unless the command printed something itself or was told to be quiet.
        If mobjEntries.Count = intPrinted And Not String.IsNullOrEmpty(strResult) Then Print(strResult)
    End Sub

    ''' <summary>
    ''' Prints Prompt; the next line entered is kept in LastResponceToQuestion and Callback is
    ''' called with it.
    ''' </summary>
    Public Sub AskQuestion(ByVal Prompt As String, ByVal Callback As CommandCallback)
        Print(Prompt)
        mobjQuestionCallback = Callback
    End Sub
#End Region

#Region "Visibility"
    Public Sub Show()
        If menmState <> ConsoleState.Open Then menmState = ConsoleState.Opening
    End Sub

    Public Sub Hide()
        If menmState <> ConsoleState.Closed Then menmState = ConsoleState.Closing
    End Sub

    Public Sub ToggleState()
        If menmState = ConsoleState.Closed Or menmState = ConsoleState.Closing Then
            menmState = ConsoleState.Opening
        Else
            menmState = ConsoleState.Closing
        End If
    End Sub

    ''' <summary>
    ''' Called once a frame: moves the console open or closed by ConsoleSpeed and, while it is
    ''' visible, calls RenderConsoleMethod to draw it.
    ''' </summary>
    Public Sub Render()
        Select Case menmState
            Case ConsoleState.Opening
                msngCurrentConsolePercentage += msngConsoleSpeed
                If msngCurrentConsolePercentage >= msngMaxConsolePercentage Then
                    msngCurrentConsolePercentage = msngMaxConsolePercentage
                    menmState = ConsoleState.Open
                End If
            Case ConsoleState.Closing
                msngCurrentConsolePercentage -= msngConsoleSpeed
                If msngCurrentConsolePercentage <= 0 Then
                    msngCurrentConsolePercentage = 0
                    menmState = ConsoleState.Closed
                End If
            Case ConsoleState.Open
                ' Follows a MaxConsolePercentage made smaller while open.
                msngCurrentConsolePercentage = msngMaxConsolePercentage
        End Select

        If IsVisible AndAlso mobjRenderConsoleMethod IsNot Nothing Then mobjRenderConsoleMethod.Invoke()
    End Sub
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(ByVal Manager As CommandManager)
        mobjCommandManager = Manager
    End Sub
#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                mobjEntries.Clear()
                mobjQuestionCallback = Nothing
                mobjRenderConsoleMethod = Nothing
                mobjCommandManager = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
