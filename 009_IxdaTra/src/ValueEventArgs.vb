Imports System.ComponentModel

' This namespace contains classes for extending Event Systems. Most useful for Event
'  Service Channel definitions.
''' <summary>Provides low-level event information for events that
'''   support cancellation, possess a value that changes, and transmit
'''   updates about their new values.</summary>
''' <typeparam name="TValue">The type of the value that has changed.</typeparam>
''' <example> This simple class contains a property that can be set, and
'''   reports when it has been assigned a new value.
'''   <code lang="VB">
''' Public Class Foobar
'''     Public Event PropertyChanging(Object Sender, _
'''         ValueChangedEventArgs(Of Integer))
'''     Public Event PropertyChanged(Object Sender, _
'''         ValueChangedEventArgs(Of Integer))
'''     Private Property MyValue As Integer
'''
'''     Public Property MyIntProperty() As Integer
'''         Get
'''             Return MyValue
'''         End Get
'''         Friend Set(ValueChangedEventArgs(Of Integer) e)
'''             ' If the user does not cancel the property set
'''             If Not RaiseEvent PropertyChanging(Me, e) Then
'''                 ' Change the value
'''                 MyValue = e.NewValue
'''                 ' Raise the PropertyChanged Event
'''                 RaiseEvent PropertyChanged(Me, _
'''                     New ValueChangedEventArgs(Of Integer)(e.OldValue, _
'''                     e.NewValue))
'''             End If
'''         End Set
'''     End Property
''' End Class
'''   </code>
''' </example>
Public Class ValueChangedEventArgs(Of TValue)
    Inherits CancelEventArgs

    ''' <summary>The previous value stored by the event.</summary>
    ''' <remarks>When constructing ValueChangedEventArguments, this is
    '''   used to initialize the OldValue field.</remarks>
    ''' <seealso cref="OldValue"></seealso>
    Protected Friend msngOldValue As TValue

    ''' <summary>The new value that is set when the event is processed.</summary>
    ''' <remarks>This value is used to initialize the NewValue field
    '''   when this class is constructed.</remarks>
    ''' <seealso cref="NewValue"></seealso>
    Protected Friend msngNewValue As TValue

    ''' <summary>The previous value stored by the event.</summary>
    ''' <remarks>Events raised with this class should use this value
    '''   to report the value that the instance had before the event
    '''   was raised.</remarks>
    Public Overloads Property OldValue() As TValue
        Get
            ' This reads the Protected Friend field directly, so any write to msngOldValue from a
            ' subclass or from code in the same assembly shows up here without going through the
            ' setter.
            Return msngOldValue
        End Get
        Set(ByVal value As TValue)
            ' Nothing compares this with NewValue. Equal old and new values are accepted, so the
            ' raiser decides whether an unchanged value is worth an event.
            msngOldValue = value
        End Set
    End Property

    ''' <summary>The new value to be assigned by the event.</summary>
    ''' <remarks>Events raised with this class should use this value
    '''   to report the value that the instance will be assigned. The
    '''   event raising procedure is normally also the one which will
    '''   assign this value. The constructors that take a NewValue
    '''   parameter allow for explicitly setting this value.</remarks>
    Public Overloads Property NewValue() As TValue
        Get
            Return msngNewValue
        End Get
        Set(ByVal value As TValue)
            ' The setter is public, so any handler of a changing event can replace the pending
            ' value. The code that raises the event should read NewValue again after the handlers
            ' return, not rely on its own copy.
            msngNewValue = value
        End Set
    End Property

    ''' <summary>Constructor.</summary>
    Public Sub New()
        ' CancelEventArgs starts with Cancel set to False. Both values keep the default for
        ' TValue, which is Nothing for reference types and zero for numeric types.
        MyBase.New()
    End Sub

    ''' <summary>Constructor.</summary>
    ''' <param name="Cancel">The canceled status of the event.</param>
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>Constructor.</summary>
    ''' <param name="OldValue">OldValue is assigned to the
    '''   field msngOldValue.</param>
    ''' <param name="NewValue">NewValue is assigned to the
    '''   field msngNewValue.</param>
    Public Sub New(ByVal OldValue As TValue, ByVal NewValue As TValue)
        ' Chaining to the parameterless constructor leaves Cancel False, so a fresh instance never
        ' starts out vetoed.
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    ''' <summary>Constructor.</summary>
    ''' <param name="Cancel">The canceled status of the event.</param>
    ''' <param name="OldValue">OldValue is assigned to the
    '''   field msngOldValue.</param>
    ''' <param name="NewValue">NewValue is assigned to the
    '''   field msngNewValue.</param>
    Public Sub New(ByVal Cancel As Boolean, _
                   ByVal OldValue As TValue, ByVal NewValue As TValue)
        ' Cancel is set by the base class before either value is stored. No later step here resets
        ' it.
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>Encapsulates a value that is passed between events.</summary>
''' <typeparam name="TValue">The type of the value that is
'''   passed between <b>ValueEventArgs(Of TValue)</b> and its
'''   local overrides.</typeparam>
''' <example>This example demonstrates a class with a read-only
'''   property that allows it to be read by other parties. This
'''   is initialized in the constructor, but can be changed by
'''   raising the "ValueChanged" event.
'''   <code lang="VB">
''' Public Class Foobar
'''     Public Event ValueChanged(Object Sender, _
'''         ValueEventArgs(Of Integer))
'''     Private Property MyValue As Integer
'''
'''     Public ReadOnly Property TheValue As Integer
'''         Get
'''             Return MyValue
'''         End Get
'''     End Property
'''
'''     Public Sub New()
'''         ' Initialize the property
'''         MyValue = 2112
'''
'''         ' Update the property anonymously.
'''         RaiseEvent ValueChanged(Nothing, _
'''             New ValueEventArgs(Of Integer)(2112))
'''     End Sub
''' End Class
'''   </code>
''' </example>
Public Class ValueEventArgs(Of TValue)
    Inherits CancelEventArgs

    ''' <summary>The value whose passage is encapsulated by
    '''   Value.</summary>
    Protected Friend msngValue As TValue

    ''' <summary>Holds the value that passes information between
    '''   functions, subs, or programs.</summary>
    Public Overloads Property Value() As TValue
        Get
            ' Like the other properties, this returns the field as is. A subclass or assembly code
            ' that writes msngValue bypasses the setter.
            Return msngValue
        End Get
        Set(ByVal value As TValue)
            ' All handlers share this single instance. A later handler can overwrite a value or a
            ' Cancel that an earlier handler set, so the last write wins.
            msngValue = value
        End Set
    End Property

    ''' <summary>Constructor.</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Constructor.</summary>
    ''' <param name="Cancel">The canceled status of the EventArgs instance.</param>
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>Constructor.</summary>
    ''' <param name="NewValue">The value to be stored in the EventArgs instance.</param>
    Public Sub New(ByVal NewValue As TValue)
        Me.New()
        ' Value is assigned after the base constructor, so Cancel stays False.
        Value = NewValue
    End Sub

    ''' <summary>Constructor.</summary>
    ''' <param name="Cancel">The canceled status of the event.</param>
    ''' <param name="NewValue">The value to be stored in the EventArgs instance.</param>
    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As TValue)
        Me.New(Cancel)
        ' Cancel comes from the caller here, and Value is stored whether or not the event starts
        ' cancelled.
        Value = NewValue
    End Sub
End Class
