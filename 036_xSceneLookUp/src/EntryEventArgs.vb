''' <summary>
''' Carries one entry alongside the inherited Cancel flag that a handler can set.
''' </summary>
<CLSCompliant(True)> Public Class EntryEventArgs
  Inherits System.ComponentModel.CancelEventArgs
  Protected Friend msngValue As IEntry
  Public Property Value As IEntry
    Get
      Return msngValue
    End Get
    Set(value As IEntry)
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
  ''' The entry lands in Value, and Cancel keeps the false default of the parameterless base
  ''' constructor.
  ''' </summary>
  Public Sub New(NewValue As IEntry)
    Me.New()
    Me.Value = NewValue
  End Sub
  Public Sub New(Cancel As Boolean, NewValue As IEntry)
    Me.New(Cancel)
    Me.Value = NewValue
  End Sub
End Class
