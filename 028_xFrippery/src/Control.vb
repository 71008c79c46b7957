' Models a tree of rectangular controls with floating-point bounds, text, font and colour, where
' every property change runs through a cancellable Before event and a notifying After event. Each
' setter builds a change argument holding the old and proposed values and raises the Before event.
' It stores the argument's NewValue unless a handler set Cancel, then raises the After event. A
' child subscribes to its parent's Bounds, Width and Height events, so a parent resize shifts or
' stretches the child according to its Anchor. Positions are kept relative to the parent, and
' screen coordinates are found by summing offsets up the parent chain. Dispose and Clone walk the
' children recursively.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports xFrippery, CommonEventArgs


''' <summary>
''' Class implementing IDisposable and ICloneable; a control owns its Font, and its children too
''' unless CallDisposeOnChildren is False.
''' </summary>
Public Class Control
    Implements IDisposable, ICloneable


#Region " Declarations "

    ''' <summary>
    ''' Each Before event receives the current and proposed value; a handler can set Cancel to stop
    ''' the change or replace NewValue, because the setter stores NewValue rather than its own
    ''' argument. The matching After event then carries the value actually stored.
    ''' </summary>
    Public Event BeforeVisibleChange(ByVal sender As Object, ByVal e As BooleanChangeEventArgs)
    Public Event AfterVisibleChange(ByVal sender As Object, ByVal e As BooleanEventArgs)

    Public Event BeforeParentChange(ByVal sender As Object, ByVal e As ControlChangeEventArgs)
    Public Event AfterParentChange(ByVal sender As Object, ByVal e As ControlEventArgs)

    Public Event BeforeChildrenChange(ByVal sender As Object, ByVal e As ValueChangedEventArgs(Of ControlCollection))
    Public Event AfterChildrenChange(ByVal sender As Object, ByVal e As ValueEventArgs(Of ControlCollection))

    ''' <summary>
    ''' The ID events are raised by the Name property, not by a property called ID.
    ''' </summary>
    Public Event BeforeIDChange(ByVal sender As Object, ByVal e As StringChangeEventArgs)
    Public Event AfterIDChange(ByVal sender As Object, ByVal e As StringEventArgs)

    Public Event BeforeMaterialChange(ByVal sender As Object, ByVal e As StringChangeEventArgs)
    Public Event AfterMaterialChange(ByVal sender As Object, ByVal e As StringEventArgs)

    Public Event BeforeBoundsChange(ByVal sender As Object, ByVal e As RectangleFChangeEventArgs)
    Public Event AfterBoundsChange(ByVal sender As Object, ByVal e As RectangleFEventArgs)
    Public Event BeforeSizeChange(ByVal sender As Object, ByVal e As SizeFChangeEventArgs)
    Public Event AfterSizeChange(ByVal sender As Object, ByVal e As SizeFEventArgs)
    Public Event BeforeLeftChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)
    Public Event AfterLeftChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeTopChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)
    Public Event AfterTopChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeWidthChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)
    Public Event AfterWidthChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeHeightChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)
    Public Event AfterHeightChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeAnchorChange(ByVal sender As Object, ByVal e As AnchorChangeEventArgs)
    Public Event AfterAnchorChange(ByVal sender As Object, ByVal e As AnchorEventArgs)

    Public Event BeforeTextChange(ByVal sender As Object, ByVal e As StringChangeEventArgs)
    Public Event AfterTextChange(ByVal sender As Object, ByVal e As StringEventArgs)
    Public Event BeforeFontChange(ByVal sender As Object, ByVal e As FontChangeEventArgs)
    Public Event AfterFontChange(ByVal sender As Object, ByVal e As FontEventArgs)
    Public Event BeforeTextAlignmentChange(ByVal sender As Object, ByVal e As ContentAlignmentChangeEventArgs)
    Public Event AfterTextAlignmentChange(ByVal sender As Object, ByVal e As ContentAlignmentEventArgs)
    Public Event BeforeTextColorChange(ByVal sender As Object, ByVal e As ColorChangeEventArgs)
    Public Event AfterTextColorChange(ByVal sender As Object, ByVal e As ColorEventArgs)

    ''' <summary>
    ''' Defaults to True; nothing in this class reads it when drawing or hit-testing.
    ''' </summary>
    Protected Friend mblnVisible As Boolean = True

    ''' <summary>
    ''' Declared WithEvents so that assigning a parent, through the property or directly as Clone
    ''' does, hooks the anchor handlers below to that parent's size events.
    ''' </summary>
    Protected Friend WithEvents mobjParent As Control = Nothing
    ' The parent's size as its last Before event found it.
    Private mobjParentSize As SizeF
    ''' <summary>
    ''' The collection is built with this control as its owner, so every new control starts with an
    ''' empty child list.
    ''' </summary>
    Protected Friend mobjChildren As ControlCollection = New ControlCollection(Me)

    Protected Friend mstrName As String = String.Empty
    Protected Friend mstrMaterial As String = String.Empty
    ''' <summary>
    ''' X and Y are offsets from the parent's origin, not screen positions; PointToScreen adds the
    ''' parents' offsets.
    ''' </summary>
    Protected Friend mobjBounds As RectangleF
    ''' <summary>
    ''' With Top and Left, the default, ApplyAnchor leaves the control unchanged when its parent
    ''' resizes.
    ''' </summary>
    Protected Friend mintAnchor As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left
    Protected Friend mstrText As String = String.Empty
    Protected Friend mobjFont As Font = Nothing
    Protected Friend mintTextAlignment As ContentAlignment = ContentAlignment.MiddleCenter
    Protected Friend mobjTextColor As Color = Color.Black

    ''' <summary>
    ''' When False, Dispose still clears the children from the collection but leaves them undisposed
    ''' for another owner.
    ''' </summary>
    Protected Friend mblnCallDisposeOnChildren As Boolean = True

#End Region


#Region " Methods "

    ''' <summary>
    ''' With RaiseEvents True this goes through the Left property, so handlers can cancel or alter
    ''' the value. With False the field is written directly, so no events fire and handlers cannot
    ''' veto it.
    ''' </summary>
    Public Sub SetLeft(ByVal Value As Single, ByVal RaiseEvents As Boolean)

        If RaiseEvents = True Then
            Me.Left = Value
        Else
            mobjBounds.X = Value
        End If

    End Sub

    ''' <summary>
    ''' Same choice as SetLeft: the Top property with events, or a silent write to the Y field.
    ''' </summary>
    Public Sub SetTop(ByVal Value As Single, ByVal RaiseEvents As Boolean)

        If RaiseEvents = True Then
            Me.Top = Value
        Else
            mobjBounds.Y = Value
        End If

    End Sub

    ''' <summary>
    ''' A silent write does not raise the Width events, so this control's children do not re-anchor
    ''' to the new width.
    ''' </summary>
    Public Sub SetWidth(ByVal Value As Single, ByVal RaiseEvents As Boolean)

        If RaiseEvents = True Then
            Me.Width = Value
        Else
            mobjBounds.Width = Value
        End If

    End Sub

    ''' <summary>
    ''' A silent write does not raise the Height events, so this control's children do not re-anchor
    ''' to the new height.
    ''' </summary>
    Public Sub SetHeight(ByVal Value As Single, ByVal RaiseEvents As Boolean)

        If RaiseEvents = True Then
            Me.Height = Value
        Else
            mobjBounds.Height = Value
        End If

    End Sub

    ''' <summary>
    ''' With RaiseEvents True the Bounds events fire once for the whole rectangle, not once for each
    ''' of Left, Top, Width and Height.
    ''' </summary>
    Public Sub SetBounds(ByVal Value As RectangleF, ByVal RaiseEvents As Boolean)

        If RaiseEvents = True Then
            Me.Bounds = Value
        Else
            mobjBounds = Value
        End If

    End Sub

    ''' <summary>
    ''' Even with RaiseEvents True this raises only the Size events, which children do not handle,
    ''' so children keep their positions and sizes.
    ''' </summary>
    Public Sub SetSize(ByVal Value As SizeF, ByVal RaiseEvents As Boolean)

        If RaiseEvents = True Then
            Me.Size = Value
        Else
            mobjBounds.Size = Value
        End If

    End Sub

#End Region


#Region " Properties "

    Public Property CallDisposeOnChildren() As Boolean
        Get
            Return mblnCallDisposeOnChildren
        End Get
        Set(ByVal Value As Boolean)
            mblnCallDisposeOnChildren = Value
        End Set
    End Property

    Public Property TextColor() As Color

        Get
            Return mobjTextColor
        End Get

        Set(ByVal Value As Color)

            ' Same pattern as every setter here: old and new value packed into a cancellable
            ' argument.
            Dim objEventArgs As ColorChangeEventArgs = New ColorChangeEventArgs(mobjTextColor, Value)

            ' An exception from a handler is swallowed. Any later handlers on the same event are
            ' skipped, and the change still goes ahead unless Cancel was already set.
            Try
                RaiseEvent BeforeTextColorChange(Me, objEventArgs)
            Catch ex As Exception
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            ' NewValue, not Value, because a Before handler may have substituted a different
            ' colour.
            mobjTextColor = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterTextColorChange(Me, New ColorEventArgs(mobjTextColor))
            Catch ex As Exception
            End Try

        End Set

    End Property

    Public Property TextAlignment() As ContentAlignment

        Get
            Return mintTextAlignment
        End Get

        Set(ByVal Value As ContentAlignment)

            Dim objEventArgs As ContentAlignmentChangeEventArgs = New ContentAlignmentChangeEventArgs(mintTextAlignment, Value)

            Try
                RaiseEvent BeforeTextAlignmentChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mintTextAlignment = objEventArgs.NewValue

            objEventArgs = Nothing

            Try
                RaiseEvent AfterTextAlignmentChange(Me, New ContentAlignmentEventArgs(mintTextAlignment))
            Catch
            End Try

        End Set

    End Property

    ''' <summary>
    ''' The control takes ownership of the assigned Font and disposes it in Dispose. Replacing the
    ''' font does not dispose the previous one.
    ''' </summary>
    Public Property Font() As Font

        Get
            Return mobjFont
        End Get

        Set(ByVal Value As Font)

            Dim objEventArgs As FontChangeEventArgs = New FontChangeEventArgs(mobjFont, Value)

            Try
                RaiseEvent BeforeFontChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mobjFont = objEventArgs.NewValue

            objEventArgs = Nothing

            Try
                RaiseEvent AfterFontChange(Me, New FontEventArgs(mobjFont))
            Catch
            End Try

        End Set

    End Property

    Public Property Text() As String

        Get
            Return mstrText
        End Get

        Set(ByVal Value As String)

            Dim objEventArgs As StringChangeEventArgs = New StringChangeEventArgs(mstrText, Value)

            Try
                RaiseEvent BeforeTextChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mstrText = objEventArgs.NewValue

            objEventArgs = Nothing

            Try
                RaiseEvent AfterTextChange(Me, New StringEventArgs(mstrText))
            Catch
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Takes X and Y in screen coordinates and returns the deepest control whose rectangle contains
    ''' the point, or Nothing. Children are tried from the last index down to the first, so a later
    ''' child wins where siblings overlap. Edges count as inside: a control at screen (10,10) sized
    ''' 20x20 matches (30,30) but not (31,30). Visible is not consulted, and a child is tested even
    ''' where it lies outside this control's rectangle.
    ''' </summary>
    Public Function GetControlFromPoint(ByVal X As Single, ByVal Y As Single) As Control

        ' Converts this control's own corners to screen space once, so each comparison below is a
        ' plain coordinate test.
        Dim objTopLeft As PointF = Me.PointToScreen(New PointF(0, 0))
        Dim objBottomRight As PointF = Me.PointToScreen(New PointF(mobjBounds.Width, mobjBounds.Height))
        Dim intI As Integer
        Dim objControl As Control

        ' Recursion returns on the first hit, so a hit in a child takes precedence over this
        ' control itself.
        For intI = mobjChildren.Count - 1 To 0 Step -1
            objControl = mobjChildren.Item(intI).GetControlFromPoint(X, Y)
            If Not objControl Is Nothing Then Return objControl
        Next

        If X >= objTopLeft.X AndAlso _
           Y >= objTopLeft.Y AndAlso _
           X <= objBottomRight.X AndAlso _
           Y <= objBottomRight.Y Then
            Return Me

        Else
            Return Nothing

        End If

    End Function

    Public Property Anchor() As AnchorStyles

        Get
            Return mintAnchor
        End Get

        Set(ByVal Value As AnchorStyles)

            Dim objEventArgs As AnchorChangeEventArgs = New AnchorChangeEventArgs(mintAnchor, Value)

            Try
                RaiseEvent BeforeAnchorChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mintAnchor = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterAnchorChange(Me, New AnchorEventArgs(mintAnchor))
            Catch
            End Try

        End Set

    End Property

    Public Property Height() As Single

        Get
            Return mobjBounds.Height
        End Get

        Set(ByVal Value As Single)

            ' Width and Height are among the events that child controls handle for anchoring, so a
            ' change here can resize or move every child in turn.
            Dim objEventArgs As CommonEventArgs.SingleChangeEventArgs = New CommonEventArgs.SingleChangeEventArgs(mobjBounds.Height, Value)

            Try
                RaiseEvent BeforeHeightChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mobjBounds.Height = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterHeightChange(Me, New CommonEventArgs.SingleEventArgs(mobjBounds.Height))
            Catch
            End Try

        End Set

    End Property

    Public Property Width() As Single

        Get
            Return mobjBounds.Width
        End Get

        Set(ByVal Value As Single)

            Dim objEventArgs As CommonEventArgs.SingleChangeEventArgs = New CommonEventArgs.SingleChangeEventArgs(mobjBounds.Width, Value)

            Try
                RaiseEvent BeforeWidthChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mobjBounds.Width = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterWidthChange(Me, New CommonEventArgs.SingleEventArgs(mobjBounds.Width))
            Catch
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Changing Top or Left raises no event that children handle, so children keep their offsets
    ''' and move along with this control on screen.
    ''' </summary>
    Public Property Top() As Single

        Get
            Return mobjBounds.Y
        End Get

        Set(ByVal Value As Single)

            Dim objEventArgs As CommonEventArgs.SingleChangeEventArgs = New CommonEventArgs.SingleChangeEventArgs(mobjBounds.Y, Value)

            Try
                RaiseEvent BeforeTopChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mobjBounds.Y = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterTopChange(Me, New CommonEventArgs.SingleEventArgs(mobjBounds.Y))
            Catch
            End Try

        End Set

    End Property

    Public Property Left() As Single

        Get
            Return mobjBounds.X
        End Get

        Set(ByVal Value As Single)

            Dim objEventArgs As CommonEventArgs.SingleChangeEventArgs = New CommonEventArgs.SingleChangeEventArgs(mobjBounds.X, Value)

            Try
                RaiseEvent BeforeLeftChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mobjBounds.X = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterLeftChange(Me, New CommonEventArgs.SingleEventArgs(mobjBounds.X))
            Catch
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Setting Bounds re-anchors children once, using both the width and height difference
    ''' together.
    ''' </summary>
    Public Property Bounds() As RectangleF

        Get
            Return mobjBounds
        End Get

        Set(ByVal Value As RectangleF)

            Dim objEventArgs As CommonEventArgs.RectangleFChangeEventArgs = New CommonEventArgs.RectangleFChangeEventArgs(mobjBounds, Value)

            Try
                RaiseEvent BeforeBoundsChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mobjBounds = objEventArgs.NewValue

            objEventArgs = Nothing

            Try
                RaiseEvent AfterBoundsChange(Me, New CommonEventArgs.RectangleFEventArgs(mobjBounds))
            Catch
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Children handle no Size events, so a resize made through this property leaves them where
    ''' they were.
    ''' </summary>
    Public Property Size() As SizeF

        Get
            Return mobjBounds.Size
        End Get

        Set(ByVal Value As SizeF)

            Dim objEventArgs As CommonEventArgs.SizeFChangeEventArgs = New CommonEventArgs.SizeFChangeEventArgs(mobjBounds.Size, Value)

            Try
                RaiseEvent BeforeSizeChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mobjBounds.Size = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterSizeChange(Me, New CommonEventArgs.SizeFEventArgs(mobjBounds.Size))
            Catch
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Takes a point in this control's own coordinates and returns it in the coordinate space of
    ''' the root control's container. It adds this control's offset and then each ancestor's offset
    ''' until the walk reaches a control whose parent is Nothing. Example: Pt (2,3) in a control at
    ''' (10,5), whose parent sits at (100,50) and has no parent, gives (12,8) and then (112,58).
    ''' </summary>
    Public Function PointToScreen(ByVal Pt As PointF) As PointF

        Dim objParent As Control = mobjParent
        Dim objPoint As PointF = New PointF(mobjBounds.Left + Pt.X, mobjBounds.Top + Pt.Y)

        Do While True
            If Not objParent Is Nothing Then
                objPoint.X += objParent.mobjBounds.Left
                objPoint.Y += objParent.mobjBounds.Top
                objParent = objParent.mobjParent
            Else
                Exit Do
            End If
        Loop

        Return objPoint

    End Function

    ''' <summary>
    ''' Inverse of PointToScreen: subtracts this control's screen origin. With the origin at
    ''' (112,58), screen point (120,60) becomes (8,2).
    ''' </summary>
    Public Function PointToClient(ByVal Pt As PointF) As PointF
        Dim objPt As PointF = Me.PointToScreen(New PointF(0, 0))
        objPt.X = Pt.X - objPt.X
        objPt.Y = Pt.Y - objPt.Y
        Return objPt
    End Function

    ''' <summary>
    ''' Does nothing for a control without a parent; otherwise the parent's collection reorders the
    ''' child.
    ''' </summary>
    Public Sub MoveToFront()
        If Not mobjParent Is Nothing Then mobjParent.Children.MoveToFront(Me)
    End Sub

    Public Sub MoveToBack()
        If Not mobjParent Is Nothing Then mobjParent.Children.MoveToBack(Me)
    End Sub

    Public Property Material() As String

        Get
            Return mstrMaterial
        End Get

        Set(ByVal Value As String)

            Dim objEventArgs As StringChangeEventArgs = New StringChangeEventArgs(mstrMaterial, Value)

            Try
                RaiseEvent BeforeMaterialChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mstrMaterial = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterMaterialChange(Me, New StringEventArgs(mstrMaterial))
            Catch
            End Try

        End Set

    End Property

    Public Property Name() As String

        Get
            Return mstrName
        End Get

        Set(ByVal Value As String)

            Dim objEventArgs As StringChangeEventArgs = New StringChangeEventArgs(mstrName, Value)

            Try
                RaiseEvent BeforeIDChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mstrName = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterIDChange(Me, New StringEventArgs(mstrName))
            Catch
            End Try

        End Set

    End Property

    Public Property Children() As ControlCollection

        Get
            Return mobjChildren
        End Get

        Set(ByVal Value As ControlCollection)

            ' Replacing the collection does not dispose or detach the old one, and the new
            ' collection keeps whatever owner it was created with.
            Dim objEventArgs As ValueChangedEventArgs(Of ControlCollection) = New ValueChangedEventArgs(Of ControlCollection)(mobjChildren, Value)

            Try
                RaiseEvent BeforeChildrenChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mobjChildren = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterChildrenChange(Me, New ValueEventArgs(Of ControlCollection)(mobjChildren))
            Catch
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Assigning the WithEvents field moves the anchor subscriptions from the old parent to the new
    ''' one. This setter changes only that field; it neither adds this control to the new parent's
    ''' Children nor removes it from the old parent's.
    ''' </summary>
    Public Property Parent() As Control

        Get
            Return mobjParent
        End Get

        Set(ByVal Value As Control)

            '===========================================================================
            'Raise the BeforeParentChange event
            '===========================================================================
            Dim objEventArgs As ControlChangeEventArgs = New ControlChangeEventArgs(mobjParent, Value)

            Try
                RaiseEvent BeforeParentChange(Me, objEventArgs)
            Catch
            End Try

            '===========================================================================
            'If the event handler set ChangeEventArgs.Cancel to True
            'Then cancel the change, release the ChangeEventArgs object
            'and exit this method
            '===========================================================================
            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            '===========================================================================
            'Change the value of the field
            '===========================================================================
            mobjParent = objEventArgs.NewValue
            objEventArgs = Nothing

            '===========================================================================
            'Raise the AfterParentChange event
            '===========================================================================
            Try
                RaiseEvent AfterParentChange(Me, New ControlEventArgs(mobjParent))
            Catch
            End Try

        End Set

    End Property

    Public Property Visible() As Boolean

        Get
            Return mblnVisible
        End Get

        Set(ByVal Value As Boolean)

            Dim objEventArgs As CommonEventArgs.BooleanChangeEventArgs = New CommonEventArgs.BooleanChangeEventArgs(mblnVisible, Value)

            Try
                RaiseEvent BeforeVisibleChange(Me, objEventArgs)
            Catch
            End Try

            If objEventArgs.Cancel = True Then
                objEventArgs = Nothing
                Exit Property
            End If

            mblnVisible = objEventArgs.NewValue
            objEventArgs = Nothing

            Try
                RaiseEvent AfterVisibleChange(Me, New CommonEventArgs.BooleanEventArgs(mblnVisible))
            Catch
            End Try

        End Set

    End Property

#End Region


#Region " Event Handlers "

    ''' <summary>
    ''' Runs while the parent's bounds are still unchanged, and keeps the parent's current size.
    ''' Once the change is made, the After handler below anchors by the difference between the
    ''' size kept and the size set. For example, a parent going from 100x80 to 150x80 passes
    ''' WidthDiff 50 and HeightDiff 0, and a change that another handler cancels moves nothing.
    ''' Only the parent's Bounds, Width and Height setters reach these handlers, so a change
    ''' through the parent's Size property, or its Set methods with RaiseEvents False, does not
    ''' re-anchor children.
    ''' </summary>
    Private Sub mobjParent_BeforeBoundsChange(ByVal sender As Object, ByVal e As CommonEventArgs.RectangleFChangeEventArgs) Handles mobjParent.BeforeBoundsChange
        mobjParentSize = e.OldValue.Size
    End Sub

    ''' <summary>
    ''' Reads the parent's Bounds before the new height is stored, so the size saved here is the
    ''' pre-change size.
    ''' </summary>
    Private Sub mobjParent_BeforeHeightChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Handles mobjParent.BeforeHeightChange
        mobjParentSize = mobjParent.Bounds.Size
    End Sub

    Private Sub mobjParent_BeforeWidthChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Handles mobjParent.BeforeWidthChange
        mobjParentSize = mobjParent.Bounds.Size
    End Sub

    ''' <summary>
    ''' Declared without parameters, which Visual Basic accepts for these events, so one handler
    ''' serves the After events of Bounds, Width and Height. Each difference is the parent's current
    ''' size minus the size saved by the matching Before handler.
    ''' </summary>
    Private Sub mobjParent_AfterSizeChange() Handles mobjParent.AfterBoundsChange, mobjParent.AfterWidthChange, mobjParent.AfterHeightChange
        Me.ApplyAnchor(mobjParent.Width - mobjParentSize.Width, mobjParent.Height - mobjParentSize.Height)
    End Sub

    ''' <summary>
    ''' Moves or stretches this control by the parent's size change, treating the horizontal and
    ''' vertical axes independently. Anchored to both sides, the control grows by the difference.
    ''' Anchored only to the far side, or to neither, it moves by the full difference. Anchored only
    ''' to Left or Top, it stays put. Example: Anchor Right with a parent widening by 50 moves Left
    ''' from 70 to 120; Left or Right turns a width of 30 into 80. Negative differences shrink or
    ''' move it back, and nothing stops a width or height from going below zero.
    ''' </summary>
    Private Sub ApplyAnchor(ByVal WidthDiff As Single, ByVal HeightDiff As Single)

        ' None moves the control on both axes, the same result the inner neither-side branches
        ' give.
        If mintAnchor = AnchorStyles.None Then
            Me.Left += WidthDiff
            Me.Top += HeightDiff

        Else

            If (mintAnchor And AnchorStyles.Left) <> 0 AndAlso _
               (mintAnchor And AnchorStyles.Right) <> 0 Then
                ' Goes through the Width property, so this control's own children re-anchor in
                ' turn and the resize cascades down the tree.
                Me.Width += WidthDiff

            ElseIf (mintAnchor And AnchorStyles.Left) = 0 AndAlso _
                   (mintAnchor And AnchorStyles.Right) = 0 Then
                Me.Left += WidthDiff

            ElseIf (mintAnchor And AnchorStyles.Right) <> 0 Then
                Me.Left += WidthDiff

            End If

            If (mintAnchor And AnchorStyles.Top) <> 0 AndAlso _
               (mintAnchor And AnchorStyles.Bottom) <> 0 Then
                Me.Height += HeightDiff

            ElseIf (mintAnchor And AnchorStyles.Top) = 0 AndAlso _
                   (mintAnchor And AnchorStyles.Bottom) = 0 Then
                Me.Top += HeightDiff

            ElseIf (mintAnchor And AnchorStyles.Bottom) <> 0 Then
                Me.Top += HeightDiff

            End If

        End If

    End Sub

#End Region


#Region " IDisposable member functions "

    ''' <summary>
    ''' Set at the end of every Dispose(Boolean) call, so a second Dispose does nothing.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposedValue Then
            If disposing Then

                If mblnCallDisposeOnChildren = True Then
                    ' Each child disposes its own children and font the same way, so the whole
                    ' subtree is released depth first.
                    For Each objControl As Control In mobjChildren
                        objControl.Dispose()
                    Next
                End If

                ' After this the control has no child collection, so Children returns Nothing and
                ' any method that walks the children must not be called on a disposed control.
                mobjChildren.Clear()
                mobjChildren = Nothing

                ' Disposed because the control owns its font; a Font shared with another control
                ' would be disposed for that control too.
                If Not mobjFont Is Nothing Then mobjFont.Dispose()
                mobjFont = Nothing

            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already released the resources, so a finalizer pass is not needed.
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region " ICloneable member functions "

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The interface version always copies the whole subtree.
        Return Clone(True)
    End Function

    ''' <summary>
    ''' Builds a new control by writing fields directly, so the copy raises no Before or After
    ''' events and starts with no event subscribers of its own. With CloneChildren False the copy
    ''' keeps the empty child list from its field initializer.
    ''' </summary>
    Public Function Clone(ByVal CloneChildren As Boolean) As Object

        Dim objControl As Control = New Control()

        objControl.mintAnchor = mintAnchor
        objControl.mobjBounds = mobjBounds
        objControl.mblnCallDisposeOnChildren = mblnCallDisposeOnChildren

        If CloneChildren = True Then
            For Each objChild As Control In mobjChildren
                ' Each child is copied with the parameterless Clone, so the children's own
                ' subtrees are always copied in full, whatever this call's argument.
                objControl.mobjChildren.Add(CType(objChild.Clone(), Control))
            Next
        End If

        ' A copy of the Font, since Dispose disposes each control's own.
        If Not mobjFont Is Nothing Then objControl.mobjFont = CType(mobjFont.Clone(), Font)
        objControl.mstrMaterial = mstrMaterial
        objControl.mstrName = mstrName
        ' Assigning the WithEvents field hooks the copy to the same parent's size events, so it
        ' re-anchors with that parent. The saved parent size is not copied, and is filled in when
        ' the parent's next Before event fires.
        objControl.mobjParent = mobjParent
        objControl.mobjTextColor = mobjTextColor
        objControl.mstrText = mstrText
        objControl.mblnVisible = mblnVisible
        objControl.mintTextAlignment = mintTextAlignment

        Return objControl

    End Function


#End Region

End Class
