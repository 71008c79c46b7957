' Engine task that feeds user input into the engine. Each Execute polls an ActionManager. Its
' action start, change and stop events are forwarded to the engine's matching Raise methods, and
' the device name is dropped.
Imports xCoreEngine
Imports GameInput
Imports System.Windows.Forms

Public Class GetUserInputTask
    Inherits BaseEngineTask

#Region "Variables"
    Protected Friend WithEvents mobjAM As ActionManager
#End Region
#Region "Methods"

    Public Overrides Sub Execute()
        Me.mobjAM.Capture()
    End Sub
    ''' <summary>
    ''' Keeps the ActionManager bound to whatever control the engine currently uses, so input
    ''' follows a control swap made after construction.
    ''' </summary>
    Private Sub ControlChanged(ByVal OldValue As Control, ByVal NewValue As Control) Handles mobjEngine.ControlChanged
        Me.mobjAM.Control = NewValue
    End Sub
#End Region
#Region "Constructor"
    Public Sub New(ByVal Engine As ZiderGameEngine)
        MyBase.New(Engine)

        Me.mobjAM = New ActionManager
        Me.mobjAM.Control = Engine.Control

    End Sub
    ''' <summary>
    ''' Releases the ActionManager after the base call; clearing the field makes a second Dispose
    ''' skip it.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        MyBase.Dispose(disposing)

        If Me.mobjAM IsNot Nothing Then
            Me.mobjAM.Dispose()
            Me.mobjAM = Nothing
        End If
    End Sub
#End Region

    Private Sub mobjAM_ActionChanged(ByVal Action As String, ByVal Device As String, ByVal Value As Integer) Handles mobjAM.ActionChanged
        Me.mobjEngine.RaiseUserActionChanged(Action, Value)
    End Sub

    Private Sub mobjAM_ActionStart(ByVal Action As String, ByVal Device As String, ByVal Value As Integer) Handles mobjAM.ActionStart
        Me.mobjEngine.RaiseUserActionStart(Action, Value)
    End Sub

    Private Sub mobjAM_ActionStop(ByVal Action As String, ByVal Device As String) Handles mobjAM.ActionStop
        Me.mobjEngine.RaiseUserActionStop(Action)
    End Sub
End Class
