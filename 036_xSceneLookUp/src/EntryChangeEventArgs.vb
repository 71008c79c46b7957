''' <summary>
''' Carries an old and a new entry for a change, with the inherited Cancel flag a handler can set;
''' each value constructor runs a base constructor before storing both entries through the
''' properties.
''' </summary>
<CLSCompliant(True)> Public Class EntryChangeEventArgs : Inherits System.ComponentModel.CancelEventArgs

  Protected Friend msngOldValue As IEntry
  Public Property OldValue As IEntry
    Get
      Return msngOldValue
    End Get
    Set(value As IEntry)
      msngOldValue = value
    End Set
  End Property

  Protected Friend msngNewValue As IEntry
  Public Property NewValue As IEntry
    Get
      Return msngNewValue
    End Get
    Set(value As IEntry)
      msngNewValue = value
    End Set
  End Property


  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub
  Public Sub New(OldValue As IEntry, NewValue As IEntry)
    Me.New()
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
  ''' <summary>
  ''' Cancel is set by the base constructor before either entry is assigned.
  ''' </summary>
  Public Sub New(Cancel As Boolean, OldValue As IEntry, NewValue As IEntry)
    Me.New(Cancel)
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
End Class
