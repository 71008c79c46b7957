Public Partial Class Events
    Inherits IxdaTra.Events

End Class
