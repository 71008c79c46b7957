''' <summary>
''' Provides data for the <see cref="E:System.EventHandler"/> that handles notification whenever an object's value is about to change.
''' </summary>
''' <typeparam name="TValue">The object's type.</typeparam>
Public Class ValueChangedEventArgs(Of TValue)
    Inherits ComponentModel.CancelEventArgs

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the object's value before the change.
    ''' </summary>
    ''' <value>The object's value before the change .</value>
    Public Property OldValue As TValue
        Get
            ' Friend code can write msngOldValue directly, and this getter returns whatever is
            ' stored there.
            Return msngOldValue
        End Get
        Set(ByVal value As TValue)
            ' Storing the value raises no event and leaves Cancel unchanged.
            msngOldValue = value
        End Set
    End Property
    ''' <summary>
    ''' Gets of sets the object's value after the change.
    ''' </summary>
    ''' <value>The object's value after the change.</value>
    Public Property NewValue As TValue
        Get
            Return msngNewValue
        End Get
        Set(ByVal value As TValue)
            msngNewValue = value
        End Set
    End Property
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Stores the object's value before the change.
    ''' </summary>
    Protected Friend msngOldValue As TValue

    ''' <summary>
    ''' Stores the object's value after the change.
    ''' </summary>
    Protected Friend msngNewValue As TValue
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueChangedEventArgs(Of TValue)"/> class.
    ''' </summary>
    Public Sub New()
        ' Cancel starts as False, so a handler must set it to True to veto the change.
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueChangedEventArgs(Of TValue)"/> class.
    ''' </summary>
    ''' <param name="Cancel">Indicates wheter the value change shall be canceled.</param>
    Public Sub New(ByVal Cancel As Boolean)
        ' Passing True creates the arguments already cancelled, and a handler may still set Cancel
        ' back to False.
        MyBase.New(Cancel)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueChangedEventArgs(Of TValue)"/> class.
    ''' </summary>
    ''' <param name="OldValue">The object's value before the change.</param>
    ''' <param name="NewValue">The object's value after the change.</param>
    Public Sub New(ByVal OldValue As TValue, ByVal NewValue As TValue)
        ' Chaining to the parameterless constructor means Cancel is False before both values are
        ' stored.
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueChangedEventArgs(Of TValue)"/> class.
    ''' </summary>
    ''' <param name="Cancel">Indicates wheter the value change shall be canceled.</param>
    ''' <param name="OldValue">The object's value before the change.</param>
    ''' <param name="NewValue">The object's value after the change.</param>
    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As TValue, ByVal NewValue As TValue)
        ' The base class sets Cancel first, and storing the two values afterwards does not alter
        ' it.
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
#End Region

End Class
