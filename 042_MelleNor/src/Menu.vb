' Wraps one xFrippery container control as a menu whose position, size and child controls are read
' and written straight through to that container. Every setter except SourceFile throws
' ObjectDisposedException once Dispose has run, and Dispose releases and drops the container.
Imports xFrippery

#Region " Menu "


Public Class Menu : Implements IDisposable

    Protected Friend mstrFile As String = String.Empty
    ''' <summary>
    ''' Created with the menu and owned by it; Dispose disposes it and sets the field to Nothing, so
    ''' a reference taken through ContainerControl must not be used after that.
    ''' </summary>
    Protected Friend mobjContainer As New xFrippery.Control()

    Public ReadOnly Property ContainerControl() As xFrippery.Control
        Get
            Return Me.mobjContainer
        End Get
    End Property

    ''' <summary>
    ''' Left, Top, Width and Height below reach the same container one side at a time, so setting
    ''' Bounds and setting the single sides change the same state.
    ''' </summary>
    Public Property Bounds() As RectangleF
        Get
            Return mobjContainer.Bounds
        End Get
        Set(ByVal Value As RectangleF)
            If disposedValue Then
                Throw New ObjectDisposedException("Menu")
            End If

            mobjContainer.Bounds = Value

        End Set
    End Property


    Public Property Left() As Single
        Get
            Return mobjContainer.Left
        End Get
        Set(ByVal Value As Single)
            If disposedValue Then
                Throw New ObjectDisposedException("Menu")
            End If
            mobjContainer.Left = Value
        End Set
    End Property


    Public Property Top() As Single
        Get
            Return mobjContainer.Top
        End Get
        Set(ByVal Value As Single)
            If disposedValue Then
                Throw New ObjectDisposedException("Menu")
            End If
            mobjContainer.Top = Value
        End Set
    End Property


    Public Property Width() As Single
        Get
            Return mobjContainer.Width
        End Get
        Set(ByVal Value As Single)
            If disposedValue Then
                Throw New ObjectDisposedException("Menu")
            End If
            mobjContainer.Width = Value
        End Set
    End Property


    Public Property Height() As Single
        Get
            Return mobjContainer.Height
        End Get
        Set(ByVal Value As Single)
            If disposedValue Then
                Throw New ObjectDisposedException("Menu")
            End If
            mobjContainer.Height = Value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the path; nothing in this class reads or loads it, and unlike the other setters
    ''' it is accepted after disposal.
    ''' </summary>
    Public Property SourceFile() As String
        Get
            Return mstrFile
        End Get
        Set(ByVal Value As String)
            mstrFile = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the container's live Children collection, which the input plugin hands to its input
    ''' handler for the top menu; replacing it here does not reach that handler until the next stack
    ''' event re-reads it.
    ''' </summary>
    Public Property Controls() As ControlCollection
        Get
            Return mobjContainer.Children
        End Get
        Set(ByVal Value As ControlCollection)
            If disposedValue Then
                Throw New ObjectDisposedException("Menu")
            End If

            mobjContainer.Children = Value
        End Set
    End Property


    Private disposedValue As Boolean = False        ' To detect redundant calls
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Place any disposable objects here
                Me.mobjContainer.Dispose()
                Me.mobjContainer = Nothing

            End If
        End If
        ' Marked disposed even when disposing is False, so later setters throw and a repeated
        ' Dispose does not release the container again.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Visual Basic implements this function to dispose 
    ' the class and invokes the Dispose(ByVal disposing As Boolean) function.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class


#End Region
