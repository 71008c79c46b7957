' Keeps a registry of named DirectInput mouse devices in mobjMousers and works on them through two
' layers of functions. The named functions look up the entry for DeviceName, report an unknown
' name through SpecifyError and return False. Most of them also return False, without reporting,
' when the entry's initialized flag is off. The parameterless overloads forward the same calls
' with the name held in mstrCurrentMouse. Offset readers return the axis values of one
' CurrentMouseState snapshot, while position readers add those values to the Vector3 kept on the
' entry, which SetMousePosition overwrites. A device comes from InitMouse, gets its cooperative
' level and is acquired before reads, and ShutDownMouse unacquires, disposes and removes it.
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic
Imports Microsoft.DirectX
Imports Microsoft.DirectX.DirectInput

Public Module Mouse

    '[- Set/Get for Current Mouse -]

    ' Mouse Device Variables
    Friend mobjMousers As New Dictionary(Of String, MDevice)
    ''' <summary>
    ''' Name used by every parameterless overload below. InitMouse sets it by default and
    ''' SetCurrentMouse changes it. ShutDownMouse puts it back to String.Empty when the current
    ''' device is removed, so until another device is made current those overloads look up that name
    ''' and fail like any unknown device.
    ''' </summary>
    Friend mstrCurrentMouse As String = String.Empty

    '[- Get the current Mouse name -]
    '[- Set Mouse to Current -]

    Public Function GetCurrentMouseName() As String
        Return mstrCurrentMouse
    End Function

    ''' <summary>
    ''' Nothing is turned away first because Dictionary.ContainsKey throws ArgumentNullException for
    ''' a null key. An unknown name returns False without calling SpecifyError and leaves the
    ''' current device unchanged.
    ''' </summary>
    Public Function SetCurrentMouse(ByVal Name As String) As Boolean
        If Name Is Nothing Then Return False
        If Not mobjMousers.ContainsKey(Name) Then Return False
        mstrCurrentMouse = Name
        Return True
    End Function

    '[- Mouse Functions -]

    Public Function AcquireMouse() As Boolean
        ' Each parameterless overload from here on only forwards mstrCurrentMouse to the named
        ' overload of the same name, so all checks, errors and results come from that overload.
        Return AcquireMouse(mstrCurrentMouse)
    End Function

    Public Function UnacquireMouse() As Boolean
        Return UnacquireMouse(mstrCurrentMouse)
    End Function

    Public Function SetMouseCooperativeLevel(ByVal Ctrl As Windows.Forms.Control, _
    ByVal Flags As CooperativeLevelFlags) As Boolean
        ' In DirectInput the cooperative level is set while the device is not acquired, so this
        ' belongs between InitMouse and AcquireMouse.
        Return SetMouseCooperativeLevel(mstrCurrentMouse, Ctrl, Flags)
    End Function

    Public Function IsMouseKeyPressed(ByVal Button As Integer) As Boolean
        Return IsMouseKeyPressed(mstrCurrentMouse, Button)
    End Function

    Public Function GetPressedMouseButtons(ByRef Buttons() As Byte) As Boolean
        Return GetPressedMouseButtons(mstrCurrentMouse, Buttons)
    End Function

    Public Function GetMouseOffset(ByRef Offset As Vector3) As Boolean
        Return GetMouseOffset(mstrCurrentMouse, Offset)
    End Function

    Public Function GetMouseOffset(ByRef Offset As Vector2) As Boolean
        Return GetMouseOffset(mstrCurrentMouse, Offset)
    End Function

    Public Function GetMouseOffset(ByRef XOffset As Integer, _
    ByRef YOffset As Integer) As Boolean
        Return GetMouseOffset(mstrCurrentMouse, XOffset, YOffset)
    End Function

    Public Function GetMouseOffset(ByRef XOffset As Integer, _
    ByRef YOffset As Integer, ByRef ZOffset As Integer) As Boolean
        Return GetMouseOffset(mstrCurrentMouse, XOffset, YOffset, ZOffset)
    End Function

    Public Function GetMouseOffset(ByRef XOffset As Single, _
    ByRef YOffset As Single) As Boolean
        Return GetMouseOffset(mstrCurrentMouse, XOffset, YOffset)
    End Function

    Public Function GetMouseOffset(ByRef XOffset As Single, _
    ByRef YOffset As Single, ByRef ZOffset As Single) As Boolean
        Return GetMouseOffset(mstrCurrentMouse, XOffset, YOffset, ZOffset)
    End Function

    Public Function GetMousePosition(ByRef Offset As Vector3) As Boolean
        Return GetMousePosition(mstrCurrentMouse, Offset)
    End Function

    Public Function GetMousePosition(ByRef Offset As Vector2) As Boolean
        Return GetMousePosition(mstrCurrentMouse, Offset)
    End Function

    Public Function GetMousePosition(ByRef XOffset As Integer, _
    ByRef YOffset As Integer) As Boolean
        Return GetMousePosition(mstrCurrentMouse, XOffset, YOffset)
    End Function

    Public Function GetMousePosition(ByRef XOffset As Integer, _
    ByRef YOffset As Integer, ByRef ZOffset As Integer) As Boolean
        Return GetMousePosition(mstrCurrentMouse, XOffset, YOffset, ZOffset)
    End Function

    Public Function GetMousePosition(ByRef XOffset As Single, _
    ByRef YOffset As Single) As Boolean
        Return GetMousePosition(mstrCurrentMouse, XOffset, YOffset)
    End Function

    Public Function GetMousePosition(ByRef XOffset As Single, _
    ByRef YOffset As Single, ByRef ZOffset As Single) As Boolean
        Return GetMousePosition(mstrCurrentMouse, XOffset, YOffset, ZOffset)
    End Function

    Public Function SetMousePosition(ByVal Position As Vector3) As Boolean
        Return SetMousePosition(mstrCurrentMouse, Position)
    End Function

    Public Function SetMousePosition(ByVal Position As Vector2) As Boolean
        Return SetMousePosition(mstrCurrentMouse, Position)
    End Function

    Public Function SetMousePosition(ByVal XPosition As Integer, _
    ByVal YPosition As Integer) As Boolean
        Return SetMousePosition(mstrCurrentMouse, XPosition, YPosition)
    End Function

    Public Function SetMousePosition(ByVal XPosition As Integer, _
    ByVal YPosition As Integer, ByVal ZPosition As Integer) As Boolean
        Return SetMousePosition(mstrCurrentMouse, XPosition, YPosition, ZPosition)
    End Function

    Public Function SetMousePosition(ByVal XPosition As Single, _
    ByVal YPosition As Single) As Boolean
        Return SetMousePosition(mstrCurrentMouse, XPosition, YPosition)
    End Function

    Public Function SetMousePosition(ByVal XPosition As Single, _
    ByVal YPosition As Single, ByVal ZPosition As Single) As Boolean
        Return SetMousePosition(mstrCurrentMouse, XPosition, YPosition, ZPosition)
    End Function

    Public Function GetMouseState(ByRef State As MouseState) As Boolean
        Return GetMouseState(mstrCurrentMouse, State)
    End Function

    Public Function ShutDownMouse() As Boolean
        Return ShutDownMouse(mstrCurrentMouse)
    End Function

    Public Function IsMouseInitilized() As Boolean
        Return IsMouseInitilized(mstrCurrentMouse)
    End Function


    '[- Mouse API -]

    '[- Mouse Management -]
    Public Function AcquireMouse(ByVal DeviceName As String) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.AcquireMouse", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        ' An entry that exists but has its flag off returns False without a SpecifyError report,
        ' unlike an unknown name. The named functions do not check DeviceName for Nothing, so
        ' ContainsKey throws ArgumentNullException for it.
        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        ' Acquire runs outside any Try, so a DirectInput failure reaches the caller as an
        ' exception rather than a False result.
        If dev.mblnMouseInitilized = False Then Return False
        ' Acquire the device
        dev.mobjDevice.Acquire()
        ' Clearing dev only drops this local reference; the entry remains in mobjMousers until
        ' ShutDownMouse removes it.
        dev = Nothing
        Return True
    End Function

    Public Function UnacquireMouse(ByVal DeviceName As String) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.UnacquireMouse", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        ' As with AcquireMouse, Unacquire is not wrapped in a Try, so device errors propagate to
        ' the caller.
        If dev.mblnMouseInitilized = False Then Return False
        ' Release the device
        dev.mobjDevice.Unacquire()
        dev = Nothing
        Return True
    End Function

    Public Function SetMouseCooperativeLevel(ByVal DeviceName As String, _
    ByVal Ctrl As Windows.Forms.Control, ByVal Flags As CooperativeLevelFlags) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.SetMouseSetCooperativeLevel", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        ' Ctrl and Flags go straight to DirectInput without checks; an exception from
        ' SetCooperativeLevel reaches the caller and nothing in the entry changes.
        If dev.mblnMouseInitilized = False Then Return False
        ' Set the cooperativity
        dev.mobjDevice.SetCooperativeLevel(Ctrl, Flags)
        dev = Nothing
        Return True
    End Function

    '[- Mouse Configuration -]

    Public Function InitMouse(ByVal DeviceName As String, Optional ByVal MakeCurrent As Boolean = True) As Boolean
        ' Error Checking
        If mobjMousers.ContainsKey(DeviceName) Then
            ' Names are unique keys, so a second InitMouse with the same name fails here and
            ' leaves the existing device untouched.
            SpecifyError("DXTools.Mouse.InitMouse", _
            "A device with that name has already been initilized!")
            Return False
        End If

        ' Configure a new input device
        Dim dev As New MDevice
        ' Every name gets its own Device on the system mouse, so two registered names read the
        ' same physical mouse through separate devices. If the constructor throws, the Add below
        ' never runs and nothing is registered.
        dev.mobjDevice = New Device(SystemGuid.Mouse)
        dev.mblnMouseInitilized = True

        ' The entry is added only after the device exists and its flag is True, so any registered
        ' entry created here starts out usable by the other functions.
        mobjMousers.Add(DeviceName, dev)

        ' With the default MakeCurrent = True, each successful InitMouse takes over the
        ' parameterless overloads, even if another device was current.
        If MakeCurrent = True Then mstrCurrentMouse = DeviceName
        Return True
    End Function

    '[- Device Input -]
    Public Function IsMouseKeyPressed(ByVal DeviceName As String, ByVal Button As Integer) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.IsMouseKeyPressed", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False
        ' Get the current states
        Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
        ' Button indexes the array from GetMouseButtons, so a value past its end throws. CBool
        ' turns any nonzero byte into True, for example 128 gives True and 0 gives False.
        ' CurrentMouseState is read outside a Try here, so an unacquired device throws instead of
        ' returning False.
        Return CBool(StateOff.GetMouseButtons()(Button))
    End Function

    Public Function GetPressedMouseButtons(ByVal DeviceName As String, ByRef Keys() As Byte) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetPressedMouseKeys", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False
        ' On failure Keys keeps whatever array the caller passed in, and the result is False. On
        ' success it is replaced by a new array from the current state.
        Try
            ' Get the New States
            Keys = dev.mobjDevice.CurrentMouseState.GetMouseButtons
        Catch
            Return False
        End Try
        dev = Nothing
        Return True
    End Function

    Public Function GetMouseOffset(ByVal DeviceName As String, ByRef XOffset As Integer, _
    ByRef YOffset As Integer) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMouseOffset", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        ' Any exception from reading the state, such as from a device that has not been acquired,
        ' becomes a False result, and the ByRef arguments keep their incoming values.
        Try
            ' Get the current states
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            ' These values are the movement reported by the device, not a screen position. Both
            ' axes are read from the same CurrentMouseState snapshot.
            XOffset = StateOff.X
            YOffset = StateOff.Y
        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function

    Public Function GetMouseOffset(ByVal DeviceName As String, ByRef XOffset As Integer, _
    ByRef YOffset As Integer, ByRef ZOffset As Integer) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMouseOffset", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        Try
            ' Get the current states
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            ' X, Y and Z all come from the same state snapshot.
            XOffset = StateOff.X
            YOffset = StateOff.Y
            ' Z is the third axis of the same state, which on a mouse carries the wheel.
            ZOffset = StateOff.Z
        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function

    Public Function GetMouseOffset(ByVal DeviceName As String, ByRef XOffset As Single, _
    ByRef YOffset As Single) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMouseOffset", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        Try
            ' Get the current states
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            ' The state axes are Integers widened to Single, so these overloads return whole
            ' numbers in Single form, the same values as the Integer overloads.
            XOffset = StateOff.X
            YOffset = StateOff.Y
        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function

    Public Function GetMouseOffset(ByVal DeviceName As String, ByRef XOffset As Single, _
    ByRef YOffset As Single, ByRef ZOffset As Single) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMouseOffset", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        Try
            ' Get the current states
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            XOffset = StateOff.X
            YOffset = StateOff.Y
            ZOffset = StateOff.Z
        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function

    Public Function GetMousePosition(ByVal DeviceName As String, ByRef Pos As Vector3) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMousePosition", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        Try
            ' Get the New States
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            ' Only this overload adds the Z axis to the stored position. Each call takes a fresh
            ' CurrentMouseState, so calling an offset reader and a position reader in turn gives
            ' each one its own snapshot. No bounds are applied, so the position can go negative or
            ' grow without limit.
            dev.mobjMousePosition = Vector3.Add(dev.mobjMousePosition, New Vector3(StateOff.X, StateOff.Y, StateOff.Z))
            Pos = dev.mobjMousePosition

        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function

    Public Function GetMousePosition(ByVal DeviceName As String, ByRef XPosition As Integer, _
    ByRef YPosition As Integer) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMousePosition", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        Try
            ' Get the New States
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            ' Z gets 0 added, so the two-axis and Integer/Single position readers never change the
            ' stored Z. For example, stored (10, 20, 4) with state X = 3, Y = -5 becomes (13, 15,
            ' 4).
            dev.mobjMousePosition = Vector3.Add(dev.mobjMousePosition, New Vector3(StateOff.X, StateOff.Y, 0.0!))
            ' CInt rounds half to even, so a stored X of 10.5 gives 10 and 11.5 gives 12.
            ' Fractions can only come from a Single or Vector passed to SetMousePosition, since
            ' the added axis values are whole numbers.
            XPosition = CInt(dev.mobjMousePosition.X)
            YPosition = CInt(dev.mobjMousePosition.Y)

        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function

    Public Function GetMousePosition(ByVal DeviceName As String, ByRef XPosition As Integer, _
    ByRef YPosition As Integer, ByRef ZPosition As Integer) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMousePosition", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        Try
            ' Get the New States
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            dev.mobjMousePosition = Vector3.Add(dev.mobjMousePosition, New Vector3(StateOff.X, StateOff.Y, 0.0!))
            XPosition = CInt(dev.mobjMousePosition.X)
            YPosition = CInt(dev.mobjMousePosition.Y)
            ' The Z returned here changes only through SetMousePosition or the Vector3
            ' GetMousePosition, since this overload adds 0 to it.
            ZPosition = CInt(dev.mobjMousePosition.Z)

        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function


    Public Function GetMousePosition(ByVal DeviceName As String, ByRef XPosition As Single, _
    ByRef YPosition As Single) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMousePosition", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        Try
            ' Get the New States
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            dev.mobjMousePosition = Vector3.Add(dev.mobjMousePosition, New Vector3(StateOff.X, StateOff.Y, 0.0!))
            ' The Single overloads return the stored components without rounding, so fractions set
            ' through SetMousePosition come back unchanged.
            XPosition = dev.mobjMousePosition.X
            YPosition = dev.mobjMousePosition.Y

        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function

    Public Function GetMousePosition(ByVal DeviceName As String, ByRef XPosition As Single, _
    ByRef YPosition As Single, ByRef ZPosition As Single) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMousePosition", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        Try
            ' Get the New States
            Dim StateOff As MouseState = dev.mobjDevice.CurrentMouseState
            dev.mobjMousePosition = Vector3.Add(dev.mobjMousePosition, New Vector3(StateOff.X, StateOff.Y, 0.0!))
            XPosition = dev.mobjMousePosition.X
            YPosition = dev.mobjMousePosition.Y
            ZPosition = dev.mobjMousePosition.Z

        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function


    Public Function SetMousePosition(ByVal DeviceName As String, _
    ByVal Pos As Vector3) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.SetMousePosition", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False
        ' Only the stored vector is overwritten; the system cursor does not move. The next
        ' GetMousePosition adds its movement on top of this value.
        Try
            ' Preform the overrite
            dev.mobjMousePosition = Pos
        Catch
            Return False
        End Try
        dev = Nothing
        Return True
    End Function

    Public Function GetMouseOffset(ByVal DeviceName As String, ByRef Offset As Vector3) As Boolean
        Dim X, Y, Z As Single
        ' Goes through the Single three-axis overload, so unknown names and read failures return
        ' False there, and Offset is only assigned on success.
        If Not GetMouseOffset(DeviceName, X, Y, Z) Then Return False
        Offset = New Vector3(X, Y, Z)
        Return True
    End Function

    Public Function GetMouseOffset(ByVal DeviceName As String, ByRef Offset As Vector2) As Boolean
        Dim X, Y As Single
        ' Same pattern with the two-axis Single overload; Offset keeps its incoming value on
        ' failure.
        If Not GetMouseOffset(DeviceName, X, Y) Then Return False
        Offset = New Vector2(X, Y)
        Return True
    End Function

    Public Function GetMousePosition(ByVal DeviceName As String, ByRef Pos As Vector2) As Boolean
        Dim X, Y As Single
        ' Uses the two-axis Single reader, so the stored position moves by X and Y only and its Z
        ' stays as it was.
        If Not GetMousePosition(DeviceName, X, Y) Then Return False
        Pos = New Vector2(X, Y)
        Return True
    End Function

    Public Function SetMousePosition(ByVal DeviceName As String, ByVal Pos As Vector2) As Boolean
        ' Routed through the two-axis Single overload, so the stored Z is kept rather than set to
        ' 0.
        Return SetMousePosition(DeviceName, Pos.X, Pos.Y)
    End Function

    Public Function SetMousePosition(ByVal DeviceName As String, ByVal XPosition As Integer, _
    ByVal YPosition As Integer) As Boolean
        ' Widened to Single and sent to the two-axis overload, so this path also keeps the stored
        ' Z.
        Return SetMousePosition(DeviceName, CSng(XPosition), CSng(YPosition))
    End Function

    Public Function SetMousePosition(ByVal DeviceName As String, ByVal XPosition As Integer, _
    ByVal YPosition As Integer, ByVal ZPosition As Integer) As Boolean
        Return SetMousePosition(DeviceName, New Vector3(XPosition, YPosition, ZPosition))
    End Function

    ''' <summary>
    ''' The two-axis overloads keep the stored Z.
    ''' </summary>
    Public Function SetMousePosition(ByVal DeviceName As String, ByVal XPosition As Single, _
    ByVal YPosition As Single) As Boolean
        ' For an unknown name, Item below would throw KeyNotFoundException. Passing a zero vector
        ' to the Vector3 overload instead lets it report the name through SpecifyError and return
        ' False.
        If Not mobjMousers.ContainsKey(DeviceName) Then Return SetMousePosition(DeviceName, New Vector3)
        ' Reads Z from the registered entry. For example, a stored (5, 5, 7) followed by
        ' SetMousePosition(1, 2) gives (1, 2, 7).
        Return SetMousePosition(DeviceName, New Vector3(XPosition, YPosition, mobjMousers.Item(DeviceName).mobjMousePosition.Z))
    End Function

    Public Function SetMousePosition(ByVal DeviceName As String, ByVal XPosition As Single, _
    ByVal YPosition As Single, ByVal ZPosition As Single) As Boolean
        Return SetMousePosition(DeviceName, New Vector3(XPosition, YPosition, ZPosition))
    End Function

    Public Function GetMouseState(ByVal DeviceName As String, _
    ByRef State As MouseState) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.GetMouseState", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        If dev.mblnMouseInitilized = False Then Return False

        ' The full snapshot gives callers every axis and button from one read, unlike the separate
        ' getters, which each read their own state. Failure returns False and leaves State as
        ' passed in.
        Try
            ' Get the current states
            State = dev.mobjDevice.CurrentMouseState
        Catch
            Return False
        End Try

        dev = Nothing
        Return True
    End Function

    '[- Mouse termination -]
    Public Function ShutDownMouse(ByVal DeviceName As String) As Boolean
        ' Error Checking
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.ShutDownMouse", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Dim dev As MDevice = mobjMousers.Item(DeviceName)
        ' An entry with its flag already off returns True and is not removed from mobjMousers, so
        ' it still occupies its name for InitMouse.
        If dev.mblnMouseInitilized = False Then Return True

        ' Release the data port
        dev.mobjDevice.Unacquire()

        ' Destroy the object
        dev.mobjDevice.Dispose()
        ' The device is unacquired before Dispose, and the reference and flag are cleared before
        ' the entry leaves the dictionary.
        dev.mobjDevice = Nothing
        dev.mblnMouseInitilized = False
        dev = Nothing

        ' Remove it from the Collection
        mobjMousers.Remove(DeviceName)
        ' Clearing the current name keeps the parameterless overloads from reaching the removed
        ' device. They then fail like an unknown name until another device is made current.
        If mstrCurrentMouse = DeviceName Then mstrCurrentMouse = String.Empty

        Return True
    End Function

    Public Function IsMouseInitilized(ByVal DeviceName As String) As Boolean
        ' An unknown name is reported through SpecifyError before returning False, so calling this
        ' only to test whether a name exists still raises that report.
        If Not mobjMousers.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Mouse.IsMouseInitilized", _
            "A device with that name has not been initilized yet!")
            Return False
        End If

        Return mobjMousers.Item(DeviceName).mblnMouseInitilized
    End Function

End Module
