' Defines event-argument classes that carry one value, or an old and a new value, for Boolean,
' Integer, Single, String, Color, RectangleF and SizeF data, plus generic forms that can also
' carry an Integer index or a key of any type. The Imports brings in CancelEventArgs, which
' sixteen of the classes derive from, so a raising method can pass an instance to its handlers and
' then read Cancel to decide whether to go ahead. BooleanEventArgs, RectangleFEventArgs,
' SingleEventArgs and SizeFEventArgs derive from Object and have no Cancel flag. Every class keeps
' its data in Protected Friend fields behind plain get/set properties, and its constructors chain:
' overloads taking Cancel reach MyBase.New(Cancel), the rest go through the parameterless New, and
' then the remaining arguments are stored. No constructor checks or compares its arguments, so
' equal old and new values, Nothing or out-of-range numbers are kept exactly as given.
Imports System.ComponentModel

''' <summary>
''' Carries a Boolean before and after a change so handlers can compare the two and set Cancel to
''' veto it; a default instance holds False, False and Cancel False.
''' </summary>
<CLSCompliant(True)> Public Class BooleanChangeEventArgs
    Inherits CancelEventArgs
    ''' <summary>
    ''' Protected Friend, so a subclass or any code in the same assembly can write this field
    ''' directly and skip the OldValue setter.
    ''' </summary>
    Protected Friend msngOldValue As Boolean
    Protected Friend msngNewValue As Boolean

    Public Property OldValue() As Boolean
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As Boolean)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As Boolean
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As Boolean)
            msngNewValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves both values at False and Cancel at False, the CancelEventArgs default.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets only the starting Cancel state; OldValue and NewValue stay False.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>
    ''' Chains to New() so Cancel starts False, then stores the pair through the property setters;
    ''' New(True, False) gives OldValue True and NewValue False.
    ''' </summary>
    Public Sub New(ByVal OldValue As Boolean, ByVal NewValue As Boolean)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    ''' <summary>
    ''' Lets the raiser preset Cancel, for example New(True, False, True) yields Cancel True,
    ''' OldValue False and NewValue True; handlers can still change Cancel before the raiser reads
    ''' it back.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As Boolean, ByVal NewValue As Boolean)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Unlike BooleanChangeEventArgs this class derives from Object, so it has no Cancel flag and only
''' hands one Boolean to handlers.
''' </summary>
<CLSCompliant(True)> Public Class BooleanEventArgs
    Protected Friend msngValue As Boolean

    Public Property Value() As Boolean
        Get
            Return msngValue
        End Get
        Set(ByVal Value As Boolean)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Chains to the empty constructor, then stores the argument in Value; a default instance holds
    ''' False.
    ''' </summary>
    Public Sub New(ByVal NewValue As Boolean)
        Me.New()
        Me.Value = NewValue
    End Sub
End Class

''' <summary>
''' Color is a structure, so a default instance holds Color.Empty in both values rather than
''' Nothing.
''' </summary>
<CLSCompliant(True)> Public Class ColorChangeEventArgs
    Inherits CancelEventArgs
    Protected Friend msngOldValue As System.Drawing.Color
    Protected Friend msngNewValue As System.Drawing.Color

    Public Property OldValue() As System.Drawing.Color
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As System.Drawing.Color)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As System.Drawing.Color
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As System.Drawing.Color)
            msngNewValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>
    ''' Chains to New() so Cancel starts False before both colors are stored.
    ''' </summary>
    Public Sub New(ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Single-color form that, unlike BooleanEventArgs, does derive from CancelEventArgs, so handlers
''' can veto through Cancel.
''' </summary>
<CLSCompliant(True)> Public Class ColorEventArgs
    Inherits CancelEventArgs
    Protected Friend msngValue As System.Drawing.Color

    Public Property Value() As System.Drawing.Color
        Get
            Return msngValue
        End Get
        Set(ByVal Value As System.Drawing.Color)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal NewValue As System.Drawing.Color)
        Me.New()
        Me.Value = NewValue
    End Sub

    ''' <summary>
    ''' Presets Cancel through New(Cancel), which reaches the base constructor, then stores the
    ''' color.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Drawing.Color)
        Me.New(Cancel)
        Me.Value = NewValue
    End Sub
End Class

''' <summary>
''' Generic old and new pair plus an Integer Index; T has no constraint, so for reference types the
''' values may be Nothing and for value types they default to zero-like values.
''' </summary>
<CLSCompliant(True)> Public Class IndexValueChangeEventArgs(Of T)
    Inherits CancelEventArgs
    Protected Friend msngOldValue As T
    Protected Friend msngNewValue As T
    ''' <summary>
    ''' Stays 0 when a constructor without an Index parameter is used, so 0 can mean either an unset
    ''' index or position zero.
    ''' </summary>
    Protected Friend mintIndex As Integer

    Public Property OldValue() As T
        Get
            Return msngOldValue
        End Get
        Set(ByVal value As T)
            msngOldValue = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return mintIndex
        End Get
        Set(ByVal value As Integer)
            mintIndex = value
        End Set
    End Property

    Public Property NewValue() As T
        Get
            Return msngNewValue
        End Get
        Set(ByVal value As T)
            msngNewValue = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal OldValue As T, ByVal NewValue As T)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As T, ByVal NewValue As T)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    ''' <summary>
    ''' Calls the base constructor directly instead of Me.New(Cancel), which has the same effect;
    ''' OldValue and NewValue keep the default of T, so New(False, 2) gives Index 2 with both values
    ''' at that default.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal Index As Integer)
        MyBase.New(Cancel)
        ' Writes the field rather than the Index property; the setter only assigns, so the result
        ' is identical.
        mintIndex = Index
    End Sub

    ''' <summary>
    ''' With T as String, New("a", "b", 4) gives OldValue "a", NewValue "b", Index 4 and Cancel
    ''' False.
    ''' </summary>
    Public Sub New(ByVal OldValue As T, ByVal NewValue As T, ByVal Index As Integer)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
        mintIndex = Index
    End Sub

    ''' <summary>
    ''' Fullest overload: presets Cancel through New(Cancel), then stores the pair and the index in
    ''' that order.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As T, ByVal NewValue As T, ByVal Index As Integer)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
        mintIndex = Index
    End Sub
End Class

''' <summary>
''' Generic single value plus an Integer Index, cancellable like the change form; Index is stored
''' without any range check.
''' </summary>
<CLSCompliant(True)> Public Class IndexValueEventArgs(Of TValue)
    Inherits CancelEventArgs
    Protected Friend mValue As TValue
    Protected Friend mintIndex As Integer

    Public Property Index() As Integer
        Get
            Return mintIndex
        End Get
        Set(ByVal value As Integer)
            mintIndex = value
        End Set
    End Property

    Public Property Value() As TValue
        Get
            Return mValue
        End Get
        Set(ByVal value As TValue)
            mValue = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal NewValue As TValue)
        Me.New()
        Me.Value = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue)
        Me.New(Cancel)
        Me.Value = NewValue
    End Sub

    ''' <summary>
    ''' Sets only Cancel and Index; Value keeps the default of TValue.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal Index As Integer)
        MyBase.New(Cancel)
        mintIndex = Index
    End Sub

    ''' <summary>
    ''' With TValue as Integer, New(9, 1) gives Value 9, Index 1 and Cancel False.
    ''' </summary>
    Public Sub New(ByVal NewValue As TValue, ByVal Index As Integer)
        Me.New()
        Me.Value = NewValue
        mintIndex = Index
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue, ByVal Index As Integer)
        Me.New(Cancel)
        Me.Value = NewValue
        mintIndex = Index
    End Sub
End Class

''' <summary>
''' Integer before and after a change; New(True, 3, 7) produces Cancel True, OldValue 3 and NewValue
''' 7, and a handler may read the difference of 4 to judge the change.
''' </summary>
<CLSCompliant(True)> Public Class IntegerChangeEventArgs
    Inherits CancelEventArgs
    Protected Friend msngOldValue As Integer
    Protected Friend msngNewValue As Integer

    Public Property OldValue() As Integer
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As Integer)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As Integer
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As Integer)
            msngNewValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>
    ''' Chains to New() so Cancel starts False, then stores the pair.
    ''' </summary>
    Public Sub New(ByVal OldValue As Integer, ByVal NewValue As Integer)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As Integer, ByVal NewValue As Integer)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Single Integer value that, unlike the Single and Boolean single-value classes, can also be
''' cancelled.
''' </summary>
<CLSCompliant(True)> Public Class IntegerEventArgs
    Inherits CancelEventArgs
    Protected Friend msngValue As Integer

    Public Property Value() As Integer
        Get
            Return msngValue
        End Get
        Set(ByVal Value As Integer)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal NewValue As Integer)
        Me.New()
        Me.Value = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Integer)
        Me.New(Cancel)
        Me.Value = NewValue
    End Sub
End Class

''' <summary>
''' Generic old and new pair identified by a Key of type TKey; the key is neither checked nor
''' compared, so duplicate or Nothing keys are accepted.
''' </summary>
<CLSCompliant(True)> Public Class KeyValueChangeEventArgs(Of TKey, TValue)
    Inherits CancelEventArgs
    Protected Friend mOldValue As TValue
    Protected Friend mNewValue As TValue
    Protected Friend mKey As TKey

    Public Property OldValue() As TValue
        Get
            Return mOldValue
        End Get
        Set(ByVal value As TValue)
            mOldValue = value
        End Set
    End Property

    Public Property Key() As TKey
        Get
            Return mKey
        End Get
        Set(ByVal value As TKey)
            mKey = value
        End Set
    End Property

    Public Property NewValue() As TValue
        Get
            Return mNewValue
        End Get
        Set(ByVal value As TValue)
            mNewValue = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal OldValue As TValue, ByVal NewValue As TValue)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As TValue, ByVal NewValue As TValue)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    ''' <summary>
    ''' Sets only Cancel and Key; OldValue and NewValue keep the default of TValue.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal Key As TKey)
        MyBase.New(Cancel)
        mKey = Key
    End Sub

    ''' <summary>
    ''' With TValue as Integer and TKey as String, New(1, 2, "x") gives OldValue 1, NewValue 2, Key
    ''' "x" and Cancel False.
    ''' </summary>
    Public Sub New(ByVal OldValue As TValue, ByVal NewValue As TValue, ByVal Key As TKey)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
        mKey = Key
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As TValue, ByVal NewValue As TValue, ByVal Key As TKey)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
        mKey = Key
    End Sub
End Class

''' <summary>
''' Generic single value plus a Key, cancellable; a default instance holds the defaults of TValue
''' and TKey with Cancel False.
''' </summary>
<CLSCompliant(True)> Public Class KeyValueEventArgs(Of TKey, TValue)
    Inherits CancelEventArgs
    Protected Friend mValue As TValue
    Protected Friend mKey As TKey

    Public Property Key() As TKey
        Get
            Return mKey
        End Get
        Set(ByVal value As TKey)
            mKey = value
        End Set
    End Property

    Public Property Value() As TValue
        Get
            Return mValue
        End Get
        Set(ByVal value As TValue)
            mValue = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal NewValue As TValue)
        Me.New()
        Me.Value = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue)
        Me.New(Cancel)
        Me.Value = NewValue
    End Sub

    ''' <summary>
    ''' Stores only Cancel and Key; Value keeps the default of TValue.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal Key As TKey)
        MyBase.New(Cancel)
        mKey = Key
    End Sub

    ''' <summary>
    ''' Chains to New() so Cancel starts False, then stores the value and key.
    ''' </summary>
    Public Sub New(ByVal NewValue As TValue, ByVal Key As TKey)
        Me.New()
        Me.Value = NewValue
        mKey = Key
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue, ByVal Key As TKey)
        Me.New(Cancel)
        Me.Value = NewValue
        mKey = Key
    End Sub
End Class

''' <summary>
''' RectangleF is a structure, so a default instance holds rectangles with X, Y, Width and Height
''' all 0.
''' </summary>
<CLSCompliant(True)> Public Class RectangleFChangeEventArgs
    Inherits CancelEventArgs
    Protected Friend msngOldValue As System.Drawing.RectangleF
    Protected Friend msngNewValue As System.Drawing.RectangleF

    Public Property OldValue() As System.Drawing.RectangleF
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As System.Drawing.RectangleF)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As System.Drawing.RectangleF
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As System.Drawing.RectangleF)
            msngNewValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal OldValue As System.Drawing.RectangleF, ByVal NewValue As System.Drawing.RectangleF)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As System.Drawing.RectangleF, ByVal NewValue As System.Drawing.RectangleF)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Derives from Object, so unlike RectangleFChangeEventArgs it carries no Cancel flag.
''' </summary>
<CLSCompliant(True)> Public Class RectangleFEventArgs
    Protected Friend msngValue As System.Drawing.RectangleF

    Public Property Value() As System.Drawing.RectangleF
        Get
            Return msngValue
        End Get
        Set(ByVal Value As System.Drawing.RectangleF)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal NewValue As System.Drawing.RectangleF)
        Me.New()
        Me.Value = NewValue
    End Sub
End Class

''' <summary>
''' Single values are stored as given, including NaN or infinities, since nothing here compares old
''' with new.
''' </summary>
<CLSCompliant(True)> Public Class SingleChangeEventArgs
    Inherits CancelEventArgs
    Protected Friend msngOldValue As Single
    Protected Friend msngNewValue As Single

    Public Property OldValue() As Single
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As Single)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As Single
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As Single)
            msngNewValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal OldValue As Single, ByVal NewValue As Single)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Derives from Object, so it has no Cancel flag; a default instance holds 0.
''' </summary>
<CLSCompliant(True)> Public Class SingleEventArgs
    Protected Friend msngValue As Single

    Public Property Value() As Single
        Get
            Return msngValue
        End Get
        Set(ByVal Value As Single)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal NewValue As Single)
        Me.New()
        Me.Value = NewValue
    End Sub
End Class

''' <summary>
''' SizeF is a structure, so a default instance holds sizes with Width and Height 0.
''' </summary>
<CLSCompliant(True)> Public Class SizeFChangeEventArgs
    Inherits CancelEventArgs
    Protected Friend msngOldValue As System.Drawing.SizeF
    Protected Friend msngNewValue As System.Drawing.SizeF

    Public Property OldValue() As System.Drawing.SizeF
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As System.Drawing.SizeF)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As System.Drawing.SizeF
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As System.Drawing.SizeF)
            msngNewValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal OldValue As System.Drawing.SizeF, ByVal NewValue As System.Drawing.SizeF)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As System.Drawing.SizeF, ByVal NewValue As System.Drawing.SizeF)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Derives from Object, so it has no Cancel flag and only carries one SizeF.
''' </summary>
<CLSCompliant(True)> Public Class SizeFEventArgs
    Protected Friend msngValue As System.Drawing.SizeF

    Public Property Value() As System.Drawing.SizeF
        Get
            Return msngValue
        End Get
        Set(ByVal Value As System.Drawing.SizeF)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal NewValue As System.Drawing.SizeF)
        Me.New()
        Me.Value = NewValue
    End Sub
End Class

''' <summary>
''' String is a reference type, so both values are Nothing until a constructor or setter assigns
''' them.
''' </summary>
<CLSCompliant(True)> Public Class StringChangeEventArgs
    Inherits CancelEventArgs
    Protected Friend msngOldValue As String
    Protected Friend msngNewValue As String

    Public Property OldValue() As String
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As String)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As String
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As String)
            msngNewValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>
    ''' Chains to New() so Cancel starts False, then stores both strings as given, Nothing included.
    ''' </summary>
    Public Sub New(ByVal OldValue As String, ByVal NewValue As String)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Single String value that can be cancelled; Value is Nothing on a default instance.
''' </summary>
<CLSCompliant(True)> Public Class StringEventArgs
    Inherits CancelEventArgs
    Protected Friend msngValue As String

    Public Property Value() As String
        Get
            Return msngValue
        End Get
        Set(ByVal Value As String)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal NewValue As String)
        Me.New()
        Me.Value = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As String)
        Me.New(Cancel)
        Me.Value = NewValue
    End Sub
End Class

''' <summary>
''' Generic form of the typed change classes above, with the same constructor set and no index or
''' key.
''' </summary>
<CLSCompliant(True)> Public Class ValueChangedEventArgs(Of TValue)
    Inherits CancelEventArgs
    Protected Friend msngOldValue As TValue
    Protected Friend msngNewValue As TValue

    Public Property OldValue() As TValue
        Get
            Return msngOldValue
        End Get
        Set(ByVal value As TValue)
            msngOldValue = value
        End Set
    End Property

    Public Property NewValue() As TValue
        Get
            Return msngNewValue
        End Get
        Set(ByVal value As TValue)
            msngNewValue = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal OldValue As TValue, ByVal NewValue As TValue)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As TValue, ByVal NewValue As TValue)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Generic form of the single-value classes, always cancellable because it derives from
''' CancelEventArgs.
''' </summary>
<CLSCompliant(True)> Public Class ValueEventArgs(Of TValue)
    Inherits CancelEventArgs
    Protected Friend msngValue As TValue

    Public Property Value() As TValue
        Get
            Return msngValue
        End Get
        Set(ByVal Value As TValue)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal NewValue As TValue)
        Me.New()
        Me.Value = NewValue
    End Sub

    ''' <summary>
    ''' Presets Cancel through New(Cancel), then stores the value.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue)
        Me.New(Cancel)
        Me.Value = NewValue
    End Sub
End Class
