' Represents one layer belonging to the engine that created it. A layer holds a brush list, a
' name, a position, a scene lookup and an organizer. Each public setter raises a Before event with
' the old and new values and stops if a handler set Cancel. Otherwise it stores the args' NewValue
' and raises an After event with the stored value. Exceptions from handlers are caught and ignored
' for both events. Disposing clears the brush list, disposes the scene lookup and drops the object
' references.
Imports CommonBaseTypes
Imports CommonEventArgs
Imports xSceneLookUp

Public Class Layer
    Implements IDisposable

    Public Event AfterNameChange(ByVal sender As Object, ByVal e As StringEventArgs)
    Public Event BeforeNameChange(ByVal sender As Object, ByVal e As IndexStringChangeEventArgs)
    Public Event AfterPositionChange(ByVal sender As Object, ByVal e As VectorObjectEventArgs)
    Public Event BeforePositionChange(ByVal sender As Object, ByVal e As VectorObjectChangeEventArgs)
    Public Event AfterOrganizerChange(ByVal sender As Object, ByVal e As OrganizerEventArgs)
    Public Event BeforeOrganizerChange(ByVal sender As Object, ByVal e As OrganizerChangeEventArgs)
    Public Event AfterSceneManagerChange(ByVal sender As Object, ByVal e As SceneLookUpEventArgs)
    Public Event BeforeSceneManagerChange(ByVal sender As Object, ByVal e As SceneLookUpChangeEventArgs)

    ''' <summary>
    ''' These Protected Friend fields are reachable from subclasses and from the rest of the
    ''' assembly, so such code can change them without going through the setters and their events.
    ''' </summary>
    Protected Friend mobjBrushes As New System.Collections.Generic.List(Of Brush)
    Protected Friend mstrName As String = String.Empty
    ''' <summary>
    ''' Because this field is declared WithEvents, any Handles clauses in this class would follow
    ''' whichever VectorObject the field currently holds, including one assigned by the Position
    ''' setter.
    ''' </summary>
    Protected Friend WithEvents mobjPosition As New VectorObject

    Protected Friend mobjEngine As ZiderGameEngine
    Protected Friend mobjSceneManager As xSceneLookUp.xSceneLookUp
    Protected Friend mobjOrganizer As IOrganizer

    ''' <summary>
    ''' Only code in the same assembly can create a layer. It must supply the engine, which is kept
    ''' until Dispose.
    ''' </summary>
    Friend Sub New(ByVal Engine As ZiderGameEngine)
        mobjEngine = Engine
    End Sub

    Public Property SceneManager() As xSceneLookUp.xSceneLookUp
        Get
            Return mobjSceneManager
        End Get
        Set(ByVal manager As xSceneLookUp.xSceneLookUp)
            Dim objManagerEventArgs As New SceneLookUpChangeEventArgs(mobjSceneManager, manager)
            Try
                RaiseEvent BeforeSceneManagerChange(Me, objManagerEventArgs)
            Catch
            End Try

            ' A handler cancels by setting Cancel on the shared args. The scene lookup then stays
            ' unchanged and no After event is raised.
            If objManagerEventArgs.Cancel Then
                objManagerEventArgs = Nothing
                Return
            Else
                mobjSceneManager = objManagerEventArgs.NewValue
                objManagerEventArgs = Nothing
            End If

            Try
                RaiseEvent AfterSceneManagerChange(Me, New SceneLookUpEventArgs(mobjSceneManager))
            Catch
            End Try
        End Set
    End Property

    Public Property Organizer() As IOrganizer
        Get
            Return mobjOrganizer
        End Get
        Set(ByVal organize As IOrganizer)
            Dim objOrganizeEventArgs As New OrganizerChangeEventArgs(mobjOrganizer, organize)
            Try
                RaiseEvent BeforeOrganizerChange(Me, objOrganizeEventArgs)
            Catch
            End Try

            If objOrganizeEventArgs.Cancel Then
                objOrganizeEventArgs = Nothing
                Return
            Else
                mobjOrganizer = objOrganizeEventArgs.NewValue
                objOrganizeEventArgs = Nothing
            End If

            Try
                RaiseEvent AfterOrganizerChange(Me, New OrganizerEventArgs(mobjOrganizer))
            Catch
            End Try
        End Set
    End Property

    Public Property Position() As VectorObject
        Get
            Return mobjPosition
        End Get
        Set(ByVal value As VectorObject)
            ' Nothing is replaced before the events are raised, so handlers see a default
            ' VectorObject as the proposed position rather than Nothing.
            If value Is Nothing Then
                value = New VectorObject
            End If

            Dim objBoundsChangeEventArgs As New VectorObjectChangeEventArgs(mobjPosition, value)
            Try
                RaiseEvent BeforePositionChange(Me, objBoundsChangeEventArgs)
            Catch

            End Try
            If objBoundsChangeEventArgs.Cancel Then
                objBoundsChangeEventArgs = Nothing
                Return
            Else
                ' The setter stores the args' NewValue rather than value, so the stored object is
                ' whatever the args hold after BeforePositionChange returns.
                mobjPosition = objBoundsChangeEventArgs.NewValue
                objBoundsChangeEventArgs = Nothing
            End If

            Try
                RaiseEvent AfterPositionChange(Me, New VectorObjectEventArgs(mobjPosition))
            Catch
            End Try
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            ' Unlike Position, a Nothing name is not replaced before the events are raised.
            Dim objNameChangeEventArgs As New IndexStringChangeEventArgs(mstrName, value)
            Try
                RaiseEvent BeforeNameChange(Me, objNameChangeEventArgs)
            Catch
            End Try
            If objNameChangeEventArgs.Cancel Then
                objNameChangeEventArgs = Nothing
                Return
            Else
                mstrName = objNameChangeEventArgs.NewValue
                objNameChangeEventArgs = Nothing
            End If

            Try
                RaiseEvent AfterNameChange(Me, New StringEventArgs(mstrName))
            Catch
            End Try
        End Set
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The brush list is emptied before it is dropped, and the brushes themselves are
                ' not disposed here.
                mobjBrushes.Clear()
                mobjBrushes = Nothing
                mobjPosition = Nothing
                mobjEngine = Nothing
                If mobjSceneManager IsNot Nothing Then
                    ' The scene lookup is the only held object disposed here, while the organizer
                    ' and engine references are only released.
                    mobjSceneManager.Dispose()
                End If
                mobjSceneManager = Nothing
                mobjOrganizer = Nothing
            End If
        End If
        ' This flag is set outside the disposing check, so a call with disposing False also marks
        ' the layer disposed and makes later calls do nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
