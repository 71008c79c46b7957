Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Drawing

Partial Public Class xFrippery
   Public Event Click As ClickEventHandler
   Public Event MouseDown As MouseDownEventHandler
   Public Event MouseMove As MouseMoveEventHandler
   Public Event MouseUp As MouseUpEventHandler
   Public Event KeyUp As KeyUpEventHandler
   Public Event KeyDown As KeyDownEventHandler
   Public Event KeyPressed As KeyPressedEventHandler

   Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
   Public Delegate Sub KeyDownEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
   Public Delegate Sub KeyPressedEventHandler(ByVal sender As Object, ByVal e As KeyPressEventArgs)
   Public Delegate Sub KeyUpEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
   ''' <summary>
   ''' MouseEventArgs here is the type built with the control as its first argument, not the
   ''' System.Windows.Forms type the Do methods receive.
   ''' </summary>
   Public Delegate Sub MouseDownEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
   Public Delegate Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
   Public Delegate Sub MouseUpEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)

   ' To be called by Windows when a mouse button is pressed over a control
   Overloads Public Sub DoMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
      Dim pntClient As PointF
      Dim ctrlOver As Control

      ' For each of our top-level components, check to see if the mouse is over it
      For Each Item As Control In mobjControls
         ' If not over this component, try its children, and so on.
         ctrlOver = Item.GetControlFromPoint(e.X, e.Y)
         ' The first top-level control in collection order whose hit test gives a visible control
         ' wins; a hidden result lets the search go on to the next top-level control.
         If ctrlOver IsNot Nothing AndAlso ctrlOver.Visible Then
            Try
               pntClient = ctrlOver.PointToClient(New PointF(e.X, e.Y))

               ' CInt rounds halves to even, so a client X of 12.5 becomes 12 and 13.5 becomes 14.
               ' Sender passes through unchanged; the args carry the control.
               RaiseEvent MouseDown(sender, New MouseEventArgs(ctrlOver, e.Button, e.Clicks, CInt(pntClient.X), CInt(pntClient.Y), e.Delta))
            Catch ex As Exception
               System.Diagnostics.Trace.WriteLine("DoMouseDown: " & ex.ToString())
            End Try
            ' Leaving even after a caught exception means at most one MouseDown per press, and
            ' a failing handler never shifts the event to another control.
            Exit For
         End If
      Next Item
   End Sub

   ' To be called by Windows when the mouse moves over a control
   Overloads Public Sub DoMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
      Dim pntClient As PointF
      Dim ctrlOver As Control

      ' For each of our top-level components, check to see if the mouse is over it
      For Each Item As Control In mobjControls
         ' If not over this component, try its children, and so on.
         ctrlOver = Item.GetControlFromPoint(e.X, e.Y)
         If ctrlOver IsNot Nothing AndAlso ctrlOver.Visible Then
            Try
               pntClient = ctrlOver.PointToClient(New PointF(e.X, e.Y))

               ' Raised only while the pointer is over a visible control; over no control, nothing
               ' is raised.
               RaiseEvent MouseMove(sender, New MouseEventArgs(ctrlOver, e.Button, e.Clicks, CInt(pntClient.X), CInt(pntClient.Y), e.Delta))
            Catch ex As Exception
               System.Diagnostics.Trace.WriteLine("DoMouseMove: " & ex.ToString())
            End Try
            Exit For
         End If
      Next Item
   End Sub

   ' To be called by Windows when a mouse button is released over a control
   Overloads Public Sub DoMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
      Dim pntClient As PointF
      Dim ctrlOver As Control

      ' For each of our top-level components, check to see if the mouse is over it
      For Each Item As Control In mobjControls
         ' If not over this component, try its children, and so on.
         ctrlOver = Item.GetControlFromPoint(e.X, e.Y)
         If ctrlOver IsNot Nothing AndAlso ctrlOver.Visible Then
            Try
               pntClient = ctrlOver.PointToClient(New PointF(e.X, e.Y))

               RaiseEvent MouseUp(sender, New MouseEventArgs(ctrlOver, e.Button, e.Clicks, CInt(pntClient.X), CInt(pntClient.Y), e.Delta))
            Catch ex As Exception
               System.Diagnostics.Trace.WriteLine("DoMouseUp: " & ex.ToString())
            End Try
            Exit For
         End If
      Next Item
   End Sub

   ' To be called by Windows when a key is pressed
   Overloads Public Sub DoKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
   End Sub

   ' To be called by Windows when a key is pressed
   Overloads Public Sub DoKeyPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
   End Sub

   ' To be called by Windows when a key is released
   Overloads Public Sub DoKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
   End Sub
End Class
