''' <summary>
''' Attaches owner-draw handlers to a list box and detaches them on Dispose.
''' </summary>
Public Class LayersListBoxRenderer
	Implements IDisposable
	Private mobjLB As ListBox
	Private disposed As Boolean = False
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		' Use SupressFinalize in case a subclass
		' of this type implements a finalizer.
		GC.SuppressFinalize(Me)
	End Sub
	' Dispose(ByVal disposing As Boolean) executes in two distinct scenarios.
	' If disposing equals true, the method has been called directly
	' or indirectly by a user's code. Managed and unmanaged resources
	' can be disposed.
	' If disposing equals false, the method has been called by the 
	' runtime from inside the finalizer and you should not reference 
	' other objects. Only unmanaged resources can be disposed.
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Check to see if Dispose has already been called.
		If Not Me.disposed Then
			' If disposing equals true, dispose all managed 
			' and unmanaged resources.
			If disposing Then
				' The handlers must be removed before mobjLB is cleared, because RemoveHandler
				' on Nothing would throw.
				RemoveHandler mobjLB.DrawItem, AddressOf LayersListBox_DrawItem
				RemoveHandler mobjLB.MeasureItem, AddressOf LayersListBox_MeasureItem
				mobjLB = Nothing
			End If

			' Release unmanaged resources.
		End If
		' Set on both paths, so later calls do nothing.
		Me.disposed = True
	End Sub
#Region "Event Handlers"
	Private Sub LayersListBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

	End Sub
	Private Sub LayersListBox_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs)

	End Sub
#End Region
	''' <summary>
	''' LB must not be Nothing, or AddHandler throws.
	''' </summary>
	Public Sub New(ByVal LB As ListBox)
		mobjLB = LB
		AddHandler mobjLB.DrawItem, AddressOf LayersListBox_DrawItem
		AddHandler mobjLB.MeasureItem, AddressOf LayersListBox_MeasureItem
	End Sub
End Class
