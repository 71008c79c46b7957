Option Explicit On
Option Strict On

Imports xSceneLookUp

''' <summary>
''' Loads every entry from its organizer in one pass, with a cancelable organizer change.
''' </summary>
Public Class OneTimeSceneRetriever

    ''' <summary>
    ''' Raised before the Organizer property is changed.
    ''' </summary>
    Public Event BeforeOrganizerChange(ByVal sender As Object, ByVal e As OrganizerChangeEventArgs)

    ''' <summary>
    ''' Raised after the Organizer property has changed.
    ''' </summary>
    Public Event AfterOrganizerChange(ByVal sender As Object, ByVal e As OrganizerEventArgs)

#Region "Variables"
    Protected Friend mobjOrganizer As IOrganizer

    ''' <summary>
    ''' Process clears this list, then replaces it with the list the organizer returns.
    ''' </summary>
    Protected Friend mobjItems As New List(Of IEntry)
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets/Sets a reference to the Organizer this Retriever will use.
    ''' </summary>
    Public Property Organizer() As IOrganizer
        Get
            Return mobjOrganizer
        End Get
        Set(ByVal Value As IOrganizer)
            ' Handlers see the old and new organizer; the stored value is read back from
            ' e.NewValue.
            Dim e As New OrganizerChangeEventArgs(mobjOrganizer, Value)

            'raise our event if necessary.
            Try
                ' Handler exceptions are swallowed: a throwing handler skips any later handlers
                ' but does not stop the change; only Cancel does.
                RaiseEvent BeforeOrganizerChange(Me, e)
            Catch
                'ignore errors within the events.
            End Try

            'if they cancel, then exit out.
            If e.Cancel = True Then
                e = Nothing
                ' Cancelled: the organizer is unchanged and AfterOrganizerChange is not raised.
                Exit Property
            End If

            'set the new reference.
            mobjOrganizer = e.NewValue

            e = Nothing

            'raise our event if necessary.
            Try
                RaiseEvent AfterOrganizerChange(Me, New OrganizerEventArgs(mobjOrganizer))
            Catch
                'ignore errors within the events.
            End Try

        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Retrieves all Items that exist.
    ''' </summary>
    Public Sub Process()

        'clear our items reference.
        mobjItems.Clear()

        'make sure we have a reference.
        If mobjOrganizer Is Nothing Then
            ' With no organizer the list stays empty instead of keeping earlier results.
            Exit Sub
        End If

        'retrieve all of our items.
        mobjItems = mobjOrganizer.GetAllEntries()

    End Sub
#End Region

End Class
