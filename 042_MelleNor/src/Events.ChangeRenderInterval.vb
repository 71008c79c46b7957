' Raises a cancellable event carrying the old and new render interval and returns whether a
' handler set Cancel; if raising throws, the function returns the default False.
Partial Public Class Events
    Public Event ChangeRenderInterval(ByVal sender As Object, ByVal e As RenderIntervalEventArgs)
    Protected Friend Function DoChangeRenderInterval(ByVal sender As Object, ByVal OldValue As Integer, ByVal NewValue As Integer) As Boolean
        Try
            Dim e As New RenderIntervalEventArgs(OldValue, NewValue)
            RaiseEvent ChangeRenderInterval(sender, e)
            Dim blnTmpCancel As Boolean = e.Cancel
            e = Nothing
            Return blnTmpCancel
        Catch ex As Exception

        End Try
    End Function
End Class
