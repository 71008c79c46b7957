''' <summary>
''' Splits a bounding box into equal-width slabs along X and files each entry in every slab its X
''' extent overlaps, so that lookups by point, box or line scan only the slabs they touch. Each slab
''' is a nested StripBlock, a box that holds a list of entries. The constructors build the slab
''' array once, through InitGridBlock, from the bounds and the width, and every lookup turns X into
''' a slab index with the same rounded division measured from Bounds.MinX; Y and Z never choose a
''' slab. AddEntry raises a cancellable BeforeAddEntry event before filing and AfterAddEntry after
''' it, and the lookups return new lists with no duplicates when an entry spans several slabs.
''' Dispose empties and releases every slab and drops the bounds.
''' </summary>
Public Class Strip
    Implements IOrganizer
    Implements IDisposable

#Region "IOrganizer Events"
    Public Event AfterAddEntry As IOrganizer.AfterAddEntryEventHandler Implements IOrganizer.AfterAddEntry
    Public Event AfterBoundsChanged As IOrganizer.AfterBoundsChangedEventHandler Implements Global.xSceneLookUp.IOrganizer.AfterBoundsChanged
    Public Event BeforeAddEntry As IOrganizer.BeforeAddEntryEventHandler Implements IOrganizer.BeforeAddEntry
    Public Event BeforeBoundsChanged As IOrganizer.BeforeBoundsChangedEventHandler Implements Global.xSceneLookUp.IOrganizer.BeforeBoundsChanged
#End Region

    ''' <summary>
    ''' The box that the slabs divide. It starts as a default BoundingBox and is replaced by the
    ''' constructors that take bounds or coordinates. Slab indexes are measured from its MinX, but
    ''' the slab boxes are fixed when they are built, so the two agree only while MinX keeps the
    ''' value it had then.
    ''' </summary>
    Protected Friend WithEvents mobjBounds As IBoundingBox = New BoundingBox
    ''' <summary>
    ''' One StripBlock per slab, in X order. Index i covers Bounds.MinX + i * width up to
    ''' Bounds.MinX + (i + 1) * width. It is Nothing before the first build and after ClearBlocks.
    ''' </summary>
    Protected Friend mobjStrips() As StripBlock = Nothing
    ''' <summary>
    ''' Width of each slab along X, 25 unless a constructor taking StripWidth sets it; those
    ''' constructors reject values below 1. The index formulas divide by this value after rounding
    ''' it to an integer.
    ''' </summary>
    Private msngStripWidth As Single = 25

    Public ReadOnly Property StripWidth() As Single
        Get
            Return msngStripWidth
        End Get
    End Property
#Region "Private Subs"
    ''' <summary>
    ''' Disposes every slab, which empties its entry list, and then drops the array. Does nothing
    ''' when no array exists. InitGridBlock calls it before a rebuild and Dispose calls it at the
    ''' end.
    ''' </summary>
    Private Sub ClearBlocks()
        If mobjStrips Is Nothing Then
            Return
        End If
        Dim X As Integer
        For X = 0 To mobjStrips.Length - 1
            mobjStrips(X).Dispose()
        Next
        mobjStrips = Nothing
        mobjStrips = Nothing

    End Sub
    Private Sub InitGridBlock()
        ClearBlocks()
        ' With MinX 0, MaxX 100 and width 25, CInt(4) is 4, and ReDim with upper bound 4 makes
        ' five slabs, the last covering 100 to 125, so a point exactly at MaxX still has a slab.
        ' CInt rounds half to even, so MaxX 112.5 gives 4.5, which rounds to 4, and still five
        ' slabs.
        Dim intGridSize = CInt((mobjBounds.MaxX - mobjBounds.MinX) / msngStripWidth)
        ReDim mobjStrips(intGridSize)
        Dim Z As Integer
        Dim maxX As Single
        Dim minX, minY, minZ As Single
        Dim maxY As Single
        ' The loop counter Z is the slab index along X. Each slab keeps the full Y and Z extent of
        ' the bounds, so only X is cut.
        For Z = 0 To mobjStrips.Length - 1
            minX = mobjBounds.MinX + (Z * msngStripWidth)
            minY = mobjBounds.MinY
            minZ = mobjBounds.MinZ
            maxX = mobjBounds.MinX + (Z * msngStripWidth + msngStripWidth)
            maxY = mobjBounds.MaxY
            Dim maxZ As Single = mobjBounds.MaxZ
            mobjStrips(Z) = New StripBlock(minX, minY, minZ, maxX, maxY, maxZ)
        Next
    End Sub
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Uses the default box and the default width of 25.
    ''' </summary>
    Public Sub New()
        InitGridBlock()
    End Sub
    ''' <summary>
    ''' Null bounds are rejected before the slabs are built, and the box is stored as given.
    ''' </summary>
    Public Sub New(ByVal Bounds As IBoundingBox)
        If Bounds Is Nothing Then
            Throw New ArgumentNullException("Bounds")
        End If
        Me.mobjBounds = Bounds
        InitGridBlock()
    End Sub
    Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
        mobjBounds = New BoundingBox(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        InitGridBlock()
    End Sub
    ''' <summary>
    ''' The width is checked before InitGridBlock so that a value below 1 never reaches the division
    ''' that sizes the array.
    ''' </summary>
    Public Sub New(ByVal StripWidth As Single)
        If StripWidth < 1 Then
            Throw New ArgumentOutOfRangeException("GridSize", "GridSize must be greater than or equal to 1.")
        End If
        msngStripWidth = StripWidth
        InitGridBlock()
    End Sub
    Public Sub New(ByVal StripWidth As Single, ByVal Bounds As IBoundingBox)
        If StripWidth < 1 Then
            Throw New ArgumentOutOfRangeException("GridSize", "GridSize must be greater than or equal to 1.")
        End If
        If Bounds Is Nothing Then
            Throw New ArgumentNullException("Bounds")
        End If
        mobjBounds = Bounds
        msngStripWidth = StripWidth
        InitGridBlock()
    End Sub
    Public Sub New(ByVal StripWidth As Single, ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
        If StripWidth < 1 Then
            Throw New ArgumentOutOfRangeException("GridSize", "GridSize must be greater than or equal to 1.")
        End If
        mobjBounds = New BoundingBox(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        msngStripWidth = StripWidth
        InitGridBlock()
    End Sub
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' The getter returns the stored box object itself.
    ''' </summary>
    Public Property Bounds() As IBoundingBox Implements IOrganizer.Bounds
        Get
            Return mobjBounds
        End Get
        Set(ByVal value As IBoundingBox)
        End Set
    End Property
    Public Function GetEntries(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As System.Collections.Generic.List(Of Global.xSceneLookUp.IEntry) Implements IOrganizer.GetEntries
        Dim tmpLst As New List(Of IEntry)

        ' The strip index comes from X alone, measured from Bounds.MinX, with Y and Z ignored. Both
        ' values are rounded before the integer division, so X 37.6 (MinX 0) gives 38 \ 25 = 1.
        ' AddEntry and the box and line queries use the same formula, so all must change together.
        Dim mobjGridNumber As Integer = (CInt(X - mobjBounds.MinX) \ CInt(msngStripWidth))
        ' An X outside the strip array returns the empty list.
        If mobjGridNumber < 0 Or mobjGridNumber > (mobjStrips.Length - 1) Then
            Return tmpLst
        End If
        With mobjStrips(mobjGridNumber)
            ' The upper bound Count - 1 sizes the array to the slab's count, and an empty slab
            ' gives a zero-length array. The entries are copied into a new list, so callers can
            ' change the result without touching the slab.
            Dim tmpArr(.mobjBlockEntries.Count - 1) As IEntry
            .mobjBlockEntries.CopyTo(tmpArr)
            tmpLst.AddRange(tmpArr)
        End With
        Return tmpLst
    End Function
    Public Function GetEntries(ByVal Area As IBoundingBox) As System.Collections.Generic.List(Of Global.xSceneLookUp.IEntry) Implements IOrganizer.GetEntries
        ' Box mode of the seven-argument overload, so Area's Y and Z do not narrow the result.
        ' Area's properties are read at once, so it must not be Nothing.
        Return GetEntries(Area.MinX, Area.MinY, Area.MinZ, Area.MaxX, Area.MaxY, Area.MaxZ, True)
    End Function
    Public Sub AddEntry(ByVal Entry As IEntry) Implements IOrganizer.AddEntry
        If Entry Is Nothing Then
            Throw New ArgumentNullException("Entry")
        End If
        ' Handlers receive this same args object, and if any handler sets Cancel, the entry is not
        ' filed and AfterAddEntry is not raised.
        Dim objArgs As New EntryEventArgs(Entry)
        RaiseEvent BeforeAddEntry(Me, objArgs)
        If objArgs.Cancel Then Exit Sub

        ' The entry's X extent is relative to its PositionX. With bounds MinX 0, width 25 and an
        ' entry with MinX -5 and MaxX 5 at PositionX 20, CInt(15) \ 25 = 0 and CInt(25) \ 25 = 1,
        ' so the entry goes into slabs 0 and 1; at PositionX 40 both ends give 1.
        Dim mobjMinGridNumber As Integer = CInt(Entry.MinX + Entry.PositionX - mobjBounds.MinX) \ CInt(msngStripWidth)
        Dim mobjMaxGridNumber As Integer = CInt(Entry.MaxX + Entry.PositionX - mobjBounds.MinX) \ CInt(msngStripWidth)
        Dim i As Integer
        For i = mobjMinGridNumber To mobjMaxGridNumber
            Dim mobjGridNumber As Integer = i
            ' Indexes outside the array are skipped, so an entry partly outside the bounds is
            ' filed only in existing slabs. One wholly outside is filed nowhere, yet AfterAddEntry
            ' is still raised. Contains stops a repeated add from storing the entry twice in one
            ' slab.
            If mobjGridNumber >= 0 And Not mobjGridNumber > (mobjStrips.Length - 1) Then
                With mobjStrips(mobjGridNumber)
                    If Not .mobjBlockEntries.Contains(Entry) _
                    Then
                        .mobjBlockEntries.Add(Entry)
                    End If
                End With

            End If
        Next


        ' The after event gets a fresh args object, not the one the BeforeAddEntry handlers saw.
        RaiseEvent AfterAddEntry(Me, New EntryEventArgs(Entry))
    End Sub
    ''' <summary>
    ''' Only X1 and X2 pick the strips, and Y and Z are not checked. X1 must not exceed X2, or the
    ''' result is empty. When IsBoundingBox is False, the coordinates are the ends of a line, and the
    ''' entries whose box the line crosses are returned.
    ''' </summary>
    Public Function GetEntries(ByVal X1 As Single, ByVal Y1 As Single, ByVal Z1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Z2 As Single, ByVal IsBoundingBox As Boolean) As System.Collections.Generic.List(Of Global.xSceneLookUp.IEntry) Implements IOrganizer.GetEntries
        Dim tmpLst As New List(Of IEntry)
        Dim tmpObj As IEntry

        If IsBoundingBox Then



            ' Same rounded division as AddEntry. With MinX 0 and width 25, X1 10 and X2 60 give
            ' indexes 0 to 2 (60 \ 25 = 2), so three slabs are scanned, and indexes outside the
            ' array are skipped below.
            Dim mobjMinGridNumber As Integer = CInt(X1 - mobjBounds.MinX) \ CInt(msngStripWidth)
            Dim mobjMaxGridNumber As Integer = CInt(X2 - mobjBounds.MinX) \ CInt(msngStripWidth)
            Dim i As Integer
            For i = mobjMinGridNumber To mobjMaxGridNumber
                Dim mobjGridNumber As Integer = i
                If mobjGridNumber >= 0 And Not mobjGridNumber > (mobjStrips.Length - 1) Then
                    With mobjStrips(mobjGridNumber)
                        ' An entry spanning several slabs is met once per slab, and Contains keeps
                        ' one copy, placed in the order of the first slab it appears in. Contains
                        ' scans the result list, so the cost grows with the square of the result
                        ' size.
                        For Each tmpObj In .mobjBlockEntries
                            If Not tmpLst.Contains(tmpObj) Then
                                tmpLst.Add(tmpObj)
                            End If
                        Next
                    End With

                End If
            Next
        Else
            ' A line visits the strips it passes over and keeps the entries it crosses.
            For Each tmpObj In GetEntries(Math.Min(X1, X2), Y1, Z1, Math.Max(X1, X2), Y2, Z2, True)
                If Entry.LineCrosses(tmpObj, X1, Y1, Z1, X2, Y2, Z2) Then tmpLst.Add(tmpObj)
            Next
        End If

        Return tmpLst
    End Function
    ''' <summary>
    ''' Walks every slab in X order and drops repeats for the same reason as the box query. Entries
    ''' that AddEntry filed nowhere never appear.
    ''' </summary>
    Public Function GetAllEntries() As List(Of IEntry) Implements IOrganizer.GetAllEntries
        Dim tmpLst As New List(Of IEntry)
        Dim tmpObj As IEntry
        Dim intBlock As Integer
        For intBlock = 0 To mobjStrips.Length - 1
            With mobjStrips(intBlock)
                For Each tmpObj In .mobjBlockEntries
                    If Not tmpLst.Contains(tmpObj) Then
                        tmpLst.Add(tmpObj)
                    End If
                Next
            End With
        Next

        Return tmpLst
    End Function

    ''' <summary>
    ''' One slab: a box plus the entries filed in it. Strip reads and writes mobjBlockEntries
    ''' directly, and its index formulas never read the slab's box, so changing a slab's bounds
    ''' through these setters moves no entries between slabs.
    ''' </summary>
    Protected Friend Class StripBlock
        Implements IDisposable
        Implements IBoundingBox
        ''' <summary>
        ''' Entries whose X extent overlaps this slab, each held once. It becomes Nothing after
        ''' Dispose.
        ''' </summary>
        Protected Friend mobjBlockEntries As List(Of IEntry) = New List(Of IEntry)

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose call skips the cleanup. The list is cleared before it is dropped,
            ' so code that kept it from Entries sees it empty.
            If Not Me.disposedValue Then
                If disposing Then
                    Me.mobjBlockEntries.Clear()
                    Me.mobjBlockEntries = Nothing
                End If

            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#End Region
        ''' <summary>
        ''' Returns the live list, not a copy as Strip's lookups do, so adding to it bypasses
        ''' AddEntry and its events.
        ''' </summary>
        Public ReadOnly Property Entries() As System.Collections.Generic.List(Of Global.xSceneLookUp.IEntry)
            Get
                Return mobjBlockEntries
            End Get
        End Property
#Region "IBoundingBox Events"
        Public Event AfterMaxYChanged As IBoundingBox.AfterMaxYChangedEventHandler Implements IBoundingBox.AfterMaxYChanged
        Public Event AfterMinXChanged As IBoundingBox.AfterMinXChangedEventHandler Implements IBoundingBox.AfterMinXChanged
        Public Event AfterMinYChanged As IBoundingBox.AfterMinYChangedEventHandler Implements IBoundingBox.AfterMinYChanged
        Public Event AfterMaxXChanged As IBoundingBox.AfterMaxXChangedEventHandler Implements IBoundingBox.AfterMaxXChanged
        Public Event BeforeMaxYChanged As IBoundingBox.BeforeMaxYChangedEventHandler Implements IBoundingBox.BeforeMaxYChanged
        Public Event BeforeMinXChanged As IBoundingBox.BeforeMinXChangedEventHandler Implements IBoundingBox.BeforeMinXChanged
        Public Event BeforeMinYChanged As IBoundingBox.BeforeMinYChangedEventHandler Implements IBoundingBox.BeforeMinYChanged
        Public Event BeforeMaxXChanged As IBoundingBox.BeforeMaxXChangedEventHandler Implements IBoundingBox.BeforeMaxXChanged

        Public Event AfterMaxZChanged As IBoundingBox.AfterMaxZChangedEventHandler Implements IBoundingBox.AfterMaxZChanged


        Public Event AfterMinZChanged As IBoundingBox.AfterMinZChangedEventHandler Implements IBoundingBox.AfterMinZChanged

        Public Event BeforeMaxZChanged As IBoundingBox.BeforeMaxZChangedEventHandler Implements IBoundingBox.BeforeMaxZChanged

        Public Event BeforeMinZChanged As IBoundingBox.BeforeMinZChangedEventHandler Implements IBoundingBox.BeforeMinZChanged
#End Region

        ''' <summary>
        ''' The constructor and the setters keep each minimum at or below its maximum.
        ''' </summary>
        Protected Friend msngMinY As Single
        Protected Friend msngMaxX As Single
        Protected Friend msngMaxY As Single
        Protected Friend msngMinX As Single
        Protected Friend msngMaxZ As Single
        Protected Friend msngMinZ As Single
        Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
            msngMinY = MinY
            msngMaxX = MaxX
            msngMaxY = MaxY
            msngMinX = MinX
            msngMaxZ = MaxZ
            msngMinZ = MinZ
            Dim t As Single
            ' Swaps reversed pairs, so MinX 10 with MaxX 5 stores MinX 5 and MaxX 10.
            If msngMinX > msngMaxX Then
                t = msngMaxX
                msngMaxX = msngMinX
                msngMinX = t
            End If
            If msngMinY > msngMaxY Then
                t = msngMaxY
                msngMaxY = msngMinY
                msngMinY = t
            End If
            If msngMinZ > msngMaxZ Then
                t = msngMaxZ
                msngMaxZ = msngMinZ
                msngMinZ = t
            End If
        End Sub

        Public Property MaxX() As Single Implements IBoundingBox.MaxX
            Get
                Return msngMaxX
            End Get
            Set(ByVal value As Single)
                ' The proposed value is first clamped to the minimum, so with MinX 10, setting 4
                ' proposes 10. Before handlers may cancel the change or alter NewValue, and any
                ' exception they throw is caught and ignored, so the setter carries on.
                If value < msngMinX Then
                    value = msngMinX
                End If
                Dim Change As New CommonEventArgs.SingleChangeEventArgs(msngMaxX, value)
                Try
                    RaiseEvent BeforeMaxXChanged(Me, Change)
                Catch
                End Try

                If Change.Cancel Then
                    Change = Nothing
                    Return
                Else
                    ' NewValue is clamped again because a handler may have pushed it below the
                    ' minimum. After handlers then receive the final stored value.
                    msngMaxX = Change.NewValue
                    If msngMaxX < msngMinX Then msngMaxX = msngMinX
                    Change = Nothing
                End If
                Try
                    RaiseEvent AfterMaxXChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxX))
                Catch
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Same steps as MaxX, clamped against MinY.
        ''' </summary>
        Public Property MaxY() As Single Implements IBoundingBox.MaxY
            Get
                Return msngMaxY
            End Get
            Set(ByVal value As Single)
                If value < msngMinY Then
                    value = msngMinY
                End If
                Dim Change As New CommonEventArgs.SingleChangeEventArgs(msngMaxY, value)
                Try
                    RaiseEvent BeforeMaxYChanged(Me, Change)
                Catch
                End Try

                If Change.Cancel Then
                    Change = Nothing
                    Return
                Else
                    msngMaxY = Change.NewValue
                    If msngMaxY < msngMinY Then msngMaxY = msngMinY
                    Change = Nothing
                End If
                Try
                    RaiseEvent AfterMaxYChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxY))
                Catch
                End Try
            End Set
        End Property
        Public Property MinX() As Single Implements IBoundingBox.MinX
            Get
                Return msngMinX
            End Get
            Set(ByVal value As Single)
                ' Mirror of MaxX: the proposed and final values are clamped down to MaxX. A cancel
                ' leaves the old value and raises no after event.
                If value > msngMaxX Then
                    value = msngMaxX
                End If

                Dim Change As New CommonEventArgs.SingleChangeEventArgs(msngMinX, value)
                Try

                    RaiseEvent BeforeMinXChanged(Me, Change)
                Catch
                End Try

                If Change.Cancel Then
                    Change = Nothing
                    Return
                Else
                    msngMinX = Change.NewValue
                    If msngMinX > msngMaxX Then msngMinX = msngMaxX
                    Change = Nothing
                End If
                Try
                    RaiseEvent AfterMinXChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinX))
                Catch
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Same steps as MinX, clamped against MaxY.
        ''' </summary>
        Public Property MinY() As Single Implements IBoundingBox.MinY
            Get
                Return msngMinY
            End Get
            Set(ByVal value As Single)
                If value > msngMaxY Then
                    value = msngMaxY
                End If
                Dim Change As New CommonEventArgs.SingleChangeEventArgs(msngMinY, value)
                Try

                    RaiseEvent BeforeMinYChanged(Me, Change)
                Catch
                End Try

                If Change.Cancel Then
                    Change = Nothing
                    Return
                Else
                    msngMinY = Change.NewValue
                    If msngMinY > msngMaxY Then msngMinY = msngMaxY
                    Change = Nothing
                End If
                Try
                    RaiseEvent AfterMinYChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinY))
                Catch
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Same steps as MaxX, clamped against MinZ.
        ''' </summary>
        Public Property MaxZ() As Single Implements IBoundingBox.MaxZ
            Get
                Return msngMaxZ
            End Get
            Set(ByVal value As Single)
                If value < msngMinZ Then
                    value = msngMinZ
                End If
                Dim Change As New CommonEventArgs.SingleChangeEventArgs(msngMaxZ, value)
                Try
                    RaiseEvent BeforeMaxZChanged(Me, Change)
                Catch
                End Try

                If Change.Cancel Then
                    Change = Nothing
                    Return
                Else
                    msngMaxZ = Change.NewValue
                    If msngMaxZ < msngMinZ Then msngMaxZ = msngMinZ
                    Change = Nothing
                End If
                Try
                    RaiseEvent AfterMaxZChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxZ))
                Catch
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Same steps as MinX, clamped against MaxZ.
        ''' </summary>
        Public Property MinZ() As Single Implements IBoundingBox.MinZ
            Get
                Return msngMinZ
            End Get
            Set(ByVal value As Single)
                If value > msngMaxZ Then
                    value = msngMaxZ
                End If
                Dim Change As New CommonEventArgs.SingleChangeEventArgs(msngMinZ, value)
                Try

                    RaiseEvent BeforeMinZChanged(Me, Change)
                Catch
                End Try

                If Change.Cancel Then
                    Change = Nothing
                    Return
                Else
                    msngMinZ = Change.NewValue
                    If msngMinZ > msngMaxZ Then msngMinZ = msngMaxZ
                    Change = Nothing
                End If
                Try
                    RaiseEvent AfterMinZChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinZ))
                Catch
                End Try
            End Set
        End Property
    End Class
#End Region
#Region "IDisposable Support"
    ''' <summary>
    ''' Set by the first Dispose call, so later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Empties and disposes every slab. Lists returned earlier by the lookups are
                ' separate copies and keep their entries. The bounds reference is dropped, but the
                ' box object itself is not disposed.
                ClearBlocks()
                mobjBounds = Nothing

            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
