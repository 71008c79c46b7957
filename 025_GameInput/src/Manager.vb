' Keeps a name-keyed set of BaseInput devices with a shared window control and a value range. It
' also offers static lookups over the DirectInput device list by product name. Devices are reached
' through the default indexer, acquired all at once or by name, and disposed together with the
' manager. Changing Control passes through a cancellable BeforeControlChange event before
' ControlChanged fires.
Option Explicit On
Option Strict On

Imports Microsoft.DirectX.DirectInput
Imports System.Collections.Specialized
Imports System.Collections.Generic

#Region "Manager Class"
Public Class Manager
    Implements IDisposable

    ''' <summary>
    ''' Keys use the default case-sensitive comparer. After Dispose this is Nothing, so Aquire and
    ''' the indexer then fail with NullReferenceException.
    ''' </summary>
    Protected Friend mobjDevices As New Dictionary(Of String, BaseInput)

    Protected Friend mobjControl As System.Windows.Forms.Control
    Property Control() As System.Windows.Forms.Control
        Get
            Return mobjControl
        End Get
        Set(ByVal value As System.Windows.Forms.Control)
            ' Assigning the same control returns early and fires neither event. A
            ' BeforeControlChange handler cancels by setting its ByRef Cancel to True. Handler
            ' exceptions are swallowed, and the old control is saved so ControlChanged receives
            ' both values.
            If value Is mobjControl Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeControlChange(Cancel, mobjControl, value)
            Catch
            End Try
            If Cancel Then Exit Property
            Dim Old As System.Windows.Forms.Control = mobjControl
            mobjControl = value
            Try
                RaiseEvent ControlChanged(Old, mobjControl)
            Catch
            End Try
        End Set
    End Property

    Event BeforeControlChange(ByRef Cancel As Boolean, ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control)
    Event ControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control)

    ''' <summary>
    ''' The range defaults to -1000 through 1000, and the setters store any value as given.
    ''' </summary>
    Protected Friend msngMinRange As Single = -1000.0!
    Property MaxRange() As Single
        Get
            Return msngMaxRange
        End Get
        Set(ByVal value As Single)
            msngMaxRange = value
        End Set
    End Property

    Protected Friend msngMaxRange As Single = 1000.0!
    Property MinRange() As Single
        Get
            Return msngMinRange
        End Get
        Set(ByVal value As Single)
            msngMinRange = value
        End Set
    End Property

#Region "IsDeviceAvailible"

    Shared Function IsDeviceAvailible(ByVal Name As String) As Boolean
        Return IsDeviceAvailible(Name, False)
    End Function

    ''' <summary>
    ''' Walks DirectInput's own Manager.Devices, fully qualified because this class shares the name.
    ''' The one-argument overload compares product names case-sensitively.
    ''' </summary>
    Shared Function IsDeviceAvailible(ByVal Name As String, ByVal ignoreCase As Boolean) As Boolean
        Dim di As DeviceInstance
        For Each ob As Object In Microsoft.DirectX.DirectInput.Manager.Devices
            di = CType(ob, DeviceInstance)
            If String.Compare(di.ProductName, Name, ignoreCase) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region
#Region "GetDeviceInfo"

    ''' <summary>
    ''' Unlike IsDeviceAvailible, this overload ignores case by default. The first product-name
    ''' match supplies the GUID, and ReturnValue is left untouched when nothing matches.
    ''' </summary>
    Shared Function GetDeviceGuid(ByVal Name As String, ByRef ReturnValue As Guid) As Boolean
        Return GetDeviceGuid(Name, True, ReturnValue)
    End Function

    Shared Function GetDeviceGuid(ByVal Name As String, ByVal ignoreCase As Boolean, ByRef ReturnValue As Guid) As Boolean
        Dim di As DeviceInstance
        For Each ob As Object In Microsoft.DirectX.DirectInput.Manager.Devices
            di = CType(ob, DeviceInstance)
            If String.Compare(di.ProductName, Name, ignoreCase) = 0 Then
                ReturnValue = di.InstanceGuid
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Duplicate product names are kept, one entry per enumerated device.
    ''' </summary>
    Shared Function GetListOfAvailibleDevices() As StringCollection
        Dim toReturn As New StringCollection
        Dim di As DeviceInstance
        For Each ob As Object In Microsoft.DirectX.DirectInput.Manager.Devices
            di = CType(ob, DeviceInstance)
            toReturn.Add(di.ProductName)
        Next
        Return toReturn
    End Function

#End Region

    ''' <summary>
    ''' Acquires each registered device in turn. An exception stops the rest and propagates;
    ''' otherwise the result is True, even with no devices.
    ''' </summary>
    Function Aquire() As Boolean
        Dim i As BaseInput
        For Each i In mobjDevices.Values
            i.Device.Acquire()
        Next
        Return True
    End Function

    ''' <summary>
    ''' An unknown name falls off the end and yields the default False.
    ''' </summary>
    Function Aquire(ByVal Name As String) As Boolean
        If mobjDevices.ContainsKey(Name) Then
            mobjDevices(Name).Device.Acquire()
            Return True
        End If
    End Function

    ''' <summary>
    ''' An unknown name throws KeyNotFoundException.
    ''' </summary>
    Default ReadOnly Property Devices(ByVal Name As String) As BaseInput
        Get
            Return mobjDevices(Name)
        End Get
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes every device before clearing the dictionary; setting Dev to Nothing only clears
        ' the loop variable.
        If Not Me.disposedValue Then
            If disposing Then
                Dim Dev As BaseInput
                For Each Dev In mobjDevices.Values
                    Dev.Dispose()
                    Dev = Nothing
                Next
                mobjDevices.Clear()
                mobjDevices = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Sets the field directly, so no control-change events fire during construction.
    ''' </summary>
    Sub New(ByVal Control As System.Windows.Forms.Control)
        Me.New()
        mobjControl = Control
    End Sub

    Private Sub Manager_ControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control) Handles Me.ControlChanged

    End Sub

End Class
#End Region
