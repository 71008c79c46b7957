' Extends the CommonEventArgs key/value event data classes with a typed Source value. Every
' constructor passes its Cancel, value and key arguments unchanged to the base constructor with
' the same leading parameters and then stores Source. Each overload therefore sets Source, and the
' base decides everything else. KeyValueSourceChangeEventArgs overloads take old and new values,
' while KeyValueSourceEventArgs overloads take only a new value. Source stays writable through its
' setter after construction.
Imports CommonEventArgs

''' <summary>
''' Provides a data class for keyvalue change events.
''' </summary>
Public Class KeyValueSourceChangeEventArgs(Of TKey, TValue, TSource)
    Inherits KeyValueChangeEventArgs(Of TKey, TValue)

    ''' <summary>
    ''' Protected Friend lets derived classes and this assembly set it directly, bypassing the
    ''' Source property.
    ''' </summary>
    Protected Friend mSource As TSource
    Public Overloads Property Source() As TSource
        Get
            Return mSource
        End Get
        Set(ByVal value As TSource)
            mSource = value
        End Set
    End Property

#Region "Initilizers"

    ''' <summary>
    ''' Only Source is set here; Cancel, key and values keep what the parameterless base constructor
    ''' gives them.
    ''' </summary>
    Public Sub New(ByVal Source As TSource)
        MyBase.New()
        mSource = Source
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal Source As TSource)
        MyBase.New(Cancel)
        mSource = Source
    End Sub

    Public Sub New(ByVal OldValue As TValue, ByVal NewValue As TValue, ByVal Source As TSource)
        MyBase.New(OldValue, NewValue)
        mSource = Source
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As TValue, ByVal NewValue As TValue, ByVal Source As TSource)
        MyBase.New(Cancel, OldValue, NewValue)
        mSource = Source
    End Sub

    ''' <summary>
    ''' Takes a key but no values, which leaves the old and new values at their base defaults.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal Key As TKey, ByVal Source As TSource)
        MyBase.New(Cancel, Key)
        mSource = Source
    End Sub

    Public Sub New(ByVal OldValue As TValue, ByVal NewValue As TValue, ByVal Key As TKey, ByVal Source As TSource)
        MyBase.New(OldValue, NewValue, Key)
        mSource = Source
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As TValue, ByVal NewValue As TValue, ByVal Key As TKey, ByVal Source As TSource)
        MyBase.New(Cancel, OldValue, NewValue, Key)
        mSource = Source
    End Sub
#End Region

End Class
''' <summary>
''' Provides a data class for keyvalue change events.
''' </summary>
Public Class KeyValueSourceEventArgs(Of TKey, TValue, TSource)
    Inherits KeyValueEventArgs(Of TKey, TValue)

    Protected Friend mSource As TSource
    Public Overloads Property Source() As TSource
        Get
            Return mSource
        End Get
        Set(ByVal value As TSource)
            mSource = value
        End Set
    End Property

#Region "Initilizers"

    Public Sub New(ByVal Source As TSource)
        MyBase.New()
        mSource = Source
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal Source As TSource)
        MyBase.New(Cancel)
        mSource = Source
    End Sub

    ''' <summary>
    ''' Here the value overloads pass only NewValue to the base, where the change class passes
    ''' OldValue and NewValue.
    ''' </summary>
    Public Sub New(ByVal NewValue As TValue, ByVal Source As TSource)
        MyBase.New(NewValue)
        mSource = Source
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue, ByVal Source As TSource)
        MyBase.New(Cancel, NewValue)
        mSource = Source
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal Key As TKey, ByVal Source As TSource)
        MyBase.New(Cancel, Key)
        mSource = Source
    End Sub

    Public Sub New(ByVal NewValue As TValue, ByVal Key As TKey, ByVal Source As TSource)
        MyBase.New(NewValue, Key)
        mSource = Source
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue, ByVal Key As TKey, ByVal Source As TSource)
        MyBase.New(Cancel, NewValue, Key)
        mSource = Source
    End Sub
#End Region

End Class
