' Raises a cancellable event carrying the old and new renderer and returns the handlers' Cancel
' flag; an exception while raising is swallowed and yields False.
Partial Public Class Events


    Public Event ChangeRenderer(ByVal sender As Object, ByVal e As RendererEventArgs)
    Protected Friend Function DoChangeRenderer(ByVal sender As Object, ByVal OldValue As IRender, ByVal NewValue As IRender) As Boolean
        Try
            Dim e As New RendererEventArgs(OldValue, NewValue)
            RaiseEvent ChangeRenderer(sender, e)
            Dim blnTmpCancel As Boolean = e.Cancel
            e = Nothing
            Return blnTmpCancel
        Catch ex As Exception

        End Try
    End Function

End Class
