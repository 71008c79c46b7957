Option Explicit On
Option Strict On
Option Compare Binary

Imports System.ComponentModel

''' <summary>
''' VectorObject is a VectorObject.  I mean, um, it contains a Vector which represents
''' a mathematical vector.  But, uh, it can also do a lot more than merely that, 
''' really.  Unfortunately, it's late and I'm a little sleepy and can't really think of
''' anything right now.  Functions can be found here for dot, cross, max, min, linear
''' interpolation and length calculation.  Operator behavior is well-defined for example calculations using
''' VectorObjects are well-defined.
''' </summary>
''' <remarks></remarks>
<System.CLSCompliant(True)> Public Class VectorObject

    ''' <summary>
    ''' Code that writes these fields directly, as the constructors and Dot and Length do with
    ''' them, bypasses the Before and After events, so such a write can be neither seen nor
    ''' cancelled by subscribers.
    ''' </summary>
    Protected Friend msngX As Single
    Protected Friend msngY As Single
    Protected Friend msngZ As Single

    Public Event AfterXChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Public Event AfterYChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Public Event AfterZChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Public Event BeforeXChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Public Event BeforeYChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Public Event BeforeZChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Public Property X() As Single
        Get
            X = msngX
        End Get
        Set(ByVal Value As Single)
            ' The argument carries both the current value and the requested one, so
            ' BeforeXChange handlers see the pair before anything is stored.
            Dim objChange As New CommonEventArgs.SingleChangeEventArgs(msngX, Value)

            Try
                ' An exception thrown by a handler is swallowed here, so the set still goes
                ' ahead. A multicast invocation stops at the first exception, so handlers
                ' subscribed after a failing one are not called for this change.
                RaiseEvent BeforeXChange(Me, objChange)
            Catch
            End Try

            ' Cancel is read only once, after every handler has run, so the last handler that
            ' wrote it decides. On cancel nothing is stored and AfterXChange is not raised.
            If objChange.Cancel Then
                objChange = Nothing
                Exit Property
            End If

            ' The stored value is read back from the argument's NewValue, not from Value.
            ' Whatever the argument holds once the handlers have run is what lands in the
            ' field.
            msngX = objChange.NewValue
            objChange = Nothing

            Try
                ' This is raised on every set that is not cancelled, even when the new value
                ' equals the old one, because no comparison is made.
                RaiseEvent AfterXChange(Me, New CommonEventArgs.SingleEventArgs(msngX))
            Catch
            End Try
        End Set
    End Property

    Public Property Y() As Single
        Get
            Y = msngY
        End Get
        Set(ByVal Value As Single)
            Dim objChange As New CommonEventArgs.SingleChangeEventArgs(msngY, Value)

            Try
                ' This follows the same protocol as X: handler exceptions are swallowed, and
                ' Cancel is read after all handlers have run.
                RaiseEvent BeforeYChange(Me, objChange)
            Catch
            End Try

            If objChange.Cancel Then
                objChange = Nothing
                Exit Property
            End If

            ' As with X, the field takes the argument's NewValue rather than Value.
            msngY = objChange.NewValue
            objChange = Nothing

            Try
                RaiseEvent AfterYChange(Me, New CommonEventArgs.SingleEventArgs(msngY))
            Catch
            End Try
        End Set
    End Property

    Public Property Z() As Single
        Get
            Z = msngZ
        End Get
        Set(ByVal Value As Single)
            Dim objChange As New CommonEventArgs.SingleChangeEventArgs(msngZ, Value)

            Try
                ' This follows the same protocol as X: handler exceptions are swallowed, and
                ' Cancel is read after all handlers have run.
                RaiseEvent BeforeZChange(Me, objChange)
            Catch
            End Try

            If objChange.Cancel Then
                objChange = Nothing
                Exit Property
            End If

            ' As with X, the field takes the argument's NewValue rather than Value.
            msngZ = objChange.NewValue
            objChange = Nothing

            Try
                RaiseEvent AfterZChange(Me, New CommonEventArgs.SingleEventArgs(msngZ))
            Catch
            End Try
        End Set

    End Property


    ''' <summary>
    ''' Add the two VectorObjects together, compositing x, y and z.  If the operands
    ''' are Nothing, create a new VectorObject and return it.   If Right is Nothing,
    ''' return Left.  If Left is Nothing, return right.  Else, return the addition
    ''' of Left and Right.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns>Returns a VectorObject which has its member variables added together</returns>
    ''' <remarks>If either operand is Nothing, this function will quickly return to the
    ''' caller null operator semantics--for example, if either side is nothing, simply
    ''' return a new VectorObject, or the other operand.</remarks>
    Public Overloads Shared Operator +(ByVal Left As VectorObject, ByVal Right As VectorObject) As VectorObject
        ' Nothing acts as a zero vector here. When exactly one side is Nothing, the other
        ' operand is returned as the same instance, not a copy, so changing the result also
        ' changes that operand.
        If Left Is Nothing And Right Is Nothing Then
            Return New VectorObject
        ElseIf Left Is Nothing And Not Right Is Nothing Then
            Return Right
        ElseIf Not Left Is Nothing And Right Is Nothing Then
            Return Left
        Else
            ' Example: (1,2,3) + (4,5,6) gives (5,7,9).
            Return New VectorObject(Left.X + Right.X, Left.Y + Right.Y, Left.Z + Right.Z)
        End If
    End Operator


    ''' <summary>
    ''' Subtract the two VectorObjects together, compositing x, y and z.  If the operands
    ''' are Nothing, create a new VectorObject and return it.   If Right is Nothing,
    ''' return Left.  If Left is Nothing, return right.  Else, return the subtraction
    ''' of Left and Right.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns>Returns a VectorObject which has its member variables subtracted together</returns>
    ''' <remarks>If either operand is Nothing, this function will quickly return to the
    ''' caller null operator semantics--for example, if either side is nothing, simply
    ''' return a new VectorObject, or the other operand.</remarks>
    Public Overloads Shared Operator -(ByVal Left As VectorObject, ByVal Right As VectorObject) As VectorObject
        ' Two Nothing operands give a zero vector. Otherwise, when one side is Nothing, the
        ' other operand instance itself is returned rather than a copy.
        If Left Is Nothing And Right Is Nothing Then
            Return New VectorObject
        ElseIf Left Is Nothing And Not Right Is Nothing Then
            Return Right
        ElseIf Not Left Is Nothing And Right Is Nothing Then
            Return Left
        Else
            ' Example: (5,7,9) - (4,5,6) gives (1,2,3).
            Return New VectorObject(Left.X - Right.X, Left.Y - Right.Y, Left.Z - Right.Z)
        End If
    End Operator

    ''' <summary>
    ''' Divide the two VectorObjects together, compositing x, y and z.  If the operands
    ''' are Nothing, create a new VectorObject and return it.   If Right is Nothing,
    ''' return Left.  If Left is Nothing, return right.  Else, divide the vectors
    ''' together, returning the divided-together components of the vector.  Where does
    ''' that get you?  Very far, indeed.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns>Returns a VectorObject which has its member variables divided together</returns>
    ''' <remarks>If either operand is Nothing, this function will quickly return to the
    ''' caller null operator semantics--for example, if either side is nothing, simply
    ''' return a new VectorObject, or the other operand.
    ''' DIVISION BY ZERO:
    ''' ====================
    ''' CASE 1:
    ''' ---------
    ''' Divides the components of the vector by the same component in
    ''' RIGHT.  Be
    ''' sure to take great care when dividing vectors or using the interpolative function
    ''' CASE 2:
    ''' ---------
    ''' When simply dividing by a scalar factor, however, we do not wish to
    ''' throw any exceptions, as the operand will always be a constant or what we
    ''' consider to be a constant if using a variable... that is, zero will not change
    ''' for all operands OF CONSTANT division.  
    ''' END OF DIVISION BY ZERO</remarks>
    Public Overloads Shared Operator /(ByVal Left As VectorObject, ByVal Right As VectorObject) As VectorObject
        If Left Is Nothing And Right Is Nothing Then
            Return New VectorObject
        ElseIf Left Is Nothing And Not Right Is Nothing Then
            Return Right
        ElseIf Not Left Is Nothing And Right Is Nothing Then
            Return Left
        ElseIf Right.X = 0 AndAlso Right.Y = 0 AndAlso Right.Z = 0 Then
            Return New VectorObject
        Else
            ' Example: (8,9,10) / (2,3,4) gives (4,3,2.5).
            Return New VectorObject(Left.X / Right.X, Left.Y / Right.Y, Left.Z / Right.Z)
        End If
    End Operator

    ''' <summary>
    ''' DIVISION BY ZERO:
    ''' ====================
    ''' CASE 1:
    ''' ---------
    ''' Divides the components of the vector by the same component in
    ''' RIGHT.  Be
    ''' sure to take great care when dividing vectors or using the interpolative function
    ''' CASE 2:
    ''' ---------
    ''' When simply dividing by a scalar factor, however, we do not wish to
    ''' throw any exceptions, as the operand will always be a constant or what we
    ''' consider to be a constant if using a variable... that is, zero will not change
    ''' for all operands OF CONSTANT division.  
    ''' END OF DIVISION BY ZERO
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Shared Operator /(ByVal Left As VectorObject, ByVal Right As Single) As VectorObject
        If Left Is Nothing Then
            Return New VectorObject
        ElseIf Right = 0 Then
            Return New VectorObject
        Else
            ' Example: (3,6,9) / 3 gives (1,2,3).
            Return New VectorObject(Left.X / Right, Left.Y / Right, Left.Z / Right)
        End If
    End Operator

    ''' <summary>
    ''' DIVISION BY ZERO:
    ''' ====================
    ''' CASE 1:
    ''' ---------
    ''' Divides the components of the vector by the same component in
    ''' RIGHT.  Be
    ''' sure to take great care when dividing vectors or using the interpolative function
    ''' CASE 2:
    ''' ---------
    ''' When simply dividing by a scalar factor, however, we do not wish to
    ''' throw any exceptions, as the operand will always be a constant or what we
    ''' consider to be a constant if using a variable... that is, zero will not change
    ''' for all operands OF CONSTANT division.  
    ''' END OF DIVISION BY ZERO
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Shared Operator /(ByVal Left As Single, ByVal Right As VectorObject) As VectorObject
        If Right Is Nothing Then
            Return New VectorObject
        Else
            ' There is no zero check here. A zero component in Right gives an infinite or NaN
            ' component, since Single division does not throw. Example: 12 / (2,3,4) gives
            ' (6,4,3).
            Return New VectorObject(Left / Right.X, Left / Right.Y, Left / Right.Z)
        End If
    End Operator

    ''' <summary>
    ''' Divide the two VectorObjects together. If the operands
    ''' are Nothing, create a new VectorObject and return it.   If Right is Nothing,
    ''' return Left.  If Left is Nothing, return right.  Else, integer divide the vectors
    ''' together, returning the integer divided-together components of the vector.  Where does
    ''' that get you?  Very far, indeed.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns>Returns a VectorObject which has its member variables integer divided together</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator \(ByVal Left As VectorObject, ByVal Right As Single) As VectorObject
        Dim DivisorLong As Long

        If Left Is Nothing Then
            Return New VectorObject
        ElseIf CLng(Right) = 0 Then
            Return New VectorObject
        Else
            ' CLng rounds to the nearest whole number, with ties going to the even one, and \
            ' then truncates toward zero. Example: (7.6,-3.5,2.5) \ 2.4 becomes 8 \ 2, -4 \ 2
            ' and 2 \ 2, giving (4,-2,1).
            DivisorLong = CLng(Right)
            ' The Long results select the Long constructor, which converts each one back into
            ' a Single.
            Return New VectorObject(CLng(Left.X) \ DivisorLong, CLng(Left.Y) \ DivisorLong, CLng(Left.Z) \ DivisorLong)
        End If
    End Operator

    ''' <summary>
    ''' Calculate the integer division of the scalar value by the VectorObject 
    ''' </summary>
    ''' <param name="Left"></param>
    ''' <param name="Right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator \(ByVal Left As Single, ByVal Right As VectorObject) As VectorObject
        Dim DividendLong As Long

        If Right Is Nothing Then
            Return New VectorObject
        ElseIf Left = 0 OrElse CLng(Right.X) = 0 OrElse CLng(Right.Y) = 0 OrElse CLng(Right.Z) = 0 Then
            Return New VectorObject
        Else
            DividendLong = CLng(Left)
            ' Each component of Right is rounded by CLng before dividing, and \ truncates
            ' toward zero. Example: 10 \ (3,4,-6) gives (3,2,-1).
            Return New VectorObject(DividendLong \ CLng(Right.X), DividendLong \ CLng(Right.Y), DividendLong \ CLng(Right.Z))
        End If
    End Operator

    ''' <summary>
    ''' Divide the two VectorObjects together with integer division. If the operands
    ''' are Nothing, create a new VectorObject and return it.   If Right is Nothing,
    ''' return Left.  If Left is Nothing, return right.  Else, integer divide the vectors
    ''' together, returning the integer divided-together components of the vector.  Where does
    ''' that get you?  Very far, indeed.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns>Returns a VectorObject which has its member variables integer divided together</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator \(ByVal Left As VectorObject, ByVal Right As VectorObject) As VectorObject
        If Left Is Nothing And Right Is Nothing Then
            Return New VectorObject
        ElseIf Left Is Nothing And Not Right Is Nothing Then
            Return Right
        ElseIf Not Left Is Nothing And Right Is Nothing Then
            Return Left
        ElseIf CLng(Right.X) = 0 OrElse CLng(Right.Y) = 0 OrElse CLng(Right.Z) = 0 Then
            Return New VectorObject
        Else
            ' Example: (7,8,9) \ (2,3,4) gives (3,2,2).
            Return New VectorObject(CLng(Left.X) \ CLng(Right.X), CLng(Left.Y) \ CLng(Right.Y), CLng(Left.Z) \ CLng(Right.Z))
        End If
    End Operator

    'the *
    ''' <summary>
    ''' "Multiplies" one vector together with another, increasing the length more
    ''' drastically as the vectors themselves increase in magnitude (inherently)
    ''' instead of just being scaled up linearly.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns>Returns a VectorObject which has its member variables multiplied together</returns>
    ''' <remarks>Use the right definition on the MULTIPLY operator.  A step is taken forward when
    ''' adding two vectors together, but a jump is made when multiplying two vectors together,
    ''' resulting in a much larger stride in the direction denoted by the combination of the two
    ''' vectors.</remarks>
    Public Overloads Shared Operator *(ByVal Left As VectorObject, ByVal Right As VectorObject) As VectorObject
        ' Nothing leaves the other operand unchanged here, returning that same instance. Two
        ' Nothing operands give (0,0,0).
        If Left Is Nothing And Right Is Nothing Then
            Return New VectorObject
        ElseIf Left Is Nothing And Not Right Is Nothing Then
            Return Right
        ElseIf Not Left Is Nothing And Right Is Nothing Then
            Return Left
        Else
            ' This is the component-wise product, neither a dot nor a cross product. Example:
            ' (1,2,3) * (4,5,6) gives (4,10,18).
            Return New VectorObject(Left.X * Right.X, Left.Y * Right.Y, Left.Z * Right.Z)
        End If
    End Operator

    ''' <summary>
    ''' Multiplies our VectorObject by a scalar factor, increasing the magnitude of the
    ''' VectorObject linearly with no effect on the vector constant.
    ''' </summary>
    ''' <remarks>This function will output a new, empty VectorObject if you pass it a
    ''' nothing object for the vector operand.  This operator is what you want to use when
    ''' trying to increase the magnitude of the vector by a scalar factor.</remarks>
    Public Overloads Shared Operator *(ByVal Left As VectorObject, ByVal Right As Single) As VectorObject
        ' A Nothing vector gives (0,0,0) whatever the scalar, unlike the vector-by-vector
        ' overload, which passes the other operand through.
        If Left Is Nothing Then
            Return New VectorObject
        Else
            ' Example: (1,-2,3) * 2 gives (2,-4,6).
            Return New VectorObject(Left.X * Right, Left.Y * Right, Left.Z * Right)
        End If

    End Operator

    ''' <summary>
    ''' Multiplies our VectorObject by a scalar factor, increasing the magnitude of the
    ''' VectorObject linearly with no effect on the vector constant.  This operator does the same
    ''' thing as the "left" member operator, we just allow the scalar to come first instead
    ''' of requiring the function to come first in the order of operations.
    ''' </summary>
    ''' <remarks>This function will output a new, empty VectorObject if you pass it a
    ''' nothing object for the vector operand.  This operator is what you want to use when
    ''' trying to increase the magnitude of the vector by a scalar factor</remarks>
    Public Overloads Shared Operator *(ByVal Left As Single, ByVal Right As VectorObject) As VectorObject
        If Right Is Nothing Then
            Return New VectorObject
        Else
            Return New VectorObject(Left * Right.X, Left * Right.Y, Left * Right.Z)
        End If
    End Operator

    ''' <summary>
    ''' Equality operator for one vector to another.  Tests the vectors by comparing
    ''' their individual components, side by side, to determine equality.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns>True if and only if all the components of the two vectors are
    ''' respectively equal.</returns>
    ''' <remarks>Can't raise an exception in this function--raising exceptions 
    ''' of any kind in this function and even calling this function to test equality
    ''' screws things up.</remarks>
    Public Overloads Shared Operator =(ByVal Left As VectorObject, ByVal Right As VectorObject) As Boolean
        If Left Is Nothing Or Right Is Nothing Then Return Left Is Nothing And Right Is Nothing
        ' Components are compared by value, so two separate instances with equal components
        ' are equal. A NaN component makes this False, even against the same instance. When
        ' the test fails, the operator falls through to the default False.
        If Left.X = Right.X And Left.Y = Right.Y And Left.Z = Right.Z Then Return True
    End Operator

    ''' <summary>
    ''' Equality operator for one vector to another.  Tests the vectors by comparing
    ''' their individual components, side by side, to determine inequality.  Simply uses
    ''' the equality operator above and inverts it.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns>True if any of the components of the two vectors are
    ''' respectively inequal.</returns>
    ''' <remarks>Can't raise an exception in this function--raising exceptions 
    ''' of any kind in this function and even calling this function to test equality
    ''' screws things up.
    ''' This function simply inverts the equality operator and inverts it.</remarks>
    Public Overloads Shared Operator <>(ByVal Left As VectorObject, ByVal Right As VectorObject) As Boolean
        If Left Is Nothing Or Right Is Nothing Then Return Not (Left Is Nothing And Right Is Nothing)
        ' This is the exact negation of =, so for any pair exactly one of the two operators is
        ' True, NaN components included.
        If Left.X <> Right.X Or Left.Y <> Right.Y Or Left.Z <> Right.Z Then Return True
    End Operator

    ''' <summary>
    ''' If the scalar's components are each greater than those of the
    ''' vector, return true. else, return false. Return false if we could not
    ''' evaluate the vector due to it or the vector being Nothing.
    ''' </summary>
    ''' <param name="Left">VectorObject on the left of the inequality.</param>
    ''' <param name="Right">VectorObject on the right of the inequality.</param>
    ''' <returns>True if and only if Left's components are each greater than 
    ''' those Right's fields, else return false.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator >(ByVal Left As VectorObject, ByVal Right As VectorObject) As Boolean
        If Left Is Nothing Or Right Is Nothing Then Return False
        ' All three components must be strictly larger, so this is only a partial order. For
        ' (1,5,0) and (2,3,0), both > and < are False, so Not (a > b) does not mean a <= b.
        ' Nothing on either side also gives False.
        Return Left.X > Right.X And Left.Y > Right.Y And Left.Z > Right.Z
    End Operator

    ''' <summary>
    ''' If the scalar's components are each less than those of the
    ''' vector, return true. else, return false. Return false if we could not
    ''' evaluate the vector due to it or the vector being Nothing.
    ''' </summary>
    ''' <param name="Left">VectorObject on the left of the inequality.</param>
    ''' <param name="Right">VectorObject on the right of the inequality.</param>
    ''' <returns>True if and only if Left's components are each less than 
    ''' those Right's fields, else return false.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator <(ByVal Left As VectorObject, ByVal Right As VectorObject) As Boolean
        If Left Is Nothing Or Right Is Nothing Then Return False
        ' A tie on any component gives False. Example: (1,2,3) < (2,3,3) is False because Z is
        ' equal on both sides.
        Return Left.X < Right.X And Left.Y < Right.Y And Left.Z < Right.Z
    End Operator

    ''' <summary>
    ''' If each of the vector's components is less than the scalar, then return true.
    ''' else, return false.  If the vector evaluated to nothing, return false.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The scalar on the right of the operator.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator <(ByVal Left As VectorObject, ByVal Right As Single) As Boolean
        If Left Is Nothing Then Return False
        ' Every component must be below the scalar. Example: (1,2,3) < 4 is True, while
        ' (1,2,5) < 4 is False.
        Return Left.X < Right And Left.Y < Right And Left.Z < Right
    End Operator

    ''' <summary>
    ''' If each of the vector's components is greater than the scalar, then return true.
    ''' else, return false.  If the vector evaluated to nothing, return false. This is the
    ''' opposite situation of the less than operator above.
    ''' result.
    ''' </summary>
    ''' <param name="Left">The VectorObject to be on the left of the operator.</param>
    ''' <param name="Right">The scalar on the right of the operator.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator >(ByVal Left As VectorObject, ByVal Right As Single) As Boolean
        If Left Is Nothing Then Return False
        Return Left.X > Right And Left.Y > Right And Left.Z > Right
    End Operator

    ''' <summary>
    ''' If the scalar is less than each component of the
    ''' vector, returns true.  Else, return false.
    ''' </summary>
    ''' <param name="Left">The scalar to be on the left of the operator.</param>
    ''' <param name="Right">The VectorObject on the right of the operator.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator <(ByVal Left As Single, ByVal Right As VectorObject) As Boolean
        If Right Is Nothing Then Return False
        Return Left < Right.X And Left < Right.Y And Left < Right.Z
    End Operator

    ''' <summary>
    ''' If the single value was greater than each component of the vector, returns true. else, 
    ''' return false.
    ''' </summary>
    ''' <returns>True if the returned value was true, else false</returns>
    ''' <remarks>If the return value of a component was true, we return true, else false </remarks>
    Public Overloads Shared Operator >(ByVal Left As Single, ByVal Right As VectorObject) As Boolean
        If Right Is Nothing Then Return False
        Return Left > Right.X And Left > Right.Y And Left > Right.Z
    End Operator

    ''' <summary>
    ''' Linearly interpolates the middle point, given two endpoint vectors and our 
    ''' interpolator. Note we think of our line in this case as a "Line segment", and we
    ''' expect our interpolator to lie in [0,1] inclusive.  See our wiki on 
    ''' linear interpolation.  The description will point you the right direction where
    ''' the math is concerned.
    ''' </summary>
    ''' <param name="left">The left vector for correct absolute relativity.</param>
    ''' <param name="right">The right vector for correct absolute relativity.</param>
    ''' <param name="interpolater">Relative position for linear interpolation.  The value of
    ''' this number should be between [0,1] inclusive; outside of these values, nowhere in the
    ''' real world can the interpolator exist correctly.</param>
    ''' <returns>A vector which lies between two endpoints whose sum is a unity (i.e. 1).</returns>
    ''' <remarks>The interpolater shows the relative distancing of the two points by scale, taking 
    ''' the entire distance [0,1] to be 1.  </remarks>
    Public Shared Function Lerp(ByVal left As VectorObject, ByVal right As VectorObject, ByVal interpolater As Single) As VectorObject
        ' The factor is not clamped, so a value below 0 or above 1 extrapolates past the
        ' endpoints. Example: from (0,0,0) to (10,20,30) with 0.25 gives (2.5,5,7.5). A factor
        ' of 0 gives a new vector equal to left, and 1 gives one equal to right up to Single
        ' rounding.
        Lerp = left + interpolater * (right - left)
    End Function

    ''' <summary>
    ''' Returns the length of the vector based off the formula
    ''' v = √(x^2 + y^2 + z^2)
    ''' </summary>
    ''' <returns>A number which represents the length of the vector</returns>
    ''' <remarks></remarks>
    Public Function Length() As Double
        ' The squares and their sum are formed in Single and only widened for Math.Sqrt. A
        ' component beyond about 1.8e19 therefore overflows the sum to infinity. Example:
        ' (3,4,0) has length 5.
        Length = CDbl(Math.Sqrt((msngX * msngX) + (msngY * msngY) + (msngZ * msngZ)))
    End Function

    ''' <summary>
    ''' Computes the dot product of two vectors
    ''' </summary>
    ''' <param name="left">The left vector; Not the first or right vector.</param>
    ''' <param name="right">The right vector; Not the first or left vector.</param>
    ''' <returns>A counting number representing the closeness of two vectors with regards
    ''' to their definition.</returns>
    ''' <remarks></remarks>
    Public Shared Function Dot(ByVal left As VectorObject, ByVal right As VectorObject) As Single
        ' Both vectors must be non-Nothing, because their fields are read directly. Example:
        ' (1,2,3) dot (4,5,6) is 4 + 10 + 18 = 32. Perpendicular vectors give 0.
        Dot = (left.msngX * right.msngX) + (left.msngY * right.msngY) + _
         (left.msngZ * right.msngZ)
    End Function

    ''' <summary>
    ''' Return the cross product of two vectors, narrowing in on the plane in which
    ''' the user wants to refine the search but occasionally wrapping around that plane,
    ''' often veeringly.  The cross plane is usually a good guess, but it is usually
    ''' a good guess if and only if the programmer has a good feeling for the vectors
    ''' with which he's working.
    ''' </summary>
    ''' <param name="left">The left plane; Not the first or right vector.</param>
    ''' <param name="right">The right vector; Not the first or left plane.</param>
    ''' <returns>A vector describing the search plane that the programmer can usually
    ''' count on having a solution, but these solutions are often left-field at best
    ''' unless the programmer breaks open his notes.</returns>
    ''' <remarks></remarks>
    Public Shared Function Cross(ByVal left As VectorObject, ByVal right As VectorObject) As VectorObject
        ' The components are set through the properties, so the new vector raises its change
        ' events. Nothing has subscribed to it yet, so none of them can be cancelled.
        Dim vecCross As New VectorObject

        ' Argument order matters, since Cross(b, a) is the negation of Cross(a, b). Example:
        ' Cross((1,0,0), (0,1,0)) gives (0,0,1). Both inputs must be non-Nothing.
        vecCross.X = left.Y * right.Z - left.Z * right.Y
        vecCross.Y = left.Z * right.X - left.X * right.Z
        vecCross.Z = left.X * right.Y - left.Y * right.X

        Return vecCross
    End Function

    ''' <summary>
    ''' Out of two vectors, build the vector made of the larger
    ''' component of each.
    ''' </summary>
    ''' <param name="left">The first vector, or the left vector if solving for two operands.</param>
    ''' <param name="right">The second vector, or the right vector if solving for two operands.</param>
    ''' <returns>The component-wise maximum of the two vectors.</returns>
    ''' <remarks>This function is often used when calculating the diagonal of the
    ''' longest vector which may fit in any space.</remarks>
    Public Shared Function Maximize(ByVal left As VectorObject, ByVal right As VectorObject) As VectorObject
        Dim vecMaximize As New VectorObject
        ' Each axis is chosen independently, so the result need not equal either input.
        ' Example: (1,5,2) and (3,0,4) give (3,5,4). Both arguments must be non-Nothing.
        vecMaximize.X = System.Math.Max(left.X, right.X)
        vecMaximize.Y = System.Math.Max(left.Y, right.Y)
        vecMaximize.Z = System.Math.Max(left.Z, right.Z)
        Return vecMaximize
    End Function

    ''' <summary>
    ''' Out of two vectors, build the vector made of the smaller
    ''' component of each.
    ''' </summary>
    ''' <param name="left">The first vector, or the left vector if solving for two operands.</param>
    ''' <param name="right">The second vector, or the right vector if solving for two operands.</param>
    ''' <returns>The component-wise minimum of the two vectors.</returns>
    ''' <remarks>This function is often used when calculating how short of a length
    ''' the tiniest vector in the world would be.</remarks>
    Public Shared Function Minimize(ByVal left As VectorObject, ByVal right As VectorObject) As VectorObject
        Dim vecMinimize As New VectorObject
        ' Example: (1,5,2) and (3,0,4) give (1,0,2). Both arguments must be non-Nothing.
        vecMinimize.X = System.Math.Min(left.X, right.X)
        vecMinimize.Y = System.Math.Min(left.Y, right.Y)
        vecMinimize.Z = System.Math.Min(left.Z, right.Z)
        Return vecMinimize
    End Function

    ''' <summary>
    ''' All components stay at 0. This is the zero vector the operators return for Nothing
    ''' operands and zero divisors.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        ' Chaining to the parameterless constructor before the field writes keeps construction
        ' free of change events.
        Me.New()
        msngX = X
        msngY = Y
        msngZ = Z
    End Sub


    ''' <summary>
    ''' Single holds whole numbers exactly only up to 16,777,216 (2^24), so larger Long values
    ''' are rounded when stored.
    ''' </summary>
    Public Sub New(ByVal X As Long, ByVal Y As Long, ByVal Z As Long)
        Me.New()
        msngX = CSng(X)
        msngY = CSng(Y)
        msngZ = CSng(Z)
    End Sub

End Class

''' <summary>
''' VectorObjectChangeEventArgs is a VectorObjectChangeEventArgs.  I mean, um, it contains a 
''' Vector event argument which represents an old VectorObjectChangeEventArgs and a new value.
''' Allowing for change and post-change canceallation, we make Cancel usable both
''' before and after an event.  However, this event type is usually used for "before change" 
''' events.
''' </summary>
''' <remarks>Wow, this is almost as bad as the above VectorObject.</remarks>
<System.CLSCompliant(True)> Public Class VectorObjectChangeEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    ''' <summary>
    ''' These hold the instances that were passed in, not copies, so later changes to those
    ''' vectors show through the argument.
    ''' </summary>
    Protected Friend msngOldValue As VectorObject
    Protected Friend msngNewValue As VectorObject

    Public Property OldValue() As VectorObject
        Get
            OldValue = msngOldValue
        End Get
        Set(ByVal Value As VectorObject)
            msngOldValue = Value
        End Set
    End Property

    Public Property NewValue() As VectorObject
        Get
            NewValue = msngNewValue
        End Get
        Set(ByVal Value As VectorObject)
            msngNewValue = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>
    ''' This chains to the parameterless constructor, so Cancel starts False.
    ''' </summary>
    Public Sub New(ByVal OldValue As VectorObject, ByVal NewValue As VectorObject)
        Me.New()
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub

    ''' <summary>
    ''' Cancel is set by the base constructor before either value is stored.
    ''' </summary>
    Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As VectorObject, ByVal NewValue As VectorObject)
        Me.New(Cancel)
        Me.OldValue = OldValue
        Me.NewValue = NewValue
    End Sub
End Class


''' <summary>
''' VectorObjectEventArgs is a VectorObjectEventArgs.
''' </summary>
''' <remarks></remarks>
<System.CLSCompliant(True)> Public Class VectorObjectEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    ''' <summary>
    ''' This holds the instance that was passed in, not a copy.
    ''' </summary>
    Protected Friend msngValue As VectorObject

    Public Property Value() As VectorObject
        Get
            Value = msngValue
        End Get
        Set(ByVal Value As VectorObject)
            msngValue = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    ''' <summary>
    ''' Cancel starts False here, because this chains to the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal NewValue As VectorObject)
        Me.New()
        Value = NewValue
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As VectorObject)
        Me.New(Cancel)
        Value = NewValue
    End Sub
End Class
