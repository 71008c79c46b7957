''' <summary>
''' Implements IViewport with setters that, except for Scene, run a cancelable two-event protocol. A
''' Before event receives a change-args object holding the old and proposed values, and a handler
''' may set Cancel to leave the field untouched. Otherwise the field is assigned from the args'
''' NewValue rather than from the setter's argument, and an After event reports the value actually
''' stored. Exceptions thrown by handlers of either event are discarded, so a failing handler
''' neither blocks nor aborts the assignment. Width and Height are raised to at least 1 before the
''' Before event sees them, while Left, Top, MinZ and MaxZ are passed on unchecked.
''' </summary>
Public Class Viewport
    Implements IViewport
#Region "Events"
    Public Event AfterMinZChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Public Event BeforeMinZChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Public Event AfterMaxZChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Public Event BeforeMaxZChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Public Event AfterLeftChange(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerEventArgs)
    Public Event BeforeLeftChange(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerChangeEventArgs)
    Public Event AfterTopChange(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerEventArgs)
    Public Event BeforeTopChange(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerChangeEventArgs)
    Public Event AfterWidthChange(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerEventArgs)
    Public Event BeforeWidthChange(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerChangeEventArgs)
    Public Event AfterHeightChange(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerEventArgs)
    Public Event BeforeHeightChange(ByVal sender As Object, ByVal e As CommonEventArgs.IntegerChangeEventArgs)
    Public Event AfterCameraChange(ByVal sender As Object, ByVal e As CameraEventArgs)
    Public Event BeforeCameraChange(ByVal sender As Object, ByVal e As CameraChangeEventArgs)
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Position and size start at 0, and Width and Height stay 0 until first set, because the lower
    ''' bound of 1 is applied only in their setters.
    ''' </summary>
    Protected Friend mintLeft As Integer
    Protected Friend mintTop As Integer
    Protected Friend mintWidth As Integer
    Protected Friend mintHeight As Integer
    ''' <summary>
    ''' The depth range defaults to 0 through 1.
    ''' </summary>
    Protected Friend msngMinZ As Single = 0
    Protected Friend msngMaxZ As Single = 1
    ''' <summary>
    ''' Protected Friend lets subclasses and code in the same assembly assign these fields directly,
    ''' which bypasses the Before/After events and the clamps.
    ''' </summary>
    Protected Friend mobjCamera As Camera
    Protected Friend mobjScene As Scene
#End Region

#Region "Constructors"
#End Region

#Region "Destructors"
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The scene this viewport shows, stored as given.
    ''' </summary>
    Public Property Scene() As Scene Implements IViewport.Scene
        Get
            Return mobjScene
        End Get
        Set(ByVal Value As Scene)
            ' Unlike every other setter in this class, this one raises no events and cannot be
            ' cancelled.
            mobjScene = Value
        End Set
    End Property

    Public Property Camera() As Camera Implements IViewport.Camera
        Get
            Return mobjCamera
        End Get
        Set(ByVal Value As Camera)
            ' Pairs the current camera with the proposed one, so BeforeCameraChange handlers can
            ' compare them and set Cancel.
            Dim objArgs As New CameraChangeEventArgs(mobjCamera, Value)

            ' An exception from a handler is swallowed, and any Cancel it set before throwing
            ' still takes effect; delegates after it in the invocation list are not called,
            ' because the multicast invocation stops at the exception.
            Try
                RaiseEvent BeforeCameraChange(Me, objArgs)
            Catch
            End Try
            ' A cancelled change leaves the field as it was and raises no After event.
            If objArgs.Cancel Then
                objArgs = Nothing
                Exit Property
            End If
            ' Reading NewValue instead of Value means the stored camera is whatever the args hold
            ' after the Before handlers have run.
            mobjCamera = objArgs.NewValue
            objArgs = Nothing
            Try
                ' After handlers receive the camera now stored, and their exceptions are also
                ' discarded, so they cannot undo the change.
                RaiseEvent AfterCameraChange(Me, New CameraEventArgs(mobjCamera))
            Catch
            End Try
        End Set
    End Property

    Public Property Height() As Integer Implements IViewport.Height
        Get
            Return mintHeight
        End Get
        Set(ByVal Value As Integer)
            ' The clamp runs before the event, so Before handlers already see the adjusted value;
            ' for example, setting 0 or -5 proposes 1.
            If Value < 1 Then
                Value = 1
            End If

            ' Nothing checks for an unchanged value, so assigning the current height again still
            ' raises both events with equal old and new values.
            Dim objArgs As New CommonEventArgs.IntegerChangeEventArgs(mintHeight, Value)

            Try
                RaiseEvent BeforeHeightChange(Me, objArgs)
            Catch
            End Try
            If objArgs.Cancel Then
                objArgs = Nothing
                Exit Property
            End If
            mintHeight = objArgs.NewValue
            objArgs = Nothing
            Try
                RaiseEvent AfterHeightChange(Me, New CommonEventArgs.IntegerEventArgs(mintHeight))
            Catch
            End Try
        End Set
    End Property

    Public Property Left() As Integer Implements IViewport.Left
        Get
            Return mintLeft
        End Get
        Set(ByVal Value As Integer)
            ' No range check is done here, so negative offsets go straight to the event and then
            ' to the field.
            Dim objArgs As New CommonEventArgs.IntegerChangeEventArgs(mintLeft, Value)

            Try
                RaiseEvent BeforeLeftChange(Me, objArgs)
            Catch
            End Try
            If objArgs.Cancel Then
                objArgs = Nothing
                Exit Property
            End If
            mintLeft = objArgs.NewValue
            objArgs = Nothing
            Try
                RaiseEvent AfterLeftChange(Me, New CommonEventArgs.IntegerEventArgs(mintLeft))
            Catch
            End Try
        End Set
    End Property

    Public Property MaxZ() As Single Implements IViewport.MaxZ
        Get
            Return msngMaxZ
        End Get
        Set(ByVal Value As Single)
            ' This value is not compared with MinZ, and the MinZ setter does not compare against
            ' MaxZ either, so the two can be stored in either order.
            Dim objArgs As New CommonEventArgs.SingleChangeEventArgs(msngMaxZ, Value)

            Try
                RaiseEvent BeforeMaxZChange(Me, objArgs)
            Catch
            End Try
            If objArgs.Cancel Then
                objArgs = Nothing
                Exit Property
            End If
            msngMaxZ = objArgs.NewValue
            objArgs = Nothing
            Try
                RaiseEvent AfterMaxZChange(Me, New CommonEventArgs.SingleEventArgs(msngMaxZ))
            Catch
            End Try
        End Set
    End Property

    Public Property MinZ() As Single Implements IViewport.MinZ
        Get
            Return msngMinZ
        End Get
        Set(ByVal Value As Single)
            Dim objArgs As New CommonEventArgs.SingleChangeEventArgs(msngMinZ, Value)

            Try
                RaiseEvent BeforeMinZChange(Me, objArgs)
            Catch
            End Try
            If objArgs.Cancel Then
                objArgs = Nothing
                Exit Property
            End If
            msngMinZ = objArgs.NewValue
            objArgs = Nothing
            Try
                RaiseEvent AfterMinZChange(Me, New CommonEventArgs.SingleEventArgs(msngMinZ))
            Catch
            End Try
        End Set
    End Property

    Public Property Top() As Integer Implements IViewport.Top
        Get
            Return mintTop
        End Get
        Set(ByVal Value As Integer)
            ' Follows the same unclamped protocol as Left.
            Dim objArgs As New CommonEventArgs.IntegerChangeEventArgs(mintTop, Value)

            Try
                RaiseEvent BeforeTopChange(Me, objArgs)
            Catch
            End Try
            If objArgs.Cancel Then
                objArgs = Nothing
                Exit Property
            End If
            mintTop = objArgs.NewValue
            objArgs = Nothing
            Try
                RaiseEvent AfterTopChange(Me, New CommonEventArgs.IntegerEventArgs(mintTop))
            Catch
            End Try
        End Set
    End Property

    Public Property Width() As Integer Implements IViewport.Width
        Get
            Return mintWidth
        End Get
        Set(ByVal Value As Integer)
            ' Uses the same lower bound as Height; for example, Width = 0 raises BeforeWidthChange
            ' with NewValue 1 and, unless cancelled, stores 1.
            If Value < 1 Then
                Value = 1
            End If

            Dim objArgs As New CommonEventArgs.IntegerChangeEventArgs(mintWidth, Value)

            Try
                RaiseEvent BeforeWidthChange(Me, objArgs)
            Catch
            End Try
            If objArgs.Cancel Then
                objArgs = Nothing
                Exit Property
            End If
            mintWidth = objArgs.NewValue
            objArgs = Nothing
            Try
                RaiseEvent AfterWidthChange(Me, New CommonEventArgs.IntegerEventArgs(mintWidth))
            Catch
            End Try
        End Set
    End Property
#End Region

#Region "Methods"
#End Region
End Class
