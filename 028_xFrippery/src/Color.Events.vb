Option Explicit On
Option Strict On

' *******************************************************************************************************
' * Color event arguments
' *******************************************************************************************************
<CLSCompliant(True)> Public Class ColorEventArgs : Inherits System.ComponentModel.CancelEventArgs
   ' Field storage.
   Protected Friend msngValue As Color

   ' Create a default instance of this object.
   Public Sub New()
      MyBase.New()
   End Sub

   ' Create a ColorEventArgs object with the cancellation state property.
   Public Sub New(ByVal Cancel As Boolean)
      MyBase.New(Cancel)
   End Sub

   ' Create a ColorEventArgs object with the new Color value.
   Public Sub New(ByVal NewValue As Color)
      ' Chaining to the default constructor leaves Cancel at its CancelEventArgs default of False
      ' before the value is stored.
      Me.New()
      Me.Value = NewValue
   End Sub

   ' Create a ColorEventArgs object with the cancellation state property 
   ' and the new Color value.
   Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Color)
      Me.New(Cancel)
      Me.Value = NewValue
   End Sub

   ' Define an argument property to store the new Color value.
   Public Property Value() As Color
      Get
         ' Assigning to the property name sets the Get block's return value; it is not a recursive
         ' call.
         Value = msngValue
      End Get
      Set(ByVal vNewValue As Color)
         msngValue = vNewValue
      End Set
   End Property
End Class

' Create a ColorChangeEventArgs derived class.
<CLSCompliant(True)> Public Class ColorChangeEventArgs : Inherits System.ComponentModel.CancelEventArgs
   ' Field storage.
   Protected Friend msngOldValue As Color
   ''' <summary>
   ''' Old and new values are independent and both writable after construction; nothing here
   ''' requires them to differ.
   ''' </summary>
   Protected Friend msngNewValue As Color

   ' Create a default instance of this object.
   Public Sub New()
      MyBase.New()
   End Sub

   ' Create a ColorChangeEventArgs object with the cancellation state property.
   Public Sub New(ByVal Cancel As Boolean)
      MyBase.New(Cancel)
   End Sub

   ' Create a ColorChangeEventArgs object with the old and new Color values.
   Public Sub New(ByVal OldValue As Color, ByVal NewValue As Color)
      Me.New()
      Me.OldValue = OldValue
      Me.NewValue = NewValue
   End Sub

   ' Create a ColorChangeEventArgs object with the cancellation state property 
   ' and the old and new Color values.
   Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As Color, ByVal NewValue As Color)
      ' Cancel is set by the base constructor before either value, so the two assignments below
      ' cannot change it.
      Me.New(Cancel)
      Me.OldValue = OldValue
      Me.NewValue = NewValue
   End Sub

   ' Define properties to store the old and new Color values.
   Public Property OldValue() As Color
      Get
         OldValue = msngOldValue
      End Get
      Set(ByVal vNewValue As Color)
         msngOldValue = vNewValue
      End Set
   End Property

   Public Property NewValue() As Color
      Get
         NewValue = msngNewValue
      End Get
      Set(ByVal vNewValue As Color)
         msngNewValue = vNewValue
      End Set
   End Property
End Class
