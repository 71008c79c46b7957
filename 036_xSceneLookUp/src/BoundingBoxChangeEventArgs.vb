''' <summary>
''' Carries an old and a new bounding box for a change, plus the inherited Cancel flag a handler can
''' set to veto it; the value constructors chain to a base constructor before assigning both boxes.
''' </summary>
<CLSCompliant(True)> Public Class BoundingBoxChangeEventArgs : Inherits System.ComponentModel.CancelEventArgs

    ''' <summary>
    ''' Protected Friend, so subclasses and code in this assembly can set it directly, skipping the
    ''' property.
    ''' </summary>
    Protected Friend msngOldValue As IBoundingBox
    Public Property OldValue As IBoundingBox
      Get
        Return msngOldValue
      End Get
      Set(value As IBoundingBox)
            msngOldValue = value
        End Set
    End Property

    Protected Friend msngNewValue As IBoundingBox
    Public Property NewValue As IBoundingBox
        Get
            Return msngNewValue
        End Get
        Set(value As IBoundingBox)
            msngNewValue = value
        End Set
    End Property


    Public Sub New()
        MyBase.New()
  End Sub
  Public Sub New(Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub
  Public Sub New(OldValue As IBoundingBox, NewValue As IBoundingBox)
    Me.New()
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
  Public Sub New(Cancel As Boolean, OldValue As IBoundingBox, NewValue As IBoundingBox)
    Me.New(Cancel)
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
End Class
