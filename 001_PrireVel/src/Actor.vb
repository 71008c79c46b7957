' Actor adds health and maximum health to a physics object, and each value is guarded by a pair of
' events fired before and after the change. Each setter first raises the before event with the old
' and proposed values. Handlers can cancel the change there. Otherwise the value held in the event
' args is stored, and the after event reports the stored value. Exceptions thrown by handlers are
' caught and ignored.
Imports System.ComponentModel
Imports xSomatic
Imports CommonEventArgs

'<summary>Description of Actor.</summary>
<CLSCompliant(true)> _
Public Class Actor
	Inherits PhisicsObject
	
	#Region " Events "
		
	public event BeforeHealthChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)
	public event AfterHealthChange(ByVal sender As Object, ByVal e As SingleEventArgs)
		
	public event BeforeMaxHealthChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)
	public event AfterMaxHealthChange(ByVal sender As Object, ByVal e As SingleEventArgs)	
	
	#End Region
	
	#Region " Props "
	
	''' <summary>
	''' These fields are Protected Friend, so subclasses and assembly code that write to them
	''' directly skip both events.
	''' </summary>
	Protected Friend msngMaxHealth As Single
	Protected Friend msngHealth As Single
	
	Public Property Health As Single
		Get
			Return msngHealth
		End Get
		Set(ByVal value As Single)
			Dim objEvent As New SingleChangeEventArgs(msngHealth, value)
			
			Try
				RaiseEvent BeforeHealthChange(Me, objEvent)			
			Catch
			End Try
			
			' A canceled change leaves the field untouched and raises no after event.
			If objEvent.Cancel Then
				objEvent = Nothing
				Exit Property
			End If
			
			' The value stored is read back from the args' NewValue, not from value, so what gets
			' kept is whatever the args hold after the before handlers have run.
			msngHealth = objEvent.NewValue			
			objEvent = Nothing
						
			Try
				RaiseEvent AfterHealthChange(Me, New SingleEventArgs(msngHealth))
			Catch
			End Try
		End Set
	End Property
	
	Public Property MaxHealth  As Single
		Get
			Return msngMaxHealth
		End Get
		Set(ByVal value As Single)
			Dim objEvent As New SingleChangeEventArgs(msngMaxHealth, value)
			
			Try
				RaiseEvent BeforeMaxHealthChange(Me, objEvent)	
			Catch
			End Try
			
			If objEvent.Cancel Then
				objEvent = Nothing
				Exit Property
			End If
		
			' No range check is made here, so zero or negative maximums are stored unless a
			' handler cancels them.
			msngMaxHealth = objEvent.NewValue			
			objEvent = Nothing
			
			Try
				RaiseEvent AfterMaxHealthChange(Me, New SingleEventArgs(msngMaxHealth))
			Catch
			End Try
		End Set
	End Property
	
	#End Region
	
End Class
