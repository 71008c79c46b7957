''' <summary>
''' The main organizer.
''' </summary>
Public Class Grid
    Implements IOrganizer
    Implements IDisposable

#Region "EVENTS"
    ''' <summary>
    ''' No code in this class raises these four events.
    ''' </summary>
    Public Event AfterAddEntry As IOrganizer.AfterAddEntryEventHandler Implements IOrganizer.AfterAddEntry
    Public Event AfterBoundsChanged As IOrganizer.AfterBoundsChangedEventHandler Implements IOrganizer.AfterBoundsChanged
    Public Event BeforeAddEntry As IOrganizer.BeforeAddEntryEventHandler Implements IOrganizer.BeforeAddEntry
    Public Event BeforeBoundsChanged As IOrganizer.BeforeBoundsChangedEventHandler Implements IOrganizer.BeforeBoundsChanged
#End Region

#Region "ABSTRACTED PROPERTIES"
#Region "PROTECTED GLOBAL VARIABLES"
    ''' <summary>
    ''' Holds the box passed to a constructor, or a new default box when none is given.
    ''' </summary>
    Protected Friend WithEvents mobjBounds As IBoundingBox = New BoundingBox()
    Protected Friend mobjGrid(,,) As GridBlock = Nothing
    ''' <summary>
    ''' Default cell edge length for constructors that take no GridSize.
    ''' </summary>
    Private msngGridSize As Single = 25.0F
#End Region

#Region "PROPERTIES"
    Public ReadOnly Property GridSize() As Single
        Get
            Return msngGridSize
        End Get
    End Property
#End Region

#Region "PRIVATE METHODS"
    Private Sub ClearBlocks()
        ' The constructors call this before any array exists, hence the early exit.
        If mobjGrid Is Nothing Then Exit Sub
        For X As Integer = 0 To mobjGrid.GetUpperBound(0)
            For Y As Integer = 0 To mobjGrid.GetUpperBound(1)
                For Z As Integer = 0 To mobjGrid.GetUpperBound(2)
                    mobjGrid(X, Y, Z).Dispose()
                Next
            Next
        Next

        mobjGrid = Nothing
        Erase mobjGrid
    End Sub

    ''' <summary>
    ''' Rebuilds the cell array from the current bounds and cell size, disposing any old cells
    ''' first. The upper index on each axis is the span divided by the cell size, rounded to
    ''' nearest, and ReDim takes it as an upper bound, so each axis holds one cell more than that.
    ''' For a span of 100 and size 25 the indices run 0 to 4, five cells, the last covering 100 to
    ''' 125 past MinX. A span under half a cell still gets one cell.
    ''' </summary>
    Private Sub InitGridBlock()
        'Clear grid of any blocks
        ClearBlocks()

        'Set up new block grid
        Dim lngMaxX As Integer = CInt(CSng(mobjBounds.MaxX - mobjBounds.MinX) / msngGridSize)
        Dim lngMaxY As Integer = CInt(CSng(mobjBounds.MaxY - mobjBounds.MinY) / msngGridSize)
        Dim lngMaxZ As Integer = CInt(CSng(mobjBounds.MaxZ - mobjBounds.MinZ) / msngGridSize)

        'Dimension Grid
        ReDim mobjGrid(lngMaxX, lngMaxY, lngMaxZ)

        'Assign Blocks to the Grid
        For X As Integer = 0 To mobjGrid.GetUpperBound(0)
            For Y As Integer = 0 To mobjGrid.GetUpperBound(1)
                For Z As Integer = 0 To mobjGrid.GetUpperBound(2)
                    'Init new grid block
                    Dim minX, minY, minZ, maxX, maxY, maxZ As Single
                    minX = mobjBounds.MinX + (X * msngGridSize)
                    minY = mobjBounds.MinY + (Y * msngGridSize)
                    minZ = mobjBounds.MinZ + (Z * msngGridSize)
                    maxX = mobjBounds.MinX + ((X * msngGridSize) + msngGridSize)
                    maxY = mobjBounds.MinY + ((Y * msngGridSize) + msngGridSize)
                    maxZ = mobjBounds.MinZ + ((Z * msngGridSize) + msngGridSize)
                    mobjGrid(X, Y, Z) = New GridBlock(minX, minY, minZ, maxX, maxY, maxZ)
                Next
            Next
        Next
    End Sub
#End Region
#End Region

#Region "CONSTRUCTOR"
    ''' <summary>
    ''' Initialize a default Grid
    ''' </summary>
    Public Sub New()
        InitGridBlock()
    End Sub

    ''' <summary>
    ''' Initialize a grid with Bounds and default gridsize of 25.0F
    ''' </summary>
    ''' <param name="Bounds">A BoundingBox object to define the bounds of the Grid</param>
    Public Sub New(ByVal Bounds As IBoundingBox)
        If Bounds Is Nothing Then Throw New System.ArgumentNullException("Bounds")
        mobjBounds = Bounds
        InitGridBlock()
    End Sub

    ''' <summary>
    ''' Initializes a new grid with bounds, with the default GridSize of 25.0F
    ''' </summary>
    ''' <param name="MinX">The minimum X dimension of the grid</param>
    ''' <param name="MinY">The minimum Y dimension of the grid</param>
    ''' <param name="MinZ">The minimum Z dimension of the grid</param>
    ''' <param name="MaxX">The maximum X dimension of the grid</param>
    ''' <param name="MaxY">The maximum Y dimension of the grid</param>
    ''' <param name="MaxZ">The maximum Z dimension of the grid</param>
    Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
        mobjBounds = New BoundingBox(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        InitGridBlock()
    End Sub

    ''' <summary>
    ''' Initializes a grid with provided grid size
    ''' </summary>
    ''' <param name="GridSize">The block size of the grid.  Must be greater than or equal to 1.0F</param>
    Public Sub New(ByVal GridSize As Single)
        ' The limit keeps CInt(GridSize) at 1 or more. Every index calculation divides by it with
        ' integer division, which throws DivideByZeroException on a zero divisor; CInt(0.4) would
        ' be 0.
        If GridSize < 1.0F Then Throw New ArgumentOutOfRangeException("GridSize", "GridSize must be greater than or equal to 1.")
        msngGridSize = GridSize
        InitGridBlock()
    End Sub

    ''' <summary>
    ''' Initialize a grid with Bounds and a provided grid size
    ''' </summary>
    ''' <param name="GridSize">The block size of the grid.  Must be greater than or equal to 1.0F</param>
    ''' <param name="Bounds">A BoundingBox object to define the bounds of the Grid</param>
    Public Sub New(ByVal GridSize As Single, ByVal Bounds As IBoundingBox)
        If GridSize < 1.0F Then Throw New ArgumentOutOfRangeException("GridSize", "GridSize must be greater than or equal to 1.")
        If Bounds Is Nothing Then Throw New ArgumentNullException("Bounds")
        mobjBounds = Bounds
        msngGridSize = GridSize
        InitGridBlock()
    End Sub

    ''' <summary>
    ''' Initializes a new grid with bounds, with a provided gride size
    ''' </summary>
    ''' <param name="GridSize">The block size of the grid.  Must be greater than or equal to 1.0F</param>
    ''' <param name="MinX">The minimum X dimension of the grid</param>
    ''' <param name="MinY">The minimum Y dimension of the grid</param>
    ''' <param name="MinZ">The minimum Z dimension of the grid</param>
    ''' <param name="MaxX">The maximum X dimension of the grid</param>
    ''' <param name="MaxY">The maximum Y dimension of the grid</param>
    ''' <param name="MaxZ">The maximum Z dimension of the grid</param>
    Public Sub New(ByVal GridSize As Single, ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
        If GridSize < 1.0F Then Throw New ArgumentOutOfRangeException("GridSize", "GridSize must be greater than or equal to 1.")
        mobjBounds = New BoundingBox(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        msngGridSize = GridSize
        InitGridBlock()
    End Sub
#End Region

#Region "PROPERTIES"
    ''' <summary>
    ''' The setter ignores every assignment. The getter returns the stored box itself, and the cells
    ''' are built only in the constructors, so changing that box's values later does not reshape the
    ''' grid.
    ''' </summary>
    Public Property Bounds() As IBoundingBox Implements IOrganizer.Bounds
        Get
            Return mobjBounds
        End Get
        Set(ByVal value As IBoundingBox)
            'Read-only for Grid
        End Set
    End Property
#End Region

#Region "PUBLIC METHODS"
    ''' <summary>
    ''' Gets all Items in the GridBlock for coordinates X, Y, and Z
    ''' </summary>
    ''' <param name="X">The X coordinate of entries to be queried</param>
    ''' <param name="Y">The Y coordinate of entries to be queried</param>
    ''' <param name="Z">The Z coordinate of entries to be queried</param>
    ''' <returns>List of Entries</returns>
    Public Function GetEntries(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As List(Of IEntry) Implements IOrganizer.GetEntries
        Dim ixMinX, ixMinY, ixMinZ As Integer
        Dim objEntries As New List(Of IEntry)
        ' The cell index comes from the coordinate less the bounds' Min, rounded to a whole number,
        ' then integer-divided by the cell size, also rounded. With size 25 and MinX 0, X = 37.6
        ' gives 38 \ 25 = 1. Integer division truncates toward zero, so X = -10 gives index 0.
        ixMinX = CInt(X - mobjBounds.MinX) \ CInt(msngGridSize)
        ixMinY = CInt(Y - mobjBounds.MinY) \ CInt(msngGridSize)
        ixMinZ = CInt(Z - mobjBounds.MinZ) \ CInt(msngGridSize)

        ' A point outside the cell array returns the empty list.
        If ixMinX < 0 Or ixMinX > mobjGrid.GetUpperBound(0) Then Return objEntries
        If ixMinY < 0 Or ixMinY > mobjGrid.GetUpperBound(1) Then Return objEntries
        If ixMinZ < 0 Or ixMinZ > mobjGrid.GetUpperBound(2) Then Return objEntries
        Dim objBlock As GridBlock = mobjGrid(ixMinX, ixMinY, ixMinZ)

        ' The entries are copied into a new list, so adding to or removing from the returned list
        ' leaves the cell's own list untouched. An empty cell gives a zero-length array here.
        Dim objGridEntries(objBlock.mobjBlockEntries.Count - 1) As IEntry
        objBlock.mobjBlockEntries.CopyTo(objGridEntries)
        objEntries.AddRange(objGridEntries)
        objBlock = Nothing

        Return objEntries
    End Function

    ''' <summary>
    ''' Gets all Entries in the Grid that have the Area as their bounding Box
    ''' </summary>
    ''' <param name="Area">The boundary of the Entries</param>
    Public Function GetEntries(ByVal Area As IBoundingBox) As List(Of IEntry) Implements IOrganizer.GetEntries
        ' The area goes through the same cell mapping as the other overloads. Entries are returned
        ' when they share a cell with the area, even if their own extents do not overlap it. A
        ' Nothing area fails on the first property read.
        Return GetEntries(Area.MinX, Area.MinY, Area.MinZ, Area.MaxX, Area.MaxY, Area.MaxZ, True)
    End Function

    ''' <summary>
    ''' Insert an Entry into the Block List
    ''' </summary>
    ''' <param name="Entry">Entry to be added to block entries</param>
    Public Sub AddEntry(ByVal Entry As IEntry) Implements IOrganizer.AddEntry
        If Entry Is Nothing Then Throw New System.ArgumentNullException("Entry")
        Dim objArgs As New EntryEventArgs(Entry)
        RaiseEvent BeforeAddEntry(Me, objArgs)
        If objArgs.Cancel Then Exit Sub

        ' The entry's extent is its local Min and Max offset by its position. An entry with MinX
        ' -5 and MaxX 5 at PositionX 30 covers 25 to 35, which with size 25 is cells 1 to 1.
        Dim ixMinX As Integer = CInt(Entry.MinX + Entry.PositionX - mobjBounds.MinX) \ CInt(msngGridSize)
        Dim ixMaxX As Integer = CInt(Entry.MaxX + Entry.PositionX - mobjBounds.MinX) \ CInt(msngGridSize)
        Dim ixMinY As Integer = CInt(Entry.MinY + Entry.PositionY - mobjBounds.MinY) \ CInt(msngGridSize)
        Dim ixMaxY As Integer = CInt(Entry.MaxY + Entry.PositionY - mobjBounds.MinY) \ CInt(msngGridSize)
        Dim ixMinZ As Integer = CInt(Entry.MinZ + Entry.PositionZ - mobjBounds.MinZ) \ CInt(msngGridSize)
        Dim ixMaxZ As Integer = CInt(Entry.MaxZ + Entry.PositionZ - mobjBounds.MinZ) \ CInt(msngGridSize)

        ' The entry is recorded in every cell its extent touches. Cells beyond the array are
        ' skipped, so an entry lying wholly outside the grid is stored nowhere and no query
        ' reports it.
        For X As Integer = ixMinX To ixMaxX
            If X >= 0 And X <= mobjGrid.GetUpperBound(0) Then
                For Y As Integer = ixMinY To ixMaxY
                    If Y >= 0 And Y <= mobjGrid.GetUpperBound(1) Then
                        For Z As Integer = ixMinZ To ixMaxZ
                            If Z >= 0 And Z <= mobjGrid.GetUpperBound(2) Then
                                Dim objBlock As GridBlock = mobjGrid(X, Y, Z)
                                ' Adding the same entry again leaves no duplicate in any cell it
                                ' already occupies.
                                If Not objBlock.mobjBlockEntries.Contains(Entry) Then objBlock.mobjBlockEntries.Add(Entry)
                                objBlock = Nothing
                            End If
                        Next
                    End If
                Next
            End If
        Next
        RaiseEvent AfterAddEntry(Me, New EntryEventArgs(Entry))
    End Sub

    ''' <summary>
    ''' Gets all Items in the GridBlock for coordinates X1, Y1, and Z1, X2, Y2, Z2
    ''' </summary>
    ''' <param name="X1">The minimum X coordinate of entries to be queried</param>
    ''' <param name="Y1">The minimum Y coordinate of entries to be queried</param>
    ''' <param name="Z1">The minimum Z coordinate of entries to be queried</param>
    ''' <param name="X2">The maximum X coordinate of entries to be queried</param>
    ''' <param name="Y2">The maximum Y coordinate of entries to be queried</param>
    ''' <param name="Z2">The maximum Z coordinate of entries to be queried</param>
    ''' <param name="IsBoundingBox">Flag that determines if X1,Y1,Z1 and X2,Y2,Z2 define a bounding box of entries. If False, they are the ends of a line and the entries it crosses are returned.</param>
    ''' <returns>List or Entries</returns>
    Public Function GetEntries(ByVal X1 As Single, ByVal Y1 As Single, ByVal Z1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Z2 As Single, ByVal IsBoundingBox As Boolean) As List(Of IEntry) Implements IOrganizer.GetEntries
        Dim entries As New List(Of IEntry)
        Dim ixMinX, ixMinY, ixMinZ, ixMaxX, ixMaxY, ixMaxZ As Integer
        ' If a minimum exceeds its maximum, that loop runs zero times and the list is empty.
        If Not IsBoundingBox Then
            ' A line visits the cells of the box around it and keeps the entries it crosses.
            For Each Entry As IEntry In GetEntries(Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Min(Z1, Z2), Math.Max(X1, X2), Math.Max(Y1, Y2), Math.Max(Z1, Z2), True)
                If Global.xSceneLookUp.Entry.LineCrosses(Entry, X1, Y1, Z1, X2, Y2, Z2) Then entries.Add(Entry)
            Next
        Else
            ixMinX = CInt(X1 - mobjBounds.MinX) \ CInt(msngGridSize)
            ixMaxX = CInt(X2 - mobjBounds.MinX) \ CInt(msngGridSize)
            ixMinY = CInt(Y1 - mobjBounds.MinY) \ CInt(msngGridSize)
            ixMaxY = CInt(Y2 - mobjBounds.MinY) \ CInt(msngGridSize)
            ixMinZ = CInt(Z1 - mobjBounds.MinZ) \ CInt(msngGridSize)
            ixMaxZ = CInt(Z2 - mobjBounds.MinZ) \ CInt(msngGridSize)

            For X As Integer = ixMinX To ixMaxX
                If X >= 0 And X <= mobjGrid.GetUpperBound(0) Then
                    For Y As Integer = ixMinY To ixMaxY
                        If Y >= 0 And Y <= mobjGrid.GetUpperBound(1) Then
                            For Z As Integer = ixMinZ To ixMaxZ
                                If Z >= 0 And Z <= mobjGrid.GetUpperBound(2) Then
                                    Dim objBlock As GridBlock = mobjGrid(X, Y, Z)
                                    For Each Entry As IEntry In objBlock.mobjBlockEntries
                                        ' An entry spanning several cells is met once per cell, so
                                        ' this check keeps each entry once, in the order first
                                        ' seen. Contains is a linear search, so the cost grows
                                        ' with the square of the number of results.
                                        If Not entries.Contains(Entry) Then entries.Add(Entry)
                                    Next
                                    objBlock = Nothing
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If

        Return entries
    End Function

    Public Function GetAllEntries() As List(Of IEntry) Implements IOrganizer.GetAllEntries
        Dim retval As New List(Of IEntry)

        For X As Integer = 0 To mobjGrid.GetUpperBound(0)
            For Y As Integer = 0 To mobjGrid.GetUpperBound(1)
                For Z As Integer = 0 To mobjGrid.GetUpperBound(2)
                    Dim objBlock As GridBlock = mobjGrid(X, Y, Z)
                    For Each Entry As IEntry In objBlock.mobjBlockEntries
                        ' Same de-duplication as the box query. Entries that fell outside every
                        ' cell were never stored and do not appear.
                        If Not retval.Contains(Entry) Then retval.Add(Entry)
                    Next
                    objBlock = Nothing
                Next
            Next
        Next

        Return retval
    End Function
#End Region

#Region "Dispose Implementation"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' After disposal the cell array is Nothing, so every query method fails with a
                ' NullReferenceException.
                ClearBlocks()
                mobjBounds = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

#Region "NESTED CLASSES"
    ''' <summary>
    ''' The class that stores the entries in the grid.
    ''' </summary>
    Protected Friend Class GridBlock
        Implements IDisposable
        Implements IBoundingBox
#Region "Dispose Implementation"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    mobjBlockEntries.Clear()
                    mobjBlockEntries = Nothing
                End If
            End If
            Me.disposedValue = True

        End Sub

#Region " IDisposable Support "
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region

#Region "ABSTRACTED PROPERTIES"
#Region "PROTECTED GLOBAL VARIABLES"
        Protected Friend mobjBlockEntries As List(Of IEntry)
        Protected Friend msngMinY, msngMaxX, msngMaxY, msngMinX, msngMaxZ, msngMinZ As Single
#End Region

#Region "PROPERTIES"
        ''' <summary>
        ''' Returns the cell's live list, not a copy, so changes made through it alter what queries
        ''' return. After the cell is disposed it returns Nothing.
        ''' </summary>
        Public ReadOnly Property Entries() As List(Of IEntry)
            Get
                Return mobjBlockEntries
            End Get
        End Property
#End Region
#End Region

#Region "CONSTRUCTOR"
        Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
            mobjBlockEntries = New List(Of IEntry)
            msngMinY = MinY
            msngMaxX = MaxX
            msngMaxY = MaxY
            msngMinX = MinX
            msngMaxZ = MaxZ
            msngMinZ = MinZ

            Dim sngTmp As Single
            ' Swaps each axis so min is never greater than max, whatever order the corners were
            ' passed in.
            If msngMinX > msngMaxX Then
                sngTmp = msngMaxX
                msngMaxX = msngMinX
                msngMinX = sngTmp
            End If
            If msngMinY > msngMaxY Then
                sngTmp = msngMaxY
                msngMaxY = msngMinY
                msngMinY = sngTmp
            End If
            If msngMinZ > msngMaxZ Then
                sngTmp = msngMaxZ
                msngMaxZ = msngMinZ
                msngMinZ = sngTmp
            End If
        End Sub
#End Region

#Region "PROPERTIES"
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

        Property MaxX() As Single Implements IBoundingBox.MaxX
            Get
                Return msngMaxX
            End Get
            Set(ByVal value As Single)
                ' Clamps before the event so handlers see a value no smaller than MinX.
                If value < msngMinX Then
                    value = msngMinX
                End If

                Dim objArgs As New CommonEventArgs.SingleChangeEventArgs(msngMaxX, value)

                ' Exceptions thrown by handlers are swallowed, and the change goes ahead unless
                ' Cancel was set.
                Try
                    RaiseEvent BeforeMaxXChanged(Me, objArgs)
                Catch
                End Try

                If objArgs.Cancel Then
                    objArgs = Nothing
                    Exit Property
                Else
                    ' A handler may replace NewValue, so the bound is clamped again. With MinX 10
                    ' and a handler returning 4, MaxX stores 10.
                    msngMaxX = objArgs.NewValue
                    If msngMaxX < msngMinX Then
                        msngMaxX = msngMinX
                    End If
                    objArgs = Nothing
                    Try
                        ' The after event carries the value actually stored, which can differ from
                        ' the one assigned.
                        RaiseEvent AfterMaxXChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxX))
                    Catch
                    End Try
                End If
            End Set
        End Property

        Property MaxY() As Single Implements IBoundingBox.MaxY
            Get
                Return msngMaxY
            End Get
            Set(ByVal value As Single)
                ' Same rules as MaxX: clamped to MinY before and after the before event, with
                ' handler exceptions swallowed.
                If value < msngMinY Then
                    value = msngMinY
                End If
                Dim objArgs As New CommonEventArgs.SingleChangeEventArgs(msngMaxY, value)

                Try
                    RaiseEvent BeforeMaxYChanged(Me, objArgs)
                Catch
                End Try

                If objArgs.Cancel Then
                    objArgs = Nothing
                    Exit Property
                Else
                    msngMaxY = objArgs.NewValue
                    If msngMaxY < msngMinY Then
                        msngMaxY = msngMinY
                    End If
                    objArgs = Nothing
                    Try
                        RaiseEvent AfterMaxYChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxY))
                    Catch
                    End Try
                End If
            End Set
        End Property

        Property MinX() As Single Implements IBoundingBox.MinX
            Get
                Return msngMinX
            End Get
            Set(ByVal value As Single)
                ' Mirror of MaxX: kept no larger than MaxX both before the event and after a
                ' handler changes NewValue.
                If value > msngMaxX Then
                    value = msngMaxX
                End If

                Dim objArgs As New CommonEventArgs.SingleChangeEventArgs(msngMinX, value)
                Try
                    RaiseEvent BeforeMinXChanged(Me, objArgs)
                Catch
                End Try
                ' Cancel leaves the stored value unchanged and raises no after event.
                If objArgs.Cancel Then
                    objArgs = Nothing
                    Exit Property
                Else
                    msngMinX = objArgs.NewValue
                    If msngMinX > msngMaxX Then
                        msngMinX = msngMaxX
                    End If
                    objArgs = Nothing
                    Try
                        RaiseEvent AfterMinXChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinX))
                    Catch
                    End Try
                End If
            End Set
        End Property

        Property MinY() As Single Implements IBoundingBox.MinY
            Get
                Return msngMinY
            End Get
            Set(ByVal value As Single)
                ' Same rules as MinX, clamped to MaxY.
                If value > msngMaxY Then
                    value = msngMaxY
                End If

                Dim objArgs As New CommonEventArgs.SingleChangeEventArgs(msngMinY, value)
                Try
                    RaiseEvent BeforeMinYChanged(Me, objArgs)
                Catch
                End Try
                If objArgs.Cancel Then
                    objArgs = Nothing
                    Exit Property
                Else
                    msngMinY = objArgs.NewValue
                    If msngMinY > msngMaxY Then
                        msngMinY = msngMaxY
                    End If
                    objArgs = Nothing
                    Try
                        RaiseEvent AfterMinYChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinY))
                    Catch
                    End Try
                End If
            End Set
        End Property

        Property MaxZ() As Single Implements IBoundingBox.MaxZ
            Get
                Return msngMaxZ
            End Get
            Set(ByVal value As Single)
                ' Same rules as MaxX, clamped to MinZ.
                If value < msngMinZ Then
                    value = msngMinZ
                End If

                Dim objArgs As New CommonEventArgs.SingleChangeEventArgs(msngMaxZ, value)

                Try
                    RaiseEvent BeforeMaxZChanged(Me, objArgs)
                Catch
                End Try

                If objArgs.Cancel Then
                    objArgs = Nothing
                    Exit Property
                Else
                    msngMaxZ = objArgs.NewValue
                    If msngMaxZ < msngMinZ Then
                        msngMaxZ = msngMinZ
                    End If
                    objArgs = Nothing
                    Try
                        RaiseEvent AfterMaxZChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxZ))
                    Catch
                    End Try
                End If
            End Set
        End Property

        Property MinZ() As Single Implements IBoundingBox.MinZ
            Get
                Return msngMinZ
            End Get
            Set(ByVal value As Single)
                ' Same rules as MinX, clamped to MaxZ.
                If value > msngMaxZ Then
                    value = msngMaxZ
                End If

                Dim objArgs As New CommonEventArgs.SingleChangeEventArgs(msngMinZ, value)
                Try
                    RaiseEvent BeforeMinZChanged(Me, objArgs)
                Catch
                End Try
                If objArgs.Cancel Then
                    objArgs = Nothing
                    Exit Property
                Else
                    msngMinZ = objArgs.NewValue
                    If msngMinZ > msngMaxZ Then
                        msngMinZ = msngMaxZ
                    End If
                    objArgs = Nothing
                    Try
                        RaiseEvent AfterMinZChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinZ))
                    Catch
                    End Try
                End If
            End Set
        End Property
#End Region
    End Class
#End Region
End Class
