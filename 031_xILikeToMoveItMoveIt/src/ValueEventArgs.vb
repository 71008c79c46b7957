''' <summary>
''' ProviDes data for the <see cref="E:System.EventHandler"/> that handles notification whenever an objects value has changed.
''' </summary>
''' <typeparam name="TValue">The object's type.</typeparam>
Public Class ValueEventArgs(Of TValue)
    Inherits ComponentModel.CancelEventArgs

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the object's new value. 
    ''' </summary>
    ''' <value>The object's new value.</value>
    Public Property Value As TValue
        Get
            Return msngValue
        End Get
        Set(ByVal value As TValue)
            ' Friend code can also write msngValue directly without going through this setter.
            msngValue = value
        End Set
    End Property
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Stores the object's new value.
    ''' </summary>
    Protected Friend msngValue As TValue
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueEventArgs(Of TValue)"/> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueEventArgs(Of TValue)"/> class.
    ''' </summary>
    ''' <param name="Cancel">Cancel an event, if possible.</param>
    Public Sub New(ByVal Cancel As Boolean)
        ' These arguments report a change that has already been made, so whether a True Cancel has
        ' any effect depends on the code that raises the event.
        MyBase.New(Cancel)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueEventArgs(Of TValue)"/> class.
    ''' </summary>
    ''' <param name="NewValue">The object's new value.</param>
    Public Sub New(ByVal NewValue As TValue)
        ' Cancel stays False here and only Value is set.
        Me.New()
        Me.Value = NewValue
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueEventArgs(Of TValue)"/> class.
    ''' </summary>
    ''' <param name="Cancel">Cancel an event, if possible.</param>
    ''' <param name="NewValue">The object's new value.</param>
    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue)
        ' Cancel is stored by the base class before Value, and setting Value does not change it.
        Me.New(Cancel)
        Me.Value = NewValue
    End Sub
#End Region

End Class
