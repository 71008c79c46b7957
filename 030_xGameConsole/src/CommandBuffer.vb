Imports System
Imports System.Collections.Specialized
''' <summary>
''' Represents a buffer of 'logged' commands issued to an xGame Console implementation.
''' </summary>
Public Class CommandBuffer
    Implements IDisposable
    ''' <summary>
    ''' Lines come out oldest first. The non-generic Queue stores them as Object and accepts
    ''' Nothing.
    ''' </summary>
    Private mobjLines As New Queue
    ''' <summary>
    ''' Gets the lines as a queue object.
    ''' </summary>
    ''' <returns>lines in queue form.</returns>
    Public ReadOnly Property Lines() As Queue
        Get
            ' This is the live queue, not a copy, so dequeuing through it removes lines from
            ' the buffer. After Dispose it returns Nothing.
            Return mobjLines
        End Get
    End Property
    ''' <summary>
    ''' Creates a new instance of an xGameConsole.CommandBuffer
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Adds a line of text as a command to the command buffer.
    ''' </summary>
    ''' <param name="text">The input to store.</param>
    Public Sub AddLine(ByVal text As String)
        mobjLines.Enqueue(text)
    End Sub
    ''' <summary>
    ''' Adds lines in the form of an array to the command buffer.
    ''' </summary>
    ''' <param name="text">The input to store.</param>
    Public Sub AddLine(ByVal text() As String)
        ' Elements are queued in array order. A Nothing array makes For Each throw.
        For Each s As String In text
            mobjLines.Enqueue(s)

        Next
    End Sub
    ''' <summary>
    ''' Adds lines in the form of a string collection to the command buffer.
    ''' </summary>
    ''' <param name="text">The input to store.</param>
    Public Sub AddLine(ByVal text As StringCollection)
        For Each s As String In text
            mobjLines.Enqueue(s)
        Next
    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                mobjLines.Clear()
                ' After this, any AddLine throws NullReferenceException. A second Dispose
                ' skips this block.
                mobjLines = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub
#End Region

#Region " IDisposable Support "

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
