''' <summary>
''' Takes raw Windows Forms mouse and key events and raises them again as this class's own events,
''' with newly built argument objects. For mouse events it asks each top-level control in
''' mobjControls, in collection order, to hit-test the point. The first hit that is visible and has
''' a name gets the event, with its position changed to that control's coordinates. DoMouseDown
''' remembers the button and the control's name, and DoMouseUp checks them to decide whether to
''' raise Click, then clears them. Any exception thrown by an event handler is caught and dropped,
''' so input handling carries on.
''' </summary>
Public Class InputHandler
    Implements IControlEvents
    Implements IDisposable

#Region " API "

    Public Event Click(ByVal sender As Object, ByVal e As MouseEventArgs) Implements IControlEvents.Click
    Public Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Implements IControlEvents.KeyDown
    Public Event KeyPressed(ByVal sender As Object, ByVal e As KeyPressEventArgs) Implements IControlEvents.KeyPressed
    Public Event KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Implements IControlEvents.KeyUp
    Public Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Implements IControlEvents.MouseDown
    Public Event MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Implements IControlEvents.MouseMove
    Public Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Implements IControlEvents.MouseUp

    '''<summary>
    ''' An array of controls this control contains.
    '''</summary>
    Public Property Controls() As ControlCollection
        Get
            Return mobjControls
        End Get
        Set(ByVal value As ControlCollection)
            ' Setting Nothing makes every mouse method return at once; the key methods are not
            ' affected.
            mobjControls = value
        End Set
    End Property

    Public Sub DoMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mobjControls Is Nothing Then
            Exit Sub
        End If
        ' Only the first top-level control whose hit-test passes gets the press. Controls later in
        ' the collection are never asked, even when they overlap the point.
        For Each control As Control In mobjControls
            Dim controlObjectFound As Control = control.GetControlFromPoint(e.X, e.Y)
            'Make sure that there is actually a control obhect found before passing it the event.
            If (Not controlObjectFound Is Nothing) AndAlso (controlObjectFound.Visible) AndAlso (controlObjectFound.Name <> String.Empty) Then
                Try
                    ' CInt uses banker's rounding, so 12.5 becomes 12 and 13.5 becomes 14.
                    Dim controlPoint As PointF = controlObjectFound.PointToClient(New PointF(e.X, e.Y))
                    ' The press is recorded before RaiseEvent, so a handler that throws still
                    ' leaves the press in place for DoMouseUp to match.
                    mobjMouseButtonDown = e.Button
                    mobjMouseButtonDownOnControlID = controlObjectFound.Name
                    RaiseEvent MouseDown(sender, New MouseEventArgs(controlObjectFound, e.Button, e.Clicks, CInt(controlPoint.X), CInt(controlPoint.Y), e.Delta))
                Catch
                End Try
                ' The loop stops here even when the Try failed, so a failed conversion does not
                ' pass the press to another control.
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the same hit-test as DoMouseDown but leaves the recorded press alone. Moving over empty
    ''' space or over controls with no name raises nothing.
    ''' </summary>
    Public Sub DoMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mobjControls Is Nothing Then
            Exit Sub
        End If
        For Each control As Control In mobjControls
            Dim controlObjectFound As Control = control.GetControlFromPoint(e.X, e.Y)
            'Make sure that there is actually a control obhect found before passing it the event.
            If (Not controlObjectFound Is Nothing) AndAlso (controlObjectFound.Visible) AndAlso (controlObjectFound.Name <> String.Empty) Then
                Try
                    Dim controlPoint As PointF = controlObjectFound.PointToClient(New PointF(e.X, e.Y))
                    RaiseEvent MouseMove(sender, New MouseEventArgs(controlObjectFound, e.Button, e.Clicks, CInt(controlPoint.X), CInt(controlPoint.Y), e.Delta))
                Catch
                End Try
                Exit For
            End If
        Next
    End Sub

    Public Sub DoMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mobjControls Is Nothing Then
            Exit Sub
        End If
        For Each control As Control In mobjControls
            Dim controlObjectFound As Control = control.GetControlFromPoint(e.X, e.Y)
            'Make sure that there is actually a control obhect found before passing it the event.
            If (Not controlObjectFound Is Nothing) AndAlso (controlObjectFound.Visible) AndAlso (controlObjectFound.Name <> String.Empty) Then
                Dim controlPoint As PointF = controlObjectFound.PointToClient(New PointF(e.X, e.Y))
                ' The same argument object is passed to both MouseUp and Click.
                Dim mouseEventArgs As New MouseEventArgs(controlObjectFound, e.Button, e.Clicks, CInt(controlPoint.X), CInt(controlPoint.Y), e.Delta)
                Try
                    RaiseEvent MouseUp(sender, mouseEventArgs)
                Catch
                End Try
                ' Click needs the same button and the same control name as the last DoMouseDown.
                ' For example, a left press on "OK" and a right release on "OK" give no Click. A
                ' left press on "OK" and a left release on "Cancel" raise MouseUp for Cancel but
                ' no Click. The match is by Name, so two controls with the same name count as one.
                If mobjMouseButtonDown = e.Button Then
                    If mobjMouseButtonDownOnControlID = controlObjectFound.Name Then
                        Try
                            RaiseEvent Click(sender, mouseEventArgs)
                        Catch ex As Exception
                        End Try
                    End If
                End If
                Exit For
            End If
        Next
        ' The reset runs even when no control was hit. Releasing over empty space therefore
        ' cancels the pending press.
        mobjMouseButtonDown = MouseButtons.None
        mobjMouseButtonDownOnControlID = String.Empty
    End Sub

    ''' <summary>
    ''' Key events are not hit-tested against controls, and only e.KeyCode is copied into the new
    ''' arguments.
    ''' </summary>
    Public Sub DoKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            RaiseEvent KeyDown(sender, New KeyEventArgs(e.KeyCode))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only e.KeyChar is copied into the new arguments.
    ''' </summary>
    Public Sub DoKeyPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            RaiseEvent KeyPressed(sender, New KeyPressEventArgs(e.KeyChar))
        Catch
        End Try
    End Sub

    Public Sub DoKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            RaiseEvent KeyUp(sender, New KeyEventArgs(e.KeyCode))
        Catch
        End Try
    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' Starts as an empty collection, so a handler made with the empty constructor works and simply
    ''' finds no hits.
    ''' </summary>
    Protected Friend mobjControls As New ControlCollection
    ''' <summary>
    ''' MouseButtons.None here, together with an empty name below, means no press is waiting for a
    ''' release.
    ''' </summary>
    Private mobjMouseButtonDown As MouseButtons = MouseButtons.None
    Private mobjMouseButtonDownOnControlID As String = String.Empty

#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second call does nothing. Dispose only drops the collection reference, so mouse
        ' methods return early afterwards while key events are still raised.
        If Not Me.disposedValue Then
            If disposing Then
                mobjControls = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

    '''<summary>
    ''' Creates an instance of InputHandler.
    '''</summary>
    Public Sub New()

    End Sub

    '''<summary>
    ''' Creates an instance of InpputHandler using the specified collection of controls.
    '''</summary>
    Public Sub New(ByVal Controls As ControlCollection)
        ' The collection is stored as given; passing Nothing turns every mouse method into a
        ' no-op.
        mobjControls = Controls
    End Sub

End Class
