''' <summary>
''' Typed collection of Controller objects that creates and registers controllers and updates them
''' together.
''' </summary>
Public Class ControllerManager
    Inherits CommonBaseTypes.GenericCollection(Of Controller)

    Public Function CreateController(ByVal source As IControllerValue, ByVal destination As IControllerValue, ByVal [function] As IControllerFunction) As Controller
        Dim objNewController As Controller
        objNewController = New Controller(source, destination, [function])
        Me.Add(objNewController)
        Return objNewController
    End Function
    Public Sub UpdateAll()
        Dim objController As Controller

        ' The upper bound is read once, so controllers added during this pass are updated only on
        ' the next call.
        For intIndex As Integer = 0 To Me.Count - 1
            objController = Me.Item(intIndex)
            objController.Update()
        Next
    End Sub

End Class
