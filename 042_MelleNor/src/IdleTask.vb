' Engine task that spends each cycle idling in a way chosen at construction: pumping window
' messages, sleeping, both, or nothing.
Imports xCoreEngine
Imports System.Threading
Imports System.Windows.Forms

Public Class IdleTask
    Inherits BaseEngineTask

#Region "Variables"
    Protected Friend mintIF As IdleFunction = IdleFunction.CallDoEvents
    ''' <summary>
    ''' Milliseconds slept per Execute in CallSleep mode; stays 1000 when the two-argument
    ''' constructor is used.
    ''' </summary>
    Private mintSleep As Integer = 1000

#End Region
#Region "Properties"
    Public Property SleepTime() As Integer
        Get
            Return Me.mintSleep
        End Get
        Set(ByVal Value As Integer)
            Me.mintSleep = Value
        End Set
    End Property
#End Region
#Region "Constructor"
    Public Enum IdleFunction
        DoNothing
        CallDoEvents
        CallSleep
        LetSystemSleep
        onRender
    End Enum
    Public Sub New(ByVal Engine As ZiderGameEngine, ByVal IFunc As IdleFunction)
        MyBase.New(Engine)

        Me.mintIF = IFunc
    End Sub
    Public Sub New(ByVal Engine As ZiderGameEngine, ByVal IFunc As IdleFunction, ByVal Sleep As Integer)
        Me.New(Engine, IFunc)

        Me.mintSleep = Sleep
    End Sub
#End Region
#Region "Methods"
    Public Overrides Sub Execute()
        Select Case Me.mintIF
            ' onRender behaves exactly like CallDoEvents here.
            Case IdleFunction.CallDoEvents, IdleFunction.onRender
                Application.DoEvents()
            Case IdleFunction.LetSystemSleep
                ' Pumps the window messages, then gives the rest of the time slice to the system.
                Application.DoEvents()
                System.Threading.Thread.Sleep(1)
            Case IdleFunction.CallSleep
                ' Blocks the thread without pumping messages, so the window does not process input
                ' or paint during the wait; a negative value other than -1 makes Thread.Sleep
                ' throw ArgumentOutOfRangeException.
                System.Threading.Thread.Sleep(Me.mintSleep)
            Case IdleFunction.DoNothing

        End Select

    End Sub

#End Region

End Class
