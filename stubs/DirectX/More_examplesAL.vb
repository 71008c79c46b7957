' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D): the device's creation parameters and
' ValidateDevice's result, as 008's BumpLens example reads them.
Namespace Microsoft.DirectX.Direct3D

    Public Partial Class Device
        ''' <summary>The adapter, device type, window and behaviour flags the device was created with.</summary>
        Public ReadOnly Property CreationParameters() As DeviceCreationParameters
            Get
                Dim p As DeviceCreationParameters
                p.AdapterOrdinal = mintAdapter
                p.DeviceType = mobjType
                p.FocusWindow = mobjTarget
                p.Behavior = New Behavior(mobjFlags)
                Return p
            End Get
        End Property
    End Class

    Public Partial Structure DeviceCreationParameters
        Public AdapterOrdinal As Integer
        Public DeviceType As DeviceType
        Public FocusWindow As System.Windows.Forms.Control
        Public Behavior As Behavior
    End Structure

    ''' <summary>The CreateFlags of a device, one property a flag.</summary>
    Public Partial Class Behavior
        Private mobjFlags As CreateFlags
        Public Sub New(ByVal Flags As CreateFlags)
            mobjFlags = Flags
        End Sub
        Public ReadOnly Property PureDevice() As Boolean
            Get
                Return (mobjFlags And CreateFlags.PureDevice) <> 0
            End Get
        End Property
        Public ReadOnly Property HardwareVertexProcessing() As Boolean
            Get
                Return (mobjFlags And CreateFlags.HardwareVertexProcessing) <> 0
            End Get
        End Property
        Public ReadOnly Property SoftwareVertexProcessing() As Boolean
            Get
                Return (mobjFlags And CreateFlags.SoftwareVertexProcessing) <> 0
            End Get
        End Property
    End Class

    Public Enum ResultCode
        Success = 0
        ''' <summary>D3DERR_NOTAVAILABLE: the states set can't be drawn in one pass.</summary>
        NotAvailable = &H8876086A
    End Enum

    ''' <summary>What ValidateDevice reports: the passes the current states need, and whether they can be drawn.</summary>
    Public Partial Structure ValidateDeviceParams
        Public Result As ResultCode
        Public NumberOfPasses As Integer
        ''' <summary>The device's ValidateDevice gives the number of passes; none means the states fail.</summary>
        Public Shared Widening Operator CType(ByVal NumberOfPasses As Integer) As ValidateDeviceParams
            Dim p As ValidateDeviceParams
            p.NumberOfPasses = NumberOfPasses
            p.Result = If(NumberOfPasses > 0, ResultCode.Success, ResultCode.NotAvailable)
            Return p
        End Operator
    End Structure

End Namespace
