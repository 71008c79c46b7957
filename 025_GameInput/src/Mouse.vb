Option Explicit On
Option Strict On

Imports Microsoft.DirectX.DirectInput

''' <summary>
''' Polling mouse. Each successful Capture compares DirectInput's current state with the one
''' before it: a button raises ButtonPressed/ButtonReleased (index 0 is the left button) and then
''' ButtonsDown/ButtonsUp as batches; an axis raises its AxisChanged event when its relative
''' reading (the motion since the last read, Z is the wheel) differs from the last one.
''' </summary>
Public Class Mouse
    Inherits BaseInput

    Public Event ButtonPressed(ByVal ButtonIndex As Integer)
    Public Event ButtonReleased(ByVal ButtonIndex As Integer)
    Public Event ButtonsDown(ByVal Buttons As ButtonList)
    Public Event ButtonsUp(ByVal Buttons As ButtonList)
    Public Event XAxisChanged(ByVal Value As Integer)
    Public Event YAxisChanged(ByVal Value As Integer)
    Public Event ZAxisChanged(ByVal Value As Integer)

    ''' <summary>
    ''' The state read by the last successful Capture; the next Capture compares its X, Y and Z with
    ''' this one.
    ''' </summary>
    Protected Friend mobjState As MouseState
    ''' <summary>
    ''' Eight slots, 0 to 7, all False at first, so a button already held when the mouse is created
    ''' raises ButtonPressed on the first Capture.
    ''' </summary>
    Protected Friend mblnButtonStates(7) As Boolean

    ''' <summary>
    ''' Both lists are reused and cleared at the start of each Capture, so a listener that keeps the
    ''' list passed to ButtonsDown or ButtonsUp sees it change on the next Capture.
    ''' </summary>
    Private mobjButtonsPressed As New ButtonList
    Private mobjButtonsReleased As New ButtonList

    Sub New(ByVal Control As System.Windows.Forms.Control, ByVal Exclusive As Boolean, ByVal Foreground As Boolean)
        MyBase.New()

        mobjControl = Control
        mblnExclusive = Exclusive
        mblnForeground = Foreground

        ' If the device cannot be created, FreeDirectInput runs and the caught exception is
        ' replaced by an InputException.
        Try
            mobjDevice = New Device(SystemGuid.Mouse)
        Catch
            FreeDirectInput()
            Throw New InputException("Could not create device.")
        End Try

        RebuildFlags()

        ' A failed Acquire is ignored, so construction still succeeds; Capture then returns False
        ' for as long as reading the state throws.
        Try
            mobjDevice.Acquire()
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when disposed, when a BeforeCapture listener cancels (CaptureCanceled is
    ''' raised first), or when the state cannot be read; AfterCapture is raised only on success.
    ''' </summary>
    Public Overrides Function Capture() As Boolean
        If disposedValue Then Return False
        Dim cancel As Boolean = False
        RaiseBeforeCapture(cancel)
        If cancel Then RaiseCaptureCanceled() : Return False

        Dim State As MouseState
        Try
            State = mobjDevice.CurrentMouseState()
        Catch
            Return False
        End Try

        mobjButtonsPressed.Clear()
        mobjButtonsReleased.Clear()

        Dim Buttons() As Byte = State.GetMouseButtons()
        ' Math.Min keeps the loop inside the eight stored states even if DirectInput reports more
        ' buttons.
        For i As Integer = 0 To Math.Min(Buttons.Length, mblnButtonStates.Length) - 1
            Dim Down As Boolean = Buttons(i) <> 0
            ' For example, pressing the left button gives Buttons(0) non-zero while its stored
            ' state is False, so 0 is added and ButtonPressed(0) raised; later Captures while it
            ' stays held raise nothing.
            If Down AndAlso Not mblnButtonStates(i) Then
                mobjButtonsPressed.Add(i)
                Try
                    RaiseEvent ButtonPressed(i)
                Catch
                End Try
            ElseIf Not Down AndAlso mblnButtonStates(i) Then
                mobjButtonsReleased.Add(i)
                Try
                    RaiseEvent ButtonReleased(i)
                Catch
                End Try
            End If
            mblnButtonStates(i) = Down
        Next

        ' Each raise has its own Try, so a throwing listener does not stop the remaining events or
        ' the return of True.
        Try
            If mobjButtonsPressed.Count <> 0 Then RaiseEvent ButtonsDown(mobjButtonsPressed)
        Catch
        End Try
        Try
            If mobjButtonsReleased.Count <> 0 Then RaiseEvent ButtonsUp(mobjButtonsReleased)
        Catch
        End Try

        ' Readings are relative, so motion of 3 then 3 raises XAxisChanged once, and stopping
        ' raises XAxisChanged(0).
        Dim Previous As MouseState = mobjState
        mobjState = State
        Try
            If State.X <> Previous.X Then RaiseEvent XAxisChanged(State.X)
        Catch
        End Try
        Try
            If State.Y <> Previous.Y Then RaiseEvent YAxisChanged(State.Y)
        Catch
        End Try
        Try
            If State.Z <> Previous.Z Then RaiseEvent ZAxisChanged(State.Z)
        Catch
        End Try

        RaiseAfterCapture()
        Return True
    End Function

End Class
