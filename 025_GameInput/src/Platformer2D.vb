' Turns keyboard state into platformer actions. On each engine task execution it first lets the
' base input class run, then raises Jump, MoveLeft or MoveRight for each configured key found
' pressed in the inherited key table. The key properties only store which DirectInput keys get
' checked.
Imports IxdaTra
Imports IxdaTra.Interfaces
Imports Microsoft.DirectX.DirectInput
Public Class Platformer2D
    Inherits GetInput
    Implements IPlatformer2D
    ''' <summary>
    ''' Protected Friend, so subclasses and the assembly can remap keys directly. If two of these
    ''' hold the same key, both matching events fire together.
    ''' </summary>
    Protected Friend mintJumpKey As Key, _
        mintMoveLeftKey As Key, mintMoveRightKey As Key

    Public Sub New(ByVal Target As System.Windows.Forms.Control, _
        ByVal Engine As Engine)
        MyBase.New(Target, Engine)
    End Sub

    Public Overrides Sub Execute(ByVal sender As Object, _
        ByVal e As EngineTaskExecuteEventArgs)
        ' Runs first, so the checks below read whatever state the base class leaves in
        ' mobjCurrentKeys.
        MyBase.Execute(sender, e)
        ' The checks are independent, so several events can fire in one call. An event repeats on
        ' every call while its key stays down.
        If mobjCurrentKeys(mintJumpKey) = True Then
            RaiseEvent Jump(Me, EventArgs.Empty)
        End If
        If mobjCurrentKeys(mintMoveLeftKey) = True Then
            RaiseEvent MoveLeft(Me, EventArgs.Empty)
        End If
        If mobjCurrentKeys(mintMoveRightKey) = True Then
            RaiseEvent MoveRight(Me, EventArgs.Empty)
        End If
    End Sub

    Public Event Jump(ByVal sender As System.Object, ByVal e As EventArgs) _
        Implements GameInput.IPlatformer2D.Jump
    Public Event MoveLeft(ByVal sender As System.Object, ByVal e As EventArgs) _
        Implements GameInput.IPlatformer2D.MoveLeft
    Public Event MoveRight(ByVal sender As System.Object, ByVal e As EventArgs) _
        Implements GameInput.IPlatformer2D.MoveRight

    Public Property JumpKey() As Key _
        Implements GameInput.IPlatformer2D.JumpKey
        Get
            Return Me.mintJumpKey
        End Get
        Set(ByVal value As Key)
            Me.mintJumpKey = value
        End Set
    End Property

    Public Property MoveLeftKey() As Key _
        Implements GameInput.IPlatformer2D.MoveLeftKey
        Get
            Return Me.mintMoveLeftKey
        End Get
        Set(ByVal value As Key)
            Me.mintMoveLeftKey = value
        End Set
    End Property

    Public Property MoveRightKey() As Key _
        Implements GameInput.IPlatformer2D.MoveRightKey
        Get
            Return Me.mintMoveRightKey
        End Get
        Set(ByVal value As Key)
            Me.mintMoveRightKey = value
        End Set
    End Property
End Class
