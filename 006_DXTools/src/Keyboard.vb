' Keeps a registry of DirectInput keyboard devices under caller-chosen names, plus a current name
' used by the overloads that take no device name. InitKeyboard creates a device and can make it
' current. SetKBCooperativeLevel and AcquireKeyboard pass through to that device before the read
' functions query it. The other named overloads first check that the name is registered, report
' through SpecifyError and return False if not, then look at the initialized flag.
' ShutDownKeyboard unacquires, disposes and unregisters the device, and clears the current name if
' it named that device.
Imports Microsoft.directx
Imports Microsoft.directx.directinput

''' <summary>
''' Pairs a DirectInput device with its initialized flag. InitKeyboard sets the flag True when it
''' registers the entry, and ShutDownKeyboard sets it False just before removing the entry.
''' </summary>
Public Class KBDevice
    Friend mobjDevice As Device
    Friend mblnKBInitilized As Boolean = False
End Class

Public Module Keyboard
    ''' <summary>
    ''' The default string comparer makes names case-sensitive. ContainsKey throws
    ''' ArgumentNullException for a Nothing name.
    ''' </summary>
    Friend mobjKeyboards As New Dictionary(Of String, KBDevice)
    ''' <summary>
    ''' The nameless overloads forward this value unchanged, so they act on whichever device it
    ''' names at call time.
    ''' </summary>
    Friend mstrCurrentKeyboard As String = String.Empty

    'Returns the name of the current 
    'device used for calls in this class
    'that do not require a device name
    'you will get an empty string if 
    'there is not a currently defined
    'device ( have you initilized a 
    'keyboard yet?
    Public Function GetCurrentKeyboardName() As String
        Return mstrCurrentKeyboard
    End Function

    'This sets the current device to 
    'the name you specify if it does
    'not exist it will return false
    'this allows you to manage several
    'keyboards but for ease of use you
    'can initilized one and allow all
    'calls to default to the one currently
    'in place...not sure if I like this..
    Public Function SetCurrentKeyboard(ByVal Name As String) As Boolean
        ' Tested before ContainsKey, which would throw on Nothing. An unknown name leaves the
        ' current keyboard unchanged.
        If Name Is Nothing Then Return False
        If Not mobjKeyboards.ContainsKey(Name) Then Return False
        mstrCurrentKeyboard = Name
        Return True
    End Function

    ''' <summary>
    ''' These nameless overloads only forward mstrCurrentKeyboard and add no checks of their own.
    ''' </summary>
    Public Function AcquireKeyboard() As Boolean
        Return AcquireKeyboard(mstrCurrentKeyboard)
    End Function

    Public Function UnacquireKeyboard() As Boolean
        Return UnacquireKeyboard(mstrCurrentKeyboard)
    End Function

    Public Function SetKBCooperativeLevel(ByVal Ctrl As System.Windows.Forms.Control, ByVal Flags As CooperativeLevelFlags) As Boolean
        Return SetKBCooperativeLevel(mstrCurrentKeyboard, Ctrl, Flags)
    End Function

    Public Function IsKBKeyPressed(ByVal Key As Key) As Boolean
        Return IsKBKeyPressed(mstrCurrentKeyboard, Key)
    End Function

    Public Function GetPressedKBKeys(ByRef Keys() As Key) As Boolean
        Return GetPressedKBKeys(mstrCurrentKeyboard, Keys)
    End Function

    Public Function GetKBState(ByRef State As KeyboardState) As Boolean
        Return GetKBState(mstrCurrentKeyboard, State)
    End Function

    Public Function ShutDownKeyboard() As Boolean
        Return ShutDownKeyboard(mstrCurrentKeyboard)
    End Function

    Public Function IsKeyboardInitilized() As Boolean
        Return IsKeyboardInitilized(mstrCurrentKeyboard)
    End Function

    ''' <summary>
    ''' Returns True once Acquire returns. An exception from Acquire is not caught here and reaches
    ''' the caller, unlike in GetPressedKBKeys and GetKBState.
    ''' </summary>
    Public Function AcquireKeyboard(ByVal DeviceName As String) As Boolean
        If Not mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.AcquireKeyboard", "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim kbd As KBDevice = mobjKeyboards(DeviceName)
        If Not kbd.mblnKBInitilized Then Return False
        kbd.mobjDevice.Acquire()
        ' Clears only the local variable; the device stays registered.
        kbd = Nothing
        Return True
    End Function

    Public Function UnacquireKeyboard(ByVal DeviceName As String) As Boolean
        If Not mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.UnacquireKeyboard", "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim kbd As KBDevice = mobjKeyboards(DeviceName)
        If Not kbd.mblnKBInitilized Then Return False
        kbd.mobjDevice.Unacquire()
        kbd = Nothing
        Return True
    End Function

    Public Function SetKBCooperativeLevel(ByVal DeviceName As String, ByVal Ctrl As System.Windows.Forms.Control, ByVal Flags As CooperativeLevelFlags) As Boolean
        If Not mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.SetKBSetCooperativeLevel", "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim kbd As KBDevice = mobjKeyboards(DeviceName)
        If Not kbd.mblnKBInitilized Then Return False
        ' Ctrl and Flags go straight to the device, and any exception from DirectInput propagates.
        kbd.mobjDevice.SetCooperativeLevel(Ctrl, Flags)
        kbd = Nothing
        Return True
    End Function

    ''' <summary>
    ''' A duplicate name is refused with an error rather than replacing the existing device. With
    ''' MakeCurrent False the device is registered, but nameless calls keep using the previous
    ''' current keyboard.
    ''' </summary>
    Public Function InitKeyboard(ByVal DeviceName As String, Optional ByVal MakeCurrent As Boolean = True) As Boolean
        If mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.InitKeyboard", "A device with that name has already been initilized!")
            Return False
        End If
        Dim KBD As New KBDevice
        ' Each registered name gets its own Device over the system keyboard.
        KBD.mobjDevice = New Device(SystemGuid.Keyboard)
        KBD.mblnKBInitilized = True
        mobjKeyboards.Add(DeviceName, KBD)
        If MakeCurrent Then
            mstrCurrentKeyboard = DeviceName
        End If
        Return True
    End Function

    Public Function IsKBKeyPressed(ByVal DeviceName As String, ByVal Key As Key) As Boolean
        If Not mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.IsKBKeyPressed", "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim kbd As KBDevice = mobjKeyboards(DeviceName)
        If Not kbd.mblnKBInitilized Then Return False
        ' Reads a fresh state snapshot on every call, so testing several keys this way queries the
        ' device once per key, while GetKBState reads one snapshot for all of them. Read
        ' exceptions are not caught here.
        Return kbd.mobjDevice.GetCurrentKeyboardState()(Key)
    End Function

    Public Function GetPressedKBKeys(ByVal DeviceName As String, ByRef Keys() As Key) As Boolean
        If Not mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.GetPressedKBKeys", "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim kbd As KBDevice = mobjKeyboards(DeviceName)
        If Not kbd.mblnKBInitilized Then Return False
        Try
            ' Keys is assigned only when the read succeeds. On an exception the caller's array is
            ' left as it was and the function returns False.
            Keys = kbd.mobjDevice.GetPressedKeys
        Catch
            Return False
        End Try
        kbd = Nothing
        Return True
    End Function

    Public Function GetKBState(ByVal DeviceName As String, ByRef State As KeyboardState) As Boolean
        If Not mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.GetKBState", "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim kbd As KBDevice = mobjKeyboards(DeviceName)
        If Not kbd.mblnKBInitilized Then Return False
        Try
            ' As with GetPressedKBKeys, State keeps its previous value when the read throws.
            State = kbd.mobjDevice.GetCurrentKeyboardState
        Catch
            Return False
        End Try
        kbd = Nothing
        Return True
    End Function

    Public Function ShutDownKeyboard(ByVal DeviceName As String) As Boolean
        If Not mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.ShutDownKeyboard", "A device with that name has not been initilized yet!")
            Return False
        End If
        Dim kbd As KBDevice = mobjKeyboards(DeviceName)
        ' An entry whose flag is already False returns True and is left in the dictionary.
        If Not kbd.mblnKBInitilized Then Return True
        ' Unacquire runs before Dispose. The entry is then removed, so InitKeyboard can reuse the
        ' name.
        kbd.mobjDevice.Unacquire()
        kbd.mobjDevice.Dispose()
        kbd.mobjDevice = Nothing
        kbd.mblnKBInitilized = False
        kbd = Nothing
        mobjKeyboards.Remove(DeviceName)
        ' Clearing the current name keeps the nameless overloads from reaching the disposed
        ' device.
        If DeviceName = mstrCurrentKeyboard Then mstrCurrentKeyboard = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' An unknown name is reported through SpecifyError as well as returning False, so probing with
    ''' this function also produces an error report.
    ''' </summary>
    Public Function IsKeyboardInitilized(ByVal DeviceName As String) As Boolean
        If Not mobjKeyboards.ContainsKey(DeviceName) Then
            SpecifyError("DXTools.Keyboard.IsKeyboardInitilized", "A device with that name has not been initilized yet!")
            Return False
        End If
        Return mobjKeyboards(DeviceName).mblnKBInitilized
    End Function
End Module
