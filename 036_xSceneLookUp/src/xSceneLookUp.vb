Option Explicit On
Option Strict On
Option Infer Off

''' <summary>Provides bulk tranfer and threaded data addition facilities for xSceneLookUp Organizers.</summary>
<CLSCompliant(True)> _
Public Class xSceneLookUp
    Implements IDisposable

#Region "Private Fields"
    ''' <summary>
    ''' The default organizer means a new instance can take transfers without any setup. Dispose
    ''' disposes whatever organizer is held here, so this instance owns it.
    ''' </summary>
    Protected Friend mobjOrganizer As IOrganizer = New Sequential
    Protected Friend mobjQueue As Queue(Of QueueEntry) = New Queue(Of QueueEntry)
    ''' <summary>
    ''' WithEvents connects the DoWork and RunWorkerCompleted handlers below. Those handlers run
    ''' the background transfer and raise WorkCompleted.
    ''' </summary>
    Protected Friend WithEvents mobjWorker As New System.ComponentModel.BackgroundWorker()
    ''' <summary>
    ''' A value of 1 means every queued entry is transferred. The Skip setter never stores a
    ''' value below 1 that it receives directly.
    ''' </summary>
    Protected Friend mintSkip As Integer = 1
    Protected Friend mblnThrowExceptions As Boolean = False
    ''' <summary>
    ''' This is set only while DoWork is looping. It stops Run and RunAsync from starting a
    ''' second transfer during one on the caller's thread.
    ''' </summary>
    Protected Friend mblnIsRunning As Boolean = False
#End Region

#Region "Events"
    ''' <summary>Occurs when the xSceneLookup completes a background data addition operation.</summary>
    Public Event WorkCompleted As WorkCompletedEventHandler

    ''' <summary>Handles event raised when work is completed.</summary>
    Public Delegate Sub WorkCompletedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>Approximates the <see cref="Organizer" /> property, occurring before the value changes.</summary>
    Public Event BeforeOrganizerChanged As BeforeOrganizerChangedEventHandler

    ''' <summary>Handles events raised when the value of the class' <c>Organizer</c> property is about to change.</summary>
    Public Delegate Sub BeforeOrganizerChangedEventHandler(ByVal sender As Object, ByVal e As OrganizerChangeEventArgs)

    ''' <summary>Approximates the <see cref="Organizer" /> property, occurring after the value changes.</summary>
    Public Event AfterOrganizerChanged As AfterOrganizerChangedEventHandler

    ''' <summary>Handles events raised when the value of the class' <c>Organizer</c> property has changed.</summary>
    Public Delegate Sub AfterOrganizerChangedEventHandler(ByVal sender As Object, ByVal e As OrganizerEventArgs)

    ''' <summary>Approximates the <see cref="Skip" /> property, occurring before the value changes.</summary>
    Public Event BeforeSkipChanged As BeforeSkipChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <see cref="Skip" /> property is about to change.</summary>
    Public Delegate Sub BeforeSkipChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerChangeEventArgs)

    ''' <summary>Approximates the <see cref="Skip" /> property, occurring after the value changes.</summary>
    Public Event AfterSkipChanged As AfterSkipChangedEventHandler

    ''' <summary>Handles events raised when the value of the the <see cref="Skip" /> property has changed.</summary>
    Public Delegate Sub AfterSkipChangedEventHandler(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerEventArgs)
#End Region

#Region "Public Properties"
    ''' <summary>Gets or sets whether exceptions should be thrown (<c>True</c>) supressed (<c>False</c>)</summary>
    ''' <value><c>True</c> if exceptions should be thrown; otherwise <c>False</c>. The default is <c>False</c>.</value>
    Public Property ThrowExceptions() As Boolean
        Get
            Return mblnThrowExceptions
        End Get
        Set(ByVal value As Boolean)
            mblnThrowExceptions = value
        End Set
    End Property

    ''' <summary>Gets or sets how many entries are skipped for every entry added on transfer operations. </summary>
    ''' <value>The number of entries to skip. The minimum value is 1. The default is 1.</value>
    ''' <remarks>A value of 3 means that for every entry that will be transfered from the queue, 2 will be skipped. This property has no effect on individual entry transfers.</remarks>
    Public Property Skip() As Integer
        Get
            Return mintSkip
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 are rejected before listeners are told. Depending on
            ' ThrowExceptions, they either throw or are raised to 1.
            If value < 1 Then
                If mblnThrowExceptions Then
                    Throw New ArgumentOutOfRangeException("Value", "Skip must be greater then or equal to 1.")
                Else
                    value = 1
                End If
            End If
            Dim objEventArgs As New CommonEventArgs.IntegerChangeEventArgs(mintSkip, value)
            ' An exception thrown by a handler is swallowed. Because of that, a failing
            ' handler can neither cancel the change nor stop it.
            Try
                RaiseEvent BeforeSkipChanged(Me, objEventArgs)
            Catch
                'We supress exceptions on events.
            End Try
            If objEventArgs.Cancel Then
                objEventArgs = Nothing
            Else
                ' The stored value is taken from the event args, not from the value that was
                ' passed in.
                mintSkip = objEventArgs.NewValue
                objEventArgs = Nothing
                Try
                    RaiseEvent AfterSkipChanged(Me, New CommonEventArgs.IntegerEventArgs(mintSkip))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the instance of IOrganizer to populate. A value of <c>Nothing</c> (<c>Null</c> in C#) removes any active organizer.</summary>
    ''' <value>An instance of a class implementing the <see cref="IOrganizer" /> interface. The default is a new instance of the <see cref="Sequential" /> class.</value>
    Public Property Organizer() As IOrganizer
        Get
            Return mobjOrganizer
        End Get
        Set(ByVal value As IOrganizer)
            ' Listeners see both the old and the new organizer and may cancel the change. A
            ' cancelled change leaves the current organizer in place and raises no After
            ' event.
            Dim objEventArgs As New OrganizerChangeEventArgs(mobjOrganizer, value)
            Try
                RaiseEvent BeforeOrganizerChanged(Me, objEventArgs)
            Catch
                'We supress any exception in events.
            End Try
            If objEventArgs.Cancel Then
                objEventArgs = Nothing
            Else
                mobjOrganizer = objEventArgs.NewValue
                objEventArgs = Nothing
                Try
                    RaiseEvent AfterOrganizerChanged(Me, New OrganizerEventArgs(mobjOrganizer))
                Catch
                End Try
            End If
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>Queues an Entry in for addition to the current Organizer.</summary>
    ''' <param name="Entry">The Entry to queue.</param>
    ''' <param name="X">The X-axis position of the entry in the coordinate system.</param>
    ''' <param name="Y">The Y-axis position of the entry in the coordinate system.</param>
    ''' <remarks>This method is for dimension-less organizers only.</remarks>
    Public Sub Enqueue(ByVal Entry As IEntry, ByVal X As Single, ByVal Y As Single)
        SyncLock Me.mobjQueue
            Me.mobjQueue.Enqueue(New QueueEntry(Entry, X, Y))
        End SyncLock
    End Sub

    ''' <summary>Queues an Entry in for addition to the current Organizer.</summary>
    ''' <param name="Entry">The Entry to queue.</param>
    ''' <param name="X">The X-axis position of the entry in the coordinate system.</param>
    ''' <param name="Y">The Y-axis position of the entry in the coordinate system.</param>
    ''' <param name="Z">The Z-axis position of the entry in the coordinate system.</param>
    ''' <remarks>This method is for every organizer (except dimension-less ones) but available for dimension-less ones also (with a loose in speed due to calling conversion).</remarks>
    Public Sub Enqueue(ByVal Entry As IEntry, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        SyncLock Me.mobjQueue
            Me.mobjQueue.Enqueue(New QueueEntry(Entry, X, Y, Z))
        End SyncLock
    End Sub

    ''' <summary>Queues an Entry in for addition to the current Organizer.</summary>
    ''' <param name="Entry">The Entry to queue.</param>
    Public Sub Enqueue(ByVal Entry As QueueEntry)
        SyncLock Me.mobjQueue
            Me.mobjQueue.Enqueue(Entry)
        End SyncLock
    End Sub

    ''' <summary>Queues an Entry in for addition to the current Organizer.</summary>
    ''' <param name="Item">The object to be queued. Must implement IEntry to be valid.</param>
    ''' <param name="X">The X-axis position of the entry in the coordinate system.</param>
    ''' <param name="Y">The Y-axis position of the entry in the coordinate system.</param>
    ''' <exception cref="InvalidCastException"><paramref name="Item" /> does not implement <see cref="IEntry" /> and <see cref="ThrowExceptions" /> is <c>True</c>.</exception>
    Public Sub Enqueue(ByVal Item As Object, ByVal X As Single, ByVal Y As Single)
        ' A Nothing item is ignored silently, whatever ThrowExceptions says.
        If Item Is Nothing Then
            Return
        End If
        If TypeOf Item Is IEntry Then
            SyncLock Me.mobjQueue
                Me.mobjQueue.Enqueue(New QueueEntry(CType(Item, IEntry), X, Y))
            End SyncLock
        Else
            ' An item that does not implement IEntry is dropped silently unless
            ' ThrowExceptions is True.
            If mblnThrowExceptions Then
                Throw New InvalidCastException("Only objects implementing the IEntry interface can be added to the queue.")
            End If
        End If
    End Sub

    ''' <summary>Queues an Entry in for addition to the current Organizer.</summary>
    ''' <param name="Item">The object to be queued.</param>
    ''' <param name="X">The X-axis position of the entry in the coordinate system.</param>
    ''' <param name="Y">The Y-axis position of the entry in the coordinate system.</param>
    ''' <param name="Z">The Z-axis position of the entry in the coordinate system.</param>
    Public Sub Enqueue(ByVal Item As Object, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        If Item Is Nothing Then
            Return
        End If
        If TypeOf Item Is IEntry Then
            SyncLock Me.mobjQueue
                Me.mobjQueue.Enqueue(New QueueEntry(CType(Item, IEntry), X, Y, Z))
            End SyncLock
        Else
            If mblnThrowExceptions Then
                Throw New InvalidCastException("Only objects implementing the IEntry interface can be added to the queue.")
            End If
        End If
    End Sub

    ''' <summary>Removes and returns the object at the beginning of the queue.</summary>
    ''' <returns>The object that is removed from the beginning of the queue.</returns>
    ''' <exception cref="InvalidOperationException">The queue is empty.</exception>
    Public Function Dequeue() As QueueEntry
        ' An empty queue throws InvalidOperationException here, whatever ThrowExceptions says.
        SyncLock Me.mobjQueue
            Return Me.mobjQueue.Dequeue
        End SyncLock
    End Function

    ''' <summary>Gets an instance of the underlying Queue.</summary>
    ''' <value>An instance of the underlying Queue.</value>
    Public ReadOnly Property Queue() As Queue(Of QueueEntry)
        Get
            ' This returns the live queue, not a copy. Items a caller adds or removes through
            ' it change what the next transfer moves.
            Return mobjQueue
        End Get
    End Property

    ''' <summary>Transfers the content of the data queue added by Enqueue methods to the current Organizer.</summary>
    ''' <remarks>This method transfers data on the current thread.</remarks>
    Public Sub Run()
        ' Every guard returns without raising anything. Run never raises WorkCompleted, even
        ' when it does transfer entries.
        If mblnIsRunning Then
            Return
        End If
        If mobjWorker.IsBusy Then
            Return
        End If
        If mobjOrganizer Is Nothing Then
            Return
        End If
        If Me.mobjQueue.Count = 0 Then
            Return
        End If
        DoWork()
    End Sub

    ''' <summary>Transfers the content of the data queue added by Enqueue methods to the current Organizer.</summary>
    ''' <remarks>This method transfers data on a new or pooled thread, increasing responsiveness of invoking thread. When data transfer completes, the <see cref="WorkCompleted"/> event is raised.</remarks>
    Public Sub RunAsync()
        If mblnIsRunning Then
            Return
        End If
        If mobjWorker.IsBusy Then
            Return
        End If
        If mobjOrganizer Is Nothing Then
            Return
        End If
        If Me.mobjQueue.Count = 0 Then
            Return
        End If
        ' The transfer runs in mobjWorker_DoWork. WorkCompleted is raised from
        ' RunWorkerCompleted after the transfer finishes or is cancelled.
        mobjWorker.RunWorkerAsync()
    End Sub

    ''' <summary>Aborts currently running data transfers.</summary>
    Public Sub Halt()
        ' The loop in DoWork checks CancellationPending before each entry. The entry currently
        ' being added still finishes, and entries not yet moved stay in the queue.
        mobjWorker.CancelAsync()
    End Sub

    ''' <summary>Checks if data transfer is currently taking place.</summary>
    ''' <value>True if data transfer is currently taking place, otherwise false.</value>
    Public ReadOnly Property IsWorking() As Boolean
        Get
            Return mobjWorker.IsBusy
        End Get
    End Property
#End Region

#Region "Private Methods"
    Private Sub DoWork()
        If Me.mobjQueue.Count = 0 Then
            Return
        End If
        Dim i, ii As Integer
        Dim objCurrent As QueueEntry
        Me.mblnIsRunning = True
        Try
        ' The count is taken once, so entries enqueued during the run and entries rotated to
        ' the back do not lengthen it. The Count check also stops the loop if the queue
        ' empties early.
        Dim intCount As Integer = Me.mobjQueue.Count
        While i < intCount And Me.mobjQueue.Count > 0
            ' The organizer is checked on every pass because the Organizer property can be set
            ' to Nothing while the transfer runs.
            If mobjOrganizer Is Nothing Then
                Exit While
            End If
            If mobjWorker.CancellationPending Then
                Exit While
            End If
            ' Skipped entries are moved to the back of the queue, not discarded, and are still
            ' queued after the run. For example, with 10 entries and Skip 3, i goes 0, 3, 6,
            ' 9, so 4 entries are added and 6 remain.
            SyncLock Me.mobjQueue
            If mintSkip > Me.mobjQueue.Count Or mintSkip = 1 Then
            Else
                For ii = 1 To mintSkip - 1
                    Me.mobjQueue.Enqueue(Me.mobjQueue.Dequeue)
                Next
            End If
            objCurrent = Me.mobjQueue.Dequeue
            End SyncLock
            Me.mobjOrganizer.AddEntry(objCurrent.Entry)
            ' i counts the entries passed over, not the entries added.
            i += Skip
            ' i can pass intCount by up to Skip - 1, so the percentage is capped. For example,
            ' 12 * 100 \ 10 gives 120, which is reported as 100.
            mobjWorker.ReportProgress(Math.Min(i * 100 \ intCount, 100))
        End While
        ' The final 100 is reported even after a cancel or an early exit.
        mobjWorker.ReportProgress(100)
        Finally
            Me.mblnIsRunning = False
        End Try
    End Sub

    Private Sub mobjWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mobjWorker.DoWork
        DoWork()
    End Sub

    Private Sub mobjWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mobjWorker.RunWorkerCompleted
        Try
            RaiseEvent WorkCompleted(Me, Nothing)
        Catch
        End Try
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>Instantiates a new instance of the xSceneLookUp.</summary>
    Public Sub New()
        ' Without these settings, ReportProgress and CancelAsync would throw
        ' InvalidOperationException.
        mobjWorker.WorkerReportsProgress = True
        mobjWorker.WorkerSupportsCancellation = True
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The organizer is disposed along with this instance. A caller that shares the
                ' organizer elsewhere has to replace it with Nothing through the Organizer
                ' property before disposing.
                If TypeOf mobjOrganizer Is IDisposable Then
                    CType(mobjOrganizer, IDisposable).Dispose()
                End If
                mobjOrganizer = Nothing
                mobjQueue.Clear()
                mobjQueue = Nothing
                mobjWorker.Dispose()
                mobjWorker = Nothing
            End If
        End If
        ' The flag is set even when disposing is False, so a later call releases nothing.
        Me.disposedValue = True
    End Sub

    ''' <summary>Releases all resources used by this object.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
