Imports System.ComponentModel

''' <summary>
''' A basic data type that represents a group of three values in three dimentions space
''' </summary>
<CLSCompliant(True)> _
Public Structure Vector
#Region "Members"
    ''' <summary>
    ''' A Vector that is declared but not assigned, or returned as Nothing, has all three components
    ''' set to 0.
    ''' </summary>
    Private msngX As Single
    Private msngY As Single
    Private msngZ As Single
#End Region
#Region "Properties"
    ''' <summary>
    ''' Gets or sets the z
    ''' </summary>
    ''' <value>The value of z</value>
    ''' <returns>The value of z</returns>
    Public Property Z() As Single
        Get
            Return msngZ
        End Get
        Set(ByVal Value As Single)
            msngZ = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the y
    ''' </summary>
    ''' <value>The value of y</value>
    ''' <returns>The value of y</returns>
    Public Property Y() As Single
        Get
            Return msngY
        End Get
        Set(ByVal Value As Single)
            msngY = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets x
    ''' </summary>
    ''' <value>The value of x</value>
    ''' <returns>The value of x</returns>
    Public Property X() As Single
        Get
            Return msngX
        End Get
        Set(ByVal Value As Single)
            msngX = Value
        End Set
    End Property
#End Region
#Region "Operators"

    Public Shared Operator +(ByVal Left As Vector, ByVal Right As Vector) As Vector
        Return New Vector(Left.X + Right.X, Left.Y + Right.Y, Left.Z + Right.Z)
    End Operator


    Public Shared Operator -(ByVal Left As Vector, ByVal Right As Vector) As Vector
        Return New Vector(Left.X - Right.X, Left.Y - Right.Y, Left.Z - Right.Z)
    End Operator

    Public Shared Operator /(ByVal Left As Vector, ByVal Right As Vector) As Vector
        If Right.X = 0 AndAlso Right.Y = 0 AndAlso Right.Z = 0 Then
            ' Return Nothing in a Structure yields the default Vector (0, 0, 0), not a null
            ' reference, so callers cannot tell this result apart from a real zero vector. The
            ' guard only fires when all three components are zero. A divisor such as (0, 2, 0)
            ' still divides, and Single division by zero gives infinity or NaN rather than
            ' throwing.
            Return Nothing
        End If
        Return New Vector(Left.X / Right.X, Left.Y / Right.Y, Left.Z / Right.Z)
    End Operator
    Public Shared Operator /(ByVal Left As Vector, ByVal Right As Single) As Vector
        If Right = 0 Then
            ' This returns the default Vector (0, 0, 0), not a null value.
            Return Nothing
        End If
        Return New Vector(Left.X / Right, Left.Y / Right, Left.Z / Right)
    End Operator

    ''' <summary>
    ''' No zero check is made here, so a zero component of Right gives an infinite or NaN component
    ''' in the result.
    ''' </summary>
    Public Shared Operator /(ByVal Left As Single, ByVal Right As Vector) As Vector
        Return New Vector(Left / Right.X, Left / Right.Y, Left / Right.Z)
    End Operator


    Public Shared Operator \(ByVal Left As Vector, ByVal Right As Single) As Vector
        If CLng(Right) = 0 Then
            Return Nothing
        End If
        'long conversion to avoid overflow
        Dim r As Int64 = CLng(Right)
        ' CLng rounds to the nearest whole number, with halves going to even, before the division
        ' truncates toward zero. For example, (7.6, -7.6, 5) \ 2.4 uses r = 2 and gives (8\2,
        ' -8\2, 5\2) = (4, -4, 2).
        Return New Vector(CLng(Left.X) \ r, CLng(Left.Y) \ r, CLng(Left.Z) \ r)
    End Operator

    Public Shared Operator \(ByVal Left As Single, ByVal Right As Vector) As Vector
        ' A zero Left, or a divisor component that rounds to zero, returns the zero vector without
        ' doing any division.
        If Left = 0 OrElse CLng(Right.X) = 0 OrElse CLng(Right.Y) = 0 OrElse CLng(Right.Z) = 0 Then
            Return Nothing
        End If
        'long conversion to avoid overflow
        Dim l As Int64 = CLng(Left)
        Return New Vector(l \ CLng(Right.X), l \ CLng(Right.Y), l \ CLng(Right.Z))
    End Operator

    Public Shared Operator \(ByVal Left As Vector, ByVal Right As Vector) As Vector
        If CLng(Right.X) = 0 OrElse CLng(Right.Y) = 0 OrElse CLng(Right.Z) = 0 Then
            Return Nothing
        End If
        ' Each component is rounded with CLng first, so (9.6, 3, 3) \ (2.4, 1, 1) gives (10\2, 3,
        ' 3) = (5, 3, 3).
        Return New Vector(CLng(Left.X) \ CLng(Right.X), CLng(Left.Y) \ CLng(Right.Y), CLng(Left.Z) \ CLng(Right.Z))
    End Operator

    Public Shared Operator *(ByVal Left As Vector, ByVal Right As Vector) As Vector
        Return New Vector(Left.X * Right.X, Left.Y * Right.Y, Left.Z * Right.Z)
    End Operator

    Public Shared Operator *(ByVal Left As Vector, ByVal Right As Single) As Vector
        Return New Vector(Left.X * Right, Left.Y * Right, Left.Z * Right)
    End Operator

    Public Shared Operator *(ByVal Left As Single, ByVal Right As Vector) As Vector
        Return New Vector(Left * Right.X, Left * Right.Y, Left * Right.Z)
    End Operator

    Public Shared Operator =(ByVal Left As Vector, ByVal Right As Vector) As Boolean
        Return (Left.X = Right.X) AndAlso (Left.Y = Right.Y) AndAlso (Left.Z = Right.Z)
    End Operator

    Public Shared Operator <>(ByVal Left As Vector, ByVal Right As Vector) As Boolean
        ' This is the exact negation of =. A NaN component makes = False and <> True.
        Return (Left.X <> Right.X) OrElse (Left.Y <> Right.Y) OrElse (Left.Z <> Right.Z)
    End Operator

    Public Shared Operator >(ByVal Left As Vector, ByVal Right As Vector) As Boolean
        ' This is true only when every component is greater. Two vectors can therefore be neither
        ' greater, less nor equal: (1, 5, 1) against (2, 2, 2) is an example.
        Return (Left.X > Right.X) And (Left.Y > Right.Y) And (Left.Z > Right.Z)
    End Operator

    Public Shared Operator <(ByVal Left As Vector, ByVal Right As Vector) As Boolean
        Return (Left.X < Right.X) And (Left.Y < Right.Y) And (Left.Z < Right.Z)
    End Operator

    Public Shared Operator <(ByVal Left As Vector, ByVal Right As Single) As Boolean
        Return (Left.X < Right) And (Left.Y < Right) And (Left.Z < Right)
    End Operator

    Public Shared Operator >(ByVal Left As Vector, ByVal Right As Single) As Boolean
        Return (Left.X > Right) And (Left.Y > Right) And (Left.Z > Right)
    End Operator

    Public Shared Operator <(ByVal Left As Single, ByVal Right As Vector) As Boolean
        Return (Left < Right.X) And (Left < Right.Y) And (Left < Right.Z)
    End Operator

    Public Shared Operator >(ByVal Left As Single, ByVal Right As Vector) As Boolean
        Return (Left > Right.X) And (Left > Right.Y) And (Left > Right.Z)
    End Operator

#End Region
#Region "Methods"
    ''' <summary>
    ''' Linearly interpolate between vectors v0 and v1 using scale i.
    ''' </summary>
    ''' <param name="left">the first vector</param>
    ''' <param name="right">the second vector</param>
    ''' <param name="interpolater">the interpolater</param>
    ''' <returns>the interpolated vector</returns>
    Public Shared Function Lerp(ByVal left As Vector, ByVal right As Vector, ByVal interpolater As Single) As Vector
        ' An interpolater of 0 returns left and 1 returns right. Values outside 0 to 1 are not
        ' clamped and extrapolate. For example, (0,0,0) to (10,20,30) at 0.5 gives (5,10,15).
        Return left + interpolater * (right - left)
    End Function
    ''' <summary>
    ''' The Length of the vector
    ''' </summary>
    ''' <returns>The length of the vector as a double</returns>
    Public Function Length() As Double
        ' The sum of squares is computed in Single before being widened for Math.Sqrt. For
        ' example, (3, 4, 0) gives 5.
        Return Math.Sqrt(X * X + Y * Y + Z * Z)
    End Function
    ''' <summary>
    ''' The dot product of the two vectors
    ''' </summary>
    ''' <param name="left">The left vector</param>
    ''' <param name="right">The right vector</param>
    ''' <returns>The dot product as a float</returns>
    Public Shared Function Dot(ByVal left As Vector, ByVal right As Vector) As Single
        Return left.X * right.X + left.Y * right.Y + left.Z * right.Z
    End Function
    ''' <summary>
    ''' Cross two vectors
    ''' </summary>
    ''' <param name="left">the first vector</param>
    ''' <param name="right">the second vector</param>
    ''' <returns>the cross product of the vectors</returns>
    Public Shared Function Cross(ByVal left As Vector, ByVal right As Vector) As Vector
        Dim ret As Vector
        ' The argument order sets the sign: Cross(a, b) = -Cross(b, a). For example, (1,0,0)
        ' crossed with (0,1,0) gives (0,0,1).
        ret.X = left.Y * right.Z - left.Z * right.Y
        ret.Y = left.Z * right.X - left.X * right.Z
        ret.Z = left.X * right.Y - left.Y * right.X
        Return ret
    End Function
    ''' <summary>
    ''' Get the maximum of two vectors.
    ''' </summary>
    ''' <param name="left">the first vector</param>
    ''' <param name="right">the second vector</param>
    ''' <returns>the maximum vector</returns>
    Public Shared Function Maximize(ByVal left As Vector, ByVal right As Vector) As Vector
        Dim ret As Vector
        ' Each component is chosen on its own, so the result may match neither input. For example,
        ' (1,5,0) and (3,2,0) give (3,5,0).
        ret.X = Math.Max(left.X, right.X)
        ret.Y = Math.Max(left.Y, right.Y)
        ret.Z = Math.Max(left.Z, right.Z)
        Return ret
    End Function
    ''' <summary>
    ''' Get the minimum of two vectors.
    ''' </summary>
    ''' <param name="left">the first vector</param>
    ''' <param name="right">the second vector</param>
    ''' <returns>the minimum vector</returns>
    Public Shared Function Minimize(ByVal left As Vector, ByVal right As Vector) As Vector
        Dim ret As Vector
        ' As in Maximize, (1,5,0) and (3,2,0) give (1,2,0).
        ret.X = Math.Min(left.X, right.X)
        ret.Y = Math.Min(left.Y, right.Y)
        ret.Z = Math.Min(left.Z, right.Z)
        Return ret
    End Function
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Initializes a new instance of the Vector structure.
    ''' </summary>
    ''' <param name="X">Vector X value</param>
    ''' <param name="Y">Vector Y value</param>
    ''' <param name="Z">Vector Z value</param>
    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.X = X : Me.Y = Y : Me.Z = Z
    End Sub

        ''' <summary>
        ''' Initializes a new instance of the Vector structure using as much room as possible for large vectors.
        ''' </summary>
        ''' <param name="X">Vector X value</param>
        ''' <param name="Y">Vector Y value</param>
        ''' <param name="Z">Vector Z value</param>
    Public Sub New(ByVal X As Int64, ByVal Y As Int64, ByVal Z As Int64)
        ' The Int64 values are widened to Single, which holds whole numbers exactly only up to
        ' 16,777,216, so 16,777,217 is stored as 16,777,216.
        Me.X = X : Me.Y = Y : Me.Z = Z
    End Sub
#End Region

End Structure

''' <summary>
''' Contains information about a vector change event.
''' </summary>
<CLSCompliant(True)> _
Public Class VectorChangeEventArgs
    Inherits CancelEventArgs
    ''' <summary>
    ''' These fields are Protected Friend, so derived classes and code in this assembly can set them
    ''' directly and bypass the properties.
    ''' </summary>
    Protected Friend msngOldValue As Vector
    Protected Friend msngNewValue As Vector
    ''' <summary>
    ''' Old value of the Vector before the current event occurred.
    ''' </summary>
    ''' <value>The old value</value>
    ''' <returns>The old value</returns>
    Public Property OldValue() As Vector
        Get
            Return msngOldValue
        End Get
        Set(ByVal Value As Vector)
            msngOldValue = Value
        End Set
    End Property
    ''' <summary>
    ''' New value of the Vector after the current event occurred.
    ''' </summary>
    ''' <value>The new value</value>
    ''' <returns>The new value</returns>
    Public Property NewValue() As Vector
        Get
            Return msngNewValue
        End Get
        Set(ByVal Value As Vector)
            msngNewValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Initialized a new instance of the VectorChangedEventArgs class.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the VectorChangedEventArgs class using the
    ''' supplied Cancel value.
    ''' </summary>
    ''' <param name="Cancel">If set to true, cancel the event</param>
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the VectorChangedEventArgs class using the
    ''' supplied values.
    ''' </summary>
    ''' <param name="OldValue">Old value</param>
    ''' <param name="NewValue">New value</param>
    Public Sub New(ByVal OldValue As Vector, ByVal NewValue As Vector)
        ' The parameterless base constructor leaves Cancel False.
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the VectorChangedEventArgs class using the
    ''' supplied values.
    ''' </summary>
    ''' <param name="OldValue">Old value</param>
    ''' <param name="NewValue">New value</param>
    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As Vector, ByVal NewValue As Vector)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class

''' <summary>
''' Contains information about a Vector event.
''' </summary>
<CLSCompliant(True)> _
Public Class VectorEventArgs
    Inherits CancelEventArgs
    Protected Friend msngValue As Vector
    ''' <summary>
    ''' The current value of the Vector
    ''' </summary>
    ''' <value>The current value</value>
    ''' <returns>The current value</returns>
    Public Property Value() As Vector
        Get
            Return msngValue
        End Get
        Set(ByVal Value As Vector)
            msngValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Initialized a new instance of the VectorEventArgs class.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the VectorEventArgs class using the
    ''' supplied Cancel value.
    ''' </summary>
    ''' <param name="Cancel">If set to true, cancel the event</param>
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the VectorEventArgs class using the
    ''' supplied value.
    ''' </summary>
    ''' <param name="NewValue">The current value</param>
    Public Sub New(ByVal NewValue As Vector)
        ' Cancel starts False. Use the (Cancel, NewValue) overload to start it True.
        Me.New()
        Value = NewValue
    End Sub
    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As Vector)
        Me.New(Cancel)
        Value = NewValue
    End Sub
End Class
