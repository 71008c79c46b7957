' Raises CheckResolution with the caller's own argument object, so handlers can answer through it;
' handler exceptions are swallowed.
Partial Public Class Events

    Public Event CheckResolution(ByVal sender As Object, ByVal e As ResolutionEventArgs)
    Protected Friend Sub DoCheckResolution(ByVal sender As Object, ByVal e As ResolutionEventArgs)
        Try
            RaiseEvent CheckResolution(sender, e)
        Catch ex As Exception

        End Try
    End Sub

End Class
