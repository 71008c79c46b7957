' Turns keyboard and mouse input on a Windows Forms control into movement of a named camera held
' by the Cameras module. Key presses move or pan the camera by Speed, matched against six
' configurable keys. Dragging with the chosen mouse button adds to running rotation angles and
' hands the totals to Cameras.RotateCamera. The camera is known only by its name, so changing
' Camera retargets all input at once. Dispose detaches the mouse handlers and clears the control,
' which also unhooks KeyDown.
Imports System.Windows.Forms
Imports Microsoft.DirectX



Partial Public Class FlyAroundCamera
    Implements IDisposable


    ''' <summary>
    ''' Name passed to every Cameras call; it is not checked here, so an unknown name only matters
    ''' inside Cameras.
    ''' </summary>
    Protected Friend mstrCamera As String

    ''' <summary>
    ''' Running yaw in X and pitch in Y, in radians. Z is never changed here and stays 0. The values
    ''' persist across drags, so a new drag continues from the last orientation.
    ''' </summary>
    Dim Rotation As Vector3
    ''' <summary>
    ''' Only X and Y are used. It stays at the zero vector until the look button is first pressed.
    ''' </summary>
    Dim PrevMousePos As Vector3

    ''' <summary>
    ''' KeyDown is bound through WithEvents and Handles, so it follows whatever control is
    ''' stored here. The mouse handlers are added in the constructor and moved by the Control
    ''' property.
    ''' </summary>
    Protected Friend WithEvents mobjControl As Control

    ''' <summary>
    ''' Units per KeyDown event, so holding a key moves the camera at the keyboard's auto-repeat
    ''' rate.
    ''' </summary>
    Protected Friend msngSpeed As Single = 8.0F


    ''' <summary>
    ''' MouseMove compares e.Button with this value for equality, so holding a second button at the
    ''' same time stops rotation.
    ''' </summary>
    Protected Friend mintMouseButton As MouseButtons = MouseButtons.Left

    ''' <summary>
    ''' Default keys are W, S, A, D, Z and X. KeyDown tests them in a Select Case, so if two actions
    ''' share a key only the earlier case (forward, back, left, right, up, down) runs.
    ''' </summary>
    Protected Friend mintForwardKey As Keys = Keys.W
    Protected Friend mintBackKey As Keys = Keys.S
    Protected Friend mintPanLeftKey As Keys = Keys.A
    Protected Friend mintPanRightKey As Keys = Keys.D
    Protected Friend mintPanUpKey As Keys = Keys.Z
    Protected Friend mintPanDownKey As Keys = Keys.X


    Public Property PanUpKey As Keys
        Get
            Return mintPanUpKey
        End Get
        Set(Value As Keys)
            mintPanUpKey = Value
        End Set
    End Property

    Public Property PanDownKey As Keys
        Get
            Return mintPanDownKey
        End Get
        Set(Value As Keys)
            mintPanDownKey = Value
        End Set
    End Property

    Public Property ForwardKey As Keys
        Get
            Return mintForwardKey
        End Get
        Set(Value As Keys)
            mintForwardKey = Value
        End Set
    End Property

    Public Property BackKey As Keys
        Get
            Return mintBackKey
        End Get
        Set(Value As Keys)
            mintBackKey = Value
        End Set
    End Property

    Public Property PanLeftKey As Keys
        Get
            Return mintPanLeftKey
        End Get
        Set(Value As Keys)
            mintPanLeftKey = Value
        End Set
    End Property

    Public Property PanRightKey As Keys
        Get
            Return mintPanRightKey
        End Get
        Set(Value As Keys)
            mintPanRightKey = Value
        End Set
    End Property

    Public Property MouseButton As MouseButtons
        Get
            Return mintMouseButton
        End Get
        Set(Value As MouseButtons)
            mintMouseButton = Value
        End Set
    End Property

    Public Property Speed As Single
        Get
            Return msngSpeed
        End Get
        Set(ByVal Value As Single)
            msngSpeed = Value
        End Set
    End Property

    Public Property Camera As String
        Get
            Return mstrCamera
        End Get
        Set(ByVal Value As String)
            mstrCamera = Value
        End Set
    End Property

    Public Property Control As Control
        Get
            Return mobjControl
        End Get
        Set(ByVal Value As Control)
            ' Assigning a new control moves the KeyDown, MouseDown and MouseMove handlers to it.
            If mobjControl IsNot Nothing Then
                RemoveHandler mobjControl.MouseDown, AddressOf mobjControl_MouseDown
                RemoveHandler mobjControl.MouseMove, AddressOf mobjControl_MouseMove
            End If
            mobjControl = Value
            ' With Nothing, no handlers are attached, so the camera gets no input until a control
            ' is assigned again.
            If mobjControl IsNot Nothing Then
                AddHandler mobjControl.MouseDown, AddressOf mobjControl_MouseDown
                AddHandler mobjControl.MouseMove, AddressOf mobjControl_MouseMove
            End If
        End Set
    End Property


    ''' <summary>
    ''' The other constructors chain to this one, so the mouse handlers are attached exactly once.
    ''' Unlike the Control setter, this needs a non-Nothing control, because AddHandler dereferences
    ''' it.
    ''' </summary>
    Public Sub New(ByVal Control As Control, ByVal Camera As String)

        mobjControl = Control
        mstrCamera = Camera

        ' These are added by AddHandler, so the Control property moves them explicitly.
        AddHandler mobjControl.MouseDown, AddressOf mobjControl_MouseDown
        AddHandler mobjControl.MouseMove, AddressOf mobjControl_MouseMove

    End Sub

    Public Sub New(ByVal Control As Control, ByVal Camera As String, ByVal Speed As Single)

        Me.new(Control, Camera)

        ' Runs after the chained constructor, so it overrides the 8.0 default.
        msngSpeed = speed

    End Sub

    Public Sub New(ByVal Control As Control, ByVal Camera As String, ByVal Speed As Single, ByVal Button As MouseButtons)

        Me.New(Control, Camera, Speed)

        mintMouseButton = Button

    End Sub

    ''' <summary>
    ''' Like the four-argument form, but it keeps the default speed of 8.
    ''' </summary>
    Public Sub New(ByVal Control As Control, ByVal Camera As String, ByVal Button As MouseButtons)

        Me.New(Control, Camera)

        mintMouseButton = Button

    End Sub

    ''' <summary>
    ''' Each event steps once by Speed. Left and up pass +Speed and right and down pass -Speed to
    ''' the same pan call, so the sign picks the direction. Unmatched keys do nothing, and e.Handled
    ''' is left unset.
    ''' </summary>
    Private Sub mobjControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjControl.KeyDown

        Select Case e.KeyCode

            Case mintForwardKey
                Cameras.MoveCameraForward(mstrCamera, msngSpeed)

            Case mintBackKey
                Cameras.MoveCameraBackward(mstrCamera, msngSpeed)

            Case mintPanLeftKey
                Cameras.PanCameraHorizontally(mstrCamera, msngSpeed)

            Case mintPanRightKey
                Cameras.PanCameraHorizontally(mstrCamera, -msngSpeed)

            Case mintPanUpKey
                Cameras.PanCameraVertically(mstrCamera, msngSpeed)

            Case mintPanDownKey
                Cameras.PanCameraVertically(mstrCamera, -msngSpeed)


        End Select


    End Sub


    Private Sub mobjControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' A drag starts from where the button went down.
        If e.Button = mintMouseButton Then
            PrevMousePos = New Vector3(e.X, e.Y, 0)
        End If

    End Sub

    Private Sub mobjControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Dragging with the look button turns the camera: one degree of yaw per pixel across and
        ' one degree of pitch per pixel down, kept in Rotation and applied from the camera's
        ' position.
        If e.Button <> mintMouseButton Then Return
        ' Example: press at (100,50) and move to (110,45). Rotation.X grows by DegreeToRadian(10),
        ' about 0.1745, and Rotation.Y by DegreeToRadian(-5), about -0.0873.
        Rotation.X += Direct3D.Geometry.DegreeToRadian(e.X - PrevMousePos.X)
        Rotation.Y += Direct3D.Geometry.DegreeToRadian(e.Y - PrevMousePos.Y)
        ' Moving the reference point makes each event add only its own delta. Without this, every
        ' move would re-add the whole offset from the press point.
        PrevMousePos = New Vector3(e.X, e.Y, 0)
        ' Runs on every qualifying move event, so the camera turns continuously during the drag.
        ' It receives the accumulated totals, not the step.
        Cameras.RotateCamera(mstrCamera, Rotation.X, Rotation.Y, Rotation.Z, True)

    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                If mobjControl IsNot Nothing Then
                    RemoveHandler mobjControl.MouseDown, AddressOf mobjControl_MouseDown
                    RemoveHandler mobjControl.MouseMove, AddressOf mobjControl_MouseMove
                End If
                ' Clearing the WithEvents field also detaches the Handles-bound KeyDown handler.
                mobjControl = Nothing

            End If

        End If
        ' Set on every call, so only the first Dispose(True) does any work.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
