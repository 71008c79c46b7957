Option Explicit On
Option Strict On

Imports CommonEventArgs

''' <summary>
''' Actor with a name and mesh ID; each setter raises a cancelable Before event, then an After
''' event.
''' </summary>
<CLSCompliant(True)> Public Class Player
    Inherits Actor

#Region "Events"
    Public Event BeforeNameChange(ByVal sender As Object, ByVal e As StringChangeEventArgs)
    Public Event AfterNameChange(ByVal sender As Object, ByVal e As StringEventArgs)
    Public Event BeforeMeshIDChange(ByVal sender As Object, ByVal e As StringChangeEventArgs)
    Public Event AfterMeshIDChange(ByVal sender As Object, ByVal e As StringEventArgs)
#End Region


#Region "Variables"
    ''' <summary>
    ''' Store the name of our Mesh file here.
    ''' </summary>
    Protected Friend mstrMeshID As String

    ''' <summary>
    ''' Stores the name of this player.
    ''' </summary>
    Protected Friend mstrName As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets/Sets the name of our player.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            ' Handlers see the old and new name; the stored name is read back from e.NewValue.
            Dim e As New StringChangeEventArgs(mstrName, Value)

            'raise our event, if necessary.
            Try
                ' Exceptions are swallowed: a throwing handler skips any later handlers but does
                ' not block the change; only Cancel does.
                RaiseEvent BeforeNameChange(Me, e)
            Catch
                'ignore errors wihin the event.
            End Try

            'see if we should exit out.
            If e.Cancel = True Then
                e = Nothing
                ' Cancelled: the name is unchanged and AfterNameChange is not raised.
                Exit Property
            End If

            'set the new value.
            mstrName = e.NewValue
            e = Nothing

            'raise our event, if necessary
            Try
                ' Raised even when the new name equals the old one, since no comparison is made.
                RaiseEvent AfterNameChange(Me, New StringEventArgs(mstrName))
            Catch
                'ignore errors within the events.
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Gets/Sets the MeshID to be used.
    ''' </summary>
    Public Property MeshID() As String
        Get
            Return mstrMeshID
        End Get
        Set(ByVal Value As String)
            ' Pass our current value, and the new value we will use into Event Arguments
            Dim e As New StringChangeEventArgs(mstrMeshID, Value)

            ' try to raise our event.
            Try
                ' Same rules as Name: exceptions are swallowed and only Cancel stops the change.
                RaiseEvent BeforeMeshIDChange(Me, e)
            Catch
                ' ignore errors within the events code.
            End Try

            ' see if we should cancel our mesh ID change.
            If e.Cancel = True Then
                e = Nothing 'clear our reference.
                ' Cancelled: the mesh ID is unchanged and AfterMeshIDChange is not raised.
                Exit Property
            End If

            ' change our mesh ID.
            mstrMeshID = e.NewValue

            e = Nothing ' clear our reference.

            ' try to raise our events.
            Try
                ' Carries the stored value, which is e.NewValue, and fires even if it is
                ' unchanged.
                RaiseEvent AfterMeshIDChange(Me, New StringEventArgs(mstrMeshID))
            Catch
                ' ignore errors in the events code.
            End Try
        End Set
    End Property

#End Region

#Region "Methods"

#End Region

End Class
