Imports CommonEventArgs

''' <summary>
''' Holds a position and a bounding box. The limit setters keep each Min at or below its Max, but
''' the position is never checked against the box.
''' </summary>
Public Class Entry
  Implements IEntry
  ''' <summary>
  ''' These fields are Protected Friend, so this assembly and subclasses can write them directly,
  ''' with no events and no Min &lt;= Max clamping.
  ''' </summary>
  Protected Friend msngXPosition As Single
  Protected Friend msngYPosition As Single
  Protected Friend msngZPosition As Single
  Protected Friend msngMinY As Single
  Protected Friend msngMaxX As Single
  Protected Friend msngMaxY As Single
  Protected Friend msngMinX As Single
  Protected Friend msngMaxZ As Single
  Protected Friend msngMinZ As Single

  ''' <summary>
  ''' The six assignments always go through the property setters, so they always raise events and
  ''' clamp against the limits current at that moment. On each axis Max is written first when the
  ''' new Min lies above the current Max, so neither value is clamped by the old box. A Min given
  ''' above its Max is swapped with it first, since the setters would clamp the pair to one value.
  ''' RaiseEvents governs only the swaps below. All limits start at zero on a new Entry.
  ''' </summary>
  Public Sub SetMinMax(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single, Optional ByVal RaiseEvents As Boolean = True)
    Dim sngReturn As Single
    If MinX > MaxX Then sngReturn = MinX : MinX = MaxX : MaxX = sngReturn
    If MinY > MaxY Then sngReturn = MinY : MinY = MaxY : MaxY = sngReturn
    If MinZ > MaxZ Then sngReturn = MinZ : MinZ = MaxZ : MaxZ = sngReturn
    If MinX > msngMaxX Then Me.MaxX = MaxX
    Me.MinX = MinX
    Me.MaxX = MaxX
    If MinY > msngMaxY Then Me.MaxY = MaxY
    Me.MinY = MinY
    Me.MaxY = MaxY
    If MinZ > msngMaxZ Then Me.MaxZ = MaxZ
    Me.MinZ = MinZ
    Me.MaxZ = MaxZ

    ' Swap when Min ended above Max. For example, MinX 7 and MaxX 3 give sngReturn 3, then MaxX 7,
    ' then MinX 3. Max is written first because it takes its new value from msngMinX before that
    ' field is overwritten.
    If msngMinX > msngMaxX Then
      sngReturn = msngMaxX
      If RaiseEvents Then
        Me.MaxX = msngMinX
      Else
        msngMaxX = msngMinX
      End If
      If RaiseEvents Then
        Me.MinX = sngReturn
      Else
        msngMinX = sngReturn
      End If
    End If
    ' Same swap and order as X.
    If msngMinY > msngMaxY Then
      sngReturn = msngMaxY
      If RaiseEvents Then
        Me.MaxY = msngMinY
      Else
        msngMaxY = msngMinY
      End If
      If RaiseEvents Then
        Me.MinY = sngReturn
      Else
        msngMinY = sngReturn
      End If
    End If
    ' Same swap and order as X.
    If msngMinZ > msngMaxZ Then
      sngReturn = msngMaxZ
      If RaiseEvents Then
        Me.MaxZ = msngMinZ
      Else
        msngMaxZ = msngMinZ
      End If
      If RaiseEvents Then
        Me.MinZ = sngReturn
      Else
        msngMinZ = sngReturn
      End If
    End If
  End Sub

  ''' <summary>
  ''' True when the line from (X1, Y1, Z1) to (X2, Y2, Z2) crosses the entry's box, its limits
  ''' offset by its position. Used by the organizers' line queries.
  ''' </summary>
  Friend Shared Function LineCrosses(ByVal Entry As IEntry, ByVal X1 As Single, ByVal Y1 As Single, ByVal Z1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Z2 As Single) As Boolean
    Dim sngMin() As Single = {Entry.MinX + Entry.PositionX, Entry.MinY + Entry.PositionY, Entry.MinZ + Entry.PositionZ}
    Dim sngMax() As Single = {Entry.MaxX + Entry.PositionX, Entry.MaxY + Entry.PositionY, Entry.MaxZ + Entry.PositionZ}
    Dim sngStart() As Single = {X1, Y1, Z1}
    Dim sngDelta() As Single = {X2 - X1, Y2 - Y1, Z2 - Z1}
    ' The part of the line (0 at its start, 1 at its end) inside the box narrows axis by axis.
    Dim sngEnter As Single = 0, sngLeave As Single = 1
    For i As Integer = 0 To 2
      If sngDelta(i) = 0 Then
        If sngStart(i) < sngMin(i) Or sngStart(i) > sngMax(i) Then Return False
      Else
        Dim sngT1 As Single = (sngMin(i) - sngStart(i)) / sngDelta(i)
        Dim sngT2 As Single = (sngMax(i) - sngStart(i)) / sngDelta(i)
        sngEnter = Math.Max(sngEnter, Math.Min(sngT1, sngT2))
        sngLeave = Math.Min(sngLeave, Math.Max(sngT1, sngT2))
        If sngEnter > sngLeave Then Return False
      End If
    Next
    Return True
  End Function

  ''' <summary>
  ''' All limits stay at zero, and no events are raised.
  ''' </summary>
  Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
    MyBase.New
    msngXPosition = X
    msngYPosition = Y
    msngZPosition = Z
  End Sub

  ''' <summary>
  ''' The position is set before the limits. Events raised here reach no handler, since none can be
  ''' attached before the constructor returns.
  ''' </summary>
  Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
    Me.New(X, Y, Z)
    SetMinMax(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
  End Sub

  ''' <summary>
  ''' The position stays at zero.
  ''' </summary>
  Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
    MyBase.New
    SetMinMax(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
  End Sub

#Region "Implements IBoundingBox"
  Public Event AfterMaxXChanged As IBoundingBox.AfterMaxXChangedEventHandler Implements IBoundingBox.AfterMaxXChanged
  Public Event AfterMaxYChanged As IBoundingBox.AfterMaxYChangedEventHandler Implements IBoundingBox.AfterMaxYChanged
  Public Event AfterMaxZChanged As IBoundingBox.AfterMaxZChangedEventHandler Implements IBoundingBox.AfterMaxZChanged
  Public Event AfterMinXChanged As IBoundingBox.AfterMinXChangedEventHandler Implements IBoundingBox.AfterMinXChanged
  Public Event AfterMinYChanged As IBoundingBox.AfterMinYChangedEventHandler Implements IBoundingBox.AfterMinYChanged
  Public Event AfterMinZChanged As IBoundingBox.AfterMinZChangedEventHandler Implements IBoundingBox.AfterMinZChanged
  Public Event BeforeMaxXChanged As IBoundingBox.BeforeMaxXChangedEventHandler Implements IBoundingBox.BeforeMaxXChanged
  Public Event BeforeMaxYChanged As IBoundingBox.BeforeMaxYChangedEventHandler Implements IBoundingBox.BeforeMaxYChanged
  Public Event BeforeMaxZChanged As IBoundingBox.BeforeMaxZChangedEventHandler Implements IBoundingBox.BeforeMaxZChanged
  Public Event BeforeMinXChanged As IBoundingBox.BeforeMinXChangedEventHandler Implements IBoundingBox.BeforeMinXChanged
  Public Event BeforeMinYChanged As IBoundingBox.BeforeMinYChangedEventHandler Implements IBoundingBox.BeforeMinYChanged
  Public Event BeforeMinZChanged As IBoundingBox.BeforeMinZChangedEventHandler Implements IBoundingBox.BeforeMinZChanged

  ''' <summary>This is the "Maximum" X variable.</summary>
  ''' <value>This is the "Maximum" X variable.</value>
  ''' <returns>This is the "Maximum" X variable.</returns>
  Public Property MaxX As Single Implements IBoundingBox.MaxX
    Get
      Return msngMaxX
    End Get
    Set(value As Single)
      ' Equality is tested before clamping. A value below MinX that clamps to the current MaxX
      ' still raises both events, with old and new equal.
      If msngMaxX = value Then Exit Property
      ' A Max below MinX is pulled up to MinX. For example, MinX 2 and value 1 give 2.
      If value < msngMinX Then value = msngMinX
      Dim e As New SingleChangeEventArgs(msngMaxX, value)
      ' Handler exceptions are swallowed, so a failing handler neither stops the change nor
      ' reaches the caller. A Cancel set before the throw still counts.
      Try
        RaiseEvent BeforeMaxXChanged(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      ' The stored value is read from the args, not from value. It is clamped again so it cannot
      ' fall below MinX.
      msngMaxX = e.NewValue
      If msngMaxX < msngMinX Then msngMaxX = msngMinX

      e = Nothing
      Try
        ' After-handlers get only the stored value and cannot cancel or alter it.
        RaiseEvent AfterMaxXChanged(Me, New SingleEventArgs(msngMaxX))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>This is the "Maximum" Y variable.</summary>
  ''' <value>This is the "Maximum" Y variable.</value>
  ''' <returns>This is the "Maximum" Y variable.</returns>
  Public Property MaxY As Single Implements IBoundingBox.MaxY
    Get
      Return msngMaxY
    End Get
    Set(value As Single)
      ' Same rules as MaxX, against MinY.
      If msngMaxY = value Then Exit Property
      If value < msngMinY Then value = msngMinY
      Dim e As New SingleChangeEventArgs(msngMaxY, value)
      Try
        RaiseEvent BeforeMaxYChanged(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      ' Read from the args and clamped again, keeping MinY <= MaxY.
      msngMaxY = e.NewValue
      If msngMaxY < msngMinY Then msngMaxY = msngMinY

      e = Nothing
      Try
        RaiseEvent AfterMaxYChanged(Me, New SingleEventArgs(msngMaxY))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>This is the "Minimum" X variable.</summary>
  ''' <value>This is the "Minimum" X variable.</value>
  ''' <returns>This is the "Minimum" X variable.</returns>
  Public Property MinX As Single Implements IBoundingBox.MinX
    Get
      Return msngMinX
    End Get
    Set(value As Single)
      ' Equality is tested before clamping, as in MaxX.
      If msngMinX = value Then Exit Property
      ' A Min above MaxX is pulled down to MaxX. For example, MaxX 5 and value 8 give 5.
      If value > msngMaxX Then value = msngMaxX
      Dim e As New SingleChangeEventArgs(msngMinX, value)
      Try
        RaiseEvent BeforeMinXChanged(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      ' Read from the args and clamped again, keeping MinX <= MaxX.
      msngMinX = e.NewValue
      If msngMinX > msngMaxX Then msngMinX = msngMaxX

      e = Nothing
      Try
        RaiseEvent AfterMinXChanged(Me, New SingleEventArgs(msngMinX))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>This is the "Minimum" Y variable.</summary>
  ''' <value>This is the "Minimum" Y variable.</value>
  ''' <returns>This is the "Minimum" Y variable.</returns>
  Public Property MinY As Single Implements IBoundingBox.MinY
    Get
      Return msngMinY
    End Get
    Set(value As Single)
      ' Same rules as MinX, against MaxY.
      If msngMinY = value Then Exit Property
      If value > msngMaxY Then value = msngMaxY
      Dim e As New SingleChangeEventArgs(msngMinY, value)
      Try
        RaiseEvent BeforeMinYChanged(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      ' Read from the args and clamped again, keeping MinY <= MaxY.
      msngMinY = e.NewValue
      If msngMinY > msngMaxY Then msngMinY = msngMaxY

      e = Nothing
      Try
        RaiseEvent AfterMinYChanged(Me, New SingleEventArgs(msngMinY))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>This is the "Maximum" Z variable.</summary>
  ''' <value>This is the "Maximum" Z variable.</value>
  ''' <returns>This is the "Maximum" Z variable.</returns>
  Public Property MaxZ As Single Implements IBoundingBox.MaxZ
    Get
      Return msngMaxZ
    End Get
    Set(value As Single)
      ' Same rules as MaxX, against MinZ.
      If msngMaxZ = value Then Exit Property
      If value < msngMinZ Then value = msngMinZ
      Dim e As New SingleChangeEventArgs(msngMaxZ, value)
      Try
        RaiseEvent BeforeMaxZChanged(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      ' Read from the args and clamped again, keeping MinZ <= MaxZ.
      msngMaxZ = e.NewValue
      If msngMaxZ < msngMinZ Then msngMaxZ = msngMinZ

      e = Nothing
      Try
        RaiseEvent AfterMaxZChanged(Me, New SingleEventArgs(msngMaxZ))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>This is the "Minimum" Z variable.</summary>
  ''' <value>This is the "Minimum" Z variable.</value>
  ''' <returns>This is the "Minimum" Z variable.</returns>
  Public Property MinZ As Single Implements IBoundingBox.MinZ
    Get
      Return msngMinZ
    End Get
    Set(value As Single)
      ' Same rules as MinX, against MaxZ.
      If msngMinZ = value Then Exit Property
      If value > msngMaxZ Then value = msngMaxZ
      Dim e As New SingleChangeEventArgs(msngMinZ, value)
      Try
        RaiseEvent BeforeMinZChanged(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      ' Read from the args and clamped again, keeping MinZ <= MaxZ.
      msngMinZ = e.NewValue
      If msngMinZ > msngMaxZ Then msngMinZ = msngMaxZ

      e = Nothing
      Try
        RaiseEvent AfterMinZChanged(Me, New SingleEventArgs(msngMinZ))
      Catch
      End Try
    End Set
  End Property
#End Region

#Region "Implements IEntry"
  Public Event AfterPositionXChange As IEntry.AfterPositionXChangeEventHandler Implements IEntry.AfterPositionXChange
  Public Event AfterPositionYChange As IEntry.AfterPositionYChangeEventHandler Implements IEntry.AfterPositionYChange
  Public Event AfterPositionZChange As IEntry.AfterPositionZChangeEventHandler Implements IEntry.AfterPositionZChange
  Public Event BeforePositionXChange As IEntry.BeforePositionXChangeEventHandler Implements IEntry.BeforePositionXChange
  Public Event BeforePositionYChange As IEntry.BeforePositionYChangeEventHandler Implements IEntry.BeforePositionYChange
  Public Event BeforePositionZChange As IEntry.BeforePositionZChangeEventHandler Implements IEntry.BeforePositionZChange

  ''' <summary>
  ''' With RaiseEvents False, the fields are written directly, with no events and no cancel. With
  ''' True, each axis goes through its own setter, so a cancel on one axis leaves the others
  ''' applied.
  ''' </summary>
  Public Sub SetPosition(X As Single, Y As Single, Z As Single, Optional ByVal RaiseEvents As Boolean = True)
    If RaiseEvents Then
      PositionX = X
    Else
      msngXPosition = X
    End If
    If RaiseEvents Then
      PositionY = Y
    Else
      msngYPosition = Y
    End If
    If RaiseEvents Then
      PositionZ = Z
    Else
      msngZPosition = Z
    End If
  End Sub

  ''' <summary>This is the "X" position.</summary>
  ''' <value>This is the "X" position.</value>
  ''' <returns>This is the "X" position.</returns>
  Public Property PositionX As Single Implements IEntry.PositionX
    Get
      Return msngXPosition
    End Get
    Set(value As Single)
      ' Positions have no range check and are not kept inside the box. Handler exceptions are
      ' swallowed as in the limit setters.
      If msngXPosition = value Then Exit Property
      Dim e As New SingleChangeEventArgs(msngXPosition, value)
      Try
        RaiseEvent BeforePositionXChange(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      ' The stored value is read from the args, not from value.
      msngXPosition = e.NewValue

      e = Nothing
      Try
        RaiseEvent AfterPositionXChange(Me, New SingleEventArgs(msngXPosition))
      Catch
      End Try
    End Set
  End Property


  ''' <summary>This is the "Y" position.</summary>
  ''' <value>This is the "Y" position.</value>
  ''' <returns>This is the "Y" position.</returns>
  Public Property PositionY As Single Implements IEntry.PositionY
    Get
      Return msngYPosition
    End Get
    Set(value As Single)
      ' Same pattern as PositionX.
      If msngYPosition = value Then Exit Property
      Dim e As New SingleChangeEventArgs(msngYPosition, value)
      Try
        RaiseEvent BeforePositionYChange(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      msngYPosition = e.NewValue

      e = Nothing
      Try
        RaiseEvent AfterPositionYChange(Me, New SingleEventArgs(msngYPosition))
      Catch
      End Try
    End Set
  End Property


  ''' <summary>This is the "Z" position.</summary>
  ''' <value>This is the "Z" position.</value>
  ''' <returns>This is the "Z" position.</returns>
  Public Property PositionZ As Single Implements IEntry.PositionZ
    Get
      Return msngZPosition
    End Get
    Set(value As Single)
      ' Same pattern as PositionX.
      If msngZPosition = value Then Exit Property
      Dim e As New SingleChangeEventArgs(msngZPosition, value)
      Try
        RaiseEvent BeforePositionZChange(Me, e)
      Catch
      End Try
      If e.Cancel Then Exit Property

      msngZPosition = e.NewValue

      e = Nothing
      Try
        RaiseEvent AfterPositionZChange(Me, New SingleEventArgs(msngZPosition))
      Catch
      End Try
    End Set
  End Property
#End Region


End Class
