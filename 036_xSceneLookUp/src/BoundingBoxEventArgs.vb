''' <summary>
''' Carries one bounding box alongside the inherited Cancel flag that a handler can set.
''' </summary>
<CLSCompliant(True)> Public Class BoundingBoxEventArgs
  Inherits System.ComponentModel.CancelEventArgs
  Protected Friend msngValue As IBoundingBox
  Public Property Value As IBoundingBox
    Get
      Return msngValue
    End Get
    Set(value As IBoundingBox)
            msngValue = value
        End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub
  ''' <summary>
  ''' The box lands in Value, and Cancel keeps the false default of the parameterless base
  ''' constructor.
  ''' </summary>
  Public Sub New(NewValue As IBoundingBox)
    Me.New()
    Me.Value = NewValue
  End Sub
  Public Sub New(Cancel As Boolean, NewValue As IBoundingBox)
    Me.New(Cancel)
    Me.Value = NewValue
  End Sub
End Class
