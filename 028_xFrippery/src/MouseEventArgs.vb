''' <summary>
''' Extends the Windows Forms mouse arguments with a reference to the Control that the event
''' concerns. Both constructors pass the button, click count, position and wheel delta to the base
''' class. Only the second stores the control; with the first, Control returns Nothing. Outside code
''' can only read the reference.
''' </summary>
Public Class MouseEventArgs
    Inherits System.Windows.Forms.MouseEventArgs

    ' Fields
    ' --------------------------
    Protected Friend mobjControl As Control = Nothing

    ' Constructors
    ' ----------------------------------------
    Public Sub New(ByVal Button As System.Windows.Forms.MouseButtons, ByVal clicks As Integer, ByVal x As Integer, ByVal y As Integer, ByVal delta As Integer)
        MyBase.New(Button, clicks, x, y, delta)
    End Sub
    Public Sub New(ByVal Ctrl As Control, ByVal Button As System.Windows.Forms.MouseButtons, ByVal clicks As Integer, ByVal x As Integer, ByVal y As Integer, ByVal delta As Integer)
        MyBase.New(Button, clicks, x, y, delta)
        mobjControl = Ctrl
    End Sub

    ' Properties
    ' ----------------------------------------------------
    Public ReadOnly Property Control() As Control
        Get
            Return mobjControl
        End Get
    End Property
End Class
