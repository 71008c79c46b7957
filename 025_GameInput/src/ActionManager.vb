Option Strict On
Option Explicit On

Imports System.Xml
Imports Microsoft.DirectX.DirectInput

''' <summary>
''' Maps named actions to input device sources and relays their start, change and stop events.
''' Devices are keyed by lowercased product name.
''' </summary>
Public Class ActionManager
    Implements IDisposable

    ' Events
    Public Event ActionStart(ByVal Action As String, ByVal Device As String, ByVal Value As Integer)
    Public Event ActionChanged(ByVal Action As String, ByVal Device As String, ByVal Value As Integer)
    Public Event ActionStop(ByVal Action As String, ByVal Device As String)
    ''' <summary>
    ''' A handler sets Cancel to True to keep the current control.
    ''' </summary>
    Public Event BeforeControlChange(ByRef Cancel As Boolean, ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control)
    Public Event ControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control)
    ' The action collection 
    Protected Friend WithEvents mobjActions As UserActionDictionary
    ' Dictionary of input devices
    Protected Friend mobjDevices As DeviceDictionary
    ' The control that receives input data
    Protected Friend mobjControl As System.Windows.Forms.Control
    ' IsDisposed flag
    Private disposedValue As Boolean = False
    Protected Friend mobjTagNames As System.Collections.Specialized.StringCollection

#Region "Help Enums"
    ''' <summary>
    ''' The position of each member is its index into mobjTagNames. The default tag names are
    ''' these member names in lower case.
    ''' </summary>
    Public Enum TagNames
        Actions
        Action
        Name
        Device
        Source
    End Enum
    Private Enum ActionType
        Unknown
        Button
        Axis
        Slider
        POV
    End Enum
#End Region

#Region "Actions"
    Public ReadOnly Property Actions() As UserActionDictionary
        Get
            Return mobjActions
        End Get
    End Property
    ''' <summary>
    ''' Throws ArgumentOutOfRangeException when a mouse or joystick source cannot be resolved.
    ''' </summary>
    Public Sub AddAction(ByVal Action As String, ByVal Device As String, ByVal Source As String)
        ' Grab the devicename

        ' Create an instance of the specific device
        Dim Instance As BaseInput
        Dim Value As IValue
        Dim ActType As ActionType

        ' Check for valid
        Device = Device.Trim.ToLower
        ' The name is trimmed and lowercased to match how CreateDevice stores its keys. An
        ' action for a device that was never created is dropped without an error.
        If Not mobjDevices.ContainsKey(Device) Then Exit Sub
        ' Input device
        Instance = mobjDevices.Item(Device)

        ' Determine the type of action from source
        Value = Nothing
        If TypeOf Instance Is Keyboard Then
            ' keyboard input
            Value = New KeyValue(CType(Instance, Keyboard), Me.ConvertSourceToKey(Source))
        ElseIf TypeOf Instance Is Mouse Then
            ' Determine what type of mouse values
            ActType = Me.DetermineMouseActionType(Source)
            If ActType = ActionType.Unknown Then
                ' can't figure out the type...
                Throw New ArgumentOutOfRangeException("Source", "The 'Source' argument did not contain any valid mouse source data.")
            Else
                ' Mouse values
                Select Case ActType
                    Case ActionType.Button
                        ' Mouse buttons
                        ' Figure out which
                        ' Check for using 1 based (pressed 1,2,3 instead of 0,1,2 index)
                        Dim Index As Integer
                        Index = Me.DetermineMouseButton(Source)
                        If Index = -1 Then
                            ' Had trouble determining index
                            Throw New ArgumentOutOfRangeException("Source", "Could not determin a proper button index from the 'Source' argument.")
                        Else
                            ' Good to go
                            Value = New MouseButtonValue(CType(Instance, Mouse), Index)
                        End If
                    Case ActionType.Axis
                        ' Mouse wheel, X,Y,Z axis' 
                        ' Figure out which
                        Dim Axis As MouseAxisValue.MouseAxis
                        If Not Me.ConvertSourceToMouseAxis(Source, Axis) Then
                            ' Couldn't figure it out
                            Throw New ArgumentOutOfRangeException("Source", "Could not determin a proper mouse axis from the 'Source' argument.")
                        Else
                            ' Pass it off
                            Value = New MouseAxisValue(CType(Instance, Mouse), Axis)
                        End If
                End Select
            End If
        ElseIf TypeOf Instance Is Joystick Then
            ' Lots of values
            ' Determine which type
            ActType = Me.DetermineJoystickActionType(Source)
            If ActType = ActionType.Unknown Then
                ' Couldn't figure it out
                Throw New ArgumentOutOfRangeException("Source", "The 'Source' argument did not contain any valid joystick source data.")
            Else
                ' Joystick values
                Select Case ActType
                    Case ActionType.Axis
                    Case ActionType.POV
                    Case ActionType.Slider
                    Case ActionType.Button
                        ' Check for using 1 based (pressed 1,2,3 instead of 0,1,2 index)
                        Dim Index As Integer
                        ' The number in the source is used as the index unchanged, so "joy1"
                        ' gives index 1.
                        Index = Me.DetermineJoystickButton(Source)
                        If Index = -1 Then
                            ' Had trouble determining index
                            Throw New ArgumentOutOfRangeException("Source", "Could not determin a proper button index from the 'Source' argument.")
                        Else
                            ' Good to go
                            Value = New JoystickButtonValue(CType(Instance, Joystick), Index)
                        End If
                End Select
            End If
        Else
            ' Unknown device type
        End If
        ' Add the action
        Dim UserAction As New UserAction(Action, Device, Value)
        mobjActions.Add(Action, UserAction)
    End Sub
    ''' <summary>
    ''' Matching is case-insensitive and ignores surrounding spaces. Any name not listed here
    ''' makes AddAction throw.
    ''' </summary>
    Private Function DetermineMouseActionType(ByVal Source As String) As ActionType
        ' Determine mouse action type from source
        Select Case Source.Trim.ToLower
            Case "mouse0", "left"
                Return ActionType.Button
            Case "mouse1", "right"
                Return ActionType.Button
            Case "mouse2", "middle"
                Return ActionType.Button
            Case "xaxis", "yaxis", "zaxis", "x", "y", "z"
                Return ActionType.Axis
        End Select
        Return ActionType.Unknown
    End Function
    ''' <summary>
    ''' Every name that DetermineMouseActionType reports as a button must be mapped here.
    ''' Otherwise AddAction throws for that name.
    ''' </summary>
    Private Function DetermineMouseButton(ByVal Source As String) As Integer
        ' Determine mouse button index
        Select Case Source.Trim.ToLower
            Case "mouse0", "left"
                Return 0
            Case "mouse1", "right"
                Return 1
            Case "mouse2", "middle"
                Return 2
        End Select
        Return -1
    End Function
    ''' <summary>
    ''' Fixed axis and POV names are checked first. Anything else is tried as a button, then as
    ''' a slider. Button and slider prefixes cannot overlap, so both orders would give the same
    ''' result.
    ''' </summary>
    Private Function DetermineJoystickActionType(ByVal Source As String) As ActionType
        ' Converts the source to a joystick action type
        Select Case Source.Trim.ToLower
            Case "xaxis", "yaxis", "zaxis", "x", "y", "z" ' standard axis
                ' Absolute
                Return ActionType.Axis
            Case "arxaxis", "aryaxis", "arzaxis", "arx", "ary", "arz" ' relative axis
                ' Relative
                Return ActionType.Axis
            Case "axaxis", "ayaxis", "azaxis", "ax", "ay", "az" ' absolute with ignore
                ' Absolute with ignore
                Return ActionType.Axis
            Case "frxaxis", "fryaxis", "frzaxis", "frx", "fry", "frz" ' force with ignore
                ' Force with ignore
                Return ActionType.Axis
            Case "fxaxis", "fyaxis", "fzaxis", "fx", "fy", "fz" ' force
                ' Force value
                Return ActionType.Axis
            Case "rxaxis", "ryaxis", "rzaxis", "rx", "ry", "rz" ' rotate
                ' Rotation
                Return ActionType.Axis
            Case "vrxaxis", "vryaxis", "vrzaxis", "vrx", "vry", "vrz" ' velocity with ignore
                ' Velocity with ignore
                Return ActionType.Axis
            Case "vxaxis", "vyaxis", "vzaxis", "vx", "vy", "vz" ' velocity
                ' Velocity
                Return ActionType.Axis
            Case "pov"
                Return ActionType.POV
            Case Else
                ' Buttons can be named many different ways so determine which way
                '   is being used to identify the button
                ' 1. "joy1", "joy2", etc - device custom names, MS joystick custom names
                ' 2. "button1", "button2", etc - plain english names

                ' Prepare for more button testing and maybe reorder it, this is the most common first
                Source = Source.Trim.ToLower

                ' Button/Key?
                Dim ButtonVal As Integer
                ButtonVal = Me.DetermineJoystickButton(Source)
                If ButtonVal >= 0 Then
                    ' Yes it is a button
                    Return ActionType.Button
                Else
                    ' Sliders?
                    ' Slider?
                    Dim SliderIndex As Integer
                    SliderIndex = Me.DetermineJoystickSliderIndex(Source)
                    If SliderIndex >= 0 Then
                        ' Slider
                        Return ActionType.Slider
                    Else
                        ' Unknown action type, can't find out!
                        Return ActionType.Unknown
                    End If
                End If
        End Select
    End Function
    ''' <summary>
    ''' Reads "joy#" or "button#" and returns the number, or -1 if there is no match. For
    ''' example, "Joy12" gives 12, while "joy" and "button" on their own give -1. Because
    ''' IsNumeric also accepts decimal text, CInt rounds it. Text too large for an Integer makes
    ''' CInt throw an OverflowException.
    ''' </summary>
    Private Function DetermineJoystickButton(ByVal Source As String) As Integer
        ' Identifies a button with this format joy# [joy1, joy22, joy333, etc]
        ' Also tries button# [button1, button2, etc]
        Dim Value As Integer
        ' trim and make it lower for comparisons
        Source = Source.Trim.ToLower
        ' Rules apply to start of string only
        If Source.StartsWith("joy") Then
            ' joy (#)
            Source = Source.Substring(3)
        ElseIf Source.StartsWith("button") Then
            ' button # (plain english)
            Source = Source.Substring(6)
        Else
            ' Cannot identify by this system
            Return -1
        End If
        ' Try to parse the string to an integer
        If IsNumeric(Source) Then
            ' Convert and return
            Value = CInt(Source)
            ' Check for negative values
            If Value < 0 Then
                ' A negative index would collide with the -1 "not a button" result, so
                ' negative numbers are rejected.
                Return -1
            Else
                Return Value
            End If
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Reads "slider#" or a "vslider#", "fslider#" or "aslider#" prefix. The prefix lengths
    ''' differ, so the cut is 6 or 7 characters: "vslider2" gives 2. No other name starting with
    ''' "slider" can also start with "vslider", so the order of the checks does not matter.
    ''' </summary>
    Private Function DetermineJoystickSliderIndex(ByVal Source As String) As Integer
        ' Valid slider formats: slider# (sliders are added in order of position)
        Dim Value As Integer
        ' trim and make it lower for comparisons
        Source = Source.Trim.ToLower
        ' Rules apply to start of string only
        If Source.StartsWith("slider") Then
            ' slider (#)
            Source = Source.Substring(6)
        ElseIf Source.StartsWith("vslider") Or Source.StartsWith("fslider") Or Source.StartsWith("aslider") Then
            ' vslider - velocity speed
            ' fslider - force speed
            ' aslider - absolute speed
            Source = Source.Substring(7)
        Else
            ' Cannot identify by this system
            Return -1
        End If
        ' Try to parse the string to an integer
        If IsNumeric(Source) Then
            ' Convert and return
            Value = CInt(Source)
            ' Check for negative values
            If Value < 0 Then
                Return -1
            Else
                Return Value
            End If
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Axis is assigned only when the function returns True.
    ''' </summary>
    Private Function ConvertSourceToMouseAxis(ByVal Source As String, ByRef Axis As MouseAxisValue.MouseAxis) As Boolean
        Select Case Source.Trim.ToLower
            Case "xaxis", "x"
                Axis = MouseAxisValue.MouseAxis.X
                Return True
            Case "yaxis", "y"
                Axis = MouseAxisValue.MouseAxis.Y
                Return True
            Case "zaxis", "z"
                Axis = MouseAxisValue.MouseAxis.Z
                Return True
        End Select
        Return False
    End Function
    Private Function ConvertSourceToIndex(ByVal Source As String) As Integer
        ' Creates an integer index based on the source value
        Dim Index As Integer

        If Integer.TryParse(Source, Index) Then
            ' Good to good (return the index)
            Return Index
        Else
            ' Couldn't parse string to integer, return error
            Return -1
        End If
    End Function
    ''' <summary>
    ''' The Key enum values 1 to 237 are scanned by name, ignoring case, and the first match is
    ''' used. A name outside that range is never found. When nothing matches, key value 0 is
    ''' returned and the action is still added.
    ''' </summary>
    Private Function ConvertSourceToKey(ByVal Source As String) As Key
        ' Converts the source string value to a key enum
        Dim I As Integer

        For I = 1 To 237
            If String.Compare(Source.Trim, CType(I, Key).ToString, True) = 0 Then
                Return CType(I, Key)
            End If
        Next
        Return CType(0, Key)
    End Function

#End Region

#Region "Capture Aquire"
    ''' <summary>
    ''' A device is captured only when its Poll call returns True.
    ''' </summary>
    Public Sub Capture()
        ' All devices get polled and captured
        Dim Instance As BaseInput
        For Each Instance In mobjDevices.Values
            ' Poll then capture
            If Instance.Poll Then
                Instance.Capture()
            End If
        Next
    End Sub
    Public Function Aquire() As Boolean
        ' Aquires all devices
        Dim Instance As BaseInput
        For Each Instance In mobjDevices.Values
            Instance.Device.Acquire()
        Next
    End Function
    Public Function Unaquire() As Boolean
        ' Unaquires all devices
        Dim Instance As BaseInput
        For Each Instance In mobjDevices.Values
            Instance.Device.Unacquire()
        Next
    End Function
    ''' <summary>
    ''' Device keys are stored lowercased, and this lookup does not lowercase the name. A name
    ''' with capital letters is therefore not found, and nothing happens.
    ''' </summary>
    Public Function Aquire(ByVal Name As String) As Boolean
        ' Aquires the named device
        If mobjDevices.ContainsKey(Name) Then
            mobjDevices.Item(Name).Device.Acquire()
        End If
    End Function
    ''' <summary>
    ''' The same lower-case rule applies to the name. An unknown name is ignored.
    ''' </summary>
    Public Function Unaquire(ByVal Name As String) As Boolean
        ' Unaquires the named device
        If mobjDevices.ContainsKey(Name) Then
            mobjDevices.Item(Name).Device.Unacquire()
        End If
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property Devices() As DeviceDictionary
        Get
            Return mobjDevices
        End Get
    End Property
    Public Property Control() As System.Windows.Forms.Control
        Get
            Return mobjControl
        End Get
        Set(ByVal value As System.Windows.Forms.Control)
            ' Assigning the same control again raises no events.
            If value Is mobjControl Then
                ' Nothing changed
                Exit Property
            End If
            ' Give the client a chance to cancel
            Dim Cancel As Boolean = False
            ' An exception thrown by a handler is swallowed. Cancel keeps whatever value the
            ' handler gave it before the exception was thrown.
            Try
                RaiseEvent BeforeControlChange(Cancel, mobjControl, value)
            Catch
            End Try
            If Cancel Then
                ' Operation aborted
                Exit Property
            End If
            ' Keep the old control value
            Dim OldCtrl As System.Windows.Forms.Control
            ' The old value is kept so that ControlChanged receives both the old and the new
            ' control.
            OldCtrl = mobjControl
            ' Set the new value
            mobjControl = value
            ' Notify the client
            Try
                RaiseEvent ControlChanged(OldCtrl, mobjControl)
            Catch
            End Try
        End Set
    End Property
#End Region

#Region "Creating Devices"
    ''' <summary>
    ''' Only the first device whose product name matches is tried. A failed attempt returns
    ''' False and does not go on to a later device with the same name. Device types other than
    ''' keyboard, mouse and joystick also return False.
    ''' </summary>
    Public Function CreateDevice(ByVal Name As String, ByVal ignoreCase As Boolean, ByVal Exclusive As Boolean, ByVal Foreground As Boolean) As Boolean
        ' Creates a device of the specified name(first instance)
        ' Coopertive levels are set or can be done outside the manager class
        ' Returns true or false is devicewas able to be created
        Dim DeviceInstance As DeviceInstance
        Dim InputDevice As BaseInput
        Dim NameList As New System.Collections.Specialized.StringCollection

        For Each DeviceInstance In Microsoft.DirectX.DirectInput.Manager.Devices
            ' Compare
            If String.Compare(DeviceInstance.ProductName, Name, ignoreCase) = 0 Then
                ' Create a new input device...
                InputDevice = Nothing
                Try
                    Select Case DeviceInstance.DeviceType
                        Case DeviceType.Keyboard
                            ' The current control is passed in when the device is built. Set
                            ' the control before creating devices, or rely on
                            ' Manager_ControlChanged to update them later.
                            InputDevice = New Keyboard(mobjControl, Exclusive, Foreground)
                        Case DeviceType.Mouse
                            ' to support 4 button mouse we made a special mouse input class
                            InputDevice = New Mouse(mobjControl, Exclusive, Foreground)
                        Case DeviceType.Joystick
                            InputDevice = New Joystick(DeviceInstance.ProductGuid, mobjControl, Exclusive, Foreground)
                    End Select
                Catch ex As Exception
                    ' Device could not be created
                    InputDevice = Nothing
                    Return False
                End Try
                ' Check the device for validity
                If InputDevice Is Nothing Then
                    ' returns the invalid reply
                    Return False
                Else
                    ' Add the device
                    mobjDevices.Add(DeviceInstance.ProductName.ToLower, InputDevice)
                    ' Good to go
                    Return True
                End If
            End If
        Next
        ' Invalid device name
        Return False
    End Function
#End Region

#Region "Action Manager Support"
    ''' <summary>
    ''' Exceptions from client handlers are swallowed so that they never reach the action
    ''' collection that raised the event.
    ''' </summary>
    Private Sub mobjActions_ActionChanged(ByVal Action As String, ByVal Device As String, ByVal Value As Integer) Handles mobjActions.ActionChanged
        ' Raise our action event
        Try
            RaiseEvent ActionChanged(Action, Device, Value)
        Catch
        End Try
    End Sub
    Private Sub mobjActions_ActionStart(ByVal Action As String, ByVal Device As String, ByVal Value As Integer) Handles mobjActions.ActionStart
        ' Raise our action event
        Try
            RaiseEvent ActionStart(Action, Device, Value)
        Catch
        End Try
    End Sub
    Private Sub mobjActions_ActionStop(ByVal Action As String, ByVal Device As String) Handles mobjActions.ActionStop
        ' Raise our action event
        Try
            RaiseEvent ActionStop(Action, Device)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The loop index is used as the TagNames value. The bound 4 must follow the last member of
    ''' the enum, or the tag list and the indexer will no longer line up.
    ''' </summary>
    Friend Sub RebuildTagNames()
        ' Clear and rebuild the taglist
        mobjTagNames.Clear()
        ' Add the names
        Dim I As Integer
        For I = 0 To 4
            mobjTagNames.Add(CType(I, TagNames).ToString.ToLower)
        Next
    End Sub
    ''' <summary>
    ''' The list is indexed by the enum value. Setting a name changes the element name that
    ''' later loads look for.
    ''' </summary>
    Default Public Property TagName(ByVal Tag As TagNames) As String
        Get
            Return mobjTagNames.Item(CInt(Tag))
        End Get
        Set(ByVal Value As String)
            mobjTagNames.Item(CInt(Tag)) = Value
        End Set
    End Property
#End Region

#Region "Load/Save"
    Public Sub Load(ByVal Stream As System.IO.Stream)
        Me.DoLoad(Stream, False, False, False)
    End Sub
    ''' <summary>
    ''' If the stream cannot be parsed, the error is rethrown as a FileLoadException and the
    ''' original exception is dropped. An Action element that lacks any one of Name, Device or
    ''' Source is skipped without an error.
    ''' </summary>
    Private Sub DoLoad(ByVal Stream As System.IO.Stream, ByVal AutoCreateDevice As Boolean, ByVal Exclusive As Boolean, ByVal Foreground As Boolean)
        ' Now lets proceed with serialization
        Dim doc As New System.Xml.XmlDocument()
        Try
            ' Try to load the stream using the xml document class
            doc.Load(Stream)
        Catch ex As Exception
            ' Something in the stream couldn't be read
            doc = Nothing
            ' Bad stream
            Throw New System.IO.FileLoadException("Could not load the xml stream.")
        End Try
        ' The root name is lowercased before it is compared, but the child elements are found
        ' with case-sensitive XPath. A custom Actions tag name therefore has to be set in
        ' lower case, and the other tag names have to match the element names exactly. If the
        ' root does not match, nothing is loaded and no error is raised.
        If doc.DocumentElement.Name.ToLower = Me.TagName(TagNames.Actions) Then
            ' Load all of the action elements
            Dim Actions As XmlNodeList
            Actions = doc.DocumentElement.SelectNodes(Me.TagName(TagNames.Action))
            ' Parse the node list
            Dim Node As System.Xml.XmlNode
            Dim NName As Xml.XmlNode
            Dim NDevice As Xml.XmlNode
            Dim NSource As Xml.XmlNode
            For Each Node In Actions
                ' Set up this action
                ' get the action name tag
                NName = Node.SelectSingleNode(Me.TagName(TagNames.Name))
                ' Get the device tag
                NDevice = Node.SelectSingleNode(Me.TagName(TagNames.Device))
                ' Get the source tag
                NSource = Node.SelectSingleNode(Me.TagName(TagNames.Source))
                If Not NName Is Nothing AndAlso Not NDevice Is Nothing AndAlso Not NSource Is Nothing Then
                    ' So far so good, add the device if necessary
                    If AutoCreateDevice Then
                        If Not mobjDevices.ContainsKey(NDevice.InnerText.Trim.ToLower) Then
                            ' When a device cannot be created, an exception is thrown partway
                            ' through the list. Actions added before that point stay in the
                            ' collection.
                            If Not Me.CreateDevice(NDevice.InnerText, True, Exclusive, Foreground) Then
                                ' Couldn't create the device
                                Throw New NullReferenceException(String.Concat("Could not create a device using the name '", NDevice.InnerText, "'."))
                            End If
                        End If
                    End If
                    ' Add the action
                    Me.AddAction(NName.InnerText, NDevice.InnerText, NSource.InnerText)
                Else
                    ' one or more of these was null and wasn't found
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Devices named in the file that do not exist yet are created with these cooperative
    ''' settings. The name match ignores case.
    ''' </summary>
    Public Sub Load(ByVal Stream As System.IO.Stream, ByVal Exclusive As Boolean, ByVal Foreground As Boolean)
        Me.DoLoad(Stream, True, Exclusive, Foreground)
    End Sub
    ''' <summary>
    ''' FileMode.Open requires the file to exist already. These overloads open and close their
    ''' own stream, while the Stream overloads leave the caller's stream open.
    ''' </summary>
    Public Sub Load(ByVal File As String)
        Dim FileStream As System.IO.Stream
        FileStream = New System.IO.FileStream(File, System.IO.FileMode.Open)
        Try
            Me.DoLoad(FileStream, False, False, False)
        Finally
            FileStream.Close()
            FileStream = Nothing
        End Try
    End Sub
    Public Sub Load(ByVal File As String, ByVal Exclusive As Boolean, ByVal Foreground As Boolean)
        Dim FileStream As System.IO.Stream
        FileStream = New System.IO.FileStream(File, System.IO.FileMode.Open)
        Try
            Me.DoLoad(FileStream, True, Exclusive, Foreground)
        Finally
            FileStream.Close()
            FileStream = Nothing
        End Try
    End Sub
#End Region

#Region "Dispose/New"
    ''' <summary>
    ''' Each collection gets CallDisposeOnItems before Clear so that clearing it also disposes
    ''' its items. Once this has run, the collections are Nothing and members that use them will
    ''' throw. Further calls do nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                mobjDevices.CallDisposeOnItems = True
                mobjDevices.Clear()
                mobjDevices = Nothing
                ' Clean up objects here
                mobjActions.CallDisposeOnItems = True
                mobjActions.Clear()
                mobjActions = Nothing
                mobjTagNames.Clear()
                mobjTagNames = Nothing
                mobjControl = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub
#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    Public Sub New()
        mobjTagNames = New System.Collections.Specialized.StringCollection
        mobjDevices = New DeviceDictionary
        mobjActions = New UserActionDictionary
        ' This must run after mobjTagNames is created. The TagName indexer relies on its five
        ' entries.
        Me.RebuildTagNames()
    End Sub

    Public Sub New(ByVal Control As System.Windows.Forms.Control)
        ' The collections and the tag names must exist before the control is stored.
        Me.New()
        ' The field is set directly, so BeforeControlChange and ControlChanged are not raised
        ' here.
        Me.mobjControl = Control
    End Sub
    ''' <summary>
    ''' This handles the class's own ControlChanged event so every existing device follows the
    ''' new control. Any exception thrown here is swallowed by the Try around that RaiseEvent.
    ''' </summary>
    Private Sub Manager_ControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control) Handles Me.ControlChanged
        ' See if any devices to update
        Dim Instance As BaseInput
        For Each Instance In mobjDevices.Values
            Instance.Control = NewValue
        Next
    End Sub
#End Region


End Class
