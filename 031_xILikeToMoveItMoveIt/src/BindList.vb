Public Class BindList(Of TTime)
    Implements IDisposable

#Region "Member Variables"
    Private mobjItems As New List(Of ValueBinder(Of TTime))
    Private mblnReset As Boolean = True
    Private mblnCallDispose As Boolean = True
#End Region

#Region "Properties"
    Public Property CallDispose As Boolean
        Get
            Return mblnCallDispose
        End Get
        Set(ByVal value As Boolean)
            mblnCallDispose = value
        End Set
    End Property
#End Region

#Region "Methods"
    <DebuggerStepThrough()> _
    Public Sub Add(ByVal Obj As Object, _
                   ByVal MemberName As String, _
                   ByVal Track As ITrack(Of TTime), _
                   ByVal CallBack As ValueBinder(Of TTime).GetTrackValueCallback)
        ' Every binder gets GetState, so each binder reads this list's reset flag on each update.
        Dim objValBin As New ValueBinder(Of TTime)(Obj, MemberName, Track, CallBack, AddressOf GetState)

        mobjItems.Add(objValBin)
    End Sub
    ''' <param name="DoReset">Needed only when using multiple tracks 
    ''' that control the same value!
    ''' If a track was reset, then reset the entire bindlist 
    ''' so that it won't overwrite other tracks in the list.</param>
    Public Sub Update(ByVal TheTime As TTime, Optional ByVal DoReset As Boolean = False)
        Dim objItem As ValueBinder(Of TTime)

        ' The flag is set before the loop so that every binder in this pass sees a True list
        ' state.
        If DoReset Then mblnReset = True
        For Each objItem In mobjItems
            ' Every binder rereads its track on each pass, with or without DoReset.
            If DoReset Then objItem.Reset()
            objItem.Update(TheTime)
        Next
    End Sub
    <DebuggerStepThrough()> _
    Friend Function GetState() As Boolean
        Return mblnReset
    End Function
    Public Sub Reset()
        Dim objItem As ValueBinder(Of TTime)

        mblnReset = True
        For Each objItem In mobjItems
            objItem.Reset()
        Next
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' When CallDispose is False, binders are removed from the list but not disposed.
                If mblnCallDispose Then
                    Dim i As Integer

                    For i = 0 To mobjItems.Count - 1
                        If TypeOf (mobjItems(i)) Is IDisposable Then CType(mobjItems(i), IDisposable).Dispose()
                    Next
                End If
                ' After disposal mobjItems is Nothing, so Add, Update and Reset must not be called
                ' afterwards.
                mobjItems.Clear()
                mobjItems = Nothing
            End If
        End If
        ' Setting this flag outside the disposing check makes any later Dispose call do nothing.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this Sub. Put cleanup code in 
    '   Dispose(ByVal disposing As Boolean) above
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
