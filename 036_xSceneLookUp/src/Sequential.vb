''' <summary>
''' Keeps entries in a plain list with no spatial indexing. Every GetEntries overload ignores its
''' arguments and returns GetAllEntries, a new list copied from the store. Bounds is held apart from
''' the entries and never filters a query. Setting Bounds raises BeforeBoundsChanged, which can
''' cancel the change or swap the new box, and then AfterBoundsChanged. AddEntry wraps the add in
''' BeforeAddEntry and AfterAddEntry in the same way.
''' </summary>
Public Class Sequential : Implements Global.xSceneLookUp.IOrganizer : Implements System.IDisposable

    Public Event AfterAddEntry As IOrganizer.AfterAddEntryEventHandler Implements IOrganizer.AfterAddEntry
    Public Event AfterBoundsChanged As IOrganizer.AfterBoundsChangedEventHandler Implements IOrganizer.AfterBoundsChanged
    Public Event BeforeAddEntry As IOrganizer.BeforeAddEntryEventHandler Implements IOrganizer.BeforeAddEntry
    Public Event BeforeBoundsChanged As IOrganizer.BeforeBoundsChangedEventHandler Implements IOrganizer.BeforeBoundsChanged

    ''' <summary>
    ''' Starts as a default BoundingBox, so the parameterless constructor still leaves Bounds set.
    ''' </summary>
    Protected Friend WithEvents mobjBounds As Global.xSceneLookUp.IBoundingBox = New Global.xSceneLookUp.BoundingBox()
    Protected Friend mobjEntries As New List(Of IEntry)

#Region " Public Properties "

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Gets and set the properties for Bounds
    ''' </summary>
    ''' <returns>IBoundingBox</returns>
    ''' ----------------------------------------------------------------------
    Public Property Bounds() As Global.xSceneLookUp.IBoundingBox Implements Global.xSceneLookUp.IOrganizer.Bounds
        Get
            Return mobjBounds
        End Get
        Set(ByVal value As IBoundingBox)

            ' Carries both the old and the new box, so a handler can compare them and change
            ' NewValue.
            Dim objArgs As New BoundingBoxChangeEventArgs(mobjBounds, value)

            ' Any exception from a handler is swallowed and the setter goes on. A handler that
            ' throws before setting Cancel does not block the change.
            Try

                RaiseEvent BeforeBoundsChanged(Me, objArgs)

            Catch

            End Try

            If objArgs.Cancel Then
                objArgs = Nothing
            Else
                ' Stores NewValue, not value, so a box swapped in by a handler is the one kept.
                mobjBounds = objArgs.NewValue
                objArgs = Nothing

                Try

                    ' Handlers receive the box that was actually stored.
                    RaiseEvent AfterBoundsChanged(Me, New BoundingBoxEventArgs(mobjBounds))

                Catch

                End Try
            End If

        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
        mobjBounds = New Global.xSceneLookUp.BoundingBox(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
    End Sub

    Public Sub New(ByVal Bounds As Global.xSceneLookUp.IBoundingBox)
        ' Keeps the given reference as is, Nothing included.
        mobjBounds = Bounds
    End Sub

#End Region

#Region " Public Methods "

    Public Function GetEntries(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As System.Collections.Generic.List(Of IEntry) Implements Global.xSceneLookUp.IOrganizer.GetEntries
        ' The point is ignored: the result is every stored entry.
        Return GetAllEntries()
    End Function

    Public Function GetEntries(ByVal Area As IBoundingBox) As List(Of IEntry) Implements IOrganizer.GetEntries
        Return GetAllEntries()
    End Function

    ''' <summary>
    ''' Nothing and duplicates are stored as given. A BeforeAddEntry handler can cancel the add.
    ''' </summary>
    Public Sub AddEntry(ByVal Entry As Global.xSceneLookUp.IEntry) Implements Global.xSceneLookUp.IOrganizer.AddEntry
        Dim objArgs As New EntryEventArgs(Entry)
        ' Unlike the Bounds events, handler exceptions are not caught here. They reach the caller,
        ' and the entry is not added.
        RaiseEvent BeforeAddEntry(Me, objArgs)
        If objArgs.Cancel Then Exit Sub
        mobjEntries.Add(Entry)
        ' A fresh args object is passed, so a Cancel set during BeforeAddEntry does not show here.
        RaiseEvent AfterAddEntry(Me, New EntryEventArgs(Entry))
    End Sub

    Public Function GetEntries(ByVal X1 As Single, ByVal Y1 As Single, ByVal Z1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Z2 As Single, ByVal IsBoundingBox As Boolean) As System.Collections.Generic.List(Of IEntry) Implements Global.xSceneLookUp.IOrganizer.GetEntries
        Return GetAllEntries()
    End Function

    Public Function GetAllEntries() As System.Collections.Generic.List(Of IEntry) Implements Global.xSceneLookUp.IOrganizer.GetAllEntries
        ' The upper bound is Count minus one. With Count 0 that is -1, which makes a zero-length
        ' array and so an empty list.
        Dim objEntries(mobjEntries.Count - 1) As IEntry
        mobjEntries.CopyTo(objEntries)

        Dim objListEntries As New List(Of IEntry)
        ' Callers get their own list, so changes to it leave the store alone. The entries
        ' themselves are the same references.
        objListEntries.AddRange(objEntries)
        Return objListEntries
    End Function

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                mobjBounds = Nothing
                mobjEntries.Clear()
                mobjEntries = Nothing
            End If
        End If
        ' Set in both paths, so any later Dispose call does nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        ' Disposal is already complete, so the finalizer is not needed.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " IDisposable Support "

    Private disposedValue As Boolean = False        ' To detect redundant calls

#End Region

End Class
