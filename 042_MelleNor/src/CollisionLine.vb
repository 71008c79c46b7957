' Holds a line segment as a start vector and an end vector, and lets outside code veto a change to
' either endpoint. Each setter raises a Before event carrying the old and new values. Unless a
' handler set Cancel, it stores the args' NewValue and then raises an After event with the stored
' vector.
Imports CommonBaseTypes

Public Class CollisionLine
    Inherits BaseEntity

    Public Event BeforeStartPoint(ByVal sender As Object, ByVal e As VectorChangeEventArgs)
    Public Event AfterStartPoint(ByVal sender As Object, ByVal e As VectorEventArgs)
    Public Event BeforeEndPoint(ByVal sender As Object, ByVal e As VectorChangeEventArgs)
    Public Event AfterEndPoint(ByVal sender As Object, ByVal e As VectorEventArgs)

    Private mobjStartPoint As Vector = Nothing
    Private mobjEndPoint As Vector = Nothing

    Public Property StartPoint() As Vector
        Get
            Return mobjStartPoint
        End Get
        Set(ByVal newPoint As Vector)
            ' The args pair the current point with the proposed one. If a handler throws, the
            ' exception is discarded, and the change is decided only by Cancel.
            Dim objStartPointEventArgs As New VectorChangeEventArgs(mobjStartPoint, newPoint)
            Try
                RaiseEvent BeforeStartPoint(Me, objStartPointEventArgs)
            Catch
            End Try

            If objStartPointEventArgs.Cancel Then
                objStartPointEventArgs = Nothing
                Return
            Else
                ' NewValue is read back from the args rather than from newPoint, so whatever the
                ' args hold after the handlers have run is what gets stored.
                mobjStartPoint = objStartPointEventArgs.NewValue
                objStartPointEventArgs = Nothing
            End If

            Try
                RaiseEvent AfterStartPoint(Me, New VectorEventArgs(mobjStartPoint))
            Catch
            End Try
        End Set
    End Property

    Public Property EndPoint() As Vector
        Get
            Return mobjEndPoint
        End Get
        Set(ByVal newPoint As Vector)
            ' This follows the same veto sequence as StartPoint, applied to the end vector.
            Dim objEndPointEventArgs As New VectorChangeEventArgs(mobjEndPoint, newPoint)
            Try
                RaiseEvent BeforeEndPoint(Me, objEndPointEventArgs)
            Catch
            End Try

            If objEndPointEventArgs.Cancel Then
                objEndPointEventArgs = Nothing
                Return
            Else
                mobjEndPoint = objEndPointEventArgs.NewValue
                objEndPointEventArgs = Nothing
            End If

            Try
                RaiseEvent AfterEndPoint(Me, New VectorEventArgs(mobjEndPoint))
            Catch
            End Try
        End Set
    End Property
End Class
