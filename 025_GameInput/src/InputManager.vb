Imports Microsoft.DirectX.DirectInput
Imports System.Windows.Forms

''' <summary>
''' T is the action type and the dictionary key, so each action holds at most one binding, and
''' binding it again replaces the old one.
''' </summary>
Public Class InputManager(Of T)
    Inherits GetInput

    Public Sub New(ByVal Target As Control, ByVal Engine As IxdaTra.Engine)
        MyBase.New(Target, Engine)

        'initilize fields.
        Me.mobjKeys = New Dictionary(Of T, InputSource)
    End Sub

#Region " Events "

    ''' <summary>
    ''' Used for specifing that the Action has started
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <remarks></remarks>
    Public Event ActionStart(ByVal Action As T)

    ''' <summary>
    ''' Used for specifing that the Action has stopped
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <remarks></remarks>
    Public Event ActionStop(ByVal Action As T)

#End Region

    Protected Friend mobjKeys As Dictionary(Of T, InputSource)

    Public Overrides Sub Cleanup()
        MyBase.Cleanup()

        Me.mobjKeys.Clear()
        Me.mobjKeys = Nothing
    End Sub

#Region " Binding "

    ''' <summary>
    ''' Unbinds the input from an action
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <remarks></remarks>
    Public Overloads Sub UnBindInput(ByVal Action As T)
        ' Unbinding an action that was never bound does nothing.
        If Not Me.mobjKeys.ContainsKey(Action) Then
            Exit Sub
        End If


        Me.mobjKeys.Item(Action) = Nothing
        Me.mobjKeys.Remove(Action)
    End Sub

    ''' <summary>
    ''' Binds the KeyboardKey to an Action
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <param name="Key"></param>
    ''' <remarks></remarks>
    Public Overloads Sub BindInput(ByVal Action As T, ByVal Key As Key)
        Me.UnBindInput(Action)
        ' Item assignment adds the entry. Because of the unbind above, the stored InputSource
        ' is always new with Pressed False, so rebinding a held action drops its pressed state
        ' without raising ActionStop.
        Me.mobjKeys.Item(Action) = New InputSource(Key)
    End Sub

    ''' <summary>
    ''' Binds the MouseKey to an Action
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <param name="Mouse"></param>
    ''' <remarks></remarks>
    Public Overloads Sub BindInput(ByVal Action As T, ByVal Mouse As MouseOffset)
        Me.UnBindInput(Action)
        Me.mobjKeys.Item(Action) = New InputSource(Mouse)
    End Sub

    ''' <summary>
    ''' Binds the JoystickKey to an Action
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <param name="Joy"></param>
    ''' <remarks></remarks>
    Public Overloads Sub BindInput(ByVal Action As T, ByVal Joy As JoystickOffset)
        Me.UnBindInput(Action)
        Me.mobjKeys.Item(Action) = New InputSource(Joy)
    End Sub

    ''' <summary>
    ''' Binds the MouseKey to an Action with a direction
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <param name="Mouse"></param>
    ''' <param name="Direction"></param>
    ''' <remarks></remarks>
    Public Overloads Sub BindInput(ByVal Action As T, _
                                   ByVal Mouse As MouseOffset, _
                                   ByVal Direction As InputSource.Direction)
        Me.UnBindInput(Action)
        Me.mobjKeys.Item(Action) = New InputSource(Mouse)
        ' The constructor leaves AxisDirection at None, so the direction is set on the stored
        ' object afterwards.
        Me.mobjKeys.Item(Action).AxisDirection = Direction
    End Sub

    ''' <summary>
    ''' Binds the JoystickKey to an Action with a direction
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <param name="Joy"></param>
    ''' <param name="Direction"></param>
    ''' <remarks></remarks>
    Public Overloads Sub BindInput(ByVal Action As T, _
                                   ByVal Joy As JoystickOffset, _
                                   ByVal Direction As InputSource.Direction)
        Me.UnBindInput(Action)
        Me.mobjKeys.Item(Action) = New InputSource(Joy)
        Me.mobjKeys.Item(Action).AxisDirection = Direction
    End Sub

#End Region

#Region " Checking "

    ''' <summary>
    ''' Returns true if an Action is pressed.
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsActionPressed(ByVal Action As T) As Boolean
        If Not Me.mobjKeys.ContainsKey(Action) Then
            Return False
        End If

        ' Returns the flag that Execute last set, not the live device state, so the result
        ' changes at most once per tick.
        Return Me.mobjKeys.Item(Action).Pressed

    End Function

    Public Function WasKeyPreviouslyPressed(ByVal Key As Key) As Boolean

        ' Linear scan over the keys that were down at the previous read.
        For Each k As Key In mobjPreviousPressedKeys
            If k = Key Then Return True
        Next k

        Return False

    End Function

    ''' <summary>
    ''' Is the key currently pressed?
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsKeyPressed(ByVal Key As Key) As Boolean
        For Each k As Key In mobjCurrentPressedKeys
            If k = Key Then Return True
        Next k

        Return False
    End Function

#End Region

    Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
        ' Base Execute refreshes the device states first, so the edge checks below compare the
        ' state just read with the one before it.
        MyBase.Execute(sender, e)
        ' The devices are still read when nothing is bound.
        If Me.mobjKeys.Count = 0 Then Exit Sub

        ' ActionStart and ActionStop handlers run inside this loop over the dictionary keys.
        ' Binding or unbinding from a handler changes the dictionary during enumeration, and
        ' the next step then throws InvalidOperationException.
        For Each KEY As T In Me.mobjKeys.Keys
            Dim action As InputSource = Me.mobjKeys.Item(KEY)
            Select Case action.Source
                Case InputSource.SourceType.None
                Case InputSource.SourceType.Keyboard
                    Dim pressed As Boolean = Me.IsKeyPressed(action.Keyboard)
                    Dim wasPressed As Boolean = Me.WasKeyPreviouslyPressed(action.Keyboard)


                    ' Only edges raise events. Down now but not before starts the action; up
                    ' now but down before stops it. Held and idle ticks do nothing.
                    If pressed And wasPressed Then
                        '_true and true_

                    ElseIf pressed And Not wasPressed Then
                        'True and false
                        ''ActionStart''
                        action.Pressed = True
                        RaiseEvent ActionStart(KEY)

                    ElseIf Not pressed And Not wasPressed Then
                        'False and false

                    ElseIf Not pressed And wasPressed Then
                        'false and true
                        ''ActionStop''
                        action.Pressed = False
                        RaiseEvent ActionStop(KEY)
                    End If

                Case InputSource.SourceType.Mouse
                    Select Case action.Mouse
                        Case MouseOffset.X
                            ' The current and previous axis values are compared by sign in
                            ' CheckMouseAxisState.
                            Me.CheckMouseAxisState(KEY, action, mobjMouseState.X, mobjPreviousMouseState.X)
                        Case MouseOffset.Y
                            Me.CheckMouseAxisState(KEY, action, mobjMouseState.Y, mobjPreviousMouseState.Y)
                        Case MouseOffset.Z
                            Me.CheckMouseAxisState(KEY, action, mobjMouseState.Z, mobjPreviousMouseState.Z)
                        Case Else
                            Dim prevState() As Byte = mobjPreviousMouseState.GetMouseButtons
                            ' A nonzero byte means the button is down.
                            Dim curState() As Byte = mobjMouseState.GetMouseButtons

                            ' Only the bound button: Button0 is the first of the button offsets.
                            Dim i As Integer = action.Mouse - MouseOffset.Button0
                            If prevState(i) = 0 And curState(i) = 0 Then
                                'false and false
                            ElseIf curState(i) <> 0 And prevState(i) = 0 Then
                                'true and false
                                action.Pressed = True
                                RaiseEvent ActionStart(KEY)
                            ElseIf curState(i) = 0 And prevState(i) <> 0 Then
                                'false and true
                                action.Pressed = False
                                RaiseEvent ActionStop(KEY)
                            End If
                    End Select

            End Select
        Next
    End Sub

    ''' <summary>
    ''' An axis counts as pressed on its side of zero, and zero counts as released for every
    ''' direction. Example with GreaterThen: previous -3, current 5 raises ActionStart; previous
    ''' 5, current 0 raises ActionStop; 4 then 7 raises nothing.
    ''' </summary>
    Private Sub CheckMouseAxisState(ByVal Key As T, ByVal Action As InputSource, ByVal Value As Integer, ByVal PreviousValue As Integer)
        Select Case Action.AxisDirection
            Case InputSource.Direction.GreaterThen
                If PreviousValue > 0 And Value > 0 Then
                    'true and true
                ElseIf Value > 0 And PreviousValue <= 0 Then
                    'true and false
                    Action.Pressed = True
                    RaiseEvent ActionStart(Key)
                ElseIf Value <= 0 And PreviousValue > 0 Then
                    'false and true
                    Action.Pressed = False
                    RaiseEvent ActionStop(Key)
                End If
            Case InputSource.Direction.LessThen
                If PreviousValue < 0 And Value < 0 Then
                    'true and true
                ElseIf Value < 0 And PreviousValue >= 0 Then
                    'true and false
                    Action.Pressed = True
                    RaiseEvent ActionStart(Key)
                ElseIf Value >= 0 And PreviousValue < 0 Then
                    'false and true
                    Action.Pressed = False
                    RaiseEvent ActionStop(Key)
                End If
            ' Any nonzero value counts as pressed whatever its sign, so a change from 2 to -2
            ' raises nothing.
            Case InputSource.Direction.None
                If PreviousValue = 0 And Value = 0 Then
                    'false and false
                ElseIf Value <> 0 And PreviousValue = 0 Then
                    'true and false
                    Action.Pressed = True
                    RaiseEvent ActionStart(Key)
                ElseIf Value = 0 And PreviousValue <> 0 Then
                    'false and true
                    Action.Pressed = False
                    RaiseEvent ActionStop(Key)
                End If
        End Select
    End Sub

End Class
