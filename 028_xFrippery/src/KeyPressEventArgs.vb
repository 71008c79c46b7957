''' <summary>
''' Extends the Windows Forms key-press arguments with an ID string whose setter runs a cancellable
''' change sequence. The setter builds a StringChangeEventArgs from the old and proposed values and
''' raises BeforeIDChange. Unless a handler sets Cancel, it stores that object's NewValue rather
''' than the value argument, then raises AfterIDChange with the stored ID. Exceptions thrown by
''' handlers of either event are caught and ignored. The ID-taking constructor sets the field
''' directly, raising neither event.
''' </summary>
Public Class KeyPressEventArgs
    Inherits System.Windows.Forms.KeyPressEventArgs

    ' Fields
    ' -------------------------
    Public Event BeforeIDChange(ByVal sender As Object, ByVal e As CommonEventArgs.StringChangeEventArgs)
    Public Event AfterIDChange(ByVal sender As Object, ByVal e As CommonEventArgs.StringEventArgs)
    Protected Friend mstrID As String = String.Empty

    ' Constructor
    ' --------------------------------
    Public Sub New(ByVal keychar As Char)
        MyBase.New(keychar)
    End Sub
    Public Sub New(ByVal ID As String, ByVal keychar As Char)
        MyBase.New(keychar)
        mstrID = ID
    End Sub

    ' Properties
    ' --------------------------------
    Public Property ID() As String
        Get
            Return mstrID
        End Get
        Set(ByVal value As String)
            Dim sc As CommonEventArgs.StringChangeEventArgs
            sc = New CommonEventArgs.StringChangeEventArgs(mstrID, value)
            Try
                RaiseEvent BeforeIDChange(Me, sc)
            Catch
                ' Do Nothing
            End Try
            If sc.Cancel Then
                sc = Nothing
            Else
                ' Call the Change...
                mstrID = sc.NewValue
                sc = Nothing
                ' Call the After Event...
                Try
                    RaiseEvent AfterIDChange(Me, New CommonEventArgs.StringEventArgs(mstrID))
                Catch ex As Exception
                    ' Do Nothing
                End Try
            End If
        End Set
    End Property


End Class
