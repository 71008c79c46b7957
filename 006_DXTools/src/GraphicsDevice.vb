Option Explicit On
Option Strict On 'Don't want to be losing any precision now do we?

Imports System.Drawing
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.ComponentModel
Imports DXTools.Graphics

''' <summary>
''' Holds one named Direct3D device with its present parameters, sprite, line and state flags.
''' Instances are registered in Graphics.mobjDevices under their name.
''' </summary>
Public Class GraphicsDevice
    Implements IDisposable

#Region "Device Status Flags"
    ''' <summary>
    ''' Begin flags track open scene, sprite and line batches. CaptureScreenshot refuses to run
    ''' while mblnBeginScene is set.
    ''' </summary>
    Protected Friend mblnBeginSprites As Boolean
    Protected Friend mblnBeginLines As Boolean
    Protected Friend mblnWindowedMode As Boolean
    Protected Friend mblnBeginScene As Boolean
    Protected Friend mblnBeginSceneRTS As Boolean

    Protected Friend mobjLine As Line
    Protected Friend mblnDeviceLost As Boolean
    Protected Friend mobjSprite As Sprite
    Protected Friend mblnHasBeenInit As Boolean
    Protected Friend mobjRenderTargetControl As Control
    Protected Friend mintClearFlags As ClearFlags
    Protected Friend msngZDepth As Single
    Protected Friend mintStencil As Integer
#End Region

#Region "Device Objects"
    Protected Friend WithEvents mobjDevice As Device
    Protected Friend mobjPresent As PresentParameters
#End Region

#Region "Properties"
    Public Property Presentparameters() As PresentParameters
        Get
            Presentparameters = mobjPresent
        End Get
        Set(ByVal Value As PresentParameters)
            mobjPresent = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mstrName
        End Get
        Set(ByVal Value As String)
            Dim colFonts As Dictionary(Of String, Font).ValueCollection.Enumerator, objFont As Font
            If Value Is Nothing Then Throw New ArgumentNullException("Value")
            ' Blank or whitespace-only names are rejected the same way as Nothing.
            If Value.Trim = String.Empty Then Throw New ArgumentNullException("Value")
            If Graphics.mobjDevices Is Nothing = False AndAlso Graphics.mobjDevices.ContainsKey(Value) AndAlso Graphics.mobjDevices(Value) IsNot Me Then Throw New ArgumentException("A device with this name already exists.", "Value")

            If Graphics.mobjDevices Is Nothing = False Then
                If mstrName Is Nothing = False Then
                    ' The old key is removed before the new one is added, so renaming to the
                    ' same name does not hit a duplicate key. A name already used by another
                    ' device is refused above, before anything is changed.
                    If Graphics.mobjDevices.ContainsKey(mstrName) = True Then Graphics.mobjDevices.Remove(mstrName)
                End If
            End If

            'Now check to see if any 3DFont objects point to this device
            Try
                ' Fonts are matched against the old name, so this must run before mstrName is
                ' reassigned.
                colFonts = Fonts.mobjFonts.Values.GetEnumerator()
                Do While colFonts.MoveNext
                    objFont = colFonts.Current
                    If objFont.mstrDeviceName = mstrName Then
                        objFont.mstrDeviceName = Value
                    End If
                Loop
            Finally
                ' The enumerator is disposed even if a font update throws.
                colFonts.Dispose()
            End Try

            'now the moment we should have all been waiting for, rename the device.
            mstrName = Value

            'and last but certainly not least time to add your device to the the
            'collection of devices
            If Graphics.mobjDevices Is Nothing = False Then
                Graphics.mobjDevices.Add(mstrName, Me)
            End If
        End Set
    End Property

    'This way if you specify a non full screen render target, you can
    'specify a minimum backbuffer size since DX9 doesn't let you
    'go below the FullscreenMode size minimum.
    Friend Sub MinimumSizeCheck(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Cancels the resize when the client area is smaller than the minimum in either
        ' dimension. Until SetMinimumBackBufferSize is called the minimum is 0x0, so this
        ' never cancels.
        With mobjRenderTargetControl.ClientSize
            If .Width < mobjMinimumBBSize.Width Then e.Cancel = True
            If .Height < mobjMinimumBBSize.Height Then e.Cancel = True
        End With
        If e.Cancel = False Then
            ' Only when the resize stands is the viewport stored under this fixed key resized
            ' to match the client area.
            With Viewports.mobjViewports("{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}")
                .Viewport.Width = mobjRenderTargetControl.ClientSize.Width
                .Viewport.Height = mobjRenderTargetControl.ClientSize.Height
            End With
        End If
    End Sub

    Public Property Device() As Device
        Get
            Device = mobjDevice
        End Get
        Set(ByVal Value As Device)
            mobjDevice = Value
        End Set
    End Property

    Friend mobjMinimumBBSize As Size

    Public Function GetMinimumBackBufferSize() As Size
        Return mobjMinimumBBSize
    End Function

    Public Function SetMinimumBackBufferSize(ByVal Value As Size) As Boolean
        ' Sizes under 1 in either dimension are refused, and the previous minimum is kept.
        If Value.Width < 1 Then Return False
        If Value.Height < 1 Then Return False

        mobjMinimumBBSize = Value
        Return True
    End Function
#End Region

#Region "Cleanup"
    Friend mstrName As String
    Private Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call releases anything; later calls just set the flag again.
        If Not disposed Then
            If disposing Then
                ' Add code here to release the unmanaged resource.
                mobjLine.Dispose()
                mobjLine = Nothing
                mobjSprite.Dispose()
                mobjSprite = Nothing
                mobjDevice.Dispose()
                mobjDevice = Nothing
                mobjPresent = Nothing
            End If
        End If

        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' The object is already cleaned up, so the finalizer is not needed.
        GC.SuppressFinalize(Me)
    End Sub

    Private disposed As Boolean = False

#End Region

#Region "Helpers"
    Private Sub mobjDevice_DeviceResizing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mobjDevice.DeviceResizing
        ' A client area of zero in either dimension, as when the window is minimised, cancels
        ' the resize. The device is then not reset to an empty back buffer.
        e.Cancel = (mobjRenderTargetControl.ClientSize.Width < 1 Or mobjRenderTargetControl.ClientSize.Height < 1)
    End Sub
#End Region

End Class
