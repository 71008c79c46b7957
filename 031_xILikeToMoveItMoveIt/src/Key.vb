''' <summary>
''' A point on a track, holding a time and a Single value; each setter raises a cancellable
''' Before event and then an After event.
''' </summary>
Public Class Key(Of TTime)
    Implements IKey(Of TTime), ICloneable

    Private mTime As TTime          ' private variable for the point on the timeline.
    Private mValue As Single        ' private variable for the value at time on the timeline.

    ' Events for the key
    Public Event AfterTimeChanged As IKey(Of TTime).AfterTimeChangedEventHandler Implements IKey(Of TTime).AfterTimeChanged      ' Fires after the time of the key has been successfully changed.
    Public Event BeforeTimeChange As IKey(Of TTime).BeforeTimeChangeEventHandler Implements IKey(Of TTime).BeforeTimeChange        ' Fires prior to changing the time of the key.
    Public Event AfterValueChanged As IKey(Of TTime).AfterValueChangedEventHandler Implements IKey(Of TTime).AfterValueChanged    ' Fires after the value of the key has been successfully changed.
    Public Event BeforeValueChange As IKey(Of TTime).BeforeValueChangeEventHandler Implements IKey(Of TTime).BeforeValueChange    ' Fires prior to changing the value of the key.

    ' This property holds the time (position on the track) of the key and accepts a value the same type as this object.
    Public Overridable Property Time() As TTime Implements IKey(Of TTime).Time
        Get
            Return Me.mTime
        End Get
        Set(ByVal Value As TTime)
            Dim e As ValueChangedEventArgs(Of TTime)
            e = New ValueChangedEventArgs(Of TTime)(Me.mTime, Value)
            Try
                ' Exceptions from handlers are swallowed, and the change still goes ahead
                ' unless Cancel was set.
                RaiseEvent BeforeTimeChange(Me, e)
            Catch
            End Try
            ' When cancelled, nothing is stored and AfterTimeChanged is not raised.
            If e.Cancel Then
                Return
            End If
            ' Whatever e.NewValue holds after the handlers run is what gets stored, not the
            ' argument passed in. No equality check is made, so setting the same time still
            ' raises both events.
            Me.mTime = e.NewValue
            e = Nothing
            Try
                RaiseEvent AfterTimeChanged(Me, New ValueEventArgs(Of TTime)(Me.mTime))
            Catch
            End Try
        End Set
    End Property

    ' this property holds the value of the key on the track.	Only accepts values of the type single.		
    Public Overridable Property Value() As Single Implements IKey(Of TTime).Value
        Get
            Return Me.mValue
        End Get
        Set(ByVal Value As Single)
            Dim e As ValueChangedEventArgs(Of Single)
            e = New ValueChangedEventArgs(Of Single)(Me.mValue, Value)
            Try
                RaiseEvent BeforeValueChange(Me, e)
            Catch
            End Try
            ' When cancelled, the value is kept and AfterValueChanged is not raised.
            If e.Cancel Then
                Return
            End If
            Me.mValue = e.NewValue
            e = Nothing
            Try
                RaiseEvent AfterValueChanged(Me, New ValueEventArgs(Of Single)(Me.mValue))
            Catch
            End Try
        End Set
    End Property

    ' Default constructor
    Public Sub New()
    End Sub 'New

    ' Overloaded constructor
    Public Sub New(ByVal Time As TTime)
        ' Constructors assign the fields directly, so no events are raised.
        Me.New()
        Me.mTime = Time
    End Sub
    Public Sub New(ByVal V As Single)
        Me.New()
        Me.mValue = V
    End Sub
    Public Sub New(ByVal Time As TTime, ByVal V As Single)
        Me.New()
        Me.mTime = Time
        Me.mValue = V
    End Sub

    ' This function clones the key.	Returns the duplicated key as an object.
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Only time and value are copied; event handlers are not. A reference-type TTime is
        ' shared with the original.
        Dim k As Key(Of TTime)
        k = New Key(Of TTime)
        k.mTime = Me.mTime
        k.mValue = Me.mValue

        Return k
    End Function
End Class
