' Stand-in for Managed DirectX 9 DirectInput (Microsoft.DirectX.DirectInput), which no package registry
' serves. Manager.Devices lists one "Keyboard" and one "Mouse" (no joystick). Both devices read the
' application's own window messages through one Application message filter: the keyboard keeps the set of
' keys held (Windows virtual keys mapped to DirectInput key codes), the mouse sums its relative motion and
' wheel while acquired and keeps the buttons held. Devices are read from timer threads, so the state is
' locked. Only the members the project's files call are here.
Imports System.Windows.Forms

Namespace Microsoft.DirectX.DirectInput

    ''' <summary>
    ''' DirectInput key codes (keyboard scan codes); extended keys carry &amp;H80.
    ''' </summary>
    Public Enum Key
        Escape = 1
        D1 = 2
        D2 = 3
        D3 = 4
        D4 = 5
        D5 = 6
        D6 = 7
        D7 = 8
        D8 = 9
        D9 = 10
        D0 = 11
        Minus = 12
        Equals = 13
        BackSpace = 14
        Tab = 15
        Q = 16
        W = 17
        E = 18
        R = 19
        T = 20
        Y = 21
        U = 22
        I = 23
        O = 24
        P = 25
        LeftBracket = 26
        RightBracket = 27
        [Return] = 28
        LeftControl = 29
        A = 30
        S = 31
        D = 32
        F = 33
        G = 34
        H = 35
        J = 36
        K = 37
        L = 38
        SemiColon = 39
        Apostrophe = 40
        Grave = 41
        LeftShift = 42
        BackSlash = 43
        Z = 44
        X = 45
        C = 46
        V = 47
        B = 48
        N = 49
        M = 50
        Comma = 51
        Period = 52
        Slash = 53
        RightShift = 54
        NumPadStar = 55
        LeftAlt = 56
        Space = 57
        CapsLock = 58
        F1 = 59
        F2 = 60
        F3 = 61
        F4 = 62
        F5 = 63
        F6 = 64
        F7 = 65
        F8 = 66
        F9 = 67
        F10 = 68
        NumLock = 69
        Scroll = 70
        NumPad7 = 71
        NumPad8 = 72
        NumPad9 = 73
        NumPadMinus = 74
        NumPad4 = 75
        NumPad5 = 76
        NumPad6 = 77
        NumPadPlus = 78
        NumPad1 = 79
        NumPad2 = 80
        NumPad3 = 81
        NumPad0 = 82
        NumPadPeriod = 83
        OEM102 = 86
        F11 = 87
        F12 = 88
        NumPadEnter = 156
        RightControl = 157
        NumPadSlash = 181
        SysRq = 183
        RightAlt = 184
        Pause = 197
        Home = 199
        UpArrow = 200
        PageUp = 201
        LeftArrow = 203
        RightArrow = 205
        [End] = 207
        DownArrow = 208
        PageDown = 209
        Insert = 210
        Delete = 211
        LeftWindows = 219
        RightWindows = 220
        Apps = 221
        MediaSelect = 237
    End Enum

    <Flags()> Public Enum CooperativeLevelFlags
        Exclusive = 1
        NonExclusive = 2
        Foreground = 4
        Background = 8
    End Enum

    Public Enum DeviceType
        Mouse = 18
        Keyboard = 19
        Joystick = 20
    End Enum

    ''' <summary>
    ''' Offsets into the mouse data: the three axes, then one byte per button.
    ''' </summary>
    Public Enum MouseOffset
        X = 0
        Y = 4
        Z = 8
        Button0 = 12
        Button1 = 13
        Button2 = 14
        Button3 = 15
        Button4 = 16
        Button5 = 17
        Button6 = 18
        Button7 = 19
    End Enum

    ''' <summary>
    ''' Offsets into the joystick data: the axes, then one byte per button.
    ''' </summary>
    Public Enum JoystickOffset
        X = 0
        Y = 4
        Z = 8
        Button0 = 48
    End Enum

    Public NotInheritable Class SystemGuid
        Public Shared ReadOnly Keyboard As New Guid("6f1d2b61-d5a0-11cf-bfc7-444553540000")
        Public Shared ReadOnly Mouse As New Guid("6f1d2b60-d5a0-11cf-bfc7-444553540000")
        Private Sub New()
        End Sub
    End Class

    Public Structure DeviceInstance
        Public InstanceGuid As Guid
        Public ProductGuid As Guid
        Public ProductName As String
        Public DeviceType As DeviceType
        Friend Sub New(ByVal Guid As Guid, ByVal Name As String, ByVal Type As DeviceType)
            InstanceGuid = Guid
            ProductGuid = Guid
            ProductName = Name
            DeviceType = Type
        End Sub
    End Structure

    ''' <summary>
    ''' The attached devices: the system keyboard and the system mouse.
    ''' </summary>
    Public Class DeviceList
        Implements IEnumerable(Of DeviceInstance)
        Private ReadOnly mobjItems As New List(Of DeviceInstance)
        Friend Sub New()
            mobjItems.Add(New DeviceInstance(SystemGuid.Keyboard, "Keyboard", DeviceType.Keyboard))
            mobjItems.Add(New DeviceInstance(SystemGuid.Mouse, "Mouse", DeviceType.Mouse))
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of DeviceInstance) Implements IEnumerable(Of DeviceInstance).GetEnumerator
            Return mobjItems.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return mobjItems.GetEnumerator()
        End Function
    End Class

    Public NotInheritable Class Manager
        Private Sub New()
        End Sub
        Public Shared ReadOnly Property Devices() As DeviceList
            Get
                ' A fixed keyboard and mouse, rebuilt on each read, whereas real DirectInput
                ' enumerates the devices actually attached, joysticks included.
                Return New DeviceList()
            End Get
        End Property
    End Class

    Public Class InputException
        Inherits Microsoft.DirectX.DirectXException
        Public Sub New()
        End Sub
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class
    Public Class NotAcquiredException
        Inherits InputException
        Public Sub New()
            MyBase.New("The device is not acquired.")
        End Sub
    End Class
    ''' <summary>
    ''' Nothing in this stub throws this, whereas real DirectInput raises it when access to an
    ''' acquired device is lost, such as a foreground device whose window loses focus.
    ''' </summary>
    Public Class InputLostException
        Inherits InputException
    End Class
    Public Class UnsupportedException
        Inherits InputException
    End Class

    ''' <summary>
    ''' A snapshot of the keys held when it was read.
    ''' </summary>
    Public Class KeyboardState
        Private ReadOnly mobjKeys As HashSet(Of Key)
        Friend Sub New(ByVal Keys As HashSet(Of Key))
            mobjKeys = Keys
        End Sub
        Default Public ReadOnly Property Item(ByVal Key As Key) As Boolean
            Get
                Return mobjKeys.Contains(Key)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Relative X/Y since the previous read, wheel as Z (120 per notch), &amp;H80 for a button held.
    ''' </summary>
    Public Structure MouseState
        Private mintX, mintY, mintZ As Integer
        Private mbytButtons() As Byte
        Friend Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer, ByVal Buttons() As Byte)
            mintX = X : mintY = Y : mintZ = Z : mbytButtons = Buttons
        End Sub
        Public ReadOnly Property X() As Integer
            Get
                Return mintX
            End Get
        End Property
        Public ReadOnly Property Y() As Integer
            Get
                Return mintY
            End Get
        End Property
        Public ReadOnly Property Z() As Integer
            Get
                Return mintZ
            End Get
        End Property
        Public Function GetMouseButtons() As Byte()
            If mbytButtons Is Nothing Then Return New Byte(7) {}
            Return CType(mbytButtons.Clone(), Byte())
        End Function
    End Structure

    ''' <summary>
    ''' Axes from 0 to 65535, POV hats -1 when centred, &amp;H80 for a button held.
    ''' </summary>
    Public Structure JoystickState
        Public X, Y, Z, Rx, Ry, Rz As Integer
        Private mintSliders(), mintPOVs() As Integer
        Private mbytButtons() As Byte
        Public Function GetSlider() As Integer()
            If mintSliders Is Nothing Then Return New Integer(1) {}
            Return mintSliders
        End Function
        Public Function GetPointOfView() As Integer()
            If mintPOVs Is Nothing Then Return New Integer() {-1, -1, -1, -1}
            Return mintPOVs
        End Function
        Public Function GetButtons() As Byte()
            If mbytButtons Is Nothing Then Return New Byte(31) {}
            Return mbytButtons
        End Function
    End Structure

    ''' <summary>
    ''' The system keyboard or mouse. Reading a device that is not acquired throws
    ''' NotAcquiredException, as DirectInput does.
    ''' </summary>
    Public Class Device
        Implements IDisposable

        Private ReadOnly mobjType As DeviceType
        Private mblnAcquired As Boolean
        Private mobjControl As Control
        Private mintFlags As CooperativeLevelFlags
        ' Mouse motion and wheel summed since the last read.
        Private mintX, mintY, mintZ As Integer

        Public Sub New(ByVal DeviceGuid As Guid)
            If DeviceGuid = SystemGuid.Keyboard Then
                mobjType = DeviceType.Keyboard
            ElseIf DeviceGuid = SystemGuid.Mouse Then
                mobjType = DeviceType.Mouse
            Else
                Throw New InputException("No device is attached with the Guid " & DeviceGuid.ToString())
            End If
            InputFilter.Install()
        End Sub

        ''' <summary>
        ''' The window and flags are stored but never applied, so the device stays readable while
        ''' its window is inactive and exclusive access is not enforced, whereas real DirectInput
        ''' unacquires a foreground device when its window loses focus.
        ''' </summary>
        Public Sub SetCooperativeLevel(ByVal Control As Control, ByVal Flags As CooperativeLevelFlags)
            mobjControl = Control
            mintFlags = Flags
        End Sub

        Public Sub Acquire()
            SyncLock InputFilter.Lock
                If mblnAcquired Then Return
                mblnAcquired = True
                mintX = 0 : mintY = 0 : mintZ = 0
                If mobjType = DeviceType.Mouse Then InputFilter.Mice.Add(Me)
            End SyncLock
        End Sub

        Public Sub Unacquire()
            SyncLock InputFilter.Lock
                mblnAcquired = False
                InputFilter.Mice.Remove(Me)
            End SyncLock
        End Sub

        Public Sub Poll()
            If Not mblnAcquired Then Throw New NotAcquiredException()
        End Sub

        Public Function GetCurrentKeyboardState() As KeyboardState
            CheckRead(DeviceType.Keyboard)
            SyncLock InputFilter.Lock
                ' Keys come only from messages sent to this application's windows, so presses made
                ' while another application has focus are missed even with Background set, whereas
                ' real DirectInput reads the keyboard itself.
                Return New KeyboardState(New HashSet(Of Key)(InputFilter.KeysHeld))
            End SyncLock
        End Function

        Public Function GetPressedKeys() As Key()
            CheckRead(DeviceType.Keyboard)
            SyncLock InputFilter.Lock
                Dim keys(InputFilter.KeysHeld.Count - 1) As Key
                InputFilter.KeysHeld.CopyTo(keys)
                Array.Sort(keys)
                Return keys
            End SyncLock
        End Function

        Public ReadOnly Property CurrentMouseState() As MouseState
            Get
                CheckRead(DeviceType.Mouse)
                SyncLock InputFilter.Lock
                    Dim state As New MouseState(mintX, mintY, mintZ, CType(InputFilter.MouseButtons.Clone(), Byte()))
                    mintX = 0 : mintY = 0 : mintZ = 0
                    Return state
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property CurrentJoystickState() As JoystickState
            Get
                CheckRead(DeviceType.Joystick)
                Return New JoystickState()
            End Get
        End Property

        Private Sub CheckRead(ByVal Type As DeviceType)
            If Type <> mobjType Then Throw New InputException("The device is a " & mobjType.ToString() & ".")
            If Not mblnAcquired Then Throw New NotAcquiredException()
        End Sub

        ''' <summary>
        ''' Called by the filter, under the lock, for each acquired mouse.
        ''' </summary>
        Friend Sub AddMotion(ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer)
            mintX += X : mintY += Y : mintZ += Z
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Unacquire()
        End Sub

        Public Shared Operator =(ByVal Left As Device, ByVal Right As Device) As Boolean
            Return Left Is Right
        End Operator
        Public Shared Operator <>(ByVal Left As Device, ByVal Right As Device) As Boolean
            Return Left IsNot Right
        End Operator
    End Class

    ''' <summary>
    ''' Watches the application's key and mouse messages. Installed once, on the UI thread that
    ''' creates the first device.
    ''' </summary>
    Friend Class InputFilter
        Implements IMessageFilter

        Friend Shared ReadOnly Lock As New Object
        Friend Shared ReadOnly KeysHeld As New HashSet(Of Key)
        Friend Shared ReadOnly MouseButtons(7) As Byte
        Friend Shared ReadOnly Mice As New List(Of Device)
        Private Shared mblnInstalled As Boolean
        Private Shared mobjLastCursor As Drawing.Point?

        Friend Shared Sub Install()
            SyncLock Lock
                If mblnInstalled Then Return
                mblnInstalled = True
            End SyncLock
            Application.AddMessageFilter(New InputFilter())
        End Sub

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Select Case m.Msg
                Case &H100, &H104 ' WM_KEYDOWN, WM_SYSKEYDOWN
                    SetKey(m, True)
                Case &H101, &H105 ' WM_KEYUP, WM_SYSKEYUP
                    SetKey(m, False)
                Case &H200 ' WM_MOUSEMOVE
                    ' Motion is the change in cursor position, seen only while the cursor is over
                    ' this application's windows or captured by one, so it stops at screen edges
                    ' and includes pointer acceleration, whereas real DirectInput reports device
                    ' motion that continues past the edges.
                    Dim pos As Drawing.Point = Control.MousePosition
                    SyncLock Lock
                        If mobjLastCursor.HasValue Then
                            For Each d As Device In Mice
                                d.AddMotion(pos.X - mobjLastCursor.Value.X, pos.Y - mobjLastCursor.Value.Y, 0)
                            Next
                        End If
                        mobjLastCursor = pos
                    End SyncLock
                Case &H20A ' WM_MOUSEWHEEL: the signed delta is the high word of wParam
                    Dim delta As Integer = CInt((m.WParam.ToInt64() >> 16) And &HFFFF)
                    If delta >= &H8000 Then delta -= &H10000
                    SyncLock Lock
                        For Each d As Device In Mice
                            d.AddMotion(0, 0, delta)
                        Next
                    End SyncLock
                Case &H201, &H203 : SetButton(0, True) ' left down, double-click
                Case &H202 : SetButton(0, False)
                Case &H204, &H206 : SetButton(1, True) ' right
                Case &H205 : SetButton(1, False)
                Case &H207, &H209 : SetButton(2, True) ' middle
                Case &H208 : SetButton(2, False)
                Case &H20B, &H20D : SetButton(2 + CInt((m.WParam.ToInt64() >> 16) And &HFFFF), True) ' X buttons 1, 2
                Case &H20C : SetButton(2 + CInt((m.WParam.ToInt64() >> 16) And &HFFFF), False)
            End Select
            Return False
        End Function

        Private Shared Sub SetButton(ByVal Index As Integer, ByVal Down As Boolean)
            If Index < 0 OrElse Index > 7 Then Return
            SyncLock Lock
                MouseButtons(Index) = If(Down, CByte(&H80), CByte(0))
            End SyncLock
        End Sub

        Private Shared Sub SetKey(ByVal m As Message, ByVal Down As Boolean)
            Dim k As Key = ToKey(CType(m.WParam.ToInt64() And &HFF, Keys), CInt((m.LParam.ToInt64() >> 16) And &HFF))
            ' Keys with no mapping in ToKey are never reported, whereas real DirectInput reports
            ' every key on the keyboard by its code.
            If k = 0 Then Return
            SyncLock Lock
                If Down Then KeysHeld.Add(k) Else KeysHeld.Remove(k)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Maps a virtual key to its key code. Shift, Control, Alt and Enter are split by the scan
        ''' code in lParam: Windows gives &amp;H36 for right Shift; Mono gives the X11 key code (right
        ''' Shift 62, right Control 105, right Alt 108, keypad Enter 104). 0 for keys with no code.
        ''' </summary>
        Friend Shared Function ToKey(ByVal VK As Keys, ByVal Scan As Integer) As Key
            Select Case VK
                Case Keys.A To Keys.Z
                    Return LetterKeys(VK - Keys.A)
                Case Keys.D1 To Keys.D9
                    Return CType(Key.D1 + (VK - Keys.D1), Key)
                Case Keys.D0 : Return Key.D0
                Case Keys.F1 To Keys.F10
                    Return CType(Key.F1 + (VK - Keys.F1), Key)
                Case Keys.F11 : Return Key.F11
                Case Keys.F12 : Return Key.F12
                Case Keys.NumPad0 To Keys.NumPad9
                    Return NumPadKeys(VK - Keys.NumPad0)
                Case Keys.ShiftKey, Keys.LShiftKey, Keys.RShiftKey
                    If VK = Keys.RShiftKey OrElse Scan = &H36 OrElse Scan = 62 Then Return Key.RightShift
                    Return Key.LeftShift
                Case Keys.ControlKey, Keys.LControlKey, Keys.RControlKey
                    If VK = Keys.RControlKey OrElse Scan = 105 Then Return Key.RightControl
                    Return Key.LeftControl
                Case Keys.Menu, Keys.LMenu, Keys.RMenu
                    If VK = Keys.RMenu OrElse Scan = 108 Then Return Key.RightAlt
                    Return Key.LeftAlt
                Case Keys.Enter
                    If Scan = 104 Then Return Key.NumPadEnter
                    Return Key.Return
                Case Keys.Escape : Return Key.Escape
                Case Keys.Back : Return Key.BackSpace
                Case Keys.Tab : Return Key.Tab
                Case Keys.Space : Return Key.Space
                Case Keys.OemMinus : Return Key.Minus
                Case Keys.Oemplus : Return Key.Equals
                Case Keys.OemOpenBrackets : Return Key.LeftBracket
                Case Keys.OemCloseBrackets : Return Key.RightBracket
                Case Keys.OemSemicolon : Return Key.SemiColon
                Case Keys.OemQuotes : Return Key.Apostrophe
                Case Keys.Oemtilde : Return Key.Grave
                Case Keys.OemPipe : Return Key.BackSlash
                Case Keys.Oemcomma : Return Key.Comma
                Case Keys.OemPeriod : Return Key.Period
                Case Keys.OemQuestion : Return Key.Slash
                Case Keys.OemBackslash : Return Key.OEM102
                Case Keys.Multiply : Return Key.NumPadStar
                Case Keys.Subtract : Return Key.NumPadMinus
                Case Keys.Add : Return Key.NumPadPlus
                Case Keys.Decimal : Return Key.NumPadPeriod
                Case Keys.Divide : Return Key.NumPadSlash
                Case Keys.Capital : Return Key.CapsLock
                Case Keys.NumLock : Return Key.NumLock
                Case Keys.Scroll : Return Key.Scroll
                Case Keys.PrintScreen : Return Key.SysRq
                Case Keys.Pause : Return Key.Pause
                Case Keys.Home : Return Key.Home
                Case Keys.Up : Return Key.UpArrow
                Case Keys.PageUp : Return Key.PageUp
                Case Keys.Left : Return Key.LeftArrow
                Case Keys.Right : Return Key.RightArrow
                Case Keys.End : Return Key.End
                Case Keys.Down : Return Key.DownArrow
                Case Keys.PageDown : Return Key.PageDown
                Case Keys.Insert : Return Key.Insert
                Case Keys.Delete : Return Key.Delete
                Case Keys.LWin : Return Key.LeftWindows
                Case Keys.RWin : Return Key.RightWindows
                Case Keys.Apps : Return Key.Apps
                Case Keys.SelectMedia : Return Key.MediaSelect
            End Select
            Return 0
        End Function

        Private Shared ReadOnly LetterKeys() As Key = {Key.A, Key.B, Key.C, Key.D, Key.E, Key.F, Key.G, Key.H,
            Key.I, Key.J, Key.K, Key.L, Key.M, Key.N, Key.O, Key.P, Key.Q, Key.R, Key.S, Key.T, Key.U, Key.V,
            Key.W, Key.X, Key.Y, Key.Z}
        Private Shared ReadOnly NumPadKeys() As Key = {Key.NumPad0, Key.NumPad1, Key.NumPad2, Key.NumPad3,
            Key.NumPad4, Key.NumPad5, Key.NumPad6, Key.NumPad7, Key.NumPad8, Key.NumPad9}
    End Class

End Namespace
