Imports CommonEventArgs
Imports braroRen.Globals
Imports CommonBaseTypes

''' <summary>
''' This class handles physical simulations.
''' </summary>
Public Class xSomatic

    ''' <summary>
    ''' Pairs a body with the position it is to take at the end of the current step, so every
    ''' move is worked out before any body is moved.
    ''' </summary>
    Protected Friend Class NextPosition
        Public ObjectReference As IPhisics
        Public NewPosition As Vector
        Public Sub New(ByVal ObjRef As IPhisics, ByVal NewPos As Vector)
            ObjectReference = ObjRef
            NewPosition = NewPos
        End Sub
    End Class
    ''' <summary>
    ''' Rebuilt each step; entries dropped by the collision pass are the bodies that stay where
    ''' they are.
    ''' </summary>
    Protected Friend mobjNextPositions As New List(Of NextPosition)

    Public Event BeforeSimulationStarted(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event SimulationStarted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SimulationCompleted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event BeforeSkipChanged(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerChangeEventArgs)
    Public Event AfterSkipChanged(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerEventArgs)

    Protected Friend mobjForces As New List(Of IForce)
    Protected Friend mobjQueue As New List(Of IPhisics)

    ''' <summary>
    ''' Clear the simulation.
    ''' Removes all items from Queue and all Forces.
    ''' </summary>
    public Sub ClearSimulation()
        mobjForces.Clear()
        mobjQueue.Clear()
    End Sub

     ''' <summary>
     ''' Tests each planned move against every other body. A body whose move is refused gets its
     ''' velocity replaced and its current position as its planned one, so UpdatePositions leaves
     ''' it in place.
     ''' </summary>
     Private Sub CheckForCollisions()
        ' Never assigned, so a stopped body receives Vector's default value as its velocity.
        Dim objEmptyVector As Vector
        For o1 As Integer = 0 To mobjNextPositions.Count - 1
            Dim o1r As NextPosition
            o1r = mobjNextPositions(o1)
            For o2 As Integer = 0 To mobjNextPositions.Count - 1
                Dim o2r As NextPosition
                o2r = mobjNextPositions(o2)
                ' Keeps an entry from being tested against its own body.
                If o1r Is o2r = False Then
                    Dim objCurrent As Vector = o1r.ObjectReference.Position
                    Dim objNew As Vector = o1r.NewPosition
                    If CheckForCollision(o1r.ObjectReference, objCurrent.X, objCurrent.Y, objCurrent.Z, objNew.X, objNew.Y, objNew.Z, o2r.ObjectReference) = True Then
                        o1r.ObjectReference.Velocity = objEmptyVector
                        o1r.NewPosition = objCurrent
                    End If
                End If
                ' Checked per pair so Halt acts quickly. Later pairs stay unchecked, and
                ' UpdatePositions then stops after its first entry because the flag is still
                ' set.
                If mobjWorker.CancellationPending = True Then Exit Sub
            Next
        Next
    End Sub

    ''' <summary>
    ''' Position plus velocity with no time scaling: position (1, 2, 3) and velocity (0, 1, 0)
    ''' give (1, 3, 3).
    ''' </summary>
    Private Sub CalcNextPositions()
        mobjNextPositions.Clear()
        For Each r As IPhisics In mobjQueue
            Dim objPos As Vector = r.Position + r.Velocity
            mobjNextPositions.Add(New NextPosition(r, objPos))
        Next
    End Sub

    ''' <summary>
    ''' Moves only the bodies still listed after the collision pass.
    ''' </summary>
    Private Sub UpdatePositions()
        For Each r As NextPosition In mobjNextPositions
            r.ObjectReference.Position = r.NewPosition
            ' The check follows the assignment, so the current body is still moved before the
            ' loop stops.
            If mobjWorker.CancellationPending = True Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Adds each force unscaled to every body's velocity, so n forces give each body n
    ''' increments.
    ''' </summary>
    Private Sub UpdateVelocities()
        For Each objForce As IForce In mobjForces
            For Each r As IPhisics In mobjQueue
                Dim objTemp As IPhisics = r
                objTemp.Velocity += objForce.Force
            Next
        Next
    End Sub


    Protected Friend WithEvents mobjWorker As New System.ComponentModel.BackgroundWorker

    Protected Friend mintSkip As Integer = 1
    ''' <summary>
    ''' Numbers of sub-Frames before reading the scene.
    ''' </summary>
    ''' <remarks>
    ''' Skip  cannot be &lt; 1.
    ''' </remarks>
    Public Property Skip() As Integer
        Get
            Return mintSkip
        End Get
        Set(ByVal Value As Integer)
            ' Values below 1 either throw or become 1, depending on ThrowExceptions.
            If Value < 1 Then
                If mblnThrowExceptions = True Then
                    Throw New ArgumentOutOfRangeException("Value", "Skip must be greater then or equal to 1.")
                Else
                    Value = 1
                End If
            End If
            ' Handlers can cancel the change or replace NewValue; whatever NewValue holds
            ' afterwards is stored as it is.
            Dim e As New CommonEventArgs.IntegerChangeEventArgs(mintSkip, Value)
            ' Handler exceptions are swallowed, so a failing handler neither stops nor cancels
            ' the change.
            Try
                RaiseEvent BeforeSkipChanged(Me, e)
            Catch
            End Try
            If e.Cancel = True Then
                e = Nothing
            Else
                mintSkip = e.NewValue
                e = Nothing
                Try
                    RaiseEvent AfterSkipChanged(Me, New CommonEventArgs.IntegerEventArgs(mintSkip))
                Catch
                End Try
            End If
        End Set
    End Property

    Protected Friend mblnThrowExceptions As Boolean = False
    ''' <summary>
    ''' True if exceptions should be thrown by the engine, otherwise False.
    ''' </summary>
    Public Property ThrowExceptions() As Boolean
        Get
            Return mblnThrowExceptions
        End Get
        Set(ByVal Value As Boolean)
            mblnThrowExceptions = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds an object of any type to the simulation.
    ''' </summary>
    ''' <param name="Item">Objects to be added to the simulation.</param>
    ''' <remarks>
    ''' <see cref="IForce">IForce</see> objects are treated as forces. Any other kind of object is treated
    ''' as physical objects. Objects could be both physical objects and forces.
    ''' </remarks>
    Public Sub AddToSimulation(ByVal Item As Object)
        ' Nothing is ignored, even with ThrowExceptions on.
        If Item Is Nothing Then Exit Sub
        ' Not an ElseIf, so an item implementing both interfaces goes into both lists. There
        ' is no duplicate check, and an item added twice acts twice per step.
        If TypeOf (Item) Is IForce Then mobjForces.Add(Item)
        If TypeOf (Item) Is IPhisics Then
            mobjQueue.Add(Item)
        Else
            If mblnThrowExceptions = True AndAlso Not TypeOf (Item) Is IForce Then Throw New InvalidCastException("Only objects implementing the IPhisics or IForce interfaces can be added to the simulation.")
        End If
    End Sub

    ''' <overloads>
    ''' Starts the simulation of the objects and their interactions. 
    ''' </overloads>
    Public Sub Run(ByVal ElapsedTime As Long)
        Run(ElapsedTime, True)
    End Sub

    ''' <overloads>
    ''' Starts the simulation of the objects and their interactions. 
    ''' </overloads>
    Public Sub Run(ByVal ElapsedTime As Long, ByVal Async As Boolean)
        ' With a background step running or no bodies, the call does nothing and raises no
        ' events.
        If mobjWorker.IsBusy = True Then Exit Sub
        If mobjQueue.Count = 0 Then Exit Sub

        Try
            Dim e As New System.ComponentModel.CancelEventArgs
            ' A handler that sets Cancel stops the run. One that throws is ignored, and the
            ' run goes ahead.
            RaiseEvent BeforeSimulationStarted(Me, e)
            If e.Cancel = True Then
                e = Nothing
                Exit Sub
            Else
                e = Nothing
            End If
        Catch
        End Try

        ' DoSimulation reads the time from this field, also on the worker thread, so it must
        ' be stored before the step starts.
        mlngElapsedTime = ElapsedTime

        If Async = True Then
            mobjWorker.RunWorkerAsync()
        Else
            ' Runs on the calling thread; SimulationCompleted follows below.
            DoSimulation()
        End If
        Try
            ' For in-place runs this fires after the step has finished. For background runs
            ' the step may already be under way.
            RaiseEvent SimulationStarted(Me, New EventArgs)
            If Not Async Then RaiseEvent SimulationCompleted(Me, New EventArgs)
        Catch
        End Try
    End Sub

    Protected Friend mlngElapsedTime As Long
    ''' <summary>
    ''' Halts the running simulation.
    ''' </summary>
    Public Sub Halt()
        ' Only requests a stop of a background step; the step ends at its next CancellationPending
        ' check. With none running the flag would stay set and end every in-place run.
        If mobjWorker.IsBusy Then mobjWorker.CancelAsync()
    End Sub

    Public ReadOnly Property IsWorking() As Boolean
        Get
            Return mobjWorker.IsBusy
        End Get
    End Property

    Private Sub mobjWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mobjWorker.DoWork
        DoSimulation()
    End Sub

    ''' <summary>
    ''' Every velocity and planned position is computed before collisions are checked, and
    ''' nothing moves until that check is done.
    ''' </summary>
    Private Sub DoSimulation()
        mobjNextPositions.Clear()
        For Each objQueue As IPhisics In mobjQueue
            For Each objForce As IForce In mobjForces
                With objQueue
                    ' Force times weight times elapsed time: force (0, -2, 0), weight 3 and
                    ' elapsed 5 add (0, -30, 0).
                    .Velocity += objForce.Force * objQueue.Weight * mlngElapsedTime
                End With
                ' Exiting here keeps the velocity changes already made for earlier bodies,
                ' while no body moves.
                If mobjWorker.CancellationPending = True Then Exit Sub
            Next
            Dim objPos As Vector
            With objQueue
                objPos = .Position + .Velocity
            End With
            mobjNextPositions.Add(New NextPosition(objQueue, objPos))
        Next

        CheckForCollisions()
        UpdatePositions()
    End Sub

    Private Sub mobjWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mobjWorker.RunWorkerCompleted
        Try
            ' Passes the worker's completion arguments, whose Error holds an exception thrown by
            ' the step. BackgroundWorker raises this on the context that started the run, and
            ' also after a cancelled step.
            RaiseEvent SimulationCompleted(Me, e)
        Catch
        End Try
    End Sub

    Public Sub New()
        mobjWorker.WorkerReportsProgress = True
        ' Halt depends on this; CancelAsync throws InvalidOperationException without it.
        mobjWorker.WorkerSupportsCancellation = True
    End Sub
End Class
