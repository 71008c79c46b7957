Option Explicit On
Option Strict On

Imports Microsoft.DirectX.DirectInput

''' <summary>
''' Polling joystick or gamepad. Each successful Capture compares DirectInput's current state
''' with the one before it and raises AxisChanged for each axis, slider (Index is the slider
''' number) and POV hat (Index is the hat number, Value in hundredths of a degree or -1) that
''' moved, then ButtonPressed/ButtonReleased per button and ButtonsDown/ButtonsUp as batches.
''' Buttons are numbered from 1, as ActionManager reads "joy1"/"button1". Axis and slider values
''' are scaled to the range SetMinMaxValues gives (by default the device's 0 to 65535).
''' </summary>
Public Class Joystick
    Inherits BaseInput

    Public Enum Axis
        X
        Y
        Z
        Rx
        Ry
        Rz
        Slider
        POV
    End Enum

    ''' <summary>
    ''' What an axis reports. This class reads positions.
    ''' </summary>
    Public Enum AxisComponent
        Position
        Velocity
        Acceleration
        Force
    End Enum

    Public Event AxisChanged(ByVal Axis As Axis, ByVal Component As AxisComponent, ByVal Index As Integer, ByVal Value As Integer)
    Public Event ButtonPressed(ByVal ButtonIndex As Integer)
    Public Event ButtonReleased(ByVal ButtonIndex As Integer)
    Public Event ButtonsDown(ByVal Buttons As ButtonList)
    Public Event ButtonsUp(ByVal Buttons As ButtonList)

    Protected Friend mintValues() As Integer
    Protected Friend mblnButtonStates() As Boolean
    Protected Friend mintMin As Integer = 0
    Protected Friend mintMax As Integer = 65535

    Private mobjButtonsPressed As New ButtonList
    Private mobjButtonsReleased As New ButtonList

    Sub New(ByVal DeviceGuid As Guid, ByVal Control As System.Windows.Forms.Control, ByVal Exclusive As Boolean, ByVal Foreground As Boolean)
        MyBase.New()

        mobjControl = Control
        mblnExclusive = Exclusive
        mblnForeground = Foreground

        Try
            mobjDevice = New Device(DeviceGuid)
        Catch
            FreeDirectInput()
            Throw New InputException("Could not create device.")
        End Try

        RebuildFlags()

        Try
            mobjDevice.Acquire()
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the first attached device with this product name (case ignored).
    ''' </summary>
    Sub New(ByVal Name As String, ByVal Control As System.Windows.Forms.Control, ByVal Exclusive As Boolean, ByVal Foreground As Boolean)
        Me.New(FindGuid(Name), Control, Exclusive, Foreground)
    End Sub

    Private Shared Function FindGuid(ByVal Name As String) As Guid
        Dim g As Guid
        If Not Manager.GetDeviceGuid(Name, True, g) Then Throw New InputException("No device is named '" & Name & "'.")
        Return g
    End Function

    Public Sub SetMinMaxValues(ByVal Min As Integer, ByVal Max As Integer)
        mintMin = Min
        mintMax = Max
    End Sub

    Private Function Scale(ByVal Value As Integer) As Integer
        Return CInt(mintMin + CLng(Value) * (CLng(mintMax) - mintMin) \ 65535)
    End Function

    Public Overrides Function Capture() As Boolean
        If disposedValue Then Return False
        Dim cancel As Boolean = False
        RaiseBeforeCapture(cancel)
        If cancel Then RaiseCaptureCanceled() : Return False

        Dim State As JoystickState
        Try
            State = mobjDevice.CurrentJoystickState()
        Catch
            Return False
        End Try

        ' Axes, then sliders, then POV hats, as (axis, index, value).
        Dim Readings As New List(Of Integer())
        Dim Positions() As Integer = {State.X, State.Y, State.Z, State.Rx, State.Ry, State.Rz}
        For i As Integer = 0 To 5
            Readings.Add(New Integer() {i, 0, Scale(Positions(i))})
        Next
        Dim Sliders() As Integer = State.GetSlider()
        For i As Integer = 0 To Sliders.Length - 1
            Readings.Add(New Integer() {Axis.Slider, i, Scale(Sliders(i))})
        Next
        Dim POVs() As Integer = State.GetPointOfView()
        For i As Integer = 0 To POVs.Length - 1
            Readings.Add(New Integer() {Axis.POV, i, POVs(i)})
        Next

        Dim First As Boolean = mintValues Is Nothing
        If First Then ReDim mintValues(Readings.Count - 1)
        For i As Integer = 0 To Math.Min(Readings.Count, mintValues.Length) - 1
            If First OrElse Readings(i)(2) <> mintValues(i) Then
                mintValues(i) = Readings(i)(2)
                If Not First Then
                    Try
                        RaiseEvent AxisChanged(CType(Readings(i)(0), Axis), AxisComponent.Position, Readings(i)(1), Readings(i)(2))
                    Catch
                    End Try
                End If
            End If
        Next

        mobjButtonsPressed.Clear()
        mobjButtonsReleased.Clear()
        Dim Buttons() As Byte = State.GetButtons()
        If mblnButtonStates Is Nothing Then ReDim mblnButtonStates(Buttons.Length - 1)
        For i As Integer = 0 To Math.Min(Buttons.Length, mblnButtonStates.Length) - 1
            Dim Down As Boolean = Buttons(i) <> 0
            If Down AndAlso Not mblnButtonStates(i) Then
                mobjButtonsPressed.Add(i + 1)
                Try
                    RaiseEvent ButtonPressed(i + 1)
                Catch
                End Try
            ElseIf Not Down AndAlso mblnButtonStates(i) Then
                mobjButtonsReleased.Add(i + 1)
                Try
                    RaiseEvent ButtonReleased(i + 1)
                Catch
                End Try
            End If
            mblnButtonStates(i) = Down
        Next

        Try
            If mobjButtonsPressed.Count <> 0 Then RaiseEvent ButtonsDown(mobjButtonsPressed)
        Catch
        End Try
        Try
            If mobjButtonsReleased.Count <> 0 Then RaiseEvent ButtonsUp(mobjButtonsReleased)
        Catch
        End Try

        RaiseAfterCapture()
        Return True
    End Function

End Class
